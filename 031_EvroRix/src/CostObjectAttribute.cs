/*
 * Models one attribute value on a cost object, including its algorithm and total text, units,
 * lock, notes, country and economic base year, and maps it to XML. CostObjectAttribute.FromXML
 * reads its fields and the nested UserValue. When the stored country id is not found in the
 * workspace's country list, it substitutes the project's default country. ToXML writes the same
 * fields, with UserValue right after InternalName.
 */
using System;
using System.Globalization;
using System.Xml;
using System.Windows.Forms;

namespace EvroRix
{
	/// <summary>
	/// Summary description for AttributeUserValue.
	/// </summary>
	public class AttributeUserValue
	{
		private string							m_algorithm					= "";
		private string							m_total						= "";

		/// <summary>
		/// Clears both strings so that FromXML starts from empty text before reading.
		/// </summary>
		public void SetDefaultValues()
		{
			m_algorithm					= "";
			m_total						= "";
		}

		#region Properties
		public string Algorithm
		{
			get {return m_algorithm;}
			set {m_algorithm = value;}
		}
		public string Total
		{
			get {return m_total;}
			set {m_total = value;}
		}
		#endregion

		/// <summary>
		/// XML Methods
		/// </summary>
		public void FromXML(XmlNode userValueNode)
		{
			// A null node leaves the earlier algorithm and total untouched.
			if(userValueNode == null)
				return;

			SetDefaultValues();

			m_algorithm					= GlobalDefinitions.GetNodeTextValueFromPath(userValueNode, "Algorithm");
			m_total						= GlobalDefinitions.GetNodeTextValueFromPath(userValueNode, "Total");
		}

		/// <summary>
		/// To XML Methods
		/// </summary>
		public void ToXML(XmlWriter writer)
		{
			if(writer == null)
				return;

			writer.WriteStartElement("UserValue");
			GlobalDefinitions.WriteXMLElementValue(writer, "Algorithm",          m_algorithm);
			GlobalDefinitions.WriteXMLElementValue(writer, "Total",              m_total);
			writer.WriteEndElement();
		}
	}

	/// <summary>
	/// Summary description for CostObjectAttribute.
	/// </summary>
	public class CostObjectAttribute
	{
		#region Member Variables
		private string						m_internalName;
		/// <summary>
		/// The user value is created with the attribute, so FromXML can call into it without a null
		/// check.
		/// </summary>
		private AttributeUserValue			m_userValue					= new AttributeUserValue();
		private string						m_units						= "";
		private bool						m_lock						= false;
		/// <summary>
		/// Notes and InternalName start as null, while the other strings start as "".
		/// </summary>
		private string						m_notes;
		private string						m_country					= "";
		private DateTime					m_economicBaseYear			= DateTime.MinValue;
		#endregion

		#region Properties
		public string InternalName
		{
			get {return m_internalName;}
			set {m_internalName = value;}
		}
		public AttributeUserValue UserValue
		{
			get {return m_userValue;}
			set {m_userValue = value;}
		}
		public string Units
		{
			get {return m_units;}
			set {m_units = value;}
		}
		public bool Lock
		{
			get {return m_lock;}
			set {m_lock = value;}
		}
		public string Notes
		{
			get {return m_notes;}
			set {m_notes = value;}
		}
		public string Country
		{
			get {return m_country;}
			set {m_country = value;}
		}
		public DateTime EconomicBaseYear
		{
			get {return m_economicBaseYear;}
			set {m_economicBaseYear = value;}
		}
		#endregion

		/// <summary>
		/// XML Methods
		/// </summary>
		public void FromXML(XmlNode attributeNode)
		{
			if(attributeNode == null)
				return;

			// InternalName is the key that CostObjectAttributes uses for both the definition
			// lookup and the dictionary entry.
			m_internalName			= GlobalDefinitions.GetNodeTextValueFromPath(attributeNode, "InternalName");

			XmlNode userValueNode = attributeNode.SelectSingleNode("UserValue");
			// A missing UserValue child gives null, and the user value then keeps its current
			// fields.
			m_userValue.FromXML(userValueNode);

			m_units = GlobalDefinitions.GetNodeTextValueFromPath(attributeNode, "Units");
			m_lock = GlobalDefinitions.GetNodeBooleanValueFromPath(attributeNode, "Lock");
			m_notes = GlobalDefinitions.GetNodeTextValueFromPath(attributeNode, "Notes");
			// Country holds a numeric country id as text. The check below parses it with
			// Convert.ToInt32, so non-numeric text throws FormatException, while an empty value
			// skips the check.
			m_country = GlobalDefinitions.GetNodeTextValueFromPath(attributeNode, "Country");

			// validate that the country from xml is a valid country - if not, use the project's default country
			if(!string.IsNullOrEmpty(m_country) && ApplicationSpace.Workspace.Countries.GetCountry(Convert.ToInt32(m_country))==null)
			{
				//invalid country clear it
				Country cDefaultCountry = ApplicationSpace.Workspace.Countries.GetCountry(ApplicationSpace.Workspace.Project.DefaultCountryCode);
				// An unknown id, for example "12" with no country 12 in the list, is replaced by
				// the default country's id, written in invariant culture so it parses the same way
				// on reload.
				m_country=cDefaultCountry.CountryId.ToString(CultureInfo.InvariantCulture);
			}

			// A full DateTime is stored here. If it is still MinValue and the attribute's data
			// type is currency, CostObjectAttributes sets it to DateTime.Now.
			m_economicBaseYear = GlobalDefinitions.GetNodeDateValueFromPath(attributeNode, "EconomicBaseYear");

		}

		/// <summary>
		/// To XML Methods
		/// </summary>
		public void ToXML(XmlWriter writer)
		{
			if(writer == null)
				return;

			writer.WriteStartElement("Attribute");
			GlobalDefinitions.WriteXMLElementValue(writer, "InternalName", m_internalName);

			// UserValue is written as a nested element right after InternalName, matching what
			// FromXML selects.
			m_userValue.ToXML(writer);

			GlobalDefinitions.WriteXMLElementValue(writer, "Units", m_units);
			GlobalDefinitions.WriteXMLElementValue(writer, "Lock", m_lock);
			GlobalDefinitions.WriteXMLElementValue(writer, "Notes", m_notes);
			// The country written here may be the default country substituted during FromXML, not
			// the original text.
			GlobalDefinitions.WriteXMLElementValue(writer, "Country", m_country);
			GlobalDefinitions.WriteXMLElementValue(writer, "EconomicBaseYear", m_economicBaseYear);

			writer.WriteEndElement();
		}

	}
}

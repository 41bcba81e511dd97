/*
 * Holds one attribute's definition and moves it to and from XML. The definition covers internal
 * name, temporal flag, data type, numeric range, maximum length, display name, units, decimal
 * count, default value and yearly-spread flag. FromXML resets the fields and then assigns each one
 * from a same-named child element through the GlobalDefinitions getters. ToXML writes the same
 * element names in the same order inside an AttributeDefinition element, so a written definition
 * can be read back by FromXML.
 */
using System;
using System.Data.OleDb;
using System.Xml;

using SpreadsheetGear;

namespace EvroRix
{
	/// <summary>
	/// Summary description for AttributeDefinition.
	/// </summary>
	public class AttributeDefinition
	{
		//Definition interface
		private string		m_internalName		= "";
		private bool		m_isTemporal		= false;
		private string		m_dataType			= "Number";
		/// <summary>
		/// The range defaults of -999999999 and 999999999 are repeated in SetDefaultValues, so both
		/// places must change together.
		/// </summary>
		private double		m_minimumValue		= -999999999;
		private double		m_maximumValue		= 999999999;
		/// <summary>
		/// Zero is the starting maximum length; nothing in this class enforces it or the numeric
		/// range, which are only stored and serialized.
		/// </summary>
		private int			m_maximumLength		= 0;
		private string		m_name				= "";
		private string		m_units				= "";
		private int			m_numberOfDecimals	= 2;
		private string		m_defaultValue		= "";
		private bool        m_isYearlySpread    = false;

		/// <summary>
		/// Restores exactly the values the field initializers give, so a reused instance starts
		/// from the same state as a new one. Keep this list in step with the initializers whenever
		/// a field is added.
		/// </summary>
		public void SetDefaultValues()
		{
			m_internalName		= "";
			m_isTemporal		= false;
			m_dataType			= "Number";
			m_minimumValue		= -999999999;
			m_maximumValue		= 999999999;
			m_maximumLength     = 0;
			m_name				= "";
			m_units				= "";
			m_numberOfDecimals	= 2;
			m_defaultValue		= "";
			m_isYearlySpread    = false;
		}

		#region Properties
		public string InternalName
		{
			get {return m_internalName;}
			set {m_internalName = value;}
		}
		public bool IsTemporal
		{
			get {return m_isTemporal;}
			set {m_isTemporal = value;}
		}
		public string DataType
		{
			get {return m_dataType;}
			set {m_dataType = value;}
		}
		public double MinimumValue
		{
			get {return m_minimumValue;}
			set {m_minimumValue = value;}
		}
		public double MaximumValue
		{
			get {return m_maximumValue;}
			set {m_maximumValue = value;}
		}
		public int MaximumLength
		{
			get {return m_maximumLength;  }
			set {m_maximumLength = value; }
		}
		public string Name
		{
			get {return m_name;}
			set {m_name = value;}
		}
		public string Units
		{
			get {return m_units;}
			set {m_units = value;}
		}
		public int NumberOfDecimals
		{
			get {return m_numberOfDecimals;}
			set {m_numberOfDecimals = value;}
		}
		public string DefaultValue
		{
			get {return m_defaultValue;}
			set {m_defaultValue = value;}
		}

        public bool IsYearlySpread
        {
            get { return m_isYearlySpread; }
            set { m_isYearlySpread= value; }
        }
		#endregion

		/// <summary>
		/// XML Methods
		/// </summary>
		public void FromXML(XmlNode attributeDefNode)
		{
			// A null node returns before the reset, so the object keeps whatever values it already
			// had.
			if(attributeDefNode == null)
			{
				return;
			}

			// Every field below is then assigned from a getter, one child element per field, using
			// the same element names that ToXML writes.
			SetDefaultValues();

			m_internalName      = GlobalDefinitions.GetNodeTextValueFromPath(attributeDefNode, "InternalName");
			m_isTemporal        = GlobalDefinitions.GetNodeBooleanValueFromPath(attributeDefNode, "IsTemporal");
			m_dataType          = GlobalDefinitions.GetNodeTextValueFromPath(attributeDefNode, "DataType");
			m_minimumValue      = GlobalDefinitions.GetNodeDoubleValueFromPath(attributeDefNode, "MinimumValue");
			m_maximumValue      = GlobalDefinitions.GetNodeDoubleValueFromPath(attributeDefNode, "MaximumValue");
			m_maximumLength     = GlobalDefinitions.GetNodeIntValueFromPath(attributeDefNode, "MaximumLength");
			m_name              = GlobalDefinitions.GetNodeTextValueFromPath(attributeDefNode, "Name");
			m_units             = GlobalDefinitions.GetNodeTextValueFromPath(attributeDefNode, "Units");
			m_numberOfDecimals  = GlobalDefinitions.GetNodeIntValueFromPath(attributeDefNode, "NumberOfDecimals");
			m_defaultValue      = GlobalDefinitions.GetNodeTextValueFromPath(attributeDefNode, "DefaultValue");
			// IsYearlySpread is read with the boolean getter, although ToXML writes it as an
			// integer.
			m_isYearlySpread  = GlobalDefinitions.GetNodeBooleanValueFromPath(attributeDefNode, "IsYearlySpread");
		}

		/// <summary>
		/// To XML Methods
		/// </summary>
		public void ToXML(XmlWriter writer)
		{
			// A null writer writes nothing and returns without error.
			if(writer == null)
				return;

			// All values are nested inside this element, and the matching WriteEndElement below
			// closes it.
			writer.WriteStartElement("AttributeDefinition");
			GlobalDefinitions.WriteXMLElementValue(writer, "InternalName",       m_internalName);
            GlobalDefinitions.WriteXMLElementValue(writer, "IsTemporal",         m_isTemporal);
			GlobalDefinitions.WriteXMLElementValue(writer, "DataType",           m_dataType);
			GlobalDefinitions.WriteXMLElementValue(writer, "MinimumValue",       m_minimumValue);
			GlobalDefinitions.WriteXMLElementValue(writer, "MaximumValue",       m_maximumValue);
			GlobalDefinitions.WriteXMLElementValue(writer, "MaximumLength",      m_maximumLength);
			GlobalDefinitions.WriteXMLElementValue(writer, "Name",               m_name);
			GlobalDefinitions.WriteXMLElementValue(writer, "Units",              m_units);
			GlobalDefinitions.WriteXMLElementValue(writer, "NumberOfDecimals",   m_numberOfDecimals);
			GlobalDefinitions.WriteXMLElementValue(writer, "DefaultValue",       m_defaultValue);
			// Convert.ToInt32 turns true into 1 and false into 0, so this flag is written as a
			// number, while IsTemporal above is passed as a bool.
			GlobalDefinitions.WriteXMLElementValue(writer, "IsYearlySpread",       Convert.ToInt32(m_isYearlySpread));
			writer.WriteEndElement();
		}
	}
}

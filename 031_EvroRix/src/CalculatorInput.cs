/*
 * Models one calculator input row and the user value attached to it, and maps both to XML.
 * CalculatorInput.FromXML stops early for nodes flagged IsSeparator, which leaves ShortName empty
 * so that CalculatorInputs drops the row. Otherwise it reads the flags, units and start date, then
 * passes the UserValue child to CalculatorInputUserValue.FromXML. ToXML nests the UserValue
 * element inside CalculatorInput, matching what FromXML selects.
 */
using System;
using System.Xml;

namespace EvroRix
{
	/// <summary>
	/// Summary description for CalculatorInputUserValue.
	/// </summary>
	public class CalculatorInputUserValue
	{
		private string	m_algorithm				= "";
		private string	m_total					= "";


		/// <summary>
		/// Clears both strings so that FromXML starts from empty text before reading.
		/// </summary>
		public void SetDefaultValues()
		{
			m_algorithm		= "";
			m_total			= "";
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

			m_algorithm		= GlobalDefinitions.GetNodeTextValueFromPath(userValueNode, "Algorithm");
			m_total			= GlobalDefinitions.GetNodeTextValueFromPath(userValueNode, "Total");
		}

		/// <summary>
		/// To XML Methods
		/// </summary>
		public void ToXML(XmlWriter writer)
		{
			if(writer == null)
				return;

			// The element name UserValue must stay equal to the name CalculatorInput.FromXML
			// selects, or the value is lost on reload.
			writer.WriteStartElement("UserValue");
			GlobalDefinitions.WriteXMLElementValue(writer, "Algorithm",          m_algorithm);
			GlobalDefinitions.WriteXMLElementValue(writer, "Total",              m_total);
			writer.WriteEndElement();
		}
	}

	/// <summary>
	/// Summary description for CalculatorInput.
	/// </summary>
	public class CalculatorInput
	{
		#region Member Variables
		private string						m_shortName				= "";
		private bool						m_isVisible				= false;
		private bool						m_isValid				= false;
		private bool						m_needsValidation		= false;
		private bool						m_lock					= false;
		private string						m_units					= "";
		private DateTime					m_startDate				= DateTime.MinValue;
		/// <summary>
		/// The user value is created with the input, so FromXML and ToXML can call into it without
		/// a null check.
		/// </summary>
		private CalculatorInputUserValue	m_userValue				= new CalculatorInputUserValue();
		#endregion

		#region Properties
		public string ShortName
		{
			get {return m_shortName;}
			set {m_shortName = value;}
		}
		public bool IsVisible
		{
			get {return m_isVisible;}
			set {m_isVisible = value;}
		}
		public bool IsValid
		{
			get {return m_isValid;}
			set {m_isValid = value;}
		}
		public bool NeedsValidation
		{
			get {return m_needsValidation;}
			set {m_needsValidation = value;}
		}
		public bool Lock
		{
			get {return m_lock;}
			set {m_lock = value;}
		}
		public string Units
		{
			get {return m_units;}
			set {m_units = value;}
		}
		public DateTime StartDate
		{
			get {return m_startDate;}
			set {m_startDate = value;}
		}
		public CalculatorInputUserValue UserValue
		{
			get {return m_userValue;}
			set {m_userValue = value;}
		}
		#endregion

		/// <summary>
		/// XML Methods
		/// </summary>
		public void FromXML(XmlNode calculatorInputNode)
		{
			if(calculatorInputNode == null)
				return;

			// A separator returns before any field is set, so a fresh instance keeps ShortName as
			// "" and the collection skips it.
			if(GlobalDefinitions.GetNodeBooleanValueFromPath(calculatorInputNode, "IsSeparator"))
				return;

			m_shortName				= GlobalDefinitions.GetNodeTextValueFromPath(calculatorInputNode, "ShortName");
			m_isVisible				= GlobalDefinitions.GetNodeBooleanValueFromPath(calculatorInputNode, "IsVisible");
			m_isValid				= GlobalDefinitions.GetNodeBooleanValueFromPath(calculatorInputNode, "IsValid");
			m_needsValidation		= GlobalDefinitions.GetNodeBooleanValueFromPath(calculatorInputNode, "NeedsValidation");
			m_lock					= GlobalDefinitions.GetNodeBooleanValueFromPath(calculatorInputNode, "Lock");
			m_units					= GlobalDefinitions.GetNodeTextValueFromPath(calculatorInputNode, "Units");
			// StartDate starts as DateTime.MinValue from its initializer, and the getter's result
			// replaces it here.
			m_startDate				= GlobalDefinitions.GetNodeDateValueFromPath(calculatorInputNode, "StartDate");

			// SelectSingleNode gives null if the UserValue child is missing, and the user value's
			// FromXML then leaves it unchanged.
			XmlNode userValueNode = calculatorInputNode.SelectSingleNode("UserValue");
			m_userValue.FromXML(userValueNode);
		}

		/// <summary>
		/// To XML Methods
		/// </summary>
		public void ToXML(XmlWriter writer)
		{
			if(writer == null)
				return;

			// IsSeparator is not written by ToXML, so a saved input always reads back as a normal
			// row.
			writer.WriteStartElement("CalculatorInput");
			GlobalDefinitions.WriteXMLElementValue(writer, "ShortName",          m_shortName);
			GlobalDefinitions.WriteXMLElementValue(writer, "IsVisible",          m_isVisible);
			GlobalDefinitions.WriteXMLElementValue(writer, "IsValid",            m_isValid);
			GlobalDefinitions.WriteXMLElementValue(writer, "NeedsValidation",    m_needsValidation);
			GlobalDefinitions.WriteXMLElementValue(writer, "Lock",               m_lock);
			GlobalDefinitions.WriteXMLElementValue(writer, "Units",              m_units);
			GlobalDefinitions.WriteXMLElementValue(writer, "StartDate",          m_startDate);

			// The user value is written after the plain fields, inside the still-open
			// CalculatorInput element.
			m_userValue.ToXML(writer);

			writer.WriteEndElement();
		}
	}
}

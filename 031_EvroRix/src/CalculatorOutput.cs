/*
 * Models one calculator output row and the calculated value attached to it, and maps both to XML.
 * CalculatorOutput.FromXML stops early for nodes flagged IsSeparator, which leaves ShortName empty
 * so that CalculatorOutputs drops the row. Otherwise it reads the start date, flags and units,
 * then passes the CalculatedValue child to CalculatorCalculatedValue.FromXML. ToXML writes the
 * same fields and then the nested CalculatedValue element inside CalculatorOutput.
 */
using System;
using System.Xml;

namespace EvroRix
{
	/// <summary>
	/// Summary description for CalculatorCalculatedValue.
	/// </summary>
	public class CalculatorCalculatedValue
	{
		private string	m_algorithm		= "";
		private string	m_total			= "";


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

			// The element name CalculatedValue must match what CalculatorOutput.FromXML selects,
			// or the value is lost on reload.
			writer.WriteStartElement("CalculatedValue");
			GlobalDefinitions.WriteXMLElementValue(writer, "Algorithm",          m_algorithm);
			GlobalDefinitions.WriteXMLElementValue(writer, "Total",              m_total);
			writer.WriteEndElement();
		}
	}

	/// <summary>
	/// Summary description for CalculatorOutput.
	/// </summary>
	public class CalculatorOutput
	{
		#region Member Variables
		private string							m_shortName						= "";
		private DateTime						m_startDate						= DateTime.MinValue;
		private bool							m_isVisible						= false;
		private bool							m_lock							= false;
		private bool							m_isDirty						= false;
		private bool							m_isValid						= false;
		private bool							m_isChanged						= false;
		private string							m_units							= "";
		/// <summary>
		/// The calculated value is created with the output, so FromXML and ToXML can call into it
		/// without a null check.
		/// </summary>
		private CalculatorCalculatedValue		m_calculatedValue				= new CalculatorCalculatedValue();
		#endregion

		#region Properties
		public string ShortName
		{
			get {return m_shortName;}
			set {m_shortName = value;}
		}
		public DateTime StartDate
		{
			get {return m_startDate;}
			set {m_startDate = value;}
		}
		public bool IsVisible
		{
			get {return m_isVisible;}
			set {m_isVisible = value;}
		}
		public bool Lock
		{
			get {return m_lock;}
			set {m_lock = value;}
		}
		public bool IsDirty
		{
			get {return m_isDirty;}
			set {m_isDirty = value;}
		}
		public bool IsValid
		{
			get {return m_isValid;}
			set {m_isValid = value;}
		}
		public bool IsChanged
		{
			get {return m_isChanged;}
			set {m_isChanged = value;}
		}
		public string Units
		{
			get {return m_units;}
			set {m_units = value;}
		}
		public CalculatorCalculatedValue CalculatedValue
		{
			get {return m_calculatedValue;}
			set {m_calculatedValue = value;}
		}
		#endregion

		/// <summary>
		/// XML Methods
		/// </summary>
		public void FromXML(XmlNode calculatorOutputNode)
		{
			if(calculatorOutputNode == null)
				return;

			// A separator returns before any field is set, so a fresh instance keeps ShortName as
			// "" and CalculatorOutputs skips it.
			if(GlobalDefinitions.GetNodeBooleanValueFromPath(calculatorOutputNode, "IsSeparator"))
				return;

			m_shortName			= GlobalDefinitions.GetNodeTextValueFromPath(calculatorOutputNode, "ShortName");
			// Outputs read StartDate second and inputs read it last. Element order does not matter
			// here because each value is looked up by name.
			m_startDate			= GlobalDefinitions.GetNodeDateValueFromPath(calculatorOutputNode, "StartDate");
			m_isVisible			= GlobalDefinitions.GetNodeBooleanValueFromPath(calculatorOutputNode, "IsVisible");
			m_lock				= GlobalDefinitions.GetNodeBooleanValueFromPath(calculatorOutputNode, "Lock");
			m_isDirty			= GlobalDefinitions.GetNodeBooleanValueFromPath(calculatorOutputNode, "IsDirty");
			m_isValid			= GlobalDefinitions.GetNodeBooleanValueFromPath(calculatorOutputNode, "IsValid");
			// IsDirty, IsValid and IsChanged are independent flags, each stored and restored as
			// given with no link between them in this class.
			m_isChanged			= GlobalDefinitions.GetNodeBooleanValueFromPath(calculatorOutputNode, "IsChanged");
			m_units				= GlobalDefinitions.GetNodeTextValueFromPath(calculatorOutputNode, "Units");

			// A missing CalculatedValue child gives null, and the calculated value then keeps its
			// current fields.
			XmlNode calculatedValueNode = calculatorOutputNode.SelectSingleNode("CalculatedValue");
			m_calculatedValue.FromXML(calculatedValueNode);
		}

		/// <summary>
		/// To XML Methods
		/// </summary>
		public void ToXML(XmlWriter writer)
		{
			if(writer == null)
				return;

			// IsSeparator is not written, so a saved output always reads back as a normal row.
			writer.WriteStartElement("CalculatorOutput");
			GlobalDefinitions.WriteXMLElementValue(writer, "ShortName",          m_shortName);
			GlobalDefinitions.WriteXMLElementValue(writer, "StartDate",          m_startDate);
			GlobalDefinitions.WriteXMLElementValue(writer, "IsVisible",			 m_isVisible);
			GlobalDefinitions.WriteXMLElementValue(writer, "Lock",               m_lock);
			GlobalDefinitions.WriteXMLElementValue(writer, "IsDirty",            m_isDirty);
			GlobalDefinitions.WriteXMLElementValue(writer, "IsValid",            m_isValid);
			GlobalDefinitions.WriteXMLElementValue(writer, "IsChanged",          m_isChanged);
			GlobalDefinitions.WriteXMLElementValue(writer, "Units",              m_units);

			// The calculated value is written last, inside the still-open CalculatorOutput
			// element.
			m_calculatedValue.ToXML(writer);

			writer.WriteEndElement();
		}
	}
}

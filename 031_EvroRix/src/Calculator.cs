/*
 * Moves a calculator to and from XML, together with its input and output collections. FromXML
 * reads the short name and calculator data text, then hands the CalculatorInputs and
 * CalculatorOutputs child nodes to the collections' own FromXML. ToXML writes the same parts in
 * the same order inside a Calculator element.
 */
using System.Xml;

namespace EvroRix
{
	/// <summary>
	/// Summary description for Calculator.
	/// </summary>
	public class Calculator
	{
		#region Member Variables
		private string				m_shortName				= "";
		private string				m_calculatorData		= "";
		/// <summary>
		/// Both collections are created with the object, and FromXML adds to these same instances
		/// rather than replacing them. Loading twice into one calculator would add the same short
		/// names again, and OrderedDictionary.Add throws on a repeated key.
		/// </summary>
		private CalculatorInputs	m_inputs				= new CalculatorInputs();
		private CalculatorOutputs	m_outputs				= new CalculatorOutputs();
		#endregion

		#region Properties
		public string ShortName
		{
			get {return m_shortName;}
			set {m_shortName = value;}
		}
		public string CalculatorData
		{
			get {return m_calculatorData;}
			set {m_calculatorData = value;}
		}
		public CalculatorInputs Inputs
		{
			get {return m_inputs;}
			set {m_inputs = value;}
		}
		public CalculatorOutputs Outputs
		{
			get {return m_outputs;}
			set {m_outputs = value;}
		}

		#endregion

		/// <summary>
		/// XML Methods
		/// </summary>
		public void FromXML(XmlNode calculatorNode)
		{
			if(calculatorNode == null)
				return;

			m_shortName				= GlobalDefinitions.GetNodeTextValueFromPath(calculatorNode, "ShortName");
			m_calculatorData		= GlobalDefinitions.GetNodeTextValueFromPath(calculatorNode, "CalculatorData");

			XmlNode userValuesNode = calculatorNode.SelectSingleNode("CalculatorInputs");
			// SelectSingleNode gives null when there is no CalculatorInputs child, and the
			// collection's FromXML then returns without change.
			m_inputs.FromXML(userValuesNode);

			XmlNode calcValuesNode = calculatorNode.SelectSingleNode("CalculatorOutputs");
			m_outputs.FromXML(calcValuesNode);
		}

		/// <summary>
		/// To XML Methods
		/// </summary>
		public void ToXML(XmlWriter writer)
		{
			if(writer == null)
				return;

			writer.WriteStartElement("Calculator");
			GlobalDefinitions.WriteXMLElementValue(writer, "ShortName",			m_shortName);
			GlobalDefinitions.WriteXMLElementValue(writer, "CalculatorData",	m_calculatorData);

			m_inputs.ToXML(writer);
			m_outputs.ToXML(writer);

			writer.WriteEndElement();
		}
	}
}

/*
 * Keeps calculator outputs in an OrderedDictionary keyed by short name, preserving document order.
 * FromXML builds one CalculatorOutput for each CalculatorOutput child, and ToXML writes the
 * entries back in insertion order inside a CalculatorOutputs element.
 */
using System.Collections;
using System.Collections.Specialized;
using System.Xml;

namespace EvroRix
{
	/// <summary>
	/// Summary description for CalculatorOutputs.
	/// </summary>
	public class CalculatorOutputs : System.Collections.Specialized.OrderedDictionary
	{
		/// <summary>
		/// XML Methods
		/// </summary>
		public void FromXML(XmlNode calculatorOutputsNode)
		{
			if(calculatorOutputsNode == null)
				return;

			XmlNodeList nodes = calculatorOutputsNode.SelectNodes("CalculatorOutput");
			foreach(XmlNode calculatorOutputNode in nodes)
			{
				CalculatorOutput calcOutput = new CalculatorOutput();
				calcOutput.FromXML(calculatorOutputNode);
				// Rows with an empty name, such as separators, are skipped. A repeated non-empty
				// name makes Add throw and stops the load.
				if(calcOutput.ShortName != "")
					this.Add(calcOutput.ShortName, calcOutput);
			}
		}

		/// <summary>
		/// To XML Methods
		/// </summary>
		public void ToXML(XmlWriter writer)
		{
			if(writer == null)
				return;

			writer.WriteStartElement("CalculatorOutputs");
			IDictionaryEnumerator enu = this.GetEnumerator();
			while(enu.MoveNext())
			{
				// The cast holds because FromXML adds only CalculatorOutput values.
				CalculatorOutput calcOutput = (CalculatorOutput)enu.Value;
				calcOutput.ToXML(writer);
			}
			writer.WriteEndElement();
		}
	}
}

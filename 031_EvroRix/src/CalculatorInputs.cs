/*
 * Keeps calculator inputs in an OrderedDictionary keyed by short name, preserving document order.
 * FromXML builds one CalculatorInput for each CalculatorInput child, and ToXML writes the entries
 * back in insertion order inside a CalculatorInputs element.
 */
using System.Collections;
using System.Collections.Specialized;
using System.Xml;

namespace EvroRix
{
	/// <summary>
	/// Summary description for CalculatorInputs.
	/// </summary>
	public class CalculatorInputs : System.Collections.Specialized.OrderedDictionary
	{
		/// <summary>
		/// XML Methods
		/// </summary>
		public void FromXML(XmlNode calculatorInputsNode)
		{
			if(calculatorInputsNode == null)
				return;

			XmlNodeList nodes = calculatorInputsNode.SelectNodes("CalculatorInput");
			foreach(XmlNode userValueNode in nodes)
			{
				CalculatorInput userValue = new CalculatorInput();
				userValue.FromXML(userValueNode);
				// Rows with an empty name, including separators, are skipped. A second non-empty
				// row with the same name makes Add throw, which stops the load partway.
				if(userValue.ShortName != "")
					this.Add(userValue.ShortName, userValue);
			}
		}

		/// <summary>
		/// To XML Methods
		/// </summary>
		public void ToXML(XmlWriter writer)
		{
			if(writer == null)
				return;

			writer.WriteStartElement("CalculatorInputs");
			IDictionaryEnumerator enu = this.GetEnumerator();
			while(enu.MoveNext())
			{
				// The cast holds because FromXML adds only CalculatorInput values.
				CalculatorInput userValue = (CalculatorInput)enu.Value;
				userValue.ToXML(writer);
			}
			
			writer.WriteEndElement();
		}
	}
}

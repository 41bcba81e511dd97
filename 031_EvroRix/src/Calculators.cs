/*
 * Keeps calculators in an OrderedDictionary keyed by short name. FromXML reads each Calculator
 * child through Calculator.FromXML, and ToXML writes them back in insertion order inside a
 * Calculators element.
 */
using System.Collections;
using System.Collections.Specialized;
using System.Xml;

namespace EvroRix
{
	/// <summary>
	/// Summary description for Calculators.
	/// </summary>
	public class Calculators : System.Collections.Specialized.OrderedDictionary
	{
		/// <summary>
		/// XML Methods
		/// </summary>
		public void FromXML(XmlNode calculatorsNode)
		{
			if(calculatorsNode == null)
				return;

			XmlNodeList nodes = calculatorsNode.SelectNodes("Calculator");
			foreach(XmlNode node in nodes)
			{
				Calculator calculator = new Calculator();
				calculator.FromXML(node);

				// There is no empty-name check here, unlike the input and output collections, so
				// every Calculator node is added. A repeated ShortName makes Add throw.
				this.Add(calculator.ShortName, calculator);
			}
		}

		/// <summary>
		/// To XML Methods
		/// </summary>
		public void ToXML(XmlWriter writer)
		{
			if(writer == null)
				return;

			writer.WriteStartElement("Calculators");
			IDictionaryEnumerator enu = this.GetEnumerator();
			while(enu.MoveNext())
			{
				Calculator calculator = (Calculator)enu.Value;
				calculator.ToXML(writer);
			}
			writer.WriteEndElement();
		}
	}
}

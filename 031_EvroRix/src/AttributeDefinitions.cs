using System;
using System.Collections;
using System.Collections.Specialized;
using System.Xml;

namespace EvroRix
{
	/// <summary>
	/// The purpose of this class is to cut down on the amount of code that is
	/// dependent on the reference names.
	/// </summary>
	public class AttributeDefinitions : System.Collections.Specialized.OrderedDictionary
	{
		/// <summary>
		/// XML Methods
		/// </summary>
		public void FromXML(XmlNode attributeDefintionsNode)
		{
			if(attributeDefintionsNode == null)
				return;

			XmlNodeList nodes = attributeDefintionsNode.SelectNodes("AttributeDefinition");
			foreach(XmlNode attributeDefNode in nodes)
			{
				AttributeDefinition attrDef = new AttributeDefinition();
				attrDef.FromXML(attributeDefNode);

				// The first definition with a given InternalName wins; later duplicates are
				// dropped silently instead of throwing from Add.
				if(!this.Contains(attrDef.InternalName))
					this.Add(attrDef.InternalName, attrDef);
			}
		}

		/// <summary>
		/// To XML Methods
		/// </summary>
		public void ToXML(XmlWriter writer)
		{
			if(writer == null)
				return;

			writer.WriteStartElement("AttributeDefinitions");
			// OrderedDictionary enumerates in insertion order, so definitions are written back in
			// the order they were read.
			IDictionaryEnumerator enu = this.GetEnumerator();
			while(enu.MoveNext())
			{
				((AttributeDefinition)enu.Value).ToXML(writer);
			}
			writer.WriteEndElement();
		}
	}
}

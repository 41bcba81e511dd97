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
	public class CostObjectAttributes : System.Collections.Specialized.OrderedDictionary
	{


		/// <summary>
		/// XML Methods
		/// </summary>
		public void FromXML(XmlNode attributesNode)
		{
			if(attributesNode == null)
				return;

			XmlNodeList nodes = attributesNode.SelectNodes("Attribute");
			foreach(XmlNode attributeNode in nodes)
			{
				CostObjectAttribute attribute = new CostObjectAttribute();
				attribute.FromXML(attributeNode);

				// The definition is looked up in TempAttributeDefinitions, so those must be loaded
				// before any attributes are read.
				AttributeDefinition definition = (AttributeDefinition)ApplicationSpace.Workspace.Project.TempAttributeDefinitions[attribute.InternalName];

				// make sure definition is valid.
				if(definition == null)
				{
					// An attribute whose definition is unknown stops the whole load, leaving
					// earlier attributes already added.
					throw new Exception("AttributeDefinition: \"" + attribute.InternalName + "\" is not found!");
				}

				// set economic base year to current year for attributes based on currency data type if it is not set already
				if(attribute.EconomicBaseYear == DateTime.MinValue && ApplicationSpace.Workspace.DataTypes.IsCurrency(definition.DataType))
					attribute.EconomicBaseYear = DateTime.Now; 

				// Attributes without an InternalName are not kept; a duplicate name makes Add
				// throw.
				if(attribute.InternalName != "")
					this.Add(attribute.InternalName, attribute);
			}
		}

		/// <summary>
		/// To XML Methods
		/// </summary>
		public void ToXML(XmlWriter writer)
		{
			if(writer == null)
				return;

			writer.WriteStartElement("Attributes");
			IDictionaryEnumerator enu = this.GetEnumerator();
			while(enu.MoveNext())
			{
				CostObjectAttribute attribute = (CostObjectAttribute)enu.Value;
				attribute.ToXML(writer);
			}
			writer.WriteEndElement();
		}


		/// <summary>
		/// Items without an InternalName are never added by FromXML, so there is nothing to remove
		/// for them.
		/// </summary>
		public void Delete (CostObjectAttribute attribute)
		{
			if (attribute.InternalName != "")
				this.Remove(attribute.InternalName);
		}


	}
}

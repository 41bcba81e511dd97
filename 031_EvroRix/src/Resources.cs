/*
 * Reads and writes resource pools as XML. Resources holds Resource objects in insertion order,
 * keyed by DefinitionName. Each Resource reads only the first Resources/Resource child of its
 * ResourcePool element, and its ResourceProperties keep only LinearMultiplier children, renamed to
 * Multiplier and typed as Number. Writing emits a ResourcePools element in which each pool repeats
 * its DefinitionName and Name both at pool level and inside its Resource element.
 */
using System.Collections.Specialized;
using System.Xml;

namespace EvroRix
{
	public class Resource
	{
		public string DefinitionName { get; set; }
		public string Name { get; set; }
        public ResourceProperties ResourceProperties { get; set; }
		public Resource()
		{
			DefinitionName = string.Empty;
			Name = string.Empty;
			ResourceProperties = new ResourceProperties();
		}
		public void FromXML(XmlNode resourcepoolNode)
		{
            // A null node leaves the defaults: empty names and no properties.
            if (resourcepoolNode == null) return;

            // Only the first Resource is read, and the names come from it, not from the pool-level
            // elements that ToXML also writes.
            XmlNode n = resourcepoolNode.SelectSingleNode("Resources/Resource");
            if (n == null) return;

            DefinitionName = GlobalDefinitions.GetNodeTextValueFromPath(n, "DefinitionName");
            Name = GlobalDefinitions.GetNodeTextValueFromPath(n, "Name");

            ResourceProperties.FromXML(n);
		}
		public void ToXML(XmlWriter writer)
		{
            if (writer == null) return;
			// Pool-level and Resource-level names are both written, and FromXML reads back the
			// Resource-level pair.
			writer.WriteStartElement("ResourcePool");
				GlobalDefinitions.WriteXMLElementValue(writer, "DefinitionName", DefinitionName);
				GlobalDefinitions.WriteXMLElementValue(writer, "Name", Name);
				writer.WriteStartElement("Resources");
				writer.WriteStartElement("Resource");
					GlobalDefinitions.WriteXMLElementValue(writer,"DefinitionName", DefinitionName);
					GlobalDefinitions.WriteXMLElementValue(writer,"Name", Name);
					ResourceProperties.ToXML(writer);
				writer.WriteEndElement();
				writer.WriteEndElement();
			writer.WriteEndElement();
		}
        /// <summary>
        /// Builds a column key from the activity name, this resource's Name and the input name; for
        /// example "Mix", "Water" and "Qty" give "Mix_Water_Qty".
        /// </summary>
        public string GetColumnNameForInput(string actName, string inputName) { return actName + "_" + Name + "_" + inputName; }
	}
	public class Resources : OrderedDictionary
	{
		public void FromXML(XmlNode resourcesNode)
		{
            if (resourcesNode == null) return;
			// OrderedDictionary.Add throws ArgumentException on a duplicate DefinitionName, which
			// stops the loop partway.
			foreach(XmlNode resourcepoolNode in resourcesNode.SelectNodes("ResourcePool")) // resource pool
			{
				Resource r = new Resource();
				r.FromXML(resourcepoolNode);
				// A pool whose Resource has an empty DefinitionName is dropped.
				if(r.DefinitionName != "")
					Add(r.DefinitionName, r);
			}
		}
		public void ToXML(XmlWriter writer)
		{
            if (writer == null) return;
            writer.WriteStartElement("ResourcePools");
			// Pools are written in the order they were added.
			foreach(Resource r in Values) 
				r.ToXML(writer);
			writer.WriteEndElement();
		}
	}
    public class ResourceProperty
    {
        public string XMLNodeName { get; set; }
        public string Name { get; set; }
        public string DataType { get; set; }
        public string Value { get; set; }
        public string Units { get; set; }
        public string Country { get; set; }
        /// <summary>
        /// Defaults to DateTime.MinValue; FromXML and ToXML neither read nor write it.
        /// </summary>
        public System.DateTime EconomicBaseYear { get; set; }
        public ResourceProperty()
        {
            XMLNodeName = string.Empty;
            Name = string.Empty;
            DataType = "Text";
            Value = string.Empty;
            Units = string.Empty;
            Country = string.Empty;
            EconomicBaseYear = System.DateTime.MinValue;
        }
        public void FromXML(XmlNode resourcePropertyNode)
        {
            if (resourcePropertyNode == null) return;

            // XMLNodeName keeps the element name so ToXML writes LinearMultiplier back, even
            // though the key becomes Multiplier.
            XMLNodeName = resourcePropertyNode.Name;
            Name = XMLNodeName;

            if (XMLNodeName == "LinearMultiplier")
            {
                Name = "Multiplier";
                DataType = "Number";
            }

            Value = GlobalDefinitions.GetNodeTextValue(resourcePropertyNode);
        }
        public void ToXML(XmlWriter writer)
        {
            if (writer == null) return;
            // A null Value still produces an element, written empty.
            if (Value != null)
                GlobalDefinitions.WriteXMLElementValue(writer, XMLNodeName, Value);
            else
                GlobalDefinitions.WriteXMLElementValue(writer, XMLNodeName, string.Empty);
        }
    }
    public class ResourceProperties : OrderedDictionary
    {
        public void FromXML(XmlNode resourceNode)
        {
            if (resourceNode == null) return;

            foreach (XmlNode n in resourceNode.ChildNodes)
            {
                // Every LinearMultiplier is keyed as "Multiplier", so a second one in the same
                // Resource makes Add throw.
                if (n.Name == "LinearMultiplier")
                {
                    ResourceProperty rp = new ResourceProperty();
                    rp.FromXML(n);
                    if (rp.Name != "")
                        Add(rp.Name, rp);
                }
            }
        }
        /// <summary>
        /// Writes properties straight into the element the caller has open, which is Resource in
        /// Resource.ToXML, with no wrapper element.
        /// </summary>
        public void ToXML(XmlWriter writer)
        {
            if (writer == null) return;
            foreach (ResourceProperty rp in Values)
                rp.ToXML(writer);
        }
    }
}

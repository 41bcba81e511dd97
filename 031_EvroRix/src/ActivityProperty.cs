/*
 * Reads and writes the per-activity properties that sit as child elements of an activity element.
 * ActivityProperties.FromXML walks the element's direct children and keeps only LinearMultiplier.
 * ActivityProperty.FromXML takes that element's name and text, and the entry is stored under the
 * key Multiplier. ToXML writes each kept property back under its original element name, so the
 * Multiplier rename never reaches the output.
 */
using System;
using System.Collections;
using System.Xml;

namespace EvroRix
{
    public class ActivityProperty
    {
        #region Public Properties

        public string XMLNodeName { get; set; }
        public string Name { get; set; }
        public string DataType { get; set; }
        public string Value { get; set; }
        public string Units { get; set; }
        public string Country { get; set; }
        public DateTime EconomicBaseYear { get; set; }

        #endregion

        /// <summary>
        /// These defaults apply to anything FromXML does not set. DataType stays "Text" except for
        /// LinearMultiplier, and Units, Country and EconomicBaseYear are never read from XML.
        /// </summary>
        public ActivityProperty()
        {
            XMLNodeName = string.Empty;
            Name = string.Empty;
            DataType = "Text";
            Value = string.Empty;
            Units = string.Empty;
            this.Country = string.Empty;
            this.EconomicBaseYear = DateTime.MinValue;
        }

        public void FromXML(System.Xml.XmlNode activityPropertyNode)
        {
            if (activityPropertyNode == null)
                return;

            // XMLNodeName keeps the element name for writing, while Name becomes the dictionary
            // key; the two differ only for LinearMultiplier.
            XMLNodeName = activityPropertyNode.Name;
            Name = XMLNodeName;
            if (XMLNodeName == "LinearMultiplier")
            {
                Name = "Multiplier";
                DataType = "Number";
            }

            Value = GlobalDefinitions.GetNodeTextValue(activityPropertyNode);
        }

        public void ToXML(System.Xml.XmlWriter writer)
        {
            if (writer == null)
                return;

            // A null Value is written as an empty element rather than skipped, so the element is
            // present in the output either way.
            if (Value != null)
            {
                GlobalDefinitions.WriteXMLElementValue(writer, XMLNodeName, Value);
            }
            else
            {
                GlobalDefinitions.WriteXMLElementValue(writer, XMLNodeName, string.Empty);
            }
        }
    }

    public class ActivityProperties : System.Collections.Specialized.OrderedDictionary
    {
        #region Read and Save Values

        /// <summary>
        /// Set class properties from xml node
        /// </summary>
        public void FromXML(System.Xml.XmlNode activityNode)
        {
            if (activityNode == null)
                return;

            foreach (System.Xml.XmlNode propertyNode in activityNode.ChildNodes)
            {
                if (propertyNode.Name != "LinearMultiplier")
                    continue;

                ActivityProperty property = new ActivityProperty();

                property.FromXML(propertyNode);
                // A second LinearMultiplier child produces the same key, Multiplier, and makes Add
                // throw ArgumentException.
                if (property.Name != "")
                    this.Add(property.Name, property);
            }
        }

        /// <summary>
        /// Save class properties to xml node format
        /// </summary>
        public void ToXML(System.Xml.XmlWriter writer)
        {
            if (writer == null)
                return;

            // No enclosing element is written here, so the properties land directly inside
            // whatever element the caller has open.
            IDictionaryEnumerator enumerator = this.GetEnumerator();
            while (enumerator.MoveNext())
            {
                ActivityProperty property = (ActivityProperty)enumerator.Value;
                property.ToXML(writer);
            }
        }

        #endregion
    }
}

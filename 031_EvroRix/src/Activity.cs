/*
 * Maps an activity element of an XML document to an object and back. Activity.FromXML reads the
 * DefinitionName and Name child texts, passes the same element to ActivityProperties and its
 * ResourcePools child to Resources. ToXML writes them back in that order inside an Activity
 * element. Activities keeps the parsed activities keyed by DefinitionName.
 */
using System.Collections;
using System.Xml;

namespace EvroRix
{
    public class Activity
    {
        #region Public Properties

        public string DefinitionName { get; set; }
        public string Name { get; set; }
        public ActivityProperties ActivityProperties { get; set; }
        public Resources Resources { get; set; }

        #endregion

        public Activity()
        {
            DefinitionName = string.Empty;
            Name = string.Empty;

            this.ActivityProperties = new ActivityProperties();
            this.Resources = new Resources();
        }

        /// <summary>
        /// A null node leaves the constructor defaults in place. ActivityProperties receives the
        /// element itself, not a child, because it scans the element's direct children.
        /// </summary>
        public void FromXML(System.Xml.XmlNode activityNode)
        {
            if (activityNode == null)
                return;

            DefinitionName = GlobalDefinitions.GetNodeTextValueFromPath(activityNode, "DefinitionName");
            Name = GlobalDefinitions.GetNodeTextValueFromPath(activityNode, "Name");

            this.ActivityProperties.FromXML(activityNode);

            // When there is no ResourcePools child, SelectSingleNode returns null, and that null
            // goes to Resources unchanged.
            System.Xml.XmlNode resourcePoolsNode = activityNode.SelectSingleNode("ResourcePools");
            this.Resources.FromXML(resourcePoolsNode);
        }

        public void ToXML(System.Xml.XmlWriter writer)
        {
            if (writer == null)
                return;

            writer.WriteStartElement("Activity");

            GlobalDefinitions.WriteXMLElementValue(writer, "DefinitionName", DefinitionName);
            GlobalDefinitions.WriteXMLElementValue(writer, "Name", Name);

            this.ActivityProperties.ToXML(writer);
            this.Resources.ToXML(writer);

            writer.WriteEndElement();
        }

        /// <summary>
        /// Joins the activity name and the input name with an underscore: Name "Pump" and input
        /// "Flow" give "Pump_Flow".
        /// </summary>
        public string GetColumnNameForInput(string inputName)
        {
            return this.Name + "_" + inputName;
        }
    }

    public class Activities : System.Collections.Specialized.OrderedDictionary
    {
        #region Read and Save Values

        /// <summary>
        /// Set class properties from xml node
        /// </summary>
        public void FromXML(System.Xml.XmlNode activitiesNode)
        {
            if (activitiesNode == null)
                return;

            foreach (System.Xml.XmlNode activityNode in activitiesNode.SelectNodes("Activity"))
            {
                Activity act = new Activity();
                act.FromXML(activityNode);
                // Activities without a DefinitionName are dropped. A second activity with the same
                // DefinitionName makes Add throw ArgumentException.
                if (act.DefinitionName != "")
                    this.Add(act.DefinitionName, act);
            }
        }

        /// <summary>
        /// Save class properties to xml node format
        /// </summary>
        public void ToXML(System.Xml.XmlWriter writer)
        {
            if (writer == null)
                return;

            writer.WriteStartElement("Activities");
            // OrderedDictionary enumerates in insertion order, so activities are written in the
            // order they were read or added.
            IDictionaryEnumerator enumerator = this.GetEnumerator();
            while (enumerator.MoveNext())
            {
                Activity act = (Activity)enumerator.Value;
                act.ToXML(writer);
            }
            writer.WriteEndElement();
        }

        #endregion
    }
}

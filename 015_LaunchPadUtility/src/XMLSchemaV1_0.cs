// The classes of the .tpmap schema version 1.0 (TPWbsV1_0.xsd), for XmlSerializer.
using System.Xml.Serialization;

namespace LaunchPadUtility.XMLSchemaV1_0
{
    [XmlRoot("TPWbs")]
    public class TPWbs
    {
        public string Name;
        public TPWbsMasterList WbsMasterList;
    }

    public class TPWbsMasterList
    {
        [XmlElement("WbsElement")] public TPWbsElement[] WbsElement;
    }

    public class TPWbsElements
    {
        [XmlElement("WbsElement")] public TPWbsElement[] WbsElement;
    }

    public class TPWbsElement
    {
        public string Name;
        public string Id;
        public string UniqueId;
        public int Order;
        public int Indent;
        public TPWbsElements WbsElements;
    }
}

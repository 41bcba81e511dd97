using System.Collections.Generic;
using System.Xml;

namespace Melnoro.Util
{
    /// <summary>An XML document with one root element, read and written as a string.</summary>
    public class PHXXMLDocument
    {
        private readonly XmlDocument _doc = new XmlDocument();

        public PHXXMLDocument()
        {
        }

        public PHXXMLDocument(string rootName)
        {
            _doc.AppendChild(_doc.CreateElement(rootName));
        }

        public string xml
        {
            get { return _doc.OuterXml; }
            set { _doc.LoadXml(value); }
        }

        public PHXXMLElement rootNode
        {
            get { return new PHXXMLElement(_doc.DocumentElement); }
        }
    }

    /// <summary>An XML element with the helpers the settings code reads and writes through.</summary>
    public class PHXXMLElement
    {
        private readonly XmlElement _element;

        public PHXXMLElement(XmlElement element)
        {
            _element = element;
        }

        public static explicit operator XmlElement(PHXXMLElement element)
        {
            return element._element;
        }

        public string name
        {
            get { return _element.Name; }
        }

        public string text
        {
            get { return _element.InnerText; }
        }

        public int intVal
        {
            get { return int.Parse(_element.InnerText); }
        }

        public IEnumerable<PHXXMLElement> elements
        {
            get
            {
                foreach (XmlNode node in _element.ChildNodes)
                    if (node is XmlElement)
                        yield return new PHXXMLElement((XmlElement)node);
            }
        }

        public string getAttribute(string name)
        {
            return _element.HasAttribute(name) ? _element.GetAttribute(name) : null;
        }

        public void setAttribute(string name, string value)
        {
            _element.SetAttribute(name, value);
        }

        public PHXXMLElement createNode(string name)
        {
            return new PHXXMLElement((XmlElement)_element.AppendChild(_element.OwnerDocument.CreateElement(name)));
        }

        public PHXXMLElement createNode(string name, string text)
        {
            PHXXMLElement node = createNode(name);
            node._element.InnerText = text ?? "";
            return node;
        }
    }
}

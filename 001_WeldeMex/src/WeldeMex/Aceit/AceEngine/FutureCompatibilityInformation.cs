/*
 * Gathers compatibility items and help texts keyed by integer id, and writes both as one XML tree.
 * Serialize nests an item-list element, in which each item writes itself, and a help-list element
 * with one child per dictionary entry. The outer element name comes from ClassXMLTag, which must
 * point to a zero-terminated byte string first.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;

namespace WeldeMex.Aceit.AceEngine
{
    public class FutureCompatibilityInformation
    {
        List<FutureCompatibilityItem> m_CompatibilityItems;
        Dictionary<int, string> m_RtfHelpDictionary;

        public static unsafe sbyte* ClassXMLTag;

        public FutureCompatibilityInformation()
        {
            m_CompatibilityItems = new List<FutureCompatibilityItem>();
            m_RtfHelpDictionary = new Dictionary<int, string>();
        }

        public List<FutureCompatibilityItem> CompatibilityItems { get { return m_CompatibilityItems; } }
        public Dictionary<int, string> RtfHelpDictionary { get { return m_RtfHelpDictionary; } }

        public unsafe void Serialize(XmlWriter Writer)
        {
            if (Writer != null)
            {
                Writer.WriteStartElement(new string(ClassXMLTag));
                Writer.WriteStartElement(new string(Module1._FutureCompatibilityItemListTag));
                foreach (FutureCompatibilityItem index in m_CompatibilityItems)
                    index.Serialize(Writer);
                Writer.WriteEndElement();
                Writer.WriteStartElement(new string(Module1._RtfHelpItemListTag));
                // Entries are written in the dictionary's enumeration order, each as its own
                // element carrying the id as an attribute.
                foreach (KeyValuePair<int, string> dictionary in m_RtfHelpDictionary)
                {
                    Writer.WriteStartElement(new string(Module1._RtfHelpItemTag));
                    int id = dictionary.Key;
                    Writer.WriteAttributeString(new string(Module1._IdTag), id.ToString());
                    // Help text is stored as Base64 of its UTF-8 bytes, so any characters survive
                    // as element content; for example, "ab" becomes bytes 61 62 and is written as
                    // YWI=.
                    Writer.WriteValue(Convert.ToBase64String(Encoding.UTF8.GetBytes(dictionary.Value)));
                    Writer.WriteEndElement();
                }
                Writer.WriteEndElement();
                Writer.WriteEndElement();
            }
        }
    }
}

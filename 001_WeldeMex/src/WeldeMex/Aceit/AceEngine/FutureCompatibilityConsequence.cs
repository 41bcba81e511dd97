/*
 * Reads and writes one compatibility consequence as a single XML element whose values are all
 * attributes: minimum version, severity, blocking level, message text and help id. Deserialize
 * fills the fields from a node, and Serialize writes them back under ClassXMLTag, with attribute
 * names taken from Module1's tag pointers. The properties are read-only, so in the shown code
 * these two methods are the only way the values change.
 */
using System;
using System.Xml;
using WeldeMex.Aceit.Util;
using WeldeMex.Aceit.Util.Wpf;
using static WeldeMex.Aceit.AceEngine.CompatibilityError;

namespace WeldeMex.Aceit.AceEngine
{
        public class FutureCompatibilityConsequence : ViewModelBase
        {
        /// <summary>
        /// None is the field's default and is never written out as an attribute.
        /// </summary>
        public enum BlockingLevelEnum
            {
                None,
                Save,
                Open
            }

            Version m_MinVersion;
            SeverityEnum? m_Severity;
            BlockingLevelEnum m_BlockingLevel;
            string m_Message;
            int m_RtfHelpID;

            /// <summary>
            /// Must point to a zero-terminated byte string before Serialize runs, since new
            /// string(sbyte*) reads up to the first zero byte.
            /// </summary>
            public static unsafe sbyte* ClassXMLTag;

            public FutureCompatibilityConsequence()
            {
                m_MinVersion = null;
                m_Severity = null;
                m_Message = null;
                m_RtfHelpID = 0;
            }

            public Version MinVersion { get { return m_MinVersion; } }
            public SeverityEnum? Severity { get { return m_Severity; } }
            public BlockingLevelEnum BlockingLevel { get { return m_BlockingLevel; } }
            public string Message { get { return m_Message; } }
            public int RtfHelpID { get { return m_RtfHelpID; } }

            /// <summary>
            /// A null node leaves every field untouched. Otherwise each value is looked up as an
            /// attribute by name, so attribute order in the XML does not matter. MinVersion,
            /// Severity, Message and RtfHelpID are reset first, so a missing attribute leaves them
            /// null or 0.
            /// </summary>
            public unsafe void Deserialize(XmlNode ConsequenceNode)
            {
                if (ConsequenceNode != null)
                {
                    m_MinVersion = (Version)null;
                    m_Severity = null;
                    m_Message = null;
                    m_RtfHelpID = 0;
                    
                    {
                        // Load all of our <MinimumVersion> information
                        XmlNode node = ConsequenceNode.Attributes.GetNamedItem(new string(Module1._StartingWithBuildTag));
                        // Version.TryParse sets the out field to null on failure, so text such as
                        // "abc" leaves no minimum version, while "2.1.0" gives 2.1.0.
                        if (node != null)
                            Version.TryParse(node.InnerText, out m_MinVersion);
                    }
                    
                    {
                        // Load all of our <Severity> information
                        XmlNode node = ConsequenceNode.Attributes.GetNamedItem(new string(Module1._SeverityTag));
                        if (node != null)
                        {
                            // Enum.TryParse accepts member names and numeric text. On failure the
                            // field is not assigned, so an empty or unknown value leaves Severity
                            // null.
                            SeverityEnum level = 0;
                            if (System.Enum.TryParse(node.InnerText, out level))
                                m_Severity = level;
                        }
                    }
                    
                    {
                        // Load all of our <BlockingLevel> information
                        XmlNode node = ConsequenceNode.Attributes.GetNamedItem(new string(Module1._BlockingLevelTag));
                        if (node != null)
                        {
                            BlockingLevelEnum level = BlockingLevelEnum.None;
                            if (System.Enum.TryParse(node.InnerText, out level))
                                m_BlockingLevel = level;
                        }
                    }
                    
                    {
                        // Load all of our <Message> information
                        XmlNode node = ConsequenceNode.Attributes.GetNamedItem(new string(Module1._MessageTag));
                        // Message keeps the raw attribute text, including an empty string.
                        if(node != null)
                            m_Message = node.InnerText;
                    }
                    
                    {
                        // Load all of our <RtfHelpID> information
                        XmlNode node = ConsequenceNode.Attributes.GetNamedItem(new string(Module1._RtfHelpIdTag));
                        // Unparseable text yields 0 through int.TryParse, the same result as an
                        // absent attribute.
                        if(node!= null)
                            int.TryParse(node.InnerText, out m_RtfHelpID);
                    }
                }
            }

            /// <summary>
            /// A null writer writes nothing. Optional attributes are skipped when unset, so
            /// Deserialize reading this element back treats them as absent.
            /// </summary>
            public unsafe void Serialize(XmlWriter Writer)
            {
                if (Writer != null)
                {
                    Writer.WriteStartElement(new string(ClassXMLTag));
                    if (m_MinVersion != (Version)null)
                        Writer.WriteAttributeString(new string(Module1._StartingWithBuildTag), m_MinVersion.ToString());
                    // Written even when null: a null Nullable formats as an empty string, which
                    // Deserialize reads back as no severity.
                    Writer.WriteAttributeString(new string(Module1._SeverityTag), m_Severity.ToString());
                    BlockingLevelEnum blockingLevel = m_BlockingLevel;
                    // None is omitted, matching the field's default.
                    if (blockingLevel != BlockingLevelEnum.None)
                        Writer.WriteAttributeString(new string(Module1._BlockingLevelTag), blockingLevel.ToString());
                    Writer.WriteAttributeString(new string(Module1._MessageTag), m_Message);
                    int rtfHelpID = m_RtfHelpID;
                    // The id is always written, so a value of 0 appears explicitly.
                    Writer.WriteAttributeString(new string(Module1._RtfHelpIdTag), rtfHelpID.ToString());
                    Writer.WriteEndElement();
                }
            }
        }
}

/*
 * Models one compatibility item: summary, description, required build, version wording and an
 * ordered list of consequences. Serialize writes the item as one element with its own attributes,
 * then nests each consequence's element inside it. GetConsequence chooses which consequence
 * applies to a given version.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using WeldeMex.Aceit.Util;
using WeldeMex.Aceit.Util.Wpf;

namespace WeldeMex.Aceit.AceEngine
{
    public class FutureCompatibilityItem : ViewModelBase
    {
        string m_Summary;
        string m_Description;
        Version m_BuildRequired;
        string m_VersionDescription;
        List<FutureCompatibilityConsequence> m_Consequences;

        public static unsafe sbyte* ClassXMLTag;

        public FutureCompatibilityItem()
        {
            m_Consequences = new List<FutureCompatibilityConsequence>();
            m_Summary = null;
            m_Description = null;
            m_BuildRequired = null;
            m_VersionDescription = null;
        }

        public string Summary { get { return m_Summary; } }
        public string Description { get { return m_Description; } }
        public Version BuildRequired { get { return m_BuildRequired; } }
        public string VersionDescription { get { return m_VersionDescription; } }

        public unsafe void Serialize(XmlWriter Writer)
        {
            if (Writer != null)
            {
                Writer.WriteStartElement(new string(ClassXMLTag));
                Writer.WriteAttributeString(new string(Module1._SummaryTag), m_Summary);
                Writer.WriteAttributeString(new string(Module1._DescriptionTag), m_Description);
                // BuildRequired is optional, while Summary, Description and VersionDescription are
                // always written.
                if (m_BuildRequired != (Version)null)
                    Writer.WriteAttributeString(new string(Module1._BuildRequiredTag), m_BuildRequired.ToString());
                Writer.WriteAttributeString(new string(Module1._VersionDescriptionTag), m_VersionDescription);
                foreach (FutureCompatibilityConsequence consequence in m_Consequences)
                    consequence.Serialize(Writer);
                Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Walks the list from last to first and returns the first non-null consequence whose
        /// MinVersion is at or below AceVersion. If none qualifies, it falls back to element 0,
        /// which may itself be null or have a higher minimum. It returns null for an empty list.
        /// Example: minimums 1.0, 2.0, 3.0 with AceVersion 2.5 skip 3.0 and return the 2.0 entry,
        /// while AceVersion 0.5 returns the 1.0 entry. AceVersion must be non-null whenever any
        /// entry has a MinVersion.
        /// </summary>
        public FutureCompatibilityConsequence GetConsequence(Version AceVersion)
        {
            for (int i = m_Consequences.Count - 1; i >= 0; --i)
            {
                FutureCompatibilityConsequence consequence = m_Consequences[i];
                
                if (consequence != null)
                {
                    if (consequence.MinVersion != (Version)null)
                    {
                        if (AceVersion.CompareTo(consequence.MinVersion) >= 0)
                            return consequence;
                    }
                }
            }
            if (m_Consequences.Count > 0)
                return m_Consequences[0];
            return (FutureCompatibilityConsequence)null;
        }
    }
}

/*
 * Reads the text of the Enabled element inside Legend into m_enabled, keeping it as a raw string,
 * and returns at the closing Legend tag.
 */
using System.Xml;

namespace VelvoMex
{
    /// <summary>
    /// data for the legend
    /// </summary>
    public class CLegend
    {
        public CLegend()
        {
            // Empty means no Enabled value was read; CChartModel.UpdateModel overwrites it when a
            // chart configuration is present.
            m_enabled = "";
        }

        public string m_enabled;

        /// <summary>
        /// Populate data for this class from XML file
        /// </summary>
        /// <param name="reader"></param>
        public void FromXML(XmlReader reader)
        {
            string currentStr = "";

            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    currentStr = reader.Name;
                }
                else if (reader.NodeType == XmlNodeType.Text)
                {
                    // Text of any other element inside Legend is ignored.
                    if (currentStr == "Enabled")
                    {
                        m_enabled = reader.Value;
                    }
                }
                else if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "Legend")
                {
                    return;
                }
            }
        }
    }
}

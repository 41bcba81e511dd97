/*
 * Holds a current value with its y value, marker size and a flag to hide other points, filled from
 * the text of matching child elements until the closing CurrentValue tag.
 */
using System;
using System.Xml;

namespace VelvoMex
{
    /// <summary>
    /// Data
    /// </summary>
    public class CCurentValue
    {
        public double m_value;
        public double m_yValue;
        public int m_markerSize;
        public bool m_hideOtherPoints;

        public CCurentValue()
        {
            m_value = 0;
            // NaN marks that no YValue element was read, which a real 0 could not show.
            m_yValue = Double.NaN;
            m_markerSize = 7;
            m_hideOtherPoints = false;
        }

        public void FromXML(XmlReader reader)
        {
            string currentStr = "";

            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    // Only the latest element name is kept, so text is matched to its nearest
                    // start tag; unknown names are ignored.
                    currentStr = reader.Name;
                    continue;
                }

                if (reader.NodeType == XmlNodeType.Text)
                {
                    switch (currentStr)
                    {
                        case "Value":
                            m_value = Globals.ConvertToDouble(reader.Value);
                            break;
                        case "YValue":
                            m_yValue = Globals.ConvertToDouble(reader.Value);
                            break;
                        case "MarkerSize":
                            m_markerSize = Globals.ConvertToInt(reader.Value);
                            break;
                        case "HideOtherPoints":
                            m_hideOtherPoints = Globals.ConvertToBool(reader.Value);
                            break;
                    }
                    continue;
                }

                // Returning here leaves the reader on the end tag for CChartModel.FromXML to move
                // past.
                if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "CurrentValue")
                {
                    return;
                }
            }
        }
    }

}

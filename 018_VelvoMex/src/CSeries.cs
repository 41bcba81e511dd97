/*
 * Collects the data series of a chart: each DataSeries element below Series is parsed into a new
 * CDataSeries and appended in document order until the closing Series tag.
 */
using System.Collections.Generic;
using System.Xml;

namespace VelvoMex
{
    /// <summary>
    /// Data for data-series
    /// </summary>
    public class CSeries
    {
        public CSeries()
        {
            m_vDataSeries = new List<CDataSeries>();
            // m_seriesMinMax is created empty and is not filled while reading XML.
            m_seriesMinMax = new SeriesMinMax();
        }

        public List<CDataSeries> m_vDataSeries;
        public SeriesMinMax m_seriesMinMax;

        /// <summary>
        /// from XML
        /// </summary>
        /// <param name="reader"></param>
        public void FromXML(XmlReader reader, string axisXDataType, string xDecimals, string axisYDataType, string yDecimals, string axisZDataType)
        {
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    if (reader.Name == "DataSeries")
                    {
                        CDataSeries dataSeries = new CDataSeries();
                        // The list is passed before the new series is added, so its name is
                        // checked only against earlier siblings.
                        dataSeries.FromXML(reader, axisXDataType, xDecimals, axisYDataType, yDecimals, axisZDataType, m_vDataSeries);
                        m_vDataSeries.Add(dataSeries);
                    }
                }
                else if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "Series")
                {
                    return;
                }
            }
        }
    }
}

/*
 * Reads one data series from an XmlReader positioned on a DataSeries element: the attribute loop
 * fills name, type and format strings, and nested DataPoints, TrendLines and Marker elements are
 * handed to their own parsers with the axis formats from the caller. Reading stops at the closing
 * DataSeries tag. A series name already used by an earlier series in the list gets spaces appended
 * until it is unique.
 */
using System.Collections.Generic;
using System.Xml;

namespace VelvoMex
{
    /// <summary>
    /// Data series
    /// </summary>
    public class CDataSeries
    {
        public CDataSeries()
        {
            m_renderAs = "";
            m_subChartType = "";
            m_dataType = "";
            // Decimals are stored as text, defaulting to "0".
            m_decimals = "0";
            m_seriesName = "";
            // line points
            m_dataPoints = new CDataPoints();

            // marker
            m_marker = new CMarker();

            // trendline
            m_trendline = new CTrendline();
        }

        public string m_renderAs;
        public string m_subChartType;
        public string m_dataType;
        public string m_decimals;
        public string m_seriesName;
        /// <summary>
        /// m_yearData and m_seriesTag are not set in the constructor and stay null when their
        /// attributes are absent.
        /// </summary>
        public string m_yearData;
        public string m_seriesTag;

        public CDataPoints m_dataPoints;
        public CMarker m_marker;
        public CTrendline m_trendline;

        /// <summary>
        /// From XML
        /// </summary>
        /// <param name="reader"></param>
        public void FromXML(XmlReader reader, string axisXDataType, string xDecimals, string axisYDataType, string yDecimals, string axisZDataType, List<CDataSeries> dataSeriesList)
        {
            // MoveToNextAttribute walks the current element's attributes first; once they are
            // exhausted it returns false and Read advances to the next node, so attributes and
            // child elements share one loop.
            while (reader.MoveToNextAttribute() || reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "DataPoints":
                            m_dataPoints.FromXML(reader, axisXDataType, xDecimals, axisYDataType, yDecimals, axisZDataType);
                            break;
                        case "TrendLines":
                            m_trendline.FromXML(reader);
                            break;
                        case "Marker":
                            m_marker.FromXML(reader);
                            break;
                    }
                }
                else if (reader.NodeType == XmlNodeType.Attribute)
                {
                    switch (reader.Name)
                    {
                        case "RenderAs":
                            m_renderAs = reader.Value;
                            break;
                        case "SubChartType":
                            m_subChartType = reader.Value;
                            break;
                        case "SeriesName":
                            m_seriesName = reader.Value;
                            if (m_seriesName != "")
                            {
                                // The list holds only earlier series because CSeries adds this one
                                // after parsing; with two earlier series named "Sales" and "Sales
                                // ", a third "Sales" becomes "Sales  " with two trailing spaces.
                                // Empty names skip this check.
                                while (dataSeriesList.Exists(s => s.m_seriesName == m_seriesName))
                                {
                                    m_seriesName += " ";
                                }
                            }
                            break;
                        case "DataType":
                            m_dataType = reader.Value;
                            break;
                        case "Decimals":
                            m_decimals = reader.Value;
                            break;
                        case "YearData":
                            m_yearData = reader.Value;
                            break;
                        case "Tag":
                            m_seriesTag = reader.Value;
                            break;
                    }
                }
                else if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "DataSeries")
                {
                    return;
                }
            }
        }
    }
}

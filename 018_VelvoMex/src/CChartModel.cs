/*
 * Builds one chart's settings from an XmlReader positioned on a Chart element, routing each known
 * child element to its part object and stopping at the closing Chart tag. Text of FindingData
 * becomes a table of rows, while text of ChartConfiguration is deserialized as JSON into
 * CChartRoot and copied back into palette, legend, title and series trendlines by UpdateModel.
 * Element order matters: Series takes the axis data types and decimals as they stand when it is
 * met, and UpdateModel changes only series read before it.
 */
using Newtonsoft.Json;
using System.Windows.Forms.DataVisualization.Charting;
using System.Xml;
using CChartRoot = VelvoMex.Model.CChartRoot;

namespace VelvoMex
{
    /// <summary>
    /// data of the chart
    /// </summary>
    public class CChartModel
    {
        /// <summary>
        /// Every part starts as an empty object, so a chart lacking an element keeps that part's
        /// defaults rather than null.
        /// </summary>
        public CChartModel()
        {
            m_globalSetting = new CGlobalSetting();
            m_title = new CTitle();
            m_axisX = new CAxisX();
            m_axisY = new CAxisY();
            m_series = new CSeries();
            m_legend = new CLegend();
            m_findingData = new CFindingData();

            // new model
            m_chartAppearance = new CChartAppearance();
            m_chartRoot = new CChartRoot();
            m_currentValue = new CCurentValue();
            m_statisticsPoints = new CStatisticsPoints();
        }

        public CGlobalSetting m_globalSetting;
        public CTitle m_title;
        public CAxisX m_axisX;
        public CAxisY m_axisY;
        public CSeries m_series;
        public CLegend m_legend;
        public CFindingData m_findingData;

        // new model
        public CChartAppearance m_chartAppearance;
        public CChartRoot m_chartRoot;
        public CCurentValue m_currentValue;
        public CStatisticsPoints m_statisticsPoints;

        /// <summary>
        /// construct data from xml element
        /// </summary>
        /// <param name="reader"></param>
        public void FromXML(XmlReader reader)
        {
            // Holds the latest start element's name so a following text node can be routed to
            // FindingData or ChartConfiguration.
            string currentStr = "";

            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    currentStr = reader.Name;

                    switch (reader.Name)
                    {
                        case "GlobalSetting":
                            m_globalSetting.FromXML(reader);
                            break;
                        case "Title":
                            m_title.FromXML(reader);
                            break;
                        case "AxisX":
                            m_axisX.FromXML(reader);
                            break;
                        case "AxisY":
                            m_axisY.FromXML(reader);
                            break;
                        case "Series":
                            // If AxisX or AxisY come after Series in the XML, the axis defaults
                            // are passed instead of the read values.
                            m_series.FromXML(reader, m_axisX.m_dataType, m_axisX.m_decimals, m_axisY.m_dataType, m_axisY.m_decimals, m_axisY.m_dataType);
                            break;
                        case "Legend":
                            m_legend.FromXML(reader);
                            break;
                        // new data
                        case "CurrentValue":
                            m_currentValue.FromXML(reader);
                            break;
                        case "StatisticsPoints":
                            m_statisticsPoints.FromXML(reader);
                            break;
                    }

                    continue;
                }

                if (reader.NodeType == XmlNodeType.Text)
                {
                    switch (currentStr)
                    {
                        case "FindingData":
                            // reader.Value already has one level of XML entities resolved;
                            // CFindingData replaces a further level before parsing the JSON.
                            m_findingData.FromJson(reader.Value);
                            break;
                        case "ChartConfiguration":
                            // chart configuration is stored as a json string
                            m_chartRoot = JsonConvert.DeserializeObject<CChartRoot>(reader.Value);

                            // Its values overwrite legend, title and trendline settings read from
                            // XML elements earlier in the same chart.
                            UpdateModel();

                            break;
                    }

                    continue;
                }

                if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "Chart")
                {
                    return;
                }
            }
        }

        /// <summary>
        /// MODEL UPDATE
        /// </summary>
        private void UpdateModel()
        {
            if (this.m_chartRoot.ChartConfiguration == null)
            {
                return;
            }
            else
            {
                // Enum.Parse is case-sensitive here and throws on a name that is not a
                // ChartColorPalette member; the exception ends up in the catch of
                // CChartsModel.FromXML, which then returns false.
                this.m_chartAppearance.ColorPalette = (ChartColorPalette)System.Enum.Parse(typeof(ChartColorPalette), this.m_chartRoot.ChartConfiguration.ChartAppearance.ColorPalette);
                this.m_legend.m_enabled = this.m_chartRoot.ChartConfiguration.Legend.Show.ToString();
                this.m_title.m_fontSize = this.m_chartRoot.ChartConfiguration.Title.FontSize;
                this.m_title.m_name = this.m_chartRoot.ChartConfiguration.Title.Name;

                foreach (CDataSeries ds in this.m_series.m_vDataSeries)
                {
                    ds.m_trendline.m_showR2 = this.m_chartRoot.ChartConfiguration.Trendline.ShowRSquare;
                    ds.m_trendline.m_showEquation = this.m_chartRoot.ChartConfiguration.Trendline.ShowTrendlineEquation;
                    // Clear then AddRange replaces the series' trendline types with the configured
                    // list instead of merging, so types read from a TrendLines element are
                    // dropped.
                    ds.m_trendline.m_types.Clear();
                    ds.m_trendline.m_types.AddRange(this.m_chartRoot.ChartConfiguration.Trendline.Types);
                }
            }
        }
    }
}

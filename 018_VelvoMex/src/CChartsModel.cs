/*
 * Keeps the list of chart models parsed from one XML string and applies trendline and display
 * changes across all of them. FromXML clears the list, then builds a CChartModel for every Chart
 * element below the root; any exception is swallowed and reported as false. Four of the change
 * methods update both the per-series trendline fields and, where the chart has one, its
 * ChartConfiguration, so the two copies stay in step; the others touch only one of the two.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;

namespace VelvoMex
{
    /// <summary>
    /// save chart parameter
    /// </summary>
    public class CChartsModel
    {
        public List<CChartModel> m_vChartModel;

        public CChartsModel()
        {
            m_vChartModel = new List<CChartModel>();
        }

        /// <summary>
        /// FromXML
        /// </summary>
        public bool FromXML(string xml)
        {
            try
            {
                // A null or empty string returns false before the list is cleared, so the
                // previously parsed charts stay in place.
                if (string.IsNullOrEmpty(xml))
                {
                    return false;
                }

                // The list is emptied up front, so if parsing fails midway the charts read before
                // the failure remain in it while false is returned.
                m_vChartModel.Clear();

                using (XmlReader reader = XmlReader.Create(new StringReader(xml)))
                {
                    // MoveToContent lands on the root element and the next Read steps past it, so
                    // only Chart elements below the root are picked up.
                    reader.MoveToContent();

                    while (reader.Read())
                    {
                        if (reader.NodeType == XmlNodeType.Element && reader.Name == "Chart")
                        {
                            CChartModel chartModel = new CChartModel();
                            // CChartModel.FromXML consumes the reader up to this chart's closing
                            // tag before the next chart is searched.
                            chartModel.FromXML(reader);
                            m_vChartModel.Add(chartModel);
                        }
                    }
                }
            }
            catch
            {
                // Every exception, including JSON and enum parse errors from a chart, is turned
                // into a false result.
                return false;
            }

            return true;
        }

        /// <summary>
        /// Support multiple trendline types
        /// </summary>
        public void AddTrendlineType(string trendlineType)
        {
            if (string.IsNullOrEmpty(trendlineType))
            {
                return;
            }

            foreach (CChartModel chartModel in m_vChartModel)
            {
                foreach (CDataSeries dataSeries in chartModel.m_series.m_vDataSeries)
                {
                    // The Contains check keeps each type at most once per series list.
                    if (!dataSeries.m_trendline.m_types.Contains(trendlineType))
                    {
                        dataSeries.m_trendline.m_types.Add(trendlineType);
                    }
                }

                // Charts without a ChartConfiguration are skipped here, while their series lists
                // above are still updated.
                if (chartModel.m_chartRoot.ChartConfiguration != null)
                {
                    if (!chartModel.m_chartRoot.ChartConfiguration.Trendline.Types.Contains(trendlineType))
                    {
                        chartModel.m_chartRoot.ChartConfiguration.Trendline.Types.Add(trendlineType);
                    }
                }
            }
        }

        /// <summary>
        /// Support multiple trendline types
        /// </summary>
        public void RemoveTrendlineType(string trendlineType)
        {
            if (string.IsNullOrEmpty(trendlineType))
            {
                return;
            }

            foreach (CChartModel chartModel in m_vChartModel)
            {
                foreach (CDataSeries dataSeries in chartModel.m_series.m_vDataSeries)
                {
                    if (dataSeries.m_trendline.m_types.Contains(trendlineType))
                    {
                        dataSeries.m_trendline.m_types.Remove(trendlineType);
                    }
                }

                if (chartModel.m_chartRoot.ChartConfiguration != null)
                {
                    // List.Remove drops only the first match and does nothing when the type is
                    // absent.
                    chartModel.m_chartRoot.ChartConfiguration.Trendline.Types.Remove(trendlineType);
                }
            }
        }

        /// <summary>
        /// Support trendline points for multiple trendline types
        /// </summary>
        public void EnableTrendlinePoints(bool enable)
        {
            foreach (CChartModel chartModel in m_vChartModel)
            {
                foreach (CDataSeries dataSeries in chartModel.m_series.m_vDataSeries)
                {
                    // Only the series fields change; no ChartConfiguration value is touched.
                    dataSeries.m_trendline.m_trendlinePoints.Enabled = enable;
                }
            }            
        }

        public void RemoveAllTrendlineTypes()
        {
            foreach (CChartModel chartModel in m_vChartModel)
            {
                foreach (CDataSeries dataSeries in chartModel.m_series.m_vDataSeries)
                {
                    // Only the per-series lists are cleared; ChartConfiguration.Trendline.Types
                    // keeps its entries.
                    dataSeries.m_trendline.m_types.Clear();
                }
            }
        }

        public void ChangeShowTrendlineEquation(bool showEquation)
        {
            foreach (CChartModel chartModel in m_vChartModel)
            {
                foreach (CDataSeries dataSeries in chartModel.m_series.m_vDataSeries)
                {
                    dataSeries.m_trendline.m_showEquation = showEquation;
                }

                if (chartModel.m_chartRoot.ChartConfiguration != null)
                {
                    chartModel.m_chartRoot.ChartConfiguration.Trendline.ShowTrendlineEquation = showEquation;
                }
            }
        }

        public void ChangeShowInputCurrentValue(bool showInputCurrentValue)
        {
            foreach (CChartModel chartModel in m_vChartModel)
            {
                if (chartModel.m_chartRoot.ChartConfiguration != null)
                {
                    // Only the configuration holds this flag, so charts without ChartConfiguration
                    // are left unchanged.
                    chartModel.m_chartRoot.ChartConfiguration.ShowDataAndStatistics.ShowInputCurrentValue = showInputCurrentValue;
                }
            }
        }

        public void ChangeShowTrendlineR2(bool showR2)
        {
            foreach (CChartModel chartModel in m_vChartModel)
            {
                foreach (CDataSeries dataSeries in chartModel.m_series.m_vDataSeries)
                {
                    dataSeries.m_trendline.m_showR2 = showR2;
                }

                if (chartModel.m_chartRoot.ChartConfiguration != null)
                {
                    chartModel.m_chartRoot.ChartConfiguration.Trendline.ShowRSquare = showR2;
                }
            }
        }
    }

}

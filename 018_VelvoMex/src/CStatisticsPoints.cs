/*
 * Holds the list of statistics points of a chart, read from StatisticsPoint elements until the
 * closing StatisticsPoints tag, each parsed by its own CStatisticsPoint.
 */
using System.Collections.Generic;
using System.Xml;

namespace VelvoMex
{
    public class CStatisticsPoints
    {
        public List<CStatisticsPoint> Points { get; set; }

        public CStatisticsPoints()
        {
            Points = new List<CStatisticsPoint>();
        }

        public void Clear()
        {
            Points.Clear();
        }

        public void FromXML(XmlReader reader)
        {
            // Clearing first makes a second StatisticsPoints element replace the earlier points
            // instead of adding to them.
            Points.Clear();

            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    if (reader.Name == "StatisticsPoint")
                    {
                        CStatisticsPoint statisticsPoint = new CStatisticsPoint();
                        statisticsPoint.FromXML(reader);
                        Points.Add(statisticsPoint);
                    }
                }
                else if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "StatisticsPoints")
                {
                    return;
                }
            }
        }
    }

}

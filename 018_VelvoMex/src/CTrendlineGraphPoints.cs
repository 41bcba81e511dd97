using System.Collections.Generic;
using Trendline;

namespace VelvoMex
{
    /// <summary>
    /// A point the user solved on the trendline in the Trendline Equation dialog.
    /// </summary>
    public class CTrendlineGraphPoint
    {
        public double m_xValue;
        public double m_yValue;
    }

    /// <summary>
    /// The dialog's solved points, with the trendline type they were solved on.
    /// </summary>
    public class CTrendlineGraphPoints
    {
        public TrendLineType m_trendlineType;
        public List<CTrendlineGraphPoint> m_graphPointList = new List<CTrendlineGraphPoint>();
    }

    /// <summary>
    /// Holder of the series' value range, which CSeries creates; nothing reads or fills it.
    /// </summary>
    public class SeriesMinMax
    {
    }
}

using System;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

namespace EvroRix
{
    /// <summary>
    /// The distribution finder's box plot: the selected column's values with whiskers at the
    /// WhiskerPercentile and 100 - WhiskerPercentile percentiles, the box at the quartiles.
    /// </summary>
    public class MyBoxPlotUserControl : EvroRixBaseControl
    {
        private Chart boxPlotChart = new Chart();

        public int PostPaintCountOnChartElement { get; set; }
        public int WhiskerPercentile { get; set; }

        public MyBoxPlotUserControl()
        {
            boxPlotChart.Dock = DockStyle.Fill;
            boxPlotChart.ChartAreas.Add(new ChartArea("ChartArea1"));
            Controls.Add(boxPlotChart);
        }

        public Chart GetChart()
        {
            return boxPlotChart;
        }

        public void SetChartAxisLabelStyle()
        {
            boxPlotChart.ChartAreas[0].AxisY.LabelStyle.Format = "N" + ApplicationSpace.ApplicationOptions.Decimal;
        }

        public void UpdateContext()
        {
            UpdateStatChart();
        }

        /// <summary>Draws the box of the current column's values; nothing when they are not numbers.</summary>
        public void UpdateStatChart()
        {
            boxPlotChart.Series.Clear();
            DistributionDataLogic data = DistributionFinderUserControl.m_dataLogic;
            if (!data.IsValidYData() || data.YValues == null || data.YValues.Length == 0)
            {
                return;
            }

            double[] sorted = data.YValues.OrderBy(v => v).ToArray();
            double low = Percentile(sorted, WhiskerPercentile), high = Percentile(sorted, 100 - WhiskerPercentile);
            double q1 = Percentile(sorted, 25), q3 = Percentile(sorted, 75), median = Percentile(sorted, 50);
            // The whisker runs from low to high; the box is drawn as its outline from q1 to q3.
            Series whisker = new Series { Name = "Whisker", ChartType = SeriesChartType.Line };
            whisker.Points.AddXY(1, low);
            whisker.Points.AddXY(1, high);
            Series box = new Series { Name = data.ColumnName, ChartType = SeriesChartType.Line };
            foreach (double[] corner in new[] { new[] { 0.8, q1 }, new[] { 1.2, q1 }, new[] { 1.2, q3 }, new[] { 0.8, q3 }, new[] { 0.8, q1 } })
            {
                box.Points.AddXY(corner[0], corner[1]);
            }
            Series marks = new Series { Name = "Median and Average", ChartType = SeriesChartType.Point };
            marks.Points.AddXY(1, median);
            marks.Points.AddXY(1, sorted.Average());
            boxPlotChart.Series.Add(whisker);
            boxPlotChart.Series.Add(box);
            boxPlotChart.Series.Add(marks);
        }

        private static double Percentile(double[] sorted, double percent)
        {
            double position = (sorted.Length - 1) * percent / 100.0;
            int lower = (int)Math.Floor(position);
            int upper = (int)Math.Ceiling(position);
            return sorted[lower] + (sorted[upper] - sorted[lower]) * (position - lower);
        }
    }
}

/*
 * Draws one column of sample values either as a frequency histogram or as an empirical CDF on a
 * single chart, and overlays Normal, LogNormal and Triangular curves fitted to the same values.
 * The sample values, bin count, min and max come from the static data logic on
 * DistributionFinderUserControl. UpdateDistributionChart is the entry point: it clears the series,
 * recreates them, fills them and then applies axis settings, in that order. Hashtables keyed by
 * DistributionType hold each curve's checked, enabled and available flags, and also hold the
 * fitted distribution objects that PopulateGridData later reads to fill statistics columns. The
 * cached bin width and the running y maximum are shared between the fill steps and the axis setup.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

using TPDotNetDll.Statistics.Distribution;

namespace EvroRix
{
    public class MyHistogramChartUserControl : EvroRixBaseControl
    {
        /// <summary>
        /// Unknown is the result for a series name with no matching type, such as "Data". No state
        /// table has an entry for it.
        /// </summary>
        public enum DistributionType { CDFData, Histogram, Normal, LogNormal, Triangular, Unknown };

        private System.ComponentModel.IContainer components = null;
        private Chart histogramChart;

        /// <summary>
        /// Holds the fitted distribution objects, keyed only by Normal, LogNormal and Triangular. A
        /// null value means the fit has not been estimated for the current data yet.
        /// </summary>
        private Hashtable m_distributionList = new Hashtable();
        /// <summary>
        /// These four tables are keyed by DistributionType. The three flag tables hold a boxed bool
        /// for each of the five plotted types, so the bool casts in the getters need one of those
        /// five keys.
        /// </summary>
        private Hashtable m_seriesCheckedState = new Hashtable();
        private Hashtable m_seriesEnabledState = new Hashtable();
        /// <summary>
        /// Availability is cleared when a fit cannot be computed or its curve yields NaN. It is
        /// combined with the checked flag to decide whether a series is shown.
        /// </summary>
        private Hashtable m_seriesAvailableState = new Hashtable();
        private Hashtable m_seriesName = new Hashtable();

        /// <summary>
        /// NaN means the bin width is recomputed from the bin count the next time the histogram is
        /// filled. The frequency-mode curves and x-axis padding reuse the cached width.
        /// </summary>
        private double SegmentIntervalWidth = Double.NaN;

        /// <summary>
        /// Counts paint passes of the whole chart. The cursor is restored and the counter reset
        /// once the count equals the number of chart areas.
        /// </summary>
        private int m_postPaintCountOnChartElement;
        public int PostPaintCountOnChartElement { get => m_postPaintCountOnChartElement; set => m_postPaintCountOnChartElement = value; }
        /// <summary>
        /// When true, the histogram fill step passes the current bin count to SetBinsCount before
        /// computing the width.
        /// </summary>
        private bool m_dataChanged = true;
        private bool ShowPercentOnSecondaryYAxis = false;
        private bool m_CDFMode = false;
        /// <summary>
        /// Tallest y value among the histogram columns and the curve series. Frequency mode uses it
        /// as the y-axis maximum. It is reset to zero on each update.
        /// </summary>
        private double m_YAxisMax = 0;

        public MyHistogramChartUserControl()
        {
            InitializeComponent();
            // Must run after InitializeComponent, because it clears and configures histogramChart.
            SetDefaultValues();
        }

        /// <summary>
        /// Set default user control setting
        /// </summary>
        public void SetDefaultValues()
        {
            // Every flag starts true, so all five series may be shown until a fit or the bin width
            // proves otherwise.
            m_seriesCheckedState.Clear();
            m_seriesCheckedState.Add(DistributionType.CDFData, true);
            m_seriesCheckedState.Add(DistributionType.Histogram, true);
            m_seriesCheckedState.Add(DistributionType.LogNormal, true);
            m_seriesCheckedState.Add(DistributionType.Normal, true);
            m_seriesCheckedState.Add(DistributionType.Triangular, true);

            m_seriesEnabledState.Clear();
            m_seriesEnabledState.Add(DistributionType.CDFData, true);
            m_seriesEnabledState.Add(DistributionType.Histogram, true);
            m_seriesEnabledState.Add(DistributionType.LogNormal, true);
            m_seriesEnabledState.Add(DistributionType.Normal, true);
            m_seriesEnabledState.Add(DistributionType.Triangular, true);

            m_seriesAvailableState.Clear();
            m_seriesAvailableState.Add(DistributionType.CDFData, true);
            m_seriesAvailableState.Add(DistributionType.Histogram, true);
            m_seriesAvailableState.Add(DistributionType.LogNormal, true);
            m_seriesAvailableState.Add(DistributionType.Normal, true);
            m_seriesAvailableState.Add(DistributionType.Triangular, true);

            // The fitted slots start empty, so the first fill step estimates them from the current
            // values.
            m_distributionList.Clear();
            m_distributionList.Add(DistributionType.Normal, null);
            m_distributionList.Add(DistributionType.LogNormal, null);
            m_distributionList.Add(DistributionType.Triangular, null);

            m_seriesName.Clear();
            m_seriesName.Add(DistributionType.CDFData, "CDFData");
            m_seriesName.Add(DistributionType.Histogram, "Histogram");
            m_seriesName.Add(DistributionType.Normal, "Normal");
            m_seriesName.Add(DistributionType.LogNormal, "LogNormal");
            m_seriesName.Add(DistributionType.Triangular, "Triangular");

            // Removes every series, including the one added by InitializeComponent. Series are
            // created later by CreateSeries.
            histogramChart.Series.Clear();

            SetChartAreaSettting(GetChartArea());
        }

        /// <summary>
        /// Enables mouse selection and zooming on both axes. The Reset Chart menu item restores the
        /// view.
        /// </summary>
        private void SetChartAreaSettting(ChartArea chartArea)
        {
            chartArea.CursorX.IsUserSelectionEnabled = true;
            chartArea.CursorY.IsUserSelectionEnabled = true;
            chartArea.AxisX.ScaleView.Zoomable = true;
            chartArea.AxisY.ScaleView.Zoomable = true;
        }

        /// <summary>
        /// Returns Chart object
        /// </summary>
        /// <returns>Chart</returns>
        public Chart GetChart()
        {
            return histogramChart;
        }

        /// <summary>
        /// Gets the chart area of the primary chart
        /// </summary>
        /// <returns></returns>
        public ChartArea GetChartArea()
        {
            // Uses the first chart area. InitializeComponent adds exactly one area, and every
            // series defaults to it.
            return histogramChart.ChartAreas[0];
        }

        /// <summary>
        /// Gets the histogram data series from the chart
        /// </summary>
        /// <returns>Returns the data series if it exists within the chart series</returns>
        public Series GetHistogramDataSeriesData()
        {
            // The Histogram series exists only after an update in frequency mode, so this returns
            // null in CDF mode or before the first update.
            if (histogramChart.Series.IndexOf("Histogram") >= 0)
            {
                return histogramChart.Series["Histogram"];
            }
            return null;
        }
        /// <summary>
        /// Gets the CDF data series from the CDF chart
        /// </summary>
        /// <returns>Returns the data series if it exists within the chart series</returns>
        public Series GetCDFDataSeriesData()
        {
            // The CDFData series exists only after an update in CDF mode. Otherwise this returns
            // null.
            if (histogramChart.Series.IndexOf("CDFData") >= 0)
            {
                return histogramChart.Series["CDFData"];
            }
            return null;
        }

        public bool GetCheckBoxEnabled(DistributionType dType)
        {
            // A checkbox is usable only when the caller has enabled it and the data could also
            // produce that series.
            return (bool)m_seriesEnabledState[dType] && (bool)m_seriesAvailableState[dType];
        }

        public void SetCheckBoxEnabled(DistributionType dType, bool value)
        {
            m_seriesEnabledState[dType] = value;
        }

        public bool GetCheckBoxChecked(DistributionType dType)
        {
            return (bool)m_seriesCheckedState[dType];
        }

        public void SetCheckBoxChecked(DistributionType dType, bool value)
        {
            m_seriesCheckedState[dType] = value;
            // Applies the change to the series at once, without rebuilding the chart.
            ToggleSeries(value, dType);
        }

        #region Properties

        /// <summary>
        /// Switching mode clears the data-changed flag and rebuilds every series, because the
        /// histogram and CDF views use different series and axes.
        /// </summary>
        public bool CDFMode { get => m_CDFMode; set { m_CDFMode = value; m_dataChanged = false; UpdateDistributionChart(); } }
        /// <summary>
        /// Bin settings are stored on the shared data logic, not on this control, so other users of
        /// that object see the same values.
        /// </summary>
        public int Bins { get { return DistributionFinderUserControl.m_dataLogic.BinsCount; } set { DistributionFinderUserControl.m_dataLogic.BinsCount = value; } }
        /// <summary>
        /// The upper bound for the bin count equals the number of sample values.
        /// </summary>
        public int BinsMax { get { return DistributionFinderUserControl.m_dataLogic.YValues.Count(); } }
        public int BinsOptions { set { DistributionFinderUserControl.m_dataLogic.BinsOption = value; } }

        #endregion

        private void ClearSeries()
        {
            if (histogramChart.Series == null)
                return;

            histogramChart.Series.Clear();
        }

        private void HideChart()
        {
            histogramChart.Visible = false;
        }

        private void ShowChart()
        {
            histogramChart.Visible = true;
        }

        public void UpdateDistributionChart()
        {
            // Clearing the fits forces the three distributions to be estimated again from the
            // current values during SetSeriesData.
            m_distributionList[DistributionType.LogNormal] = null;
            m_distributionList[DistributionType.Normal] = null;
            m_distributionList[DistributionType.Triangular] = null;

            m_YAxisMax = 0;
            ClearSeries();

            // Text columns and y data the data logic rejects cannot be binned or fitted, so the
            // chart is hidden and left without series.
            if (DistributionFinderUserControl.m_dataLogic.IsTextColumn() || !DistributionFinderUserControl.m_dataLogic.IsValidYData())
            {
                HideChart(); // Hide the histogram plot if yValue has text
                return;
            }
            else
            {
                // The order matters: fill steps need the series to exist, and SetChartSettings
                // needs the availability flags and m_YAxisMax that the fill steps produce.
                CreateSeries();
                SetSeriesData();
                SetChartSettings(); // invoke must be the last one
                ShowChart();
            }
        }

        private DistributionType GetDistributionTypeByName(string name)
        {
            // Scans the name table linearly. Series names not in the table, such as "Data", map to
            // Unknown.
            foreach (DictionaryEntry item in m_seriesName)
            {
                if (item.Value.ToString() == name)
                    return (DistributionType)item.Key;
            }

            return DistributionType.Unknown;
        }

        private void SetChartSettings()
        {
            // A series is shown only when both its available and checked flags are true. Unknown
            // names are skipped, so "Data" stays disabled as CreateSeries left it.
            for (int i = 0; i < histogramChart.Series.Count(); i++)
            {
                string name = histogramChart.Series[i].Name;
                DistributionType dType = GetDistributionTypeByName(name);
                if (m_seriesAvailableState.ContainsKey(dType))
                {
                    histogramChart.Series[i].Enabled = (bool)m_seriesAvailableState[dType] && (bool)m_seriesCheckedState[dType];
                }
            }

            // Reads the chart area from the "Data" series, which CreateSeries always adds first.
            Series series = histogramChart.Series["Data"];
            ChartArea chartArea = histogramChart.ChartAreas[series.ChartArea];

            if (m_CDFMode)
            {
                chartArea.AxisY.Title = "CDF";
                // A CDF never exceeds 1. A minimum strictly between 0 and 1 starts the axis at 0;
                // any other minimum is floored. For example, min 2.3 and max 7.8 give an axis from
                // 2 to 8.
                chartArea.AxisY.Maximum = 1;
                if (DistributionFinderUserControl.m_dataLogic.MinValue > 0 && DistributionFinderUserControl.m_dataLogic.MinValue < 1)
                {
                    chartArea.AxisX.Minimum = 0;
                }
                else
                {
                    chartArea.AxisX.Minimum = Math.Floor(DistributionFinderUserControl.m_dataLogic.MinValue);
                    
                }
                chartArea.AxisX.Maximum = Math.Ceiling(DistributionFinderUserControl.m_dataLogic.MaxValue);

                // The tick step is a tenth of the data span when the span exceeds 1, otherwise the
                // whole span. For min 2.3 and max 7.8 the step is 0.55.
                if (DistributionFinderUserControl.m_dataLogic.MaxValue - DistributionFinderUserControl.m_dataLogic.MinValue > 1)
                    chartArea.AxisX.Interval = (DistributionFinderUserControl.m_dataLogic.MaxValue - DistributionFinderUserControl.m_dataLogic.MinValue) / 10;
                else
                    chartArea.AxisX.Interval = DistributionFinderUserControl.m_dataLogic.MaxValue - DistributionFinderUserControl.m_dataLogic.MinValue;

            }
            else
            {
                chartArea.AxisY.Title = "Frequency";
                // Frequency mode pads each side of the x axis by one bin width. For min 0, max 10
                // and width 2, the axis runs from -2 to 12.
                chartArea.AxisY.Maximum = m_YAxisMax;
                chartArea.AxisX.Minimum = DistributionFinderUserControl.m_dataLogic.MinValue - SegmentIntervalWidth;
                chartArea.AxisX.Maximum = DistributionFinderUserControl.m_dataLogic.MaxValue + SegmentIntervalWidth;
            }

            chartArea.AxisX.Title = DistributionFinderUserControl.m_dataLogic.ColumnName;

            SetChartAxisLabelStyle();
        }

        public void SetChartAxisLabelStyle()
        {
            if (m_CDFMode)
            {
                // In CDF mode both axes show the configured number of decimals.
                GlobalDefinitions.SetChartAxisDecimal(histogramChart, ApplicationSpace.ApplicationOptions.Decimal, GlobalDefinitions.ChartAxisEnum.Both);
            }
            else
            {
                // In frequency mode the y axis shows counts, so it gets zero decimals while the x
                // axis keeps the configured precision.
                GlobalDefinitions.SetChartAxisDecimal(histogramChart, ApplicationSpace.ApplicationOptions.Decimal, GlobalDefinitions.ChartAxisEnum.XAxis);
                GlobalDefinitions.SetChartAxisDecimal(histogramChart, 0, GlobalDefinitions.ChartAxisEnum.YAxis);
            }
        }

        /// <summary>
        /// Sets the number of histogram bins. Has no impact after the bin count has been set.
        /// </summary>
        /// <param name="bins"></param>
        public void SetBinsCount(int bins)
        {
            // The bin count is written only while the stored count is zero. A count already set is
            // never overwritten here.
            if (DistributionFinderUserControl.m_dataLogic.BinsCount == 0)
            {
                DistributionFinderUserControl.m_dataLogic.BinsCount = bins;
            }
        }

        /// <summary>
        /// Reset chart settings and update distribution chart
        /// </summary>
        public void UpdateContext()
        {
            // Clearing the cached width makes the next histogram fill derive it again from the
            // current bin count.
            SegmentIntervalWidth = Double.NaN;
            UpdateDistributionChart();
        }

        /// <summary>
        /// Set by callers to control whether the next histogram fill passes the bin count to
        /// SetBinsCount.
        /// </summary>
        public bool DataChanged { set { m_dataChanged = value; } }


        #region Data Series Settings

        private void SetSeriesData()
        {
            // The raw data is bound first. The histogram then computes the bin width that the
            // frequency-mode curves scale by. Each fill step returns early in the mode it does not
            // apply to.
            SetDataSeriesData();
            SetHistogramSeriesData();
            SetLogNormalSeriesData();
            SetNormalSeriesData();
            SetTriangularSeriesData();
        }

        private void CreateSeries()
        {
            // The "Data" series plots raw X/Y pairs but starts disabled, and SetChartSettings
            // never enables it. It exists so that lookup of the chart area by series name always
            // succeeds.
            Series dataSeries = new Series();
            dataSeries.Name = "Data";
            dataSeries.ChartType = SeriesChartType.Point;
            dataSeries.MarkerSize = 4;
            dataSeries.Color = System.Drawing.Color.Blue;
            dataSeries.IsVisibleInLegend = true;
            dataSeries.Enabled = false;
            histogramChart.Series.Add(dataSeries);
            
            // Exactly one of the CDF sample series and the histogram series is created, depending
            // on CDFMode. The three curve series are created in both modes.
            CreateCDFSampleSeries();

            CreateHistogramSeries();
            
            // log normal
            CreateDistributionSeries(DistributionType.LogNormal);

            // normal
            CreateDistributionSeries(DistributionType.Normal);

            // triangle
            CreateDistributionSeries(DistributionType.Triangular);
        }

        private void CreateCDFSampleSeries()
        {
            if (!m_CDFMode)
                return;

            Series series = new Series();
            series.Name = m_seriesName[DistributionType.CDFData].ToString();
            series.ChartType = SeriesChartType.Point;
            series.MarkerSize = 4;
            series.Color = System.Drawing.Color.Blue;
            series.IsVisibleInLegend = true;
            histogramChart.Series.Add(series);
            
        }

        private void CreateHistogramSeries()
        {
            if (m_CDFMode)
                return;
            // histogram data
            Series histogramSeries = new Series();
            histogramSeries.Name = m_seriesName[DistributionType.Histogram].ToString();
            histogramSeries.ChartType = SeriesChartType.Column;
            histogramSeries.BorderColor = System.Drawing.Color.Black;
            histogramSeries.BorderWidth = 1;
            histogramSeries.BorderDashStyle = ChartDashStyle.Solid;
            histogramChart.Series.Add(histogramSeries);
        }

        private void CreateDistributionSeries(DistributionType dType)
        {
            // distribution series
            Series series = new Series();
            series.Name = m_seriesName[dType].ToString();
            // FastLine draws each fitted curve through the sorted sample values used as x
            // coordinates.
            series.ChartType = SeriesChartType.FastLine;
            series.BorderColor = System.Drawing.Color.Black;
            series.BorderWidth = 3;
            series.BorderDashStyle = ChartDashStyle.Solid;
            histogramChart.Series.Add(series);            
        }

        private void SetDataSeriesData()
        {
            // Pairs XValues with YValues, so both must have the same length.
            histogramChart.Series["Data"].Points.DataBindXY(DistributionFinderUserControl.m_dataLogic.XValues, DistributionFinderUserControl.m_dataLogic.YValues);
            if (m_CDFMode)
            {
                Series series = histogramChart.Series["CDFData"];
                Hashtable uniqueValues = new Hashtable();
                // The library call fills uniqueValues. The loop below reads the value stored for
                // each key as an integer count of that sample value.
                TPDotNetDll.Statistics.Distribution.DataUtility.GetDataProbability(DistributionFinderUserControl.m_dataLogic.SortedYValues, ref uniqueValues);
                double[] uniqueYValues = new double[uniqueValues.Count];
                double[] uniqueCDFValues = new double[uniqueValues.Count];
                int yValueCount = DistributionFinderUserControl.m_dataLogic.YValues.Count();
                int pointIdx = 0;
                double cdfValue = 0;
                // The values are walked in sorted order, and each count is zeroed after use so
                // repeated values add one step only. For sorted values 1,1,2,3 with n=4, the
                // points are (1,0.5), (2,0.75) and (3,1.0).
                foreach (double key in DistributionFinderUserControl.m_dataLogic.SortedYValues)
                {
                    if ((int)uniqueValues[key] != 0)
                    {
                        int num = (int)uniqueValues[key];
                        double cumulativeProbability = (double)num / (double)yValueCount;
                        uniqueYValues[pointIdx] = key;
                        uniqueCDFValues[pointIdx] = cumulativeProbability + cdfValue;
                        cdfValue += cumulativeProbability;
                        pointIdx++;
                        uniqueValues[key] = 0;
                    }
                }
                DataPointCollection pointCollection = series.Points;
                pointCollection.DataBindXY(uniqueYValues, uniqueCDFValues);
                // Each point's tooltip is its x value. histogramChart_GetToolTipText shows it when
                // the pointer is over an axis or tick mark.
                int pointCountYLength = pointCollection.Count();
                for (int index = 0; index < pointCountYLength; index++)
                {
                    pointCollection[index].ToolTip = pointCollection[index].XValue.ToString();
                }
            }

        }

        #region Histogram

        /// <summary>
        /// Sets the histogram y values for matching x values.
        /// </summary>
        private void SetHistogramSeriesData()
        {
            if (m_CDFMode)
                return;

            double startingXPointInCDL = DistributionFinderUserControl.m_dataLogic.MinValue;
            double endingXPointInCDL = DistributionFinderUserControl.m_dataLogic.MaxValue;
            int totalYValues = DistributionFinderUserControl.m_dataLogic.YValues.Count();

            if (m_dataChanged)
                SetBinsCount(DistributionFinderUserControl.m_dataLogic.BinsCount);

            // The width is derived from BinsCount only when none is cached. A rebinning therefore
            // needs SegmentIntervalWidth reset to NaN first.
            if (Double.IsNaN(SegmentIntervalWidth))
                SegmentIntervalWidth = DistributionFinderUserControl.m_dataLogic.GetHistogramIntervalWidth(DistributionFinderUserControl.m_dataLogic.BinsCount);
            
            bool isVisible = true;
            // A zero width cannot form buckets, so the histogram series is hidden and left empty.
            // m_YAxisMax then comes only from the curves.
            if (SegmentIntervalWidth == 0)
            {
                isVisible = false;
            }
            
            ToggleSeries(isVisible, DistributionType.Histogram);

            if (!isVisible)
                return;

            Series histogramSeries = histogramChart.Series["Histogram"];
            ChartArea chartArea = ((System.Windows.Forms.DataVisualization.Charting.ChartArea)(histogramChart.ChartAreas[histogramSeries.ChartArea]));

            double startXPointInBucket = startingXPointInCDL, endXPointInBucket = startingXPointInCDL;
            int interval = 1;

            // Buckets start at the minimum and advance by one width. Filling stops past the
            // maximum or after BinsCount buckets. With min 0, max 10, width 2 and 5 bins, the
            // columns sit at 1, 3, 5, 7 and 9.
            while (startXPointInBucket <= endingXPointInCDL && interval <= DistributionFinderUserControl.m_dataLogic.BinsCount)
            {
                int yValue = DistributionFinderUserControl.m_dataLogic.GetDataPointsInBucket(startXPointInBucket, SegmentIntervalWidth);
                // Each column is placed at its bucket's midpoint, so the columns line up with the
                // bucket edges.
                histogramSeries.Points.AddXY(startXPointInBucket + SegmentIntervalWidth / 2, yValue);
                interval++;
                startXPointInBucket += SegmentIntervalWidth;
            }
            
            if (histogramSeries.Points.Count == 0 || histogramSeries.Points.FindMaxByValue("Y1") == null)
                return;

            double maxY= histogramSeries.Points.FindMaxByValue("Y1").YValues[0]; // it is point with max YValue
            if (m_YAxisMax < maxY)
                m_YAxisMax = maxY;

            // A PointWidth of 1 makes each column span its full bucket, so neighbouring columns
            // touch.
            histogramSeries["PointWidth"] = "1";
            
            // align tick mark
            startingXPointInCDL = Math.Floor(startingXPointInCDL);
            endingXPointInCDL = Math.Ceiling(endingXPointInCDL);

            double newInterval = SegmentIntervalWidth;
            // Ticks start from whole-number bounds, and the bin width is doubled until there are
            // at most ten ticks. For a 0..10 span and width 0.5, 20 ticks becomes 10 at an
            // interval of 1.
            while ((endingXPointInCDL - startingXPointInCDL) / newInterval > 10)
                newInterval *= 2;
            
            chartArea.AxisX.Interval = newInterval;

            chartArea.AxisY2.Enabled = AxisEnabled.Auto;
            // Set axes to show a second yAxis with percentage
            if (ShowPercentOnSecondaryYAxis)
            {
                chartArea.RecalculateAxesScale();
                chartArea.AxisY2.Enabled = AxisEnabled.True;
                chartArea.AxisY2.LabelStyle.Format = "P0";
                chartArea.AxisY2.MajorGrid.Enabled = false;
                chartArea.AxisY2.Title = "Percent of Total";
                chartArea.AxisY2.Minimum = 0.0;
                // Converts the count maximum into a percentage of all values. A maximum of 50 out
                // of 200 values gives 25, which yields a tick step of 5.
                chartArea.AxisY2.Maximum = chartArea.AxisY.Maximum / ((double)totalYValues / 100);
                // adjust Y2Interval according to its max value
                double tickStep = chartArea.AxisY2.Maximum > 20 ? 5 : 1;
                chartArea.AxisY2.Interval = Math.Ceiling(chartArea.AxisY2.Maximum / 5 / tickStep) * tickStep;
            }
        }

        /// <summary>
        /// Gets the properties of the distribution (whether Normal, Log Normal or Triangular) and creates the equivalent structure
        /// in the xValues.
        /// </summary>
        /// <param name="xValues"></param>
        /// <param name="yValues"></param>
        /// <param name="distType"></param>
        private bool GetDistributionYValues(double[] xValues, ref double[] yValues, DistributionType distType)
        {
            // Evaluates one fitted distribution at each x value and writes the results in order.
            // It stops and returns false at the first NaN, leaving the rest of yValues unwritten.
            int index = 0;
            if (m_CDFMode)
            {
                foreach (double dataValue in xValues)
                {
                    double value = 0;
                    try
                    {
                        switch (distType)
                        {
                            case DistributionType.Normal:
                                // CDF mode uses the cumulative distribution function, so the curve
                                // is comparable with the empirical step points.
                                value = ((CYVIZONormalDistribution)m_distributionList[distType]).DistributionFunction(dataValue);
                                break;
                            case DistributionType.LogNormal:
                                value = ((CYVIZOLogNormalDistribution)m_distributionList[distType]).DistributionFunction(dataValue);
                                break;
                            case DistributionType.Triangular:
                                value = ((CYVIZOTriangularDistribution)m_distributionList[distType]).DistributionFunction(dataValue);
                                break;
                        }
                    }
                    catch
                    {
                        value = Double.NaN;
                    }

                    if (Double.IsNaN(value))
                    {
                        return false;
                    }
                    else
                    {
                        yValues[index++] = value;
                    }
                }
            }
            else
            {
                foreach (double dataValue in xValues)
                {
                    double value = 0;
                    try
                    {
                        switch (distType)
                        {
                            case DistributionType.Normal:
                                value = ((CYVIZONormalDistribution)m_distributionList[distType]).ProbabilityDensityFunction(dataValue);
                                break;
                            case DistributionType.LogNormal:
                                value = ((CYVIZOLogNormalDistribution)m_distributionList[distType]).ProbabilityDensityFunction(dataValue);
                                break;
                            case DistributionType.Triangular:
                                value = ((CYVIZOTriangularDistribution)m_distributionList[distType]).ProbabilityDensityFunction(dataValue);
                                break;
                        }
                    }
                    catch
                    {
                        value = Double.NaN;
                    }

                    if (Double.IsNaN(value))
                    {
                        return false;
                    }
                    else
                    {
                        // The density is scaled to an expected count per bin. For example, a
                        // density of 0.1 with a width of 2 and 100 values gives 20, matching the
                        // histogram's count scale.
                        value = value * SegmentIntervalWidth * DistributionFinderUserControl.m_dataLogic.YValues.Count();
                        yValues[index++] = value;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Set log normal distribution data from the YValues
        /// </summary>
        private void SetLogNormalSeriesData()
        {
            // Each fit is estimated once per update. UpdateDistributionChart clears the slot so
            // new data is fitted again.
            if (m_distributionList[DistributionType.LogNormal] == null)
            {
                m_distributionList[DistributionType.LogNormal] = new CYVIZOLogNormalDistribution(DistributionFinderUserControl.m_dataLogic.YValues);
            }

            SetSeriesHelper(DistributionType.LogNormal);
        }

        /// <summary>
        /// Set normal distribution data from the YValues
        /// </summary>
        private void SetNormalSeriesData()
        {
            if (m_distributionList[DistributionType.Normal] == null)
            {
                // An all-zero sum or identical values make the Normal fit unusable. The series is
                // hidden, marked unavailable and its slot left null. A later successful fit marks
                // it available again.
                if (DistributionFinderUserControl.m_dataLogic.YValues.Sum() == 0 || DistributionFinderUserControl.m_dataLogic.SameValuePoints)
                {                
                    ToggleSeries(false, DistributionType.Normal);
                    m_seriesAvailableState[DistributionType.Normal] = false;
                    return;
                }
                m_distributionList[DistributionType.Normal] = CYVIZONormalDistribution.Estimate(DistributionFinderUserControl.m_dataLogic.YValues);
            }

            SetSeriesHelper(DistributionType.Normal);
        }

        /// <summary>
        /// Set Triangular distribution data from the YValues
        /// </summary>
        public void SetTriangularSeriesData()
        {
            if (m_distributionList[DistributionType.Triangular] == null)
            {
                m_distributionList[DistributionType.Triangular] = CYVIZOTriangularDistribution.Estimate(DistributionFinderUserControl.m_dataLogic.YValues);
            }

            SetSeriesHelper(DistributionType.Triangular);
        }

        /// <summary>
        /// Draw the distribution once the distribution structure had been set up.
        /// </summary>
        /// <param name="dType"></param>
        private void SetSeriesHelper(DistributionType dType)
        {
            // The curve is sampled at every sorted sample value, so its point count equals the
            // number of values, repeats included.
            double[] distributionYValues = new double[DistributionFinderUserControl.m_dataLogic.SortedYValues.Count()];
            bool isSucceeded = GetDistributionYValues(DistributionFinderUserControl.m_dataLogic.SortedYValues, ref distributionYValues, dType);

            // Deactivate if the calculateDistribution method can't calculate
            ToggleSeries(isSucceeded, dType);
            
            if (m_seriesAvailableState.ContainsKey(dType))
                m_seriesAvailableState[dType] = isSucceeded;

            if (!isSucceeded)
                return;
            
            Series series = histogramChart.Series[m_seriesName[dType].ToString()];
            series.Points.DataBindXY(DistributionFinderUserControl.m_dataLogic.SortedYValues, distributionYValues);

            // Raises the shared y maximum when this curve peaks above the histogram or earlier
            // curves.
            double maxY = series.Points.FindMaxByValue("Y1").YValues[0];
            if (m_YAxisMax < maxY)
                m_YAxisMax = maxY;
        }

        #endregion

        #endregion

        #region Distribution Values

        /// <summary>
        /// Writes values into the given column of every row whose first cell names a known
        /// statistic. A value equal to Double.MinValue is treated as absent and leaves the cell
        /// unchanged. Empty stats change nothing.
        /// </summary>
        private void AddDataToStatGrid(ref DataTable statTable, int column, System.Collections.Generic.Dictionary<string, Double> stats)
        {
            if (stats.Count() == 0)
            {
                return;
            }

            foreach (DataRow row in statTable.Rows)
            {
                if (row[0].ToString() == "Mean" && stats["Mean"] != Double.MinValue) // mean
                {
                    row[column] = stats["Mean"];
                }
                else if (row[0].ToString() == "Standard Deviation" && stats["Standard Deviation"] != Double.MinValue) // sigma
                {
                    row[column] = stats["Standard Deviation"];
                }
                else if (row[0].ToString() == "Median" && stats["Median"] != Double.MinValue) // median
                {
                    row[column] = stats["Median"];
                }
                else if (row[0].ToString() == "Mode" && stats["Mode"] != Double.MinValue) // mode
                {
                    row[column] = stats["Mode"];
                }
                else if (row[0].ToString() == "Coefficient of Variation" && stats["Coefficient of Variation"] != Double.MinValue)
                {
                    row[column] = stats["Coefficient of Variation"];
                }
            }
        }

        public void PopulateGridData(ref DataTable statTable)
        {
            // Columns 2, 3 and 4 receive the LogNormal, Normal and Triangular statistics
            // respectively, taken from the fits of the last update.
            Dictionary<string, Double> stats = TPDotNetDll.Statistics.Distribution.DataUtility.GetStatData((CYVIZOLogNormalDistribution)m_distributionList[DistributionType.LogNormal]);
            AddDataToStatGrid(ref statTable, 2, stats);

            stats = TPDotNetDll.Statistics.Distribution.DataUtility.GetStatData((CYVIZONormalDistribution)m_distributionList[DistributionType.Normal]);
            AddDataToStatGrid(ref statTable, 3, stats);

            stats = TPDotNetDll.Statistics.Distribution.DataUtility.GetStatData((CYVIZOTriangularDistribution)m_distributionList[DistributionType.Triangular]);
            AddDataToStatGrid(ref statTable, 4, stats);
        }

        public void ToggleSeries(bool flag, DistributionType dType)
        {
            // Does nothing while the chart holds one series or none. Names without a series are
            // ignored through the null check.
            if (histogramChart.Series.Count > 1)
            {
               
                Series series = histogramChart.Series.FindByName(m_seriesName[dType].ToString());
                if (series != null)
                {
                    series.Enabled = flag;
                }
            }
        }
        #endregion

        private double RoundInterval(double interval)
        {
            if (interval == 0)
            {
                throw new ArgumentOutOfRangeException("interval", "Interval can not be zero.");
            }

            double power = -1;
            double value = interval;

            //Increase effective digits (number of decimal)

            while (value > 1)
            {
                ++power;
                value /= 10;

                if (power > 1000)
                {
                    throw new InvalidOperationException("Auto interval error due to invalid point values " + "or axis minimum/maximum.");
                }
            }

            value = interval;

            if (value < 1)
            {
                power = 0;
            }

            while (value < 1)
            {
                --power;
                value *= 10;
                if (power < -1000)
                {
                    throw new InvalidOperationException("Auto interval error due to invalid point values " + "or axis minimum/maximum.");
                }
            }

            double mantissa = interval / Math.Pow(10, power);

            // Prefer to round up.

            if (mantissa < 3)
            {
                mantissa = 2;
            }
            else if (mantissa < 7)
            {
                mantissa = 5;
            }
            else
            {
                mantissa = 10;
            }

            return mantissa * Math.Pow(10, power);
        }

        #region Event Listener

        public void OnBinsChanged() // when Bins changed
        {
            // A new bin count only needs the width recomputed and the chart rebuilt. Clearing the
            // flag keeps the fill step from passing the count to SetBinsCount.
            m_dataChanged = false;
            SegmentIntervalWidth = Double.NaN;
            UpdateDistributionChart();
        }

        private void histogramChart_GetToolTipText(object sender, ToolTipEventArgs e)
        {
            // When the pointer is over an axis or tick mark, the same position is hit-tested again
            // for a data point, and that point's tooltip is shown.
            if (e.HitTestResult.ChartElementType == ChartElementType.Axis || e.HitTestResult.ChartElementType == ChartElementType.TickMarks)
            {
                HitTestResult hittest = histogramChart.HitTest(e.X, e.Y, ChartElementType.DataPoint);

                if (hittest.ChartElementType == ChartElementType.DataPoint)
                {
                    e.Text = hittest.Series.Points[hittest.PointIndex].ToolTip.ToString();
                }
            }
        }

        // Handles the PostPaint event to count the number of elements painted.
        private void histogramChart_PostPaint(object sender, ChartPaintEventArgs e)
        {
            // Only paints of the Chart element itself are counted, not of its areas or series.
            if (e.ChartElement is Chart)
            {
                m_postPaintCountOnChartElement++;

                if (m_postPaintCountOnChartElement == histogramChart.ChartAreas.Count)
                {
                    System.Windows.Forms.Cursor.Current = Cursors.Default;
                    m_postPaintCountOnChartElement = 0;
                }

            }
        }

        /// <summary>
        /// If users right click a chart, show two options: Reset Chart and Copy Chart To Clipboard
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void histogramChart_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                ChartMouseRightClicked();
            }
        }

        private void ChartMouseRightClicked()
        {
            // The menu strip is shared across the application, so it is emptied before the two
            // items are added and handlers do not pile up across clicks.
            ApplicationSpace.EvroRixMenuStrip.Items.Clear();
            ToolStripMenuItem mnuResetChart = new ToolStripMenuItem("Reset Chart");
            mnuResetChart.Click += new System.EventHandler(mnuResetChart_Click);
            ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] {
            mnuResetChart});

            ToolStripMenuItem mnuCopyChart = new ToolStripMenuItem("Copy");
            mnuCopyChart.Click += new System.EventHandler(mnuCopyChart_Click);
            ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] {
            mnuCopyChart});

            // The menu is shown only when EvroRix owns the application, at the cursor position
            // converted to chart coordinates.
            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
            {
                System.Drawing.Point pt = histogramChart.PointToClient(System.Windows.Forms.Cursor.Position);
                ApplicationSpace.EvroRixMenuStrip.Show(histogramChart, pt);

            }
        }

        private void mnuResetChart_Click(object sender, EventArgs e)
        {
            GlobalDefinitions.ResetChart(histogramChart);
        }

        private void mnuCopyChart_Click(object sender, EventArgs e)
        {
            GlobalDefinitions.CopyChartToClipboard(histogramChart);
        }

        #endregion

        #region Component Designer generated code

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the docked chart with one area named "ChartArea1", one legend and one initial
        /// series, and wires the tooltip, paint and mouse handlers. SetDefaultValues later removes
        /// that initial series.
        /// </summary>
        private void InitializeComponent()
        {
            ChartArea chartArea1 = new ChartArea();
            Legend legend1 = new Legend();
            Series series1 = new Series();
            this.histogramChart = new Chart();
            ((System.ComponentModel.ISupportInitialize)(this.histogramChart)).BeginInit();
            this.SuspendLayout();
            // 
            // histogramChart
            // 
            chartArea1.Name = "ChartArea1";
            this.histogramChart.ChartAreas.Add(chartArea1);
            this.histogramChart.Dock = DockStyle.Fill;
            this.histogramChart.Enabled = true;
            legend1.Name = "Legend1";
            this.histogramChart.Legends.Add(legend1);
            this.histogramChart.Location = new System.Drawing.Point(0, 0);
            this.histogramChart.Name = "histogramChart";
            series1.ChartArea = "ChartArea1";
            series1.Legend = "Legend1";
            series1.Name = "Series1";
            this.histogramChart.Series.Add(series1);
            this.histogramChart.Size = new System.Drawing.Size(414, 394);
            this.histogramChart.TabIndex = 0;
            this.histogramChart.GetToolTipText += new System.EventHandler<ToolTipEventArgs>(this.histogramChart_GetToolTipText);
            this.histogramChart.PostPaint += new System.EventHandler<ChartPaintEventArgs>(this.histogramChart_PostPaint);
            this.histogramChart.MouseUp += new MouseEventHandler(this.histogramChart_MouseUp);
            // 
            // MyHistogramChartUserControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.histogramChart);
            this.Name = "MyHistogramChartUserControl";
            this.Size = new System.Drawing.Size(414, 394);
            ((System.ComponentModel.ISupportInitialize)(this.histogramChart)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion

    }
}

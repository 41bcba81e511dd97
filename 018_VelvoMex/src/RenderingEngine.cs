/*
 * Turns the first CChartModel of a CChartsModel into series, axes, annotations and legend settings
 * on a Windows Forms Chart, or into a stripped-down thumbnail when isPreview is set. GenerateChart
 * clears the chart and picks the palette, rejects Line series mixed with Bar, Radar, Pie or
 * Doughnut series, and then MakeChart builds each series through SetChartTypeByName,
 * HandleDataPoints, CreateTrendline and SetMarker. After that it adds finding-data and statistics
 * series and hands off to AdjustChart for stacking, colours, markers and 3D. The instance carries
 * state between these steps: _chartVisual holds sub-type flags for AdjustChart, the two colour
 * lists hold the custom palette, and _trendLine keeps the last computed trendline. AddGraphPoints
 * and RemoveGraphPoints work on a chart built this way and need _trendLine to be set and valid.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

using Trendline;
using ShowDataAndStatistics = VelvoMex.Model.ShowDataAndStatistics;

namespace VelvoMex
{
    /// <summary>
    /// One instance can render many charts in turn. Each GenerateChart call resets _trendLine and,
    /// for the None palette, rebuilds the colour lists. _chartVisual is reset only when a series
    /// with both a type and a sub-type name is processed, so a model whose series all lack those
    /// names is adjusted with the flags left by the previous chart.
    /// </summary>
    public class RenderingEngine
    {
        /// <summary>
        /// Border colours, one per palette entry, made by darkening the matching back colour in
        /// SetColorPalette. AdjustChart indexes this list modulo its count, so series or point
        /// number 61 reuses entry 0 again.
        /// </summary>
        private List<Color> _customColorList;
        /// <summary>
        /// The palette tables turned directly into Color values. AdjustChart uses them as the
        /// second colour of a vertical-centre gradient, paired index for index with
        /// _customColorList.
        /// </summary>
        private List<Color> _customBackColorList;

        #region Private Variable and Constant

        /// <summary>
        /// The trendline computed by the last successful CreateTrendline call, or null after a
        /// reset. When several series get trendlines, only the last one computed stays here, and
        /// its TrendLineType is the last type set in that call's loop. The graph-point methods
        /// depend on both.
        /// </summary>
        private TrendLineClass _trendLine;
        /// <summary>
        /// Read-only view of the last computed trendline. It is null until a full (non-preview)
        /// render of a scatter chart produces one, and null again after the next GenerateChart call
        /// starts.
        /// </summary>
        public TrendLineClass TrendLine { get { return _trendLine; } }

        /// <summary>
        /// Flags (3D, stacked, 100%, clustered, exploded, markers, radar style) written by
        /// SetChartTypeByName and read by AdjustChart after all series are built.
        /// </summary>
        private ChartVisual _chartVisual;

        #region Names for get/set chart object
        /// <summary>
        /// Chart type names compared with each series' m_renderAs. SetChartTypeByName matches them
        /// with ordinal ==, while the Is*Chart helpers go through Globals.CompareString.
        /// E_ChartType_UNKNOWN also doubles as the trendline placeholder name in CreateTrendline.
        /// Stock, Bubble and Polar have no branch in SetChartTypeByName, so series with those names
        /// keep the Area default there.
        /// </summary>
        private const string E_ChartType_UNKNOWN = "Unknown";
        private const string E_ChartType_Column = "Column";
        private const string E_ChartType_Bar = "Bar";
        private const string E_ChartType_Line = "Line";
        private const string E_ChartType_SmoothLine = "SmoothLine";
        private const string E_ChartType_Pie = "Pie";
        private const string E_ChartType_XYScatter = "XY(Scatter)";
        private const string E_ChartType_Bubble = "Bubble";
        private const string E_ChartType_Area = "Area";
        private const string E_ChartType_Doughnut = "Doughnut";
        private const string E_ChartType_Radar = "Radar";
        private const string E_ChartType_Stock = "Stock";
        private const string E_ChartType_Polar = "Polar";
        private const string E_ChartType_Point = "Point";
        /// <summary>
        /// Sub-type names as they must appear in m_subChartType. A known type with an unlisted
        /// sub-type falls through SetChartTypeByName to the Area default, with all flags still at
        /// their reset values.
        /// </summary>
        private const string E_ChartSubType_UNKNOWN = "Unknown";
        private const string E_ChartSubType_ColumnClustered = "Clustered Column";
        private const string E_ChartSubType_ColumnStacked = "Stacked Column";
        private const string E_ChartSubType_ColumnStacked100 = "100% Stacked Column";
        private const string E_ChartSubType_Column3D = "3D Column";
        private const string E_ChartSubType_ColumnClustered3D = "3D Clustered Column";
        private const string E_ChartSubType_ColumnStacked3D = "3D Stacked Column";
        private const string E_ChartSubType_ColumnStacked1003D = "3D 100% Stacked Column";
        private const string E_ChartSubType_BarClustered = "Clustered Bar";
        private const string E_ChartSubType_BarStacked = "Stacked Bar";
        private const string E_ChartSubType_BarStacked100 = "100% Stacked Bar";
        private const string E_ChartSubType_Bar3D = "3D Bar";
        private const string E_ChartSubType_BarClustered3D = "3D Clustered Bar";
        private const string E_ChartSubType_BarStacked3D = "3D Stacked Bar";
        private const string E_ChartSubType_BarStacked1003D = "3D 100% Stacked Bar";
        private const string E_ChartSubType_Line = "Line";
        private const string E_ChartSubType_LineMarkers = "Line with Markers";
        private const string E_ChartSubType_LineStacked = "Stacked Line";
        private const string E_ChartSubType_LineStackedMarkers = "Stacked Line with Markers";
        private const string E_ChartSubType_LineStacked100 = "100% Stacked Line";
        private const string E_ChartSubType_LineStacked100Markers = "100% Stacked Line with Markers";
        private const string E_ChartSubType_Line3D = "3D Line";
        private const string E_ChartSubType_SmoothLine = "Smooth Line";
        private const string E_ChartSubType_SmoothLineMarkers = "Smooth Line with Markers";
        private const string E_ChartSubType_SmoothLineStacked = "Stacked Smooth Line";
        private const string E_ChartSubType_SmoothLineStackedMarkers = "Stacked Smooth Line with Markers";
        private const string E_ChartSubType_SmoothLineStacked100 = "100% Stacked Smooth Line";
        private const string E_ChartSubType_SmoothLineStacked100Markers = "100% Stacked Smooth Line with Markers";
        private const string E_ChartSubType_Pie = "Pie";
        private const string E_ChartSubType_PieExploded = "Exploded Pie";
        private const string E_ChartSubType_PieStacked = "Stacked Pie";
        private const string E_ChartSubType_Pie3D = "3D Pie";
        private const string E_ChartSubType_PieExploded3D = "3D Exploded Pie";
        private const string E_ChartSubType_ScatterMarkers = "Scatter";
        private const string E_ChartSubType_ScatterSmoothLineMarkers = "Scatter Smooth Line with Markers";
        private const string E_ChartSubType_ScatterSmoothLine = "Scatter Smooth Line";
        private const string E_ChartSubType_ScatterLineMarkers = "Scatter Line with Markers";
        private const string E_ChartSubType_ScatterLine = "Scatter Line";
        private const string E_ChartSubType_Bubble = "Bubble";
        private const string E_ChartSubType_BubbleLine = "Bubble Line";
        private const string E_ChartSubType_Area = "Area";
        private const string E_ChartSubType_AreaStacked = "Stacked Area";
        private const string E_ChartSubType_AreaStacked100 = "100% Stacked Area";
        private const string E_ChartSubType_Area3D = "3D Area";
        private const string E_ChartSubType_AreaStacked3D = "3D Stacked Area";
        private const string E_ChartSubType_AreaStacked1003D = "3D 100% Stacked Area";
        private const string E_ChartSubType_Doughnut = "Doughnut";
        private const string E_ChartSubType_DoughnutExploded = "Exploded Doughnut";
        private const string E_ChartSubType_RadarLine = "Radar";
        private const string E_ChartSubType_RadarLineMarkers = "Radar with Markers";
        private const string E_ChartSubType_RadarLineFilled = "Filled Radar";
        private const string E_ChartSubType_StockHLC = "High-Low-Close";
        private const string E_ChartSubType_StockOHLC = "Open-High-Low-CLose";
        private const string E_ChartSubType_PolarMarkers = "Polar";
        private const string E_ChartSubType_PolarLine = "Polar Line";
        private const string E_ChartSubType_PolarLineMarkers = "Polar Line with Markers";
        private const string E_ChartSubType_PolarSmoothLine = "Polar Smooth Line";
        private const string E_ChartSubType_PolarSmoothLineMarkers = "Polar Smooth Line with Markers";
        #endregion Names for get/set chart object

        #region Predefined Chart Color Palettes
        /// <summary>
        /// Three parallel tables of 60 entries: index i of the red, green and blue arrays together
        /// forms one palette colour. SetColorPalette loops by the red array's length, so the green
        /// and blue arrays must be at least as long.
        /// </summary>
        private short[] backColorRed = new short[] { 193, 173, 112, 255, 178, 144, 247, 179, 243, 239, 93, 210, 199, 100, 220, 0, 0, 0, 184, 0, 189, 139, 85, 143, 47, 0, 255, 0, 105, 30, 34, 255, 255, 255, 240, 173, 240, 144, 255, 255, 32, 135, 0, 255, 128, 102, 0, 186, 147, 60, 199, 128, 255, 255, 218, 219, 205, 211, 139, 70 };
        private short[] backColorGreen = new short[] { 211, 93, 136, 233, 47, 165, 217, 117, 243, 202, 130, 6, 209, 149, 20, 255, 0, 139, 134, 100, 183, 0, 107, 188, 79, 206, 20, 191, 105, 144, 139, 0, 215, 105, 230, 216, 128, 238, 182, 160, 178, 206, 255, 0, 0, 205, 0, 85, 112, 179, 21, 128, 165, 69, 112, 112, 133, 160, 69, 130 };
        private short[] backColorBlue = new short[] { 225, 118, 158, 150, 89, 184, 105, 136, 243, 61, 173, 59, 218, 237, 60, 255, 139, 139, 11, 0, 107, 139, 47, 143, 79, 209, 147, 255, 105, 255, 34, 255, 0, 180, 140, 230, 128, 144, 193, 122, 170, 250, 0, 255, 0, 170, 205, 211, 219, 113, 133, 0, 0, 0, 214, 147, 63, 211, 19, 180 };
        #endregion Predefined Chart Color Palettes

        #endregion Private Variable and Constant

        /// <summary>
        /// The colour lists start empty and are only filled when SetColorPalette meets the None
        /// palette. _trendLine stays null until a trendline is calculated.
        /// </summary>
        public RenderingEngine()
        {
            _chartVisual = new ChartVisual();
            _customColorList = new List<Color>();
            _customBackColorList = new List<Color>();
        }

        /// <summary>
        /// Returns 0 on success and 1 on any failure. A failure can mean null arguments, an empty
        /// model list, incompatible series types, a data point that fails conversion, or an
        /// exception caught inside MakeChart. Only m_vChartModel[0] is drawn; any further chart
        /// models are ignored.
        /// </summary>
        public int GenerateChart(Chart chart, CChartsModel chartsModel, bool isPreview)
        {
            if (chart == null || chartsModel == null)
                return 1;

            // An empty model list is rejected before the chart is touched, so the previous drawing
            // stays on screen.
            if (chartsModel.m_vChartModel.Count == 0)
                return 1;

            CChartModel chartModel = chartsModel.m_vChartModel[0];

            // The chart is cleared before the compatibility check, so a model rejected there still
            // leaves the chart empty, with just the fresh default area.
            ClearAndResetChartAndTrendline(chart, chartModel);

            if(CheckCompatibleChartTypes(chartModel) == false)
            {
                return 1;
            }

            return MakeChart(chart, chartModel, isPreview);
        }

        /// <summary>
        /// Returns false only when at least one series renders as Line and at least one series
        /// renders as Bar, Radar, Pie or Doughnut. For example, Line plus Area passes, and Line
        /// plus Pie fails. Any other mix passes, and an empty series list returns true. The names
        /// are tested with the Is*Chart helpers, so their Globals.CompareString matching applies.
        /// </summary>
        private bool CheckCompatibleChartTypes(CChartModel chartModel)
        {
            bool isLine = false;
            bool isBar = false;
            bool isRadar = false;
            bool isPie = false;
            bool isDoughnut = false;
            // The loop only gathers flags and never returns early, so the order of the series does
            // not affect the outcome.
            foreach (CDataSeries dataSeries in chartModel.m_series.m_vDataSeries)
            {
                string chartTypeString = dataSeries.m_renderAs;
                if (IsLineChart(chartTypeString))
                    isLine = true;
                if(IsBarChart(chartTypeString))
                    isBar = true;
                if (IsRadarChart(chartTypeString))
                    isRadar = true;
                if (IsPieChart(chartTypeString))
                    isPie = true;
                if (IsDoughnutChart(chartTypeString))
                    isDoughnut = true;
            }

            if (isLine && (isBar || isRadar || isPie || isDoughnut))
                return false;

            return true;
        }

        /// <summary>
        /// Removes everything a previous render added: series (including trendline, marker-twin and
        /// graph-point series), annotations, chart areas and legend custom items. Legends and
        /// titles themselves stay; titles are replaced later only in a full render. It then creates
        /// the single area that the axis methods address as ChartAreas[0].
        /// </summary>
        private void ClearAndResetChartAndTrendline(Chart chart, CChartModel chartModel)
        {
            // Dropping the old trendline makes AddGraphPoints and RemoveGraphPoints throw until
            // this render computes a new one.
            _trendLine = null;

            chart.Series.Clear();
            chart.Annotations.Clear();
            chart.ChartAreas.Clear();
            foreach (System.Windows.Forms.DataVisualization.Charting.Legend legend in chart.Legends)
                legend.CustomItems.Clear();

            // MakeChart and the axis methods address ChartAreas[0], so this area must exist before
            // they run. The doughnut path may replace it later.
            ChartArea defaultChartArea = new ChartArea();
            chart.ChartAreas.Add(defaultChartArea);

            chart.ChartAreas[0].BackColor = Globals.ChartAreaBackColor;

            SetColorPalette(chart, chartModel);
        }

        /// <summary>
        /// The palette comes from the string in ChartConfiguration when that object exists,
        /// otherwise from m_chartAppearance. An unknown palette name makes Enum.Parse throw here,
        /// before MakeChart's try block, so the exception leaves GenerateChart. The custom lists
        /// are rebuilt only for the None palette; AdjustChart tests the same condition before using
        /// them, so they are filled whenever they are read.
        /// </summary>
        private void SetColorPalette(Chart chart, CChartModel chartModel)
        {
            if (chart == null || chartModel == null)
                return;

            if (chartModel.m_chartRoot.ChartConfiguration == null)
                chart.Palette = chartModel.m_chartAppearance.ColorPalette;
            else
                chart.Palette = (ChartColorPalette)System.Enum.Parse(typeof(ChartColorPalette), chartModel.m_chartRoot.ChartConfiguration.ChartAppearance.ColorPalette);

            // For a built-in palette the lists are left as they are. AdjustChart will not read
            // them in that case.
            if (chart.Palette != ChartColorPalette.None)
                return;

            // Clearing first keeps repeated renders from growing the lists past one entry per
            // table index.
            _customColorList.Clear();
            _customBackColorList.Clear();
            for (int i = 0; i < backColorRed.Count(); i++)
            {
                Color customBackColor = Color.FromArgb(backColorRed[i], backColorGreen[i], backColorBlue[i]);
                _customBackColorList.Add(customBackColor);
            }

            for (int i = 0; i < backColorRed.Count(); i++)
            {
                // The border colour is the back colour darkened by fixed per-channel amounts and
                // clamped at zero. For example, a back colour of (80, 200, 90) gives a border of
                // (6, 119, 3), and a red of 50 would clamp to 0.
                int borderColorRed = backColorRed[i] - 74;
                int borderColorGreen = backColorGreen[i] - 81;
                int borderColorBlue = backColorBlue[i] - 87;

                if (borderColorRed < 0)
                    borderColorRed = 0;
                if (borderColorGreen < 0)
                    borderColorGreen = 0;
                if (borderColorBlue < 0)
                    borderColorBlue = 0;

                Color customColor = Color.FromArgb(borderColorRed, borderColorGreen, borderColorBlue);

                _customColorList.Add(customColor);
            }
        }

        /// <summary>
        /// Builds the full chart inside one try block. It does the title and axes (full render
        /// only), then the series loop, the doughnut area split, the finding-data and statistics
        /// series, and finally AdjustChart. Any exception is shown to the user and turned into
        /// return value 1, leaving the chart in whatever partial state it reached.
        /// </summary>
        private int MakeChart(Chart chart, CChartModel chartModel, bool isPreview)
        {
            // The Y bounds start from the model's configured scale and are what SetYAxis receives
            // in a full render.
            double yMaximum = chartModel.m_axisY.m_scale.m_maximum;
            double yMinimum = chartModel.m_axisY.m_scale.m_minimum;
            int biggestPointCount = 0;
            bool yAsString = false;
            string primaryRenderAs = "";

            try
            {
                // Thumbnails get no title; the full render replaces all existing titles with one
                // new title.
                if (!isPreview)
                    SetChartTitle(chart, chartModel.m_title);

                if (!isPreview)
                {
                    #region X,Y axises
                    // primaryRenderAs is still empty at this point, because it is only filled from
                    // the first series inside the loop below. SetXAxis and SetYAxis therefore see
                    // an empty type name.
                    SetXAxis(chart, chartModel, primaryRenderAs);
                    string yAutoCalcMax = chartModel.m_axisY.m_scale.m_autoMaximum;
                    string yAutoCalcMin = chartModel.m_axisY.m_scale.m_autoMinimum;
                    // A zero-height configured Y range is widened so the axis has a span. If both
                    // bounds are 0 the maximum becomes 1. If both are -5 the maximum becomes 0,
                    // giving -5..0. If both are 5 the minimum becomes 0, giving 0..5. Only these
                    // local copies change; the model keeps its values.
                    if (!yAsString && yMaximum == yMinimum)
                    {
                        if (yMinimum == 0)
                        {
                            yMaximum = yMinimum + 1;
                        }
                        else if (yMaximum < 0)
                        {
                            yMaximum = 0;
                        }
                        else if (yMaximum > 0)
                        {
                            yMinimum = 0;
                        }
                        // Forcing both auto flags to "False" makes SetYAxis apply the widened
                        // bounds instead of leaving the axis to automatic scaling.
                        yAutoCalcMax = "False";
                        yAutoCalcMin = "False";
                    }
                    SetYAxis(chart, chartModel, yAutoCalcMax, yAutoCalcMin, yMaximum, yMinimum, primaryRenderAs);
                    #endregion
                }

                // Counts processed series so the first one can be recognised in the loop.
                long dataSeriesCount = 0;
                SeriesCollection seriesCollection = chart.Series;
                foreach (CDataSeries dataSeriesInModel in chartModel.m_series.m_vDataSeries)
                {
                    // Each series is added to the chart before its points are filled. If
                    // HandleDataPoints fails, the half-built series stays in the chart when
                    // MakeChart returns 1.
                    System.Windows.Forms.DataVisualization.Charting.Series dataSeries = new System.Windows.Forms.DataVisualization.Charting.Series();
                    seriesCollection.Add(dataSeries);
                    // The chart type is assigned only when both the type and the sub-type names
                    // are non-empty. Otherwise the series keeps the control's default type and
                    // _chartVisual is not reset for it.
                    SeriesChartType chartType = SeriesChartType.Area;

                    string chartTypeString = dataSeriesInModel.m_renderAs;
                    string chartSubTypeString = dataSeriesInModel.m_subChartType;
                    if (chartTypeString.Length != 0 && chartSubTypeString.Length != 0)
                    {
                        chartType = this.SetChartTypeByName(chartTypeString, chartSubTypeString);
                        dataSeries.ChartType = chartType;
                    }
                    #region For CSV in GSP
                    // The series name feeds point tooltips, the confidence check in
                    // HandleDataPoints, and trendline series names and legend text. An empty model
                    // name leaves the name the control gives the series.
                    if (!string.IsNullOrEmpty(dataSeriesInModel.m_seriesName))
                        dataSeries.Name = dataSeriesInModel.m_seriesName;
                    if (!string.IsNullOrEmpty(dataSeriesInModel.m_seriesTag))
                        dataSeries.Tag = dataSeriesInModel.m_seriesTag;
                    #endregion
                    // Seeds chosen so that the first plotted value replaces both bounds.
                    // HandleDataPoints updates them by reference.
                    double seriesYMinimum = double.MaxValue;
                    double seriesYMaximum = double.MinValue;
                    // HandleDataPoints returns false only when a converted value fails its
                    // invariant-culture round trip. Points outside the axis range or with no
                    // values are skipped silently and do not fail the series.
                    if (!HandleDataPoints(dataSeriesInModel, dataSeries, chartModel, ref seriesYMinimum, ref seriesYMaximum, ref yAsString))
                    {
                        return 1;
                    }
                    if (!yAsString)
                    {
                        // Only the first series fixes primaryRenderAs. Trendline creation and
                        // AdjustChart's type-dependent steps (zero start, stacking arithmetic, pie
                        // colouring, radar handling) follow the first series' render name even
                        // when later series name other types.
                        if (dataSeriesCount == 0)
                        {
                            #region Using for all calculations
                            yMinimum = seriesYMinimum;
                            yMaximum = seriesYMaximum;
                            primaryRenderAs = chartTypeString;
                            #endregion
                        }

                        if (seriesYMinimum < yMinimum)
                            yMinimum = seriesYMinimum;
                        if (seriesYMaximum > yMaximum)
                            yMaximum = seriesYMaximum;
                        if (biggestPointCount < dataSeriesInModel.m_dataPoints.m_vDataPoint.Count)
                            biggestPointCount = dataSeriesInModel.m_dataPoints.m_vDataPoint.Count;
                    }
                    #region Trendline Creation
                    // Once the first series renders as XY(Scatter), every later series in a full
                    // render also gets a trendline attempt, whatever its own type.
                    if (isPreview == false && Globals.CompareString(primaryRenderAs, E_ChartType_XYScatter))
                        CreateTrendline(chart, chartModel, dataSeries, dataSeriesInModel.m_trendline);
                    #endregion
                    // Applies the model's marker size and style. In AdjustChart, line-type series
                    // without a Tag may have their style replaced when the sub-type asks for
                    // markers.
                    SetMarker(dataSeries, dataSeriesInModel.m_marker);
                    dataSeriesCount++;
                }

                #region For Doughnut chart
                // The doughnut layout depends only on the first series' chart type. Each series
                // then gets its own nested chart area, so several doughnuts form concentric rings.
                if (seriesCollection.Count > 0 && seriesCollection[0].ChartType == SeriesChartType.Doughnut)
                {
                    // Clearing removes the area that SetXAxis and SetYAxis configured. From here
                    // on, ChartAreas[0] is the new outermost area, "chartArea0".
                    chart.ChartAreas.Clear();
                    for (int i = 0; i < seriesCollection.Count; i++)
                    {
                        string areaName = "chartArea" + i.ToString(System.Globalization.CultureInfo.InvariantCulture);
                        // Area i shrinks by the fraction i/n. With 3 series the fractions are 0,
                        // 0.333 and 0.667, giving areas of 100%, 66.7% and 33.3% of the available
                        // space, each centred.
                        float percentage = (float)i / (float)seriesCollection.Count;
                        CreateDoughnutChartArea(chart, percentage, areaName, true);
                    }

                    // The two counters run in opposite directions: series 0 goes to the last
                    // (smallest, innermost) area and the last series to area 0 (outermost). For 3
                    // series: series 0 → chartArea2, series 1 → chartArea1, series 2 → chartArea0.
                    int serieIndex = 0;
                    for (int i = seriesCollection.Count - 1; i >= 0; i--)
                    {
                        System.Windows.Forms.DataVisualization.Charting.Series series = seriesCollection[serieIndex];

                        if (serieIndex == 0)
                            series.IsVisibleInLegend = true;
                        else
                            series.IsVisibleInLegend = false;

                        // Only series 0 stays visible in the legend, so the doughnut rings do not
                        // list every series.
                        series.ChartArea = chart.ChartAreas[i].Name;
                        serieIndex++;
                    }
                }
                #endregion

                // Order matters here. The finding-data series must exist before the statistics
                // pass rescales the axes, and AdjustChart runs last so its stacking, colouring and
                // 3D steps see every series added so far, including trendline, finding and
                // statistics series.
                AddFindingDataSeries(chart, chartModel);
                AddStatisticsDataSeries(chart, chartModel);
                AdjustChart(chart, isPreview, primaryRenderAs, chartModel);
                return 0;
            }
            catch (Exception e)
            {
                // The message box shows only the exception text. The method then falls through and
                // returns 1.
                MessageBox.Show(e.Message);
            }
            return 1;
        }

        /// <summary>
        /// The title's font family comes from a fresh Title's default font; only the size and bold
        /// style come from the model. Bold applies only when m_bold matches "True" under
        /// Globals.CompareString. Clearing first keeps one title per chart.
        /// </summary>
        private void SetChartTitle(Chart chart, CTitle ctitle)
        {
            Title title = new Title();

            title.Text = ctitle.m_name;

            if (Globals.CompareString(ctitle.m_bold, "True"))
                title.Font = new Font(title.Font.FontFamily, ctitle.m_fontSize, FontStyle.Bold);
            else
                title.Font = new Font(title.Font.FontFamily, ctitle.m_fontSize);

            chart.Titles.Clear();
            chart.Titles.Add(title);
        }

        #region setChartType operations

        /// <summary>
        /// Maps a type name and a sub-type name to a control chart type and records the extra
        /// visual traits in _chartVisual. Matching uses ordinal ==, so case and spacing must match
        /// the constants exactly. Any unmatched combination returns SeriesChartType.Area with all
        /// flags at their reset values.
        /// </summary>
        private SeriesChartType SetChartTypeByName(string strChartType, string strChartSubType)
        {
            // The flags are reset on every call, so after the series loop they reflect only the
            // last series that reached this method.
            _chartVisual.Reset();

            SeriesChartType chartType = SeriesChartType.Area;
            #region Type
            if (strChartType == E_ChartType_Area)
            {
                #region Sub
                if (strChartSubType == E_ChartSubType_Area)
                {
                    chartType = SeriesChartType.Area;
                }
                else if (strChartSubType == E_ChartSubType_Area3D)
                {
                    chartType = SeriesChartType.Area;
                    _chartVisual.Is3D = true;
                }
                else if (strChartSubType == E_ChartSubType_AreaStacked)
                {
                    chartType = SeriesChartType.StackedArea;
                    _chartVisual.IsStacked = true;
                }
                else if (strChartSubType == E_ChartSubType_AreaStacked100)
                {
                    chartType = SeriesChartType.StackedArea100;
                    _chartVisual.IsStacked = true;
                    _chartVisual.Is100 = true;
                }
                else if (strChartSubType == E_ChartSubType_AreaStacked1003D)
                {
                    chartType = SeriesChartType.StackedArea100;
                    _chartVisual.IsStacked = true;
                    _chartVisual.Is100 = true;
                    _chartVisual.Is3D = true;
                }
                else if (strChartSubType == E_ChartSubType_AreaStacked3D)
                {
                    chartType = SeriesChartType.StackedArea;
                    _chartVisual.IsStacked = true;
                    _chartVisual.Is3D = true;
                }
                #endregion
            }
            else if (strChartType == E_ChartType_Bar)
            {
                #region Sub
                if (strChartSubType == E_ChartSubType_Bar3D)
                {
                    chartType = SeriesChartType.Bar;
                    _chartVisual.Is3D = true;
                }
                else if (strChartSubType == E_ChartSubType_BarClustered)
                {
                    chartType = SeriesChartType.Bar;
                    _chartVisual.IsCluster = true;
                }
                else if (strChartSubType == E_ChartSubType_BarClustered3D)
                {
                    chartType = SeriesChartType.Bar;
                    _chartVisual.Is3D = true;
                    _chartVisual.IsCluster = true;
                }
                else if (strChartSubType == E_ChartSubType_BarStacked)
                {
                    chartType = SeriesChartType.StackedBar;
                    _chartVisual.IsStacked = true;
                }
                else if (strChartSubType == E_ChartSubType_BarStacked100)
                {
                    chartType = SeriesChartType.StackedBar100;
                    _chartVisual.Is100 = true;
                    _chartVisual.IsStacked = true;
                }
                else if (strChartSubType == E_ChartSubType_BarStacked1003D)
                {
                    chartType = SeriesChartType.StackedBar100;
                    _chartVisual.Is100 = true;
                    _chartVisual.IsStacked = true;
                    _chartVisual.Is3D = true;
                }
                else if (strChartSubType == E_ChartSubType_BarStacked3D)
                {
                    chartType = SeriesChartType.StackedBar;
                    _chartVisual.IsStacked = true;
                    _chartVisual.Is3D = true;
                }
                #endregion

            }
            else if (strChartType == E_ChartType_Column)
            {
                #region Sub
                if (strChartSubType == E_ChartSubType_Column3D)
                {
                    chartType = SeriesChartType.Column;
                    _chartVisual.Is3D = true;
                }
                else if (strChartSubType == E_ChartSubType_ColumnClustered)
                {
                    chartType = SeriesChartType.Column;
                    _chartVisual.IsCluster = true;
                }
                else if (strChartSubType == E_ChartSubType_ColumnClustered3D)
                {
                    chartType = SeriesChartType.Column;
                    _chartVisual.Is3D = true;
                    _chartVisual.IsCluster = true;
                }
                else if (strChartSubType == E_ChartSubType_ColumnStacked)
                {
                    chartType = SeriesChartType.StackedColumn;
                    _chartVisual.IsStacked = true;
                }
                else if (strChartSubType == E_ChartSubType_ColumnStacked100)
                {
                    chartType = SeriesChartType.StackedColumn100;
                    _chartVisual.Is100 = true;
                    _chartVisual.IsStacked = true;
                }
                else if (strChartSubType == E_ChartSubType_ColumnStacked1003D)
                {
                    chartType = SeriesChartType.StackedColumn100;
                    _chartVisual.Is100 = true;
                    _chartVisual.IsStacked = true;
                    _chartVisual.Is3D = true;
                }
                else if (strChartSubType == E_ChartSubType_ColumnStacked3D)
                {
                    chartType = SeriesChartType.StackedColumn;
                    _chartVisual.IsStacked = true;
                    _chartVisual.Is3D = true;
                }
                #endregion
            }
            else if (strChartType == E_ChartType_Doughnut)
            {
                #region Sub
                if (strChartSubType == E_ChartSubType_Doughnut)
                {
                    chartType = SeriesChartType.Doughnut;
                }
                else if (strChartSubType == E_ChartSubType_DoughnutExploded)
                {
                    chartType = SeriesChartType.Doughnut;
                    _chartVisual.IsExploded = true;
                }
                #endregion
            }
            else if (strChartType == E_ChartType_Line)
            {
                #region Sub
                if (strChartSubType == E_ChartSubType_Line)
                {
                    chartType = SeriesChartType.Line;
                }
                else if (strChartSubType == E_ChartSubType_Line3D)
                {
                    chartType = SeriesChartType.Line;
                    _chartVisual.Is3D = true;
                }
                else if (strChartSubType == E_ChartSubType_LineMarkers)
                {
                    chartType = SeriesChartType.Line;
                    _chartVisual.HasMarker = true;
                }
                else if (strChartSubType == E_ChartSubType_LineStacked)
                {
                    // The control has no stacked line type, so stacked lines stay plain Line with
                    // IsStacked set. AdjustChart then sums the values of earlier series into later
                    // ones to draw the stack.
                    chartType = SeriesChartType.Line;
                    _chartVisual.IsStacked = true;
                }
                else if (strChartSubType == E_ChartSubType_LineStacked100)
                {
                    chartType = SeriesChartType.Line;
                    _chartVisual.Is100 = true;
                    _chartVisual.IsStacked = true;
                }
                else if (strChartSubType == E_ChartSubType_LineStacked100Markers)
                {
                    chartType = SeriesChartType.Line;
                    _chartVisual.Is100 = true;
                    _chartVisual.IsStacked = true;
                    _chartVisual.HasMarker = true;
                }
                else if (strChartSubType == E_ChartSubType_LineStackedMarkers)
                {
                    chartType = SeriesChartType.Line;
                    _chartVisual.IsStacked = true;
                    _chartVisual.HasMarker = true;
                }
                #endregion
            }
            else if (strChartType == E_ChartType_Pie)
            {
                #region Sub
                if (strChartSubType == E_ChartSubType_Pie)
                {
                    chartType = SeriesChartType.Pie;
                }
                else if (strChartSubType == E_ChartSubType_Pie3D)
                {
                    chartType = SeriesChartType.Pie;
                    _chartVisual.Is3D = true;
                }
                else if (strChartSubType == E_ChartSubType_PieExploded)
                {
                    chartType = SeriesChartType.Pie;
                    _chartVisual.IsExploded = true;
                }
                else if (strChartSubType == E_ChartSubType_PieExploded3D)
                {
                    chartType = SeriesChartType.Pie;
                    _chartVisual.Is3D = true;
                    _chartVisual.IsExploded = true;
                }
                else if (strChartSubType == E_ChartSubType_PieStacked)
                {
                    // "Stacked Pie" only sets IsStacked. In AdjustChart, the stacked branches that
                    // change values act only on line and smooth-line charts.
                    chartType = SeriesChartType.Pie;
                    _chartVisual.IsStacked = true;
                }
                #endregion
            }
            else if (strChartType == E_ChartType_Radar)
            {
                #region Sub
                // Plain and marker radar set the "Line" drawing style. The filled variant leaves
                // RadarDrawingStyle at whatever Reset gives it. AdjustChart copies the value onto
                // every series.
                if (strChartSubType == E_ChartSubType_RadarLine)
                {
                    chartType = SeriesChartType.Radar;
                    _chartVisual.RadarDrawingStyle = "Line";
                }
                else if (strChartSubType == E_ChartSubType_RadarLineFilled)
                {
                    chartType = SeriesChartType.Radar;
                }
                else if (strChartSubType == E_ChartSubType_RadarLineMarkers)
                {
                    chartType = SeriesChartType.Radar;
                    _chartVisual.RadarDrawingStyle = "Line";
                    _chartVisual.HasMarker = true;
                }
                #endregion
            }
            else if (strChartType == E_ChartType_SmoothLine)
            {
                #region Sub
                if (strChartSubType == E_ChartSubType_SmoothLine)
                {
                    chartType = SeriesChartType.Spline;
                }
                else if (strChartSubType == E_ChartSubType_SmoothLineMarkers)
                {
                    chartType = SeriesChartType.Spline;
                    _chartVisual.HasMarker = true;
                }
                else if (strChartSubType == E_ChartSubType_SmoothLineStacked)
                {
                    chartType = SeriesChartType.Spline;
                    _chartVisual.IsStacked = true;
                }
                else if (strChartSubType == E_ChartSubType_SmoothLineStacked100)
                {
                    chartType = SeriesChartType.Spline;
                    _chartVisual.Is100 = true;
                    _chartVisual.IsStacked = true;
                }
                else if (strChartSubType == E_ChartSubType_SmoothLineStacked100Markers)
                {
                    chartType = SeriesChartType.Spline;
                    _chartVisual.Is100 = true;
                    _chartVisual.IsStacked = true;
                    _chartVisual.HasMarker = true;
                }
                else if (strChartSubType == E_ChartSubType_SmoothLineStackedMarkers)
                {
                    chartType = SeriesChartType.Spline;
                    _chartVisual.IsStacked = true;
                    _chartVisual.HasMarker = true;
                }
                #endregion
            }
            else if (strChartType == E_ChartType_XYScatter)
            {
                #region Sub
                // Scatter sub-types reuse Line, Spline and Point. HandleDataPoints keeps the
                // numeric X values when a series has both X and Y, so these types plot against
                // real X positions.
                if (strChartSubType == E_ChartSubType_ScatterLine)
                {
                    chartType = SeriesChartType.Line;
                }
                else if (strChartSubType == E_ChartSubType_ScatterLineMarkers)
                {
                    chartType = SeriesChartType.Line;
                    _chartVisual.HasMarker = true;
                }
                else if (strChartSubType == E_ChartSubType_ScatterMarkers)
                {
                    chartType = SeriesChartType.Point;
                    _chartVisual.HasMarker = true;
                }
                else if (strChartSubType == E_ChartSubType_ScatterSmoothLine)
                {
                    chartType = SeriesChartType.Spline;
                }
                else if (strChartSubType == E_ChartSubType_ScatterSmoothLineMarkers)
                {
                    chartType = SeriesChartType.Spline;
                    _chartVisual.HasMarker = true;
                }
                #endregion
            }
            else if (strChartType == E_ChartType_Point)
            {
                // Point is matched on the type name alone; any sub-type yields Point.
                chartType = SeriesChartType.Point;
            }
            #endregion
            // The result is also the value of SeriesChartType.Area when no branch matched.
            return chartType;
        }
        #endregion

        /// <summary>
        /// Converts the model's points into chart points and per-point tooltips, and widens yMin
        /// and yMax by the plotted Y values. X and Y values go into separate lists, with one label
        /// per point that contributed anything. The layout is then chosen by which lists are
        /// non-empty: X/Y pairs, X values alone plotted against index, or Y values alone plotted
        /// against index. If both lists are non-empty but differ in length, for example when some
        /// points have both values and others only X, nothing is plotted and the method still
        /// returns true.
        /// </summary>
        private bool HandleDataPoints(CDataSeries dataSeriesInModel, System.Windows.Forms.DataVisualization.Charting.Series dataSeries, CChartModel chartModel, ref double yMin, ref double yMax, ref bool yAsString)
        {
            // The two value lists and the label list grow in step only when every point carries
            // the same kind of values.
            List<double> xFloatConvertedValue = new List<double>(), yFloatConvertedValue = new List<double>();
            List<string> xObjOriginalValue = new List<string>();
            foreach (CDataPoint dataPointInModel in dataSeriesInModel.m_dataPoints.m_vDataPoint)
            {
                // A point with neither value, like a point dropped as out of range, adds no label
                // to xObjOriginalValue below, so the labels keep step with the values.
                if (dataPointInModel.m_xValue != null && dataPointInModel.m_yValue != null)
                {
                    #region All values in this point are valid
                    // conver x, y axises values from raw values to determinable data
                    double xValue = Globals.ConvertToDouble(dataPointInModel.m_xValue);
                    // A point with both values is dropped as a whole when either value falls
                    // outside its axis scale, so neither value nor its label is kept.
                    double yValue = Globals.ConvertToDouble(dataPointInModel.m_yValue);
                    if (IsXValueOutofRange(xValue, chartModel.m_axisX) || IsYValueOutofRange(yValue, chartModel.m_axisY))
                        continue;

                    // convert from determinable data to float value
                    double xValueConvert;
                    // Each converted value is printed with the invariant culture and parsed back.
                    // A value that does not survive this round trip ends the whole series with
                    // false, and points already collected are discarded along with it.
                    if (double.TryParse(xValue.ToString(System.Globalization.CultureInfo.InvariantCulture), System.Globalization.NumberStyles.AllowLeadingSign | System.Globalization.NumberStyles.AllowDecimalPoint | System.Globalization.NumberStyles.AllowExponent, System.Globalization.CultureInfo.InvariantCulture, out xValueConvert))
                    {
                        xFloatConvertedValue.Add(xValue);
                    }
                    else
                    {
                        return false;
                    }

                    double yValueConvert;
                    if (double.TryParse(yValue.ToString(System.Globalization.CultureInfo.InvariantCulture), System.Globalization.NumberStyles.AllowLeadingSign | System.Globalization.NumberStyles.AllowDecimalPoint | System.Globalization.NumberStyles.AllowExponent, System.Globalization.CultureInfo.InvariantCulture, out yValueConvert))
                    {
                        yFloatConvertedValue.Add(yValue);
                    }
                    else
                    {
                        return false;
                    }
                    #endregion
                }
                else if (dataPointInModel.m_xValue != null)
                {
                    // A point with only an X value is checked against the X axis alone.
                    double xValue = Globals.ConvertToDouble(dataPointInModel.m_xValue);
                    if (IsXValueOutofRange(xValue, chartModel.m_axisX))
                        continue;

                    double xValueConvert;
                    if (double.TryParse(xValue.ToString(System.Globalization.CultureInfo.InvariantCulture), System.Globalization.NumberStyles.AllowLeadingSign | System.Globalization.NumberStyles.AllowDecimalPoint | System.Globalization.NumberStyles.AllowExponent, System.Globalization.CultureInfo.InvariantCulture, out xValueConvert))
                    {
                        xFloatConvertedValue.Add(xValue);
                    }
                    else
                    {
                        return false;
                    }
                }
                else if (dataPointInModel.m_yValue != null)
                {
                    double yValue = Globals.ConvertToDouble(dataPointInModel.m_yValue);
                    if (IsYValueOutofRange(yValue, chartModel.m_axisY))
                        continue;

                    double yValueConvert;
                    if (double.TryParse(yValue.ToString(System.Globalization.CultureInfo.InvariantCulture), System.Globalization.NumberStyles.AllowLeadingSign | System.Globalization.NumberStyles.AllowDecimalPoint | System.Globalization.NumberStyles.AllowExponent, System.Globalization.CultureInfo.InvariantCulture, out yValueConvert))
                    {
                        yFloatConvertedValue.Add(yValue);
                    }
                    else
                    {
                        return false;
                    }
                }
                else
                    continue;

                // save raw x axis values for tooltips and point labels
                xObjOriginalValue.Add(dataPointInModel.m_axisXLabel);
            }

            // With both lists filled, values are paired by index, so the i-th X value goes with
            // the i-th Y value.
            if (xFloatConvertedValue.Count > 0 && yFloatConvertedValue.Count > 0)
            {
                // add all float converted values to data point collection
                if (xFloatConvertedValue.Count == yFloatConvertedValue.Count)
                {
                    for (int i = 0; i < xFloatConvertedValue.Count; i++)
                    {
                        double xFloatValue = xFloatConvertedValue[i];
                        double yFloatValue = yFloatConvertedValue[i];

                        // in case of hide other points, seach down side data point and add to series
                        if (!chartModel.m_currentValue.m_hideOtherPoints || i == xFloatConvertedValue.Count / 2)
                        {
                            // With hide-other-points on, only index Count/2 is plotted: index 2 of
                            // 5 values, or index 2 of 4 values. yMin and yMax then come from that
                            // one point alone.
                            dataSeries.Points.AddXY(xFloatValue, yFloatValue);
                            if (yFloatValue < yMin)
                                yMin = yFloatValue;
                            if (yFloatValue > yMax)
                                yMax = yFloatValue;
                        }
                    }

                    // The series name is compared against whatever Globals.GetDisplayName returns
                    // for these arguments, and also against "Actual Value".
                    string confidenceSeriesName = Globals.GetDisplayName(25805u, "Confidence");
                    // With other points hidden, the one point shown is the middle one, and so is its label.
                    int labelOffset = chartModel.m_currentValue.m_hideOtherPoints ? xFloatConvertedValue.Count / 2 : 0;
                    // Points are walked by their index in the series, which with hidden points
                    // differs from their index in the label list by labelOffset.
                    for (int i = 0; i < dataSeries.Points.Count; i++)
                    {
                        System.Windows.Forms.DataVisualization.Charting.DataPoint dataPoint = dataSeries.Points[i];

                        // For the confidence and actual-value series, a label containing "%"
                        // switches the Y part of the tooltip to a fixed percentage, so 0.1234
                        // shows as 12.34 percent.
                        if ((dataSeries.Name == confidenceSeriesName || dataSeries.Name == "Actual Value") && xObjOriginalValue[i + labelOffset].Contains("%"))
                        {
                            string percentValueString = dataPoint.YValues[0].ToString("P2");
                            // The #VALX{...} and #VALY{...} keywords are filled in by the chart
                            // control when the tooltip is shown, using the format string between
                            // the braces.
                            dataPoint.ToolTip = dataSeries.Name + " - " + xObjOriginalValue[i + labelOffset] + "\n(X: #VALX{" + this.GetNumberFormat(dataSeriesInModel.m_dataType, dataSeriesInModel.m_decimals) + "}; Y: " + percentValueString + ")";
                        }
                        else
                        {
                            dataPoint.ToolTip = dataSeries.Name + " - " + xObjOriginalValue[i + labelOffset] + "\n(X: #VALX{" + this.GetNumberFormat(dataSeriesInModel.m_dataType, dataSeriesInModel.m_decimals) + "}; Y: #VALY{" + this.GetNumberFormat(dataSeriesInModel.m_dataType, dataSeriesInModel.m_decimals) + "})";
                        }

                        // The Tag keeps the format string; AdjustChart later formats stacked-point
                        // tooltips with YValues[0].ToString(Tag). Whatever is stored here must be
                        // a valid numeric format.
                        dataPoint.Tag = this.GetNumberFormat(dataSeriesInModel.m_dataType, dataSeriesInModel.m_decimals);
                    }
                }
            }
            else if (xFloatConvertedValue.Count > 0)
            {
                // Lone X values are drawn as Y values at positions 0, 1, 2 and so on, and they
                // also widen the Y bounds. Labels line up one to one here, because every kept
                // point added exactly one X value and one label.
                int pointIndex = 0;
                foreach (double xFloatValue in xFloatConvertedValue)
                {
                    dataSeries.Points.AddXY(pointIndex, xFloatValue);
                    if (xFloatValue < yMin)
                        yMin = xFloatValue;
                    if (xFloatValue > yMax)
                        yMax = xFloatValue;
                    pointIndex++;
                }

                // Each point shows its model label on the axis, and the tooltip names that label
                // through the #AXISLABEL keyword.
                for (int i = 0; i < dataSeries.Points.Count; i++)
                {
                    System.Windows.Forms.DataVisualization.Charting.DataPoint dataPoint = dataSeries.Points[i];
                    // This indexing relies on the label list being as long as the point list,
                    // which the skip rules above keep true in this branch.
                    dataPoint.AxisLabel = xObjOriginalValue[i];
                    dataPoint.ToolTip = dataSeries.Name + " - #AXISLABEL\nValue: #VALX{" + this.GetNumberFormat(dataSeriesInModel.m_dataType, dataSeriesInModel.m_decimals) + "}";
                    dataPoint.Tag = this.GetNumberFormat(dataSeriesInModel.m_dataType, dataSeriesInModel.m_decimals);
                }
            }
            else if (yFloatConvertedValue.Count > 0)
            {
                // Lone Y values take the same index-based layout as lone X values, with their
                // labels on the X axis.
                int pointIndex = 0;
                foreach (double yFloatValue in yFloatConvertedValue)
                {
                    dataSeries.Points.AddXY(pointIndex, yFloatValue);
                    if (yFloatValue < yMin)
                        yMin = yFloatValue;
                    if (yFloatValue > yMax)
                        yMax = yFloatValue;
                    pointIndex++;
                }

                for (int i = 0; i < dataSeries.Points.Count; i++)
                {
                    System.Windows.Forms.DataVisualization.Charting.DataPoint dataPoint = dataSeries.Points[i];
                    dataPoint.AxisLabel = xObjOriginalValue[i];
                    dataPoint.ToolTip = dataSeries.Name + " - #AXISLABEL\nValue: #VALY{" + this.GetNumberFormat(dataSeriesInModel.m_dataType, dataSeriesInModel.m_decimals) + "}";
                    dataPoint.Tag = this.GetNumberFormat(dataSeriesInModel.m_dataType, dataSeriesInModel.m_decimals);
                }
            }

            // Skipped and out-of-range points never cause false; an empty result simply leaves the
            // series without points.
            return true;
        }

        /// <summary>
        /// Builds trendline series for one data series from its plotted points. TrendlineEngine
        /// does the fitting and _trendLine keeps the result. Each requested type that is valid adds
        /// a line series named "&lt;equation&gt; (&lt;type&gt;:&lt;series&gt;)" and, if asked, a
        /// callout with the equation and/or R². A requested type that is not valid adds a single
        /// shared error note instead.
        /// </summary>
        private void CreateTrendline(Chart chart, CChartModel chartmodel, System.Windows.Forms.DataVisualization.Charting.Series dataSeries, CTrendline trendlineInModel)
        {
            // A disabled trendline, hidden points, or an empty type list each end the method
            // before anything is calculated, leaving _trendLine unchanged.
            if (Globals.CompareString(trendlineInModel.m_enabled, "False"))
                return;

            if (chartmodel.m_currentValue.m_hideOtherPoints)
                return;

            if (trendlineInModel.m_types.Count == 0)
                return;

            // Points with more than one Y value are not used for fitting.
            List<double> xList = new List<double>();
            List<double> yList = new List<double>();
            foreach (DataPoint dataPoint in dataSeries.Points)
            {
                if (dataPoint.YValues.Count() == 1)
                {
                    xList.Add(dataPoint.XValue);
                    yList.Add(dataPoint.YValues[0]);
                }
            }
            // Both lists grow together, so in practice this returns only for a series with no
            // usable points.
            if (xList.Count == 0 || yList.Count == 0 || xList.Count != yList.Count)
                return;

            // When m_decimals is empty or does not parse as an unsigned number, uint.MaxValue is
            // what reaches the trendline engine.
            uint decimalPlaces = uint.MaxValue;
            if (!string.IsNullOrEmpty(trendlineInModel.m_decimals))
            {
                if (!uint.TryParse(trendlineInModel.m_decimals, out decimalPlaces))
                    decimalPlaces = uint.MaxValue;
            }

            // _trendLine is replaced even if no line series ends up being drawn, so the
            // graph-point methods work against this latest result.
            _trendLine = TrendlineEngine.CalculateTrendline(xList, yList, decimalPlaces);
            if (_trendLine == null)
                return;

            // A single "Unknown" type means no type was chosen. The name returned by
            // GetBestShownR2TrendlineTypeName replaces it in the model and, when present, in the
            // configuration, so later renders and saved settings reuse that type instead of
            // choosing again.
            if (trendlineInModel.m_types.Count == 1 && Globals.CompareString(trendlineInModel.m_types[0], E_ChartType_UNKNOWN))
            {
                string bestTrendlineName = _trendLine.GetBestShownR2TrendlineTypeName(null);
                trendlineInModel.m_types.Clear();
                trendlineInModel.m_types.Add(bestTrendlineName);
                if (chartmodel.m_chartRoot.ChartConfiguration != null)
                {
                    chartmodel.m_chartRoot.ChartConfiguration.Trendline.Types.Clear();
                    chartmodel.m_chartRoot.ChartConfiguration.Trendline.Types.Add(bestTrendlineName);
                }
            }

            // Several types can be drawn for one series; each iteration switches
            // _trendLine.TrendLineType, so the last type in the list is the one left set
            // afterwards.
            foreach (string trendlineTypeString in trendlineInModel.m_types)
            {
                TrendLineType trendlineType = TrendLineClass.ConvertTrendlineTypeFromName(trendlineTypeString);
                // Names that convert to -1 are skipped without any series or error note.
                if ((int)trendlineType != -1)
                {
                    _trendLine.TrendLineType = trendlineType;
                    if (_trendLine.IsValid())
                    {
                        #region Add Trendline
                        // The Tag prefix "Trendline:" is what IsTrendlineSeries looks for.
                        var trendlineSeries = new System.Windows.Forms.DataVisualization.Charting.Series();
                        trendlineSeries.Tag = "Trendline: " + _trendLine.TrendLineType.ToString() + " (" + dataSeries.Name + ")";
                        // AddGraphPoints and RemoveGraphPoints find this series by the prefix
                        // "<equation> (", so the equation text must open the name.
                        trendlineSeries.Name = _trendLine.EquationForm + " (" + _trendLine.TrendLineType.ToString() + ":" + dataSeries.Name + ")";
                        trendlineSeries.ChartType = SeriesChartType.Line;
                        trendlineSeries.Enabled = true;
                        trendlineSeries.BorderWidth = 3;
                        trendlineSeries.IsVisibleInLegend = true;
                        // The points come straight from the calculated arrays; AddGraphPoints may
                        // later insert extra points at either end of this series.
                        trendlineSeries.Points.DataBindXY(_trendLine.TrendLineX, _trendLine.TrendLineY);
                        trendlineSeries.LegendText = _trendLine.TrendLineType.ToString() + " (" + dataSeries.Name + " )";
                        chart.Series.Add(trendlineSeries);

                        // The callout text is built in order: equation first, then R² on a new
                        // line when both are requested.
                        if (trendlineInModel.m_showEquation || trendlineInModel.m_showR2)
                        {
                            System.Windows.Forms.DataVisualization.Charting.CalloutAnnotation textAnnotation = new System.Windows.Forms.DataVisualization.Charting.CalloutAnnotation();
                            textAnnotation.Text = "";
                            if (trendlineInModel.m_showEquation)
                                textAnnotation.Text = _trendLine.EquationForm;
                            if (trendlineInModel.m_showR2)
                            {
                                if (textAnnotation.Text.Length > 0)
                                    textAnnotation.Text += Environment.NewLine;
                                textAnnotation.Text += "R^2 = " + Globals.FormatDouble(_trendLine.R2, _trendLine.DecimalPlaces);
                            }
                            textAnnotation.AllowMoving = true;
                            textAnnotation.BackColor = System.Drawing.Color.FromArgb(255, 255, 192);
                            textAnnotation.AnchorAlignment = ContentAlignment.MiddleLeft;
                            textAnnotation.Visible = true;
                            int TextPointIndex = trendlineSeries.Points.Count;
                            // The callout anchors to the second-to-last trendline point, or to
                            // point 0 when there are fewer than two. With 50 points it sits on
                            // index 48.
                            int AnchorPoint = TextPointIndex - 2 >= 0 ? TextPointIndex - 2 : 0;
                            textAnnotation.AnchorDataPoint = trendlineSeries.Points[AnchorPoint];
                            chart.Annotations.Add(textAnnotation);
                        }
                        #endregion
                    }
                    else
                    {
                        #region Add Trendline Error Message
                        // Only one error note is kept per chart. Finding an existing one returns
                        // from the whole method, so any remaining types for this series are not
                        // processed.
                        foreach (Annotation annotation in chart.Annotations)
                        {
                            if (annotation.Tag != null && annotation.Tag.ToString() == "Trendline Error Tag")
                                return;
                        }

                        // The error note is placed at fixed anchor coordinates and can be dragged
                        // by the user.
                        RectangleAnnotation trendlineErrorTextAnnotation = new RectangleAnnotation();
                        trendlineErrorTextAnnotation.Tag = "Trendline Error Tag";
                        trendlineErrorTextAnnotation.Text = "Trendline Error";
                        trendlineErrorTextAnnotation.BackColor = System.Drawing.Color.FromArgb(255, 255, 192);
                        trendlineErrorTextAnnotation.AnchorX = 70;
                        trendlineErrorTextAnnotation.AnchorY = 15;
                        trendlineErrorTextAnnotation.AllowMoving = true;
                        chart.Annotations.Add(trendlineErrorTextAnnotation);
                        #endregion
                    }
                }
            }
        }

        /// <summary>
        /// A value is out of range when it lies outside the X scale's minimum and maximum; both
        /// bounds are inclusive. With a scale of 0..10, 10 is kept and 10.5 is dropped. When
        /// autoMaximum is "True" (any case), nothing is filtered at either end, whatever
        /// autoMinimum says.
        /// </summary>
        private bool IsXValueOutofRange(double value, CAxisX axis)
        {
            if (string.Equals(axis.m_scale.m_autoMaximum, "True", System.StringComparison.OrdinalIgnoreCase))
                return false;

            if (value < axis.m_scale.m_minimum || value > axis.m_scale.m_maximum)
                return true;

            return false;
        }

        /// <summary>
        /// Same rule as the X check, applied to the Y scale. The "True" test on autoMaximum again
        /// disables both bounds.
        /// </summary>
        private bool IsYValueOutofRange(double value, CAxisY axis)
        {
            if (string.Equals(axis.m_scale.m_autoMaximum, "True", System.StringComparison.OrdinalIgnoreCase))
                return false;

            if (value < axis.m_scale.m_minimum || value > axis.m_scale.m_maximum)
                return true;

            return false;
        }

        /// <summary>
        /// The size is always copied from the model, even when the style is left unchanged.
        /// </summary>
        private void SetMarker(System.Windows.Forms.DataVisualization.Charting.Series series, CMarker marker)
        {
            series.MarkerSize = marker.m_size;
            if (!string.IsNullOrEmpty(marker.m_style))
            {
                MarkerStyle markerStyle = this.ConvertMarkerStyle(marker.m_style);
                series.MarkerStyle = markerStyle;
            }
        }

        /// <summary>
        /// Only "star", as matched by Globals.CompareString, gives Star5; every other non-empty
        /// name becomes Circle.
        /// </summary>
        private MarkerStyle ConvertMarkerStyle(string strMarkerStyle)
        {
            MarkerStyle markerStyle = MarkerStyle.Circle;

            if (Globals.CompareString(strMarkerStyle, "star"))
                markerStyle = MarkerStyle.Star5;

            return markerStyle;
        }

        /// <summary>
        /// Configures the X axis of the first chart area from the model: title at 12pt, major grid,
        /// label format, fixed or automatic bounds, and margins. Pie and doughnut types return at
        /// once because they have no axes.
        /// </summary>
        private void SetXAxis(Chart chart, CChartModel chartModel, string chartTypeString)
        {
            if (this.IsPieChart(chartTypeString) || this.IsDoughnutChart(chartTypeString))
                return;

            CAxisX axisX = chartModel.m_axisX;
            Axis xaxis = chart.ChartAreas[0].AxisX;
            if (!string.IsNullOrEmpty(axisX.m_title))
            {
                xaxis.Title = axisX.m_title;
                xaxis.TitleFont = new Font(xaxis.TitleFont.FontFamily, 12f);

            }
            // A NaN interval lets the control choose the grid spacing automatically; otherwise the
            // model's fixed interval is used.
            if (axisX.m_majorGridlines.m_enabled)
            {
                xaxis.MajorGrid.Enabled = true;
                if (axisX.m_majorGridlines.m_isAuto)
                    xaxis.MajorGrid.Interval = double.NaN;
                else
                    xaxis.MajorGrid.Interval = axisX.m_majorGridlines.m_interval;
            }
            else
                xaxis.MajorGrid.Enabled = false;

            // String-typed axes keep the control's default label format; all other types go
            // through GetNumberFormat.
            if (!Globals.CompareString(axisX.m_dataType, "String"))
                xaxis.LabelStyle.Format = this.GetNumberFormat(axisX.m_dataType, axisX.m_decimals);

            // NaN bounds leave the axis to automatic scaling; otherwise the model's configured
            // bound is fixed.
            if (Globals.CompareString(axisX.m_scale.m_autoMaximum, "True"))
                xaxis.Maximum = double.NaN;
            else
                xaxis.Maximum = axisX.m_scale.m_maximum;

            if (Globals.CompareString(axisX.m_scale.m_autoMinimum, "True"))
                xaxis.Minimum = double.NaN;
            else
                xaxis.Minimum = axisX.m_scale.m_minimum;

            // Area and line types touch the plot edges. Other types keep the margin unless only
            // one hidden-points value is shown without finding data.
            if (this.IsAreaChart(chartTypeString) || this.IsLineChart(chartTypeString) || this.IsSmoothlineChart(chartTypeString))
                xaxis.IsMarginVisible = false;
            else
            {
                if (chartModel.m_currentValue.m_hideOtherPoints && chartModel.m_findingData.DataPoints == null)
                    xaxis.IsMarginVisible = false;
                else
                    xaxis.IsMarginVisible = true;
            }
        }

        /// <summary>
        /// Like SetXAxis but for Y. The bounds come from the caller rather than the model, which
        /// lets MakeChart pass a widened range. One axis title gets its own label format.
        /// </summary>
        private void SetYAxis(Chart chart, CChartModel chartModel, string autoCalcMax, string autoCalcMin, double max, double min, string chartTypeString)
        {
            if (this.IsPieChart(chartTypeString) || this.IsDoughnutChart(chartTypeString))
                return;

            CAxisY axisY = chartModel.m_axisY;
            Axis yaxis = chart.ChartAreas[0].AxisY;
            if (!string.IsNullOrEmpty(axisY.m_title))
            {
                yaxis.Title = axisY.m_title;
                yaxis.TitleFont = new Font(yaxis.TitleFont.FontFamily, 12f);
            }
            if (axisY.m_majorGridlines.m_enabled)
            {
                yaxis.MajorGrid.Enabled = true;
                if (axisY.m_majorGridlines.m_isAuto)
                    yaxis.MajorGrid.Interval = double.NaN;
                else
                    yaxis.MajorGrid.Interval = axisY.m_majorGridlines.m_interval;
            }
            else
                yaxis.MajorGrid.Enabled = false;

            if (!Globals.CompareString(axisY.m_dataType, "String"))
            {
                if (Globals.CompareString(axisY.m_dataType, "Percent"))
                {
                    yaxis.LabelStyle.Format = "{0.00} %";
                }
                // An axis titled "Labor Requirements" always gets a fixed one-decimal format with
                // thousands separators, whatever its data type.
                if (Globals.CompareString(yaxis.Title, "Labor Requirements"))
                {
                    yaxis.LabelStyle.Format = "#,##0.0;-#,##0.0";
                }
                else
                {
                    yaxis.LabelStyle.Format = this.GetNumberFormat(axisY.m_dataType, axisY.m_decimals);
                }
            }

            // autoCalcMax and autoCalcMin are the possibly overridden flags from MakeChart, so a
            // widened zero-height range is applied even when the model asked for automatic bounds.
            if (Globals.CompareString(autoCalcMax, "True"))
                yaxis.Maximum = double.NaN;
            else
                yaxis.Maximum = max;

            if (Globals.CompareString(autoCalcMin, "True"))
                yaxis.Minimum = double.NaN;
            else
                yaxis.Minimum = min;

            // The margin rule matches the X axis rule for hidden points without finding data.
            if (chartModel.m_currentValue.m_hideOtherPoints && chartModel.m_findingData.DataPoints == null)
                yaxis.IsMarginVisible = false;
            else
                yaxis.IsMarginVisible = true;
        }

        /// <summary>
        /// Builds a .NET numeric format string from the model's data type and decimals. For
        /// example, ("Percent", "2") gives "P2", ("Number", "") gives "N", ("", "0") gives "D", and
        /// any other combination gives "N3".
        /// </summary>
        private string GetNumberFormat(string dataType, string decimals)
        {
            string retVal = "";

            // The data type is tested with Globals.CompareString; the decimals string is appended
            // as is.
            if ((Globals.CompareString(dataType, "Date")))
                retVal = "d";
            else if ((Globals.CompareString(dataType, "Percent")))
                retVal = "P" + decimals;
            else if ((Globals.CompareString(dataType, "Number") || Globals.CompareString(dataType, "Currency")))
                retVal = "N" + decimals;
            else if (dataType.Length == 0 && decimals == "0")
                retVal = "D";

            // Any case not matched above falls back to three decimals.
            if (retVal == "")
                retVal = "N3";

            return retVal;
        }

        /// <summary>
        /// Adds a point series called "Finding Data" from the finding DataTable. It is skipped when
        /// there is no table, when the configuration hides finding data, or when the table lacks
        /// columns named after the X and Y axis titles (with carriage returns removed).
        /// </summary>
        private void AddFindingDataSeries(Chart chart, CChartModel chartModel)
        {
            if (chartModel.m_findingData.DataPoints == null)
                return;

            if(chartModel.m_chartRoot.ChartConfiguration != null && chartModel.m_chartRoot.ChartConfiguration.ShowDataAndStatistics != null && !chartModel.m_chartRoot.ChartConfiguration.ShowDataAndStatistics.ShowFindingData)
                return;

            DataTable dataPoints = chartModel.m_findingData.DataPoints;
            // The column names must equal the axis titles after carriage returns are removed, so
            // renaming an axis title disconnects the finding data.
            string xColumnTitle = Globals.RemoveCarriageReturnFromTitle(chartModel.m_axisX.m_title), yColumnTitle = Globals.RemoveCarriageReturnFromTitle(chartModel.m_axisY.m_title);
            if (dataPoints.Columns.Contains(xColumnTitle) && dataPoints.Columns.Contains(yColumnTitle))
            {
                var findingDataSeries = new System.Windows.Forms.DataVisualization.Charting.Series();
                findingDataSeries.Name = "Finding Data";
                findingDataSeries.ChartType = SeriesChartType.Point;

                double lowestXValue = double.MaxValue, lowestYValue = double.MaxValue, highestXValue = double.MinValue, highestYValue = double.MinValue;

                foreach (DataRow row in chartModel.m_findingData.DataPoints.Rows)
                {
                    if (row[xColumnTitle] != System.DBNull.Value && row[yColumnTitle] != System.DBNull.Value)
                    {
                        double xValue = Convert.ToDouble(row[xColumnTitle].ToString());
                        double yValue = Convert.ToDouble(row[yColumnTitle].ToString());
                        #region for lowest & highest values
                        // Strict comparisons keep the first row reaching the lowest and the
                        // highest Y value, along with that row's X value.
                        if(yValue < lowestYValue)
                        {
                            lowestXValue = Convert.ToDouble(row[xColumnTitle]);
                            lowestYValue = yValue;
                        }
                        if (yValue > highestYValue)
                        {
                            highestXValue = Convert.ToDouble(row[xColumnTitle]);
                            highestYValue = yValue;
                        }
                        #endregion
                        findingDataSeries.Points.AddXY(xValue, yValue);
                    }
                }
                #region Tooltip
                for (int i = 0; i < findingDataSeries.Points.Count; i++)
                {
                    DataPoint point = findingDataSeries.Points[i];
                    // A point gets the low or high label when both its X and its Y match the
                    // remembered pair, so duplicate rows of the same pair all get that label.
                    if (point.XValue == lowestXValue && point.YValues[0] == lowestYValue)
                    {
                        // The "R" format shows values in round-trip form; the Tag keeps the same
                        // format for later tooltip formatting.
                        point.ToolTip = "Findings Low - \n(" + xColumnTitle + ": #VALX{R}; " + yColumnTitle + ": #VALY{R})";
                        point.Tag = "R";
                    }
                    else if (point.XValue == highestXValue && point.YValues[0] == highestYValue)
                    {
                        point.ToolTip = "Findings High - \n(" + xColumnTitle + ": #VALX{R}; " + yColumnTitle + ": #VALY{R})";
                        point.Tag = "R";
                    }
                    else
                    {
                        point.ToolTip = findingDataSeries.Name + " - \n(" + xColumnTitle + ": #VALX{R}; " + yColumnTitle + ": #VALY{R})";
                        point.Tag = "R";
                    }
                }
                #endregion
                chart.Series.Add(findingDataSeries);
            }
        }

        /// <summary>
        /// Adjusts axis bounds around finding data and then draws the enabled statistics markers.
        /// The statistics points are read only when a ShowDataAndStatistics configuration exists,
        /// and each kept point becomes its own series through GenerateStatisticsDataSeries.
        /// numberFormat is GetNumberFormat("Number", ""), which is "N".
        /// </summary>
        private void AddStatisticsDataSeries(Chart chart, CChartModel chartModel)
        {
            string xTitle = Globals.RemoveCarriageReturnFromTitle(chartModel.m_axisX.m_title), yTitle = Globals.RemoveCarriageReturnFromTitle(chartModel.m_axisY.m_title), numberFormat = GetNumberFormat("Number", "");
            ChartArea chartArea = chart.ChartAreas[0];
            Axis xAxis = chartArea.AxisX;
            Axis yAxis = chartArea.AxisY;
            bool hasFindingData = false;
            ShowDataAndStatistics showDataAndStatistics = null;
            if (chartModel.m_chartRoot.ChartConfiguration != null && chartModel.m_chartRoot.ChartConfiguration.ShowDataAndStatistics != null)
            {
                showDataAndStatistics = chartModel.m_chartRoot.ChartConfiguration.ShowDataAndStatistics;
                // Any of these options counts as finding data for the axis rules below, even when
                // only range, mean, median or uncertainty markers are to be drawn.
                hasFindingData = (showDataAndStatistics.ShowFindingData && chartModel.m_findingData.DataPoints != null)
                    || showDataAndStatistics.ShowFindingRange || showDataAndStatistics.ShowFindingMean || showDataAndStatistics.ShowFindingMedian
                    || showDataAndStatistics.ShowInputUncertainty;
            }
            if (hasFindingData)
            {
                #region Adjust like REposeEngineChart
                xAxis.IsStartedFromZero = false;
                yAxis.IsStartedFromZero = false;
                // hide axis upper/lower margin, and max/min values from main series
                xAxis.IsMarginVisible = false;
                yAxis.IsMarginVisible = false;
                // adjust chart area with finding data as reposeengine do
                chartArea.RecalculateAxesScale();
                // RecalculateAxesScale first turns automatic bounds into actual numbers, so the
                // padding below works on real values.
                ChartControl.ResetAxisMaximumAndMinimum(chart, chartModel, hasFindingData);

                #region Calculate new max/min
                if (chartModel.m_series.m_vDataSeries.Count > 0)
                {
                    // get data points count from main data series
                    int maxCountOfDataPoints = 0;
                    // The padding step divides by the longest series' point count in the model.
                    foreach (CDataSeries dataSeriesInModel in chartModel.m_series.m_vDataSeries)
                    {
                        if (dataSeriesInModel.m_dataPoints.m_vDataPoint.Count > maxCountOfDataPoints)
                            maxCountOfDataPoints = dataSeriesInModel.m_dataPoints.m_vDataPoint.Count;
                    }

                    if (maxCountOfDataPoints > 0)
                    {
                        // Each axis is padded by one step of range / point count. For X 0..100
                        // with 10 points the step is 10: the minimum would go to -10 but is held
                        // at 0 because the range began at zero or above, and the maximum becomes
                        // 110. For Y 20..80 with 4 points the step is 15, giving 5..95.
                        double xSegmentDistanceValue = (xAxis.Maximum - xAxis.Minimum) / maxCountOfDataPoints;
                        double xLimitMinimumValue = xAxis.Minimum - xSegmentDistanceValue;
                        if (xAxis.Minimum >= 0 && xLimitMinimumValue < 0)
                        {
                            xAxis.Minimum = 0;
                        }
                        else
                        {
                            xAxis.Minimum = xLimitMinimumValue;
                        }
                        xAxis.Maximum += xSegmentDistanceValue;

                        double ySegmentDistanceValue = (yAxis.Maximum - yAxis.Minimum) / maxCountOfDataPoints;
                        double yLimitMinimumValue = yAxis.Minimum - ySegmentDistanceValue;
                        if (yAxis.Minimum >= 0 && yLimitMinimumValue < 0)
                        {
                            yAxis.Minimum = 0;
                        }
                        else
                        {
                            yAxis.Minimum = yLimitMinimumValue;
                        }
                        yAxis.Maximum += ySegmentDistanceValue;
                    }
                    if (xAxis.Minimum == xAxis.Maximum && xAxis.Minimum != double.NaN)
                    {
                        // A zero-width range is opened by half its value on each side, so 4..4
                        // becomes 2..6; a range of exactly 0 becomes -0.1..0.1.
                        if (xAxis.Minimum != 0)
                        {
                            // if data point is not showing in chart, it will be centered
                            double addValue = xAxis.Minimum * 0.5;
                            xAxis.Minimum -= addValue;
                            xAxis.Maximum += addValue;
                        }
                        else
                        {
                            xAxis.Minimum = -0.1;
                            xAxis.Maximum = 0.1;
                        }
                    }
                    if (yAxis.Minimum == yAxis.Maximum && yAxis.Minimum != double.NaN)
                    {
                        if (yAxis.Minimum != 0)
                        {
                            // if data point is not showing in chart, it will be centered
                            double addValue = yAxis.Minimum * 0.5;
                            yAxis.Minimum -= addValue;
                            yAxis.Maximum += addValue;
                        }
                        else
                        {
                            yAxis.Minimum = -0.1;
                            yAxis.Maximum = 0.1;
                        }
                    }
                }
                #endregion
                #endregion
            }
            else
            {
                // Without finding data, both axes keep the bounds that SetXAxis and SetYAxis gave
                // them (automatic ones include the axis margin), with margins, starting at zero.
                xAxis.IsStartedFromZero = true;
                yAxis.IsStartedFromZero = true;
                xAxis.IsMarginVisible = true;
                yAxis.IsMarginVisible = true;
            }
            // Points whose option is off are skipped by name. Any name not listed here is always
            // drawn.
            if (showDataAndStatistics != null)
            {
                foreach (CStatisticsPoint point in chartModel.m_statisticsPoints.Points)
                {
                    if (!showDataAndStatistics.ShowFindingRange && (point.Name == "Finding Low" || point.Name == "Finding High"))
                        continue;
                    if (!showDataAndStatistics.ShowFindingMean && point.Name == "Finding Mean")
                        continue;
                    if (!showDataAndStatistics.ShowFindingMedian && point.Name == "Finding Median")
                        continue;
                    if (!showDataAndStatistics.ShowInputUncertainty && (point.Name == "Input Optimistic" || point.Name == "Input Pessimistic"))
                        continue;
                    if (!showDataAndStatistics.ShowInputCurrentValue && point.Name == "Input Current Value")
                        continue;
                    // Both branches make the same call; GenerateStatisticsDataSeries itself tells
                    // the current-value point apart by its name.
                    if (point.Name == "Input Current Value")
                        GenerateStatisticsDataSeries(chart, chartModel, Convert.ToDouble(point.XValue), Convert.ToDouble(point.YValue), xTitle, yTitle, point.Name, "Statistics", point.Name, ChartDashStyle.Dash, numberFormat);
                    else
                        GenerateStatisticsDataSeries(chart, chartModel, Convert.ToDouble(point.XValue), Convert.ToDouble(point.YValue), xTitle, yTitle, point.Name, "Statistics", point.Name, ChartDashStyle.Dash, numberFormat);
                }
            }
        }

        /// <summary>
        /// Adds one series per statistics point. "Input Current Value" becomes a single large star.
        /// Every other name becomes a dashed L-shaped line that runs from the bottom of the Y axis
        /// up to the point and across to the left edge of the X axis. It reads the axis minima as
        /// they stand after AddStatisticsDataSeries has rescaled them, and it is only called when
        /// ChartConfiguration is present.
        /// </summary>
        private void GenerateStatisticsDataSeries(Chart chart, CChartModel chartModel, double xValue, double yValue, string xTitle, string yTitle, string seriesName, string seriesTag, string preToolTip, ChartDashStyle chartDashStyle, string numberFormat)
        {
            Axis xAxis = chart.ChartAreas[0].AxisX;
            Axis yAxis = chart.ChartAreas[0].AxisY;
            var statisticsDataSeries = new System.Windows.Forms.DataVisualization.Charting.Series(seriesName);
            statisticsDataSeries.BorderWidth = 2;
            statisticsDataSeries.Tag = seriesTag;
            ShowDataAndStatistics showDataAndStatistics = chartModel.m_chartRoot.ChartConfiguration.ShowDataAndStatistics;
            // The series name equals the statistics point's name, so this comparison selects the
            // star form.
            if (seriesName == "Input Current Value")
            {
                statisticsDataSeries.ChartType = SeriesChartType.Point;
                statisticsDataSeries.MarkerStyle = MarkerStyle.Star5;
                statisticsDataSeries.MarkerSize = 15;
                statisticsDataSeries.Points.AddXY(xValue, yValue);
                statisticsDataSeries.Points[0].ToolTip = "Current Value: (" + xTitle + ": " + xValue.ToString(numberFormat) + ", " + yTitle + ":" + yValue.ToString(numberFormat) + ")";
            }
            else
            {
                statisticsDataSeries.ChartType = SeriesChartType.Line;
                statisticsDataSeries.MarkerStyle = MarkerStyle.Triangle;
                statisticsDataSeries.MarkerSize = 9;
                statisticsDataSeries.BorderDashStyle = chartDashStyle;
                // Three points form the L: (x, Y-axis minimum), (x, y), (X-axis minimum, y).
                // Tooltips go on the two axis ends, and the corner marker is hidden.
                statisticsDataSeries.Points.AddXY(xValue, yAxis.Minimum);
                statisticsDataSeries.Points.AddXY(xValue, yValue);
                statisticsDataSeries.Points.AddXY(xAxis.Minimum, yValue);
                statisticsDataSeries.Points[1].MarkerSize = 0;
                string xObjRepresentativeValue = xValue.ToString(numberFormat);
                string yObjRepresentativeValue = yValue.ToString(numberFormat);
                statisticsDataSeries.Points[0].ToolTip = preToolTip + ": ( " + xTitle + ": " + xObjRepresentativeValue + " )";
                statisticsDataSeries.Points[2].ToolTip = preToolTip + ": ( " + yTitle + ": " + yObjRepresentativeValue + " )";
            }

            chart.Series.Add(statisticsDataSeries);
        }
        
        /// <summary>
        /// Applies the chart-wide finishing steps after every series exists, in this order:
        /// palette, zoom, zero start, stacking arithmetic, preview or legend styling, per-series
        /// markers and colours, exploding, radar markers, transparent backgrounds, and 3D. The type
        /// decisions use the first series' render name, except the 3D reordering, which looks at
        /// the first series' control chart type.
        /// </summary>
        private void AdjustChart(Chart chart, bool isPreview, string chartTypeString, CChartModel chartModel)
        {
            // Palette colours are written onto the series first, so the radar step below can copy
            // each series' Color.
            chart.ApplyPaletteColors();

            ChartArea chartArea = chart.ChartAreas[0];
            SetChartAreaSettting(chartArea);

            // Every marker style except None; series pick one by index modulo the list length.
            List<MarkerStyle> markerStyleTable = Enum.GetValues(typeof(MarkerStyle)).OfType<MarkerStyle>().ToList();
            //get rid of MarkerStyle.None from the list
            markerStyleTable.Remove(MarkerStyle.None);

            // Scatter and smooth-line charts let the Y axis start at the data; all other types
            // start the Y axis at zero.
            if (IsScatterChart(chartTypeString) || IsSmoothlineChart(chartTypeString))
                chartArea.AxisY.IsStartedFromZero = false;
            else
                chartArea.AxisY.IsStartedFromZero = true;

            #region Stacked series operation
            if (_chartVisual.IsStacked)
            {
                if (_chartVisual.Is100)
                {
                    // Each point's total is the sum of absolute Y values across all series at that
                    // index. For series values 3 and -1, the total is 4, giving shares of 75% and
                    // -25%. Every series is read up to the largest point count, and a series
                    // without a point at that index adds nothing.
                    var pointYValueList = new List<double>();
                    double minYValue = double.MaxValue, maxYValue = double.MinValue;
                    // The totals run over every series in the chart, including trendline, finding
                    // and statistics series, up to the largest point count.
                    int pointCount = chart.Series.Max(series => series.Points.Count);
                    for ( int pointIndex = 0; pointIndex < pointCount; pointIndex++)
                    {
                        double yValue = 0;
                        for (int seriesIndex = 0; seriesIndex < chart.Series.Count; seriesIndex++)
                        {
                            System.Windows.Forms.DataVisualization.Charting.Series dataSeries = chart.Series[seriesIndex];
                            if (pointIndex < dataSeries.Points.Count)
                                yValue += Math.Abs(dataSeries.Points[pointIndex].YValues[0]);
                        }

                        pointYValueList.Add(yValue);
                    }

                    // Series are walked from last to first. min and max are taken from the raw Y
                    // values before any are replaced.
                    for (int seriesIndex = chart.Series.Count - 1; seriesIndex >= 0; seriesIndex--)
                    {
                        System.Windows.Forms.DataVisualization.Charting.Series dataSeries = chart.Series[seriesIndex];

                        bool zeroCheck = true;
                        for ( int pointIndex = 0; pointIndex < dataSeries.Points.Count; pointIndex++)
                        {
                            DataPoint dataPoint = dataSeries.Points[pointIndex];

                            double yValue = dataPoint.YValues[0];
                            if (yValue != 0)
                                zeroCheck = false;

                            if (yValue > maxYValue)
                                maxYValue = yValue;
                            if (yValue < minYValue)
                                minYValue = yValue;

                            double calculatedResult = 0;
                            // A zero total leaves the share at 0 instead of dividing by zero.
                            if (pointYValueList[pointIndex] != 0)
                                calculatedResult = yValue / pointYValueList[pointIndex];

                            // The tooltip shows the raw value in the point's Tag format together
                            // with its share rounded to whole percent, for example "Value: 3 (75
                            // %)".
                            if (dataPoint.Tag != null)
                                dataPoint.ToolTip = dataSeries.Name + " - #AXISLABEL" + "\n" + "Value: " + dataPoint.YValues[0].ToString(dataPoint.Tag.ToString()) + " (" + calculatedResult.ToString("P0") + ")";

                            // For line and smooth-line charts the value itself is replaced by its
                            // share times 100, so 0.75 becomes 75 and the stacking loop below then
                            // sums percentages.
                            if (IsLineChart(chartTypeString) || IsSmoothlineChart(chartTypeString))
                                dataPoint.YValues[0] = calculatedResult * 100;

                            dataPoint.BorderWidth = 2;
                        }
                        // A smooth-line series that is all zeros is drawn as a plain line.
                        if (zeroCheck && IsSmoothlineChart(chartTypeString))
                            dataSeries.ChartType = SeriesChartType.Line;
                    }
                    // Smooth 100% charts get hand-made Y labels and limits: 0, then ticks at 20,
                    // 40, 60, 80 and 100, and a sixth tick at 120 that is also labelled "100". The
                    // maximum is 120 when any value is positive. The same pattern mirrored below
                    // zero sets the minimum to -120 when any value is negative.
                    if (IsSmoothlineChart(chartTypeString))
                    {
                        bool isDrawn = false;
                        int number100PercentageLines = 6;
                        Axis yAxis = chart.ChartAreas[0].AxisY;
                        yAxis.LabelStyle.Font = new System.Drawing.Font(chart.ChartAreas[0].AxisY.LabelStyle.Font.FontFamily, 10);
                        if (maxYValue > 0)
                        {
                            yAxis.CustomLabels.Add(0.0, 0.1, "0").GridTicks = GridTickTypes.All;
                            isDrawn = true;
                            // Each custom label spans the 0.1 just below its value; for index 3
                            // the span is 59.9..60 and the text is "60".
                            for (int percentageLinesIndex = 1; percentageLinesIndex <= number100PercentageLines; percentageLinesIndex++)
                            {
                                double percentageValue = percentageLinesIndex * 20;
                                double percentageValueMin = percentageValue - 0.1;
                                if (percentageLinesIndex < number100PercentageLines)
                                {
                                    yAxis.CustomLabels.Add(percentageValueMin, percentageValue, percentageValue.ToString()).GridTicks = GridTickTypes.All;
                                }
                                else
                                    yAxis.CustomLabels.Add(percentageValueMin, percentageValue, "100").GridTicks = GridTickTypes.All;
                            }
                            chart.ChartAreas[0].AxisY.Maximum = 120;
                        }


                        if (minYValue < 0)
                        {
                            if (!isDrawn)
                                yAxis.CustomLabels.Add(0.0, -0.1, "0").GridTicks = GridTickTypes.All;
                            for (int percentageLinesIndex = 1; percentageLinesIndex <= number100PercentageLines; percentageLinesIndex++)
                            {
                                double percentageValue = percentageLinesIndex * -20;
                                double percentageValueMin = percentageValue - 0.1;
                                if (percentageLinesIndex < number100PercentageLines)
                                {
                                    yAxis.CustomLabels.Add(percentageValueMin, percentageValue, percentageValue.ToString()).GridTicks = GridTickTypes.All;
                                }
                                else
                                    yAxis.CustomLabels.Add(percentageValueMin, percentageValue, "-100").GridTicks = GridTickTypes.All;
                            }
                            chart.ChartAreas[0].AxisY.Minimum = -120;
                        }
                    }
                    else
                    {
                        // Other 100% charts only lose the Y margin.
                        chart.ChartAreas[0].AxisY.IsMarginVisible = false;
                    }
                }

                // Line stacking is done by hand: each series from the last down to index 1 adds
                // the values of all series before it at the same point index. Going downward means
                // the lower series still hold their own values when they are added. For three
                // series with 2, 3 and 4 at a point, the results are 2, 5 and 9.
                if (IsLineChart(chartTypeString) || IsSmoothlineChart(chartTypeString))
                {
                    // Series 0 stays as is. A series whose values are all zero is not stacked and
                    // keeps its earlier tooltip.
                    for (int seriesIndex = chart.Series.Count - 1; seriesIndex > 0; seriesIndex--)
                    {
                        System.Windows.Forms.DataVisualization.Charting.Series dataSeries = chart.Series[seriesIndex];
                        bool zeroCheck = true;
                        for (int pointIndex = 0; pointIndex < dataSeries.Points.Count; pointIndex++)
                        {
                            if (dataSeries.Points[pointIndex].YValues[0] != 0)
                            {
                                zeroCheck = false;
                                break;
                            }
                        }

                        if (zeroCheck == false)
                        {
                            for (int pointIndex = 0; pointIndex < dataSeries.Points.Count; pointIndex++)
                            {
                                DataPoint dataPoint = dataSeries.Points[pointIndex];
                                // The tooltip is written before the sums are added, so it shows
                                // the series' own value. For 100% charts the tooltip from the
                                // share step is kept.
                                if (dataPoint.Tag != null && _chartVisual.Is100 == false)
                                    dataPoint.ToolTip = dataSeries.Name + " - #AXISLABEL" + "\n" + "Value: " + dataPoint.YValues[0].ToString(dataPoint.Tag.ToString());

                                // Lower series with fewer points are skipped at indexes they do
                                // not have.
                                for (int seriesIndex2 = 0; seriesIndex2 < seriesIndex; seriesIndex2++)
                                {
                                    if (pointIndex >= chart.Series[seriesIndex2].Points.Count)
                                        continue;
                                    DataPoint dataPoint2 = chart.Series[seriesIndex2].Points[pointIndex];
                                    dataPoint.YValues[0] = dataPoint.YValues[0] + dataPoint2.YValues[0];
                                }
                            }
                        }
                    }
                }
            }
            #endregion

            #region For Preview Thumbnail
            // Thumbnails hide axis labels, lines, grids and ticks and remove all legends, leaving
            // only the plotted shapes.
            if (isPreview)
            {
                //reduce visibility of parts of chart for thumbnail
                chartArea.AxisX.LabelStyle.Enabled = false;
                chartArea.AxisX.LineWidth = 0;
                chartArea.AxisX.MajorGrid.Enabled = false;
                chartArea.AxisX.MinorGrid.Enabled = false;
                chartArea.AxisX.MajorTickMark.Enabled = false;
                chartArea.AxisX.MinorTickMark.Enabled = false;

                chartArea.AxisY.LabelStyle.Enabled = false;
                chartArea.AxisY.LineWidth = 0;
                chartArea.AxisY.MajorGrid.Enabled = false;
                chartArea.AxisY.MinorGrid.Enabled = false;
                chartArea.AxisY.MajorTickMark.Enabled = false;
                chartArea.AxisY.MinorTickMark.Enabled = false;

                if (IsAreaChart(chartTypeString) || IsLineChart(chartTypeString) || IsSmoothlineChart(chartTypeString))
                    chartArea.AxisX.IsMarginVisible = false;

                chart.Legends.Clear();
            }
            else
            {
                // The legend switch applies to every legend on the chart; when enabled, each one
                // gets a transparent background and a thin solid black border.
                if (Globals.CompareString(chartModel.m_legend.m_enabled, "True"))
                {
                    foreach (System.Windows.Forms.DataVisualization.Charting.Legend legend in chart.Legends)
                    {
                        legend.Enabled = true;
                        legend.BackColor = Color.Transparent;
                        legend.BorderColor = Color.Black;
                        legend.BorderWidth = 1;
                        legend.BorderDashStyle = ChartDashStyle.Solid;
                    }
                }
                else
                {
                    foreach (System.Windows.Forms.DataVisualization.Charting.Legend legend in chart.Legends)
                        legend.Enabled = false;
                }
            }
            #endregion

            // The same per-series styling reaches every series, including trendline, finding and
            // statistics series.
            for (int seriesIndex = 0; seriesIndex < chart.Series.Count; seriesIndex++)
            {
                System.Windows.Forms.DataVisualization.Charting.Series dataSeries = chart.Series[seriesIndex];

                // Turns off the control's built-in slice labels.
                dataSeries["PieLabelStyle"] = "Disabled";

                // Automatic marker cycling applies only to line-type series without a Tag, so
                // tagged series such as trendline and statistics series keep their own markers.
                if (_chartVisual.HasMarker && dataSeries.Tag == null && IsLineChart(dataSeries.ChartType))
                    dataSeries.MarkerStyle = markerStyleTable[seriesIndex % markerStyleTable.Count];

                #region Color
                // The None palette test repeats SetColorPalette's choice, so the custom lists are
                // known to be filled whenever they are read below.
                bool useDefaultColor = false;
                if (chartModel.m_chartRoot.ChartConfiguration == null)
                    useDefaultColor = (chartModel.m_chartAppearance.ColorPalette == ChartColorPalette.None);
                else
                    useDefaultColor = (ChartColorPalette)System.Enum.Parse(typeof(ChartColorPalette), chartModel.m_chartRoot.ChartConfiguration.ChartAppearance.ColorPalette) == ChartColorPalette.None;
                if (IsPieChart(chartTypeString) || IsDoughnutChart(chartTypeString))
                {
                    if (useDefaultColor)
                    {
                        // Pie and doughnut slices are coloured per point index, so every slice of
                        // a series differs. Other types are coloured per series index.
                        for (int pointIndex = 0; pointIndex < dataSeries.Points.Count; pointIndex++)
                        {
                            DataPoint dataPoint = dataSeries.Points[pointIndex];
                            int customPaletteIndex = pointIndex % _customColorList.Count;
                            dataPoint.Color = _customColorList[customPaletteIndex];
                            int customBackPaletteIndex = pointIndex % _customBackColorList.Count;
                            dataPoint.BackSecondaryColor = _customBackColorList[customBackPaletteIndex];
                            dataPoint.BackGradientStyle = GradientStyle.VerticalCenter;
                        }
                    }
                }
                else
                {
                    if (useDefaultColor)
                    {
                        int customPaletteIndex = seriesIndex % _customColorList.Count;
                        dataSeries.Color = _customColorList[customPaletteIndex];
                        int customBackPaletteIndex = seriesIndex % _customBackColorList.Count;
                        dataSeries.BackSecondaryColor = _customBackColorList[customBackPaletteIndex];
                        dataSeries.BackGradientStyle = GradientStyle.VerticalCenter;
                    }
                }
                // Every series gets a black border, whatever the palette.
                dataSeries.BorderColor = Color.Black;
                #endregion
            }

            #region (Doughnut/Pie)
            // An exploded pie or doughnut separates every slice of every series.
            if (IsPieChart(chartTypeString) || IsDoughnutChart(chartTypeString))
            {
                if (_chartVisual.IsExploded)
                {
                    foreach (System.Windows.Forms.DataVisualization.Charting.Series dataSeries in chart.Series)
                    {
                        foreach (DataPoint dataPoint in dataSeries.Points)
                            dataPoint["Exploded"] = "true";
                    }
                }
            }
            #endregion

            #region (Radar)
            // Radar charts drop both axis titles. Each series gets the drawing styles from
            // _chartVisual, and line-style series get 2-pixel borders.
            if (IsRadarChart(chartTypeString))
            {
                chartArea.AxisX.Title = "";
                chartArea.AxisY.Title = "";

                for (int seriesIndex = 0; seriesIndex < chart.Series.Count; seriesIndex++)
                {
                    System.Windows.Forms.DataVisualization.Charting.Series dataSeries = chart.Series[seriesIndex];
                    dataSeries["RadarDrawingStyle"] = _chartVisual.RadarDrawingStyle;
                    dataSeries["AreaDrawingStyle"] = _chartVisual.AreaDrawingStyle;
                    if (Globals.CompareString(dataSeries["RadarDrawingStyle"], "Line"))
                    {
                        foreach (DataPoint dataPoint in dataSeries.Points)
                            dataPoint.BorderWidth = 2;
                    }
                }

                // Marker radar charts get one extra series per original, named with a trailing
                // space, drawn with markers only in the original's colour and receiving the
                // original's points. Originals and twins are paired by list position.
                if (_chartVisual.HasMarker)
                {
                    List<System.Windows.Forms.DataVisualization.Charting.Series> originalDataSeries = new List<System.Windows.Forms.DataVisualization.Charting.Series>();
                    List<System.Windows.Forms.DataVisualization.Charting.Series> dataSeriesWithMarker = new List<System.Windows.Forms.DataVisualization.Charting.Series>();
                    for (int seriesIndex = 0; seriesIndex < chart.Series.Count; seriesIndex++)
                    {
                        System.Windows.Forms.DataVisualization.Charting.Series dataSeries = chart.Series[seriesIndex];
                        originalDataSeries.Add(dataSeries);

                        System.Windows.Forms.DataVisualization.Charting.Series dataSeriesMarker = new System.Windows.Forms.DataVisualization.Charting.Series();
                        dataSeriesMarker.ChartType = SeriesChartType.Radar;
                        // The trailing space keeps the twin's name distinct from the original's.
                        dataSeriesMarker.Name = dataSeries.Name + " ";
                        dataSeriesMarker.ToolTip = dataSeries.ToolTip;
                        dataSeriesMarker.Color = dataSeries.Color;
                        foreach (DataPoint dataPoint in dataSeries.Points)
                        {
                            dataSeriesMarker.Points.Add(dataPoint);
                        }
                        foreach (DataPoint dataPoint in dataSeriesMarker.Points)
                        {
                            dataPoint.MarkerSize = 7;
                        }
                        dataSeriesMarker["RadarDrawingStyle"] = "Marker";
                        dataSeriesMarker.MarkerStyle = markerStyleTable[seriesIndex % markerStyleTable.Count];
                        dataSeriesMarker.MarkerColor = dataSeries.Color;
                        dataSeriesWithMarker.Add(dataSeriesMarker);
                    }

                    foreach (System.Windows.Forms.DataVisualization.Charting.Series dataSeries in dataSeriesWithMarker)
                    {
                        chart.Series.Add(dataSeries);
                    }

                    // With exactly one legend, all series are hidden from it and each original
                    // gets a custom item combining its line colour with its twin's marker, so each
                    // series appears once.
                    if (chart.Legends.Count == 1)
                    {
                        foreach (System.Windows.Forms.DataVisualization.Charting.Series dataSeries in chart.Series)
                            dataSeries.IsVisibleInLegend = false;
                        for (int seriesIndex = 0; seriesIndex < originalDataSeries.Count; seriesIndex++)
                        {
                            System.Windows.Forms.DataVisualization.Charting.Series originalSeries = originalDataSeries[seriesIndex];
                            System.Windows.Forms.DataVisualization.Charting.Series markingSeries = dataSeriesWithMarker[seriesIndex];
                            LegendItem legendItem = new LegendItem();
                            legendItem.Name = originalSeries.Name;
                            legendItem.ImageStyle = LegendImageStyle.Line;
                            legendItem.ShadowOffset = 1;
                            legendItem.Color = originalSeries.Color;
                            legendItem.MarkerStyle = markingSeries.MarkerStyle;
                            chart.Legends[0].CustomItems.Add(legendItem);
                        }
                    }
                }
            }
            #endregion
            #region Transparent chart area (Doughnut/Pie/Radar)
            // These types drop the area fill for every chart area, including the nested doughnut
            // areas.
            if (IsPieChart(chartTypeString) || IsDoughnutChart(chartTypeString) || IsRadarChart(chartTypeString))
            {
                foreach (ChartArea area in chart.ChartAreas)
                {
                    area.BackColor = Color.Transparent;
                }
            }
            #endregion

            #region 3D Adjusting
            // 3D depends only on the flags from the last typed series, for every series in the
            // chart.
            chartArea.Area3DStyle.Enable3D = _chartVisual.Is3D;
            #region Except Preveiw View
            if (chartArea.Area3DStyle.Enable3D)
            {
                chartArea.Area3DStyle.IsRightAngleAxes = false;
                chartArea.Area3DStyle.IsClustered = _chartVisual.IsCluster;

                if (isPreview == false)
                {
                    // Clustered 3D uses a fixed view, a depth of 100 per series capped at 1000,
                    // and a gap of 30 per series capped at 300. With 4 series that gives 400 and
                    // 120; with 12, 1000 and 300.
                    if (chartArea.Area3DStyle.IsClustered)
                    {
                        chartArea.Area3DStyle.Rotation = 40;
                        chartArea.Area3DStyle.Inclination = 20;
                        chartArea.Area3DStyle.PointDepth = 100 * chart.Series.Count > 1000 ? 1000 : 100 * chart.Series.Count;
                        chartArea.Area3DStyle.PointGapDepth = 30 * chart.Series.Count > 300 ? 300 : 30 * chart.Series.Count;
                    }
                    else if (chart.Series.Count > 0)
                    {
                        // Non-clustered 3D column, bar and line charts, judged by the first
                        // series' control type, have their series order reversed.
                        SeriesChartType seriesChartType = chart.Series[0].ChartType;
                        if (seriesChartType == SeriesChartType.Column ||
                            seriesChartType == SeriesChartType.Bar ||
                            seriesChartType == SeriesChartType.Line)
                        {
                            // Enumerable.Reverse is deferred, so its items are copied into a list
                            // before the collection is cleared. Enumerating it after Clear would
                            // find nothing.
                            var seriesCollections = chart.Series.Reverse();
                            List<System.Windows.Forms.DataVisualization.Charting.Series> reversedSeriesCollection = new List<System.Windows.Forms.DataVisualization.Charting.Series>();
                            foreach (System.Windows.Forms.DataVisualization.Charting.Series dataSeries in seriesCollections)
                            {
                                reversedSeriesCollection.Add(dataSeries);
                            }
                            chart.Series.Clear();
                            foreach (System.Windows.Forms.DataVisualization.Charting.Series dataSeries in reversedSeriesCollection)
                            {
                                chart.Series.Add(dataSeries);
                            }
                        }
                    }
                    // The axis scale is recalculated after reordering so the Y interval can be set
                    // to a fifth of the real range; for Y 0..100 the interval is 20.
                    chartArea.RecalculateAxesScale();
                    chartArea.AxisY.Interval = (chartArea.AxisY.Maximum - chartArea.AxisY.Minimum) / 5;
                    chartArea.Area3DStyle.WallWidth = 20;
                }
            }
            #endregion
            #endregion
        }

        /// <summary>
        /// True for a series whose Tag text contains "Statistics", the Tag that
        /// AddStatisticsDataSeries passes for every statistics series.
        /// </summary>
        private bool IsStatisticsSeries(System.Windows.Forms.DataVisualization.Charting.Series series)
        {
            if (series == null)
                return false;

            if (series.Tag == null)
                return false;

            if (series.Tag.ToString().Contains("Statistics"))
                return true;

            return false;
        }

        /// <summary>
        /// True for a series whose Tag contains "Trendline:", the prefix CreateTrendline puts on
        /// every trendline series.
        /// </summary>
        private bool IsTrendlineSeries(System.Windows.Forms.DataVisualization.Charting.Series series)
        {
            if (series == null)
                return false;

            if (series.Tag == null)
                return false;

            if (series.Tag.ToString().Contains("Trendline:"))
                return true;

            return false;
        }

        /// <summary>
        /// Enables drag selection and zooming on both axes of the given area.
        /// </summary>
        private void SetChartAreaSettting(ChartArea chartArea)
        {
            chartArea.CursorX.IsUserSelectionEnabled = true;
            chartArea.CursorY.IsUserSelectionEnabled = true;
            chartArea.AxisX.ScaleView.Zoomable = true;
            chartArea.AxisY.ScaleView.Zoomable = true;
        }
        /// <summary>
        /// Adds a chart area shrunk by the fraction percentage (0 to 1) and centred in the space
        /// left of and below the legend. The inner plot fills the whole area. This is public and
        /// static, so it needs no engine state.
        /// </summary>
        public static void CreateDoughnutChartArea(Chart chart, float percentage, string AreaName, bool ShowBorder)
        {
            ChartArea area = chart.ChartAreas.Add(AreaName);

            if (ShowBorder)
                area.BorderWidth = 1;
            else
                area.BorderWidth = 0;

            // Fixing the inner plot keeps every nested doughnut the same shape inside its area, so
            // the rings line up.
            area.InnerPlotPosition.Auto = false;
            area.InnerPlotPosition.Height = 100;
            area.InnerPlotPosition.Width = 100;
            area.InnerPlotPosition.X = 0;
            area.InnerPlotPosition.Y = 5;
            // With one enabled legend, the available width is the legend's X minus 5 and the
            // height is 100 minus its Y, each clamped at zero. This check sees the Enabled state
            // the legend has when MakeChart builds the areas; AdjustChart sets it only afterwards.
            if (chart.Legends.Count == 1 && chart.Legends[0].Enabled)
            {
                ElementPosition position = chart.Legends[0].Position;
                float legendWidth = position.X - 5;
                float legendHeight = 100 - position.Y;
                if (legendWidth < 0)
                    legendWidth = 0;
                if (legendHeight < 0)
                    legendHeight = 0;
                // Legend at X 80, Y 10 with percentage 0.5 gives width 75 and height 90, so the
                // area is at (18.75, 22.5) with size 37.5 by 45.
                area.Position.X = legendWidth * percentage / 2;
                area.Position.Y = legendHeight * percentage / 2;
                area.Position.Height = legendHeight * (1 - percentage);
                area.Position.Width = legendWidth * (1 - percentage);
            }
            else
            {
                // Without a legend, percentage 0.25 gives an area at (12.5, 12.5) sized 75 by 75.
                area.Position.X = area.InnerPlotPosition.Width * percentage / 2;
                area.Position.Y = area.InnerPlotPosition.Height * percentage / 2;
                area.Position.Height = 100 * (1 - percentage);
                area.Position.Width = 100 * (1 - percentage);
            }
        }

        #region Graph Points
        /// <summary>
        /// Shows the given graph points as large stars, and stretches the matching trendline series
        /// so that it reaches any point lying beyond its X range. Returns 1 for null input or when
        /// no trendline series matches, 0 otherwise. It needs a valid _trendLine from a prior full
        /// scatter render; without one, the name lookup throws.
        /// </summary>
        public int AddGraphPoints(Chart chart, CTrendlineGraphPoints trendlineGraphPoints)
        {
            if (chart == null || trendlineGraphPoints == null)
                return 1;

            // An empty list returns before removal, so stars from an earlier call stay on the
            // chart.
            if (trendlineGraphPoints.m_graphPointList.Count == 0)
                return 0;

            // Earlier stars and any earlier trendline extensions are removed first, so repeated
            // calls do not pile up.
            RemoveGraphPoints(chart);

            var graphPointSeries = new System.Windows.Forms.DataVisualization.Charting.Series();
            // The series name is built from the equation of _trendLine's current type plus
            // "_GraphPoints", which RemoveGraphPoints also uses to find it.
            graphPointSeries.Name = GetGraphPointSeriesName();
            graphPointSeries.ChartType = SeriesChartType.Point;
            graphPointSeries.BorderWidth = 3;
            graphPointSeries.MarkerStyle = MarkerStyle.Star5;
            graphPointSeries.MarkerSize = 20;
            graphPointSeries.IsVisibleInLegend = false;
            foreach (CTrendlineGraphPoint graphPoint in trendlineGraphPoints.m_graphPointList)
            {
                graphPointSeries.Points.AddXY(graphPoint.m_xValue, graphPoint.m_yValue);
            }

            chart.Series.Add(graphPointSeries);

            #region Create trendline series for area checking
            string trendlineSeriesName = "";
            // The matching trendline series is named after the requested type's equation. When
            // that differs from the current type, the type is switched just long enough to read
            // its equation and then restored.
            if (_trendLine.TrendLineType == trendlineGraphPoints.m_trendlineType)
            {
                trendlineSeriesName = _trendLine.EquationForm;
            }
            else
            {
                TrendLineType temp = _trendLine.TrendLineType;
                _trendLine.TrendLineType = trendlineGraphPoints.m_trendlineType;
                trendlineSeriesName = _trendLine.EquationForm;
                _trendLine.TrendLineType = temp;
            }
            // Trendline series are named "<equation> (<type>:<data series>)".
            System.Windows.Forms.DataVisualization.Charting.Series trendlineSeries = chart.Series.FirstOrDefault(s => s.Name.StartsWith(trendlineSeriesName + " ("));
            // The star series has already been added when this returns 1.
            if (trendlineSeries == null)
                return 1;

            // The range comes from the calculated trendline arrays, not from the series, so points
            // inserted earlier do not widen it.
            double xMaxInTrendlineData = _trendLine.TrendLineX.Max();
            double xMinInTrendlineData = _trendLine.TrendLineX.Min();
            foreach (CTrendlineGraphPoint graphPoint in trendlineGraphPoints.m_graphPointList)
            {
                double xValue = graphPoint.m_xValue;
                double yValue = graphPoint.m_yValue;
                // Only points beyond the trendline's X range extend the series; points inside it
                // leave the series unchanged.
                if (xValue > xMaxInTrendlineData || xValue < xMinInTrendlineData)
                {
                    DataPoint edgePointOfTrendline = new DataPoint();
                    edgePointOfTrendline.XValue = xValue;
                    edgePointOfTrendline.YValues[0] = yValue;
                    // Points above the range are appended and points below are inserted at the
                    // front, which keeps the series ordered at both ends relative to the original
                    // range.
                    if (xValue > xMaxInTrendlineData)
                    {
                        trendlineSeries.Points.Insert(trendlineSeries.Points.Count, edgePointOfTrendline);
                    }
                    if (xValue < xMinInTrendlineData)
                    {
                        trendlineSeries.Points.Insert(0, edgePointOfTrendline);
                    }
                }
            }
            #endregion
            // Rescaling lets the axes take in the stars and the stretched line.
            chart.ChartAreas[0].RecalculateAxesScale();
            return 0;
        }

        /// <summary>
        /// Undoes AddGraphPoints: it drops the star series and removes from the trendline series
        /// every point outside the calculated X range. It throws when _trendLine is null or not
        /// valid, and when no series name starts with the current equation followed by " (".
        /// </summary>
        public void RemoveGraphPoints(Chart chart)
        {
            string graphPointSeriesName = GetGraphPointSeriesName();
            // A missing star series is ignored; removal of trendline extensions still goes ahead.
            System.Windows.Forms.DataVisualization.Charting.Series graphPointSeries = chart.Series.FindByName(graphPointSeriesName);
            if(graphPointSeries != null)
                chart.Series.Remove(graphPointSeries);

            #region Remove points from trendline series
            string trendlineSeriesName = _trendLine.EquationForm;
            // First throws when no series matches, unlike the FirstOrDefault lookup in
            // AddGraphPoints.
            System.Windows.Forms.DataVisualization.Charting.Series trendlineSeries = chart.Series.First(s => s.Name.StartsWith(trendlineSeriesName + " ("));
            
            double xMaxInTrendlineData = _trendLine.TrendLineX.Max();
            double xMinInTrendlineData = _trendLine.TrendLineX.Min();
            // Points are gathered first and removed afterwards so the collection is not changed
            // while it is being enumerated.
            List<DataPoint> gownDataPoints = new List<DataPoint>();
            foreach (DataPoint trendlinePoint in trendlineSeries.Points)
            {
                double xValue = trendlinePoint.XValue;
                if (xValue > xMaxInTrendlineData || xValue < xMinInTrendlineData)
                {
                    gownDataPoints.Add(trendlinePoint);
                }
            }

            foreach (DataPoint trendlinePoint in gownDataPoints)
            {
                trendlineSeries.Points.Remove(trendlinePoint);
            }
            #endregion
        }

        /// <summary>
        /// Throws rather than returning a name when there is no valid trendline, so both
        /// graph-point methods stop before touching the chart.
        /// </summary>
        private string GetGraphPointSeriesName()
        {
            if (_trendLine == null)
                throw new Exception("Trendline is null!");
            if (!_trendLine.IsValid())
                throw new Exception("Invalid Trendline!");
            // The name depends on the type currently set on _trendLine, so a type change between
            // AddGraphPoints and RemoveGraphPoints changes the name looked up.
            return _trendLine.EquationForm + "_GraphPoints";
        }
        #endregion
        #region Gernal Check Functions by ChartType_Name

        /// <summary>
        /// These name tests all go through Globals.CompareString against one fixed type name, so
        /// they follow its matching rules rather than ordinal ==.
        /// </summary>
        private bool IsPieChart(string chartTypeString)
        {
            if (Globals.CompareString(chartTypeString, "Pie"))
                return true;
            return false;
        }

        private bool IsDoughnutChart(string chartTypeString)
        {
            if (Globals.CompareString(chartTypeString, "Doughnut"))
                return true;
            return false;
        }

        private bool IsAreaChart(string chartTypeString)
        {
            if (Globals.CompareString(chartTypeString, "Area"))
                return true;
            return false;
        }
        /// <summary>
        /// Tests the model's render name only; "SmoothLine" is a separate name tested by
        /// IsSmoothlineChart.
        /// </summary>
        private bool IsLineChart(string chartTypeString)
        {
            if (Globals.CompareString(chartTypeString, "Line"))
                return true;
            return false;
        }

        /// <summary>
        /// Tests the control's chart type, so it also covers the Spline series made for smooth-line
        /// and scatter sub-types.
        /// </summary>
        private bool IsLineChart(SeriesChartType chartType)
        {
            if (chartType == SeriesChartType.FastLine ||
                chartType == SeriesChartType.Line ||
                chartType == SeriesChartType.Spline ||
                chartType == SeriesChartType.StepLine)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Scatter is recognised by the full "XY(Scatter)" name.
        /// </summary>
        private bool IsScatterChart(string chartTypeString)
        {
            if (Globals.CompareString(chartTypeString, E_ChartType_XYScatter))
                return true;
            return false;
        }

        private bool IsRadarChart(string chartTypeString)
        {
            if (Globals.CompareString(chartTypeString, "Radar"))
                return true;
            return false;
        }

        private bool IsSmoothlineChart(string chartTypeString)
        {
            if (Globals.CompareString(chartTypeString, E_ChartType_SmoothLine))
                return true;
            return false;
        }

        private bool IsBarChart(string chartTypeString)
        {
            if (Globals.CompareString(chartTypeString, E_ChartType_Bar))
                return true;
            return false;
        }
        #endregion
    }
}

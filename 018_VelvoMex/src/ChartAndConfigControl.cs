/*
 * Shows a chart next to a property grid that can be collapsed, and keeps both in step with the
 * chart model behind the chart. SetConfigration builds a ChartPropertyGrid object and gives it to
 * the grid. When the model has a ChartConfiguration, its values come from there; otherwise they
 * come from the older per-element model fields. When the user edits a value,
 * propertyGridConfiguration_PropertyValueChanged writes it into the model fields and, if present,
 * into ChartConfiguration. It then regenerates the chart and sends the chart root out through
 * DotNetChartMessage. SetChartConfiguration and GetChartConfiguration address grid items by a
 * dotted label path, and writes go through the same change handler. The _chartPropertyGrid field
 * is the state all of these share, and it has to be filled before any change handler runs.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using Krypton.Toolkit;
using ShowDataAndStatistics = VelvoMex.Model.ShowDataAndStatistics;

namespace VelvoMex
{
    /// <summary>
    /// The user control splits its area between the chart in the left pane and a header group
    /// holding the property grid in the right pane. The arrow button in the header shrinks the
    /// right pane to a narrow strip, and a second click restores it.
    /// </summary>
    public class ChartAndConfigControl : UserControl
    {
        /// <summary>
        /// This is the object the property grid edits. Each FillPropertyGridValues call that gets
        /// past the chart-area check replaces it with a new instance. The change handlers read
        /// edited values from it, so it must not be null when they run.
        /// </summary>
        private ChartPropertyGrid _chartPropertyGrid;

        private IContainer components = null;
        /// <summary>
        /// The chart shown in the left pane. Every model access in this class goes through the
        /// ChartControl property, which returns this instance.
        /// </summary>
        private ChartControl chartControl1;
        /// <summary>
        /// The grid whose SelectedObject is set to _chartPropertyGrid. Its PropertyValueChanged
        /// event is wired to the change handler in InitializeComponent.
        /// </summary>
        private PropertyGrid propertyGridConfiguration;
        /// <summary>
        /// The header group that wraps the grid in the right pane. When the pane is collapsed, its
        /// primary header is turned to the right edge, so the strip still shows the header and its
        /// button.
        /// </summary>
        private KryptonHeaderGroup kryptonHeaderGroupChartConfiguration;
        /// <summary>
        /// The arrow button in the header group; each click toggles the right pane between expanded
        /// and collapsed.
        /// </summary>
        private ButtonSpecHeaderGroup buttonSpecHeaderGroupChartConfiguration;

        /// <summary>
        /// Panel1 holds the chart and Panel2 holds the configuration header group. Its FixedPanel
        /// value also serves as the collapsed or expanded state that the header button handler
        /// reads.
        /// </summary>
        private MySplitContainer mySplitContainer1;
        /// <summary>
        /// Holds the SplitterDistance, which is the left pane's width, saved when the right pane
        /// collapses. The expand branch writes it back. It is -1 until the first collapse stores a
        /// value.
        /// </summary>
        private int _widthRightPaneSplitter = -1;

        public ChartAndConfigControl()
        {
            // Creates the child controls first, so the button and header group exist before the
            // event is hooked up and the heading is changed.
            this.InitializeComponent();

            // Each click of the header's arrow button runs OnChartConfigurationHeaderButtonClick,
            // which collapses or expands the right pane.
            this.buttonSpecHeaderGroupChartConfiguration.Click += new EventHandler(this.OnChartConfigurationHeaderButtonClick);
            // Runs after InitializeComponent because it replaces the "Chart Configuration" heading
            // that the designer code sets.
            this.SetDefaultValues();
        }

        /// <summary>
        /// Uses FixedPanel as the toggle state: None means the pane is expanded, so this click
        /// collapses it; any other value means it is collapsed, so this click expands it. Layout is
        /// suspended around both branches, so the changes to the splitter, minimum size and header
        /// are applied together at ResumeLayout.
        /// </summary>
        public void OnChartConfigurationHeaderButtonClick(object sender, EventArgs e)
        {
            this.mySplitContainer1.SuspendLayout();
            if (this.mySplitContainer1.FixedPanel == FixedPanel.None)
            {
                //Set properties of splitter
                this.mySplitContainer1.FixedPanel = FixedPanel.Panel2;
                this.mySplitContainer1.IsSplitterFixed = true;
                // Saved before SplitterDistance changes below, so the expand branch can restore
                // the left pane's earlier width.
                _widthRightPaneSplitter = this.mySplitContainer1.SplitterDistance;

                int widthOfHeaderGroupChartConfiguration = this.kryptonHeaderGroupChartConfiguration.Width;
                // The header's preferred height is used as the strip width, because the header is
                // turned to run down the right edge a few lines below.
                int widthOfButton = this.kryptonHeaderGroupChartConfiguration.PreferredSize.Height;
                // The minimum size of Panel2 is lowered to the strip width before the larger
                // splitter distance is set next. Otherwise the 100-pixel minimum from the expand
                // branch would leave too little room for the new distance.
                this.mySplitContainer1.Panel2MinSize = widthOfButton;
                // Moves the splitter right by the panel's width minus the strip width. With the
                // designer sizes (distance 476, header group 301) and a header 25 pixels high: 476
                // + 301 - 25 = 752. That leaves a 25-pixel strip on the right of the 781-pixel
                // control, beside the default splitter width.
                int splitterDistance = this.mySplitContainer1.SplitterDistance + widthOfHeaderGroupChartConfiguration - widthOfButton;
                this.mySplitContainer1.SplitterDistance = splitterDistance;

                //Set properties of chart configuration control
                this.kryptonHeaderGroupChartConfiguration.HeaderPositionPrimary = VisualOrientation.Right;
                // The button's edge alignment is switched together with the header orientation.
                // The expand branch sets both back to Top and Far.
                this.buttonSpecHeaderGroupChartConfiguration.Edge = PaletteRelativeEdgeAlign.Near;
            }
            else
            {
                //Set properties of splitter
                this.mySplitContainer1.FixedPanel = FixedPanel.None;
                // Lets the user drag the splitter again once the pane is expanded.
                this.mySplitContainer1.IsSplitterFixed = false;
                // 100 pixels is the minimum width of the expanded right pane. It is set before the
                // saved distance is restored on the next line.
                this.mySplitContainer1.Panel2MinSize = 100;
                // Restores the left-pane width that the collapse branch saved in
                // _widthRightPaneSplitter.
                this.mySplitContainer1.SplitterDistance = this._widthRightPaneSplitter;

                //Set properties of chart configuration control
                this.kryptonHeaderGroupChartConfiguration.HeaderPositionPrimary = VisualOrientation.Top;
                this.buttonSpecHeaderGroupChartConfiguration.Edge = PaletteRelativeEdgeAlign.Far;
            }
            // Applies all the splitter and header changes made above in a single layout pass.
            this.mySplitContainer1.ResumeLayout();
        }

        private void SetDefaultValues()
        {
            // Replaces the heading with what Globals.GetDisplayName returns for this key, passing
            // the designer's heading text as the second argument.
            this.kryptonHeaderGroupChartConfiguration.ValuesPrimary.Heading = Globals.GetDisplayName(0x67FC, this.kryptonHeaderGroupChartConfiguration.ValuesPrimary.Heading);
        }

        /// <summary>
        /// Builds a new ChartPropertyGrid and makes it the grid's SelectedObject. When
        /// ChartConfiguration is null, values come from the older model fields, where the flags are
        /// strings compared with "True". When ChartConfiguration exists, its typed values are
        /// copied. Only that second path fills axis Max/Min, gridline intervals, the Show*
        /// statistics flags and DisableShowFindingData. Both paths return early, leaving the grid
        /// as it was, when the chart has no chart area. Any exception is shown in a message box.
        /// Because SelectedObject is assigned last, a failure leaves the grid on its previous
        /// object.
        /// </summary>
        private void FillPropertyGridValues()
        {
            try
            {
                if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration == null)
                {
                    // With no chart area there is nothing to configure. This return happens before
                    // _chartPropertyGrid is replaced, so the previous object stays in use.
                    if (ChartControl.Chart.ChartAreas.Count == 0)
                    {
                        return;
                    }
                    _chartPropertyGrid = new ChartPropertyGrid();

                    if (ChartControl.Chart.Titles.Count > 0)
                    {
                        // The name comes from the chart's first Title, not from the model. With no
                        // titles, Name keeps the value the new ChartPropertyGrid starts with.
                        _chartPropertyGrid.Name = ChartControl.Chart.Titles[0].Text;
                    }

                    _chartPropertyGrid.FontSize = ChartControl.ChartModel.m_title.m_fontSize;

                    _chartPropertyGrid.XAxisValue = new XAxisValue();
                    // Auto is true only when both the auto-maximum and auto-minimum flags compare
                    // equal to "True"; if either is anything else, Auto is false. Max and Min are
                    // not set on this path.
                    if (Globals.CompareString(ChartControl.ChartModel.m_axisX.m_scale.m_autoMaximum, "True") && Globals.CompareString(ChartControl.ChartModel.m_axisX.m_scale.m_autoMinimum, "True"))
                    {
                        _chartPropertyGrid.XAxisValue.Auto = true;
                    }
                    else
                    {
                        _chartPropertyGrid.XAxisValue.Auto = false;
                    }

                    _chartPropertyGrid.XAxisGridLines = new XAxisGridLines();
                    // On this path, gridline Auto is taken from m_enabled. The change handler
                    // writes m_isAuto instead when the user edits gridline Auto.
                    if (ChartControl.ChartModel.m_axisX.m_majorGridlines.m_enabled == true)
                    {
                        _chartPropertyGrid.XAxisGridLines.Auto = true;
                    }
                    else
                    {
                        _chartPropertyGrid.XAxisGridLines.Auto = false;
                    }

                    _chartPropertyGrid.YAxisValue = new YAxisValue();
                    if (Globals.CompareString(ChartControl.ChartModel.m_axisY.m_scale.m_autoMaximum, "True") && Globals.CompareString(ChartControl.ChartModel.m_axisY.m_scale.m_autoMinimum, "True"))
                    {
                        _chartPropertyGrid.YAxisValue.Auto = true;
                    }
                    else
                    {
                        _chartPropertyGrid.YAxisValue.Auto = false;
                    }

                    _chartPropertyGrid.YAxisGridLines = new YAxisGridLines();
                    if (ChartControl.ChartModel.m_axisY.m_majorGridlines.m_enabled == true)
                    {
                        _chartPropertyGrid.YAxisGridLines.Auto = true;
                    }
                    else
                    {
                        _chartPropertyGrid.YAxisGridLines.Auto = false;
                    }

                    // The legend flag is a string in this model, so "True" turns LegendShow on and
                    // any other text turns it off.
                    if (Globals.CompareString(ChartControl.ChartModel.m_legend.m_enabled, "True"))
                    {
                        _chartPropertyGrid.LegendShow = true;
                    }
                    else
                    {
                        _chartPropertyGrid.LegendShow = false;
                    }

                    // Must run after _chartPropertyGrid has been replaced above, because
                    // SetTrendline writes the trendline settings into that object.
                    this.SetTrendline();
                    // On this path the palette is already a ChartColorPalette value and is copied
                    // directly. The configuration path parses it from text instead.
                    _chartPropertyGrid.ColorPalette = ChartControl.ChartModel.m_chartAppearance.ColorPalette;

                    // Assigned last, so the grid only ever shows an object whose fields have all
                    // been filled.
                    this.propertyGridConfiguration.SelectedObject = _chartPropertyGrid;
                }
                else
                {
                    if (ChartControl.Chart.ChartAreas.Count == 0)
                    {
                        return;
                    }
                    _chartPropertyGrid = new ChartPropertyGrid();

                    if (ChartControl.Chart.Titles.Count > 0)
                    {
                        _chartPropertyGrid.Name = ChartControl.Chart.Titles[0].Text;
                    }

                    // On this path, every value below comes from the ChartConfiguration tree
                    // rather than the older model fields.
                    _chartPropertyGrid.FontSize = ChartControl.ChartModel.m_chartRoot.ChartConfiguration.Title.FontSize;

                    _chartPropertyGrid.XAxisValue = new XAxisValue();
                    // Auto is copied as stored. Max and Min are kept as text in the configuration
                    // and are converted to numbers below.
                    _chartPropertyGrid.XAxisValue.Auto = ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Value.Auto;
                    // An empty string means no fixed bound; SetXAxis writes "" when Auto is turned
                    // on. The grid shows that case as 0.0. Any other text is parsed with the
                    // invariant culture, matching the invariant ToString used when saving, so
                    // "12.5" reads as 12.5 under any locale. Text that is not a number throws, and
                    // the catch block shows the error.
                    if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Value.Max.Length == 0)
                    {
                        _chartPropertyGrid.XAxisValue.Max = 0.0;
                    }
                    else
                    {
                        _chartPropertyGrid.XAxisValue.Max = Convert.ToDouble(ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Value.Max, CultureInfo.InvariantCulture);
                    }
                    // Same rule as Max: empty text shows as 0.0, otherwise the value is parsed
                    // with the invariant culture.
                    if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Value.Min.Length == 0)
                    {
                        _chartPropertyGrid.XAxisValue.Min = 0.0;
                    }
                    else
                    {
                        _chartPropertyGrid.XAxisValue.Min = Convert.ToDouble(ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Value.Min, CultureInfo.InvariantCulture);
                    }

                    _chartPropertyGrid.XAxisGridLines = new XAxisGridLines();
                    _chartPropertyGrid.XAxisGridLines.Auto = ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Gridlines.Auto;
                    // The interval is copied as stored. It is NaN after gridline Auto has been
                    // turned on through the change handler.
                    _chartPropertyGrid.XAxisGridLines.Interval = ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Gridlines.Interval;

                    _chartPropertyGrid.YAxisValue = new YAxisValue();
                    _chartPropertyGrid.YAxisValue.Auto = ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Value.Auto;
                    // The Y axis bounds follow the same empty-string and invariant-culture rules
                    // as the X axis above.
                    if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Value.Max.Length == 0)
                    {
                        _chartPropertyGrid.YAxisValue.Max = 0.0;
                    }
                    else
                    {
                        _chartPropertyGrid.YAxisValue.Max = Convert.ToDouble(ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Value.Max, CultureInfo.InvariantCulture);
                    }
                    if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Value.Min.Length == 0)
                    {
                        _chartPropertyGrid.YAxisValue.Min = 0.0;
                    }
                    else
                    {
                        _chartPropertyGrid.YAxisValue.Min = Convert.ToDouble(ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Value.Min, CultureInfo.InvariantCulture);
                    }

                    _chartPropertyGrid.YAxisGridLines = new YAxisGridLines();
                    // The Y gridline Auto and Interval values are copied directly, as for the X
                    // axis.
                    _chartPropertyGrid.YAxisGridLines.Auto = ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Gridlines.Auto;
                    _chartPropertyGrid.YAxisGridLines.Interval = ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Gridlines.Interval;

                    // The legend flag is already a bool in the configuration, so no string
                    // comparison is needed here.
                    _chartPropertyGrid.LegendShow = ChartControl.ChartModel.m_chartRoot.ChartConfiguration.Legend.Show;

                    // On this path, SetTrendline reads ChartConfiguration.Trendline and combines
                    // its types as flags.
                    this.SetTrendline();

                    // Runs on both axis titles of the model, and only on this configuration path.
                    Globals.RemoveCarriageReturnFromTitle(ChartControl.ChartModel.m_axisX.m_title);
                    Globals.RemoveCarriageReturnFromTitle(ChartControl.ChartModel.m_axisY.m_title);

                    // The six statistics display flags exist only in ChartConfiguration. The
                    // older-model path leaves them at their defaults.
                    ShowDataAndStatistics model = ChartControl.ChartModel.m_chartRoot.ChartConfiguration.ShowDataAndStatistics;
                    _chartPropertyGrid.ShowFindingData = model.ShowFindingData;
                    _chartPropertyGrid.ShowFindingRange = model.ShowFindingRange;
                    _chartPropertyGrid.ShowFindingMean = model.ShowFindingMean;
                    _chartPropertyGrid.ShowFindingMedian = model.ShowFindingMedian;
                    _chartPropertyGrid.ShowInputCurrentValue = model.ShowInputCurrentValue;
                    _chartPropertyGrid.ShowInputUncertainty = model.ShowInputUncertainty;

                    // Show Finding Data is marked disabled only when DataPoints is null. An empty
                    // but non-null collection still counts as available.
                    if (this.ChartControl.ChartModel.m_findingData.DataPoints == null)
                    {
                        _chartPropertyGrid.DisableShowFindingData = true;
                    }
                    else
                    {
                        _chartPropertyGrid.DisableShowFindingData = false;
                    }

                    // Enum.Parse needs the stored text to be a ChartColorPalette name. That is the
                    // form the change handler writes with ColorPalette.ToString(). Any other text
                    // throws, and the catch below turns it into a message box.
                    _chartPropertyGrid.ColorPalette = (ChartColorPalette)Enum.Parse(typeof(ChartColorPalette), ChartControl.ChartModel.m_chartRoot.ChartConfiguration.ChartAppearance.ColorPalette);

                    this.propertyGridConfiguration.SelectedObject = _chartPropertyGrid;
                }
            }
            catch (Exception exception)
            {
                // Only the message is shown; the exception is not rethrown, so callers of
                // SetConfigration are not told the fill failed.
                MessageBox.Show(exception.Message);
            }
        }

        public ChartControl ChartControl
        {
            get
            {
                // Returns the chart control created in InitializeComponent. Its ChartModel and
                // ChartsModel are what every handler in this class reads and writes.
                return this.chartControl1;
            }
        }

        public PropertyGrid PropertyGridControl
        {
            get
            {
                // Exposes the grid itself, whose SelectedObject becomes _chartPropertyGrid after a
                // fill.
                return this.propertyGridConfiguration;
            }
        }


        /// <summary>
        /// When this function is called, fill the property grid based on chartSeriesModel.
        /// </summary>
        public void SetConfigration()
        {
            // Call this once the chart has at least one chart area. Otherwise the fill returns and
            // the grid keeps whatever object it showed before.
            this.FillPropertyGridValues();
        }

        /// <summary>
        /// Set trendline related values for Property Grid
        /// </summary>
        private void SetTrendline()
        {
            // This null check only protects calls from outside the fill. FillPropertyGridValues
            // has already read ChartModel before calling here.
            if (ChartControl.ChartModel == null)
            {
                return;
            }

            if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration == null)
            {
                // Only the first data series is read; its trendline settings are shown for the
                // whole chart. With no series, the grid keeps its trendline defaults.
                if (ChartControl.ChartModel.m_series.m_vDataSeries.Count > 0)
                {
                    var dataSeries = ChartControl.ChartModel.m_series.m_vDataSeries[0];
                    if (Globals.CompareString(dataSeries.m_trendline.m_enabled, "True"))
                    {
                        // Each matching name overwrites TrendlineTypeEnum instead of combining
                        // with it. When several types are listed, the last match is the one shown:
                        // ["Linear", "Power"] ends as Power. Names matching none of the five leave
                        // the value unchanged.
                        foreach (string type in dataSeries.m_trendline.m_types)
                        {
                            if (Globals.CompareString(type, "Exponential"))
                            {
                                _chartPropertyGrid.TrendlineTypeEnum = TrendlineTypeEnum.Exponential;
                            }
                            if (Globals.CompareString(type, "Linear"))
                            {
                                _chartPropertyGrid.TrendlineTypeEnum = TrendlineTypeEnum.Linear;
                            }
                            if (Globals.CompareString(type, "Logarithmic"))
                            {
                                _chartPropertyGrid.TrendlineTypeEnum = TrendlineTypeEnum.Logarithmic;
                            }
                            if (Globals.CompareString(type, "Polynomial"))
                            {
                                _chartPropertyGrid.TrendlineTypeEnum = TrendlineTypeEnum.Polynomial;
                            }
                            if (Globals.CompareString(type, "Power"))
                            {
                                _chartPropertyGrid.TrendlineTypeEnum = TrendlineTypeEnum.Power;
                            }
                        }
                        // The equation and R² flags are copied only when the trendline is enabled.
                        // When it is disabled, the grid keeps the values the new object starts
                        // with.
                        _chartPropertyGrid.DisplayTrendlineEquation = dataSeries.m_trendline.m_showEquation;
                        _chartPropertyGrid.DisplayRSquare = dataSeries.m_trendline.m_showR2;
                    }
                }
            }
            else
            {
                //We need to use the chart configuration data if exists
                var trendlineModel = ChartControl.ChartModel.m_chartRoot.ChartConfiguration.Trendline;

                // Types are combined with bitwise OR, so TrendlineTypeEnum works as a set of
                // flags: ["Linear", "Power"] gives Linear | Power. Enum.TryParse is case-sensitive
                // here, and names it cannot parse are skipped.
                foreach (var type in trendlineModel.Types)
                {
                    TrendlineTypeEnum trendlineType = TrendlineTypeEnum.None;
                    if (Enum.TryParse(type, out trendlineType))
                    {
                        _chartPropertyGrid.TrendlineTypeEnum = _chartPropertyGrid.TrendlineTypeEnum | trendlineType;
                    }
                }
                _chartPropertyGrid.DisplayTrendlineEquation = trendlineModel.ShowTrendlineEquation;
                _chartPropertyGrid.DisplayRSquare = trendlineModel.ShowRSquare;
            }
        }

        #region Event Handlers
        /// <summary>
        /// Chooses a branch from the changed item's label, or from its owning type for the axis
        /// groups. Each branch writes the value into the older model fields and, when present, into
        /// ChartConfiguration. Every branch then reaches the refresh, chart regeneration and
        /// outgoing message at the end. Most labels are compared with Globals.GetDisplayName
        /// results. The Show Finding/Input items and "ColorPalette" are compared with fixed text.
        /// Only the first matching branch runs. SetChartConfiguration also calls this method with
        /// an event it builds itself.
        /// </summary>
        private void propertyGridConfiguration_PropertyValueChanged(object s, PropertyValueChangedEventArgs e)
        {
            // With no chart area, nothing is written back, the chart is not regenerated and no
            // message is sent.
            if (ChartControl.Chart.ChartAreas.Count == 0)
            {
                return;
            }
            ChartArea chartArea = ChartControl.Chart.ChartAreas[0];

            // Every value entered or copied into the grid is rounded to this many decimals; for
            // example, 0.12349 becomes 0.123.
            int decimalPlaces = 3;//We need to allow some fail-safes for floating point rounding for very small numbers.

            //Title NAME
            if (e.ChangedItem.Label == Globals.GetDisplayName(0x67C8, "Name"))
            {
                // The name is written to the older model field always, and to the configuration
                // only when one exists. The branches below follow the same pattern.
                ChartControl.ChartModel.m_title.m_name = _chartPropertyGrid.Name;
                if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                {
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.Title.Name = _chartPropertyGrid.Name;
                }
            }
            //Title FONTSIZE
            else if (e.ChangedItem.Label == Globals.GetDisplayName(0x67C6, "Font Size"))
            {
                ChartControl.ChartModel.m_title.m_fontSize = _chartPropertyGrid.FontSize;
                if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                {
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.Title.FontSize = _chartPropertyGrid.FontSize;
                }
            }
            //Legend SHOW
            else if (e.ChangedItem.Label == Globals.GetDisplayName(0x67C2, "Show"))
            {
                // The older model keeps the legend flag as the string "True" or "False", the form
                // FillPropertyGridValues compares against.
                if (_chartPropertyGrid.LegendShow == true)
                {
                    ChartControl.ChartModel.m_legend.m_enabled = "True";
                }
                else
                {
                    ChartControl.ChartModel.m_legend.m_enabled = "False";
                }
                if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                {
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.Legend.Show = _chartPropertyGrid.LegendShow;
                }
            }            
            else if (e.ChangedItem.Label == "Show Finding Data")
            {
                // These statistics flags exist only in ChartConfiguration. With no configuration,
                // this edit only causes the axis rescale below.
                if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                {
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.ShowDataAndStatistics.ShowFindingData = _chartPropertyGrid.ShowFindingData;
                }
                // Rescales chart area 0 so its axes fit the data and statistics now shown, before
                // the chart is regenerated at the end.
                this.ResetAxisMaxandMin();
            }
            else if (e.ChangedItem.Label == "Show Finding Range")
            {
                if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                {
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.ShowDataAndStatistics.ShowFindingRange = _chartPropertyGrid.ShowFindingRange;
                }
                this.ResetAxisMaxandMin();
            }
            else if (e.ChangedItem.Label == "Show Finding Mean")
            {
                if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                {
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.ShowDataAndStatistics.ShowFindingMean = _chartPropertyGrid.ShowFindingMean;
                }
                this.ResetAxisMaxandMin();
            }
            else if (e.ChangedItem.Label == "Show Finding Median")
            {
                if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                {
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.ShowDataAndStatistics.ShowFindingMedian = _chartPropertyGrid.ShowFindingMedian;
                }
                this.ResetAxisMaxandMin();
            }
            else if (e.ChangedItem.Label == "Show Input Current Value")
            {
                if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                {
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.ShowDataAndStatistics.ShowInputCurrentValue = _chartPropertyGrid.ShowInputCurrentValue;
                }
                this.ResetAxisMaxandMin();
            }
            else if (e.ChangedItem.Label == "Show Input Uncertainty")
            {
                if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                {
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.ShowDataAndStatistics.ShowInputUncertainty = _chartPropertyGrid.ShowInputUncertainty;
                }
                this.ResetAxisMaxandMin();
            }
            //Show Trendline Equation
            else if (e.ChangedItem.Label == Globals.GetDisplayName(0x67D0, "Show Trendline Equation"))
            {
                // The trendline equation setting is changed through ChartsModel instead of by
                // writing model fields directly.
                ChartControl.ChartsModel.ChangeShowTrendlineEquation(_chartPropertyGrid.DisplayTrendlineEquation);
            }
            //Show R Square
            else if (e.ChangedItem.Label == Globals.GetDisplayName(0x67CE, "Show R Square"))
            {
                // The R² setting is also changed through ChartsModel.
                ChartControl.ChartsModel.ChangeShowTrendlineR2(_chartPropertyGrid.DisplayRSquare);
            }
            //XAxisVlaue
            else if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(XAxisValue))
            {
                if (e.ChangedItem.Label == Globals.GetDisplayName(0x67E4, "Auto"))
                {
                    // SetXAxis either turns the axis back to automatic or freezes the range
                    // currently shown.
                    this.SetXAxis(_chartPropertyGrid.XAxisValue.Auto, chartArea, decimalPlaces);
                }
                else if (e.ChangedItem.Label == Globals.GetDisplayName(0x67E8, "Max"))
                {
                    // Rejects any Max less than or equal to Min, equal values included. It shows
                    // an error and puts the model's current maximum, rounded, back into the grid;
                    // with Min 10 and a new Max of 5, the grid returns to the stored maximum. If
                    // the axis is on Auto, that stored maximum is NaN.
                    if (_chartPropertyGrid.XAxisValue.Max <= _chartPropertyGrid.XAxisValue.Min)
                    {
                        string text = Globals.GetDisplayName(0x67FD, "Maximum value should be larger than minimum value.");
                        string caption = Globals.GetDisplayName(0x67FF, "Invalid Value");
                        MessageBox.Show(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                        _chartPropertyGrid.XAxisValue.Max = Math.Round(this.ChartControl.ChartModel.m_axisX.m_scale.m_maximum, decimalPlaces);
                    }
                    else
                    {
                        // The model stores the rounded number, and the configuration stores the
                        // same value as invariant text: 12.3456 becomes 12.346 and "12.346".
                        ChartControl.ChartModel.m_axisX.m_scale.m_maximum = Math.Round(_chartPropertyGrid.XAxisValue.Max, decimalPlaces);
                        if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                        {
                            ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Value.Max = Math.Round(_chartPropertyGrid.XAxisValue.Max, decimalPlaces).ToString(CultureInfo.InvariantCulture);
                        }
                    }
                }
                else if (e.ChangedItem.Label == Globals.GetDisplayName(0x67E6, "Min"))
                {
                    // The mirror check for Min: any value greater than or equal to Max is refused,
                    // and the model's current minimum is put back.
                    if (_chartPropertyGrid.XAxisValue.Min >= _chartPropertyGrid.XAxisValue.Max)
                    {
                        string text2 = Globals.GetDisplayName(0x67FE, "Minimum value should be smaller than maximum value.");
                        string caption2 = Globals.GetDisplayName(0x67FF, "Invalid Value");
                        MessageBox.Show(text2, caption2, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                        _chartPropertyGrid.XAxisValue.Min = Math.Round(this.ChartControl.ChartModel.m_axisX.m_scale.m_minimum, decimalPlaces);
                    }
                    else
                    {
                        ChartControl.ChartModel.m_axisX.m_scale.m_minimum = Math.Round(_chartPropertyGrid.XAxisValue.Min, decimalPlaces);
                        if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                        {
                            ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Value.Min = Math.Round(_chartPropertyGrid.XAxisValue.Min, decimalPlaces).ToString(CultureInfo.InvariantCulture);
                        }
                    }
                }
            }
            //XAxisGridLines
            else if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(XAxisGridLines))
            {
                if (e.ChangedItem.Label == Globals.GetDisplayName(0x67DE, "Auto"))
                {

                    // The Auto flag is written to m_isAuto before the interval is changed below.
                    ChartControl.ChartModel.m_axisX.m_majorGridlines.m_isAuto = _chartPropertyGrid.XAxisGridLines.Auto;
                    if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                    {
                        ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Gridlines.Auto = _chartPropertyGrid.XAxisGridLines.Auto;
                    }
                    // When Auto is on, the interval is stored as NaN in both places. When Auto is
                    // turned off, the chart area's current grid interval is copied into the grid
                    // and both stores, so an automatic interval of 2.5 becomes a fixed 2.5.
                    if (_chartPropertyGrid.XAxisGridLines.Auto)
                    {
                        ChartControl.ChartModel.m_axisX.m_majorGridlines.m_interval = double.NaN;
                        if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                        {
                            ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Gridlines.Interval = double.NaN;
                        }
                    }
                    else
                    {
                        // Reads the interval from the chart as it was last drawn; the chart is
                        // regenerated only at the end of this handler.
                        _chartPropertyGrid.XAxisGridLines.Interval = Math.Round(chartArea.AxisX.MajorGrid.Interval, decimalPlaces);
                        ChartControl.ChartModel.m_axisX.m_majorGridlines.m_interval = _chartPropertyGrid.XAxisGridLines.Interval;
                        if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                        {
                            ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Gridlines.Interval = _chartPropertyGrid.XAxisGridLines.Interval;
                        }
                    }
                }
                else if (e.ChangedItem.Label == Globals.GetDisplayName(0x67E0, "Interval"))
                {
                    // An interval of 0 in the grid is stored as NaN in both places. Any other
                    // value is rounded, so 2.71828 is stored as 2.718.
                    if (_chartPropertyGrid.XAxisGridLines.Interval == 0.0)
                    {
                        ChartControl.ChartModel.m_axisX.m_majorGridlines.m_interval = double.NaN;
                    }
                    else
                    {
                        ChartControl.ChartModel.m_axisX.m_majorGridlines.m_interval = Math.Round(_chartPropertyGrid.XAxisGridLines.Interval, decimalPlaces);
                    }
                    if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                    {
                        if (_chartPropertyGrid.XAxisGridLines.Interval == 0.0)
                        {
                            ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Gridlines.Interval = double.NaN;
                        }
                        else
                        {
                            ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Gridlines.Interval = Math.Round(_chartPropertyGrid.XAxisGridLines.Interval, decimalPlaces);
                        }
                    }
                }
            }
            //YAxisVlaue
            else if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(YAxisValue))
            {
                if (e.ChangedItem.Label == Globals.GetDisplayName(0x67F4, "Auto"))
                {
                    // SetYAxis either turns the Y axis back to automatic or freezes its current
                    // range.
                    this.SetYAxis(_chartPropertyGrid.YAxisValue.Auto, chartArea, decimalPlaces);
                }
                else if (e.ChangedItem.Label == Globals.GetDisplayName(0x67F8, "Max"))
                {
                    // Same rule as the X axis: Max must be greater than Min, or the model's
                    // current maximum is put back into the grid.
                    if (_chartPropertyGrid.YAxisValue.Max <= _chartPropertyGrid.YAxisValue.Min)
                    {
                        string text = Globals.GetDisplayName(0x67FD, "Maximum value should be larger than minimum value.");
                        string caption = Globals.GetDisplayName(0x67FF, "Invalid Value");
                        MessageBox.Show(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                        _chartPropertyGrid.YAxisValue.Max = Math.Round(this.ChartControl.ChartModel.m_axisY.m_scale.m_maximum, decimalPlaces);
                    }
                    else
                    {
                        ChartControl.ChartModel.m_axisY.m_scale.m_maximum = Math.Round(_chartPropertyGrid.YAxisValue.Max, decimalPlaces);
                        if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                        {
                            ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Value.Max = Math.Round(_chartPropertyGrid.YAxisValue.Max, decimalPlaces).ToString(CultureInfo.InvariantCulture);
                        }
                    }
                }
                else if (e.ChangedItem.Label == Globals.GetDisplayName(0x67F6, "Min"))
                {
                    // Min must be less than Max, or the model's current Y minimum is put back into
                    // the grid.
                    if (_chartPropertyGrid.YAxisValue.Min >= _chartPropertyGrid.YAxisValue.Max)
                    {
                        string text2 = Globals.GetDisplayName(0x67FE, "Minimum value should be smaller than maximum value.");
                        string caption2 = Globals.GetDisplayName(0x67FF, "Invalid Value");
                        MessageBox.Show(text2, caption2, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                        _chartPropertyGrid.YAxisValue.Min = Math.Round(this.ChartControl.ChartModel.m_axisY.m_scale.m_minimum, decimalPlaces);
                    }
                    else
                    {
                        ChartControl.ChartModel.m_axisY.m_scale.m_minimum = Math.Round(_chartPropertyGrid.YAxisValue.Min, decimalPlaces);
                        if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                        {
                            ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Value.Min = Math.Round(_chartPropertyGrid.YAxisValue.Min, decimalPlaces).ToString(CultureInfo.InvariantCulture);
                        }
                    }
                }
            }
            //YAxisGridLines
            else if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(YAxisGridLines))
            {
                if (e.ChangedItem.Label == Globals.GetDisplayName(0x67EE, "Auto"))
                {
                    ChartControl.ChartModel.m_axisY.m_majorGridlines.m_isAuto = _chartPropertyGrid.YAxisGridLines.Auto;
                    if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                    {
                        ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Gridlines.Auto = _chartPropertyGrid.YAxisGridLines.Auto;
                    }
                    // As for the X axis, Auto stores NaN as the interval, and turning Auto off
                    // copies the chart area's current Y grid interval.
                    if (_chartPropertyGrid.YAxisGridLines.Auto)
                    {
                        ChartControl.ChartModel.m_axisY.m_majorGridlines.m_interval = double.NaN;
                        if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                        {
                            ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Gridlines.Interval = double.NaN;
                        }
                    }
                    else
                    {
                        _chartPropertyGrid.YAxisGridLines.Interval = Math.Round(chartArea.AxisY.MajorGrid.Interval, decimalPlaces);
                        ChartControl.ChartModel.m_axisY.m_majorGridlines.m_interval = _chartPropertyGrid.YAxisGridLines.Interval;
                        if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                        {
                            ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Gridlines.Interval = _chartPropertyGrid.YAxisGridLines.Interval;
                        }
                    }
                }
                else if (e.ChangedItem.Label == Globals.GetDisplayName(0x67F0, "Interval"))
                {
                    // An interval of 0 is stored as NaN and any other value is rounded to three
                    // decimals, in the model and in the configuration.
                    if (_chartPropertyGrid.YAxisGridLines.Interval == 0.0)
                    {
                        ChartControl.ChartModel.m_axisY.m_majorGridlines.m_interval = double.NaN;
                        if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                        {
                            ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Gridlines.Interval = double.NaN;
                        }
                    }
                    else
                    {
                        ChartControl.ChartModel.m_axisY.m_majorGridlines.m_interval = Math.Round(_chartPropertyGrid.YAxisGridLines.Interval, decimalPlaces);
                        if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                        {
                            ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Gridlines.Interval = Math.Round(_chartPropertyGrid.YAxisGridLines.Interval, decimalPlaces);
                        }
                    }
                }
            }
            //TrendlineTypeEnum
            else if (e.ChangedItem.PropertyDescriptor.PropertyType == typeof(TrendlineTypeEnum))
            {
                // This branch is matched by property type, not by label. All existing types are
                // removed through ChartsModel, and the configuration's type list is cleared,
                // before the new set is added.
                ChartControl.ChartsModel.RemoveAllTrendlineTypes();
                if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                {
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.Trendline.Types.Clear();
                }

                // The boxed enum value is read as an int. Each test below checks that all bits of
                // one member are set, so Linear | Power adds "Linear" and then "Power".
                int value = (int)e.ChangedItem.Value;
                if ((value & (int)TrendlineTypeEnum.Exponential) == (int)TrendlineTypeEnum.Exponential)
                {
                    ChartControl.ChartsModel.AddTrendlineType("Exponential");
                }
                if ((value & (int)TrendlineTypeEnum.Linear) == (int)TrendlineTypeEnum.Linear)
                {
                    ChartControl.ChartsModel.AddTrendlineType("Linear");
                }
                if ((value & (int)TrendlineTypeEnum.Logarithmic) == (int)TrendlineTypeEnum.Logarithmic)
                {
                    ChartControl.ChartsModel.AddTrendlineType("Logarithmic");
                }
                if ((value & (int)TrendlineTypeEnum.Polynomial) == (int)TrendlineTypeEnum.Polynomial)
                {
                    ChartControl.ChartsModel.AddTrendlineType("Polynomial");
                }
                if ((value & (int)TrendlineTypeEnum.Power) == (int)TrendlineTypeEnum.Power)
                {
                    ChartControl.ChartsModel.AddTrendlineType("Power");
                }
            }
            else if (e.ChangedItem.Label == "ColorPalette")
            {
                // The model stores the enum value, while the configuration stores its name text,
                // which is the form the fill parses back with Enum.Parse.
                ChartControl.ChartModel.m_chartAppearance.ColorPalette = _chartPropertyGrid.ColorPalette;
                if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
                {
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.ChartAppearance.ColorPalette = _chartPropertyGrid.ColorPalette.ToString();
                }
            }

            // Refreshes the grid so values this handler changed are shown, such as a Max or Min
            // put back or an interval copied from the chart.
            this.propertyGridConfiguration.Refresh();

            // Rebuilds the chart from the model fields updated above.
            ChartControl.GenerateChart();

            // Sends the whole chart root with the update-configuration message code. This happens
            // on every path through the handler except the early return when there is no chart
            // area.
            DotNetChartMessage.SendMessageBack(DotNetChartMessage.DOTNETCHARTMESSAGE_UPDATECHARTCONFIGURATION, 0, ChartControl.ChartModel.m_chartRoot);

            this.Focus();
        }

        /// <summary>
        /// Turning Auto on sets both auto flags to "True" and clears the bounds to NaN in the model
        /// and "" in the configuration; FillPropertyGridValues reads "" as 0.0. Turning Auto off
        /// freezes the range the chart area shows now: an automatic 0–120 axis becomes fixed Min 0,
        /// Max 120. The model and configuration keep full precision, while the grid shows values
        /// rounded to decimalPlaces.
        /// </summary>
        private void SetXAxis(bool isAuto, ChartArea ca, int decimalPlaces)
        {
            if (isAuto)
            {
                ChartControl.ChartModel.m_axisX.m_scale.m_autoMaximum = "True";
                ChartControl.ChartModel.m_axisX.m_scale.m_autoMinimum = "True";
                ChartControl.ChartModel.m_axisX.m_scale.m_minimum = double.NaN;
                ChartControl.ChartModel.m_axisX.m_scale.m_maximum = double.NaN;
            }
            else
            {
                ChartControl.ChartModel.m_axisX.m_scale.m_autoMaximum = "False";
                ChartControl.ChartModel.m_axisX.m_scale.m_autoMinimum = "False";
                // These values come from the chart as last drawn and are read before GenerateChart
                // runs again at the end of the change handler.
                ChartControl.ChartModel.m_axisX.m_scale.m_maximum = ca.AxisX.Maximum;
                ChartControl.ChartModel.m_axisX.m_scale.m_minimum = ca.AxisX.Minimum;

                _chartPropertyGrid.XAxisValue.Max = Math.Round(ca.AxisX.Maximum, decimalPlaces);
                _chartPropertyGrid.XAxisValue.Min = Math.Round(ca.AxisX.Minimum, decimalPlaces);
            }
            if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
            {
                if (isAuto)
                {
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Value.Auto = true;
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Value.Max = "";
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Value.Min = "";
                }
                else
                {
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Value.Auto = false;
                    // Written as invariant text, so FillPropertyGridValues can parse it back with
                    // the invariant culture.
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Value.Max = ca.AxisX.Maximum.ToString(CultureInfo.InvariantCulture);
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.XAxis.Value.Min = ca.AxisX.Minimum.ToString(CultureInfo.InvariantCulture);

                    _chartPropertyGrid.XAxisValue.Max = Math.Round(ca.AxisX.Maximum, decimalPlaces);
                    _chartPropertyGrid.XAxisValue.Min = Math.Round(ca.AxisX.Minimum, decimalPlaces);
                }
            }
        }

        /// <summary>
        /// Works like SetXAxis, but for the Y axis, its model scale and the YAxis part of the
        /// configuration.
        /// </summary>
        private void SetYAxis(bool isAuto, ChartArea ca, int decimalPlaces)
        {
            if (isAuto)
            {
                ChartControl.ChartModel.m_axisY.m_scale.m_autoMaximum = "True";
                ChartControl.ChartModel.m_axisY.m_scale.m_autoMinimum = "True";
                ChartControl.ChartModel.m_axisY.m_scale.m_minimum = double.NaN;
                ChartControl.ChartModel.m_axisY.m_scale.m_maximum = double.NaN;
            }
            else
            {
                ChartControl.ChartModel.m_axisY.m_scale.m_autoMaximum = "False";
                ChartControl.ChartModel.m_axisY.m_scale.m_autoMinimum = "False";
                ChartControl.ChartModel.m_axisY.m_scale.m_minimum = ca.AxisY.Minimum;
                ChartControl.ChartModel.m_axisY.m_scale.m_maximum = ca.AxisY.Maximum;

                _chartPropertyGrid.YAxisValue.Min = Math.Round(ca.AxisY.Minimum, decimalPlaces);
                _chartPropertyGrid.YAxisValue.Max = Math.Round(ca.AxisY.Maximum, decimalPlaces);
            }
            if (ChartControl.ChartModel.m_chartRoot.ChartConfiguration != null)
            {
                if (isAuto)
                {
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Value.Auto = true;
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Value.Max = "";
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Value.Min = "";
                }
                else
                {
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Value.Auto = false;
                    // Invariant text, matching how the Y bounds are parsed when the grid is
                    // filled.
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Value.Max = ca.AxisY.Maximum.ToString(CultureInfo.InvariantCulture);
                    ChartControl.ChartModel.m_chartRoot.ChartConfiguration.YAxis.Value.Min = ca.AxisY.Minimum.ToString(CultureInfo.InvariantCulture);

                    _chartPropertyGrid.YAxisValue.Min = Math.Round(ca.AxisY.Minimum, decimalPlaces);
                    _chartPropertyGrid.YAxisValue.Max = Math.Round(ca.AxisY.Maximum, decimalPlaces);
                }
            }
        }

        /// <summary>
        /// Recalculate the axis max and min values
        /// </summary>
        private void ResetAxisMaxandMin()
        {
            // Assumes at least one chart area exists. The only caller, the change handler, has
            // already returned when there is none.
            this.ChartControl.Chart.ChartAreas[0].RecalculateAxesScale();
        }
        #endregion

        #region Helper Methods
        // Gets all the items in the specified PropertyGrid.
        private GridItemCollection GetAllGridItems(PropertyGrid grid)
        {
            // The root entries are read through reflection on the non-public PropertyGrid members
            // "gridView" and "GetAllGridEntries", so this depends on the framework's private
            // layout. A grid without "gridView" (Mono's) gives the root's children instead.
            if (grid == null)
            {
                throw new ArgumentNullException("grid");
            }

            // use reflection to get the root 'nodes' in the propertygrid.
            var gridViewField = grid.GetType().GetField("gridView", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
            // The fallback walks up from the selected item to the top of its tree and returns that
            // root's children. It gives null when no item is selected.
            if (gridViewField == null)
            {
                GridItem root = grid.SelectedGridItem;
                while (root != null && root.Parent != null)
                {
                    root = root.Parent;
                }
                return root == null ? null : root.GridItems;
            }
            object view = gridViewField.GetValue(grid);
            return (GridItemCollection)view.GetType().InvokeMember("GetAllGridEntries", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.InvokeMethod, null, view, null);
        }

        /// <param name="name">PropertyName.PropertyName...</param>
        private GridItem GetGridItem(string name)
        {
            // An empty or null path finds nothing. The public callers then throw "Can not find
            // this property!".
            if (string.IsNullOrEmpty(name))
            {
                return null;
            }

            // The path is split on dots. The first segment must match the label of a category
            // item, and the rest is passed down as a chain of child labels: "A.B.C" looks for
            // category A, then "B.C" beneath it.
            List<string> propertyNames = name.Split('.').ToList<string>();
            // A path with a single segment returns null, so a category on its own cannot be
            // addressed.
            if (propertyNames.Count <= 1)
            {
                return null;
            }

            // get a referece to the root 'node'.
            var gridItemRoot = GetAllGridItems(this.propertyGridConfiguration).OfType<GridItem>().FirstOrDefault(item => item.GridItemType == GridItemType.Category && item.Label == propertyNames[0]);

            // Get the child gridItem items
            List<string> childItemNames = propertyNames.GetRange(1, propertyNames.Count - 1);
            // Joins the remaining segments again for the recursive lookup in GetPropertyGridItem.
            string childItemName = string.Join(".", childItemNames);

            // Get reference to the sub-item named childItemName.
            return GetPropertyGridItem(gridItemRoot, childItemName);
        }

        /// <summary>
        /// Get the child property from the gridItem parameter.
        /// </summary>
        /// <param name="gridItem">parent class</param>
        /// <param name="name">child property</param>
        /// <returns></returns>
        private GridItem GetPropertyGridItem(GridItem gridItem, string name)
        {
            // This null check also ends the recursion when some level of the path did not match,
            // so a broken path returns null instead of throwing.
            if (gridItem == null || string.IsNullOrEmpty(name))
            {
                return null;
            }

            List<string> propertyNames = name.Split('.').ToList<string>();

            // Matches on Label, the text shown in the grid, not on the property name. The first
            // child with that label wins.
            GridItem property = gridItem.GridItems.OfType<GridItem>().FirstOrDefault(item => item.Label == propertyNames[0]);

            // The last segment has been reached; this item is the one the caller asked for.
            if (propertyNames.Count == 1)
            {
                return property;
            }

            // Goes one level deeper with the remaining segments: "B.C" looks for B here, then C
            // under B.
            List<string> childItemNames = propertyNames.GetRange(1, propertyNames.Count - 1);
            string childItemName = string.Join(".", childItemNames);

            // Get reference to the sub-item named childItemName.
            return this.GetPropertyGridItem(property, childItemName);
        }

        /// <summary>
        /// Set the property of chart configuration
        /// </summary>
        /// <param name="name">Category.SubCategory.Property1.Property2...</param>
        /// <param name="value"></param>
        public void SetChartConfiguration(string name, string value)
        {
            // Returns null when any segment of the path fails to match, which leads to the
            // exception below.
            GridItem gridItem = GetGridItem(name);

            if (gridItem == null)
            {
                // Thrown when the path cannot be resolved, before any value is converted or
                // written.
                throw new Exception("Can not find this property!");
            }

            object v = value;

            // The text is parsed with the invariant culture for double, int, long and DateTime
            // properties; "1.5" means one and a half whatever the user's locale. Bool and enum
            // properties take the names that GetChartConfiguration gives, such as "True" or
            // "Linear, Power". Any other property type gets the raw string unchanged.
            if (gridItem.PropertyDescriptor.PropertyType == typeof(double))
            {
                // The Convert calls throw FormatException on text that does not parse. There is no
                // catch in this method, so the error reaches the caller.
                v = Convert.ToDouble(value, CultureInfo.InvariantCulture);
            }
            else if (gridItem.PropertyDescriptor.PropertyType == typeof(int))
            {
                v = Convert.ToInt32(value, CultureInfo.InvariantCulture);
            }
            else if (gridItem.PropertyDescriptor.PropertyType == typeof(DateTime))
            {
                v = Convert.ToDateTime(value, CultureInfo.InvariantCulture);
            }
            else if (gridItem.PropertyDescriptor.PropertyType == typeof(long))
            {
                v = Convert.ToInt64(value, CultureInfo.InvariantCulture);
            }
            else if (gridItem.PropertyDescriptor.PropertyType == typeof(bool))
            {
                v = Convert.ToBoolean(value, CultureInfo.InvariantCulture);
            }
            else if (gridItem.PropertyDescriptor.PropertyType.IsEnum)
            {
                v = Enum.Parse(gridItem.PropertyDescriptor.PropertyType, value);
            }

            // Writes the converted value through the item's PropertyDescriptor, against the grid's
            // current SelectedObject.
            gridItem.PropertyDescriptor.SetValue(propertyGridConfiguration.SelectedObject, v);

            // Refreshes the grid before the handler runs, so the grid shows the value that was
            // just set.
            this.propertyGridConfiguration.Refresh();

            // Builds the event the grid raises for a user edit. The old value is passed as null,
            // and the handler never reads it.
            var eventArgs = new PropertyValueChangedEventArgs(gridItem, null);
            // Called directly so a value set from code goes through the same write-back, chart
            // regeneration and outgoing message as a user edit.
            propertyGridConfiguration_PropertyValueChanged(propertyGridConfiguration, eventArgs);
        }

        public string GetChartConfiguration(string name)
        {
            // Gets the 'item' we want to work with.
            GridItem gridItem = this.GetGridItem(name);

            if (gridItem == null)
            {
                throw new Exception("Can not find this property!");
            }

            // Returns the item's current value as text. Bools give "True" or "False", and enum
            // flag sets give comma-separated names such as "Linear, Power"; SetChartConfiguration
            // accepts both forms.
            return gridItem.Value.ToString();
        }

        /// <summary>
        /// Only "Title" is recognised. It returns the text of the chart's first title, or "" when
        /// there are none. Any other name also returns "".
        /// </summary>
        public string GetChartProperty(string name)
        {
            Chart chart = this.chartControl1.Chart;

            if (name == "Title")
            {
                if (chart.Titles.Count > 0)
                {
                    return chart.Titles[0].Text;
                }
                else
                {
                    return "";
                }
            }

            return "";
        }
        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// When disposing, the designer component container is disposed first, then the base
        /// control, which also disposes its child controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if(disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }   

        /// <summary>
        /// Builds the layout. The chart, with a new CChartsModel and RenderingEngine, fills Panel1;
        /// the property grid fills the header group's panel in Panel2; the splitter starts at 476
        /// of 781 pixels. It also wires the grid's PropertyValueChanged event to the change
        /// handler. Layout is suspended, and BeginInit called on the containers, so all settings
        /// are applied together at EndInit and ResumeLayout.
        /// </summary>
        private void InitializeComponent()
        {
            CChartsModel model1 = new CChartsModel();
            RenderingEngine engine1 = new RenderingEngine();
            this.chartControl1 = new VelvoMex.ChartControl();
            this.propertyGridConfiguration = new System.Windows.Forms.PropertyGrid();
            this.kryptonHeaderGroupChartConfiguration = new Krypton.Toolkit.KryptonHeaderGroup();
            this.buttonSpecHeaderGroupChartConfiguration = new Krypton.Toolkit.ButtonSpecHeaderGroup();
            this.mySplitContainer1 = new VelvoMex.MySplitContainer();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupChartConfiguration)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupChartConfiguration.Panel)).BeginInit();
            this.kryptonHeaderGroupChartConfiguration.Panel.SuspendLayout();
            this.kryptonHeaderGroupChartConfiguration.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mySplitContainer1)).BeginInit();
            this.mySplitContainer1.Panel1.SuspendLayout();
            this.mySplitContainer1.Panel2.SuspendLayout();
            this.mySplitContainer1.SuspendLayout();
            this.SuspendLayout();
            // 
            // chartControl1
            // 
            this.chartControl1.ChartsModel = model1;
            this.chartControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chartControl1.isPreview = false;
            this.chartControl1.Location = new System.Drawing.Point(0, 0);
            this.chartControl1.Name = "chartControl1";
            this.chartControl1.RenderingEngine = engine1;
            this.chartControl1.Size = new System.Drawing.Size(476, 493);
            this.chartControl1.TabIndex = 0;
            // 
            // propertyGridConfiguration
            // 
            this.propertyGridConfiguration.Dock = System.Windows.Forms.DockStyle.Fill;
            this.propertyGridConfiguration.Location = new System.Drawing.Point(0, 0);
            this.propertyGridConfiguration.Name = "propertyGridConfiguration";
            this.propertyGridConfiguration.Size = new System.Drawing.Size(299, 471);
            this.propertyGridConfiguration.TabIndex = 0;
            this.propertyGridConfiguration.PropertyValueChanged += new System.Windows.Forms.PropertyValueChangedEventHandler(this.propertyGridConfiguration_PropertyValueChanged);
            // 
            // kryptonHeaderGroupChartConfiguration
            // 
            this.kryptonHeaderGroupChartConfiguration.ButtonSpecs.AddRange(new Krypton.Toolkit.ButtonSpecHeaderGroup[] {
            this.buttonSpecHeaderGroupChartConfiguration});
            this.kryptonHeaderGroupChartConfiguration.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonHeaderGroupChartConfiguration.HeaderVisibleSecondary = false;
            this.kryptonHeaderGroupChartConfiguration.Location = new System.Drawing.Point(0, 0);
            this.kryptonHeaderGroupChartConfiguration.Name = "kryptonHeaderGroupChartConfiguration";
            this.kryptonHeaderGroupChartConfiguration.PaletteMode = Krypton.Toolkit.PaletteMode.Office2010Silver;
            // 
            // kryptonHeaderGroupChartConfiguration.Panel
            // 
            this.kryptonHeaderGroupChartConfiguration.Panel.Controls.Add(this.propertyGridConfiguration);
            this.kryptonHeaderGroupChartConfiguration.Size = new System.Drawing.Size(301, 493);
            this.kryptonHeaderGroupChartConfiguration.StateCommon.HeaderPrimary.Content.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.kryptonHeaderGroupChartConfiguration.StateCommon.HeaderPrimary.Content.ShortText.ImageStyle = Krypton.Toolkit.PaletteImageStyle.Inherit;
            this.kryptonHeaderGroupChartConfiguration.StateCommon.HeaderPrimary.Content.ShortText.Trim = Krypton.Toolkit.PaletteTextTrim.Inherit;
            this.kryptonHeaderGroupChartConfiguration.TabIndex = 2;
            this.kryptonHeaderGroupChartConfiguration.ValuesPrimary.Heading = "Chart Configuration";
            this.kryptonHeaderGroupChartConfiguration.ValuesPrimary.Image = null;
            // 
            // buttonSpecHeaderGroupChartConfiguration
            // 
            this.buttonSpecHeaderGroupChartConfiguration.Style = Krypton.Toolkit.PaletteButtonStyle.Inherit;
            this.buttonSpecHeaderGroupChartConfiguration.ToolTipStyle = Krypton.Toolkit.LabelStyle.ToolTip;
            this.buttonSpecHeaderGroupChartConfiguration.Type = Krypton.Toolkit.PaletteButtonSpecStyle.ArrowRight;
            this.buttonSpecHeaderGroupChartConfiguration.UniqueName = "880350CA37174C761389FAA451FB0091";
            // 
            // mySplitContainer1
            // 
            this.mySplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mySplitContainer1.Location = new System.Drawing.Point(0, 0);
            this.mySplitContainer1.Name = "mySplitContainer1";
            // 
            // mySplitContainer1.Panel1
            // 
            this.mySplitContainer1.Panel1.Controls.Add(this.chartControl1);
            // 
            // mySplitContainer1.Panel2
            // 
            this.mySplitContainer1.Panel2.Controls.Add(this.kryptonHeaderGroupChartConfiguration);
            this.mySplitContainer1.Size = new System.Drawing.Size(781, 493);
            this.mySplitContainer1.SplitterDistance = 476;
            this.mySplitContainer1.TabIndex = 3;
            // 
            // ChartAndConfigControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.mySplitContainer1);
            this.Name = "ChartAndConfigControl";
            this.Size = new System.Drawing.Size(781, 493);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupChartConfiguration.Panel)).EndInit();
            this.kryptonHeaderGroupChartConfiguration.Panel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupChartConfiguration)).EndInit();
            this.kryptonHeaderGroupChartConfiguration.ResumeLayout(false);
            this.mySplitContainer1.Panel1.ResumeLayout(false);
            this.mySplitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.mySplitContainer1)).EndInit();
            this.mySplitContainer1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
    }
}

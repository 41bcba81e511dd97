/*
 * Describes the chart settings shown in a property grid, grouped by the GlobalizedCategory names
 * Data and Statistics, Title, X Axis, Y Axis, Legend, Trendline and Chart Appearance. Each
 * property is a plain getter and setter over a field, except DisableShowFindingData, whose setter
 * also switches ShowFindingData off and passes the read-only state to PropertyHandler. Properties
 * marked Browsable(false) are hidden from the grid but can still be set in code.
 */
using System.Windows.Forms.DataVisualization.Charting;
using System.Drawing.Design;
using System.ComponentModel;

namespace VelvoMex
{
    public class ChartPropertyGrid : GlobalizedObject
    {
        /// <summary>
        /// DefaultValue(true) only tells the property grid which value counts as default for bold
        /// display and reset; it does not initialize the field, which starts false like every bool
        /// field here. RefreshProperties.All makes the grid re-query all properties after this one
        /// changes in the grid, and every bool property in the class uses YesNoConverter.
        /// </summary>
        [GlobalizedCategory("Data and Statistics")]
        [GlobalizedProperty("Show Finding Data", Description = "Toggle the visibility of the finding data points.", Identifier = "Data and Statistics.ShowFindingData")]
        [ReadOnly(false)]
        [DefaultValue(true)]
        [TypeConverter(typeof(YesNoConverter))]
        [RefreshProperties(RefreshProperties.All)]
        public bool ShowFindingData { get { return _showFindingData; } set { _showFindingData = value; } }
        bool _showFindingData;

        [GlobalizedCategory("Data and Statistics")]
        [GlobalizedProperty("Show Finding Range", Description = "Toggle the visibility of the finding low and high.", Identifier = "Data and Statistics.ShowFindingRange")]
        [ReadOnly(false)]
        [DefaultValue(true)]
        [TypeConverter(typeof(YesNoConverter))]
        [RefreshProperties(RefreshProperties.All)]
        public bool ShowFindingRange { get { return _showFindingRange; } set { _showFindingRange = value; } }
        bool _showFindingRange;

        [GlobalizedCategory("Data and Statistics")]
        [GlobalizedProperty("Show Finding Mean", Description = "Toggle the visibility of the finding mean.", Identifier = "Data and Statistics.ShowFindingMean")]
        [ReadOnly(false)]
        [DefaultValue(true)]
        [TypeConverter(typeof(YesNoConverter))]
        [RefreshProperties(RefreshProperties.All)]
        public bool ShowFindingMean { get { return _showFindingMean; } set { _showFindingMean = value; } }
        bool _showFindingMean;

        [GlobalizedCategory("Data and Statistics")]
        [GlobalizedProperty("Show Finding Median", Description = "Toggle the visibility of the finding median.", Identifier = "Data and Statistics.ShowFindingMedian")]
        [ReadOnly(false)]
        [DefaultValue(true)]
        [TypeConverter(typeof(YesNoConverter))]
        [RefreshProperties(RefreshProperties.All)]
        public bool ShowFindingMedian { get { return _showFindingMedian; } set { _showFindingMedian = value; } }
        bool _showFindingMedian;

        /// <summary>
        /// Hidden from the grid and driven by code; setting true also sets ShowFindingData to
        /// false, and the flag is handed to PropertyHandler.SetPropertyReadOnly under the name
        /// ShowFindingData.
        /// </summary>
        [GlobalizedCategory("Data and Statistics")]
        [GlobalizedProperty("Disable Show FindingData", Description = "", Identifier = "Data and Statistics.DisableShowFindingData")]
        [ReadOnly(false)]
        [Browsable(false)]
        [DefaultValue(true)]
        [TypeConverter(typeof(YesNoConverter))]
        [RefreshProperties(RefreshProperties.All)]
        public bool DisableShowFindingData
        {
            get
            {
                return _disableShowFindingData;
            }
            set
            {
                _disableShowFindingData = value;
                // Setting false does not turn ShowFindingData back on; it only passes false to
                // SetPropertyReadOnly.
                if (_disableShowFindingData)
                {
                    ShowFindingData = false;
                }
                PropertyHandler.SetPropertyReadOnly(this, "ShowFindingData", _disableShowFindingData);
            }
        }
        bool _disableShowFindingData;

        /// <summary>
        /// Unlike the four finding toggles above, this property and ShowInputUncertainty carry no
        /// DefaultValue or RefreshProperties attribute.
        /// </summary>
        [GlobalizedCategory("Data and Statistics")]
        [GlobalizedProperty("Show Input Current Value", Description = "Toggle the visibility of current value for the selected input.", Identifier = "Data and Statistics.Show Input Current Value")]
        [ReadOnly(false)]
        [TypeConverter(typeof(YesNoConverter))]
        public bool ShowInputCurrentValue { get { return _showInputCurrentValue; } set { _showInputCurrentValue = value; } }
        bool _showInputCurrentValue;

        [GlobalizedCategory("Data and Statistics")]
        [GlobalizedProperty("Show Input Uncertainty", Description = "Toggle the visibility of uncertainty values for the selected input, as defined on the Uncertainty input sheet. It is not supported when multiple trendline types are selected.", Identifier = "Data and Statistics.Show Input Uncertainty")]
        [ReadOnly(false)]
        [TypeConverter(typeof(YesNoConverter))]
        public bool ShowInputUncertainty { get { return _showInputUncertainty; } set { _showInputUncertainty = value; } }
        bool _showInputUncertainty;

        /// <summary>
        /// Name and FontSize have no converter attribute, so the grid edits them with the standard
        /// converters for a string and a long.
        /// </summary>
        [GlobalizedCategory("Title")]
        [GlobalizedProperty("Name", Description = "Define the text used for the title.", Identifier = "Title.Name")]
        public string Name { get { return _name; } set { _name = value; } }
        string _name;

        [GlobalizedCategory("Title")]
        [GlobalizedProperty("Font Size", Description = "Define the font size for the title.", Identifier = "Title.FontSize")]
        public long FontSize { get { return _fontSize; } set { _fontSize = value; } }
        long _fontSize;

        /// <summary>
        /// The four axis properties are hidden from the grid and are auto-properties, so they hold
        /// their type's default until assigned in code.
        /// </summary>
        [Browsable(false)]
        [GlobalizedCategory("X Axis")]
        [GlobalizedProperty("Value", Description = "Options for the x-axis values on the chart.", Identifier = "X Axis.Value")]
        public XAxisValue XAxisValue { get; set; }

        [Browsable(false)]
        [GlobalizedCategory("X Axis")]
        [GlobalizedProperty("Grid Lines", Description = "Options for the grid lines for the x-axis on the chart.", Identifier = "X Axis.Grid Lines")]
        public XAxisGridLines XAxisGridLines { get; set; }

        [Browsable(false)]
        [GlobalizedCategory("Y Axis")]
        [GlobalizedProperty("Value", Description = "Options for the y-axis values on the chart.", Identifier = "Y Axis.Value")]
        public YAxisValue YAxisValue { get; set; }

        [Browsable(false)]
        [GlobalizedCategory("Y Axis")]
        [GlobalizedProperty("Grid Lines", Description = "Options for the grid lines for the y-axis on the chart.", Identifier = "Y Axis.Grid Lines")]
        public YAxisGridLines YAxisGridLines { get; set; }

        [GlobalizedCategory("Legend")]
        [GlobalizedProperty("Show", Description = "Toggle the visibility of the legend.", Identifier = "Legend.Show")]
        [DefaultValue(true)]
        [TypeConverter(typeof(YesNoConverter))]
        public bool LegendShow { get { return _legendShow; } set { _legendShow = value; } }
        bool _legendShow;

        /// <summary>
        /// TrendlineTypeConverter turns the value to and from its grid text through Globals, and
        /// FlagEnumUIEditor is registered as the UITypeEditor used when the value is edited in the
        /// grid.
        /// </summary>
        [GlobalizedCategory("Trendline")]
        [GlobalizedProperty("Type", Description = "Define the trendline equation type(s), best fit to the data, that are displayed.", Identifier = "Trendline.Type")]
        [ReadOnly(false)]
        [DefaultValue(true)]
        [RefreshProperties(RefreshProperties.All)]
        [TypeConverter(typeof(TrendlineTypeConverter))]
        [Editor(typeof(FlagEnumUIEditor), typeof(UITypeEditor))]
        public TrendlineTypeEnum TrendlineTypeEnum { get { return _trendlineTypeEnum; } set { _trendlineTypeEnum = value; } }
        TrendlineTypeEnum _trendlineTypeEnum;

        /// <summary>
        /// The grid label is Show R Square while the property name is DisplayRSquare; code refers
        /// to the property name.
        /// </summary>
        [GlobalizedCategory("Trendline")]
        [GlobalizedProperty("Show R Square", Description = "Toggle the visibility of the R^2 value(s) associated with the trendline(s).", Identifier = "Trendline.Show R Square")]
        [ReadOnly(false)]
        [TypeConverter(typeof(YesNoConverter))]
        public bool DisplayRSquare { get { return _displayRSquare; } set { _displayRSquare = value; } }
        bool _displayRSquare;

        [GlobalizedCategory("Trendline")]
        [GlobalizedProperty("Show Trendline Equation", Description = "Toggle the visibility of the trendline equation(s) for the selected trendline type(s).", Identifier = "Trendline.Show Trendline Equation")]
        [ReadOnly(false)]
        [TypeConverter(typeof(YesNoConverter))]
        public bool DisplayTrendlineEquation { get { return _displayTrendlineEquation; } set { _displayTrendlineEquation = value; } }
        bool _displayTrendlineEquation;

        /// <summary>
        /// DefaultValue(ChartColorPalette.None) matches the None value CChartAppearance starts
        /// with, so an untouched palette shows as default in the grid.
        /// </summary>
        [GlobalizedCategory("Chart Appearance")]
        [GlobalizedProperty("ColorPalette", Description = "choose which color palette to use.", Identifier = "ChartAppearance.ColorPalette")]
        [DefaultValue(ChartColorPalette.None)]
        public ChartColorPalette ColorPalette { get { return _colorPalette; } set { _colorPalette = value; } }
        ChartColorPalette _colorPalette;
    }
}

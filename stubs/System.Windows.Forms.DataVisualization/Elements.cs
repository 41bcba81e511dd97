// Stand-in for System.Windows.Forms.DataVisualization.Charting (Mono's throws NotImplementedException): the chart's
// elements (areas, axes, series, points, legends, titles, annotations) with the members this suite uses.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Globalization;
using System.Linq;

namespace System.Windows.Forms.DataVisualization.Charting
{
    public enum SeriesChartType { Point, Line, Spline, StepLine, FastLine, Bar, StackedBar, StackedBar100, Column, StackedColumn, StackedColumn100, Area, StackedArea, StackedArea100, Pie, Doughnut, Radar }
    public enum MarkerStyle { None, Square, Circle, Diamond, Triangle, Cross, Star4, Star5, Star6, Star10 }
    public enum ChartColorPalette { None, Bright, Grayscale, Excel, Light, Pastel, EarthTones, SemiTransparent, Berry, Chocolate, Fire, SeaGreen, BrightPastel }
    public enum ChartDashStyle { NotSet, Dash, Solid }
    public enum GradientStyle { None, TopBottom, VerticalCenter }
    public enum ChartImageFormat { Jpeg, Png, Bmp }
    public enum ChartElementType { Nothing, PlottingArea, Axis, TickMarks, Gridlines, DataPoint }
    public enum AxisEnabled { Auto, True }
    public enum GridTickTypes { None, TickMark, Gridline, All }
    public enum PointSortOrder { Ascending, Descending }
    public enum LegendImageStyle { Rectangle, Line, Marker }

    /// <summary>Named custom properties of a series or point, such as "PointWidth".</summary>
    public abstract class DataPointCustomProperties : ChartNamedElement
    {
        private readonly Dictionary<string, string> _properties = new Dictionary<string, string>();
        public string this[string name] { get { string v; return _properties.TryGetValue(name, out v) ? v : null; } set { _properties[name] = value; } }
    }

    /// <summary>An element found by its name in a collection.</summary>
    public abstract class ChartNamedElement
    {
        public string Name { get; set; }
        public object Tag { get; set; }
        public override string ToString() { return Name; }
    }

    public class ChartNamedElementCollection<T> : Collection<T> where T : ChartNamedElement
    {
        private readonly string _prefix;
        public ChartNamedElementCollection(string prefix) { _prefix = prefix; }

        public T this[string name]
        {
            get
            {
                T item = FindByName(name);
                if (item == null) throw new ArgumentException("No element named '" + name + "'.");
                return item;
            }
        }

        public T FindByName(string name) { return this.FirstOrDefault(e => e.Name == name); }
        public int IndexOf(string name) { return this.ToList().FindIndex(e => e.Name == name); }

        /// <summary>An unnamed element gets the next free name: Series1, ChartArea1...</summary>
        protected override void InsertItem(int index, T item)
        {
            if (string.IsNullOrEmpty(item.Name))
            {
                int n = 1;
                while (FindByName(_prefix + n) != null) n++;
                item.Name = _prefix + n;
            }
            base.InsertItem(index, item);
        }
    }

    public class SeriesCollection : ChartNamedElementCollection<Series>
    {
        private readonly Chart _chart;
        public SeriesCollection(Chart chart) : base("Series") { _chart = chart; }

        /// <summary>A series added with no chart area goes into the chart's first one.</summary>
        protected override void InsertItem(int index, Series item)
        {
            if (string.IsNullOrEmpty(item.ChartArea) && _chart.ChartAreas.Count > 0) item.ChartArea = _chart.ChartAreas[0].Name;
            base.InsertItem(index, item);
            _chart.Invalidate(); // a changed chart is drawn again
        }
    }

    public class ChartAreaCollection : ChartNamedElementCollection<ChartArea>
    {
        private readonly Chart _chart;
        public ChartAreaCollection(Chart chart) : base("ChartArea") { _chart = chart; }
        protected override void InsertItem(int index, ChartArea item) { item.Chart = _chart; base.InsertItem(index, item); }
        public ChartArea Add(string name) { ChartArea a = new ChartArea(name); Add(a); return a; }
    }

    public class LegendCollection : ChartNamedElementCollection<Legend>
    {
        public LegendCollection() : base("Legend") { }
    }

    public class TitleCollection : ChartNamedElementCollection<Title>
    {
        public TitleCollection() : base("Title") { }
    }

    public class AnnotationCollection : ChartNamedElementCollection<Annotation>
    {
        public AnnotationCollection() : base("Annotation") { }
    }

    /// <summary>
    /// A rectangle in percent of its container. Auto lets the chart lay the element out; the values read then are
    /// those of the last layout.
    /// </summary>
    public class ElementPosition
    {
        private float _x, _y, _width, _height;
        private RectangleF _laidOut;
        public ElementPosition() { Auto = true; }
        public bool Auto { get; set; }
        public float X { get { return Auto ? _laidOut.X : _x; } set { _x = value; Auto = false; } }
        public float Y { get { return Auto ? _laidOut.Y : _y; } set { _y = value; Auto = false; } }
        public float Width { get { return Auto ? _laidOut.Width : _width; } set { _width = value; Auto = false; } }
        public float Height { get { return Auto ? _laidOut.Height : _height; } set { _height = value; Auto = false; } }

        internal RectangleF Resolve(RectangleF container)
        {
            return new RectangleF(container.X + container.Width * _x / 100f, container.Y + container.Height * _y / 100f, container.Width * _width / 100f, container.Height * _height / 100f);
        }

        /// <summary>Keeps where the chart put the element, in percent of the container.</summary>
        internal void LaidOut(RectangleF element, RectangleF container)
        {
            if (container.Width <= 0 || container.Height <= 0) return;
            _laidOut = new RectangleF((element.X - container.X) * 100f / container.Width, (element.Y - container.Y) * 100f / container.Height, element.Width * 100f / container.Width, element.Height * 100f / container.Height);
        }
    }

    public class DataPoint : DataPointCustomProperties
    {
        public DataPoint() { YValues = new double[] { 0 }; Color = Color.Empty; MarkerStyle = MarkerStyle.None; }
        public DataPoint(double xValue, double yValue) : this() { XValue = xValue; YValues = new[] { yValue }; }
        public DataPoint(double xValue, string yValues) : this()
        {
            XValue = xValue;
            YValues = yValues.Split(',').Select(v => double.Parse(v, CultureInfo.CurrentCulture)).ToArray();
        }

        public double XValue { get; set; }
        public double[] YValues { get; set; }
        public Color Color { get; set; }
        public Color BorderColor { get; set; }
        public int BorderWidth { get; set; }
        public int MarkerSize { get; set; }
        public MarkerStyle MarkerStyle { get; set; }
        public Color MarkerColor { get; set; }
        public Color BackSecondaryColor { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public string ToolTip { get; set; }
        public string AxisLabel { get; set; }

        internal double Y { get { return YValues != null && YValues.Length > 0 ? YValues[0] : 0; } }
    }

    public class DataPointCollection : Collection<DataPoint>
    {
        /// <summary>Adds a point; an X that is not a number (a category) is kept as the axis label.</summary>
        public int AddXY(object xValue, params object[] yValues)
        {
            DataPoint p = new DataPoint();
            double x;
            if (xValue is string && !double.TryParse((string)xValue, NumberStyles.Any, CultureInfo.CurrentCulture, out x))
            {
                p.AxisLabel = (string)xValue;
                p.XValue = Count + 1;
            }
            else
            {
                p.XValue = xValue is DateTime ? ((DateTime)xValue).ToOADate() : Convert.ToDouble(xValue, CultureInfo.CurrentCulture);
            }
            p.YValues = yValues.Select(v => v is DateTime ? ((DateTime)v).ToOADate() : Convert.ToDouble(v, CultureInfo.CurrentCulture)).ToArray();
            Add(p);
            return Count - 1;
        }

        /// <summary>Replaces the points with one point per pair of the X and first Y sequences.</summary>
        public void DataBindXY(IEnumerable xValues, params IEnumerable[] yValues)
        {
            Clear();
            List<object> xs = xValues.Cast<object>().ToList();
            List<List<object>> ys = yValues.Select(y => y.Cast<object>().ToList()).ToList();
            for (int i = 0; i < xs.Count; i++)
            {
                AddXY(xs[i], ys.Select(y => i < y.Count ? y[i] : (object)0.0).ToArray());
            }
        }

        public DataPoint FindMaxByValue(string valueName) { return this.OrderByDescending(p => ValueOf(p, valueName)).FirstOrDefault(); }

        /// <summary>"X", "Y" or "Y1" (the first Y), "Y2" (the second)...</summary>
        internal static double ValueOf(DataPoint p, string valueName)
        {
            if (valueName == "X") return p.XValue;
            int index = valueName == "Y" ? 0 : int.Parse(valueName.Substring(1), CultureInfo.InvariantCulture) - 1;
            return index < p.YValues.Length ? p.YValues[index] : 0;
        }
    }

    public class Series : DataPointCustomProperties
    {
        public Series()
        {
            Points = new DataPointCollection();
            ChartType = SeriesChartType.Column;
            Enabled = true;
            IsVisibleInLegend = true;
            MarkerSize = 5;
            BorderWidth = 1;
            Color = Color.Empty;
            ChartArea = "";
            Legend = "";
        }

        public Series(string name) : this() { Name = name; }

        public DataPointCollection Points { get; private set; }
        public SeriesChartType ChartType { get; set; }
        public string ChartArea { get; set; }
        public string Legend { get; set; }
        public string LegendText { get; set; }
        public bool IsVisibleInLegend { get; set; }
        public bool Enabled { get; set; }
        public Color Color { get; set; }
        public Color BorderColor { get; set; }
        public int BorderWidth { get; set; }
        public ChartDashStyle BorderDashStyle { get; set; }
        public int MarkerSize { get; set; }
        public MarkerStyle MarkerStyle { get; set; }
        public Color MarkerColor { get; set; }
        public Color BackSecondaryColor { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public string ToolTip { get; set; }
        public void Sort(PointSortOrder order, string sortBy)
        {
            List<DataPoint> sorted = order == PointSortOrder.Ascending
                ? Points.OrderBy(p => DataPointCollection.ValueOf(p, sortBy)).ToList()
                : Points.OrderByDescending(p => DataPointCollection.ValueOf(p, sortBy)).ToList();
            Points.Clear();
            foreach (DataPoint p in sorted) Points.Add(p);
        }
    }

    public class LabelStyle
    {
        public LabelStyle() { Enabled = true; Font = new Font("Microsoft Sans Serif", 8f); Format = ""; }
        public bool Enabled { get; set; }
        public string Format { get; set; }
        public Font Font { get; set; }
    }

    public class Grid
    {
        public Grid(bool enabled) { Enabled = enabled; LineWidth = 1; Interval = double.NaN; }
        public bool Enabled { get; set; }
        public int LineWidth { get; set; }
        public double Interval { get; set; }
    }

    public class TickMark : Grid
    {
        public TickMark(bool enabled) : base(enabled) { }
    }

    public class CustomLabel : ChartNamedElement
    {
        internal double FromPosition, ToPosition;
        internal string Text;
        public GridTickTypes GridTicks { get; set; }
    }

    public class CustomLabelsCollection : Collection<CustomLabel>
    {
        public CustomLabel Add(double fromPosition, double toPosition, string text)
        {
            CustomLabel label = new CustomLabel { FromPosition = fromPosition, ToPosition = toPosition, Text = text };
            Add(label);
            return label;
        }
    }

    /// <summary>The part of an axis shown; each Zoom is undone by one ZoomReset.</summary>
    public class AxisScaleView
    {
        private readonly Stack<double[]> _history = new Stack<double[]>();
        internal double ViewMinimum = double.NaN, ViewMaximum = double.NaN;
        public AxisScaleView() { Zoomable = true; }
        public bool Zoomable { get; set; }
        public bool IsZoomed { get { return _history.Count > 0; } }

        public void Zoom(double viewStart, double viewEnd)
        {
            _history.Push(new[] { ViewMinimum, ViewMaximum });
            ViewMinimum = Math.Min(viewStart, viewEnd);
            ViewMaximum = Math.Max(viewStart, viewEnd);
        }

        public void ZoomReset()
        {
            if (_history.Count == 0) return;
            double[] view = _history.Pop();
            ViewMinimum = view[0];
            ViewMaximum = view[1];
        }
    }

    public class Axis : ChartNamedElement
    {
        private double _minimum = double.NaN, _maximum = double.NaN;
        internal double ActualMinimum = double.NaN, ActualMaximum = double.NaN, ActualInterval = double.NaN;
        internal float PixelStart, PixelEnd;
        internal bool Vertical;
        internal List<KeyValuePair<double, string>> CategoryLabels;

        internal Axis(string name, bool vertical)
        {
            Name = name;
            Vertical = vertical;
            Title = "";
            TitleFont = new Font("Microsoft Sans Serif", 8f);
            LabelStyle = new LabelStyle();
            MajorGrid = new Grid(true);
            MinorGrid = new Grid(false);
            MajorTickMark = new TickMark(true);
            MinorTickMark = new TickMark(false);
            CustomLabels = new CustomLabelsCollection();
            ScaleView = new AxisScaleView();
            IsMarginVisible = true;
            IsStartedFromZero = true;
            Interval = double.NaN;
            LineWidth = 1;
            Enabled = AxisEnabled.Auto;
        }

        /// <summary>The set minimum; once the scale is worked out, the minimum in use when none is set.</summary>
        public double Minimum { get { return double.IsNaN(_minimum) ? ActualMinimum : _minimum; } set { _minimum = value; } }
        public double Maximum { get { return double.IsNaN(_maximum) ? ActualMaximum : _maximum; } set { _maximum = value; } }
        public double Interval { get; set; }
        public string Title { get; set; }
        public Font TitleFont { get; set; }
        public LabelStyle LabelStyle { get; set; }
        public Grid MajorGrid { get; set; }
        public Grid MinorGrid { get; set; }
        public TickMark MajorTickMark { get; set; }
        public TickMark MinorTickMark { get; set; }
        public CustomLabelsCollection CustomLabels { get; private set; }
        public AxisScaleView ScaleView { get; private set; }
        public bool IsMarginVisible { get; set; }
        public bool IsStartedFromZero { get; set; }
        public AxisEnabled Enabled { get; set; }
        public int LineWidth { get; set; }

        internal double SetMinimum { get { return _minimum; } }
        internal double SetMaximum { get { return _maximum; } }
        internal double ViewMin { get { return ScaleView.IsZoomed ? ScaleView.ViewMinimum : ActualMinimum; } }
        internal double ViewMax { get { return ScaleView.IsZoomed ? ScaleView.ViewMaximum : ActualMaximum; } }

        /// <summary>The pixel, relative to the chart, at which a value of this axis is drawn.</summary>
        internal double ValueToPixelPosition(double axisValue)
        {
            double span = ViewMax - ViewMin;
            if (span == 0 || double.IsNaN(span)) return PixelStart;
            return PixelStart + (axisValue - ViewMin) / span * (PixelEnd - PixelStart);
        }

        public double PixelPositionToValue(double position)
        {
            if (PixelEnd == PixelStart) return ViewMin;
            return ViewMin + (position - PixelStart) / (PixelEnd - PixelStart) * (ViewMax - ViewMin);
        }

        internal string FormatValue(double value)
        {
            string format = LabelStyle.Format;
            if (string.IsNullOrEmpty(format)) return Math.Round(value, 10).ToString(CultureInfo.CurrentCulture);
            return Formats.Apply(format, value);
        }
    }

    internal static class Formats
    {
        /// <summary>A .NET number format, or text holding "{format}" parts, each replaced by the formatted value.</summary>
        internal static string Apply(string format, double value)
        {
            if (format.IndexOf('{') < 0) return value.ToString(format, CultureInfo.CurrentCulture);
            return Text.RegularExpressions.Regex.Replace(format, @"\{([^}]*)\}", m => value.ToString(m.Groups[1].Value, CultureInfo.CurrentCulture));
        }
    }

    public class Area3DStyle
    {
        public bool Enable3D { get; set; }
        public bool IsClustered { get; set; }
        public int Inclination { get; set; }
        public int Rotation { get; set; }
        public bool IsRightAngleAxes { get; set; }
        public int PointDepth { get; set; }
        public int PointGapDepth { get; set; }
        public int WallWidth { get; set; }
    }

    /// <summary>A cursor line and selection of an axis; a drag over the plot zooms when selection is enabled.</summary>
    public class Cursor
    {
        internal ChartArea Area;
        internal bool IsX;
        public Cursor() { Position = double.NaN; LineColor = Color.Red; }
        public bool IsUserSelectionEnabled { get; set; }
        public Color LineColor { get; set; }
        public double Position { get; set; }

        public void SetCursorPixelPosition(PointF point, bool roundToBoundary)
        {
            Axis axis = IsX ? Area.AxisX : Area.AxisY;
            Position = axis.PixelPositionToValue(IsX ? point.X : point.Y);
            if (roundToBoundary) Position = Math.Max(axis.ViewMin, Math.Min(axis.ViewMax, Position));
        }
    }

    public class ChartArea : ChartNamedElement
    {
        public ChartArea() : this("") { }
        public ChartArea(string name)
        {
            Name = name;
            AxisX = new Axis("X axis", false);
            AxisY = new Axis("Y axis", true);
            AxisY2 = new Axis("Secondary Y axis", true);
            AxisX.IsStartedFromZero = false;
            Position = new ElementPosition();
            InnerPlotPosition = new ElementPosition();
            Area3DStyle = new Area3DStyle();
            CursorX = new Cursor { Area = this, IsX = true };
            CursorY = new Cursor { Area = this, IsX = false };
        }

        internal Chart Chart;
        internal RectangleF PlotRectangle;

        public Axis AxisX { get; private set; }
        public Axis AxisY { get; private set; }
        public Axis AxisY2 { get; private set; }
        public ElementPosition Position { get; set; }
        public ElementPosition InnerPlotPosition { get; set; }
        public Area3DStyle Area3DStyle { get; private set; }
        public Cursor CursorX { get; private set; }
        public Cursor CursorY { get; private set; }
        public Color BackColor { get; set; }
        public int BorderWidth { get; set; }

        /// <summary>Works out the axes' minimum, maximum and interval from the series drawn in this area.</summary>
        public void RecalculateAxesScale()
        {
            if (Chart != null) AxisScale.Recalculate(this, Chart.SeriesOf(this));
        }
    }

    public class Title : ChartNamedElement
    {
        public Title() { Text = ""; Font = new Font("Microsoft Sans Serif", 8f); }
        public string Text { get; set; }
        public Font Font { get; set; }
    }

    public class LegendItem : ChartNamedElement
    {
        public LegendItem() { ImageStyle = LegendImageStyle.Rectangle; MarkerStyle = MarkerStyle.None; }
        public Color Color { get; set; }
        public LegendImageStyle ImageStyle { get; set; }
        public MarkerStyle MarkerStyle { get; set; }
        public int ShadowOffset { get; set; }
        internal int MarkerSize, BorderWidth;
    }

    public class Legend : ChartNamedElement
    {
        public Legend()
        {
            Enabled = true;
            Position = new ElementPosition();
            CustomItems = new Collection<LegendItem>();
            BackColor = Color.Empty;
            BorderColor = Color.Empty;
            BorderWidth = 1;
        }
        public bool Enabled { get; set; }
        public ElementPosition Position { get; set; }
        public Collection<LegendItem> CustomItems { get; private set; }
        public Color BackColor { get; set; }
        public Color BorderColor { get; set; }
        public int BorderWidth { get; set; }
        public ChartDashStyle BorderDashStyle { get; set; }
    }

    /// <summary>Text placed at X/Y (percent of the chart), at AnchorX/AnchorY (axis values) or beside AnchorDataPoint.</summary>
    public abstract class Annotation : ChartNamedElement
    {
        protected Annotation()
        {
            AnchorX = AnchorY = double.NaN;
            Visible = true;
            BackColor = Color.Empty;
            AnchorAlignment = ContentAlignment.BottomCenter;
        }
        public double AnchorX { get; set; }
        public double AnchorY { get; set; }
        public DataPoint AnchorDataPoint { get; set; }
        public ContentAlignment AnchorAlignment { get; set; }
        public bool AllowMoving { get; set; }
        public bool Visible { get; set; }
        public Color BackColor { get; set; }
        public string Text { get; set; }
    }

    public class RectangleAnnotation : Annotation { }
    public class CalloutAnnotation : Annotation { }

    public class HitTestResult
    {
        public HitTestResult() { ChartElementType = ChartElementType.Nothing; PointIndex = -1; }
        public ChartElementType ChartElementType { get; set; }
        public Series Series { get; set; }
        public int PointIndex { get; set; }
    }

    public class ToolTipEventArgs : EventArgs
    {
        public ToolTipEventArgs(int x, int y, string text, HitTestResult result) { X = x; Y = y; Text = text; HitTestResult = result; }
        public int X { get; private set; }
        public int Y { get; private set; }
        public string Text { get; set; }
        public HitTestResult HitTestResult { get; private set; }
    }

    public class ChartPaintEventArgs : EventArgs
    {
        public ChartPaintEventArgs(object chartElement) { ChartElement = chartElement; }
        public object ChartElement { get; private set; }
    }
}

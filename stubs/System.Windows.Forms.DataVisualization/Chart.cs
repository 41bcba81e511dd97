// Stand-in for System.Windows.Forms.DataVisualization.Charting.Chart (Mono's throws NotImplementedException): a
// WinForms control that lays out titles, legend and chart areas, draws axes, grids and series with System.Drawing,
// hit-tests what it drew, shows tool tips, zooms on a dragged selection, prints and saves the image.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace System.Windows.Forms.DataVisualization.Charting
{
    public class Chart : Control, ISupportInitialize
    {
        private class Hit
        {
            public RectangleF Bounds;
            public GraphicsPath Path;
            public HitTestResult Result;
        }

        private readonly List<Hit> _hits = new List<Hit>();
        private ToolTip _toolTip;
        private string _toolTipText;
        private Point? _dragStart;
        private Point _dragEnd;
        private ChartArea _dragArea;

        public Chart()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
            Series = new SeriesCollection(this);
            ChartAreas = new ChartAreaCollection(this);
            Legends = new LegendCollection();
            Titles = new TitleCollection();
            Annotations = new AnnotationCollection();
            Printing = new PrintingManager(this);
            Palette = ChartColorPalette.BrightPastel;
            BackColor = Color.White;
            BorderColor = Color.Empty;
            Size = new Size(300, 300);
        }

        public SeriesCollection Series { get; private set; }
        public ChartAreaCollection ChartAreas { get; private set; }
        public LegendCollection Legends { get; private set; }
        public TitleCollection Titles { get; private set; }
        public AnnotationCollection Annotations { get; private set; }
        public PrintingManager Printing { get; private set; }
        public ChartColorPalette Palette { get; set; }
        public Color BorderColor { get; set; }
        public ChartDashStyle BorderDashStyle { get; set; }
        public GradientStyle BackGradientStyle { get; set; }

        public event EventHandler<ToolTipEventArgs> GetToolTipText;
        public event EventHandler<ChartPaintEventArgs> PostPaint;

        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>Gives each series (each point of a pie) without a colour the colour of the palette at its place.</summary>
        public void ApplyPaletteColors()
        {
            for (int i = 0; i < Series.Count; i++)
            {
                Series s = Series[i];
                if (s.Color.IsEmpty) s.Color = Palettes.At(Palette, i);
                if (IsPie(s.ChartType))
                {
                    for (int j = 0; j < s.Points.Count; j++)
                    {
                        if (s.Points[j].Color.IsEmpty) s.Points[j].Color = Palettes.At(Palette, j);
                    }
                }
            }
        }

        public void SaveImage(string imageFileName, ChartImageFormat format)
        {
            using (Bitmap bitmap = RenderBitmap()) bitmap.Save(imageFileName, ToImageFormat(format));
        }

        public void SaveImage(Stream imageStream, ChartImageFormat format)
        {
            using (Bitmap bitmap = RenderBitmap()) bitmap.Save(imageStream, ToImageFormat(format));
        }

        public HitTestResult HitTest(int x, int y) { return Find(x, y, null); }
        public HitTestResult HitTest(int x, int y, ChartElementType requestedElement) { return Find(x, y, requestedElement); }

        /// <summary>The topmost element drawn at (x, y), of the requested type if one is given; the chart is drawn first if it never was.</summary>
        private HitTestResult Find(int x, int y, ChartElementType? requested)
        {
            if (_hits.Count == 0) RenderBitmap().Dispose();
            for (int i = _hits.Count - 1; i >= 0; i--)
            {
                Hit hit = _hits[i];
                if ((requested == null || hit.Result.ChartElementType == requested) && (hit.Path != null ? hit.Path.IsVisible(x, y) : hit.Bounds.Contains(x, y))) return hit.Result;
            }
            return new HitTestResult();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Draw(e.Graphics, ClientRectangle);
        }

        internal Bitmap RenderBitmap()
        {
            Bitmap bitmap = new Bitmap(Math.Max(1, Width), Math.Max(1, Height));
            using (Graphics g = Graphics.FromImage(bitmap)) Draw(g, new Rectangle(0, 0, bitmap.Width, bitmap.Height));
            return bitmap;
        }

        private static ImageFormat ToImageFormat(ChartImageFormat format)
        {
            switch (format)
            {
                case ChartImageFormat.Jpeg: return ImageFormat.Jpeg;
                case ChartImageFormat.Bmp: return ImageFormat.Bmp;
                default: return ImageFormat.Png;
            }
        }

        internal static bool IsPie(SeriesChartType t) { return t == SeriesChartType.Pie || t == SeriesChartType.Doughnut; }
        internal static bool IsBar(SeriesChartType t) { return t == SeriesChartType.Bar || t == SeriesChartType.StackedBar || t == SeriesChartType.StackedBar100; }
        internal static bool IsColumn(SeriesChartType t) { return IsBar(t) || t == SeriesChartType.Column || t == SeriesChartType.StackedColumn || t == SeriesChartType.StackedColumn100; }
        internal static bool IsArea(SeriesChartType t) { return t == SeriesChartType.Area || t == SeriesChartType.StackedArea || t == SeriesChartType.StackedArea100; }
        internal static bool IsStacked(SeriesChartType t) { return t.ToString().StartsWith("Stacked", StringComparison.Ordinal); }
        internal static bool Is100(SeriesChartType t) { return t.ToString().EndsWith("100", StringComparison.Ordinal); }

        /// <summary>The enabled series drawn in an area: those naming it, and those naming no area that exists, in the first.</summary>
        internal List<Series> SeriesOf(ChartArea area)
        {
            return Series.Where(s => s.Enabled && (s.ChartArea == area.Name || (ChartAreas.FindByName(s.ChartArea) == null && ChartAreas.IndexOf(area) == 0))).ToList();
        }

        private Color ColorOf(Series s, int seriesIndex)
        {
            return s.Color.IsEmpty ? Palettes.At(Palette, seriesIndex) : s.Color;
        }

        private void Draw(Graphics g, Rectangle bounds)
        {
            _hits.Clear();
            g.SmoothingMode = SmoothingMode.AntiAlias;
            using (Brush back = new SolidBrush(BackColor)) g.FillRectangle(back, bounds);
            RectangleF rest = new RectangleF(bounds.X + 4, bounds.Y + 4, bounds.Width - 8, bounds.Height - 8);

            foreach (Title title in Titles.Where(t => !string.IsNullOrEmpty(t.Text)))
            {
                SizeF size = g.MeasureString(title.Text, title.Font, (int)rest.Width);
                RectangleF r = new RectangleF(rest.X, rest.Y, rest.Width, size.Height);
                using (StringFormat format = new StringFormat { Alignment = StringAlignment.Center }) g.DrawString(title.Text, title.Font, Brushes.Black, r, format);
                rest.Y += size.Height + 4;
                rest.Height -= size.Height + 4;
            }

            foreach (Legend legend in Legends.Where(l => l.Enabled)) rest = DrawLegend(g, legend, rest, bounds);

            List<ChartArea> areas = ChartAreas.ToList();
            for (int i = 0; i < areas.Count; i++)
            {
                ChartArea area = areas[i];
                area.Chart = this;
                RectangleF r = area.Position.Auto ? new RectangleF(rest.X, rest.Y + rest.Height * i / areas.Count, rest.Width, rest.Height / areas.Count) : area.Position.Resolve(bounds);
                area.Position.LaidOut(r, bounds);
                DrawArea(g, area, r);
            }

            foreach (Annotation annotation in Annotations.Where(a => a.Visible)) DrawAnnotation(g, annotation, bounds);

            if (BorderColor != Color.Empty && BorderColor.A > 0)
            {
                using (Pen pen = MakePen(BorderColor, 1, BorderDashStyle)) g.DrawRectangle(pen, bounds.X, bounds.Y, bounds.Width - 1, bounds.Height - 1);
            }

            if (PostPaint != null)
            {
                PostPaint(this, new ChartPaintEventArgs(this));
                foreach (ChartArea area in areas) PostPaint(this, new ChartPaintEventArgs(area));
            }
        }

        private void Add(RectangleF bounds, HitTestResult result) { _hits.Add(new Hit { Bounds = bounds, Result = result }); }

        private List<KeyValuePair<LegendItem, string>> LegendItems(Legend legend)
        {
            List<KeyValuePair<LegendItem, string>> items = new List<KeyValuePair<LegendItem, string>>();
            bool first = Legends.IndexOf(legend) == 0;
            for (int i = 0; i < Series.Count; i++)
            {
                Series s = Series[i];
                if (!s.Enabled || !s.IsVisibleInLegend || !(s.Legend == legend.Name || (first && Legends.FindByName(s.Legend) == null))) continue;
                if (IsPie(s.ChartType))
                {
                    for (int j = 0; j < s.Points.Count; j++)
                    {
                        DataPoint p = s.Points[j];
                        string text = p.AxisLabel ?? p.XValue.ToString(CultureInfo.CurrentCulture);
                        items.Add(new KeyValuePair<LegendItem, string>(new LegendItem { Color = p.Color.IsEmpty ? Palettes.At(Palette, j) : p.Color }, text));
                    }
                    continue;
                }
                LegendImageStyle style = IsColumn(s.ChartType) || IsArea(s.ChartType) ? LegendImageStyle.Rectangle : s.ChartType == SeriesChartType.Point ? LegendImageStyle.Marker : LegendImageStyle.Line;
                items.Add(new KeyValuePair<LegendItem, string>(new LegendItem { Name = s.Name, Color = ColorOf(s, i), ImageStyle = style, MarkerStyle = s.MarkerStyle == MarkerStyle.None && style == LegendImageStyle.Marker ? MarkerStyle.Circle : s.MarkerStyle, MarkerSize = s.MarkerSize, BorderWidth = s.BorderWidth }, string.IsNullOrEmpty(s.LegendText) ? s.Name : s.LegendText));
            }
            foreach (LegendItem item in legend.CustomItems) items.Add(new KeyValuePair<LegendItem, string>(item, item.Name));
            return items;
        }

        private static readonly Font LegendFont = new Font("Microsoft Sans Serif", 8f);

        /// <summary>Draws the legend's items at the right of the free space and returns the space left.</summary>
        private RectangleF DrawLegend(Graphics g, Legend legend, RectangleF rest, Rectangle bounds)
        {
            List<KeyValuePair<LegendItem, string>> items = LegendItems(legend);
            if (items.Count == 0) return rest;
            float rowHeight = LegendFont.GetHeight(g) + 4;
            float textWidth = items.Max(i => g.MeasureString(i.Value ?? "", LegendFont).Width);
            float width = Math.Min(rest.Width / 2, textWidth + 34);
            RectangleF r = new RectangleF(rest.Right - width, rest.Y, width, Math.Min(rest.Height, rowHeight * items.Count + 6));
            rest.Width -= width + 4;
            legend.Position.LaidOut(r, bounds);
            if (!legend.BackColor.IsEmpty) using (Brush b = new SolidBrush(legend.BackColor)) g.FillRectangle(b, r);
            if (!legend.BorderColor.IsEmpty) using (Pen p = MakePen(legend.BorderColor, legend.BorderWidth, legend.BorderDashStyle)) g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height);

            float x = r.X + 3, y = r.Y + 3;
            foreach (KeyValuePair<LegendItem, string> entry in items)
            {
                RectangleF swatch = new RectangleF(x, y + 2, 20, rowHeight - 6);
                LegendItem item = entry.Key;
                if (item.ImageStyle == LegendImageStyle.Rectangle)
                {
                    using (Brush b = new SolidBrush(item.Color)) g.FillRectangle(b, swatch);
                }
                else
                {
                    if (item.ImageStyle == LegendImageStyle.Line)
                    {
                        using (Pen p = new Pen(item.Color, Math.Max(1, item.BorderWidth))) g.DrawLine(p, swatch.Left, swatch.Top + swatch.Height / 2, swatch.Right, swatch.Top + swatch.Height / 2);
                    }
                    DrawMarker(g, item.MarkerStyle, new PointF(swatch.X + 10, swatch.Y + swatch.Height / 2), Math.Max(5, item.MarkerSize), item.Color);
                }
                g.DrawString(entry.Value ?? "", LegendFont, Brushes.Black, x + 24, y);
                y += rowHeight;
                if (y + rowHeight > r.Bottom) break;
            }
            return rest;
        }

        private void DrawArea(Graphics g, ChartArea area, RectangleF r)
        {
            List<Series> series = SeriesOf(area);
            Axis categoryAxis = area.AxisX, valueAxis = area.AxisY;
            if (!area.BackColor.IsEmpty) using (Brush b = new SolidBrush(area.BackColor)) g.FillRectangle(b, r);
            if (series.Count > 0 && series.All(s => IsPie(s.ChartType)))
            {
                DrawPie(g, area, series[0], r);
                return;
            }

            AxisScale.Recalculate(area, series);
            categoryAxis.CategoryLabels = series.SelectMany(o => AxisScale.XValues(o).Select((x, i) => new KeyValuePair<double, string>(x, o.Points[i].AxisLabel)))
                .Where(l => !string.IsNullOrEmpty(l.Value)).GroupBy(l => l.Key).Select(l => l.First()).ToList();
            bool swap = series.Any(s => IsBar(s.ChartType));
            categoryAxis.Vertical = swap;
            valueAxis.Vertical = !swap;

            Font labelFont = area.AxisY.LabelStyle.Font;
            float labelHeight = labelFont.GetHeight(g);
            RectangleF plot;
            if (!area.InnerPlotPosition.Auto) plot = area.InnerPlotPosition.Resolve(r);
            else
            {
                Axis left = swap ? categoryAxis : valueAxis, bottom = swap ? valueAxis : categoryAxis;
                float leftWidth = 8 + (left.LabelStyle.Enabled ? TickLabels(left).Select(t => g.MeasureString(t.Value, left.LabelStyle.Font).Width).DefaultIfEmpty(0).Max() : 0) + (string.IsNullOrEmpty(left.Title) ? 0 : left.TitleFont.GetHeight(g) + 4);
                float bottomHeight = 8 + (bottom.LabelStyle.Enabled ? labelHeight : 0) + (string.IsNullOrEmpty(bottom.Title) ? 0 : bottom.TitleFont.GetHeight(g) + 4);
                plot = new RectangleF(r.X + leftWidth, r.Y + labelHeight / 2 + 4, Math.Max(10, r.Width - leftWidth - 12), Math.Max(10, r.Height - bottomHeight - labelHeight / 2 - 4));
            }
            area.PlotRectangle = plot;
            area.InnerPlotPosition.LaidOut(plot, r);
            SetPixels(categoryAxis, plot);
            SetPixels(valueAxis, plot);
            Add(plot, new HitTestResult { ChartElementType = ChartElementType.PlottingArea });

            foreach (Axis axis in new[] { categoryAxis, valueAxis }) DrawAxis(g, area, axis, plot);

            Region clip = g.Clip;
            g.SetClip(RectangleF.Inflate(plot, 1, 1));
            Dictionary<double, double> positive = new Dictionary<double, double>(), negative = new Dictionary<double, double>();
            List<Series> columns = series.Where(s => IsColumn(s.ChartType) && !IsStacked(s.ChartType)).ToList();
            foreach (Series s in series)
            {
                int index = Series.IndexOf(s);
                Color color = ColorOf(s, index);
                if (IsColumn(s.ChartType)) DrawColumns(g, area, s, color, swap, IsStacked(s.ChartType) ? 1 : columns.Count, IsStacked(s.ChartType) ? 0 : columns.IndexOf(s), positive, negative);
                else if (IsArea(s.ChartType)) DrawAreaSeries(g, area, s, color, positive);
                else DrawLines(g, area, s, color);
            }
            g.Clip = clip;

            if (_dragStart.HasValue && _dragArea == area)
            {
                RectangleF sel = RectangleF.FromLTRB(Math.Min(_dragStart.Value.X, _dragEnd.X), Math.Min(_dragStart.Value.Y, _dragEnd.Y), Math.Max(_dragStart.Value.X, _dragEnd.X), Math.Max(_dragStart.Value.Y, _dragEnd.Y));
                if (!area.CursorX.IsUserSelectionEnabled) sel = new RectangleF(plot.X, sel.Y, plot.Width, sel.Height);
                if (!area.CursorY.IsUserSelectionEnabled) sel = new RectangleF(sel.X, plot.Y, sel.Width, plot.Height);
                using (Brush b = new SolidBrush(Color.FromArgb(96, Color.LightGray))) g.FillRectangle(b, RectangleF.Intersect(sel, plot));
            }
            foreach (Cursor cursor in new[] { area.CursorX, area.CursorY })
            {
                if (double.IsNaN(cursor.Position)) continue;
                Axis axis = cursor == area.CursorX ? area.AxisX : area.AxisY;
                float p = (float)axis.ValueToPixelPosition(cursor.Position);
                using (Pen pen = new Pen(cursor.LineColor))
                {
                    if (axis.Vertical) g.DrawLine(pen, plot.Left, p, plot.Right, p);
                    else g.DrawLine(pen, p, plot.Top, p, plot.Bottom);
                }
            }
        }

        private static void SetPixels(Axis axis, RectangleF plot)
        {
            if (axis.Vertical) { axis.PixelStart = plot.Bottom; axis.PixelEnd = plot.Top; }
            else { axis.PixelStart = plot.Left; axis.PixelEnd = plot.Right; }
        }

        /// <summary>The labels of an axis: its custom labels, else one per interval from the minimum.</summary>
        private static List<KeyValuePair<double, string>> TickLabels(Axis axis)
        {
            List<KeyValuePair<double, string>> labels = new List<KeyValuePair<double, string>>();
            if (axis.CustomLabels.Count > 0)
            {
                foreach (CustomLabel label in axis.CustomLabels) labels.Add(new KeyValuePair<double, string>((label.FromPosition + label.ToPosition) / 2, label.Text ?? ""));
                return labels;
            }
            if (axis.CategoryLabels != null && axis.CategoryLabels.Count > 0) return axis.CategoryLabels;
            double min = axis.ViewMin, max = axis.ViewMax, interval = axis.ActualInterval;
            if (double.IsNaN(min) || double.IsNaN(max) || !(interval > 0)) return labels;
            if (axis.ScaleView.IsZoomed) interval = AxisScale.NiceInterval((max - min) / 5);
            double start = Math.Ceiling(min / interval - 1e-9) * interval;
            for (int i = 0; i < 1000; i++)
            {
                double v = start + i * interval;
                if (v > max + interval * 1e-9) break;
                labels.Add(new KeyValuePair<double, string>(v, axis.FormatValue(Math.Abs(v) < interval * 1e-9 ? 0 : v)));
            }
            return labels;
        }

        private void DrawAxis(Graphics g, ChartArea area, Axis axis, RectangleF plot)
        {
            List<KeyValuePair<double, string>> labels = TickLabels(axis);
            if (axis.MajorGrid.Enabled)
            {
                List<double> lines = labels.Select(l => l.Key).ToList();
                if (axis.CustomLabels.Count > 0)
                {
                    lines = axis.CustomLabels.Where(c => c.GridTicks == GridTickTypes.Gridline || c.GridTicks == GridTickTypes.All).Select(c => (c.FromPosition + c.ToPosition) / 2).ToList();
                }
                else if (axis.MajorGrid.Interval > 0 && !double.IsNaN(axis.ViewMin))
                {
                    lines.Clear();
                    for (double v = axis.ViewMin; v <= axis.ViewMax + 1e-9 && lines.Count < 1000; v += axis.MajorGrid.Interval) lines.Add(v);
                }
                using (Pen pen = new Pen(Color.Black, Math.Max(1, axis.MajorGrid.LineWidth)))
                {
                    foreach (double v in lines)
                    {
                        float p = (float)axis.ValueToPixelPosition(v);
                        if (axis.Vertical) g.DrawLine(pen, plot.Left, p, plot.Right, p);
                        else g.DrawLine(pen, p, plot.Top, p, plot.Bottom);
                    }
                }
            }

            using (Pen pen = new Pen(Color.Black, Math.Max(1, axis.LineWidth)))
            {
                if (axis.Vertical) g.DrawLine(pen, plot.Left, plot.Top, plot.Left, plot.Bottom);
                else g.DrawLine(pen, plot.Left, plot.Bottom, plot.Right, plot.Bottom);
            }
            RectangleF band = axis.Vertical ? new RectangleF(plot.Left - 6, plot.Top, 10, plot.Height) : new RectangleF(plot.Left, plot.Bottom - 4, plot.Width, 10);
            Add(band, new HitTestResult { ChartElementType = ChartElementType.Axis });

            Font font = axis.LabelStyle.Font;
            float lineHeight = font.GetHeight(g);
            float extent = 0;
            foreach (KeyValuePair<double, string> label in labels)
            {
                float p = (float)axis.ValueToPixelPosition(label.Key);
                if (axis.MajorTickMark.Enabled)
                {
                    if (axis.Vertical) g.DrawLine(Pens.Black, plot.Left - 4, p, plot.Left, p);
                    else g.DrawLine(Pens.Black, p, plot.Bottom, p, plot.Bottom + 4);
                }
                if (!axis.LabelStyle.Enabled) continue;
                SizeF size = g.MeasureString(label.Value, font);
                extent = Math.Max(extent, axis.Vertical ? size.Width : size.Height);
                RectangleF at = axis.Vertical ? new RectangleF(plot.Left - 6 - size.Width, p - lineHeight / 2, size.Width, size.Height) : new RectangleF(p - size.Width / 2, plot.Bottom + 5, size.Width, size.Height);
                g.DrawString(label.Value, font, Brushes.Black, at.Location);
            }

            if (string.IsNullOrEmpty(axis.Title)) return;
            using (StringFormat format = new StringFormat { Alignment = StringAlignment.Center })
            {
                float titleHeight = axis.TitleFont.GetHeight(g);
                if (axis.Vertical)
                {
                    GraphicsState state = g.Save();
                    g.TranslateTransform(plot.Left - 10 - extent - titleHeight, plot.Top + plot.Height / 2);
                    g.RotateTransform(-90);
                    g.DrawString(axis.Title, axis.TitleFont, Brushes.Black, new RectangleF(-plot.Height / 2, 0, plot.Height, titleHeight + 2), format);
                    g.Restore(state);
                }
                else
                {
                    g.DrawString(axis.Title, axis.TitleFont, Brushes.Black, new RectangleF(plot.Left, plot.Bottom + 7 + extent, plot.Width, titleHeight + 2), format);
                }
            }
        }

        private static PointF Map(ChartArea area, double x, double y)
        {
            float px = (float)area.AxisX.ValueToPixelPosition(x), py = (float)area.AxisY.ValueToPixelPosition(y);
            return area.AxisX.Vertical ? new PointF(py, px) : new PointF(px, py);
        }

        private void DrawColumns(Graphics g, ChartArea area, Series s, Color color, bool swap, int groupCount, int groupIndex, Dictionary<double, double> positive, Dictionary<double, double> negative)
        {
            List<double> xs = AxisScale.XValues(s);
            double spacing = AxisScale.Spacing(area);
            double pointWidth;
            if (!double.TryParse(s["PointWidth"], NumberStyles.Float, CultureInfo.InvariantCulture, out pointWidth)) pointWidth = 0.8;
            float full = (float)(Math.Abs(area.AxisX.ValueToPixelPosition(spacing) - area.AxisX.ValueToPixelPosition(0)) * pointWidth);
            float width = full / Math.Max(1, groupCount);
            bool hundred = Is100(s.ChartType);
            for (int i = 0; i < s.Points.Count; i++)
            {
                DataPoint p = s.Points[i];
                double y = hundred ? AxisScale.Percent(this, area, s, i) : p.Y;
                double baseline = 0;
                if (IsStacked(s.ChartType))
                {
                    Dictionary<double, double> stack = y >= 0 ? positive : negative;
                    stack.TryGetValue(xs[i], out baseline);
                    stack[xs[i]] = baseline + y;
                }
                PointF top = Map(area, xs[i], baseline + y), bottom = Map(area, xs[i], Math.Max(baseline, Math.Min(baseline + y, area.AxisY.ViewMin)) == baseline ? baseline : area.AxisY.ViewMin);
                float offset = -full / 2 + groupIndex * width;
                RectangleF rect = swap
                    ? RectangleF.FromLTRB(Math.Min(top.X, bottom.X), top.Y + offset, Math.Max(top.X, bottom.X), top.Y + offset + width)
                    : RectangleF.FromLTRB(top.X + offset, Math.Min(top.Y, bottom.Y), top.X + offset + width, Math.Max(top.Y, bottom.Y));
                Color c = p.Color.IsEmpty ? color : p.Color;
                GradientStyle gradient = p.BackGradientStyle != GradientStyle.None ? p.BackGradientStyle : s.BackGradientStyle;
                Color second = !p.BackSecondaryColor.IsEmpty ? p.BackSecondaryColor : s.BackSecondaryColor;
                if (rect.Width > 0 && rect.Height > 0)
                {
                    using (Brush b = BackBrush(Rectangle.Round(rect), c, second, gradient)) g.FillRectangle(b, rect);
                }
                Color border = !p.BorderColor.IsEmpty ? p.BorderColor : s.BorderColor;
                if (!border.IsEmpty) using (Pen pen = MakePen(border, Math.Max(1, p.BorderWidth > 0 ? p.BorderWidth : s.BorderWidth), s.BorderDashStyle)) g.DrawRectangle(pen, rect.X, rect.Y, rect.Width, rect.Height);
                Add(RectangleF.Inflate(rect, 1, 1), new HitTestResult { ChartElementType = ChartElementType.DataPoint, Series = s, PointIndex = i });
            }
        }

        private void DrawAreaSeries(Graphics g, ChartArea area, Series s, Color color, Dictionary<double, double> stack)
        {
            List<double> xs = AxisScale.XValues(s);
            List<PointF> top = new List<PointF>(), bottom = new List<PointF>();
            for (int i = 0; i < s.Points.Count; i++)
            {
                double y = Is100(s.ChartType) ? AxisScale.Percent(this, area, s, i) : s.Points[i].Y;
                double baseline = 0;
                if (IsStacked(s.ChartType)) { stack.TryGetValue(xs[i], out baseline); stack[xs[i]] = baseline + y; }
                top.Add(Map(area, xs[i], baseline + y));
                bottom.Insert(0, Map(area, xs[i], Math.Max(baseline, area.AxisY.ViewMin)));
                AddPointHit(area, s, i, top[i]);
            }
            if (top.Count < 2) return;
            using (Brush b = BackBrush(Rectangle.Round(area.PlotRectangle), color, s.BackSecondaryColor, s.BackGradientStyle)) g.FillPolygon(b, top.Concat(bottom).ToArray());
        }

        private void DrawLines(Graphics g, ChartArea area, Series s, Color color)
        {
            List<double> xs = AxisScale.XValues(s);
            List<PointF> points = new List<PointF>();
            for (int i = 0; i < s.Points.Count; i++)
            {
                points.Add(Map(area, xs[i], s.Points[i].Y));
            }
            bool line = s.ChartType != SeriesChartType.Point;
            if (line && points.Count > 1)
            {
                using (Pen pen = MakePen(color, Math.Max(1, s.BorderWidth), s.BorderDashStyle))
                {
                    if (s.ChartType == SeriesChartType.Spline) g.DrawCurve(pen, points.ToArray(), 0.5f);
                    else if (s.ChartType == SeriesChartType.StepLine)
                    {
                        List<PointF> steps = new List<PointF> { points[0] };
                        for (int i = 1; i < points.Count; i++) { steps.Add(new PointF(points[i].X, points[i - 1].Y)); steps.Add(points[i]); }
                        g.DrawLines(pen, steps.ToArray());
                    }
                    else g.DrawLines(pen, points.ToArray());
                }
            }
            int n = 0;
            for (int i = 0; i < s.Points.Count; i++)
            {
                DataPoint p = s.Points[i];
                PointF at = points[n++];
                MarkerStyle style = p.MarkerStyle != MarkerStyle.None ? p.MarkerStyle : s.MarkerStyle != MarkerStyle.None ? s.MarkerStyle : line ? MarkerStyle.None : MarkerStyle.Circle;
                int size = p.MarkerSize > 0 ? p.MarkerSize : s.MarkerSize;
                Color c = !p.MarkerColor.IsEmpty ? p.MarkerColor : !s.MarkerColor.IsEmpty ? s.MarkerColor : !p.Color.IsEmpty ? p.Color : color;
                DrawMarker(g, style, at, size, c);
                AddPointHit(area, s, i, at, Math.Max(size, 6));
            }
        }

        private void AddPointHit(ChartArea area, Series s, int index, PointF at, float size = 6)
        {
            Add(new RectangleF(at.X - size / 2 - 1, at.Y - size / 2 - 1, size + 2, size + 2), new HitTestResult { ChartElementType = ChartElementType.DataPoint, Series = s, PointIndex = index });
        }

        private void DrawPie(Graphics g, ChartArea area, Series s, RectangleF r)
        {
            double total = s.Points.Sum(p => Math.Abs(p.Y));
            float d = Math.Min(r.Width, r.Height) - 20;
            if (total <= 0 || d <= 0) return;
            RectangleF circle = new RectangleF(r.X + (r.Width - d) / 2, r.Y + (r.Height - d) / 2, d, d);
            area.PlotRectangle = circle;
            float angle = -90;
            for (int i = 0; i < s.Points.Count; i++)
            {
                DataPoint p = s.Points[i];
                float sweep = (float)(Math.Abs(p.Y) / total * 360);
                GraphicsPath path = new GraphicsPath();
                if (sweep >= 360) path.AddEllipse(circle); else path.AddPie(circle.X, circle.Y, circle.Width, circle.Height, angle, sweep);
                using (Brush b = new SolidBrush(p.Color.IsEmpty ? Palettes.At(Palette, i) : p.Color)) g.FillPath(b, path);
                g.DrawPath(Pens.White, path);
                _hits.Add(new Hit { Path = path, Result = new HitTestResult { ChartElementType = ChartElementType.DataPoint, Series = s, PointIndex = i } });
                angle += sweep;
            }
            if (s.ChartType == SeriesChartType.Doughnut)
            {
                using (Brush b = new SolidBrush(area.BackColor.IsEmpty ? BackColor : area.BackColor)) g.FillEllipse(b, RectangleF.Inflate(circle, -d / 4, -d / 4));
            }
        }

        private void DrawAnnotation(Graphics g, Annotation annotation, Rectangle bounds)
        {
            string text = annotation.Text ?? "";
            PointF anchor;
            ChartArea area = ChartAreas.FirstOrDefault();
            if (annotation.AnchorDataPoint != null)
            {
                Series owner = Series.FirstOrDefault(s => s.Points.Contains(annotation.AnchorDataPoint));
                if (owner == null) return;
                area = ChartAreas.FindByName(owner.ChartArea) ?? area;
                int index = owner.Points.IndexOf(annotation.AnchorDataPoint);
                anchor = Map(area, AxisScale.XValues(owner)[index], annotation.AnchorDataPoint.Y);
            }
            else if (!double.IsNaN(annotation.AnchorX) && !double.IsNaN(annotation.AnchorY))
            {
                anchor = new PointF(bounds.Width * (float)annotation.AnchorX / 100f, bounds.Height * (float)annotation.AnchorY / 100f);
            }
            else return;

            SizeF size = g.MeasureString(text, LegendFont);
            string align = annotation.AnchorAlignment.ToString();
            float x = align.EndsWith("Left", StringComparison.Ordinal) ? anchor.X : align.EndsWith("Right", StringComparison.Ordinal) ? anchor.X - size.Width : anchor.X - size.Width / 2;
            float y = align.StartsWith("Top", StringComparison.Ordinal) ? anchor.Y : align.StartsWith("Bottom", StringComparison.Ordinal) ? anchor.Y - size.Height : anchor.Y - size.Height / 2;
            RectangleF rect = new RectangleF(x, y, size.Width, size.Height);
            if (!annotation.BackColor.IsEmpty) using (Brush b = new SolidBrush(annotation.BackColor)) g.FillRectangle(b, rect);
            if (annotation is RectangleAnnotation || annotation is CalloutAnnotation)
            {
                g.DrawRectangle(Pens.Black, rect.X, rect.Y, rect.Width, rect.Height);
            }
            g.DrawString(text, LegendFont, Brushes.Black, rect);
        }

        internal static Pen MakePen(Color color, int width, ChartDashStyle style)
        {
            Pen pen = new Pen(color.IsEmpty ? Color.Black : color, Math.Max(1, width));
            if (style == ChartDashStyle.Dash) pen.DashStyle = DashStyle.Dash;
            return pen;
        }

        private static Brush BackBrush(Rectangle r, Color color, Color second, GradientStyle style)
        {
            if (style == GradientStyle.None || second.IsEmpty || r.Width <= 0 || r.Height <= 0) return new SolidBrush(color);
            LinearGradientBrush brush = new LinearGradientBrush(r, color, second, LinearGradientMode.Vertical);
            if (style == GradientStyle.VerticalCenter) brush.SetBlendTriangularShape(0.5f);
            return brush;
        }

        internal static void DrawMarker(Graphics g, MarkerStyle style, PointF at, int size, Color color)
        {
            if (style == MarkerStyle.None || size <= 0) return;
            float h = size / 2f;
            using (Brush b = new SolidBrush(color))
            {
                switch (style)
                {
                    case MarkerStyle.Circle: g.FillEllipse(b, at.X - h, at.Y - h, size, size); break;
                    case MarkerStyle.Square: g.FillRectangle(b, at.X - h, at.Y - h, size, size); break;
                    case MarkerStyle.Diamond: g.FillPolygon(b, new[] { new PointF(at.X, at.Y - h), new PointF(at.X + h, at.Y), new PointF(at.X, at.Y + h), new PointF(at.X - h, at.Y) }); break;
                    case MarkerStyle.Triangle: g.FillPolygon(b, new[] { new PointF(at.X, at.Y - h), new PointF(at.X + h, at.Y + h), new PointF(at.X - h, at.Y + h) }); break;
                    case MarkerStyle.Cross:
                        using (Pen pen = new Pen(color, Math.Max(1, size / 4f))) { g.DrawLine(pen, at.X - h, at.Y - h, at.X + h, at.Y + h); g.DrawLine(pen, at.X - h, at.Y + h, at.X + h, at.Y - h); }
                        break;
                    default:
                        int tips = style == MarkerStyle.Star4 ? 4 : style == MarkerStyle.Star5 ? 5 : style == MarkerStyle.Star6 ? 6 : 10;
                        PointF[] star = new PointF[tips * 2];
                        for (int i = 0; i < star.Length; i++)
                        {
                            double a = -Math.PI / 2 + i * Math.PI / tips;
                            float radius = i % 2 == 0 ? h : h / 2.2f;
                            star[i] = new PointF(at.X + (float)(Math.Cos(a) * radius), at.Y + (float)(Math.Sin(a) * radius));
                        }
                        g.FillPolygon(b, star);
                        break;
                }
            }
        }

        /// <summary>Fills #VALX, #VALY (each with an optional {format}) and #AXISLABEL.</summary>
        internal static string Keywords(string text, DataPoint p)
        {
            if (string.IsNullOrEmpty(text) || text.IndexOf('#') < 0) return text;
            text = Regex.Replace(text, @"#VAL([XY])(\{([^}]*)\})?", m =>
            {
                double v = m.Groups[1].Value == "X" ? p.XValue : p.Y;
                return m.Groups[2].Success ? Formats.Apply("{" + m.Groups[3].Value + "}", v) : v.ToString(CultureInfo.CurrentCulture);
            });
            return text.Replace("#AXISLABEL", p.AxisLabel ?? "");
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_dragStart.HasValue) { _dragEnd = e.Location; Invalidate(); return; }
            HitTestResult hit = HitTest(e.X, e.Y);
            string text = null;
            if (hit.ChartElementType == ChartElementType.DataPoint)
            {
                DataPoint p = hit.Series.Points[hit.PointIndex];
                text = Keywords(!string.IsNullOrEmpty(p.ToolTip) ? p.ToolTip : hit.Series.ToolTip, p);
            }
            if (GetToolTipText != null)
            {
                ToolTipEventArgs args = new ToolTipEventArgs(e.X, e.Y, text ?? "", hit);
                GetToolTipText(this, args);
                text = hit.ChartElementType == ChartElementType.DataPoint ? Keywords(args.Text, hit.Series.Points[hit.PointIndex]) : args.Text;
            }
            if (text != _toolTipText)
            {
                _toolTipText = text;
                if (_toolTip == null) _toolTip = new ToolTip();
                if (string.IsNullOrEmpty(text)) _toolTip.Hide(this); else _toolTip.Show(text, this, e.X + 12, e.Y + 12);
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left) return;
            _dragArea = ChartAreas.FirstOrDefault(a => a.PlotRectangle.Contains(e.Location) && (a.CursorX.IsUserSelectionEnabled || a.CursorY.IsUserSelectionEnabled));
            if (_dragArea != null) { _dragStart = e.Location; _dragEnd = e.Location; }
        }

        /// <summary>A selection dragged over a plot zooms each axis whose cursor allows selection into it.</summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            if (_dragStart.HasValue && _dragArea != null)
            {
                Point start = _dragStart.Value;
                _dragStart = null;
                foreach (Cursor cursor in new[] { _dragArea.CursorX, _dragArea.CursorY })
                {
                    Axis axis = cursor == _dragArea.CursorX ? _dragArea.AxisX : _dragArea.AxisY;
                    float a = axis.Vertical ? start.Y : start.X, b = axis.Vertical ? e.Y : e.X;
                    if (!cursor.IsUserSelectionEnabled || Math.Abs(a - b) < 4) continue;
                    if (axis.ScaleView.Zoomable) axis.ScaleView.Zoom(axis.PixelPositionToValue(a), axis.PixelPositionToValue(b));
                }
                Invalidate();
            }
            base.OnMouseUp(e);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && _toolTip != null) _toolTip.Dispose();
            base.Dispose(disposing);
        }
    }

    /// <summary>Prints the chart, fitted to the page's margins.</summary>
    public class PrintingManager
    {
        private readonly Chart _chart;
        public PrintingManager(Chart chart)
        {
            _chart = chart;
            _document.PrintPage += (s, e) => PrintPaint(e.Graphics, e.MarginBounds);
        }

        private readonly PrintDocument _document = new PrintDocument();

        private void PrintPaint(Graphics graphics, Rectangle position)
        {
            using (Bitmap bitmap = _chart.RenderBitmap())
            {
                float scale = Math.Min((float)position.Width / bitmap.Width, (float)position.Height / bitmap.Height);
                graphics.DrawImage(bitmap, position.X, position.Y, bitmap.Width * scale, bitmap.Height * scale);
            }
        }

        public void Print(bool showPrintDialog)
        {
            if (showPrintDialog)
            {
                using (PrintDialog dialog = new PrintDialog { Document = _document })
                {
                    if (dialog.ShowDialog() != DialogResult.OK) return;
                }
            }
            _document.Print();
        }

    }
}

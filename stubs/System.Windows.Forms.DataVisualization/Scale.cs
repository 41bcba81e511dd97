// Stand-in for the charts' axis scaling and palettes (part of the System.Windows.Forms.DataVisualization stand-in).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace System.Windows.Forms.DataVisualization.Charting
{
    internal static class AxisScale
    {
        /// <summary>The X of each point: its XValue, or its place (1, 2, ...) when the series gives no X values.</summary>
        internal static List<double> XValues(Series s)
        {
            bool indexed = s.Points.Count > 0 && s.Points.All(p => p.XValue == 0);
            return s.Points.Select((p, i) => indexed ? i + 1.0 : p.XValue).ToList();
        }

        internal static double Spacing(ChartArea area)
        {
            List<double> xs = area.Chart == null ? new List<double>() : area.Chart.SeriesOf(area).SelectMany(XValues).Distinct().OrderBy(x => x).ToList();
            double spacing = double.MaxValue;
            for (int i = 1; i < xs.Count; i++) spacing = Math.Min(spacing, xs[i] - xs[i - 1]);
            return spacing == double.MaxValue || spacing <= 0 ? 1 : spacing;
        }

        /// <summary>A point's share, in percent, of all the points at its X in the area's series of the same chart type.</summary>
        internal static double Percent(Chart chart, ChartArea area, Series s, int index)
        {
            double x = XValues(s)[index];
            double total = chart.SeriesOf(area).Where(o => o.ChartType == s.ChartType)
                .Sum(o => { List<double> xs = XValues(o); return o.Points.Where((p, i) => xs[i] == x).Sum(p => Math.Abs(p.Y)); });
            return total == 0 ? 0 : s.Points[index].Y / total * 100;
        }

        internal static double NiceInterval(double raw)
        {
            if (!(raw > 0) || double.IsInfinity(raw)) return 1;
            double magnitude = Math.Pow(10, Math.Floor(Math.Log10(raw)));
            double n = raw / magnitude;
            return (n <= 1 ? 1 : n <= 2 ? 2 : n <= 5 ? 5 : 10) * magnitude;
        }

        internal static void Recalculate(ChartArea area, List<Series> series)
        {
            List<double> xs = new List<double>(), ys = new List<double>();
            Dictionary<double, double> positive = new Dictionary<double, double>(), negative = new Dictionary<double, double>();
            bool columns = false, hundred = false;
            foreach (Series s in series.Where(o => !Chart.IsPie(o.ChartType)))
            {
                List<double> x = XValues(s);
                columns |= Chart.IsColumn(s.ChartType);
                hundred |= Chart.Is100(s.ChartType);
                for (int i = 0; i < s.Points.Count; i++)
                {
                    DataPoint p = s.Points[i];
                    xs.Add(x[i]);
                    if (Chart.IsStacked(s.ChartType))
                    {
                        Dictionary<double, double> stack = p.Y >= 0 ? positive : negative;
                        double sum;
                        stack.TryGetValue(x[i], out sum);
                        stack[x[i]] = sum + p.Y;
                        ys.Add(sum + p.Y);
                    }
                    else ys.AddRange(p.YValues.Take(s.ChartType == SeriesChartType.Point || s.ChartType == SeriesChartType.Line || s.ChartType == SeriesChartType.Spline || s.ChartType == SeriesChartType.Column ? 1 : p.YValues.Length));
                }
            }
            double margin = columns && area.AxisX.IsMarginVisible ? Spacing(area) : 0;
            Fit(area.AxisX, xs, margin);
            if (hundred) ys = new List<double> { 0, 100 };
            Fit(area.AxisY, ys, 0);
            area.AxisY2.ActualMinimum = area.AxisY.ActualMinimum; area.AxisY2.ActualMaximum = area.AxisY.ActualMaximum; area.AxisY2.ActualInterval = area.AxisY.ActualInterval;
        }

        /// <summary>Rounds the data range out to whole intervals; a set Minimum, Maximum or Interval is kept.</summary>
        private static void Fit(Axis axis, List<double> values, double margin)
        {
            double min = values.Count == 0 ? 0 : values.Min() - margin, max = values.Count == 0 ? 1 : values.Max() + margin;
            if (!double.IsNaN(axis.SetMinimum)) min = axis.SetMinimum;
            if (!double.IsNaN(axis.SetMaximum)) max = axis.SetMaximum;
            if (axis.IsStartedFromZero && double.IsNaN(axis.SetMinimum) && min > 0) min = 0;
            if (axis.IsStartedFromZero && double.IsNaN(axis.SetMaximum) && max < 0) max = 0;
            if (max < min) { double t = min; min = max; max = t; }
            if (max == min) { max += min == 0 ? 1 : Math.Abs(min) * 0.1; min -= min == 0 ? 0 : Math.Abs(min) * 0.1; }
            double interval = axis.Interval > 0 ? axis.Interval : NiceInterval((max - min) / 5);
            if (double.IsNaN(axis.SetMinimum)) min = Math.Floor(min / interval + 1e-9) * interval;
            if (double.IsNaN(axis.SetMaximum)) max = Math.Ceiling(max / interval - 1e-9) * interval;
            if (max <= min) max = min + interval;
            axis.ActualMinimum = min;
            axis.ActualMaximum = max;
            axis.ActualInterval = interval;
        }
    }

    internal static class Palettes
    {
        private static readonly Dictionary<ChartColorPalette, Color[]> Colors = new Dictionary<ChartColorPalette, Color[]>
        {
            { ChartColorPalette.BrightPastel, new[] { Color.FromArgb(65, 140, 240), Color.FromArgb(252, 180, 65), Color.FromArgb(224, 64, 10), Color.FromArgb(5, 100, 146), Color.FromArgb(191, 191, 191), Color.FromArgb(26, 59, 105), Color.FromArgb(255, 227, 130), Color.FromArgb(18, 156, 221), Color.FromArgb(202, 107, 75), Color.FromArgb(0, 92, 219) } },
            { ChartColorPalette.Bright, new[] { Color.Green, Color.Blue, Color.Purple, Color.Lime, Color.Fuchsia, Color.Teal, Color.Yellow, Color.Gray, Color.Aqua, Color.Navy, Color.Maroon, Color.Red, Color.Olive, Color.Silver, Color.Tomato } },
            { ChartColorPalette.Excel, new[] { Color.FromArgb(153, 153, 255), Color.FromArgb(153, 51, 102), Color.FromArgb(255, 255, 204), Color.FromArgb(204, 255, 255), Color.FromArgb(102, 0, 102), Color.FromArgb(255, 128, 128), Color.FromArgb(0, 102, 204), Color.FromArgb(204, 204, 255) } },
            { ChartColorPalette.Grayscale, Enumerable.Range(0, 8).Select(i => Color.FromArgb(200 - i * 22, 200 - i * 22, 200 - i * 22)).ToArray() },
            { ChartColorPalette.Light, new[] { Color.Lavender, Color.LavenderBlush, Color.PeachPuff, Color.LemonChiffon, Color.MistyRose, Color.Honeydew, Color.AliceBlue, Color.WhiteSmoke, Color.AntiqueWhite, Color.LightCyan } },
            { ChartColorPalette.Pastel, new[] { Color.SkyBlue, Color.LimeGreen, Color.MediumOrchid, Color.LightCoral, Color.SteelBlue, Color.YellowGreen, Color.Turquoise, Color.HotPink, Color.Khaki, Color.Tan, Color.DarkSeaGreen, Color.CornflowerBlue, Color.Plum, Color.CadetBlue } },
            { ChartColorPalette.EarthTones, new[] { Color.FromArgb(255, 128, 0), Color.DarkGoldenrod, Color.FromArgb(192, 64, 0), Color.OliveDrab, Color.Peru, Color.FromArgb(192, 192, 0), Color.ForestGreen, Color.Chocolate, Color.Olive, Color.LightSeaGreen, Color.SandyBrown } },
            { ChartColorPalette.SemiTransparent, new[] { Color.FromArgb(150, 255, 0, 0), Color.FromArgb(150, 0, 255, 0), Color.FromArgb(150, 0, 0, 255), Color.FromArgb(150, 255, 255, 0), Color.FromArgb(150, 0, 255, 255), Color.FromArgb(150, 255, 0, 255), Color.FromArgb(150, 170, 120, 20), Color.FromArgb(80, 255, 0, 0) } },
            { ChartColorPalette.Berry, new[] { Color.BlueViolet, Color.MediumOrchid, Color.RoyalBlue, Color.MediumVioletRed, Color.Blue, Color.DarkOrchid, Color.MediumSlateBlue, Color.Plum, Color.Purple } },
            { ChartColorPalette.Chocolate, new[] { Color.Sienna, Color.Chocolate, Color.DarkRed, Color.Peru, Color.Brown, Color.SandyBrown, Color.SaddleBrown, Color.FromArgb(192, 64, 0), Color.Firebrick } },
            { ChartColorPalette.Fire, new[] { Color.Gold, Color.Red, Color.DeepPink, Color.Crimson, Color.DarkOrange, Color.Magenta, Color.Yellow, Color.OrangeRed, Color.MediumVioletRed } },
            { ChartColorPalette.SeaGreen, new[] { Color.SeaGreen, Color.MediumAquamarine, Color.SteelBlue, Color.DarkCyan, Color.CadetBlue, Color.MediumSeaGreen, Color.MediumTurquoise, Color.LightSteelBlue, Color.DarkSeaGreen, Color.SkyBlue } },
        };

        /// <summary>The colour at a place in a palette, taken round again past its end; None takes the default palette.</summary>
        internal static Color At(ChartColorPalette palette, int index)
        {
            Color[] colors;
            if (!Colors.TryGetValue(palette, out colors)) colors = Colors[ChartColorPalette.BrightPastel];
            return colors[index % colors.Length];
        }
    }
}

using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using Xunit;

namespace VelvoMex.Tests
{
    /// <summary>The client's window: the control's host, which receives its messages.</summary>
    class HostWindow : Form
    {
        public string ChartConfiguration;

        protected override void WndProc(ref Message m)
        {
            if (m.Msg == DotNetChartMessage.DOTNETCHARTMESSAGE_UPDATECHARTCONFIGURATION)
                ChartConfiguration = Marshal.PtrToStringUni(m.LParam);
            base.WndProc(ref m);
        }
    }

    public class PRICEChartControlTests
    {
        static readonly string ChartXml = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Chart.xml"));

        static PRICEChartControl CreateChart(bool isPreview = false)
        {
            var control = new PRICEChartControl();
            Assert.Equal(0, control.CreateChart(ChartXml, isPreview, false));
            return control;
        }

        static ChartControl ChartOf(PRICEChartControl control)
        {
            var child = control.Controls[0];
            return child is ChartControl ? (ChartControl)child : ((ChartAndConfigControl)child).ChartControl;
        }

        [Fact]
        public void CreateChart_DrawsFindingDataTrendlineAndChosenStatistics()
        {
            var names = ChartOf(CreateChart()).Chart.Series.Select(s => s.Name).ToList();
            Assert.Contains("Finding Data", names);
            Assert.Contains("y = 9.8 * x + 20 (Linear:Weight)", names);
            Assert.Contains("Finding Mean", names);
            Assert.Contains("Input Optimistic", names);
            Assert.Contains("Input Current Value", names);
            Assert.DoesNotContain("Finding Median", names);
        }

        [Fact]
        public void CreateChart_ReadsTheAxisScales()
        {
            CChartModel model = ChartOf(CreateChart()).ChartModel;
            Assert.Equal(100, model.m_axisX.m_scale.m_maximum);
            Assert.Equal("True", model.m_axisY.m_scale.m_autoMinimum);
            Assert.Equal(0, model.m_axisY.m_scale.m_minimum);
        }

        [Fact]
        public void CreateChart_KeepsFixedAxisBoundsWithoutStatistics()
        {
            var control = new PRICEChartControl();
            string xml = System.Text.RegularExpressions.Regex.Replace(ChartXml.Replace(">True</Auto", ">False</Auto"), @"\s*<ChartConfiguration>.*</ChartConfiguration>", "",
                System.Text.RegularExpressions.RegexOptions.Singleline);
            Assert.Equal(0, control.CreateChart(xml, false, false));
            Assert.Equal(100, ChartOf(control).Chart.ChartAreas[0].AxisX.Maximum);
            Assert.Equal(100, ChartOf(control).Chart.ChartAreas[0].AxisY.Maximum);
        }

        [Fact]
        public void CreateChart_Stacks100PercentSeriesOfDifferentLengths()
        {
            string point = "<DataPoint YValue=\"2\" AxisLable=\"2020\"/>";
            string series = "<DataSeries RenderAs=\"Line\" SubChartType=\"100% Stacked Line\" SeriesName=\"{0}\" DataType=\"Number\"><DataPoints>{1}</DataPoints></DataSeries>";
            string xml = System.Text.RegularExpressions.Regex.Replace(ChartXml, "<DataSeries .*</DataSeries>", string.Format(series, "Labor", point + point + point)
                + string.Format(series, "Material", point + point), System.Text.RegularExpressions.RegexOptions.Singleline);
            // A failed drawing shows its error in a message box, which is closed here.
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) => Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList().ForEach(f => f.Close());
            timer.Start();
            Assert.Equal(0, new PRICEChartControl().CreateChart(xml, false, false));
            timer.Stop();
        }

        [Fact]
        public void CreateChart_HidingOtherPointsKeepsTheShownPointsLabel()
        {
            var control = new PRICEChartControl();
            Assert.Equal(0, control.CreateChart(ChartXml.Replace("<HideOtherPoints>False", "<HideOtherPoints>True").Replace("<DataPoints>", "<DataPoints><DataPoint AxisXLabel=\"Blank\"/>")
                .Replace("YValue=\"330\"", "YValue=\"330\" AxisXLabel=\"Middle\""), false, false));
            Assert.StartsWith("Weight - Middle", ChartOf(control).Chart.Series["Weight"].Points.Single().ToolTip);
        }

        [Fact]
        public void CreateChart_FailsWithReason()
        {
            var control = new PRICEChartControl();
            Assert.Equal(1, control.CreateChart("", false, false));
            Assert.Equal("xml is empty", control.GetErrorMessage());
            Assert.Equal(1, control.CreateChart("<Charts></Charts>", false, false));
            Assert.Equal(1, control.CreateChart(ChartXml.Replace("BrightPastel", "Rainbow"), false, false));
        }

        [Fact]
        public void ExportChartImage_WritesJpegOfTheGivenSize_AndGetImageBytesGivesPng()
        {
            var control = new PRICEChartControl();
            string file = Path.Combine(Path.GetTempPath(), "VelvoMexTest.jpg");
            control.ExportChartImage(ChartXml, file, 800, 500);
            using (var image = Image.FromFile(file))
            {
                Assert.Equal(System.Drawing.Imaging.ImageFormat.Jpeg, image.RawFormat);
                Assert.Equal(new Size(800, 500), image.Size);
            }
            byte[] png = control.GetImageBytes(ChartXml);
            Assert.Equal(new byte[] { 0x89, (byte)'P', (byte)'N', (byte)'G' }, png.Take(4).ToArray());
        }

        [Fact]
        public void GetHistoricalData_GivesFindingDataOfTheAxes()
        {
            var control = CreateChart();
            var table = Newtonsoft.Json.JsonConvert.DeserializeObject<System.Data.DataTable>(control.GetHistoricalData());
            Assert.Equal(new[] { "Name", "Weight", "Cost" }, table.Columns.Cast<System.Data.DataColumn>().Select(c => c.ColumnName));
            Assert.Equal(4, table.Rows.Count);
            Assert.Equal("", new PRICEChartControl().GetHistoricalData());
            control.CreateChart(ChartXml.Replace("<Title>Cost</Title>", "<Title>Price</Title>"), false, false);
            Assert.Equal("", control.GetHistoricalData());
        }

        [Fact]
        public void Trendline_EquationFormAndValidity()
        {
            var control = CreateChart();
            Assert.Equal("Linear : y = 9.8 * x + 20", control.GetTrendlineEquationForm());
            Assert.True(control.IsTrendlineValid());
            Assert.Equal("", new PRICEChartControl().GetTrendlineEquationForm());
            Assert.False(new PRICEChartControl().IsTrendlineValid());
        }

        [Fact]
        public void SetChartConfiguration_ChangesChartAndTellsTheHost()
        {
            using (var host = new HostWindow())
            {
                var control = CreateChart();
                control.SetAdapterDllPtr(host.Handle);
                control.SetChartConfiguration("Title.Name", "Cost by weight");
                Assert.Equal("", control.GetErrorMessage());
                Assert.Equal("Cost by weight", control.GetChartProperty("Title"));
                Assert.Equal("Cost by weight", control.GetChartConfiguration("Title.Name"));
                Assert.Equal("12", control.GetChartConfiguration("Title.Font Size"));
                Assert.Contains("\"name\":\"Cost by weight\"", host.ChartConfiguration);
                control.SetAdapterDllPtr(IntPtr.Zero);
            }
        }

        [Fact]
        public void SetChartConfiguration_TakesBoolNumberAndEnumSettings()
        {
            var control = CreateChart();
            control.SetChartConfiguration("Legend.Show", "False");
            Assert.Equal("", control.GetErrorMessage());
            control.SetChartConfiguration("Chart Appearance.ColorPalette", "Pastel");
            control.SetChartConfiguration("Title.Font Size", "14");
            Assert.Equal("", control.GetErrorMessage());
            Assert.False(ChartOf(control).Chart.Legends[0].Enabled);
            Assert.Equal(ChartColorPalette.Pastel, ChartOf(control).Chart.Palette);
        }

        [Fact]
        public void ChartConfiguration_ErrorPaths()
        {
            var control = CreateChart();
            control.SetChartConfiguration("Title.Colour", "Red");
            Assert.Equal("Can not find this property!", control.GetErrorMessage());
            Assert.Equal("", control.GetChartProperty("Legend"));

            var preview = CreateChart(isPreview: true);
            Assert.Equal("", preview.GetChartConfiguration("Title.Name"));
            Assert.Equal("No chart control available!", preview.GetErrorMessage());
            var empty = new PRICEChartControl();
            empty.PrintChart();
            Assert.NotEqual("", empty.GetErrorMessage());
            empty.CopyChart();
            Assert.NotEqual("", empty.GetErrorMessage());
        }

        [Fact]
        public void ConfigurationGrid_DisablingFindingDataMakesItReadOnly()
        {
            var grid = new ChartPropertyGrid { ShowFindingData = true };
            grid.DisableShowFindingData = true;
            PropertyDescriptor showFindingData = TypeDescriptor.GetProperties(grid)["ShowFindingData"];
            Assert.False(grid.ShowFindingData);
            Assert.True(showFindingData.IsReadOnly);
            grid.DisableShowFindingData = false;
            Assert.False(TypeDescriptor.GetProperties(grid)["ShowFindingData"].IsReadOnly);
            Assert.Equal("Font Size", TypeDescriptor.GetProperties(grid)["FontSize"].DisplayName);
        }

        [Fact]
        public void ConfigurationGrid_TogglingAnOverlayOnALegacyChartRedraws()
        {
            var control = new PRICEChartControl();
            string legacyXml = System.Text.RegularExpressions.Regex.Replace(ChartXml, @"\s*<ChartConfiguration>.*</ChartConfiguration>", "",
                System.Text.RegularExpressions.RegexOptions.Singleline);
            Assert.Equal(0, control.CreateChart(legacyXml, false, false));
            GridItem root = ((ChartAndConfigControl)control.Controls[0]).PropertyGridControl.SelectedGridItem;
            while (root.Parent != null) root = root.Parent;
            GridItem showFindingData = root.GridItems["Data and Statistics"].GridItems["Show Finding Data"];
            // A double click on a Yes/No entry toggles it, which raises the grid's PropertyValueChanged.
            showFindingData.GetType().GetMethod("ToggleValue").Invoke(showFindingData, null);
            Assert.Contains("Finding Data", ChartOf(control).Chart.Series.Select(s => s.Name));
        }

        [Fact]
        public void TrendlineTypes_ConvertBothWays()
        {
            Assert.Equal(TrendlineTypeEnum.Linear | TrendlineTypeEnum.Power, Globals.TrendlineTypeConvertFrom("Power;Linear"));
            Assert.Equal(TrendlineTypeEnum.None, Globals.TrendlineTypeConvertFrom("Linear;None"));
            Assert.Equal(TrendlineTypeEnum.None, Globals.TrendlineTypeConvertFrom("Linear ;Cubic"));
            Assert.Equal("Linear;Power", Globals.TrendlineTypeConvertTo(TrendlineTypeEnum.Power | TrendlineTypeEnum.Linear));
        }

        [Fact]
        public void GraphPointsForm_SolvesGraphsAndClearsPoints()
        {
            var chartControl = ChartOf(CreateChart());
            using (var form = new GraphPointsForm(chartControl.Chart, chartControl.RenderingEngine))
            {
                Func<string, Control> find = name => form.Controls.Find(name, true)[0];
                form.Show();
                Assert.Equal("9.8 * x + 20", find("textBoxY").Text);
                Series trendline = chartControl.Chart.Series.FindByName("y = 9.8 * x + 20 (Linear:Weight)");
                int trendlinePoints = trendline.Points.Count;
                find("textBoxDefineX").Text = "60";
                ((Button)find("buttonSolve")).PerformClick();
                Assert.Equal("608", find("textBoxCalculatedY").Text);
                ((Button)find("buttonGraphPoint")).PerformClick();
                Series points = chartControl.Chart.Series.FindByName("y = 9.8 * x + 20_GraphPoints");
                Assert.Equal(608, points.Points[0].YValues[0]);
                Assert.Equal(60, trendline.Points.Last().XValue);
                ((Button)find("buttonClearPoints")).PerformClick();
                Assert.Null(chartControl.Chart.Series.FindByName("y = 9.8 * x + 20_GraphPoints"));
                Assert.Equal(trendlinePoints, trendline.Points.Count);
            }
        }

        [Fact]
        public void ContextMenuReset_UndoesEveryZoom()
        {
            Chart chart = ChartOf(CreateChart()).Chart;
            chart.ChartAreas[0].AxisX.ScaleView.Zoom(20, 30);
            chart.ChartAreas[0].AxisX.ScaleView.Zoom(22, 25);
            Globals.ResetChart(chart);
            Assert.False(chart.ChartAreas[0].AxisX.ScaleView.IsZoomed);
        }

        [Fact]
        public void FindingDataUserControl_ListsTheTable()
        {
            var table = Newtonsoft.Json.JsonConvert.DeserializeObject<System.Data.DataTable>(CreateChart().GetHistoricalData());
            var control = new FindingDataUserControl();
            control.SetDataSource(table);
            var grid = (DataGridView)control.Controls[0];
            Assert.Same(table, grid.DataSource);
        }
    }
}

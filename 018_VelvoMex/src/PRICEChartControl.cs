/*
 * Hosts a chart in a COM-visible WinForms user control so that a native host can build, export,
 * print and query charts from XML. CreateChart adds one child to Controls on its first call: the
 * bare chart for preview or hidden configuration, otherwise the chart with a configuration panel.
 * Later calls reuse that child, because a child is added only while Controls is empty. Every other
 * method reaches the chart through GetChartControl or GetChartAndConfigControl, which look only at
 * that single child. Most public methods clear _errorMessage on entry and store any caught
 * exception's message there, so the host reads failures through GetErrorMessage.
 */
using System;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Newtonsoft.Json;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using System.Reflection;
using Trendline;

namespace VelvoMex
{
    /// <summary>
    /// COM hosts create the control by this ProgId, and ClassInterfaceType.None exposes only the
    /// members of IPRICEChartInterface to COM.
    /// </summary>
    [ProgId("VelvoMex.ChartControl.16.4")]
    [ClassInterface(ClassInterfaceType.None)]
    public class PRICEChartControl : UserControl, IPRICEChartInterface
    {
        /// <summary>
        /// Both candidate children are created in the constructor, but CreateChart adds only one of
        /// them to Controls.
        /// </summary>
        private ChartControl _chartControl;
        private ChartAndConfigControl _chartAndConfigControl;
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Holds the text of the last failure; an empty string after a call that resets it means
        /// that call reported no error.
        /// </summary>
        private string _errorMessage = "";


        /// <summary>
        /// A construction failure is shown to the user in a message box instead of being thrown, so
        /// the host still gets a control instance.
        /// </summary>
        public PRICEChartControl()
        {
            try
            {
                InitializeComponent();
                _chartControl = new ChartControl();
                _chartAndConfigControl = new ChartAndConfigControl();
                _chartControl.Dock = DockStyle.Fill;
                _chartAndConfigControl.Dock = DockStyle.Fill;
            }
            catch (Exception utilEx)
            {
                MessageBox.Show(utilEx.Message);
            }
        }

        /// <summary>
        /// The pointer goes into a static member, so it is shared by every instance of the control.
        /// </summary>
        public void SetAdapterDllPtr(IntPtr adapterDllPtr)
        {
            DotNetChartMessage.AdapterDllPtr = adapterDllPtr;
        }

        public void SetResourceDllPtr(IntPtr resourceDllPtr)
        {
            Globals.ResourceDllPtr = resourceDllPtr;
        }

        /// <summary>
        /// Returns 0 on success and 1 on failure, or whatever GenerateChart returns. The flags
        /// matter only on the first call: for example, a first call with isPreview=false and
        /// hideConfigration=false installs the configuration panel, and a later call with
        /// isPreview=true still draws into that panel.
        /// </summary>
        public int CreateChart(string xml, bool isPreview, bool hideConfigration)
        {
            _errorMessage = "";
            try
            {
                if (string.IsNullOrEmpty(xml))
                {
                    _errorMessage = "xml is empty";
                    return 1;
                }

                int result = 1;

                if (this.Controls.Count == 0)
                {
                    if (isPreview || hideConfigration)
                    {
                        this.Controls.Add(_chartControl);
                    }
                    else
                    {
                        this.Controls.Add(_chartAndConfigControl);
                    }
                }

                ChartControl chartControl = GetChartControl();

                if (chartControl != null)
                {
                    // The XML is loaded into the model before isPreview is set and before anything
                    // is generated, so every later step sees the new data.
                    chartControl.ChartsModel.FromXML(xml);
                    chartControl.isPreview = isPreview;

                    // If the XML yields no chart models, nothing is generated and 1 is returned.
                    if (chartControl.ChartsModel.m_vChartModel == null || chartControl.ChartsModel.m_vChartModel.Count == 0)
                    {
                        return 1;
                    }

                    // The configuration panel is refreshed only when it is the installed child;
                    // the bare chart has no such panel.
                    if (Controls[0].GetType() == typeof(ChartAndConfigControl))
                    {
                        _chartAndConfigControl.SetConfigration();
                    }

                    CChartModel chartModel = chartControl.ChartsModel.m_vChartModel[0];
                    var datapoints = chartModel.m_findingData.DataPoints;
                    // When other points are meant to be hidden, a first pass is drawn with the
                    // flag cleared and the first chart area's axes are recalculated over all
                    // points. The flag is then restored before the final GenerateChart.
                    if (chartModel.m_currentValue.m_hideOtherPoints)
                    {
                        var origValue = false;
                        if (chartModel.m_currentValue.m_hideOtherPoints)
                        {
                            chartModel.m_currentValue.m_hideOtherPoints = false;
                            origValue = true;
                        }

                        PreGenerateChart(chartControl, chartModel);

                        if (origValue)
                        {
                            chartModel.m_currentValue.m_hideOtherPoints = true;
                        }
                    }

                    result = chartControl.GenerateChart();
                }

                return result;
            }
            catch (Exception exc)
            {
                _errorMessage = exc.Message;
                return 1;
            }
        }

        /// <summary>
        /// Draws the chart and rescales the axes of ChartAreas[0], so the generated chart needs at
        /// least one chart area.
        /// </summary>
        public void PreGenerateChart(ChartControl chartControl, CChartModel chartModel)
        {
             chartControl.GenerateChart();
             chartControl.Chart.ChartAreas[0].RecalculateAxesScale();
        }

        /// <summary>
        /// Returns null when Controls does not hold exactly one child, as before the first
        /// CreateChart. For the configuration panel it returns the panel's embedded chart.
        /// </summary>
        private ChartControl GetChartControl()
        {
            if (this.Controls.Count != 1)
            {
                return null;
            }

            Control control = this.Controls[0];

            if (control.GetType() == typeof(ChartControl))
            {
                return (ChartControl)control;
            }
            else if (control.GetType() == typeof(ChartAndConfigControl))
            {
                return ((ChartAndConfigControl)control).ChartControl;
            }

            return null;
        }

        /// <summary>
        /// Returns null when the bare chart was installed, which is why the configuration getters
        /// and setters fail in preview mode.
        /// </summary>
        private ChartAndConfigControl GetChartAndConfigControl()
        {
            if (this.Controls.Count != 1)
            {
                return null;
            }

            Control control = this.Controls[0];

            if (control.GetType() == typeof(ChartAndConfigControl))
            {
                return (ChartAndConfigControl)control;
            }

            return null;
        }

        /// <summary>
        /// Does nothing when no chart has been installed yet.
        /// </summary>
        public void GraphPoints()
        {
            _errorMessage = "";
            try
            { 
                ChartControl chartControl = GetChartControl();
                if (chartControl != null)
                {
                    chartControl.GraphPoints();
                }
            }
            catch (Exception exc)
            {
                _errorMessage = exc.Message;
            }
        }

        /// <summary>
        /// False means either an invalid trend line or no chart or an error; GetErrorMessage tells
        /// the cases apart.
        /// </summary>
        public bool IsTrendlineValid()
        {
            _errorMessage = "";
            try
            {
                ChartControl chartControl = GetChartControl();
                if (chartControl != null)
                {
                    return chartControl.IsTrendlineValid();
                }
                return false;
            }
            catch (Exception exc)
            {
                _errorMessage = exc.Message;
                return false;
            }
        }

        /// <summary>
        /// Renders the XML through CreateChart and writes a JPEG of the requested size, whatever
        /// the file name's extension is. Nothing is written when fileName is empty or CreateChart
        /// fails.
        /// </summary>
        public void ExportChartImage(string chartXML, string fileName, int width, int height)
        {
            _errorMessage = "";
            try
            {
                if (string.IsNullOrEmpty(fileName))
                {
                    return;
                }

                // A nonzero result leaves the reason in _errorMessage, set by CreateChart itself.
                int result = CreateChart(chartXML, false, false);
                if (result == 0)
                {
                    ChartControl chartControl = GetChartControl();
                    if (chartControl == null)
                    {
                        return;
                    }

                    var chart = chartControl.Chart;
                    var orgDockStyle = chart.Dock;
                    var origWidth = chart.Width;
                    var origHeight = chart.Height;
                    var format = System.Windows.Forms.DataVisualization.Charting.ChartImageFormat.Jpeg;

                    // Docking is switched off first, because a docked chart's size follows its
                    // parent and the explicit width and height would not hold. The original dock
                    // and size are put back after saving.
                    chart.Dock = DockStyle.None;
                    chart.Width = width;
                    chart.Height = height;

                    chart.SaveImage(fileName, format);

                    chart.Dock = orgDockStyle;
                    chart.Width = origWidth;
                    chart.Height = origHeight;
                }
            }
            catch (Exception exc)
            {
                _errorMessage = exc.Message;
            }
        }

        /// <summary>
        /// Returns the chart as PNG bytes at its current size, or null on failure. This method has
        /// no catch of its own, so exceptions outside CreateChart reach the caller.
        /// </summary>
        public byte[] GetImageBytes(string chartXML)
        {
            int result = CreateChart(chartXML, false, true);
            if (result == 0)
            {
                ChartControl chartControl = GetChartControl();
                if (chartControl == null)
                {
                    return null;
                }

                var chart = chartControl.Chart;
                byte[] bytes;
                using (var stream = new System.IO.MemoryStream())
                {
                    chart.SaveImage(stream, System.Windows.Forms.DataVisualization.Charting.ChartImageFormat.Png);
                    bytes = stream.ToArray();
                }

                return bytes;
            }
            return null;
        }

        /// <summary>
        /// Produces "type : equation form" from the current trend line, or an empty string when
        /// there is no chart, rendering engine or trend line.
        /// </summary>
        public string GetTrendlineEquationForm()
        {
            ChartControl chartControl = GetChartControl();
            if (chartControl == null || chartControl.RenderingEngine == null || chartControl.RenderingEngine.TrendLine == null)
            {
                return "";
            }
            return string.Format("{0} : {1}", chartControl.RenderingEngine.TrendLine.TrendLineType,
                chartControl.RenderingEngine.TrendLine.EquationForm);
        }

        /// <summary>
        /// Serializes the rows of the data table as JSON, limited to the Name column and the
        /// columns named after the X and Y axis titles. For example, titles "Weight" and "Price"
        /// give one object per row with Name, Weight and Price. An empty string is returned if any
        /// of those columns is missing.
        /// </summary>
        public string GetHistoricalData()
        {
            ChartControl chartControl = GetChartControl();
            if (chartControl == null)
            {
                return "";
            }

            var json = string.Empty;
            var xAxisName = chartControl.ChartModel.m_axisX.m_title;
            var yAxisName = chartControl.ChartModel.m_axisY.m_title;

            var dt = chartControl.ChartModel.m_findingData.DataPoints;
            if (dt != null && dt.Columns.Contains("Name") && dt.Columns.Contains(xAxisName) && dt.Columns.Contains(yAxisName))
            {
                // ToTable(false, ...) keeps duplicate rows and takes the rows through the default
                // view's current filter and sort.
                json = JsonConvert.SerializeObject(dt.DefaultView.ToTable(false, "Name", xAxisName, yAxisName));
            }
            return json;
        }


        /// <summary>
        /// Print(true) shows the print dialog first. Without a chart, the failed access is caught
        /// and its message stored.
        /// </summary>
        public void PrintChart()
        {
            _errorMessage = "";
            try
            {
                 ChartControl chartControl = GetChartControl();
                chartControl.Chart.Printing.Print(true);
            }
            catch (System.Exception exc)
            {
                _errorMessage = exc.Message;
            }
        }

        /// <summary>
        /// As with printing, calling this before a chart exists only stores an exception message.
        /// </summary>
        public void CopyChart()
        {
            _errorMessage = "";
            try
            {
                 ChartControl chartControl = GetChartControl();
                Globals.CopyChartToClipboard(chartControl.Chart);
            }
            catch (System.Exception exc)
            {
                _errorMessage = exc.Message;
            }
        }

        /// <summary>
        /// Applies only when the configuration panel is installed; it calls the panel's header
        /// button handler twice with null sender and arguments, so that handler must accept nulls.
        /// </summary>
        public void ResizeChart()
        {
            _errorMessage = "";
            try
            {
                if (this.Controls.Count != 1)
                {
                    return;
                }

                Control control = this.Controls[0];

                if (control.GetType() == typeof(ChartAndConfigControl))
                {
                    ChartAndConfigControl chartAndConfigControl = (ChartAndConfigControl)control;
                    chartAndConfigControl.OnChartConfigurationHeaderButtonClick(null, null);
                    chartAndConfigControl.OnChartConfigurationHeaderButtonClick(null, null); 
                }

            }
            catch (System.Exception exc)
            {
                _errorMessage = exc.Message;
            }
        }

        /// <summary>
        /// Needs the configuration panel; with the bare chart it only sets the error text.
        /// </summary>
        public void SetChartConfiguration(string name, string value)
        {
            _errorMessage = "";
            try
            {
                ChartAndConfigControl chartAndConfigControl = GetChartAndConfigControl();

                if (chartAndConfigControl == null)
                {
                    _errorMessage = "No chart control available!";
                    return;
                }

                chartAndConfigControl.SetChartConfiguration(name, value);
            }
            catch (System.Exception exc)
            {
                _errorMessage = exc.Message;
            }

        }


        /// <summary>
        /// Returns an empty string both when the panel is missing and when reading fails; the error
        /// text distinguishes these from a genuinely empty value.
        /// </summary>
        public string GetChartConfiguration(string name)
        {
            _errorMessage = "";
            try
            {
                ChartAndConfigControl chartAndConfigControl = GetChartAndConfigControl();

                if (chartAndConfigControl == null)
                {
                    _errorMessage = "No chart control available!";
                    return "";
                }

                return chartAndConfigControl.GetChartConfiguration(name);
            }
            catch (System.Exception exc)
            {
                _errorMessage = exc.Message;
                return "";
            }
        }

        /// <summary>
        /// Follows the same rules as GetChartConfiguration, but reads a chart property by name.
        /// </summary>
        public string GetChartProperty(string name)
        {
            _errorMessage = "";
            try
            {
                ChartAndConfigControl chartAndConfigControl = GetChartAndConfigControl();

                if (chartAndConfigControl == null)
                {
                    _errorMessage = "No chart control available!";
                    return "";
                }

                return chartAndConfigControl.GetChartProperty(name);
            }
            catch (System.Exception exc)
            {
                _errorMessage = exc.Message;
                return "";
            }
        }
        /// <summary>
        /// Reflects only the latest call that reset it; GetImageBytes, GetTrendlineEquationForm and
        /// GetHistoricalData do not clear it themselves.
        /// </summary>
        public string GetErrorMessage()
        {
            return _errorMessage;
        }


        /// <summary>
        /// Registration passes the full key path, including the HKEY_CLASSES_ROOT prefix. The
        /// prefix is stripped so that the rest can be opened relative to Registry.ClassesRoot.
        /// </summary>
        [ComRegisterFunction]
        public static void RegisterClass(string i_Key)
        {
            StringBuilder sb = new StringBuilder(i_Key);
            sb.Replace(@"HKEY_CLASSES_ROOT\", "");


            // open the CLSID\{guid} key for write access
            RegistryKey k = Registry.ClassesRoot.OpenSubKey(sb.ToString(), true);

            // and create the Control Sub Key
            RegistryKey ctrl = k.CreateSubKey("Control");
            ctrl.Close();

            // next create the CodeBase entry - needed if not string named and GACced.
            RegistryKey inprocServer32 = k.OpenSubKey("InprocServer32", true);
            inprocServer32.SetValue("CodeBase", Assembly.GetExecutingAssembly().CodeBase);
            inprocServer32.Close();

            // finally close the main key
            k.Close();
        }

        /// <summary>
        /// Called to unregister the control with regasm.
        /// </summary>
        [ComUnregisterFunction]
        public static void UnregisterClass(string i_Key)
        {
            // Strips the HKEY_CLASSES_ROOT prefix in the same way as RegisterClass, so both
            // methods open the same CLSID key.
            StringBuilder sb = new StringBuilder(i_Key);
            sb.Replace(@"HKEY_CLASSES_ROOT\", "");
            // open HKCR\CLSID\{guid} for write access
            RegistryKey k = Registry.ClassesRoot.OpenSubKey(sb.ToString(), true);

            // Delete the 'Control' key, but don't throw an exception if it does not exist
            k.DeleteSubKey("Control", false);

            // next open up InprocServer32
            RegistryKey inprocServer32 = k.OpenSubKey("InprocServer32", true);

            // and delete the CodeBase value, again not throwing if missing
            inprocServer32.DeleteValue("CodeBase", false);

            // finally close the main key
            k.Close();
        }


        /// <summary>
        /// Disposes the designer container if one exists, then lets UserControl dispose the child
        /// controls it holds.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Sets font-based autoscaling and a default size of 868 by 538. The chart children are
        /// added later by CreateChart, not here.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "PRICEChartControl";
            this.Size = new System.Drawing.Size(868, 538);
            this.ResumeLayout(false);
        }

    }
}

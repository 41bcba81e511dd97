/*
 * A Windows Forms user control that hosts one chart and hands it, with a charts model and a
 * preview flag, to a rendering engine that fills it. The constructor builds the designer layout,
 * creates a default engine and model, and hooks the tooltip handler. Callers may swap the engine
 * or model through the properties before calling GenerateChart. The mouse-up handler opens a
 * context menu whose reset and copy actions are left to Globals, and the resize handler lays out
 * nested chart areas when every series is a doughnut.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;


using System.Data.OleDb;
using System.Windows.Forms.DataVisualization.Charting;
using Cursor = System.Windows.Forms.Cursor;




namespace VelvoMex {
    public class ChartControl : UserControl {


        /// <summary>
        /// The engine can be replaced through the property at any time. GenerateChart, GraphPoints
        /// and IsTrendlineValid all use whichever instance is set when they are called.
        /// </summary>
        private RenderingEngine _renderingEngine;
        private CChartsModel _chartsModel;

    
        // Flag indicating if it is a preview chart on the chart properties dialog.
        private bool _isPreview;

        private IContainer components;
        private Chart chart1;

        public RenderingEngine RenderingEngine {
            get {
                return _renderingEngine;
            }
            set {
                _renderingEngine = value;
            }
        }

        public CChartsModel ChartsModel {
            get {
                return _chartsModel;
            }
            set {
                _chartsModel = value;
            }
        }

        /// <summary>
        /// Exposes only the first model in the list. It returns null when no charts model is set or
        /// its list is empty.
        /// </summary>
        public CChartModel ChartModel {
            get {
                if (_chartsModel == null || _chartsModel.m_vChartModel.Count == 0) {
                    return null;
                } else {
                    return _chartsModel.m_vChartModel[0];
                }
                
            }
        }

        public bool isPreview {
            get {
                return _isPreview;
            }
            set {
                _isPreview = value;
            }
        }


        public ChartControl() {
            InitializeComponent();
            _renderingEngine = new RenderingEngine();
            _chartsModel = new CChartsModel();
            _isPreview = false;

            // The tooltip handler is wired here, while the MouseUp and Resize handlers are wired
            // in InitializeComponent.
            chart1.GetToolTipText += new EventHandler<ToolTipEventArgs>(Chart1_GetToolTipText);
        }


        /// <summary>
        /// Only the axis and tick-mark element types are handled. A second hit test at the same
        /// pixel, limited to data points, lets a point lying over an axis still show its own
        /// ToolTip. All other element types leave e.Text unchanged.
        /// </summary>
        private void Chart1_GetToolTipText(object sender, ToolTipEventArgs e) {
            //Check selected chart element and set tooltip text for it
            switch (e.HitTestResult.ChartElementType) {
                case ChartElementType.Axis:
                case ChartElementType.TickMarks:
                    HitTestResult result = chart1.HitTest(e.X, e.Y, ChartElementType.DataPoint);
                    if (result.ChartElementType == ChartElementType.DataPoint) {
                        e.Text = result.Series.Points[result.PointIndex].ToolTip;
                    }
                    break;
            }
        }

        public Chart Chart {
            get {
                return chart1;
            }
        }

        /// <summary>
        /// Returns early when the chart has no areas. Otherwise it applies the selection and zoom
        /// settings to the first area only.
        /// </summary>
        private void SetConfigration() {
            if (chart1.ChartAreas.Count == 0)
                return;

            ChartArea chartArea = chart1.ChartAreas[0];
            SetChartAreaSettting(chartArea);
        }

        // Set the cursor selection mode and Zoom function for a specific chart area
        private void SetChartAreaSettting(ChartArea chartArea) {
            // Enable range selection and zooming end user interface
            chartArea.CursorX.IsUserSelectionEnabled = true;
            chartArea.CursorY.IsUserSelectionEnabled = true;
            chartArea.AxisX.ScaleView.Zoomable = true;
            chartArea.AxisY.ScaleView.Zoomable = true;
        }

        public void GraphPoints() {

            // The dialog gets the live chart and engine rather than a copy of the points.
            GraphPointsForm dialog = new GraphPointsForm(chart1, _renderingEngine);
            Point point = Globals.GetDialogStartPosition();
            // An empty point from Globals keeps the form's default start position. Otherwise the
            // dialog opens at the given location.
            if (point.IsEmpty == false) {
                dialog.StartPosition = FormStartPosition.Manual;
                dialog.Location = point;
            }
            dialog.ShowDialog();

        }

        /// <summary>
        /// Check if a trendline can generate by function paramters in the RenderingEngine.
        /// </summary>
        public bool IsTrendlineValid() {

            // Returns false when either the engine or its trendline is null, so callers need no
            // null checks of their own.
            if (_renderingEngine==null)
                return false;

            if (_renderingEngine.TrendLine==null)
                return false;

           return _renderingEngine.TrendLine.IsValid();
        }




        public int GenerateChart() {
            // The engine's integer result is returned unchanged. RenderingEngine must be non-null
            // here, because unlike IsTrendlineValid this method does not check it.
            return _renderingEngine.GenerateChart(chart1, _chartsModel, _isPreview);
        }


        public static void ResetAxisMaximumAndMinimum(Chart chart, CChartModel chartModel, bool useActual) {


        }

        private void chart1_Resize(object sender, EventArgs e) {

            Chart chart = (Chart) sender;
            // this function only works when there is one chart are and one legend are.
            if (chart.Legends.Count!=1){
                return;
            }

            // simple process for doughnut only for now
            bool isDolnught=true;
            // If there are no series at all, the flag stays true and the doughnut layout still
            // runs.
            foreach(Series s in chart.Series){
                if (s.ChartType!=SeriesChartType.Doughnut){
                    isDolnught=false;
                    break;
                }
            }

            if (isDolnught==true){

                if (chart.Legends.Count==1 && chart.Legends[0].Enabled==true){
                    ElementPosition  legendPosition = chart.Legends[0].Position;
                    for(int i=0;i<chart.ChartAreas.Count;i++){
                        ChartArea chartArea=chart.ChartAreas[i];
                        // Area i gets the fraction i/count, so with two areas the fractions are 0
                        // and 0.5.
                        float percentage=(float) i/(float)chart.ChartAreas.Count;
                        float legendWidthPercentage=legendPosition.X-5;
                        
                        float legendHeightPercentage=100-legendPosition.Y;
                        if (legendWidthPercentage<0){
                            legendWidthPercentage=0;
                        }
                        if(legendHeightPercentage<0){
                            legendHeightPercentage=0;
                        }
                        // Worked example: a legend at X=80, Y=10 gives a width of 75 and a height
                        // of 90. Area 0 becomes 0,0 with size 75×90. Area 1 becomes 18.75,22.5
                        // with size 37.5×45, which is centred inside area 0 and so draws a
                        // concentric ring.
                        chartArea.Position.X=(legendWidthPercentage)*percentage/2;
                        chartArea.Position.Y=(legendHeightPercentage)*percentage/2;
                        chartArea.Position.Height=(legendHeightPercentage)*(1-percentage);
                        chartArea.Position.Width=(legendWidthPercentage)*(1-percentage);
                    }
                    
                } else {
                    // legend not enabled or hidden.
                    for(int i=0;i<chart.ChartAreas.Count;i++){
                        ChartArea chartArea=chart.ChartAreas[i];
                        float percentage=(float) i/(float)chart.ChartAreas.Count;
                        // With no visible legend, sizes scale from 100 percent. The offsets
                        // instead scale from each area's own inner plot size, so the areas are
                        // centred only when that inner plot fills its area.
                        chartArea.Position.X=(chartArea.InnerPlotPosition.Width)*percentage/2;
                        chartArea.Position.Y=(chartArea.InnerPlotPosition.Height)*percentage/2;
                        chartArea.Position.Height=100*(1-percentage);
                        chartArea.Position.Width= 100*(1-percentage);
                    }
                }

            }


        }

        private void chart1_MouseUp(object sender, MouseEventArgs e) {
            if (e.Button== MouseButtons.Right) {
                ChartMouseRightClicked();
            }
        }

        private void ChartMouseRightClicked() {

            // A new menu is built on every right click and placed at the cursor, converted to
            // chart client coordinates.
            ContextMenuStrip menu = new ContextMenuStrip();
            // Reset Chart
            ToolStripMenuItem resetChart = new ToolStripMenuItem("Reset Chart"); 
            resetChart.Click += new EventHandler(mnuResetChart_Click);
            menu.Items.AddRange(new ToolStripItem[] {resetChart });

            // Copy
            ToolStripMenuItem copy = new ToolStripMenuItem("Copy");
            copy.Click += new EventHandler(mnuCopyChart_Click);
            menu.Items.AddRange(new ToolStripItem[] { copy });

            Point pos = chart1.PointToClient(Cursor.Position);
            menu.Show(chart1, pos);
        }

        private void mnuResetChart_Click(Object sender, EventArgs e) {

            Globals.ResetChart(chart1);
        }

        private void mnuCopyChart_Click(object sender, EventArgs e) {
            Globals.CopyChartToClipboard(chart1);
        }

        protected override void Dispose(bool disposing) {
            // Only the designer components container is disposed here. The base call disposes the
            // child controls, including the chart.
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates exactly one area, legend and series, named ChartArea1, Legend1 and Series1.
        /// Until the engine adds more, the resize layout therefore sees a single area.
        /// </summary>
        private void InitializeComponent() {
            ChartArea chartArea1 = new ChartArea();
            Legend legend1 = new Legend();
            Series series1 = new Series();
            this.chart1 = new Chart();
            ((ISupportInitialize)(this.chart1)).BeginInit();
            this.SuspendLayout();
            // 
            // chart1
            // 
            chartArea1.Name = "ChartArea1";
            this.chart1.ChartAreas.Add(chartArea1);
            this.chart1.Dock = DockStyle.Fill;
            legend1.Name = "Legend1";
            this.chart1.Legends.Add(legend1);
            this.chart1.Location = new Point(0, 0);
            this.chart1.Name = "chart1";
            series1.ChartArea = "ChartArea1";
            series1.Legend = "Legend1";
            series1.Name = "Series1";
            this.chart1.Series.Add(series1);
            this.chart1.Size = new Size(668, 508);
            this.chart1.TabIndex = 0;
            this.chart1.Text = "chart1";
            this.chart1.MouseUp += new MouseEventHandler(this.chart1_MouseUp);
            this.chart1.Resize += new EventHandler(this.chart1_Resize);
            // 
            // ChartControl
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.chart1);
            this.Name = "ChartControl";
            this.Size = new Size(668, 508);
            ((ISupportInitialize)(this.chart1)).EndInit();
            this.ResumeLayout(false);
        }
    
    }
}

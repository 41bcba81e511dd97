using System.Windows.Forms;

namespace EvroRix
{
    partial class MultiCurveChartUserControl
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Windows.Forms.DataVisualization.Charting.ChartArea chartArea2 = new System.Windows.Forms.DataVisualization.Charting.ChartArea();
            System.Windows.Forms.DataVisualization.Charting.Legend legend2 = new System.Windows.Forms.DataVisualization.Charting.Legend();
            System.Windows.Forms.DataVisualization.Charting.Series series2 = new System.Windows.Forms.DataVisualization.Charting.Series();
            this.mySplitContainerMultiCurveChart = new EvroRix.MySplitContainer();
            this.kryptonHeaderGroupMultiCurveChart = new Krypton.Toolkit.KryptonHeaderGroup();
            this.buttonSpecHeaderGroupMultiCurveChart = new Krypton.Toolkit.ButtonSpecHeaderGroup();
            this.tableLayoutPanelMultiCurveEquation = new System.Windows.Forms.TableLayoutPanel();
            this.kryptonDataGridViewDependentVariable = new Krypton.Toolkit.KryptonDataGridView();
            this.textBoxRegressionEquation = new System.Windows.Forms.TextBox();
            this.kryptonLabelLinearModel = new Krypton.Toolkit.KryptonLabel();
            this.kryptonLabelDependentVariable = new Krypton.Toolkit.KryptonLabel();
            this.kryptonDataGridViewIndependentVariables = new Krypton.Toolkit.KryptonDataGridView();
            this.kryptonLabelIndependentVariables = new Krypton.Toolkit.KryptonLabel();
            this.chartMultiCurve = new System.Windows.Forms.DataVisualization.Charting.Chart();
            ((System.ComponentModel.ISupportInitialize)(this.mySplitContainerMultiCurveChart)).BeginInit();
            this.mySplitContainerMultiCurveChart.Panel1.SuspendLayout();
            this.mySplitContainerMultiCurveChart.Panel2.SuspendLayout();
            this.mySplitContainerMultiCurveChart.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupMultiCurveChart)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupMultiCurveChart.Panel)).BeginInit();
            this.kryptonHeaderGroupMultiCurveChart.Panel.SuspendLayout();
            this.kryptonHeaderGroupMultiCurveChart.SuspendLayout();
            this.tableLayoutPanelMultiCurveEquation.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonDataGridViewDependentVariable)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonDataGridViewIndependentVariables)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chartMultiCurve)).BeginInit();
            this.SuspendLayout();
            // 
            // mySplitContainerMultiCurveChart
            // 
            this.mySplitContainerMultiCurveChart.Cursor = System.Windows.Forms.Cursors.Default;
            this.mySplitContainerMultiCurveChart.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mySplitContainerMultiCurveChart.Location = new System.Drawing.Point(0, 0);
            this.mySplitContainerMultiCurveChart.Name = "mySplitContainerMultiCurveChart";
            this.mySplitContainerMultiCurveChart.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // mySplitContainerMultiCurveChart.Panel1
            // 
            this.mySplitContainerMultiCurveChart.Panel1.Controls.Add(this.kryptonHeaderGroupMultiCurveChart);
            // 
            // mySplitContainerMultiCurveChart.Panel2
            // 
            this.mySplitContainerMultiCurveChart.Panel2.Controls.Add(this.chartMultiCurve);
            this.mySplitContainerMultiCurveChart.Size = new System.Drawing.Size(551, 503);
            this.mySplitContainerMultiCurveChart.SplitterDistance = 186;
            this.mySplitContainerMultiCurveChart.TabIndex = 0;
            // 
            // kryptonHeaderGroupMultiCurveChart
            // 
            this.kryptonHeaderGroupMultiCurveChart.ButtonSpecs.AddRange(new Krypton.Toolkit.ButtonSpecHeaderGroup[] {
            this.buttonSpecHeaderGroupMultiCurveChart});
            this.kryptonHeaderGroupMultiCurveChart.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonHeaderGroupMultiCurveChart.HeaderVisibleSecondary = false;
            this.kryptonHeaderGroupMultiCurveChart.Location = new System.Drawing.Point(0, 0);
            this.kryptonHeaderGroupMultiCurveChart.Name = "kryptonHeaderGroupMultiCurveChart";
            // 
            // kryptonHeaderGroupMultiCurveChart.Panel
            // 
            this.kryptonHeaderGroupMultiCurveChart.Panel.Controls.Add(this.tableLayoutPanelMultiCurveEquation);
            this.kryptonHeaderGroupMultiCurveChart.Size = new System.Drawing.Size(551, 186);
            this.kryptonHeaderGroupMultiCurveChart.StateCommon.HeaderPrimary.Content.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.kryptonHeaderGroupMultiCurveChart.TabIndex = 0;
            this.kryptonHeaderGroupMultiCurveChart.ValuesPrimary.Heading = "MultiCurve Equation";
            this.kryptonHeaderGroupMultiCurveChart.ValuesPrimary.Image = null;
            // 
            // buttonSpecHeaderGroupMultiCurveChart
            // 
            this.buttonSpecHeaderGroupMultiCurveChart.Type = Krypton.Toolkit.PaletteButtonSpecStyle.ArrowUp;
            this.buttonSpecHeaderGroupMultiCurveChart.UniqueName = "89F41F08FA2B4B98579103242830EA44";
            // 
            // tableLayoutPanelMultiCurveEquation
            // 
            this.tableLayoutPanelMultiCurveEquation.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanelMultiCurveEquation.ColumnCount = 3;
            this.tableLayoutPanelMultiCurveEquation.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tableLayoutPanelMultiCurveEquation.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tableLayoutPanelMultiCurveEquation.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanelMultiCurveEquation.Controls.Add(this.kryptonDataGridViewDependentVariable, 0, 2);
            this.tableLayoutPanelMultiCurveEquation.Controls.Add(this.textBoxRegressionEquation, 1, 0);
            this.tableLayoutPanelMultiCurveEquation.Controls.Add(this.kryptonLabelLinearModel, 0, 0);
            this.tableLayoutPanelMultiCurveEquation.Controls.Add(this.kryptonLabelDependentVariable, 0, 1);
            this.tableLayoutPanelMultiCurveEquation.Controls.Add(this.kryptonDataGridViewIndependentVariables, 1, 2);
            this.tableLayoutPanelMultiCurveEquation.Controls.Add(this.kryptonLabelIndependentVariables, 2, 1);
            this.tableLayoutPanelMultiCurveEquation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelMultiCurveEquation.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelMultiCurveEquation.Name = "tableLayoutPanelMultiCurveEquation";
            this.tableLayoutPanelMultiCurveEquation.RowCount = 3;
            this.tableLayoutPanelMultiCurveEquation.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelMultiCurveEquation.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelMultiCurveEquation.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelMultiCurveEquation.Size = new System.Drawing.Size(549, 164);
            this.tableLayoutPanelMultiCurveEquation.TabIndex = 7;
            // 
            // kryptonDataGridViewDependentVariable
            // 
            this.kryptonDataGridViewDependentVariable.AllowUserToAddRows = false;
            this.kryptonDataGridViewDependentVariable.AllowUserToDeleteRows = false;
            this.kryptonDataGridViewDependentVariable.AllowUserToResizeRows = false;
            this.kryptonDataGridViewDependentVariable.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.kryptonDataGridViewDependentVariable.ColumnHeadersHeight = 30;
            this.kryptonDataGridViewDependentVariable.ColumnHeadersVisible = false;
            this.tableLayoutPanelMultiCurveEquation.SetColumnSpan(this.kryptonDataGridViewDependentVariable, 2);
            this.kryptonDataGridViewDependentVariable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonDataGridViewDependentVariable.Location = new System.Drawing.Point(3, 55);
            this.kryptonDataGridViewDependentVariable.Name = "kryptonDataGridViewDependentVariable";
            this.kryptonDataGridViewDependentVariable.ReadOnly = true;
            this.kryptonDataGridViewDependentVariable.RowHeadersVisible = false;
            this.kryptonDataGridViewDependentVariable.Size = new System.Drawing.Size(268, 106);
            this.kryptonDataGridViewDependentVariable.StateCommon.Background.Color1 = System.Drawing.Color.Transparent;
            this.kryptonDataGridViewDependentVariable.StateCommon.BackStyle = Krypton.Toolkit.PaletteBackStyle.ButtonCustom1;
            this.kryptonDataGridViewDependentVariable.TabIndex = 4;
            this.kryptonDataGridViewDependentVariable.TabStop = false;
            this.kryptonDataGridViewDependentVariable.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.kryptonDataGridViewDependentVariable_CellMouseDown);
            this.kryptonDataGridViewDependentVariable.CellMouseUp += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.kryptonDataGridViewDependentVariable_CellMouseUp);
            this.kryptonDataGridViewDependentVariable.DataBindingComplete += new System.Windows.Forms.DataGridViewBindingCompleteEventHandler(this.kryptonDataGridViewDependentVariable_DataBindingComplete);
            this.kryptonDataGridViewDependentVariable.Enter += new System.EventHandler(this.kryptonDataGridViewDependentVariable_Enter);
            this.kryptonDataGridViewDependentVariable.KeyDown += new System.Windows.Forms.KeyEventHandler(this.kryptonDataGridViewDependentVariable_KeyDown);
            this.kryptonDataGridViewDependentVariable.Leave += new System.EventHandler(this.kryptonDataGridViewDependentVariable_Leave);
            // 
            // textBoxRegressionEquation
            // 
            this.tableLayoutPanelMultiCurveEquation.SetColumnSpan(this.textBoxRegressionEquation, 2);
            this.textBoxRegressionEquation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxRegressionEquation.Location = new System.Drawing.Point(140, 3);
            this.textBoxRegressionEquation.Name = "textBoxRegressionEquation";
            this.textBoxRegressionEquation.ReadOnly = true;
            this.textBoxRegressionEquation.Size = new System.Drawing.Size(406, 20);
            this.textBoxRegressionEquation.TabIndex = 6;
            this.textBoxRegressionEquation.MouseEnter += new System.EventHandler(this.textBoxRegressionEquation_MouseEnter);
            this.textBoxRegressionEquation.MouseLeave += new System.EventHandler(this.textBoxRegressionEquation_MouseLeave);
            // 
            // kryptonLabelLinearModel
            // 
            this.kryptonLabelLinearModel.Location = new System.Drawing.Point(3, 3);
            this.kryptonLabelLinearModel.Name = "kryptonLabelLinearModel";
            this.kryptonLabelLinearModel.Size = new System.Drawing.Size(82, 20);
            this.kryptonLabelLinearModel.TabIndex = 5;
            this.kryptonLabelLinearModel.Values.Text = "Linear Model";
            // 
            // kryptonLabelDependentVariable
            // 
            this.tableLayoutPanelMultiCurveEquation.SetColumnSpan(this.kryptonLabelDependentVariable, 2);
            this.kryptonLabelDependentVariable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonLabelDependentVariable.Location = new System.Drawing.Point(3, 29);
            this.kryptonLabelDependentVariable.Name = "kryptonLabelDependentVariable";
            this.kryptonLabelDependentVariable.Size = new System.Drawing.Size(268, 20);
            this.kryptonLabelDependentVariable.TabIndex = 0;
            this.kryptonLabelDependentVariable.Values.Text = "Dependent Variable:";
            // 
            // kryptonDataGridViewIndependentVariables
            // 
            this.kryptonDataGridViewIndependentVariables.AllowUserToAddRows = false;
            this.kryptonDataGridViewIndependentVariables.AllowUserToDeleteRows = false;
            this.kryptonDataGridViewIndependentVariables.AllowUserToResizeRows = false;
            this.kryptonDataGridViewIndependentVariables.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.kryptonDataGridViewIndependentVariables.ColumnHeadersHeight = 30;
            this.kryptonDataGridViewIndependentVariables.ColumnHeadersVisible = false;
            this.kryptonDataGridViewIndependentVariables.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonDataGridViewIndependentVariables.Location = new System.Drawing.Point(277, 55);
            this.kryptonDataGridViewIndependentVariables.Name = "kryptonDataGridViewIndependentVariables";
            this.kryptonDataGridViewIndependentVariables.RowHeadersVisible = false;
            this.kryptonDataGridViewIndependentVariables.Size = new System.Drawing.Size(269, 106);
            this.kryptonDataGridViewIndependentVariables.StateCommon.Background.Color1 = System.Drawing.Color.Transparent;
            this.kryptonDataGridViewIndependentVariables.StateCommon.BackStyle = Krypton.Toolkit.PaletteBackStyle.ButtonCustom1;
            this.kryptonDataGridViewIndependentVariables.TabIndex = 2;
            this.kryptonDataGridViewIndependentVariables.TabStop = false;
            this.kryptonDataGridViewIndependentVariables.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.kryptonDataGridViewIndependentVariables_CellMouseDown);
            this.kryptonDataGridViewIndependentVariables.CellMouseMove += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.kryptonDataGridViewIndependentVariables_CellMouseMove);
            this.kryptonDataGridViewIndependentVariables.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.kryptonDataGridViewIndependentVariables_CellValueChanged);
            this.kryptonDataGridViewIndependentVariables.DataBindingComplete += new System.Windows.Forms.DataGridViewBindingCompleteEventHandler(this.kryptonDataGridViewIndependentVariables_DataBindingComplete);
            this.kryptonDataGridViewIndependentVariables.KeyDown += new System.Windows.Forms.KeyEventHandler(this.kryptonDataGridViewIndependentVariables_KeyDown);
            // 
            // kryptonLabelIndependentVariables
            // 
            this.kryptonLabelIndependentVariables.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonLabelIndependentVariables.Location = new System.Drawing.Point(277, 29);
            this.kryptonLabelIndependentVariables.Name = "kryptonLabelIndependentVariables";
            this.kryptonLabelIndependentVariables.Size = new System.Drawing.Size(269, 20);
            this.kryptonLabelIndependentVariables.TabIndex = 3;
            this.kryptonLabelIndependentVariables.Values.Text = "Independent Variables:";
            // 
            // chartMultiCurve
            // 
            chartArea2.Name = "ChartArea1";
            this.chartMultiCurve.ChartAreas.Add(chartArea2);
            this.chartMultiCurve.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chartMultiCurve.Enabled = true;
            legend2.Name = "Legend1";
            this.chartMultiCurve.Legends.Add(legend2);
            this.chartMultiCurve.Location = new System.Drawing.Point(0, 0);
            this.chartMultiCurve.Name = "chartMultiCurve";
            series2.ChartArea = "ChartArea1";
            series2.Legend = "Legend1";
            series2.Name = "Series1";
            this.chartMultiCurve.Series.Add(series2);
            this.chartMultiCurve.Size = new System.Drawing.Size(551, 312);
            this.chartMultiCurve.TabIndex = 0;
            this.chartMultiCurve.Text = "chart1";
            this.chartMultiCurve.PostPaint += new System.EventHandler<System.Windows.Forms.DataVisualization.Charting.ChartPaintEventArgs>(this.chartMultiCurve_PostPaint);
            this.chartMultiCurve.MouseUp += new System.Windows.Forms.MouseEventHandler(this.chartMultiCurve_MouseUp);
            // 
            // MultiCurveChartUserControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.mySplitContainerMultiCurveChart);
            this.Name = "MultiCurveChartUserControl";
            this.Size = new System.Drawing.Size(551, 503);
            this.mySplitContainerMultiCurveChart.Panel1.ResumeLayout(false);
            this.mySplitContainerMultiCurveChart.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.mySplitContainerMultiCurveChart)).EndInit();
            this.mySplitContainerMultiCurveChart.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupMultiCurveChart.Panel)).EndInit();
            this.kryptonHeaderGroupMultiCurveChart.Panel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupMultiCurveChart)).EndInit();
            this.kryptonHeaderGroupMultiCurveChart.ResumeLayout(false);
            this.tableLayoutPanelMultiCurveEquation.ResumeLayout(false);
            this.tableLayoutPanelMultiCurveEquation.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonDataGridViewDependentVariable)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonDataGridViewIndependentVariables)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chartMultiCurve)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
        private MySplitContainer mySplitContainerMultiCurveChart;
        private System.Windows.Forms.DataVisualization.Charting.Chart chartMultiCurve;
        private Krypton.Toolkit.KryptonHeaderGroup kryptonHeaderGroupMultiCurveChart;
        private Krypton.Toolkit.ButtonSpecHeaderGroup buttonSpecHeaderGroupMultiCurveChart;
        private Krypton.Toolkit.KryptonLabel kryptonLabelIndependentVariables;
        private Krypton.Toolkit.KryptonDataGridView kryptonDataGridViewIndependentVariables;
        private Krypton.Toolkit.KryptonLabel kryptonLabelDependentVariable;
        private Krypton.Toolkit.KryptonDataGridView kryptonDataGridViewDependentVariable;
        private TextBox textBoxRegressionEquation;
        private Krypton.Toolkit.KryptonLabel kryptonLabelLinearModel;
        private TableLayoutPanel tableLayoutPanelMultiCurveEquation;
    }
}

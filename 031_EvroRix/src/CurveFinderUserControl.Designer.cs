namespace EvroRix
{
  partial class CurveFinderUserControl
  {
    private System.ComponentModel.IContainer components = null;

    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      this.kryptonPanelCorrelation = new Krypton.Toolkit.KryptonPanel();
      this.mySplitContainerCurveFinder = new EvroRix.MySplitContainer();
      this.kryptonHeaderGroupCorrelationVar = new Krypton.Toolkit.KryptonHeaderGroup();
      this.buttonSpecCorrelationVarRight = new Krypton.Toolkit.ButtonSpecHeaderGroup();
      this.kryptonPanelCV = new Krypton.Toolkit.KryptonPanel();
      this.tableLayoutPanelLeft = new System.Windows.Forms.TableLayoutPanel();
      this.kryptonLabelDVInCF = new Krypton.Toolkit.KryptonLabel();
      this.checkedListBoxCorrelation = new Krypton.Toolkit.KryptonCheckedListBox();
      this.kryptonComboBoxDV = new Krypton.Toolkit.KryptonComboBox();
      this.kryptonLabelSIVInCF = new Krypton.Toolkit.KryptonLabel();
      this.mySplitContainerCurveEquationAndStatistics = new EvroRix.MySplitContainer();
      this.curveEquationInCurveFinder = new EvroRix.CurveEquationUserControl();
      this.kryptonHeaderGroupStatistics = new Krypton.Toolkit.KryptonHeaderGroup();
      this.buttonSpecHeaderGroupRanking = new Krypton.Toolkit.ButtonSpecHeaderGroup();
      this.kryptonDataGridViewCurveFinderStatistics = new Krypton.Toolkit.KryptonDataGridView();
      ((System.ComponentModel.ISupportInitialize)(this.kryptonPanelCorrelation)).BeginInit();
      this.kryptonPanelCorrelation.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.mySplitContainerCurveFinder)).BeginInit();
      this.mySplitContainerCurveFinder.Panel1.SuspendLayout();
      this.mySplitContainerCurveFinder.Panel2.SuspendLayout();
      this.mySplitContainerCurveFinder.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupCorrelationVar)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupCorrelationVar.Panel)).BeginInit();
      this.kryptonHeaderGroupCorrelationVar.Panel.SuspendLayout();
      this.kryptonHeaderGroupCorrelationVar.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.kryptonPanelCV)).BeginInit();
      this.kryptonPanelCV.SuspendLayout();
      this.tableLayoutPanelLeft.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.kryptonComboBoxDV)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.mySplitContainerCurveEquationAndStatistics)).BeginInit();
      this.mySplitContainerCurveEquationAndStatistics.Panel1.SuspendLayout();
      this.mySplitContainerCurveEquationAndStatistics.Panel2.SuspendLayout();
      this.mySplitContainerCurveEquationAndStatistics.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupStatistics)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupStatistics.Panel)).BeginInit();
      this.kryptonHeaderGroupStatistics.Panel.SuspendLayout();
      this.kryptonHeaderGroupStatistics.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.kryptonDataGridViewCurveFinderStatistics)).BeginInit();
      this.SuspendLayout();
      // 
      // kryptonPanelCorrelation
      // 
      this.kryptonPanelCorrelation.Controls.Add(this.mySplitContainerCurveFinder);
      this.kryptonPanelCorrelation.Dock = System.Windows.Forms.DockStyle.Fill;
      this.kryptonPanelCorrelation.Location = new System.Drawing.Point(0, 0);
      this.kryptonPanelCorrelation.Name = "kryptonPanelCorrelation";
      this.kryptonPanelCorrelation.Size = new System.Drawing.Size(966, 506);
      this.kryptonPanelCorrelation.TabIndex = 0;
      // 
      // mySplitContainerCurveFinder
      // 
      this.mySplitContainerCurveFinder.Cursor = System.Windows.Forms.Cursors.Default;
      this.mySplitContainerCurveFinder.Dock = System.Windows.Forms.DockStyle.Fill;
      this.mySplitContainerCurveFinder.Location = new System.Drawing.Point(0, 0);
      this.mySplitContainerCurveFinder.Name = "mySplitContainerCurveFinder";
      // 
      // mySplitContainerCurveFinder.Panel1
      // 
      this.mySplitContainerCurveFinder.Panel1.Controls.Add(this.kryptonHeaderGroupCorrelationVar);
      // 
      // mySplitContainerCurveFinder.Panel2
      // 
      this.mySplitContainerCurveFinder.Panel2.Controls.Add(this.mySplitContainerCurveEquationAndStatistics);
      this.mySplitContainerCurveFinder.Size = new System.Drawing.Size(966, 506);
      this.mySplitContainerCurveFinder.SplitterDistance = 286;
      this.mySplitContainerCurveFinder.TabIndex = 0;
      // 
      // kryptonHeaderGroupCorrelationVar
      // 
      this.kryptonHeaderGroupCorrelationVar.ButtonSpecs.AddRange(new Krypton.Toolkit.ButtonSpecHeaderGroup[] {
            this.buttonSpecCorrelationVarRight});
      this.kryptonHeaderGroupCorrelationVar.Dock = System.Windows.Forms.DockStyle.Fill;
      this.kryptonHeaderGroupCorrelationVar.HeaderVisibleSecondary = false;
      this.kryptonHeaderGroupCorrelationVar.Location = new System.Drawing.Point(0, 0);
      this.kryptonHeaderGroupCorrelationVar.Name = "kryptonHeaderGroupCorrelationVar";
      // 
      // kryptonHeaderGroupCorrelationVar.Panel
      // 
      this.kryptonHeaderGroupCorrelationVar.Panel.Controls.Add(this.kryptonPanelCV);
      this.kryptonHeaderGroupCorrelationVar.Size = new System.Drawing.Size(286, 506);
      this.kryptonHeaderGroupCorrelationVar.StateCommon.HeaderPrimary.Content.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.kryptonHeaderGroupCorrelationVar.TabIndex = 0;
      this.kryptonHeaderGroupCorrelationVar.ValuesPrimary.Heading = "Correlation Variables";
      this.kryptonHeaderGroupCorrelationVar.ValuesPrimary.Image = null;
      // 
      // buttonSpecCorrelationVarRight
      // 
      this.buttonSpecCorrelationVarRight.Type = Krypton.Toolkit.PaletteButtonSpecStyle.ArrowLeft;
      this.buttonSpecCorrelationVarRight.UniqueName = "6C487DEFA0CD4BAF80BF0FC29AECE0F5";
      // 
      // kryptonPanelCV
      // 
      this.kryptonPanelCV.Controls.Add(this.tableLayoutPanelLeft);
      this.kryptonPanelCV.Dock = System.Windows.Forms.DockStyle.Fill;
      this.kryptonPanelCV.Location = new System.Drawing.Point(0, 0);
      this.kryptonPanelCV.Name = "kryptonPanelCV";
      this.kryptonPanelCV.Size = new System.Drawing.Size(284, 484);
      this.kryptonPanelCV.TabIndex = 4;
      // 
      // tableLayoutPanelLeft
      // 
      this.tableLayoutPanelLeft.BackColor = System.Drawing.Color.Transparent;
      this.tableLayoutPanelLeft.ColumnCount = 2;
      this.tableLayoutPanelLeft.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40F));
      this.tableLayoutPanelLeft.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60F));
      this.tableLayoutPanelLeft.Controls.Add(this.kryptonLabelDVInCF, 0, 0);
      this.tableLayoutPanelLeft.Controls.Add(this.checkedListBoxCorrelation, 0, 2);
      this.tableLayoutPanelLeft.Controls.Add(this.kryptonComboBoxDV, 1, 0);
      this.tableLayoutPanelLeft.Controls.Add(this.kryptonLabelSIVInCF, 0, 1);
      this.tableLayoutPanelLeft.Dock = System.Windows.Forms.DockStyle.Fill;
      this.tableLayoutPanelLeft.Location = new System.Drawing.Point(0, 0);
      this.tableLayoutPanelLeft.Name = "tableLayoutPanelLeft";
      this.tableLayoutPanelLeft.RowCount = 3;
      this.tableLayoutPanelLeft.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanelLeft.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanelLeft.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.tableLayoutPanelLeft.Size = new System.Drawing.Size(284, 484);
      this.tableLayoutPanelLeft.TabIndex = 4;
      // 
      // kryptonLabelDVInCF
      // 
      this.kryptonLabelDVInCF.Dock = System.Windows.Forms.DockStyle.Fill;
      this.kryptonLabelDVInCF.Location = new System.Drawing.Point(0, 0);
      this.kryptonLabelDVInCF.Margin = new System.Windows.Forms.Padding(0);
      this.kryptonLabelDVInCF.Name = "kryptonLabelDVInCF";
      this.kryptonLabelDVInCF.Size = new System.Drawing.Size(113, 21);
      this.kryptonLabelDVInCF.StateCommon.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.kryptonLabelDVInCF.TabIndex = 1;
      this.kryptonLabelDVInCF.Values.Text = "Dependent Variable:";
      // 
      // checkedListBoxCorrelation
      // 
      this.checkedListBoxCorrelation.CheckOnClick = true;
      this.tableLayoutPanelLeft.SetColumnSpan(this.checkedListBoxCorrelation, 2);
      this.checkedListBoxCorrelation.Dock = System.Windows.Forms.DockStyle.Fill;
      this.checkedListBoxCorrelation.Enabled = false;
      this.checkedListBoxCorrelation.Location = new System.Drawing.Point(0, 37);
      this.checkedListBoxCorrelation.Margin = new System.Windows.Forms.Padding(0);
      this.checkedListBoxCorrelation.Name = "checkedListBoxCorrelation";
      this.checkedListBoxCorrelation.Size = new System.Drawing.Size(284, 447);
      this.checkedListBoxCorrelation.TabIndex = 0;
      this.checkedListBoxCorrelation.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.checkedListBoxCorrelation_ItemCheck);
      // 
      // kryptonComboBoxDV
      // 
      this.kryptonComboBoxDV.Dock = System.Windows.Forms.DockStyle.Fill;
      this.kryptonComboBoxDV.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.kryptonComboBoxDV.DropDownWidth = 163;
      this.kryptonComboBoxDV.Enabled = false;
      this.kryptonComboBoxDV.Location = new System.Drawing.Point(113, 0);
      this.kryptonComboBoxDV.Margin = new System.Windows.Forms.Padding(0);
      this.kryptonComboBoxDV.Name = "kryptonComboBoxDV";
      this.kryptonComboBoxDV.Size = new System.Drawing.Size(171, 21);
      this.kryptonComboBoxDV.TabIndex = 3;
      this.kryptonComboBoxDV.SelectedIndexChanged += new System.EventHandler(this.kryptonComboBoxDV_SelectedIndexChanged);
      this.kryptonComboBoxDV.SelectionChangeCommitted += new System.EventHandler(this.kryptonComboBoxDV_SelectionChangeCommitted);
      // 
      // kryptonLabelSIVInCF
      // 
      this.tableLayoutPanelLeft.SetColumnSpan(this.kryptonLabelSIVInCF, 2);
      this.kryptonLabelSIVInCF.Dock = System.Windows.Forms.DockStyle.Fill;
      this.kryptonLabelSIVInCF.Location = new System.Drawing.Point(0, 21);
      this.kryptonLabelSIVInCF.Margin = new System.Windows.Forms.Padding(0);
      this.kryptonLabelSIVInCF.Name = "kryptonLabelSIVInCF";
      this.kryptonLabelSIVInCF.Size = new System.Drawing.Size(284, 16);
      this.kryptonLabelSIVInCF.StateCommon.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.kryptonLabelSIVInCF.TabIndex = 2;
      this.kryptonLabelSIVInCF.Values.Text = "Selected Independent Variables:";
      // 
      // mySplitContainerCurveEquationAndStatistics
      // 
      this.mySplitContainerCurveEquationAndStatistics.Cursor = System.Windows.Forms.Cursors.Default;
      this.mySplitContainerCurveEquationAndStatistics.Dock = System.Windows.Forms.DockStyle.Fill;
      this.mySplitContainerCurveEquationAndStatistics.Location = new System.Drawing.Point(0, 0);
      this.mySplitContainerCurveEquationAndStatistics.Name = "mySplitContainerCurveEquationAndStatistics";
      // 
      // mySplitContainerCurveEquationAndStatistics.Panel1
      // 
      this.mySplitContainerCurveEquationAndStatistics.Panel1.Controls.Add(this.curveEquationInCurveFinder);
      // 
      // mySplitContainerCurveEquationAndStatistics.Panel2
      // 
      this.mySplitContainerCurveEquationAndStatistics.Panel2.Controls.Add(this.kryptonHeaderGroupStatistics);
      this.mySplitContainerCurveEquationAndStatistics.Size = new System.Drawing.Size(676, 506);
      this.mySplitContainerCurveEquationAndStatistics.SplitterDistance = 424;
      this.mySplitContainerCurveEquationAndStatistics.TabIndex = 0;
      // 
      // curveEquationInCurveFinder
      // 
      this.curveEquationInCurveFinder.Dock = System.Windows.Forms.DockStyle.Fill;
      this.curveEquationInCurveFinder.Location = new System.Drawing.Point(0, 0);
      this.curveEquationInCurveFinder.Name = "curveEquationInCurveFinder";
      this.curveEquationInCurveFinder.PageTitle = "";
      this.curveEquationInCurveFinder.Size = new System.Drawing.Size(424, 506);
      this.curveEquationInCurveFinder.TabIndex = 0;
      this.curveEquationInCurveFinder.Visible = false;
      // 
      // kryptonHeaderGroupStatistics
      // 
      this.kryptonHeaderGroupStatistics.ButtonSpecs.AddRange(new Krypton.Toolkit.ButtonSpecHeaderGroup[] {
            this.buttonSpecHeaderGroupRanking});
      this.kryptonHeaderGroupStatistics.Dock = System.Windows.Forms.DockStyle.Fill;
      this.kryptonHeaderGroupStatistics.HeaderVisibleSecondary = false;
      this.kryptonHeaderGroupStatistics.Location = new System.Drawing.Point(0, 0);
      this.kryptonHeaderGroupStatistics.Name = "kryptonHeaderGroupStatistics";
      // 
      // kryptonHeaderGroupStatistics.Panel
      // 
      this.kryptonHeaderGroupStatistics.Panel.Controls.Add(this.kryptonDataGridViewCurveFinderStatistics);
      this.kryptonHeaderGroupStatistics.Size = new System.Drawing.Size(248, 506);
      this.kryptonHeaderGroupStatistics.StateCommon.HeaderPrimary.Content.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.kryptonHeaderGroupStatistics.TabIndex = 0;
      this.kryptonHeaderGroupStatistics.ValuesPrimary.Heading = "Statistics";
      this.kryptonHeaderGroupStatistics.ValuesPrimary.Image = null;
      // 
      // buttonSpecHeaderGroupRanking
      // 
      this.buttonSpecHeaderGroupRanking.Type = Krypton.Toolkit.PaletteButtonSpecStyle.ArrowRight;
      this.buttonSpecHeaderGroupRanking.UniqueName = "356956009B17443C6FA25C5847EE0350";
      // 
      // kryptonDataGridViewCurveFinderStatistics
      // 
      this.kryptonDataGridViewCurveFinderStatistics.AllowUserToAddRows = false;
      this.kryptonDataGridViewCurveFinderStatistics.AllowUserToDeleteRows = false;
      this.kryptonDataGridViewCurveFinderStatistics.AllowUserToResizeRows = false;
      this.kryptonDataGridViewCurveFinderStatistics.ColumnHeadersHeight = 30;
      this.kryptonDataGridViewCurveFinderStatistics.Dock = System.Windows.Forms.DockStyle.Fill;
      this.kryptonDataGridViewCurveFinderStatistics.Location = new System.Drawing.Point(0, 0);
      this.kryptonDataGridViewCurveFinderStatistics.Name = "kryptonDataGridViewCurveFinderStatistics";
      this.kryptonDataGridViewCurveFinderStatistics.ReadOnly = true;
      this.kryptonDataGridViewCurveFinderStatistics.RowHeadersVisible = false;
      this.kryptonDataGridViewCurveFinderStatistics.Size = new System.Drawing.Size(246, 484);
      this.kryptonDataGridViewCurveFinderStatistics.TabIndex = 0;
      this.kryptonDataGridViewCurveFinderStatistics.DataSourceChanged += new System.EventHandler(this.kryptonDataGridViewCurveFinderStatistics_DataSourceChanged);
      this.kryptonDataGridViewCurveFinderStatistics.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.kryptonDataGridViewCurveFinderStatistics_CellMouseDown);
      this.kryptonDataGridViewCurveFinderStatistics.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.kryptonDataGridViewCurveFinderStatistics_ColumnHeaderMouseClick);
      this.kryptonDataGridViewCurveFinderStatistics.KeyDown += new System.Windows.Forms.KeyEventHandler(this.kryptonDataGridViewCurveFinderStatistics_KeyDown);
      // 
      // CurveFinderUserControl
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.kryptonPanelCorrelation);
      this.Name = "CurveFinderUserControl";
      this.Size = new System.Drawing.Size(966, 506);
      ((System.ComponentModel.ISupportInitialize)(this.kryptonPanelCorrelation)).EndInit();
      this.kryptonPanelCorrelation.ResumeLayout(false);
      this.mySplitContainerCurveFinder.Panel1.ResumeLayout(false);
      this.mySplitContainerCurveFinder.Panel2.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.mySplitContainerCurveFinder)).EndInit();
      this.mySplitContainerCurveFinder.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupCorrelationVar.Panel)).EndInit();
      this.kryptonHeaderGroupCorrelationVar.Panel.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupCorrelationVar)).EndInit();
      this.kryptonHeaderGroupCorrelationVar.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.kryptonPanelCV)).EndInit();
      this.kryptonPanelCV.ResumeLayout(false);
      this.tableLayoutPanelLeft.ResumeLayout(false);
      this.tableLayoutPanelLeft.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.kryptonComboBoxDV)).EndInit();
      this.mySplitContainerCurveEquationAndStatistics.Panel1.ResumeLayout(false);
      this.mySplitContainerCurveEquationAndStatistics.Panel2.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.mySplitContainerCurveEquationAndStatistics)).EndInit();
      this.mySplitContainerCurveEquationAndStatistics.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupStatistics.Panel)).EndInit();
      this.kryptonHeaderGroupStatistics.Panel.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupStatistics)).EndInit();
      this.kryptonHeaderGroupStatistics.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.kryptonDataGridViewCurveFinderStatistics)).EndInit();
      this.ResumeLayout(false);
    }

    private Krypton.Toolkit.KryptonPanel kryptonPanelCorrelation;
    private MySplitContainer mySplitContainerCurveFinder;
    private Krypton.Toolkit.KryptonHeaderGroup kryptonHeaderGroupCorrelationVar;
    private Krypton.Toolkit.ButtonSpecHeaderGroup buttonSpecCorrelationVarRight;
    private MySplitContainer mySplitContainerCurveEquationAndStatistics;
    private Krypton.Toolkit.KryptonHeaderGroup kryptonHeaderGroupStatistics;
    private Krypton.Toolkit.ButtonSpecHeaderGroup buttonSpecHeaderGroupRanking;
    private Krypton.Toolkit.KryptonDataGridView kryptonDataGridViewCurveFinderStatistics;
    private CurveEquationUserControl curveEquationInCurveFinder;
    private Krypton.Toolkit.KryptonCheckedListBox checkedListBoxCorrelation;
    private Krypton.Toolkit.KryptonComboBox kryptonComboBoxDV;
    private Krypton.Toolkit.KryptonLabel kryptonLabelSIVInCF;
    private Krypton.Toolkit.KryptonLabel kryptonLabelDVInCF;
    private Krypton.Toolkit.KryptonPanel kryptonPanelCV;
    private System.Windows.Forms.TableLayoutPanel tableLayoutPanelLeft;
  }
}

namespace EvroRix
{
    partial class ImportValidationForm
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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ImportValidationForm));
            this.kryptonManager = new Krypton.Toolkit.KryptonManager(this.components);
            this.kryptonPaletteOffice2010Blue = new Krypton.Toolkit.KryptonCustomPaletteBase(this.components);
            this.kryptonPaletteSparkleOrange = new Krypton.Toolkit.KryptonCustomPaletteBase(this.components);
            this.workbookViewDataGrid = new SpreadsheetGear.Windows.Forms.WorkbookView();
            this.tableLayoutPanelError = new System.Windows.Forms.TableLayoutPanel();
            this.kryptonButtonAction = new Krypton.Toolkit.KryptonButton();
            this.kryptonDataGridViewValidation = new Krypton.Toolkit.KryptonDataGridView();
            this.kryptonButtonCancel = new Krypton.Toolkit.KryptonButton();
            this.kryptonLabelValidationErrorCorrection = new Krypton.Toolkit.KryptonLabel();
            this.kryptonSplitContainer1 = new Krypton.Toolkit.KryptonSplitContainer();
            this.tableLayoutPanelError.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonDataGridViewValidation)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonSplitContainer1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonSplitContainer1.Panel1)).BeginInit();
            this.kryptonSplitContainer1.Panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonSplitContainer1.Panel2)).BeginInit();
            this.kryptonSplitContainer1.Panel2.SuspendLayout();
            this.kryptonSplitContainer1.SuspendLayout();
            this.SuspendLayout();
            // 
            // kryptonManager
            // 
            this.kryptonManager.GlobalPalette = this.kryptonPaletteOffice2010Blue;
            this.kryptonManager.GlobalPaletteMode = Krypton.Toolkit.PaletteMode.Custom;
            // 
            // kryptonPaletteOffice2010Blue
            // 
            this.kryptonPaletteOffice2010Blue.BaseFont = new System.Drawing.Font("Segoe UI", 9F);
            this.kryptonPaletteOffice2010Blue.BaseFontSize = 9F;
            this.kryptonPaletteOffice2010Blue.BasePaletteType = Krypton.Toolkit.BasePaletteType.Custom;
            this.kryptonPaletteOffice2010Blue.ThemeName = "";
            this.kryptonPaletteOffice2010Blue.UseKryptonFileDialogs = true;
            // 
            // kryptonPaletteSparkleOrange
            // 
            this.kryptonPaletteSparkleOrange.BaseFont = new System.Drawing.Font("Segoe UI", 9F);
            this.kryptonPaletteSparkleOrange.BaseFontSize = 9F;
            this.kryptonPaletteSparkleOrange.BasePaletteType = Krypton.Toolkit.BasePaletteType.Custom;
            this.kryptonPaletteSparkleOrange.ThemeName = "";
            this.kryptonPaletteSparkleOrange.UseKryptonFileDialogs = true;
            // 
            // workbookViewDataGrid
            // 
            this.workbookViewDataGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.workbookViewDataGrid.FormulaBar = null;
            this.workbookViewDataGrid.Location = new System.Drawing.Point(0, 0);
            this.workbookViewDataGrid.Name = "workbookViewDataGrid";
            this.workbookViewDataGrid.Size = new System.Drawing.Size(1053, 471);
            this.workbookViewDataGrid.TabIndex = 0;
            this.workbookViewDataGrid.WorkbookSetState = resources.GetString("workbookViewDataGrid.WorkbookSetState");
            this.workbookViewDataGrid.CellBeginEdit += new SpreadsheetGear.Windows.Forms.CellBeginEditEventHandler(this.workbookViewDataGrid_CellBeginEdit);
            this.workbookViewDataGrid.CellEndEdit += new SpreadsheetGear.Windows.Forms.CellEndEditEventHandler(this.workbookViewDataGrid_CellEndEdit);
            // 
            // tableLayoutPanelError
            // 
            this.tableLayoutPanelError.ColumnCount = 3;
            this.tableLayoutPanelError.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 75F));
            this.tableLayoutPanelError.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15F));
            this.tableLayoutPanelError.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10F));
            this.tableLayoutPanelError.Controls.Add(this.kryptonButtonAction, 1, 2);
            this.tableLayoutPanelError.Controls.Add(this.kryptonDataGridViewValidation, 0, 1);
            this.tableLayoutPanelError.Controls.Add(this.kryptonButtonCancel, 2, 2);
            this.tableLayoutPanelError.Controls.Add(this.kryptonLabelValidationErrorCorrection, 0, 0);
            this.tableLayoutPanelError.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelError.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelError.Name = "tableLayoutPanelError";
            this.tableLayoutPanelError.RowCount = 3;
            this.tableLayoutPanelError.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanelError.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelError.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40F));
            this.tableLayoutPanelError.Size = new System.Drawing.Size(1053, 194);
            this.tableLayoutPanelError.TabIndex = 5;
            // 
            // kryptonButtonAction
            // 
            this.kryptonButtonAction.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonButtonAction.Location = new System.Drawing.Point(792, 157);
            this.kryptonButtonAction.Name = "kryptonButtonAction";
            this.kryptonButtonAction.Size = new System.Drawing.Size(151, 34);
            this.kryptonButtonAction.TabIndex = 3;
            this.kryptonButtonAction.Visible = false;
            this.kryptonButtonAction.Click += new System.EventHandler(this.kryptonButtonAction_Click);
            // 
            // kryptonDataGridViewValidation
            // 
            this.kryptonDataGridViewValidation.AllowUserToAddRows = false;
            this.kryptonDataGridViewValidation.AllowUserToDeleteRows = false;
            this.kryptonDataGridViewValidation.AllowUserToResizeRows = false;
            this.kryptonDataGridViewValidation.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.kryptonDataGridViewValidation.ColumnHeadersHeight = 30;
            this.tableLayoutPanelError.SetColumnSpan(this.kryptonDataGridViewValidation, 3);
            this.kryptonDataGridViewValidation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonDataGridViewValidation.Location = new System.Drawing.Point(3, 33);
            this.kryptonDataGridViewValidation.Name = "kryptonDataGridViewValidation";
            this.kryptonDataGridViewValidation.ReadOnly = true;
            this.kryptonDataGridViewValidation.RowHeadersVisible = false;
            this.kryptonDataGridViewValidation.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.kryptonDataGridViewValidation.Size = new System.Drawing.Size(1047, 118);
            this.kryptonDataGridViewValidation.TabIndex = 2;
            this.kryptonDataGridViewValidation.TabStop = false;
            this.kryptonDataGridViewValidation.CellMouseUp += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.kryptonDataGridViewValidation_CellMouseUp);
            this.kryptonDataGridViewValidation.DataBindingComplete += new System.Windows.Forms.DataGridViewBindingCompleteEventHandler(this.kryptonDataGridViewValidation_DataBindingComplete);
            // 
            // kryptonButtonCancel
            // 
            this.kryptonButtonCancel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonButtonCancel.Location = new System.Drawing.Point(949, 157);
            this.kryptonButtonCancel.Name = "kryptonButtonCancel";
            this.kryptonButtonCancel.Size = new System.Drawing.Size(101, 34);
            this.kryptonButtonCancel.TabIndex = 4;
            this.kryptonButtonCancel.Values.Text = "Cancel";
            this.kryptonButtonCancel.Click += new System.EventHandler(this.kryptonButtonCancel_Click);
            // 
            // kryptonLabelValidationErrorCorrection
            // 
            this.kryptonLabelValidationErrorCorrection.Location = new System.Drawing.Point(3, 3);
            this.kryptonLabelValidationErrorCorrection.Name = "kryptonLabelValidationErrorCorrection";
            this.kryptonLabelValidationErrorCorrection.Size = new System.Drawing.Size(214, 23);
            this.kryptonLabelValidationErrorCorrection.StateCommon.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.kryptonLabelValidationErrorCorrection.TabIndex = 1;
            this.kryptonLabelValidationErrorCorrection.Values.Text = "Validation Error Correction";
            // 
            // kryptonSplitContainer1
            // 
            this.kryptonSplitContainer1.Cursor = System.Windows.Forms.Cursors.Default;
            this.kryptonSplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonSplitContainer1.Location = new System.Drawing.Point(0, 0);
            this.kryptonSplitContainer1.Name = "kryptonSplitContainer1";
            this.kryptonSplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // kryptonSplitContainer1.Panel1
            // 
            this.kryptonSplitContainer1.Panel1.Controls.Add(this.workbookViewDataGrid);
            // 
            // kryptonSplitContainer1.Panel2
            // 
            this.kryptonSplitContainer1.Panel2.Controls.Add(this.tableLayoutPanelError);
            this.kryptonSplitContainer1.Size = new System.Drawing.Size(1053, 670);
            this.kryptonSplitContainer1.SplitterDistance = 471;
            this.kryptonSplitContainer1.TabIndex = 1;
            // 
            // ImportValidationForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1053, 670);
            this.Controls.Add(this.kryptonSplitContainer1);
            this.Name = "ImportValidationForm";
            this.Text = "Import Validation";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.ImportValidation_FormClosing);
            this.tableLayoutPanelError.ResumeLayout(false);
            this.tableLayoutPanelError.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonDataGridViewValidation)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonSplitContainer1.Panel1)).EndInit();
            this.kryptonSplitContainer1.Panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonSplitContainer1.Panel2)).EndInit();
            this.kryptonSplitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonSplitContainer1)).EndInit();
            this.kryptonSplitContainer1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private Krypton.Toolkit.KryptonManager kryptonManager;
        private Krypton.Toolkit.KryptonCustomPaletteBase kryptonPaletteSparkleOrange;
        private SpreadsheetGear.Windows.Forms.WorkbookView workbookViewDataGrid;
        private Krypton.Toolkit.KryptonLabel kryptonLabelValidationErrorCorrection;
        private Krypton.Toolkit.KryptonButton kryptonButtonAction;
        private Krypton.Toolkit.KryptonDataGridView kryptonDataGridViewValidation;
        private Krypton.Toolkit.KryptonButton kryptonButtonCancel;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelError;
        private Krypton.Toolkit.KryptonSplitContainer kryptonSplitContainer1;
        private Krypton.Toolkit.KryptonCustomPaletteBase kryptonPaletteOffice2010Blue;
    }
}

namespace TruePlanningXLAddin.GUI
{
    partial class TpXlPrefs
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.GroupBox gb_InpMet;
        private System.Windows.Forms.CheckBox ckbx_OnlyUpdateOutputsOnCalculate;
        private System.Windows.Forms.CheckBox ckbx_OnlyUpdateOutputsOnOpen;
        private System.Windows.Forms.CheckBox ckbx_FormatTF;
        private System.Windows.Forms.CheckBox ckbx_PreserveFormulas;
        private System.Windows.Forms.CheckBox ckbx_IncAllInp;
        private System.Windows.Forms.Button btn_SelectInpMet;
        private System.Windows.Forms.GroupBox gb_SheetMgmt;
        private System.Windows.Forms.CheckBox ckbx_Notes;
        private System.Windows.Forms.CheckBox ckbx_Attributes;
        private System.Windows.Forms.CheckBox ckbx_Pivot;
        private System.Windows.Forms.CheckBox ckbx_RiskData;
        private System.Windows.Forms.CheckBox ckbx_SchedData;
        private System.Windows.Forms.CheckBox ckbx_Escalations;
        private System.Windows.Forms.CheckBox ckbx_WkshtSets;
        private System.Windows.Forms.CheckBox ckbx_ProjProperties;
        private System.Windows.Forms.GroupBox gb_Calculators;
        private System.Windows.Forms.Button btn_CalcSelect;
        private System.Windows.Forms.GroupBox gb_CreateSheet;
        private System.Windows.Forms.Button btn_CreateSheetCalc;
        private System.Windows.Forms.Button btn_CreateSheetCO;
        private System.Windows.Forms.Button btn_Cancel;
        private System.Windows.Forms.Button btn_OK;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Button btn_CalibSetup;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TpXlPrefs));
            this.gb_InpMet = new System.Windows.Forms.GroupBox();
            this.ckbx_OnlyUpdateOutputsOnCalculate = new System.Windows.Forms.CheckBox();
            this.ckbx_OnlyUpdateOutputsOnOpen = new System.Windows.Forms.CheckBox();
            this.ckbx_FormatTF = new System.Windows.Forms.CheckBox();
            this.ckbx_PreserveFormulas = new System.Windows.Forms.CheckBox();
            this.ckbx_IncAllInp = new System.Windows.Forms.CheckBox();
            this.btn_SelectInpMet = new System.Windows.Forms.Button();
            this.gb_SheetMgmt = new System.Windows.Forms.GroupBox();
            this.ckbx_Notes = new System.Windows.Forms.CheckBox();
            this.ckbx_Attributes = new System.Windows.Forms.CheckBox();
            this.ckbx_Pivot = new System.Windows.Forms.CheckBox();
            this.ckbx_RiskData = new System.Windows.Forms.CheckBox();
            this.ckbx_SchedData = new System.Windows.Forms.CheckBox();
            this.ckbx_Escalations = new System.Windows.Forms.CheckBox();
            this.ckbx_WkshtSets = new System.Windows.Forms.CheckBox();
            this.ckbx_ProjProperties = new System.Windows.Forms.CheckBox();
            this.gb_Calculators = new System.Windows.Forms.GroupBox();
            this.btn_CalcSelect = new System.Windows.Forms.Button();
            this.gb_CreateSheet = new System.Windows.Forms.GroupBox();
            this.btn_CreateSheetCalc = new System.Windows.Forms.Button();
            this.btn_CreateSheetCO = new System.Windows.Forms.Button();
            this.btn_Cancel = new System.Windows.Forms.Button();
            this.btn_OK = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.btn_CalibSetup = new System.Windows.Forms.Button();
            this.gb_InpMet.SuspendLayout();
            this.gb_SheetMgmt.SuspendLayout();
            this.gb_Calculators.SuspendLayout();
            this.gb_CreateSheet.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // gb_InpMet
            // 
            this.gb_InpMet.Controls.Add(this.ckbx_OnlyUpdateOutputsOnCalculate);
            this.gb_InpMet.Controls.Add(this.ckbx_OnlyUpdateOutputsOnOpen);
            this.gb_InpMet.Controls.Add(this.ckbx_FormatTF);
            this.gb_InpMet.Controls.Add(this.ckbx_PreserveFormulas);
            this.gb_InpMet.Controls.Add(this.ckbx_IncAllInp);
            this.gb_InpMet.Controls.Add(this.btn_SelectInpMet);
            this.gb_InpMet.Location = new System.Drawing.Point(12, 12);
            this.gb_InpMet.Name = "gb_InpMet";
            this.gb_InpMet.Size = new System.Drawing.Size(183, 234);
            this.gb_InpMet.TabIndex = 0;
            this.gb_InpMet.TabStop = false;
            this.gb_InpMet.Text = "Inputs / Metrics";
            // 
            // ckbx_OnlyUpdateOutputsOnCalculate
            // 
            this.ckbx_OnlyUpdateOutputsOnCalculate.AutoSize = true;
            this.ckbx_OnlyUpdateOutputsOnCalculate.Location = new System.Drawing.Point(6, 179);
            this.ckbx_OnlyUpdateOutputsOnCalculate.Name = "ckbx_OnlyUpdateOutputsOnCalculate";
            this.ckbx_OnlyUpdateOutputsOnCalculate.Size = new System.Drawing.Size(146, 17);
            this.ckbx_OnlyUpdateOutputsOnCalculate.TabIndex = 4;
            this.ckbx_OnlyUpdateOutputsOnCalculate.Text = "Only Update Outputs on Calculate - US";
            this.ckbx_OnlyUpdateOutputsOnCalculate.UseVisualStyleBackColor = true;
            // 
            // ckbx_OnlyUpdateOutputsOnOpen
            // 
            this.ckbx_OnlyUpdateOutputsOnOpen.AutoSize = true;
            this.ckbx_OnlyUpdateOutputsOnOpen.Location = new System.Drawing.Point(6, 213);
            this.ckbx_OnlyUpdateOutputsOnOpen.Name = "ckbx_OnlyUpdateOutputsOnOpen";
            this.ckbx_OnlyUpdateOutputsOnOpen.Size = new System.Drawing.Size(146, 17);
            this.ckbx_OnlyUpdateOutputsOnOpen.TabIndex = 4;
            this.ckbx_OnlyUpdateOutputsOnOpen.Text = "Only Update Outputs on Open - US";
            this.ckbx_OnlyUpdateOutputsOnOpen.UseVisualStyleBackColor = true;
            // 
            // ckbx_FormatTF
            // 
            this.ckbx_FormatTF.AutoSize = true;
            this.ckbx_FormatTF.Location = new System.Drawing.Point(6, 145);
            this.ckbx_FormatTF.Name = "ckbx_FormatTF";
            this.ckbx_FormatTF.Size = new System.Drawing.Size(137, 17);
            this.ckbx_FormatTF.TabIndex = 3;
            this.ckbx_FormatTF.Text = "Format for EvroRix";
            this.ckbx_FormatTF.UseVisualStyleBackColor = true;
            // 
            // ckbx_PreserveFormulas
            // 
            this.ckbx_PreserveFormulas.AutoSize = true;
            this.ckbx_PreserveFormulas.Location = new System.Drawing.Point(6, 111);
            this.ckbx_PreserveFormulas.Name = "ckbx_PreserveFormulas";
            this.ckbx_PreserveFormulas.Size = new System.Drawing.Size(137, 17);
            this.ckbx_PreserveFormulas.TabIndex = 2;
            this.ckbx_PreserveFormulas.Text = "Preserve Formulas - US";
            this.ckbx_PreserveFormulas.UseVisualStyleBackColor = true;
            // 
            // ckbx_IncAllInp
            // 
            this.ckbx_IncAllInp.AutoSize = true;
            this.ckbx_IncAllInp.Location = new System.Drawing.Point(6, 77);
            this.ckbx_IncAllInp.Name = "ckbx_IncAllInp";
            this.ckbx_IncAllInp.Size = new System.Drawing.Size(128, 17);
            this.ckbx_IncAllInp.TabIndex = 1;
            this.ckbx_IncAllInp.Text = "Include All Inputs -US";
            this.ckbx_IncAllInp.UseVisualStyleBackColor = true;
            // 
            // btn_SelectInpMet
            // 
            this.btn_SelectInpMet.Location = new System.Drawing.Point(6, 31);
            this.btn_SelectInpMet.Name = "btn_SelectInpMet";
            this.btn_SelectInpMet.Size = new System.Drawing.Size(114, 23);
            this.btn_SelectInpMet.TabIndex = 0;
            this.btn_SelectInpMet.Text = "Select-US";
            this.btn_SelectInpMet.UseVisualStyleBackColor = true;
            this.btn_SelectInpMet.Click += new System.EventHandler(this.btn_SelectInpMet_Click);
            // 
            // gb_SheetMgmt
            // 
            this.gb_SheetMgmt.Controls.Add(this.ckbx_Notes);
            this.gb_SheetMgmt.Controls.Add(this.ckbx_Attributes);
            this.gb_SheetMgmt.Controls.Add(this.ckbx_Pivot);
            this.gb_SheetMgmt.Controls.Add(this.ckbx_RiskData);
            this.gb_SheetMgmt.Controls.Add(this.ckbx_SchedData);
            this.gb_SheetMgmt.Controls.Add(this.ckbx_Escalations);
            this.gb_SheetMgmt.Controls.Add(this.ckbx_WkshtSets);
            this.gb_SheetMgmt.Controls.Add(this.ckbx_ProjProperties);
            this.gb_SheetMgmt.Location = new System.Drawing.Point(217, 12);
            this.gb_SheetMgmt.Name = "gb_SheetMgmt";
            this.gb_SheetMgmt.Size = new System.Drawing.Size(200, 234);
            this.gb_SheetMgmt.TabIndex = 1;
            this.gb_SheetMgmt.TabStop = false;
            this.gb_SheetMgmt.Text = "Sheet Management - US";
            // 
            // ckbx_Notes
            // 
            this.ckbx_Notes.AutoSize = true;
            this.ckbx_Notes.Location = new System.Drawing.Point(6, 180);
            this.ckbx_Notes.Name = "ckbx_Notes";
            this.ckbx_Notes.Size = new System.Drawing.Size(78, 17);
            this.ckbx_Notes.TabIndex = 7;
            this.ckbx_Notes.Text = "Notes - US";
            this.ckbx_Notes.UseVisualStyleBackColor = true;
            // 
            // ckbx_Attributes
            // 
            this.ckbx_Attributes.AutoSize = true;
            this.ckbx_Attributes.Location = new System.Drawing.Point(6, 157);
            this.ckbx_Attributes.Name = "ckbx_Attributes";
            this.ckbx_Attributes.Size = new System.Drawing.Size(94, 17);
            this.ckbx_Attributes.TabIndex = 6;
            this.ckbx_Attributes.Text = "Attributes - US";
            this.ckbx_Attributes.UseVisualStyleBackColor = true;
            // 
            // ckbx_Pivot
            // 
            this.ckbx_Pivot.AutoSize = true;
            this.ckbx_Pivot.Location = new System.Drawing.Point(6, 134);
            this.ckbx_Pivot.Name = "ckbx_Pivot";
            this.ckbx_Pivot.Size = new System.Drawing.Size(130, 17);
            this.ckbx_Pivot.TabIndex = 5;
            this.ckbx_Pivot.Text = "Pivot Table Data - US";
            this.ckbx_Pivot.UseVisualStyleBackColor = true;
            // 
            // ckbx_RiskData
            // 
            this.ckbx_RiskData.AutoSize = true;
            this.ckbx_RiskData.Location = new System.Drawing.Point(6, 111);
            this.ckbx_RiskData.Name = "ckbx_RiskData";
            this.ckbx_RiskData.Size = new System.Drawing.Size(97, 17);
            this.ckbx_RiskData.TabIndex = 4;
            this.ckbx_RiskData.Text = "Risk Data - US";
            this.ckbx_RiskData.UseVisualStyleBackColor = true;
            // 
            // ckbx_SchedData
            // 
            this.ckbx_SchedData.AutoSize = true;
            this.ckbx_SchedData.Location = new System.Drawing.Point(6, 88);
            this.ckbx_SchedData.Name = "ckbx_SchedData";
            this.ckbx_SchedData.Size = new System.Drawing.Size(121, 17);
            this.ckbx_SchedData.TabIndex = 3;
            this.ckbx_SchedData.Text = "Schedule Data - US";
            this.ckbx_SchedData.UseVisualStyleBackColor = true;
            // 
            // ckbx_Escalations
            // 
            this.ckbx_Escalations.AutoSize = true;
            this.ckbx_Escalations.Location = new System.Drawing.Point(6, 65);
            this.ckbx_Escalations.Name = "ckbx_Escalations";
            this.ckbx_Escalations.Size = new System.Drawing.Size(104, 17);
            this.ckbx_Escalations.TabIndex = 2;
            this.ckbx_Escalations.Text = "Escalations - US";
            this.ckbx_Escalations.UseVisualStyleBackColor = true;
            // 
            // ckbx_WkshtSets
            // 
            this.ckbx_WkshtSets.AutoSize = true;
            this.ckbx_WkshtSets.Location = new System.Drawing.Point(6, 42);
            this.ckbx_WkshtSets.Name = "ckbx_WkshtSets";
            this.ckbx_WkshtSets.Size = new System.Drawing.Size(126, 17);
            this.ckbx_WkshtSets.TabIndex = 1;
            this.ckbx_WkshtSets.Text = "Worksheet Sets - US";
            this.ckbx_WkshtSets.UseVisualStyleBackColor = true;
            // 
            // ckbx_ProjProperties
            // 
            this.ckbx_ProjProperties.AutoSize = true;
            this.ckbx_ProjProperties.Location = new System.Drawing.Point(6, 19);
            this.ckbx_ProjProperties.Name = "ckbx_ProjProperties";
            this.ckbx_ProjProperties.Size = new System.Drawing.Size(133, 17);
            this.ckbx_ProjProperties.TabIndex = 0;
            this.ckbx_ProjProperties.Text = "Project Properties - US";
            this.ckbx_ProjProperties.UseVisualStyleBackColor = true;
            // 
            // gb_Calculators
            // 
            this.gb_Calculators.Controls.Add(this.btn_CalcSelect);
            this.gb_Calculators.Location = new System.Drawing.Point(444, 12);
            this.gb_Calculators.Name = "gb_Calculators";
            this.gb_Calculators.Size = new System.Drawing.Size(109, 59);
            this.gb_Calculators.TabIndex = 2;
            this.gb_Calculators.TabStop = false;
            this.gb_Calculators.Text = "Calculators - US";
            // 
            // btn_CalcSelect
            // 
            this.btn_CalcSelect.Location = new System.Drawing.Point(17, 19);
            this.btn_CalcSelect.Name = "btn_CalcSelect";
            this.btn_CalcSelect.Size = new System.Drawing.Size(75, 23);
            this.btn_CalcSelect.TabIndex = 0;
            this.btn_CalcSelect.Text = "Select - US";
            this.btn_CalcSelect.UseVisualStyleBackColor = true;
            this.btn_CalcSelect.Click += new System.EventHandler(this.btn_CalcSelect_Click);
            // 
            // gb_CreateSheet
            // 
            this.gb_CreateSheet.Controls.Add(this.btn_CreateSheetCalc);
            this.gb_CreateSheet.Controls.Add(this.btn_CreateSheetCO);
            this.gb_CreateSheet.Location = new System.Drawing.Point(444, 146);
            this.gb_CreateSheet.Name = "gb_CreateSheet";
            this.gb_CreateSheet.Size = new System.Drawing.Size(109, 100);
            this.gb_CreateSheet.TabIndex = 3;
            this.gb_CreateSheet.TabStop = false;
            this.gb_CreateSheet.Text = "Create Sheet - US";
            // 
            // btn_CreateSheetCalc
            // 
            this.btn_CreateSheetCalc.Location = new System.Drawing.Point(17, 65);
            this.btn_CreateSheetCalc.Name = "btn_CreateSheetCalc";
            this.btn_CreateSheetCalc.Size = new System.Drawing.Size(75, 23);
            this.btn_CreateSheetCalc.TabIndex = 1;
            this.btn_CreateSheetCalc.Text = "Calculators";
            this.btn_CreateSheetCalc.UseVisualStyleBackColor = true;
            this.btn_CreateSheetCalc.Click += new System.EventHandler(this.btn_CreateSheetCalc_Click);
            // 
            // btn_CreateSheetCO
            // 
            this.btn_CreateSheetCO.Location = new System.Drawing.Point(17, 23);
            this.btn_CreateSheetCO.Name = "btn_CreateSheetCO";
            this.btn_CreateSheetCO.Size = new System.Drawing.Size(75, 23);
            this.btn_CreateSheetCO.TabIndex = 0;
            this.btn_CreateSheetCO.Text = "Cost Object";
            this.btn_CreateSheetCO.UseVisualStyleBackColor = true;
            this.btn_CreateSheetCO.Click += new System.EventHandler(this.btn_CreateSheetCO_Click);
            // 
            // btn_Cancel
            // 
            this.btn_Cancel.Location = new System.Drawing.Point(478, 273);
            this.btn_Cancel.Name = "btn_Cancel";
            this.btn_Cancel.Size = new System.Drawing.Size(75, 23);
            this.btn_Cancel.TabIndex = 4;
            this.btn_Cancel.Text = "Cancel - US";
            this.btn_Cancel.UseVisualStyleBackColor = true;
            this.btn_Cancel.Click += new System.EventHandler(this.btn_Cancel_Click);
            // 
            // btn_OK
            // 
            this.btn_OK.Location = new System.Drawing.Point(397, 273);
            this.btn_OK.Name = "btn_OK";
            this.btn_OK.Size = new System.Drawing.Size(75, 23);
            this.btn_OK.TabIndex = 5;
            this.btn_OK.Text = "OK - US";
            this.btn_OK.UseVisualStyleBackColor = true;
            this.btn_OK.Click += new System.EventHandler(this.btn_OK_Click);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.btn_CalibSetup);
            this.groupBox1.Location = new System.Drawing.Point(444, 78);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(109, 62);
            this.groupBox1.TabIndex = 6;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Calibration";
            // 
            // btn_CalibSetup
            // 
            this.btn_CalibSetup.Location = new System.Drawing.Point(17, 18);
            this.btn_CalibSetup.Name = "btn_CalibSetup";
            this.btn_CalibSetup.Size = new System.Drawing.Size(75, 23);
            this.btn_CalibSetup.TabIndex = 0;
            this.btn_CalibSetup.Text = "Setup";
            this.btn_CalibSetup.UseVisualStyleBackColor = true;
            // 
            // TpXlPrefs
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(565, 308);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.btn_OK);
            this.Controls.Add(this.btn_Cancel);
            this.Controls.Add(this.gb_CreateSheet);
            this.Controls.Add(this.gb_Calculators);
            this.Controls.Add(this.gb_SheetMgmt);
            this.Controls.Add(this.gb_InpMet);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximumSize = new System.Drawing.Size(581, 347);
            this.MinimumSize = new System.Drawing.Size(290, 173);
            this.Name = "TpXlPrefs";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Preferences";
            this.gb_InpMet.ResumeLayout(false);
            this.gb_InpMet.PerformLayout();
            this.gb_SheetMgmt.ResumeLayout(false);
            this.gb_SheetMgmt.PerformLayout();
            this.gb_Calculators.ResumeLayout(false);
            this.gb_CreateSheet.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
}

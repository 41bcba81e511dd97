namespace TruePlanningXLAddin
{
    partial class TpXlRibbon : Microsoft.Office.Tools.Ribbon.RibbonBase
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public TpXlRibbon()
            : base(Globals.Factory.GetRibbonFactory())
        {
            InitializeComponent();
            SetupMenus();
        }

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
            this.tab1 = this.Factory.CreateRibbonTab();
            this.group1 = this.Factory.CreateRibbonGroup();
            this.btn_Open = this.Factory.CreateRibbonButton();
            this.btn_Save = this.Factory.CreateRibbonButton();
            this.btn_SaveAs = this.Factory.CreateRibbonButton();
            this.btn_Create = this.Factory.CreateRibbonButton();
            this.group6 = this.Factory.CreateRibbonGroup();
            this.btn_Calc = this.Factory.CreateRibbonButton();
            this.group12 = this.Factory.CreateRibbonGroup();
            this.button1 = this.Factory.CreateRibbonButton();
            this.group8 = this.Factory.CreateRibbonGroup();
            this.btn_RunCalc = this.Factory.CreateRibbonButton();
            this.btn_calcLookup = this.Factory.CreateRibbonButton();
            this.group2 = this.Factory.CreateRibbonGroup();
            this.btn_SetupCalibration = this.Factory.CreateRibbonButton();
            this.btn_RunCalib = this.Factory.CreateRibbonButton();
            this.separator4 = this.Factory.CreateRibbonSeparator();
            this.btn_SelInpMet = this.Factory.CreateRibbonButton();
            this.btn_SelCalculators = this.Factory.CreateRibbonButton();
            this.btn_SelTemporals = this.Factory.CreateRibbonButton();
            this.btn_Prefs = this.Factory.CreateRibbonButton();
            this.separator1 = this.Factory.CreateRibbonSeparator();
            this.btn_FilterPbsSheet = this.Factory.CreateRibbonButton();
            this.group3 = this.Factory.CreateRibbonGroup();
            this.btn_findingsFull = this.Factory.CreateRibbonButton();
            this.group10 = this.Factory.CreateRibbonGroup();
            this.btn_InputDiff = this.Factory.CreateRibbonButton();
            this.group11 = this.Factory.CreateRibbonGroup();
            this.menu_MC = this.Factory.CreateRibbonMenu();
            this.btn_SetupMCOptimizer = this.Factory.CreateRibbonButton();
            this.btn_DetailedMCResults = this.Factory.CreateRibbonButton();
            this.group9 = this.Factory.CreateRibbonGroup();
            this.btn_GetPivot = this.Factory.CreateRibbonButton();
            this.group5 = this.Factory.CreateRibbonGroup();
            this.menu_Help = this.Factory.CreateRibbonMenu();
            this.btn_About = this.Factory.CreateRibbonButton();
            this.btn_Help = this.Factory.CreateRibbonButton();
            this.group7 = this.Factory.CreateRibbonGroup();
            this.label_CurProj = this.Factory.CreateRibbonLabel();
            this.label_curProjName = this.Factory.CreateRibbonLabel();
            this.btn_Notification = this.Factory.CreateRibbonButton();
            this.btn_NotificationGreen = this.Factory.CreateRibbonButton();
            this.btn_ProjectFile_Red = this.Factory.CreateRibbonButton();
            this.btn_ProjectFile_Green = this.Factory.CreateRibbonButton();
            this.group4 = this.Factory.CreateRibbonGroup();
            this.tab1.SuspendLayout();
            this.group1.SuspendLayout();
            this.group6.SuspendLayout();
            this.group12.SuspendLayout();
            this.group8.SuspendLayout();
            this.group2.SuspendLayout();
            this.group3.SuspendLayout();
            this.group10.SuspendLayout();
            this.group11.SuspendLayout();
            this.group9.SuspendLayout();
            this.group5.SuspendLayout();
            this.group7.SuspendLayout();
            this.SuspendLayout();
            // 
            // tab1
            // 
            this.tab1.Groups.Add(this.group1);
            this.tab1.Groups.Add(this.group6);
            this.tab1.Groups.Add(this.group12);
            this.tab1.Groups.Add(this.group8);
            this.tab1.Groups.Add(this.group2);
            this.tab1.Groups.Add(this.group3);
            this.tab1.Groups.Add(this.group10);
            this.tab1.Groups.Add(this.group11);
            this.tab1.Groups.Add(this.group9);
            this.tab1.Groups.Add(this.group5);
            this.tab1.Groups.Add(this.group7);
            this.tab1.Label = "TRUEPLANNINGXL";
            this.tab1.Name = "tab1";
            // 
            // group1
            // 
            this.group1.Items.Add(this.btn_Open);
            this.group1.Items.Add(this.btn_Save);
            this.group1.Items.Add(this.btn_SaveAs);
            this.group1.Items.Add(this.btn_Create);
            this.group1.Label = "Project-US";
            this.group1.Name = "group1";
            // 
            // btn_Open
            // 
            this.btn_Open.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btn_Open.Enabled = false;
            this.btn_Open.Image = global::TruePlanningXLAddin.Properties.Resources.TruePlanner1;
            this.btn_Open.Label = "Open-US";
            this.btn_Open.Name = "btn_Open";
            this.btn_Open.ScreenTip = "Open or create a workbook to enable.";
            this.btn_Open.ShowImage = true;
            this.btn_Open.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_Open_Click);
            // 
            // btn_Save
            // 
            this.btn_Save.Enabled = false;
            this.btn_Save.Label = "Save-US";
            this.btn_Save.Name = "btn_Save";
            this.btn_Save.OfficeImageId = "FileSave";
            this.btn_Save.ScreenTip = "Open or create a workbook to enable.";
            this.btn_Save.ShowImage = true;
            this.btn_Save.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_Save_Click);
            // 
            // btn_SaveAs
            // 
            this.btn_SaveAs.Enabled = false;
            this.btn_SaveAs.Label = "SaveAs-US";
            this.btn_SaveAs.Name = "btn_SaveAs";
            this.btn_SaveAs.OfficeImageId = "FileSaveAs";
            this.btn_SaveAs.ScreenTip = "Open or create a workbook to enable.";
            this.btn_SaveAs.ShowImage = true;
            this.btn_SaveAs.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_SaveAs_Click);
            // 
            // btn_Create
            // 
            this.btn_Create.Enabled = false;
            this.btn_Create.Label = "Create_US";
            this.btn_Create.Name = "btn_Create";
            this.btn_Create.OfficeImageId = "ImportSavedImports";
            this.btn_Create.ScreenTip = "Open or create a workbook to enable.";
            this.btn_Create.ShowImage = true;
            this.btn_Create.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_Create_Click);
            // 
            // group6
            // 
            this.group6.Items.Add(this.btn_Calc);
            this.group6.Label = "Calculate-US";
            this.group6.Name = "group6";
            // 
            // btn_Calc
            // 
            this.btn_Calc.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btn_Calc.Enabled = false;
            this.btn_Calc.Label = "Calculate-US";
            this.btn_Calc.Name = "btn_Calc";
            this.btn_Calc.OfficeImageId = "Calculator";
            this.btn_Calc.ScreenTip = "Open or create a workbook to enable.";
            this.btn_Calc.ShowImage = true;
            this.btn_Calc.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_Calc_Click);
            // 
            // group12
            // 
            this.group12.Items.Add(this.button1);
            this.group12.Label = "Reports-US";
            this.group12.Name = "group12";
            // 
            // button1
            // 
            this.button1.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.button1.Label = "Generate Report";
            this.button1.Name = "button1";
            this.button1.OfficeImageId = "AcceptAndAdvance";
            this.button1.ShowImage = true;
            this.button1.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_Reports_Click);
            // 
            // group8
            // 
            this.group8.Items.Add(this.btn_RunCalc);
            this.group8.Items.Add(this.btn_calcLookup);
            this.group8.Label = "Calculators-US";
            this.group8.Name = "group8";
            // 
            // btn_RunCalc
            // 
            this.btn_RunCalc.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btn_RunCalc.Enabled = false;
            this.btn_RunCalc.Label = "Run Calculators-US";
            this.btn_RunCalc.Name = "btn_RunCalc";
            this.btn_RunCalc.OfficeImageId = "CalculateFull";
            this.btn_RunCalc.ScreenTip = "Open or create a workbook to enable.";
            this.btn_RunCalc.ShowImage = true;
            this.btn_RunCalc.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_RunCalc_Click);
            // 
            // btn_calcLookup
            // 
            this.btn_calcLookup.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btn_calcLookup.Enabled = false;
            this.btn_calcLookup.Image = global::TruePlanningXLAddin.Properties.Resources.TruePlanner1;
            this.btn_calcLookup.Label = "Look Up Value";
            this.btn_calcLookup.Name = "btn_calcLookup";
            this.btn_calcLookup.ScreenTip = "Open or create a workbook to enable.";
            this.btn_calcLookup.ShowImage = true;
            this.btn_calcLookup.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_calcLookup_Click);
            // 
            // group2
            // 
            this.group2.Items.Add(this.btn_SetupCalibration);
            this.group2.Items.Add(this.btn_RunCalib);
            this.group2.Items.Add(this.separator4);
            this.group2.Items.Add(this.btn_SelInpMet);
            this.group2.Items.Add(this.btn_SelCalculators);
            this.group2.Items.Add(this.btn_SelTemporals);
            this.group2.Items.Add(this.btn_Prefs);
            this.group2.Items.Add(this.separator1);
            this.group2.Items.Add(this.btn_FilterPbsSheet);
            this.group2.Label = "Setup-US";
            this.group2.Name = "group2";
            // 
            // btn_SetupCalibration
            // 
            this.btn_SetupCalibration.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btn_SetupCalibration.Enabled = false;
            this.btn_SetupCalibration.Label = "Setup Calibration-US";
            this.btn_SetupCalibration.Name = "btn_SetupCalibration";
            this.btn_SetupCalibration.OfficeImageId = "FileWorkflowTasks";
            this.btn_SetupCalibration.ScreenTip = "Open or create a workbook to enable.";
            this.btn_SetupCalibration.ShowImage = true;
            this.btn_SetupCalibration.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_StartCalibration_Click);
            // 
            // btn_RunCalib
            // 
            this.btn_RunCalib.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btn_RunCalib.Enabled = false;
            this.btn_RunCalib.Label = "Run Calibration-US";
            this.btn_RunCalib.Name = "btn_RunCalib";
            this.btn_RunCalib.OfficeImageId = "FileStartWorkflow";
            this.btn_RunCalib.ScreenTip = "Open or create a workbook to enable.";
            this.btn_RunCalib.ShowImage = true;
            this.btn_RunCalib.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_RunCalib_Click);
            // 
            // separator4
            // 
            this.separator4.Name = "separator4";
            // 
            // btn_SelInpMet
            // 
            this.btn_SelInpMet.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btn_SelInpMet.Enabled = false;
            this.btn_SelInpMet.Label = "Select Inputs  Metrics-US";
            this.btn_SelInpMet.Name = "btn_SelInpMet";
            this.btn_SelInpMet.OfficeImageId = "UseVotingButtonsMenu";
            this.btn_SelInpMet.ScreenTip = "Open or create a workbook to enable.";
            this.btn_SelInpMet.ShowImage = true;
            this.btn_SelInpMet.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_SelInpMet_Click);
            // 
            // btn_SelCalculators
            // 
            this.btn_SelCalculators.Enabled = false;
            this.btn_SelCalculators.Label = "Select Calculators-US";
            this.btn_SelCalculators.Name = "btn_SelCalculators";
            this.btn_SelCalculators.OfficeImageId = "CalculateSheet";
            this.btn_SelCalculators.ScreenTip = "Open or create a workbook to enable.";
            this.btn_SelCalculators.ShowImage = true;
            this.btn_SelCalculators.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_SelCalculators_Click);
            // 
            // btn_SelTemporals
            // 
            this.btn_SelTemporals.Enabled = false;
            this.btn_SelTemporals.Label = "Select Temporals-US";
            this.btn_SelTemporals.Name = "btn_SelTemporals";
            this.btn_SelTemporals.OfficeImageId = "ViewAllProposals";
            this.btn_SelTemporals.ScreenTip = "Open or create a workbook to enable.";
            this.btn_SelTemporals.ShowImage = true;
            this.btn_SelTemporals.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_SelTemporals_Click);
            // 
            // btn_Prefs
            // 
            this.btn_Prefs.Enabled = false;
            this.btn_Prefs.Label = "Preferences-US";
            this.btn_Prefs.Name = "btn_Prefs";
            this.btn_Prefs.OfficeImageId = "QueryShowTable";
            this.btn_Prefs.ScreenTip = "Open or create a workbook to enable.";
            this.btn_Prefs.ShowImage = true;
            this.btn_Prefs.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_Prefs_Click);
            // 
            // separator1
            // 
            this.separator1.Name = "separator1";
            // 
            // btn_FilterPbsSheet
            // 
            this.btn_FilterPbsSheet.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btn_FilterPbsSheet.Image = global::TruePlanningXLAddin.Properties.Resources.Filter;
            this.btn_FilterPbsSheet.Label = "Filter Pbs Sheet-US";
            this.btn_FilterPbsSheet.Name = "btn_FilterPbsSheet";
            this.btn_FilterPbsSheet.ShowImage = true;
            this.btn_FilterPbsSheet.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_CreateInputViewPbs_Click);
            // 
            // group3
            // 
            this.group3.Items.Add(this.btn_findingsFull);
            this.group3.Label = "Findings-US";
            this.group3.Name = "group3";
            // 
            // btn_findingsFull
            // 
            this.btn_findingsFull.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btn_findingsFull.Enabled = false;
            this.btn_findingsFull.Image = global::TruePlanningXLAddin.Properties.Resources.FindingsIcon;
            this.btn_findingsFull.Label = "Generate Import Sheet-US";
            this.btn_findingsFull.Name = "btn_findingsFull";
            this.btn_findingsFull.ScreenTip = "Open or create a workbook to enable.";
            this.btn_findingsFull.ShowImage = true;
            this.btn_findingsFull.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_findingsFull_Click);
            // 
            // group10
            // 
            this.group10.Items.Add(this.btn_InputDiff);
            this.group10.Label = "Input Diff";
            this.group10.Name = "group10";
            // 
            // btn_InputDiff
            // 
            this.btn_InputDiff.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btn_InputDiff.Enabled = false;
            this.btn_InputDiff.Label = "Get Input Diff-US";
            this.btn_InputDiff.Name = "btn_InputDiff";
            this.btn_InputDiff.OfficeImageId = "DatasheetColumnLookup";
            this.btn_InputDiff.ScreenTip = "Open or create a workbook to enable.";
            this.btn_InputDiff.ShowImage = true;
            this.btn_InputDiff.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_InputDiff_Click);
            // 
            // group11
            // 
            this.group11.Items.Add(this.menu_MC);
            this.group11.Label = "MC Tools-US";
            this.group11.Name = "group11";
            // 
            // menu_MC
            // 
            this.menu_MC.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.menu_MC.Enabled = false;
            this.menu_MC.Items.Add(this.btn_SetupMCOptimizer);
            this.menu_MC.Items.Add(this.btn_DetailedMCResults);
            this.menu_MC.Label = "Maintenance Concept-US";
            this.menu_MC.Name = "menu_MC";
            this.menu_MC.OfficeImageId = "GroupChartData";
            this.menu_MC.ScreenTip = "Open or create a workbook to enable.";
            this.menu_MC.ShowImage = true;
            // 
            // btn_SetupMCOptimizer
            // 
            this.btn_SetupMCOptimizer.Label = "Setup MC Optimizer-US";
            this.btn_SetupMCOptimizer.Name = "btn_SetupMCOptimizer";
            this.btn_SetupMCOptimizer.OfficeImageId = "GroupUsageViewFormat";
            this.btn_SetupMCOptimizer.ShowImage = true;
            this.btn_SetupMCOptimizer.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_SetupMCOptimizer_Click);
            // 
            // btn_DetailedMCResults
            // 
            this.btn_DetailedMCResults.Label = "Detailed MC Results-US";
            this.btn_DetailedMCResults.Name = "btn_DetailedMCResults";
            this.btn_DetailedMCResults.OfficeImageId = "GroupChartData";
            this.btn_DetailedMCResults.ShowImage = true;
            this.btn_DetailedMCResults.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_DetailedMCResults_Click);
            // 
            // group9
            // 
            this.group9.Items.Add(this.btn_GetPivot);
            this.group9.Label = "group9";
            this.group9.Name = "group9";
            // 
            // btn_GetPivot
            // 
            this.btn_GetPivot.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btn_GetPivot.Enabled = false;
            this.btn_GetPivot.ImageName = "Calculator";
            this.btn_GetPivot.Label = "Pivot_US";
            this.btn_GetPivot.Name = "btn_GetPivot";
            this.btn_GetPivot.OfficeImageId = "PivotTableGenerateGetPivotData";
            this.btn_GetPivot.ScreenTip = "Open or create a workbook to enable.";
            this.btn_GetPivot.ShowImage = true;
            this.btn_GetPivot.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_GetPivot_Click);
            // 
            // group5
            // 
            this.group5.Items.Add(this.menu_Help);
            this.group5.Label = "Help-US";
            this.group5.Name = "group5";
            // 
            // menu_Help
            // 
            this.menu_Help.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.menu_Help.Items.Add(this.btn_About);
            this.menu_Help.Items.Add(this.btn_Help);
            this.menu_Help.Label = "Help-US";
            this.menu_Help.Name = "menu_Help";
            this.menu_Help.OfficeImageId = "Help";
            this.menu_Help.ShowImage = true;
            // 
            // btn_About
            // 
            this.btn_About.Label = "About-US";
            this.btn_About.Name = "btn_About";
            this.btn_About.OfficeImageId = "Info";
            this.btn_About.ShowImage = true;
            this.btn_About.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_About_Click);
            // 
            // btn_Help
            // 
            this.btn_Help.Label = "Help-US";
            this.btn_Help.Name = "btn_Help";
            this.btn_Help.OfficeImageId = "Help";
            this.btn_Help.ShowImage = true;
            this.btn_Help.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btn_Help_Click);
            // 
            // group7
            // 
            this.group7.Items.Add(this.label_CurProj);
            this.group7.Items.Add(this.label_curProjName);
            this.group7.Items.Add(this.btn_Notification);
            this.group7.Items.Add(this.btn_NotificationGreen);
            this.group7.Items.Add(this.btn_ProjectFile_Red);
            this.group7.Items.Add(this.btn_ProjectFile_Green);
            this.group7.Label = "Status";
            this.group7.Name = "group7";
            // 
            // label_CurProj
            // 
            this.label_CurProj.Label = "Current Project:";
            this.label_CurProj.Name = "label_CurProj";
            // 
            // label_curProjName
            // 
            this.label_curProjName.Label = "No Project Open";
            this.label_curProjName.Name = "label_curProjName";
            // 
            // btn_Notification
            // 
            this.btn_Notification.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btn_Notification.Label = "Calculated";
            this.btn_Notification.Name = "btn_Notification";
            this.btn_Notification.OfficeImageId = "ChangeToDeclineInvitation";
            this.btn_Notification.ShowImage = true;
            // 
            // btn_NotificationGreen
            // 
            this.btn_NotificationGreen.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btn_NotificationGreen.Label = "Calculated";
            this.btn_NotificationGreen.Name = "btn_NotificationGreen";
            this.btn_NotificationGreen.OfficeImageId = "ChangeToAcceptInvitation";
            this.btn_NotificationGreen.ShowImage = true;
            // 
            // btn_ProjectFile_Red
            // 
            this.btn_ProjectFile_Red.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btn_ProjectFile_Red.Label = "Project Saved";
            this.btn_ProjectFile_Red.Name = "btn_ProjectFile_Red";
            this.btn_ProjectFile_Red.OfficeImageId = "ChangeToDeclineInvitation";
            this.btn_ProjectFile_Red.ShowImage = true;
            // 
            // btn_ProjectFile_Green
            // 
            this.btn_ProjectFile_Green.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btn_ProjectFile_Green.Label = "Project Saved";
            this.btn_ProjectFile_Green.Name = "btn_ProjectFile_Green";
            this.btn_ProjectFile_Green.OfficeImageId = "ChangeToAcceptInvitation";
            this.btn_ProjectFile_Green.ShowImage = true;
            // 
            // group4
            // 
            this.group4.Name = "group4";
            // 
            // TpXlRibbon
            // 
            this.Name = "TpXlRibbon";
            this.RibbonType = "Microsoft.Excel.Workbook";
            this.Tabs.Add(this.tab1);
            this.Load += new Microsoft.Office.Tools.Ribbon.RibbonUIEventHandler(this.TpXlRibbon_Load);
            this.tab1.ResumeLayout(false);
            this.tab1.PerformLayout();
            this.group1.ResumeLayout(false);
            this.group1.PerformLayout();
            this.group6.ResumeLayout(false);
            this.group6.PerformLayout();
            this.group12.ResumeLayout(false);
            this.group12.PerformLayout();
            this.group8.ResumeLayout(false);
            this.group8.PerformLayout();
            this.group2.ResumeLayout(false);
            this.group2.PerformLayout();
            this.group3.ResumeLayout(false);
            this.group3.PerformLayout();
            this.group10.ResumeLayout(false);
            this.group10.PerformLayout();
            this.group11.ResumeLayout(false);
            this.group11.PerformLayout();
            this.group9.ResumeLayout(false);
            this.group9.PerformLayout();
            this.group5.ResumeLayout(false);
            this.group5.PerformLayout();
            this.group7.ResumeLayout(false);
            this.group7.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        internal Microsoft.Office.Tools.Ribbon.RibbonTab tab1;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup group1;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup group2;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup group3;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup group4;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup group5;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup group6;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup group7;
        internal Microsoft.Office.Tools.Ribbon.RibbonLabel label_CurProj;
        internal Microsoft.Office.Tools.Ribbon.RibbonLabel label_curProjName;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup group8;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup group9;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup group10;
        internal Microsoft.Office.Tools.Ribbon.RibbonSeparator separator4;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup group11;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup group12;
        internal Microsoft.Office.Tools.Ribbon.RibbonSeparator separator1;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_Open;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_Save;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_SaveAs;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_Create;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_Calc;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton button1;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_RunCalc;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_calcLookup;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_SetupCalibration;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_RunCalib;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_SelInpMet;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_SelCalculators;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_SelTemporals;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_Prefs;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_FilterPbsSheet;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_findingsFull;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_InputDiff;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_SetupMCOptimizer;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_DetailedMCResults;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_GetPivot;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_About;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_Help;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_Notification;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_NotificationGreen;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_ProjectFile_Red;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btn_ProjectFile_Green;
        internal Microsoft.Office.Tools.Ribbon.RibbonMenu menu_MC;
        internal Microsoft.Office.Tools.Ribbon.RibbonMenu menu_Help;
    }

    partial class ThisRibbonCollection
    {
    }
}

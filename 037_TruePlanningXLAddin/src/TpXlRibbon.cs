/*
 * Connects the Excel ribbon to a shared MainViewModel. Each button click becomes a view-model call
 * that gets the active workbook's name, and for some commands the active sheet and cell too. Load
 * fetches the view model, subscribes to its status event and resets the Status group.
 * SetStatusMenus then toggles the red and green indicators or shows the project name for each
 * message it gets. Most click handlers follow the same steps: refuse the command while a cell is
 * being edited, turn screen updating off, call the view model, and restore screen updating in a
 * finally block. The constructor calls SetupMenus right after InitializeComponent, which swaps
 * designer labels for localized resource strings.
 */
using Microsoft.Office.Core;
using Microsoft.Office.Interop.Excel;
using Microsoft.Office.Tools.Ribbon;
using System;
using System.Windows.Forms;
using Excel = Microsoft.Office.Interop.Excel;
using Office = Microsoft.Office.Core;
using TruePlanningXLAddin.LocalResources;
using TruePlanningXLVM.ViewModels;

namespace TruePlanningXLAddin
{
    public partial class TpXlRibbon
    {
        /// <summary>
        /// Shared view model, set only in TpXlRibbon_Load. It is null until Load runs, and every
        /// click handler and SetMainVMEvents dereference it.
        /// </summary>
        MainViewModel myMainVM;

        private void TpXlRibbon_Load(object sender, RibbonUIEventArgs e)
        {
            // Fetched before SetMainVMEvents because that method attaches to this instance's
            // SetMenuStatusEvent.
            myMainVM = Globals.ThisAddIn.GetMainVM();
            SetMainVMEvents();
            // These three calls reset the Status group. The first hides both calculation
            // indicators and the second hides both project-file indicators. The third is not a
            // key, so it falls to the default branch: the project label becomes "No Project Open"
            // and the four screen tips are built from that text.
            SetStatusMenus("ExcelProjectNone");
            SetStatusMenus("ProjectFileNone");
            SetStatusMenus("No Project Open");
        }


        // Handle MianVM Events

        public void SetMainVMEvents()
        {
            // From here on, every status string the view model raises goes through
            // HandleSetMenuStatus to SetStatusMenus.
            myMainVM.SetMenuStatusEvent += HandleSetMenuStatus;
        }

        // Process Button Clicks

        private void btn_Open_Click(object sender, RibbonControlEventArgs e)
        {
            // The same try/finally shape recurs in most handlers below. A return from the guard
            // still runs the finally block, so screen updating is switched back on whether the
            // view-model call returns, throws or is never reached.
            try
            {
                // While IsInEditMode reports true, the command is refused with the localized
                // message and no view-model method runs.
                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                // Need to determine calc freq before closing original
                bool calc = myMainVM.CalculateBeforeSave();
                // The calc flag computed above goes in as the third argument. Every other optional
                // argument is null, and the project is identified only by the active workbook's
                // name.
                myMainVM.OpenProject(Globals.ThisAddIn.Application.ActiveWorkbook.Name, null, calc, null, null);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_Calc_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {
                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                // The second argument is true here, the same value btn_Reports_Click passes before
                // building its report.
                myMainVM.CalculateProject(Globals.ThisAddIn.Application.ActiveWorkbook.Name, true);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_Prefs_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {


                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                myMainVM.LaunchPreferences();
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_Save_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {


                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                // CalculateBeforeSave is evaluated as an argument, so it runs before SaveProject
                // starts.
                myMainVM.SaveProject(Globals.ThisAddIn.Application.ActiveWorkbook.Name, myMainVM.CalculateBeforeSave());
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_findingsFull_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {


                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                myMainVM.FindingsFullLoad(Globals.ThisAddIn.Application.ActiveWorkbook.Name);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_About_Click(object sender, RibbonControlEventArgs e)
        {
            // About and Help skip the edit-mode guard and call the view model directly.
            try
            {

                Globals.ThisAddIn.Application.ScreenUpdating = false;
                myMainVM.DisplayAbout();
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_Help_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {

                Globals.ThisAddIn.Application.ScreenUpdating = false;
                myMainVM.DisplayHelp();
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_RunCalib_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {


                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                myMainVM.RunCalibration(Globals.ThisAddIn.Application.ActiveWorkbook.Name, true);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_SetupCalib_Click(object sender, RibbonControlEventArgs e)
        {

        }

        private void btn_SelInpMet_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {


                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                myMainVM.LaunchInputMetricSelect(false, true);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_Create_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {
                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                // HandleSetMenuStatus was already attached in Load, so this adds a second copy for
                // the length of CreateProject. Each status message raised during creation reaches
                // SetStatusMenus twice, which only repeats the same visibility and label settings.
                // The -= below removes one copy and leaves the subscription from Load.
                myMainVM.SetMenuStatusEvent += HandleSetMenuStatus;
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                myMainVM.CreateProject(Globals.ThisAddIn.Application.ActiveWorkbook.Name, null, null, null, false, null, true);
                myMainVM.SetMenuStatusEvent -= HandleSetMenuStatus;
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_StartCalibration_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {


                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                myMainVM.SetupCalibration(Globals.ThisAddIn.Application.ActiveWorkbook.Name);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_SelTemporals_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {


                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                myMainVM.LaunchTemporalSelect(true);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_SaveAs_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {
                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                // Same flow as btn_Save_Click, with an extra trailing argument of null.
                myMainVM.SaveAsProject(Globals.ThisAddIn.Application.ActiveWorkbook.Name, myMainVM.CalculateBeforeSave(), null);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_SelCalculators_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {


                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                myMainVM.LaunchCalculatorSelector(true);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_RunCalc_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {


                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                myMainVM.RunCalculators(Globals.ThisAddIn.Application.ActiveWorkbook.Name);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_calcLookup_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {


                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                // Cell position, sheet name and workbook name are captured before screen updating
                // is switched off. They are passed in the order workbook, sheet, row, column, even
                // though the column is read first here.
                int col = Globals.ThisAddIn.Application.ActiveCell.Column;
                int row = Globals.ThisAddIn.Application.ActiveCell.Row;
                // The cast to Worksheet throws InvalidCastException when the active sheet is a
                // chart sheet. The finally block still restores screen updating in that case.
                var mysheet = (Worksheet)Globals.ThisAddIn.Application.ActiveSheet;
                string sh = mysheet.Name;
                string wb = Globals.ThisAddIn.Application.ActiveWorkbook.Name;
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                myMainVM.LookupCalcValues(wb, sh, row, col, null);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_GetPivot_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {


                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                string wb = Globals.ThisAddIn.Application.ActiveWorkbook.Name;
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                myMainVM.GetPivotData(wb);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_InputDiff_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {


                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                myMainVM.InputDiff(Globals.ThisAddIn.Application.ActiveWorkbook.Name);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_SetupMCOptimizer_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {


                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                myMainVM.SetupMCOptimizer(Globals.ThisAddIn.Application.ActiveWorkbook.Name);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        private void btn_DetailedMCResults_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {


                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                // Only the active cell's row is used, together with the active sheet's name; the
                // column plays no part in this command.
                int row = Globals.ThisAddIn.Application.ActiveCell.Row;
                var mysheet = (Worksheet)Globals.ThisAddIn.Application.ActiveSheet;
                string sh = mysheet.Name;
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                myMainVM.DetailedMCResults(Globals.ThisAddIn.Application.ActiveWorkbook.Name, row, sh);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }

        }

        /// <summary>
        /// These resource strings overwrite the designer placeholders, such as the "-US" suffixed
        /// labels, because the constructor calls this after InitializeComponent. Controls not
        /// listed keep their designer text, including group7, group10, group12, button1,
        /// btn_calcLookup and the Status labels.
        /// </summary>
        private void SetupMenus()
        {
            tab1.Label = TpXlRes.Ribbon_Label;
            group1.Label = TpXlRes.Ribbon_Group_Data;
            group2.Label = TpXlRes.Ribbon_Group_Setup;
            group3.Label = TpXlRes.Ribbon_Group_Findings;
            group4.Label = TpXlRes.Ribbon_Group_Calibration;
            group5.Label = TpXlRes.Ribbon_Group_Help;
            group6.Label = TpXlRes.Ribbon_Group_Calculate;
            group8.Label = TpXlRes.Ribbon_Group_Calculators;
            group9.Label = TpXlRes.Ribbon_Group_Pivot;
            group11.Label = TpXlRes.Ribbon_Group_MCTools;
            btn_Open.Label = TpXlRes.Ribbon_Btn_Open;
            btn_Calc.Label = TpXlRes.Ribbon_Btn_Calculate;
            btn_Prefs.Label = TpXlRes.Ribbon_Btn_Prefs;
            btn_InputDiff.Label = TpXlRes.Ribbon_Btn_InputDiff;
            btn_About.Label = TpXlRes.Ribbon_Btn_About;
            btn_Help.Label = TpXlRes.Ribbon_Btn_Help;
            menu_Help.Label = TpXlRes.Ribbon_Btn_Help;
            btn_Save.Label = TpXlRes.Ribbon_Btn_Save;
            btn_SaveAs.Label = TpXlRes.Ribbon_Btn_SaveAs;
            btn_RunCalib.Label = TpXlRes.Ribbon_Btn_RunCalib;
            menu_MC.Label = TpXlRes.Ribbon_Btn_MaintenanceConcept;
            btn_SetupMCOptimizer.Label = TpXlRes.Ribbon_Btn_SetupMCOptimizer;
            btn_DetailedMCResults.Label = TpXlRes.Ribbon_Btn_DetailedMCResults;
            btn_findingsFull.Label = TpXlRes.Ribbon_Btn_Findings;
            btn_SelInpMet.Label = TpXlRes.Ribbon_Btn_SelInpMet;
            btn_FilterPbsSheet.Label = TpXlRes.Ribbon_Btn_InputView;
            btn_Create.Label = TpXlRes.Ribbon_Btn_Create;
            btn_SetupCalibration.Label = TpXlRes.Ribbon_Btn_CalibrationSetup;
            btn_SelCalculators.Label = TpXlRes.Ribbon_Btn_SetupCalcs;
            btn_SelTemporals.Label = TpXlRes.Ribbon_Btn_SelTemporals;
            btn_RunCalc.Label = TpXlRes.Ribbon_Btn_CalculateCalculators;
            btn_GetPivot.Label = TpXlRes.Ribbon_Btn_Pivot;
        }

        private bool IsInEditMode()
        {
            bool retVal = false;
            // Searches the classic "Worksheet Menu Bar" command bar recursively (fifth argument
            // true) for the control matched by these FindControl arguments. Whether that control
            // is enabled is the sole signal used to tell whether Excel is in cell-edit mode.
            var tryFind = Globals.ThisAddIn.Application.CommandBars["Worksheet Menu Bar"].FindControl(1, 18, Type.Missing, Type.Missing, true);

            // If no such control is found, the result stays false and commands are allowed to
            // proceed.
            if (tryFind != null)
            {
                if (!tryFind.Enabled)
                {
                    retVal = true;
                }

            }
            return retVal;
        }

        /// <summary>
        /// Only e.Msg is used; the sender is ignored.
        /// </summary>
        private void HandleSetMenuStatus(object sender, MainViewModel_SetMenuStatusEventArgs e)
        {
            SetStatusMenus(e.Msg);
        }

        /// <summary>
        /// A single string drives the Status group. Six fixed keys each set one pair of indicator
        /// buttons, and any other string is treated as the current project name. Each pair shows at
        /// most one button: red for different, green for same, neither for none. A key message
        /// changes only its own pair and leaves the other pair and the label as they were.
        /// </summary>
        private void SetStatusMenus(string msg)
        {
            switch (msg)
            {
                // Keys are compared exactly, case and spelling included. A sender must use
                // "ExcelProjectDiferent" as written below; a string that differs by any character
                // is taken as a project name instead.
                case "ExcelProjectSame":
                    btn_Notification.Visible = false;
                    btn_NotificationGreen.Visible = true;
                    break;
                case "ExcelProjectDiferent":
                    btn_Notification.Visible = true;
                    btn_NotificationGreen.Visible = false;
                    break;
                case "ExcelProjectNone":
                    btn_Notification.Visible = false;
                    btn_NotificationGreen.Visible = false;
                    break;
                case "ProjectFileDifferent":
                    btn_ProjectFile_Red.Visible = true;
                    btn_ProjectFile_Green.Visible = false;
                    break;
                case "ProjectFileSame":
                    btn_ProjectFile_Red.Visible = false;
                    btn_ProjectFile_Green.Visible = true;
                    break;
                case "ProjectFileNone":
                    btn_ProjectFile_Red.Visible = false;
                    btn_ProjectFile_Green.Visible = false;
                    break;
                default:
                    // Names longer than 50 characters keep only their last 50, prefixed with "..".
                    // For example, a 60-character name gives l = 60 and Substring(10), so the
                    // label shows ".." plus characters 10 to 59, 52 characters in all.
                    if (msg.Length <= 50)
                    {
                        label_curProjName.Label = msg;
                    }
                    else
                    {
                        int l = msg.Length;
                        label_curProjName.Label = @".." + msg.Substring(l - 50);
                    }
                    // The screen tips use the full, untruncated message, so hovering an indicator
                    // shows the whole name plus its state.
                    btn_NotificationGreen.ScreenTip = $@"{msg} Calculated";
                    btn_Notification.ScreenTip = $@"{msg} Not Calculated";
                    btn_ProjectFile_Red.ScreenTip = $@"{msg} Not Saved";
                    btn_ProjectFile_Green.ScreenTip = $@"{msg} Saved";
                    break;
            }
        }

        private void btn_Reports_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {
                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                // This command works only from a sheet named exactly "PBS". From any other sheet
                // it shows a message and returns before screen updating is touched.
                var mysheet = (Worksheet)Globals.ThisAddIn.Application.ActiveSheet;
                if (mysheet.Name != "PBS")
                {
                    myMainVM.SendMsg("Select the PBS sheet.");
                    return;
                }
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                // The row of the active cell is passed on, and the project is recalculated with
                // CalculateProject before FavoritesReport runs for that row.
                int row = Globals.ThisAddIn.Application.ActiveCell.Row;
                myMainVM.CalculateProject(Globals.ThisAddIn.Application.ActiveWorkbook.Name, true);
                myMainVM.FavoritesReport(Globals.ThisAddIn.Application.ActiveWorkbook.Name, row);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }
        }

        private void btn_CreateInputViewPbs_Click(object sender, RibbonControlEventArgs e)
        {
            try
            {


                if (IsInEditMode())
                {
                    myMainVM.SendMsg(TpXlRes.Ribbon_Err_EditMode);
                    return;
                }
                Globals.ThisAddIn.Application.ScreenUpdating = false;
                // The input-view view model is created first and then passed straight to EvalIVVM;
                // the ribbon keeps no reference to it afterwards.
                var myIVVM = myMainVM.CreateInputViewSheetViewModel(true);
                myMainVM.EvalIVVM(myIVVM);
            }
            finally
            {
                Globals.ThisAddIn.Application.ScreenUpdating = true;
            }
        }
    }
}

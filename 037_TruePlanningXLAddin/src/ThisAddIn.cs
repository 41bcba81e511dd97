using Microsoft.Office.Tools.Ribbon;
using TruePlanningXLAddin.Engine;
using TruePlanningXLVM.ViewModels;
using Excel = Microsoft.Office.Interop.Excel;

namespace TruePlanningXLAddin
{
    /// <summary>
    /// The add-in Excel loads: it builds the engine on startup, hands the ribbon its view model
    /// and gives scripts the TPXLApi automation object.
    /// </summary>
    public sealed partial class ThisAddIn
    {
        private TpXlEngine myEngine;
        private TPXLApi myApi;

        private void ThisAddIn_Startup(object sender, System.EventArgs e)
        {
            GetMainVM();
            this.Application.WorkbookActivate += Application_WorkbookActivate;
            this.Application.WorkbookBeforeClose += Application_WorkbookBeforeClose;
            this.Application.SheetChange += Application_SheetChange;
            if (this.Application.ActiveWorkbook != null) Application_WorkbookActivate(this.Application.ActiveWorkbook);
        }

        /// <summary>
        /// The ribbon's project buttons wait for a workbook ("Open or create a workbook to enable").
        /// </summary>
        private void Application_WorkbookActivate(Excel.Workbook Wb)
        {
            TpXlRibbon r = Globals.Ribbons.TpXlRibbon;
            foreach (RibbonControl c in new RibbonControl[] { r.btn_Open, r.btn_Save, r.btn_SaveAs, r.btn_Create, r.btn_Calc, r.btn_RunCalc,
                r.btn_calcLookup, r.btn_SetupCalibration, r.btn_RunCalib, r.btn_SelInpMet, r.btn_SelCalculators, r.btn_SelTemporals,
                r.btn_Prefs, r.btn_findingsFull, r.btn_InputDiff, r.menu_MC, r.btn_GetPivot })
            {
                c.Enabled = true;
            }
        }

        // A change on a sheet marks the workbook changed, and an edited calculator input marks its calculator to run.
        private void Application_SheetChange(object Sh, Excel.Range Target)
        {
            Excel.Worksheet sheet = (Excel.Worksheet)Sh;
            object value2 = Target.Value2;
            object[,] values = value2 as object[,] ?? new object[,] { { value2 } };
            GetMainVM().ExcelSheetChanged(sheet.Name, Target.Row, Target.Column, values, System.Convert.ToString(((Excel.Range)sheet.Cells[1, 1]).Value2));
        }

        // Closing the project's workbook offers to save the project and stops the cost tool.
        private void Application_WorkbookBeforeClose(Excel.Workbook Wb, ref bool Cancel)
        {
            GetMainVM().ExcelClosing(Wb.Name);
        }

        private void ThisAddIn_Shutdown(object sender, System.EventArgs e)
        {
            if (myApi != null) myApi.Dispose();
        }

        public MainViewModel GetMainVM()
        {
            if (myEngine == null) myEngine = new TpXlEngine();
            return myEngine.GetMainVM();
        }

        protected override object RequestComAddInAutomationService()
        {
            if (myApi == null) myApi = new TPXLApi(GetMainVM(), myEngine);
            return myApi;
        }
    }
}

using System;
using System.Linq;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;

namespace TruePlanningXLAddin.Tests
{
    public class AddInTests
    {
        private const string NoProject = "MessageForm: No TruePlanning project is open.";
        private readonly OfficeHost host = OfficeHost.Instance;

        private System.Collections.Generic.List<string> Click(string button)
        {
            return OfficeHost.Dialogs(() => host.Button(button).PerformClick());
        }

        [Fact]
        public void Open_IsRefusedWithoutALicence()
        {
            var dialogs = Click("btn_Open");

            Assert.Single(dialogs);
            Assert.StartsWith("ErrorForm", dialogs[0]);
            Assert.Contains("No license for COM is available", dialogs[0]);
        }

        [Theory]
        [InlineData("btn_Calc")]
        [InlineData("btn_Save")]
        [InlineData("btn_SaveAs")]
        [InlineData("btn_RunCalc")]
        [InlineData("btn_calcLookup")]
        [InlineData("btn_RunCalib")]
        [InlineData("btn_findingsFull")]
        [InlineData("btn_InputDiff")]
        [InlineData("btn_GetPivot")]
        [InlineData("btn_DetailedMCResults")]
        [InlineData("btn_FilterPbsSheet")]
        public void ProjectJobs_AskForAnOpenProject(string button)
        {
            Assert.Equal(new[] { NoProject }, Click(button));
        }

        [Fact]
        public void EveryProjectButton_IsRefusedInEditMode()
        {
            string[] buttons = { "btn_Open", "btn_Save", "btn_SaveAs", "btn_Create", "btn_Calc", "button1", "btn_RunCalc", "btn_calcLookup",
                "btn_SetupCalibration", "btn_RunCalib", "btn_SelInpMet", "btn_SelCalculators", "btn_SelTemporals", "btn_Prefs",
                "btn_FilterPbsSheet", "btn_findingsFull", "btn_InputDiff", "btn_SetupMCOptimizer", "btn_DetailedMCResults", "btn_GetPivot" };
            host.EditMode(true);
            try
            {
                foreach (string button in buttons)
                {
                    Assert.Equal(new[] { "MessageForm: Excel is in edit mode. Finish editing the cell first." }, Click(button));
                }
            }
            finally
            {
                host.EditMode(false);
            }
        }

        [Fact]
        public void About_ShowsTheVersionAndTheProject()
        {
            var dialogs = Click("btn_About");

            Assert.Contains("Version:  16.4", dialogs.Single());
            Assert.Contains("No Project Open", dialogs.Single());
        }

        [Fact]
        public void GenerateReport_WantsThePbsSheet()
        {
            Assert.Equal(new[] { "MessageForm: Select the PBS sheet." }, Click("button1"));
        }

        /// <summary>A project created through the API from a PBS sheet of an assembly and two boards.</summary>
        private Excel.Worksheet CreateProject()
        {
            Excel.Worksheet pbs = host.Sheet("PBS", "Cost Objects");
            object[] cells = { "Order", "Level", "Name", "Cost Object Type", 1.0, 1.0, "Sat", "Assembly", 2.0, 2.0, "Board", "Hardware Component", 3.0, 2.0, "Frame", "Hardware Component" };
            for (int i = 0; i < cells.Length; i++) pbs.Cells[2 + i / 4, 1 + i % 4].Value2 = cells[i];
            host.Api.CreateProject("United States", "Default", "2024", System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid() + ".tpprj"));
            return pbs;
        }

        private void CloseProject()
        {
            TruePlanningXLBrain.Brain.GetBrains(null).SetTPFileName("");
            foreach (Excel.Worksheet sheet in host.Excel.ActiveWorkbook.Worksheets.Cast<Excel.Worksheet>().Where(w => w.Name != "Sheet1").ToList()) sheet.Delete();
        }

        [Fact]
        public void GenerateReport_IsForTheSelectedPbsRow()
        {
            try
            {
                CreateProject().Cells[4, 3].Select();

                Assert.StartsWith("FavoriteReportForm", Click("button1").Single());
                Assert.Contains("Report Board", host.Excel.ActiveWorkbook.Worksheets.Cast<Excel.Worksheet>().Select(w => w.Name));
            }
            finally
            {
                CloseProject();
            }
        }

        [Fact]
        public void SelectInputsMetrics_ThroughTheApi_WritesTheColumns()
        {
            try
            {
                Excel.Worksheet pbs = CreateProject();
                host.Api.LaunchInputMetricSelector();
                host.Api.SelectInputsMetrics_SetColumnData("Manufacturing Complexity", "Input");
                host.Api.SelectInputsMetrics_SetColumnData("Estimated Cost", "Metric");

                host.Api.SelectInputsMetrics_OK();

                Assert.Equal(new object[] { "Manufacturing Complexity", "Estimated Cost" }, new object[] { pbs.Cells[2, 5].Value2, pbs.Cells[2, 6].Value2 });
                // The sheets are rebuilt with the screen frozen, and Excel shows them again afterwards.
                Assert.True(host.Excel.ScreenUpdating);
            }
            finally
            {
                CloseProject();
            }
        }

        [Fact]
        public void LookUpValue_IsForTheSelectedCalculatorCell()
        {
            try
            {
                CreateProject();
                host.Api.LaunchCalculatorSelector();
                host.Api.SelectCalculators_SelectForAdd("Hardware~!~Hardware Component~!~Hardware Calculators~!~Weight Calculator");
                host.Api.SelectCalculators_Add();
                host.Api.SelectCalculators_OK();
                Excel.Worksheet calculator = host.Excel.ActiveWorkbook.Worksheets["Weight Calculator"];
                calculator.Cells[4, 7].Select();

                string dialog = Click("btn_calcLookup").Single();

                Assert.StartsWith("LookupCalcVal", dialog);
                Assert.Contains("Weight Calculator : Density Units", dialog);
            }
            finally
            {
                CloseProject();
            }
        }

        [Fact]
        public void Preferences_OKFillsTheChosenSheets()
        {
            var dialogs = Click("btn_Prefs");

            Assert.Equal(2, dialogs.Count);
            Assert.StartsWith("SheetSelector", dialogs[0]);
            Assert.Equal(NoProject, dialogs[1]);
        }

        [Fact]
        public void Create_RefusesARepeatedSheetId()
        {
            Excel.Worksheet first = host.Sheet("CO 1", "Cost Objects");
            Excel.Worksheet second = host.Sheet("CO 2", "Cost Objects");
            try
            {
                var dialogs = Click("btn_Create");

                Assert.Single(dialogs);
                Assert.StartsWith("MessageForm", dialogs[0]);
                Assert.Contains("Cost Objects", dialogs[0]);
            }
            finally
            {
                first.Delete();
                second.Delete();
            }
        }

        [Fact]
        public void Startup_EnablesTheRibbonForTheWorkbook()
        {
            object[,] states = host.Api.GetButtonStates();

            Assert.All(Enumerable.Range(0, states.GetLength(0)), r => Assert.True((bool)states[r, 1], (string)states[r, 0]));
        }

        [Fact]
        public void Api_KeepsTheMessageForTheScript()
        {
            host.Api.Calculate(true);

            Assert.Equal("No TruePlanning project is open.", host.Api.GetAPIMessage());
        }

        [Fact]
        public void Api_GetSheetData_ReadsTheNamedSheet()
        {
            Excel.Worksheet sheet = host.Sheet("Data", "Order", "Name");
            try
            {
                sheet.Cells[2, 1].Value2 = 1.0;
                sheet.Cells[2, 2].Value2 = "Board";

                object[,] data = host.Api.GetSheetData("Data", false);

                Assert.Equal(new object[,] { { "Order", "Name" }, { 1.0, "Board" } }, data);
            }
            finally
            {
                sheet.Delete();
            }
        }

        [Fact]
        public void CalculatorInputEdit_MarksItsCalculatorToRun()
        {
            Excel.Worksheet sheet = host.Sheet("Calc Sheet", "Calculator");
            try
            {
                object[] header = { "Order", "Level", "Name", "Cost Object Type", "Run", "Quantity" };
                object[] row = { 1.0, 1.0, "Board", "Hardware Component", "No", 5.0 };
                for (int c = 0; c < header.Length; c++)
                {
                    sheet.Cells[2, c + 1].Value2 = header[c];
                    sheet.Cells[3, c + 1].Value2 = row[c];
                }

                sheet.Cells[4, 6].Value2 = 6.0;

                Assert.Equal("Yes", sheet.Cells[3, 5].Value2);
            }
            finally
            {
                sheet.Delete();
            }
        }

        [Fact]
        public void FillSheetFromTPData_MakesTheSheetAndItReadsBack()
        {
            var brain = TruePlanningXLBrain.Brain.GetBrains(null);
            var data = new TruePlanningXLDomain.ExcelData();
            data.SetDataSize(3, 2);
            object[] cells = { "Escalations", null, "Name", "Year of Economics", "Default", 2024.0 };
            for (int i = 0; i < cells.Length; i++) data.SetCell(i / 2, i % 2, cells[i]);
            var engine = new Engine.ExcelEngine(brain);

            engine.ProcessCmd(new TruePlanningXLDomain.ExcelSheetInfo(brain.GetPreferences(), data) { Command = "ExcelCmd_FillSheetFromTPData", SheetId = "Escalations" });
            Excel.Worksheet sheet = host.Excel.ActiveWorkbook.Worksheets["Escalations"];
            try
            {
                Assert.Equal("Default", sheet.Cells[3, 1].Value2);
                Assert.True(brain.CheckForSheetById("Escalations"));
            }
            finally
            {
                sheet.Delete();
            }
        }

        [Fact]
        public void FillSheetWithData_LeavesAHiddenSheetHidden()
        {
            Excel.Worksheet sheet = host.Sheet("Input Diff", "Input Diff");
            sheet.Visible = Excel.XlSheetVisibility.xlSheetHidden;
            var brain = TruePlanningXLBrain.Brain.GetBrains(null);
            var data = new TruePlanningXLDomain.ExcelData();
            data.SetDataSize(2, 1);
            data.SetCell(0, 0, "Input Diff");
            data.SetCell(1, 0, "Board");
            try
            {
                new Engine.ExcelEngine(brain).ProcessCmd(new TruePlanningXLDomain.ExcelSheetInfo(brain.GetPreferences(), data) { Command = "ExcelCmd_FillSheetWithDataNoFormattingClear", SheetId = "Input Diff" });

                Assert.Equal("Board", sheet.Cells[2, 1].Value2);
                Assert.Equal(Excel.XlSheetVisibility.xlSheetHidden, sheet.Visible);
            }
            finally
            {
                sheet.Delete();
            }
        }

        [Fact]
        public void CalibrationColumns_AreReplacedWhereverTheyStand()
        {
            Excel.Worksheet sheet = host.Sheet("Calibrated", "Calibrated", "Calibration Target", "Weight");
            sheet.Cells[2, 2].Value2 = "Estimated Cost";
            sheet.Cells[2, 3].Value2 = 12.0;
            var brain = TruePlanningXLBrain.Brain.GetBrains(null);
            var data = new TruePlanningXLDomain.ExcelData();
            data.SetDataSize(2, 1);
            data.SetCell(0, 0, "Calibration Target");
            data.SetCell(1, 0, "Labor Cost");
            try
            {
                new Engine.ExcelEngine(brain).ProcessCmd(new TruePlanningXLDomain.ExcelSheetInfo(brain.GetPreferences(), data) { Command = "ExcelCmd_ReplaceOrAppendColumnByHeader", SheetId = "Calibrated", CmdData = "0" });

                Assert.Equal(new object[] { "Weight", 12.0, "Calibration Target", "Labor Cost" }, new[] { sheet.Cells[1, 2].Value2, sheet.Cells[2, 2].Value2, sheet.Cells[1, 3].Value2, sheet.Cells[2, 3].Value2 });
            }
            finally
            {
                sheet.Delete();
            }
        }

        [Fact]
        public void UpdateSingleCell_WritesIntoTheNamedSheet()
        {
            Excel.Worksheet sheet = host.Sheet("Calc", "Calculator");
            try
            {
                TruePlanningXLBrain.Brain.GetBrains(null).UpdateCellOnSheet("Calc", 3, 2, "12.5");

                Assert.Equal("12.5", Convert.ToString(sheet.Cells[3, 2].Value2));
            }
            finally
            {
                sheet.Delete();
            }
        }
    }
}

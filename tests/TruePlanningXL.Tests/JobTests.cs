using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Xunit;

namespace TruePlanningXL.Tests
{
    /// <summary>The ribbon's jobs on a project created from the Cost Objects sheet (OpenProject stays behind the licence).</summary>
    [Collection("Excel")]
    public class JobTests : IDisposable
    {
        private readonly ExcelHost host = ExcelHost.Instance;
        private readonly string project = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".tpprj");

        public JobTests()
        {
            host.Clear();
            // Each job starts from the default preferences (the selections and calibration setup live there).
            File.Delete(Path.Combine(host.eb.myReg.GetTPAppDataDirectory(), "TPExcelSolPrefs.txt"));
            host.Brain.LoadPreferences();
            host.Sheets["PBS"] = ExcelHost.Sheet(5, "Cost Objects", null, null, null, null,
                "XLHeader_Order", "XLHeader_Level", "XLHeader_COName", "XLHeader_CostObjectType", "Weight",
                1, 1, "Sat", "Assembly", null,
                2, 2, "Board", "Hardware Component", 12);
            host.VM.CreateProject("Book1", "United States", "Default", "2024", false, project);
        }

        /// <summary>As the add-in's automation API drives the selection form.</summary>
        private void SelectInputsAndMetrics()
        {
            var selection = host.VM.LaunchInputMetricSelect(false, false);
            selection.SetColumnData("Manufacturing Complexity", "Input");
            selection.SetColumnData("Estimated Cost", "Metric");
            selection.OKClicked();
        }

        public void Dispose()
        {
            host.Brain.SetTPFileName("");
        }

        [Fact]
        public void CreateProject_FromTheCostObjectsSheet()
        {
            // The new cost objects hold their definitions' inputs from the tool's catalog, with the
            // sheet's values, and the brain writes the calculated project back to the sheet.
            var board = XDocument.Load(project).Root.Elements("CostObject").Single(c => (string)c.Attribute("Name") == "Board");
            Assert.Equal("5", (string)board.Elements("Input").Single(i => (string)i.Attribute("Name") == "Manufacturing Complexity").Attribute("Value"));
            Assert.Equal("12", (string)board.Elements("Input").Single(i => (string)i.Attribute("Name") == "Weight").Attribute("Value"));
            var update = host.Commands.Last(c => c.Command == "ExcelCmd_UpdateSingleColumn");
            Assert.Equal("Cost Objects", update.SheetId);
            Assert.Contains("Board", ((object[,])update.EData.Data).Cast<object>());
            Assert.Equal(project, host.Brain.GetTPFileName());
        }

        [Fact]
        public void CreateProject_ThatFails_KeepsTheOpenProjectsFile()
        {
            host.Sheets.Remove("PBS");

            host.VM.CreateProject("Book1", "United States", "Default", "2024", false, Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".tpprj"));

            Assert.Contains(host.Messages, m => m.StartsWith("Error: Cannot create project because a valid Excel sheet"));
            Assert.True(File.Exists(project));
        }

        [Fact]
        public void Calculate_WritesTheProjectBackToTheSheet()
        {
            host.Commands.Clear();

            Assert.True(host.VM.CalculateProject("Book1"));

            Assert.Contains(host.Commands, c => c.Command == "ExcelCmd_UpdateSingleColumn" && ((object[,])c.EData.Data).Cast<object>().Contains("Sat"));
        }

        [Fact]
        public void Save_WritesTheSheetsValuesToTheProjectFile()
        {
            host.Sheets["PBS"].SetCell(3, 4, 15);
            host.VM.ExcelSheetChanged("PBS", 4, 5, new object[,] { { 15 } }, "Cost Objects");
            host.Messages.Clear();

            host.VM.SaveProject("Book1", true);

            // The edit went through the calculate before the save into the file.
            Assert.DoesNotContain(host.Messages, m => m.StartsWith("Error"));
            var board = XDocument.Load(project).Root.Elements("CostObject").Single(c => (string)c.Attribute("Name") == "Board");
            Assert.Equal("15", (string)board.Elements("Input").Single(i => (string)i.Attribute("Name") == "Weight").Attribute("Value"));
        }

        [Fact]
        public void FindingsImport_FillsTheFindingsSheetFromTheProject()
        {
            host.Commands.Clear();

            host.VM.FindingsFullLoad("Book1");

            var fill = host.Commands.Single(c => c.Command == "ExcelCmd_FillSheetWithDataNoFormattingClear");
            Assert.Contains("Board", ((object[,])fill.EData.Data).Cast<object>());
        }

        [Fact]
        public void InputDiff_ListsTheInputsOffTheirDefaults()
        {
            host.Commands.Clear();

            host.VM.InputDiff("Book1");

            // The sheet set Board's Weight to 12; the catalog's default is 10.
            var cells = ((object[,])host.Commands.Single(c => c.Command == "ExcelCmd_FillSheetWithDataNoFormattingClear").EData.Data).Cast<object>().ToList();
            Assert.Contains("Board [Hardware Component]", cells);
            Assert.Contains("Weight", cells);
            Assert.Contains("10", cells);
            Assert.Contains("12", cells);
            Assert.DoesNotContain("Quantity", cells);
        }

        [Fact]
        public void Report_ForTheSelectedPbsRow()
        {
            host.Commands.Clear();

            object[,] report = host.VM.FavoritesReportWithoutDialog("Book1", 4, "Cost Summary");

            Assert.Contains("Board", report.Cast<object>());
            Assert.Contains(host.Commands, c => c.Command == "ExcelCmd_ReformatSheetWithHeaders" && c.SheetId == "Report");
        }

        [Fact]
        public void SelectInputsAndMetrics_AddsTheirColumnsToTheSheet()
        {
            host.Commands.Clear();

            SelectInputsAndMetrics();

            var headers = Enumerable.Range(0, host.Sheets["PBS"].ColCnt).Select(c => host.Sheets["PBS"].GetCell(1, c)).ToList();
            Assert.Contains("Manufacturing Complexity", headers);
            Assert.Contains("Estimated Cost", headers);
        }

        [Fact]
        public void Calibration_SetupAddsItsColumns_AndTheRunReportsEachTarget()
        {
            SelectInputsAndMetrics();
            host.VM.SetupCalibrationForApi("Hardware Component", "Manufacturing Complexity", "Hardware Component", "Estimated Cost", 0.01, 10, false, true);
            var pbs = host.Sheets["PBS"];
            int target = Enumerable.Range(0, pbs.ColCnt).Single(c => (string)pbs.GetCell(0, c) == "Calibration Target");
            Assert.Equal("Estimated Cost", pbs.GetCell(1, target));
            pbs.SetCell(3, target, 1000);
            host.Commands.Clear();

            host.VM.RunCalibration("Book1");

            // The tool's calibration engine is not rebuilt, so Board's target is reported as not met.
            pbs = host.Sheets["PBS"];
            Assert.Contains("Calibration Complete", Enumerable.Range(0, pbs.ColCnt).Select(c => pbs.GetCell(1, c)));
            Assert.Contains(host.Commands, c => c.Command == "ExcelCmd_AddCalibrationFailedFormatting");
        }

        [Fact]
        public void MCOptimizer_AddsItsColumnsToTheSheet()
        {
            host.VM.SetupMCOptimizer("Book1");

            var headers = Enumerable.Range(0, host.Sheets["PBS"].ColCnt).Select(c => host.Sheets["PBS"].GetCell(1, c)).ToList();
            Assert.Contains("Optimal Maintenance Concept", headers);
            Assert.Contains("System Operational Readiness", headers);
        }

        [Fact]
        public void Temporals_GetASheetPerSelectedInput()
        {
            var temporals = host.VM.LaunchTemporalSelect(false);
            temporals.SelectedToBeTreeNode("Hardware~!~Hardware Component~!~Production Rate");
            temporals.AddButtonPressed();
            temporals.OKClicked();

            var sheet = host.Sheets.Values.Single(d => (string)d.GetCell(0, 0) == "Temporal Cost Object");
            Assert.Equal("Production Rate", sheet.GetCell(0, 1));
            Assert.Contains("Board", ((object[,])sheet.Data).Cast<object>());
        }

        [Fact]
        public void Calculators_GetASheetPerSelectedCalculator()
        {
            var calculators = host.VM.LaunchCalculatorSelector(false);
            calculators.SelectedToBeTreeNode("Hardware~!~Hardware Component~!~Hardware Calculators~!~Weight Calculator");
            calculators.AddButtonPressed();
            calculators.OKClicked();

            var sheet = host.Sheets.Values.Single(d => (string)d.GetCell(0, 0) == "Calculator");
            Assert.Equal("Hardware.Hardware Component.Hardware Calculators.Weight Calculator", sheet.GetCell(0, 1));
            Assert.Contains("Board", ((object[,])sheet.Data).Cast<object>());
            Assert.Equal(new object[] { "Weight Calculator : Density", "Weight Calculator : Volume", "Weight" }, Enumerable.Range(5, 3).Select(c => sheet.GetCell(1, c)));

            // The calculator runs on its own inputs: the edited row's value reaches the calculator in the project
            // (the add-in's ExcelEngine marks the row to run; this host keeps the sheet as data).
            string name = host.Sheets.Single(d => d.Value == sheet).Key;
            sheet.SetCell(2, 5, 0.25);
            sheet.SetCell(2, 4, "Yes");
            host.VM.ExcelSheetChanged(name, 3, 6, new object[,] { { 0.25 } }, "Calculator");
            host.VM.RunCalculators("Book1");
            host.VM.SaveProject("Book1", false);
            var calculator = XDocument.Load(project).Root.Elements("CostObject").Single(c => (string)c.Attribute("Name") == "Board").Element("Calculator");
            Assert.Equal("0.25", (string)calculator.Elements("Input").Single(i => (string)i.Attribute("Name") == "Weight Calculator : Density").Attribute("Value"));
        }
    }
}

using System;
using System.IO;
using System.Linq;
using TruePlanningXLDAL;
using Xunit;

namespace TruePlanningXL.Tests
{
    [Collection("Excel")]
    public class EngineTests
    {
        private readonly ExcelHost host = ExcelHost.Instance;

        public EngineTests()
        {
            host.Clear();
        }

        [Fact]
        public void OpenProject_IsRefusedWithoutALicence()
        {
            string project = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample.tpprj");

            host.VM.OpenProject("Book1", project, false);

            Assert.Contains(host.Messages, m => m.Contains("No license for COM is available"));
            Assert.Empty(host.Commands);
            Assert.Equal("", host.Brain.GetTPFileName() ?? "");
        }

        [Fact]
        public void CreateProject_NeedsTheCostObjectsSheet()
        {
            // Headers as the add-in writes them (here the resource keys stand for their text), but
            // the third header is wrong.
            host.Sheets["Cost Objects"] = ExcelHost.Sheet(4, "Cost Objects", null, null, null,
                "XLHeader_Order", "XLHeader_Level", "Name", "XLHeader_CostObjectType", 1, 1, "Sat", "Assembly");
            string project = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".tpprj");

            host.VM.CreateProject("Book1", "United States", "Default", "2024", false, project);

            Assert.Contains(host.Messages, m => m.StartsWith("Error: Cannot create project because a valid Excel sheet"));
            Assert.Contains(host.Commands, c => c.Command == "ExcelCmd_GetHeadersFromSheet" && c.SheetId == "Cost Objects");
            Assert.False(File.Exists(project));
        }

        [Fact]
        public void CreateProject_WithNoFileNameGiven_LeavesNoProjectOpen()
        {
            host.Sheets["PBS"] = ExcelHost.Sheet(4, "Cost Objects", null, null, null,
                "XLHeader_Order", "XLHeader_Level", "XLHeader_COName", "XLHeader_CostObjectType", 1, 1, "Sat", "Assembly");

            // An empty name is what a cancelled Save As dialog gives.
            host.VM.CreateProject("Book1", "United States", "Default", "2024", false, "");

            Assert.False(host.Brain.IsProjectOpen());
        }

        [Fact]
        public void CalculatorEdit_MarksItsCalculatorToRun()
        {
            host.Sheets["Calc Sheet"] = ExcelHost.Sheet(7, "Calculator", null, null, null, null, null, null,
                "Order", "Level", "CO Name", "Type", "Calculator", "Run", "Input",
                1, 1, "Board", "Hardware Component", "Conceptual", "No", 5,
                null, null, null, null, null, null, 6);

            // Row 4, column 7 (1-based) is the second input row of the calculator that starts on row 3.
            host.VM.ExcelSheetChanged("Calc Sheet", 4, 7, new object[,] { { 6 } }, "Calculator");

            Assert.True(host.Brain.GetExcelDirty());
            var update = host.Commands.Single(c => c.Command == "ExcelCmd_UpdateSingleCell");
            Assert.Equal("Calc Sheet", update.GetSheetName());
            Assert.Equal("3~!~5~!~Yes", update.CmdData);
        }

        [Fact]
        public void WizardUpdate_TakesEachWizardsOwnRowsOnly()
        {
            var wizards = ExcelHost.Sheet(4, null, null, null, null, null, null, null, null,
                "Board", null, null, null, null, "Cost", "3", null,
                "Frame", null, null, null, null, "Weight", "9", "lb");
            var project = ExcelHost.Sheet(4, null, null, null, null, null, null, "Weight", null,
                null, "Board", null, null, null, "Frame", null, null);

            TruePlanningXLDomain.TPWizard.BuildUpdateGrid(wizards, ref project);

            Assert.Null(project.GetCell(2, 2));
            Assert.Equal(new object[] { "9", "lb" }, new[] { project.GetCell(3, 2), project.GetCell(3, 3) });
        }

        [Fact]
        public void InputMetricSelect_OffersTheToolsCostObjectsWithTheirInputsAndMetrics()
        {
            var form = new SelectionForm();
            var selection = new TruePlanningXLVM.ViewModels.InputMetricSelectViewModel(ExcelHost.TPVersion) { fullCOList = host.Brain.GetCOList() };

            selection.InitalizeForm(form);
            selection.SelectedCOChanged("Hardware Component");

            Assert.Contains("Hardware Component", form.CostObjects);
            Assert.Contains("Manufacturing Complexity", form.Inputs);
            Assert.Contains("Estimated Cost", form.Metrics);
        }

        [Fact]
        public void FlipAutoCalc_IsSavedWithThePreferences()
        {
            bool before = host.VM.AutoCalcOn();

            host.VM.FlipAutoCalc();
            host.Brain.LoadPreferences();

            Assert.Equal(!before, host.VM.AutoCalcOn());
            host.VM.FlipAutoCalc();
        }

        [Fact]
        public void Preferences_FromACorruptFileAreTheDefaults_AndTheFileGoes()
        {
            string file = Path.GetTempFileName();
            File.WriteAllText(file, "<Preferences><unclosed>");

            var prefs = new XmlBridge().GetPreferences(file);

            Assert.NotNull(prefs);
            Assert.False(File.Exists(file));
        }
    }
}

using System.IO;
using System.Linq;
using System.Xml.Linq;
using Newtonsoft.Json;
using TrueBOE.Model;
using Xunit;

namespace TrueBOE.Tests
{
    public class JobTests
    {
        private static Fixture Opened(string name)
        {
            var f = new Fixture();
            f.Open(Fixture.WriteProject(name), false);
            return f;
        }

        [Fact]
        public void SaveStoresTheConfigurationInTheProjectAndSaveAsInACopy()
        {
            var f = Opened("save.tpprj");
            f.Configuration.UserConfiguration.Options.ShowChart = false;
            var antenna = f.Configuration.UserConfiguration.WBSCERSelectionForCostObjects[0].CERSelectionForCostObjects.Single(c => c.CostObjectName == "Antenna");
            antenna.YAxisItemShortName = "Cost";
            f.DataEngine.SaveUserConfiguration(string.Empty);
            string copy = Path.Combine(Fixture.Root, "save-copy.tpprj");
            f.DataEngine.SaveUserConfiguration(copy);

            foreach (string path in new[] { Path.Combine(Fixture.Root, "save.tpprj"), copy })
            {
                var stored = JsonConvert.DeserializeObject<UserConfiguration>(XDocument.Load(path).Root.Element("BOEConfiguration").Value);
                Assert.False(stored.Options.ShowChart);
            }
            // Reading it back (as Open does for a project with a configuration) replaces the options in use.
            f.Configuration.UserConfiguration.Options.ShowChart = true;
            f.DataEngine.FillCER(string.Empty);
            Assert.False(f.Configuration.UserConfiguration.Options.ShowChart);
            // The CERs the user chose stand over those the tool offers when the data is read again.
            int steps = ReportEngine.GetDataTotalSteps();
            f.DataEngine.FillData(f.DataEngine.GetData(1, steps), steps);
            Assert.Equal("Cost", f.Configuration.UserConfiguration.WBSCERSelectionForCostObjects.Single().CERSelectionForCostObjects.Single(c => c.CostObjectName == "Antenna").YAxisItemShortName);
        }

        [Fact]
        public void OptionsChooseTheReportFiles()
        {
            var f = Opened("options.tpprj");
            Options edited = f.Configuration.UserConfiguration.Options.Clone();
            edited.CreateWordReport = false;
            f.Configuration.UserConfiguration.Options.Copy(edited);
            f.Configuration.CreateReportTableResourcesColumnDict();
            Assert.Equal(NameDefinition.ExtensionExcel, DataEngine.GetReportFileNameExtension(f.Configuration));

            f.Configuration.ReportPath = Fixture.Root + Path.DirectorySeparatorChar;
            f.Configuration.ReportName = "OptionsOnly";
            f.ReportEngine.CreateReport(1, ReportEngine.GetCreateReportTotalSteps(f.Configuration));
            Assert.True(File.Exists(Path.Combine(Fixture.Root, "OptionsOnly.xlsx")));
            Assert.False(File.Exists(Path.Combine(Fixture.Root, "OptionsOnly.docx")));
        }

        [Fact]
        public void BelroTixWritesTheImportFilesOnceAMappingIsChosen()
        {
            var f = new Fixture();
            Assert.Equal(new[] { "Contract WBS" }, f.Open(Fixture.WriteProject("belrotix.tpprj"), true));
            // MainWindow enables the button after the load.
            Assert.True(DataEngine.ShouldEnableBelroTixButton(f.Configuration));
            string tsk = Path.Combine(Fixture.Root, "Radar" + DataEngine.GetExportBelroTixFileNameExtension(f.Configuration));
            string error = string.Empty;
            f.DataEngine.ExportBelroTixFiles(tsk, ref error);

            Assert.Equal(string.Empty, error);
            Assert.Contains("\"Antenna\"", File.ReadAllText(tsk));
            Assert.Equal(2, XDocument.Load(Path.ChangeExtension(tsk, ".xml")).Root.Elements("Resource").Count());
            string ddr = File.ReadAllText(Path.ChangeExtension(tsk, ".ddr"));
            Assert.Contains("\"Antenna\",\"Labor\"", ddr);
            Assert.Contains("\"125\"", ddr);
            Assert.Contains("\"0.3\"", File.ReadAllText(Path.ChangeExtension(tsk, ".bur")));
            Assert.Contains("\"Licences\"", File.ReadAllText(Path.ChangeExtension(tsk, ".csv")));
        }

        [Fact]
        public void OpenReportsAMissingProjectAndSaveNeedsOneOpenProject()
        {
            var f = new Fixture();
            var opened = f.DataEngine.OpenProject(Path.Combine(Fixture.Root, "missing.tpprj"));
            Assert.Equal(string.Empty, opened.Item1);
            Assert.NotEqual(string.Empty, opened.Item2);
            var error = Assert.Throws<System.Exception>(() => f.DataEngine.SaveUserConfiguration(string.Empty));
            Assert.Equal(NameDefinition.ErrorMultipleProjectsExist, error.Message);
        }

        [Fact]
        public void GlobalSettingsApplyTheTypeCERToEachCostObjectOfThatType()
        {
            var f = new Fixture();
            var user = f.Configuration.UserConfiguration;
            var antenna = new CERSelectionForCostObject { MappingItemId = "", CostObjectId = "2", CostObjectDefinitionName = "Hardware Component" };
            var software = new CERSelectionForCostObject { MappingItemId = "", CostObjectId = "3", CostObjectDefinitionName = "Software Component", InputName = "Size" };
            user.WBSCERSelectionForCostObjects.Add(new WbsCERSelectionForCostObject { CERSelectionForCostObjects = { antenna, software } });
            // What the Global Settings view keeps when OK is clicked, then hands to the report engine.
            var types = new CERSelectionsForCostObjectType();
            types.CERSelectionForCostObjectTypes.Add(new CERSelectionForCostObjectType { CostObjectDefinitionName = "Hardware Component", InputName = "Weight",
                XAxisItemShortName = "Weight", YAxisItemShortName = "Labor Requirement", YAxisItemGroupShortName = NameDefinition.ShortGroupNameMetrics });
            user.CERSelectionsForCostObjectTypes.Add(types);
            f.ReportEngine.UpdateCERSelectionForCostObjects();

            Assert.Equal("Weight", antenna.InputName);
            Assert.Equal("Labor Requirement", antenna.YAxisItemShortName);
            Assert.Equal("Size", software.InputName);
        }
    }
}

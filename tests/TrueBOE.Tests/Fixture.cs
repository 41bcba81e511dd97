using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using Microsoft.Win32;
using TrueBOE;
using TrueBOE.Model;
using Xunit;

// Global holds the program's state (owner, licence, dialogs), so tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace TrueBOE.Tests
{
    /// <summary>
    /// The program as MainWindow joins it, without its window: the test owner (no dialogs), the
    /// licence loaded as App.OnStartup does (the stand-in refuses, so DataEngine's constructor stops
    /// at the check), then the engines set up as the rest of that constructor does.
    /// </summary>
    internal class Fixture
    {
        public static readonly string Root = Path.Combine(Path.GetTempPath(), "TrueBOE.Tests");
        public readonly ReportConfiguration Configuration = new ReportConfiguration();
        public readonly ReportDataSource DataSource = new ReportDataSource();
        public readonly BackgroundWorker Worker = new BackgroundWorker { WorkerReportsProgress = true };
        public readonly DataEngine DataEngine;
        public readonly ReportEngine ReportEngine;

        public Fixture()
        {
            Directory.CreateDirectory(Root);
            var version = FileVersionInfo.GetVersionInfo(typeof(Global).Assembly.Location);
            using (var key = Registry.CurrentUser.CreateSubKey(@"Software\PRICE Systems\TruePlanning_" + version.FileMajorPart + "_" + version.FileMinorPart))
            {
                key.SetValue("AppDataPath", Root);
            }
            Global.ApplicationOwner = Global.ApplicationOwnerEnum.TrueBOEFixture;
            Global.LoadLicense();
            DataEngine = new DataEngine(DataSource, Configuration, Worker);
            // Behind the licence check: what the constructor does for a licensed user.
            Set("_application", new TruePlanningApi_16_4.Application());
            Set("_tpApiSupport", new TPApiSupport_16_4.TPApiSupport());
            Set("_projectIds", new HashSet<string>());
            Set("_priceChartControl", new VelvoMex.PRICEChartControl());
            Set("_reportDataSource", DataSource);
            Set("_reportConfiguration", Configuration);
            Set("_getDataBackGroundWorker", Worker);
            Set("_operationName", "Getting Data");
            ReportEngine = new ReportEngine(DataSource, Configuration, Worker);
        }

        /// <summary>
        /// Open as the windows join it: DataSourceView's file choice lists the project's mappings, its OK keeps
        /// only this project, clears the configuration, takes the chosen mapping (the first listed when
        /// useMapping) and reads the stored configuration; MainWindow then loads the data.
        /// </summary>
        public List<string> Open(string path, bool useMapping)
        {
            string projectId = DataEngine.OpenProject(path).Item1;
            List<string> mappingNames = DataEngine.GetMappingNames(projectId);
            DataEngine.CloseAllProjectsButThisOne(projectId);
            Configuration.UserConfiguration.Clear();
            Configuration.SelectMappingName = useMapping ? mappingNames[0] : string.Empty;
            DataEngine.FillCER(Configuration.SelectMappingName);
            int steps = ReportEngine.GetDataTotalSteps();
            DataEngine.FillData(DataEngine.GetData(1, steps), steps);
            return mappingNames;
        }

        private void Set(string field, object value)
        {
            typeof(DataEngine).GetField(field, BindingFlags.NonPublic | BindingFlags.Instance).SetValue(DataEngine, value);
        }

        /// <summary>The chart design a sensitivity of the cost tool carries.</summary>
        private const string Chart = @"      <chartConfiguration>{""chartAppearance"":{""colorPalette"":""BrightPastel""},""showDataAndStatistics"":{""showInputCurrentValue"":true},
        ""legend"":{""show"":true},""title"":{""fontSize"":12,""name"":""CER""},""trendline"":{""showRSquare"":true,""showTrendlineEquation"":true,""types"":[""Linear""]},
        ""xAxis"":{""gridlines"":{""auto"":true},""value"":{""auto"":true}},""yAxis"":{""gridlines"":{""auto"":true},""value"":{""auto"":true}}}</chartConfiguration>";

        /// <summary>A project of the cost tool: a system with a hardware and a software item, each with a CER, and one mapping.</summary>
        public static string WriteProject(string name)
        {
            string path = Path.Combine(Root, name);
            File.WriteAllText(path,
@"<Project Name=""Radar"" Owner=""tester"" Country=""USA"" CurrencySymbol=""$"" FiscalYear=""2025"">
  <CostObject Name=""Radar"" Level=""1"" Definition=""Assembly"" EstimatedCost=""3000000"">
  </CostObject>
  <CostObject Name=""Antenna"" Level=""2"" Definition=""Hardware Component"" EstimatedCost=""1200000"">
    <Input Name=""Weight"" DataType=""Number"" Unit=""lbs"" Value=""120""/>
    <Metric Name=""Labor Requirement"" DataType=""Number"" Unit=""hours"" Value=""8000""/>
    <Sensitivity inputName=""Weight"" outputName=""Weight"" outputShortName=""Weight"" output2Name=""Labor Requirement"" output2ShortName=""Labor Requirement"" findingContentId=""1"">
      <Point input=""100"" output=""100"" output2=""7000""/>
      <Point input=""120"" output=""120"" output2=""8000""/>
      <Point input=""140"" output=""140"" output2=""9100""/>
" + Chart + @"
    </Sensitivity>
    <Activity Name=""Design"" Definition=""Design"" ActivityType=""Development"" EstimatedCost=""400000"" StartDate=""2025-01-01"">
      <Resource Name=""Engineer"" ResourceType=""Labor"" EstimatedCost=""400000"" EstimatedCostVector=""100000 150000 150000"" LaborRequirementVector=""800 1200 1200"" BurdenPool=""Engineering"">
        <BurdenRate Input=""Fringe"" Values=""0.3""/>
      </Resource>
    </Activity>
  </CostObject>
  <CostObject Name=""Signal Software"" Level=""2"" Definition=""Software Component"" EstimatedCost=""1800000"">
    <Input Name=""Size"" DataType=""Number"" Unit=""SLOC"" Value=""45000""/>
    <Metric Name=""Labor Requirement"" DataType=""Number"" Unit=""hours"" Value=""600""/>
    <Sensitivity inputName=""Size"" outputName=""Size"" outputShortName=""Size"" output2Name=""Labor Requirement"" output2ShortName=""Labor Requirement"" findingContentId=""1"">
      <Point input=""40000"" output=""40000"" output2=""520""/>
      <Point input=""45000"" output=""45000"" output2=""600""/>
      <Point input=""50000"" output=""50000"" output2=""690""/>
" + Chart + @"
    </Sensitivity>
    <Activity Name=""Code"" Definition=""Code"" ActivityType=""Development"" EstimatedCost=""90000"" StartDate=""2025-02-01"">
      <Resource Name=""Licences"" ResourceType=""Material"" EstimatedCost=""90000""/>
    </Activity>
  </CostObject>
  <Mapping Name=""Contract WBS""/>
  <Finding ContentId=""1"">{""dataGrid"":{""types"":{""Name"":""text"",""Weight"":""double"",""Labor Requirement"":""double""},
    ""data"":[{""Name"":""Mast radar"",""Weight"":90,""Labor Requirement"":6400},{""Name"":""Ship radar"",""Weight"":150,""Labor Requirement"":9800}]}}</Finding>
</Project>");
            return path;
        }
    }
}

using System;
using System.Configuration;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.ServiceModel.Configuration;
using BOEMaxApiSvc;
using BOEMaxInt.BL;
using BOEMaxInt.DAL;
using BOEMaxInt.ViewModel;
using LaunchPadUtility;
using Xunit;

namespace BOEMaxInt.Tests
{
    /// <summary>
    /// The program's two jobs as App.OnStartup runs them, in Prod mode, against the BOEMax service replacement
    /// started on the address of the program's endpoint setting, with a fresh copy of its data.
    /// </summary>
    public partial class BOEMaxJobTests : IDisposable
    {
        static readonly string AppPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
        readonly string _dir = Path.Combine(Path.GetTempPath(), "boemax-" + Guid.NewGuid());
        readonly ServiceHost _host;
        readonly ApiDataService _service;

        public BOEMaxJobTests()
        {
            Directory.CreateDirectory(_dir);
            string data = Path.Combine(_dir, "BOEMaxData.xml");
            File.Copy(Path.Combine(AppPath, "BOEMaxData.xml"), data);
            var client = (ClientSection)ConfigurationManager.GetSection("system.serviceModel/client");
            _host = ApiDataService.Start(data, client.Endpoints[0].Address.ToString());
            _service = (ApiDataService)_host.SingletonInstance;
        }

        public void Dispose()
        {
            _host.Close();
            Directory.Delete(_dir, true);
        }

        string Map(string name)
        {
            string file = Path.Combine(_dir, name);
            File.Copy(Path.Combine(AppPath, "Data", name), file);
            return file;
        }

        /// <summary>
        /// Runs a job as the program would: in a domain based on the program's folder (the manager finds the map
        /// schema there), with the program's config file.
        /// </summary>
        static void RunAsProgram(CrossAppDomainDelegate job, string map)
        {
            var setup = new AppDomainSetup { ApplicationBase = AppPath, ConfigurationFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile };
            AppDomain domain = AppDomain.CreateDomain("BOEMaxInt", null, setup);
            domain.SetData("map", map);
            try { domain.DoCallBack(job); }
            finally { AppDomain.Unload(domain); }
        }

        static void Pull()
        {
            ChooseEstimate((string)AppDomain.CurrentDomain.GetData("map"), 0).CreateInboundBOEMaxWbs();
        }

        static void Push()
        {
            string map = (string)AppDomain.CurrentDomain.GetData("map");
            ChooseEstimate(map, 0).PushDataToBOEMax(map, "Radar Upgrade");
        }

        /// <summary>What OnStartup does once the window closes on the estimate at the given row.</summary>
        static BOEMaxEstimateManager ChooseEstimate(string map, int row)
        {
            var manager = new BOEMaxEstimateManager();
            manager.SetRunMode("Prod");
            manager.SetTargetFile(map);
            var viewModel = new SelectEstimateViewModel(manager, "demo.user", "<password>");
            viewModel.SetCurrentSelectedItem(row);
            manager.SetBOEMaxCredentials("demo.user", "<password>");
            manager.SetSelectedEstimate(viewModel.GetSelectedEstimate());
            return manager;
        }

        [Fact]
        public void Pull_WritesTheChosenEstimatesWbsAndResourcesIntoTheMap()
        {
            string map = Map("pull.tpmap");
            LaunchInfo launch = GenXmlHandlerFactory.GetLoadTypeAndFile(map);
            Assert.Equal(LaunchInfo.LaunchMode.TargetInOutModule, launch.curLaunchMode);
            Assert.NotEqual("ExportToBOEMax", launch.CurExternalProduct.Name);

            RunAsProgram(Pull, map);

            var rows = GenXmlHandlerFactory.GetCurrentHandler().GetWBSMapFromMapFile(map, AppPath).Values
                .Select(v => v[0] + " " + v[1]).ToArray();
            Assert.Equal(new[] { " WBS", "1 Radar Upgrade", "1.1 Program Management", "1.1.1 PM - Program Management",
                "1.2 Antenna Design", "1.2.1 ENG - Engineer", "1.2.2 QA - Quality Assurance",
                "1.3 Antenna Build", "1.3.1 MFG - Manufacturing", "1.3.2 QA - Quality Assurance" }, rows);
            Assert.Equal("BOEMax", GenXmlHandlerFactory.GetLoadTypeAndFile(map).CurExternalProduct.Name);
        }

        [Fact]
        public void Push_SendsTheMapsHoursPerResourceIntoTheEstimatesBudget()
        {
            string map = Map("push.tpmap");
            LaunchInfo launch = GenXmlHandlerFactory.GetLoadTypeAndFile(map);
            Assert.Equal(LaunchInfo.LaunchMode.TargetInOutModule, launch.curLaunchMode);
            Assert.Equal("ExportToBOEMax", launch.CurExternalProduct.Name);

            RunAsProgram(Push, map);

            // 100 + 120 + 0 ("x") + 80 for the engineer, half of 500 + 500 for manufacturing; zero hours and
            // resources without hours keep their values, and the other project is not touched.
            Assert.Equal(new[] { "1:", "1.1:PM=400", "1.2:ENG=300,QA=160", "1.3:MFG=500,QA=240" }, Budget("Radar Upgrade"));
            Assert.Equal(new[] { "1:", "1.1:ENG=300" }, Budget("Ground Station"));
        }

        [Fact]
        public void Wbs_KeepsAChildThatSharesAResourceKey_AndAResourceOfAnUnknownCode()
        {
            var rows = _service.Data.Budgets.Single(b => b.Project == "Ground Station").Rows;
            rows.Insert(1, new BudgetTbl { assignment1 = "1.1.1", assignment1description = "Survey Report" });
            rows[2].resources = rows[2].resources.Concat(new[] { new BudgetResourceTbl { resourcecode = "GEO", value = 5 } }).ToArray();

            var wbs = new BOEMaxBridge().GetWbs("Ground Station", "demo.user", "<password>").Select(w => w[0] + " " + w[1]).ToArray();
            Assert.Contains("1.1.1 Survey Report", wbs);
            Assert.Contains("1.1.2 GEO - ", wbs);
        }

        string[] Budget(string project)
        {
            return _service.Data.Budgets.Single(b => b.Project == project).Rows
                .Select(r => r.assignment1 + ":" + string.Join(",", (r.resources ?? new BudgetResourceTbl[0]).Select(x => x.resourcecode + "=" + x.value)))
                .ToArray();
        }

        [Fact]
        public void Factory_GivesTheBridgeOfTheRunMode_AndKeepsTheModeOnAnUnknownName()
        {
            BOEMaxBridgeFactory.SetRunMode("Prod");
            Assert.IsType<BOEMaxBridge>(BOEMaxBridgeFactory.GetBOEMaxBridge());
            BOEMaxBridgeFactory.SetRunMode("prod");
            Assert.IsType<BOEMaxBridge>(BOEMaxBridgeFactory.GetBOEMaxBridge());
            BOEMaxBridgeFactory.SetRunMode("Test");
            Assert.IsType<BOEMaxBridgeStub>(BOEMaxBridgeFactory.GetBOEMaxBridge());
            var provided = new BOEMaxBridgeStub();
            BOEMaxBridgeFactory.SetIBridge(provided);
            BOEMaxBridgeFactory.SetRunMode("Provided");
            Assert.Same(provided, BOEMaxBridgeFactory.GetBOEMaxBridge());
            BOEMaxBridgeFactory.SetRunMode("Undefined");
            Assert.Null(BOEMaxBridgeFactory.GetBOEMaxBridge());
        }

        [Fact]
        public void Selection_OutsideTheEstimateList_LeavesNoEstimate()
        {
            var manager = new BOEMaxEstimateManager();
            manager.SetRunMode("Test");
            var viewModel = new SelectEstimateViewModel(manager, "demo.user", "<password>");
            viewModel.SetCurrentSelectedItem(1);
            Assert.Equal("B", viewModel.GetSelectedEstimate());
            viewModel.SetCurrentSelectedItem(2);
            Assert.Equal(string.Empty, viewModel.GetSelectedEstimate());
            viewModel.SetCurrentSelectedItem(-1);
            Assert.Equal(string.Empty, viewModel.GetSelectedEstimate());
        }
    }
}

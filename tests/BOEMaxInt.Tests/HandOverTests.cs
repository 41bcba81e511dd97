using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using BOEMaxInt.BL;
using EMViewerLib.Domain;
using LaunchPadUtility;
using Xunit;

namespace BOEMaxInt.Tests
{
    /// <summary>The mapping tool (034) hands its own map to the program, as its BOEMax commands do.</summary>
    public partial class BOEMaxJobTests
    {
        /// <summary>What App.OnStartup does with the map it is started with, once its window closes on the first estimate.</summary>
        static void Start()
        {
            string map = (string)AppDomain.CurrentDomain.GetData("map");
            LaunchInfo launch = GenXmlHandlerFactory.GetLoadTypeAndFile(map);
            string loadFileName = launch.curLaunchMode == LaunchInfo.LaunchMode.TargetInOutModule ? map : string.Empty;
            BOEMaxEstimateManager manager = ChooseEstimate(loadFileName, 0);
            if (launch.CurExternalProduct.Name == "ExportToBOEMax")
                manager.PushDataToBOEMax(loadFileName, "Radar Upgrade");
            else
                manager.CreateInboundBOEMaxWbs();
        }

        /// <summary>
        /// Runs a command of the mapping tool, started in this test's folder. The WPF program can't run here: a
        /// script in its place hands the map it is given to the test, which runs the program's job on it, and
        /// hands it back when the test is done.
        /// </summary>
        TPProject HandOver(Action<TPProject> command, Action<TPProject> before = null)
        {
            File.WriteAllText(Path.Combine(_dir, "BOEMaxInt.exe"), "#!/bin/sh\nd=$(dirname \"$0\")\ncp \"$1\" \"$d/in\" && mv \"$d/in\" \"$d/map.tpmap\"\n"
                + "while [ ! -e \"$d/done\" ]; do sleep 0.1; done\ncp \"$d/map.tpmap\" \"$1\"\n");
            Process.Start("chmod", "+x \"" + Path.Combine(_dir, "BOEMaxInt.exe") + "\"").WaitForExit();
            foreach (string schema in Directory.GetFiles(AppPath, "*.xsd"))
                File.Copy(schema, Path.Combine(_dir, Path.GetFileName(schema)));
            TPProject p = MappingTool.Start(_dir + Path.DirectorySeparatorChar);
            before?.Invoke(p);

            Task run = Task.Run(() => command(p));
            string map = Path.Combine(_dir, "map.tpmap");
            while (!File.Exists(map) && !run.IsCompleted)
                Thread.Sleep(100);
            try { RunAsProgram(Start, map); }
            finally { File.WriteAllText(Path.Combine(_dir, "done"), ""); }
            run.Wait();
            return p;
        }

        [Fact]
        public void MappingToolGetsTheWbsOfTheChosenEstimate()
        {
            TPProject p = HandOver(tool => tool.GetWBSfromBOEMax());
            Assert.Equal("1.2.1 ENG - Engineer", p.GetWBSItemFullName("1.2.1"));
        }

        [Fact]
        public void MappingToolExportsTheHoursMappedOnAResource()
        {
            // The estimate's WBS, as the program hands it back on a pull.
            string pulled = Map("pull.tpmap");
            RunAsProgram(Pull, pulled);
            // The cost tool's project, its labor hours spread over two months.
            XDocument project = XDocument.Load(Path.Combine(AppPath, "Radar.xml"));
            XElement labor = project.Descendants("Resource").First();
            labor.SetAttributeValue("LaborRequirementVector", "4 6");
            labor.Parent.SetAttributeValue("StartDate", "2027-01-01");
            project.Save(Path.Combine(_dir, "Radar.xml"));
            HandOver(tool => tool.ExportBOEMax(), tool =>
            {
                tool.OpenProject(new TPProjectDetails { FileName = Path.Combine(_dir, "Radar.xml") });
                tool.FillTrees();
                tool.FillPBSAssignmentsAndWbsFromFile(pulled);
                tool.RecordDrop(new Guid("00000000-0000-0000-0000-0000000000c1"), tool.GetWBSElement("1.2.1").UniqueId, 100, 100, false, 0);
            });
            Assert.Equal(new[] { "1:", "1.1:PM=400", "1.2:ENG=10,QA=160", "1.3:MFG=2000,QA=240" }, Budget("Radar Upgrade"));
        }
    }
}

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using LaunchPadUtility;
using WeldeMex.Aceit.AceEngine;
using Xunit;

namespace AceitInt.Tests
{
    public partial class JobTests
    {
        static readonly string AppPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;

        /// <summary>Runs AceitInt.exe's Main in a domain based, as the program's own, on its folder.</summary>
        private static void Run(params string[] args)
        {
            var setup = new AppDomainSetup { ApplicationBase = AppPath, ConfigurationFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile };
            AppDomain domain = AppDomain.CreateDomain("AceitInt", null, setup);
            try
            {
                Assert.Equal(0, domain.ExecuteAssembly(AppPath + "AceitInt.exe", args));
            }
            finally
            {
                AppDomain.Unload(domain);
            }
        }

        /// <summary>An estimate of a parent with two children and a row without ID, and a map that targets it.</summary>
        private static string NewEstimateAndMap(string launchType, out string estimateFile)
        {
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(folder);
            estimateFile = Path.Combine(folder, "est.aces");
            var session = new Session();
            session.Open(estimateFile);
            string[,] rows = { { "1", "Vehicle", "0" }, { "1.1", "Frame", "1" }, { "1.2", "Engine", "1" }, { "", "Notes", "0" } };
            session.Estimate.InsertAt(1, 4);
            for (int i = 0; i < 4; i++)
            {
                session.Estimate[i + 1].SetAttribute((int)Row.AttributeID.ID, rows[i, 0]);
                session.Estimate[i + 1].SetAttribute((int)Row.AttributeID.Name, rows[i, 1]);
                session.Estimate[i + 1].SetAttribute((int)Row.AttributeID.TrueIndent, rows[i, 2]);
            }
            session.Estimate.Properties.FirstYear = 2025;
            session.Estimate.Properties.LastYear = 2025;
            session.SaveAs(estimateFile);
            session.Close();
            string map = Path.Combine(folder, "x.tpmap");
            File.WriteAllText(map, "<?xml version=\"1.0\" encoding=\"utf-8\"?><TPWbs><Version>1.3</Version><Name>x</Name><Id>" + Guid.NewGuid() + "</Id><LaunchType>"
                + launchType + "</LaunchType><TargetPath>" + estimateFile + "</TargetPath><WbsMasterList /></TPWbs>");
            return map;
        }

        // The mapper (033, WPF) cannot run here: this script takes its place and puts a mapped
        // workbook made by the test into the package it is given, under the name the package holds.
        private static void InstallMapperStandIn(string mappedWorkbook)
        {
            File.WriteAllText(AppPath + "TrueMapper.exe", "#!/bin/sh\npython3 -c 'import sys, zipfile; n = zipfile.ZipFile(sys.argv[1]).namelist()[0]; "
                + "zipfile.ZipFile(sys.argv[1], \"w\").write(sys.argv[2], n)' \"$(printf %s \"$1\" | tr '\\\\' /)\" \"" + mappedWorkbook + "\"\n");
            System.Diagnostics.Process.Start("chmod", "+x \"" + AppPath + "TrueMapper.exe\"").WaitForExit();
            Environment.CurrentDirectory = AppPath;
        }

        [Fact]
        public void EstimateAndSaveFile_WriteTheMappedCostsIntoACopy()
        {
            NewEstimateAndMap("FileOpened", out string estimate);
            var rows = new List<List<string>> { ExcelHandler.GetHeaders().Concat(new[] { "[FY2025]", "[FY2026]" }).ToList() };
            rows.Add(rows[0].Select(h => "").ToList());
            rows.Add(new List<string> { "1", "Vehicle", Guid.NewGuid().ToString(), "10", "250", "100", "350", "200", "150" });
            rows.Add(new List<string> { "1.2", "Engine", Guid.NewGuid().ToString(), "1", "50", "0", "50", "20", "30" });
            string mapped = Path.Combine(Path.GetDirectoryName(estimate), "mapped.xlsx");
            new ExcelHandler().CreateExcelFile(rows, mapped);
            InstallMapperStandIn(mapped);
            string saved = Path.Combine(Path.GetDirectoryName(estimate), "saved.aces");

            Run(estimate, saved);

            var session = new Session();
            session.Open(saved);
            ColumnCollection columns = session.Estimate.Columns;
            Row vehicle = session.Estimate[1], engine = session.Estimate[3];
            Assert.Equal("", vehicle.GetAttribute(columns.GetColumnID("FY 2025")));
            Assert.Equal("50", engine.GetAttribute(columns.GetColumnID("Equation / Throughput")));
            Assert.Equal("$", engine.GetAttribute(columns.GetColumnID("Units")));
            Assert.Equal("30", engine.GetAttribute(columns.GetColumnID("FY 2026")));
            Assert.Equal(2026, session.Estimate.Properties.LastYear);
            session.Close();
        }

        [Fact]
        public void MapWithoutSaveLaunchType_GetsTheEstimateWbs()
        {
            string map = NewEstimateAndMap("FileOpened", out string estimate);
            Run(map);
            var elements = XDocument.Load(map).Descendants("WbsElement").Skip(1).ToList();
            Assert.Equal(new[] { "Vehicle", "Frame", "Engine" }, elements.Select(e => (string)e.Element("Name")));
            Assert.Equal(new[] { "1", "1.1", "1.2" }, elements.Select(e => (string)e.Element("Id")));
            Assert.Equal("AutoLaunchMap", (string)XDocument.Load(map).Root.Element("LaunchType"));
        }

        [Fact]
        public void ExternalProductSave_WritesCostsAndYearColumnsIntoTheEstimate()
        {
            string map = NewEstimateAndMap("FileOpened", out string estimate);
            Run(map);
            XDocument doc = XDocument.Load(map);
            doc.Root.Element("LaunchType").Value = "ExternalProductSave";
            foreach (XElement element in doc.Descendants("WbsElement"))
                element.Element("WbsResults").ReplaceWith(XElement.Parse("<WbsResults><WbsResult><TotalCost>300</TotalCost><LaborRequirement>1</LaborRequirement>"
                    + "<LaborRequirementFiscalYear>FY2025~!~1;FY2027~!~0</LaborRequirementFiscalYear><LaborCost>200</LaborCost><LaborCostFiscalYear>FY2025~!~120;FY2027~!~80</LaborCostFiscalYear>"
                    + "<NonLaborCost>100</NonLaborCost><NonLaborCostFiscalYear>FY2025~!~60;FY2027~!~40</NonLaborCostFiscalYear></WbsResult></WbsResults>"));
            doc.Save(map);
            Run(map);

            var session = new Session();
            session.Open(estimate);
            ColumnCollection columns = session.Estimate.Columns;
            Assert.Equal(2027, session.Estimate.Properties.LastYear);
            Row vehicle = session.Estimate[1], engine = session.Estimate[3];
            Assert.Equal("", vehicle.GetAttribute(columns.GetColumnID("Equation / Throughput")));
            Assert.Equal("300", engine.GetAttribute(columns.GetColumnID("Equation / Throughput")));
            Assert.Equal("BY", engine.GetAttribute(columns.GetColumnID("Phasing Method")));
            Assert.Equal("2025", engine.GetAttribute(columns.GetColumnID("Fiscal Year")));
            Assert.Equal("180", engine.GetAttribute(columns.GetColumnID("FY 2025")));
            Assert.Equal("120", engine.GetAttribute(columns.GetColumnID("FY 2027")));
            session.Close();
        }

        [Fact]
        public void ExternalProductSave_AddsEachSeriesIntoItsOwnYear()
        {
            string map = NewEstimateAndMap("FileOpened", out string estimate);
            Run(map);
            XDocument doc = XDocument.Load(map);
            doc.Root.Element("LaunchType").Value = "ExternalProductSave";
            // No labor hours, labor in 2025 and 2027, non-labor in 2027 only, with a trailing separator.
            foreach (XElement element in doc.Descendants("WbsElement"))
                element.Element("WbsResults").ReplaceWith(XElement.Parse("<WbsResults><WbsResult><TotalCost>200</TotalCost><LaborRequirement>0</LaborRequirement><LaborRequirementFiscalYear />"
                    + "<LaborCost>160</LaborCost><LaborCostFiscalYear>FY2025~!~120;FY2027~!~40</LaborCostFiscalYear><NonLaborCost>40</NonLaborCost><NonLaborCostFiscalYear>FY2027~!~40;</NonLaborCostFiscalYear></WbsResult></WbsResults>"));
            doc.Save(map);
            Run(map);

            var session = new Session();
            session.Open(estimate);
            ColumnCollection columns = session.Estimate.Columns;
            Assert.Equal("120", session.Estimate[3].GetAttribute(columns.GetColumnID("FY 2025")));
            Assert.Equal("80", session.Estimate[3].GetAttribute(columns.GetColumnID("FY 2027")));
            session.Close();
        }
    }
}

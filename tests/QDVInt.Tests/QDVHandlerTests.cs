using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using LaunchPadUtility;
using QDVInt;
using Xunit;

namespace QDVInt.Tests
{
    /// <summary>
    /// Runs QDVHandler as Program.Main builds it, on .tpqdv packages made here: a QDV workbook
    /// ("condensed_boq" sheet, two header rows) zipped alone or with its map.
    /// </summary>
    public partial class QDVHandlerTests
    {
        static readonly string AppPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
        static readonly string[] Ids = { "11111111-1111-1111-1111-111111111111", "22222222-2222-2222-2222-222222222222", "33333333-3333-3333-3333-333333333333" };
        static readonly IZipHandler Zip = ZipHandlerFactory.GetZipHandler(ZipHandlerFactory.HandlerType.DotNetZip);

        readonly string dir = Path.Combine(Path.GetTempPath(), "qdv" + Guid.NewGuid().ToString("N"));

        public QDVHandlerTests()
        {
            Directory.CreateDirectory(dir);
        }

        static QDVHandler NewHandler()
        {
            return new QDVHandler(GenXmlHandlerFactory.GetCurrentHandler(), Zip, new ExcelAccess(), AppPath);
        }

        // A package named after the test folder, so that its workbook extracts to a fresh name in the temp folder.
        string MakeTpqdv(string secondName, params string[] extraFiles)
        {
            string name = Path.GetFileName(dir);
            string xlsx = Path.Combine(dir, name + ".xlsx");
            var rows = new List<List<string>> { ExcelHandler.GetHeaders(), ExcelHandler.GetEmptyRow() };
            rows.Add(new List<string> { "1", "Site", Ids[0], "", "", "", "" });
            rows.Add(new List<string> { "1.1", secondName, Ids[1], "", "", "", "" });
            rows.Add(new List<string> { "2", "Build", Ids[2], "", "", "", "" });
            new ExcelHandler().CreateExcelFile(rows, xlsx);
            Zip.CompressFiles(new List<string> { xlsx }.Concat(extraFiles).ToList(), dir, name + ".tpqdv");
            File.Delete(xlsx);
            return Path.Combine(dir, name + ".tpqdv");
        }

        List<WBSElement> ReadWorkbook(string tpqdv, out List<string> entries)
        {
            string outDir = Path.Combine(dir, "out" + Guid.NewGuid().ToString("N"));
            entries = Zip.ExtractFiles(dir + Path.DirectorySeparatorChar, Path.GetFileName(tpqdv), outDir);
            return new ExcelHandler().DataFromExcelPostMapping(Path.Combine(outDir, entries.Single(e => e.EndsWith(".xlsx"))));
        }

        // The mapper (033, WPF) cannot run here: this script takes its place and writes one result into every WBS element of the map it is given (its path in the program's backslash form).
        static void InstallMapperStandIn()
        {
            string result = "<WbsResults><WbsResult><TotalCost>300</TotalCost><LaborRequirement>40</LaborRequirement><LaborCost>200</LaborCost><NonLaborCost>100</NonLaborCost></WbsResult></WbsResults>";
            File.WriteAllText(AppPath + "TrueMapper.exe", "#!/bin/sh\nsed -i 's#<WbsResults />#" + result + "#' \"$(printf %s \"$1\" | tr '\\\\' /)\"\n");
            System.Diagnostics.Process.Start("chmod", "+x \"" + AppPath + "TrueMapper.exe\"").WaitForExit();
        }

        [Fact]
        public void Tpqdv_BuildsTheMap_RunsTheMapper_AndWritesItsResultsIntoThePackage()
        {
            string tpqdv = MakeTpqdv("Pour");
            InstallMapperStandIn();

            NewHandler().ProcessArgs(new List<string> { tpqdv }, AppPath);

            List<string> entries;
            List<WBSElement> rows = ReadWorkbook(tpqdv, out entries);
            Assert.Equal(2, entries.Count);
            Assert.Equal(new[] { "1", "1.1", "2" }, rows.Select(r => r.Id));
            Assert.All(rows, r => Assert.Equal(40, r.LaborRequirement));
            Assert.All(rows, r => Assert.Equal(300, r.TotalCost));
        }

        [Fact]
        public void LoadDataFromQVDFile_KeepsAMatchingMap_AndRebuildsAChangedOne()
        {
            string first = Path.Combine(dir, Path.GetFileName(dir) + ".tpmap");
            File.Copy(NewHandler().LoadDataFromQVDFile(MakeTpqdv("Pour"), string.Empty, AppPath), first);
            string firstId = XDocument.Load(first).Root.Element("Id").Value;

            // Same rows: the stored map is kept, with its launch type and target rewritten.
            string same = MakeTpqdv("Pour", first);
            string kept = NewHandler().LoadDataFromQVDFile(same, Path.Combine(dir, "kept.tpmap"), AppPath);
            Assert.Equal(firstId, XDocument.Load(kept).Root.Element("Id").Value);
            Assert.Equal(same, GenXmlHandlerFactory.GetLoadTypeAndFile(kept).TargetFile);

            // A renamed row: a new map is written from the workbook.
            string changed = MakeTpqdv("Pour slab", first);
            string rebuilt = NewHandler().LoadDataFromQVDFile(changed, Path.Combine(dir, "new.tpmap"), AppPath);
            Assert.NotEqual(firstId, XDocument.Load(rebuilt).Root.Element("Id").Value);
            Assert.Equal("Pour slab", GenXmlHandlerFactory.GetCurrentHandler().GetWBSMapFromMapFile(rebuilt, AppPath)[2][1]);
        }

        [Fact]
        public void Tpmap_LoadsTheMapOutOfThePackage_ThenSavesResultsBackIntoIt()
        {
            string tpqdv = MakeTpqdv("Pour");
            string launch = Path.Combine(dir, "launch.tpmap");
            File.WriteAllText(launch, "<TPWbs><Version>1.4</Version><LaunchType>QDVTPMLoad</LaunchType><TargetPath>" + tpqdv + "</TargetPath></TPWbs>");

            NewHandler().ProcessArgs(new List<string> { launch }, AppPath);
            var map = GenXmlHandlerFactory.GetCurrentHandler().GetWBSMapFromMapFile(launch, AppPath);
            Assert.Equal(new[] { "1.1", "Pour", Ids[1] }, map[2]);

            // The mapper hands the map back with results and the save launch type.
            string text = File.ReadAllText(launch).Replace("<LaunchType>AutoLaunchMap</LaunchType>", "<LaunchType>TPMSaveToTPM</LaunchType>")
                .Replace("<WbsResults />", "<WbsResults><WbsResult><TotalCost>5</TotalCost><LaborRequirement>1</LaborRequirement><LaborCost>2</LaborCost><NonLaborCost>3</NonLaborCost></WbsResult></WbsResults>");
            File.WriteAllText(launch, text);
            NewHandler().ProcessArgs(new List<string> { launch }, AppPath);

            List<string> entries;
            List<WBSElement> rows = ReadWorkbook(tpqdv, out entries);
            Assert.Contains("launch.tpmap", entries);
            Assert.All(rows, r => Assert.Equal(5, r.TotalCost));
            Assert.All(rows, r => Assert.Equal(3, r.NonLaborCost));
        }

        [Fact]
        public void BadArguments_AndPackages_AreRefused()
        {
            Assert.Equal("Only one command line argument should be provided",
                Assert.Throws<Exception>(() => NewHandler().ProcessArgs(new List<string>(), AppPath)).Message);

            var output = new StringWriter();
            Console.SetOut(output);
            NewHandler().ProcessArgs(new List<string> { "notes.txt" }, AppPath);
            Assert.Contains("*.tpqdv or *.tpmap", output.ToString());

            string extra = Path.Combine(dir, Path.GetFileName(dir) + "a.txt"), extra2 = Path.Combine(dir, Path.GetFileName(dir) + "b.txt");
            File.WriteAllText(extra, "a");
            File.WriteAllText(extra2, "b");
            Assert.Equal("Invalid number of files in QDV provided zip file",
                Assert.Throws<Exception>(() => NewHandler().LoadDataFromQVDFile(MakeTpqdv("Pour", extra, extra2), string.Empty, AppPath)).Message);
        }
    }
}

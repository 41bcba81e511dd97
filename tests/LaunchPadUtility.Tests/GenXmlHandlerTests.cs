using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using LaunchPadUtility;
using Xunit;

namespace LaunchPadUtility.Tests
{
    public class GenXmlHandlerTests
    {
        static readonly string AppPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
        static readonly Guid Site = new Guid("11111111-1111-1111-1111-111111111111");
        static readonly Guid Build = new Guid("22222222-2222-2222-2222-222222222222");

        static string Data(string name) => Path.Combine(AppPath, "Data", name);

        static string Temp(string text)
        {
            string file = Path.GetTempFileName();
            File.WriteAllText(file, text);
            return file;
        }

        [Fact]
        public void GetXmlHandler_PicksTheHandlerOfTheFilesVersion()
        {
            Assert.IsType<GenXmlHandlerV1_0>(GenXmlHandlerFactory.GetXmlHandler(Data("v1_0.tpmap")));
            Assert.IsType<GenXmlHandlerV1_1>(GenXmlHandlerFactory.GetXmlHandler(Data("v1_1.tpmap")));
            Assert.IsType<GenXmlHandlerV1_3>(GenXmlHandlerFactory.GetXmlHandler(Data("v1_3.tpmap")));
            Assert.Null(GenXmlHandlerFactory.GetXmlHandler(Temp("<TPWbs><Version>9.9</Version></TPWbs>")));
            Assert.IsType<GenXmlHandlerV1_4>(GenXmlHandlerFactory.GetCurrentHandler());
        }

        [Fact]
        public void GetLoadTypeAndFile_ReadsModeTargetAndCommand_AndRefusesOldVersions()
        {
            LaunchInfo li = GenXmlHandlerFactory.GetLoadTypeAndFile(Data("v1_3.tpmap"));
            Assert.Equal(LaunchInfo.LaunchMode.FileOpened, li.curLaunchMode);
            Assert.Equal(@"C:\work\site.tpqdv", li.TargetFile);
            Assert.Equal("QdvInt.exe", li.CurExternalProduct.ExePath);
            Assert.Equal(Data("v1_3.tpmap"), li.LaunchFileName);

            string save = Temp("<TPWbs><Version>1.4</Version><LaunchType>TPMSaveToTPM</LaunchType><Command>a~!~b</Command></TPWbs>");
            li = GenXmlHandlerFactory.GetLoadTypeAndFile(save);
            Assert.Equal(LaunchInfo.LaunchMode.TPMSaveToTPM, li.curLaunchMode);
            Assert.Equal("TPQDV", li.CurExternalProduct.Name);

            Assert.Throws<Exception>(() => GenXmlHandlerFactory.GetLoadTypeAndFile(Data("v1_1.tpmap")));
        }

        [Fact]
        public void FixBadEncodingLabel_MakesAUtf16LabelledFileReadable()
        {
            string bad = Temp(File.ReadAllText(Data("v1_1.tpmap")).Replace("utf-8", "utf-16"));
            Assert.True(GenXmlHandlerFactory.FileContainsBadEncodingLabel(bad));
            Assert.ThrowsAny<Exception>(() => GenXmlHandlerFactory.GetXmlHandler(bad));

            string fixedFile = GenXmlHandlerFactory.FixBadEncodingLabel(bad);
            string[] lines = File.ReadAllLines(fixedFile);
            Assert.Contains("utf-8", lines[0]);
            Assert.Contains("TPWbsV1_1.xsd", lines[1]);
            Assert.IsType<GenXmlHandlerV1_1>(GenXmlHandlerFactory.GetXmlHandler(fixedFile));
            Assert.Equal(3, GenXmlHandlerFactory.GetXmlHandler(fixedFile).GetWBSMapFromMapFile(fixedFile, AppPath).Count);
            GenXmlHandlerFactory.DeleteTempXmlFile(fixedFile);
            Assert.False(File.Exists(fixedFile));
        }

        [Fact]
        public void CurrentHandler_SavesANewWbsFromRows_AndReadsItBack()
        {
            var rows = new List<List<string>>
            {
                new List<string> { "1", " Site ", "120.5" },
                new List<string> { "1.1.0", "Pour", "7" },
                new List<string> { "1.2", "Frame" },
                new List<string> { "2", "Build", "x" },
            };
            string map = Path.GetTempFileName();
            IGenXmlHandler handler = GenXmlHandlerFactory.GetCurrentHandler();
            handler.SaveXmlFromExternalDataToLoadNewWbsWithCostWithExistingPBS(rows, "QDV", @"C:\q.tpqdv", string.Empty, AppPath, "a~!~b~!~c~!~d", map);

            Assert.IsType<GenXmlHandlerV1_4>(GenXmlHandlerFactory.GetXmlHandler(map));
            SortedDictionary<int, List<string>> wbs = handler.GetWBSMapFromMapFile(map, AppPath);
            Assert.Equal(new[] { 0, 1, 2, 3 }, wbs.Keys);
            Assert.Equal(new[] { "", "WBS", Guid.Empty.ToString() }, wbs[0]);
            Assert.Equal("Site", wbs[1][1]);
            Assert.Equal("1.1", wbs[2][0]);
            Assert.Equal("Build", wbs[3][1]);

            // 1.1 is nested under 1, and 2 is a second top row under the root.
            var doc = System.Xml.Linq.XDocument.Load(map);
            var root = doc.Root.Element("WbsMasterList").Element("WbsElement");
            var top = root.Element("WbsElements").Elements("WbsElement").ToList();
            Assert.Equal(new[] { "1", "2" }, top.Select(e => e.Element("Id").Value));
            Assert.Equal("1.1", top[0].Element("WbsElements").Element("WbsElement").Element("Id").Value);
            Assert.Equal("120.5", top[0].Element("ProvidedCost").Value);

            Assert.Equal(4, handler.GetWbsIdsInOrder(map, AppPath).Count);
            Assert.Equal("AutoLaunchMap", handler.GetLaunchType(map, AppPath));
            Assert.Equal(@"C:\q.tpqdv", handler.GetTargetFileFromTPMap(map, AppPath));
            Assert.Equal(LaunchInfo.LaunchMode.AutoLaunchMap, GenXmlHandlerFactory.GetLoadTypeAndFile(map).curLaunchMode);
        }

        [Fact]
        public void SaveWithExistingPBS_KeepsCostObjects_AndDropsAssignmentsToElementsNoLongerThere()
        {
            var rows = new List<List<string>> { new List<string> { "1", "Site", Site.ToString() } };
            string map = Path.GetTempFileName();
            new GenXmlHandlerV1_3().SaveXmlFromExternalDataToLoadNewWbsWithCostWithExistingPBS(rows, "QDV", "t", Data("v1_3.tpmap"), AppPath, "c", map);

            var ids = System.Xml.Linq.XDocument.Load(map).Descendants("WbsElementId").Select(e => e.Value).ToList();
            Assert.Equal(new[] { Site.ToString() }, ids);
            Assert.True(new GenXmlHandlerV1_3().GetWbsIdsInOrder(map, AppPath).ContainsKey(Site));
        }

        [Fact]
        public void V1_3_ReadsResultsAndHoursByMonth()
        {
            var handler = new GenXmlHandlerV1_3();
            SortedDictionary<Guid, List<string>> results = handler.GetWBSResultsFromMapFile(Data("v1_3.tpmap"), AppPath);
            Assert.Equal(new[] { "40", "200", "100", "300", "1", "Site", "FY2024:40", "FY2024:200", "FY2024:100", "1" }, results[Site]);
            Assert.Equal("0", results[Build][3]);
            Assert.Equal("", results[Build][5]);

            // 160 and 80 hours at 25 percent; the month that is not a number counts as 0.
            SortedDictionary<Guid, List<List<string>>> hours = handler.GetHoursByMonthPerWbsElement(Data("v1_3.tpmap"), AppPath);
            Assert.Equal(new[] { "1/1/2024", "40", "0", "20" }, hours[Site].Single());
            Assert.False(hours.ContainsKey(Build));
        }

        [Fact]
        public void UpdateLaunchTypeAndTarget_ForcesAutoLaunchMap_AndOldVersionsMarkTheName()
        {
            string outFile = Path.GetTempFileName();
            new GenXmlHandlerV1_3().UpdateXMLForLaunchTypeAndTargetPath(Data("v1_3.tpmap"), "new.tpqdv", AppPath, outFile);
            Assert.Equal("AutoLaunchMap", new GenXmlHandlerV1_3().GetLaunchType(outFile, AppPath));
            Assert.Equal("new.tpqdv", new GenXmlHandlerV1_3().GetTargetFileFromTPMap(outFile, AppPath));

            new GenXmlHandlerV1_0().UpdateXMLForLaunchTypeAndTargetPath(Data("v1_0.tpmap"), "new.tpqdv", AppPath, outFile);
            Assert.Equal("Old map~!~AutoLaunchMap~!~new.tpqdv", System.Xml.Linq.XDocument.Load(outFile).Root.Element("Name").Value);
            Assert.Equal(" Site ", System.Xml.Linq.XDocument.Load(outFile).Descendants("Name").ElementAt(2).Value);
        }

        [Fact]
        public void OldVersions_ReadTheWbsMap_AndRefuseNewerOperations()
        {
            var map = new GenXmlHandlerV1_0().GetWBSMapFromMapFile(Data("v1_0.tpmap"), AppPath);
            Assert.Equal(new[] { "1", "Site", Site.ToString() }, map[1]);
            Assert.Equal(3, new GenXmlHandlerV1_2().GetWBSMapFromMapFile(Data("v1_1.tpmap"), AppPath).Count);
            Assert.Throws<NotSupportedException>(() => new GenXmlHandlerV1_1().SaveXmlFromExternalDataToLoadNewWbsWithCostWithExistingPBS(null, "", "", "", AppPath, "", ""));
        }

        [Fact]
        public void MapsWrittenOnOneLine_Load()
        {
            string v1_0 = Temp(File.ReadAllText(Data("v1_0.tpmap")).Replace("\n", ""));
            Assert.False(GenXmlHandlerFactory.FileContainsBadEncodingLabel(v1_0));
            Assert.Equal(new[] { "1", "Site", Site.ToString() }, GenXmlHandlerFactory.GetXmlHandler(v1_0).GetWBSMapFromMapFile(v1_0, AppPath)[1]);

            string v1_1 = Temp(File.ReadAllText(Data("v1_1.tpmap")).Replace("\n", ""));
            Assert.Equal(3, GenXmlHandlerFactory.GetXmlHandler(v1_1).GetWBSMapFromMapFile(v1_1, AppPath).Count);
            Assert.Equal(3, new GenXmlHandlerV1_2().GetWBSMapFromMapFile(v1_1, AppPath).Count);
        }

        [Fact]
        public void InvalidMaps_AreRefused()
        {
            string badOrder = Temp(File.ReadAllText(Data("v1_3.tpmap")).Replace("<Order>2</Order>", "<Order>two</Order>"));
            Assert.ThrowsAny<Exception>(() => new GenXmlHandlerV1_3().GetWBSMapFromMapFile(badOrder, AppPath));

            string dup = Temp(File.ReadAllText(Data("v1_3.tpmap")).Replace("<Order>2</Order>", "<Order>1</Order>"));
            Assert.Contains("no dups", Assert.Throws<Exception>(() => new GenXmlHandlerV1_3().GetWBSMapFromMapFile(dup, AppPath)).Message);

            string noWbs = Temp("<?xml version=\"1.0\" encoding=\"utf-8\"?>\n<TPWbs>\n<Version>1.4</Version><LaunchType>Undefined</LaunchType></TPWbs>");
            Assert.Equal("tpmap file does not contain a valid WBS", Assert.Throws<Exception>(() => new GenXmlHandlerV1_4().GetWbsIdsInOrder(noWbs, AppPath)).Message);
        }
    }
}

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Microsoft.Win32;
using OfficeOpenXml;
using TrueViewerDomain;
using TrueViewerViewModels;
using Xunit;

namespace TrueViewerLib.Tests
{
    /// <summary>
    /// The explorer's jobs through MainViewModel as MainWindow creates it, from just behind the
    /// licence check, on an index kept in a fresh data folder per test.
    /// </summary>
    public class MainViewModelTests
    {
        readonly string dir = Path.Combine(Path.GetTempPath(), "TrueViewer" + Guid.NewGuid().ToString("N"));
        readonly TestEngine eng = new TestEngine();
        readonly MainViewModel vm;
        readonly List<bool> buttons = new List<bool>();

        public MainViewModelTests()
        {
            Directory.CreateDirectory(dir);
            Registry.CurrentUser.CreateSubKey(@"Software\TorsaNo\TruePlanning_16_4").SetValue("AppDataPath", dir);
            vm = new MainViewModel(eng);
            vm.EnableFileGenButtonsEvent += (s, e) => buttons.Add(e.EnableButton);
            vm.ConfigureEnvironment();
            vm.SetupMainVM();
        }

        string Project(string relPath, Action<XDocument> edit = null)
        {
            string path = Path.Combine(dir, relPath);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            var project = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Radar.tpprj"));
            edit?.Invoke(project);
            project.Save(path);
            return path;
        }

        string ImportAndSearch(string searchStr, Action<XDocument> edit = null)
        {
            string file = Project(Path.Combine("projects", "Radar.tpprj"), edit);
            vm.SingleImport(file);
            Assert.Equal(file + " imported", eng.WaitForTask());
            vm.SearchForFiles(searchStr);
            return file;
        }

        static object[,] Sheet(string file, string name)
        {
            using (var package = new ExcelPackage(new FileInfo(file)))
            {
                var ws = package.Workbook.Worksheets[name];
                var cells = new object[ws.Dimension.End.Row, ws.Dimension.End.Column];
                for (int r = 0; r < cells.GetLength(0); r++)
                    for (int c = 0; c < cells.GetLength(1); c++) cells[r, c] = ws.Cells[r + 1, c + 1].Value;
                return cells;
            }
        }

        [Fact]
        public void LicenceCheckRefuses()
        {
            Assert.False(vm.IsLicensed());
        }

        [Fact]
        public void ImportSearchOpenWithHighlightAndCopyPath()
        {
            string file = ImportAndSearch("antenna");
            Assert.Equal(new[] { true }, buttons);

            vm.FileSelectedInListBox("Radar");
            PbsTreeViewModel top = Assert.Single(eng.Trees);
            Assert.Equal("Version: 16.4.0", top.VersionDescription);
            var system = (PbsTreeViewModel)Assert.Single(top.Children);
            Assert.Equal("Radar System", system.Name);
            Assert.False(system.IsHighlighted);
            var parts = system.Children.Cast<PbsTreeViewModel>().ToList();
            Assert.Equal(new[] { "Antenna", "Receiver" }, parts.Select(p => p.Name));
            Assert.Equal(new[] { true, false }, parts.Select(p => p.IsHighlighted));

            top.CopyPath();
            Assert.Equal(file, eng.Clipboard);
        }

        [Fact]
        public void BulkImportRecursesAndListsFailures_FileDataShowsTreeAndStats()
        {
            Project(Path.Combine("bulk", "Radar.tpprj"));
            Project(Path.Combine("bulk", "sub", "Radar2.tpprt"));
            File.WriteAllText(Path.Combine(dir, "bulk", "sub", "broken.tpprj"), "not a project");
            File.WriteAllText(Path.Combine(dir, "bulk", "notes.txt"), "skipped");

            vm.BulkImport(Path.Combine(dir, "bulk"));
            string msg = eng.WaitForTask();
            Assert.StartsWith("2 of 3 files imported", msg);
            Assert.Contains("broken.tpprj", msg);

            vm.FileDataDisplay();
            var folders = eng.FileInfo.Children.Cast<DirectoryTreeViewModel>().ToList();
            Assert.Equal(new[] { Path.Combine(dir, "bulk"), Path.Combine(dir, "bulk", "sub") }, folders.Select(f => f.Name));
            Assert.Equal("Radar2", ((DirectoryTreeViewModel)Assert.Single(folders[1].Children)).Name);

            folders[0].ShowFileStats();
            Assert.Equal(new[] { "16.4.0|.tpprj|1", "16.4.0|.tpprt|1", "All|All|2" },
                eng.FileStats.Rows.Cast<System.Data.DataRow>().Select(r => string.Join("|", r.ItemArray)));
        }

        [Fact]
        public void ClearDatabaseEmptiesTheIndex()
        {
            ImportAndSearch("Hardware");
            vm.ClearDatabase();
            Assert.Empty(vm.SearchForFiles("Hardware"));
            Assert.Equal(new[] { true, false, false }, buttons);
        }

        [Fact]
        public void FindingsFileHoldsEveryRowWithItsSourceFile()
        {
            ImportAndSearch("Antenna");
            string output = Path.Combine(dir, "findings.xlsx");
            vm.BuildFindingsFile(output, false);
            Assert.Equal("Findings file " + output + " created", eng.WaitForTask());

            object[,] cells = Sheet(output, "Cost Objects");
            Assert.Equal(4, cells.GetLength(0));
            Assert.Equal("Source File", cells[0, 4]);
            Assert.Equal("Radar.tpprj", cells[2, 4]);
        }

        [Fact]
        public void FindingsFileOfAProjectWithOneInputKindAppendsTheAttributes()
        {
            ImportAndSearch("Antenna", p => p.Descendants("Input").Where(i => (string)i.Attribute("Name") != "Weight").Remove());
            string output = Path.Combine(dir, "findings.xlsx");
            vm.BuildFindingsFile(output, false);
            Assert.Equal("Findings file " + output + " created", eng.WaitForTask());

            object[,] cells = Sheet(output, "Cost Objects");
            var headers = Enumerable.Range(0, cells.GetLength(1)).Select(c => (string)cells[0, c]).ToList();
            Assert.Equal("Note (Text)", Assert.Single(headers, h => h.EndsWith("(Text)")));
            Assert.Equal("phased array", cells[2, headers.IndexOf("Note (Text)")]);
            Assert.Equal("120", Convert.ToString(cells[2, headers.IndexOf("Weight (Number;;Input)")]));
        }

        [Fact]
        public void FindingsFileOnSearchCriteriaKeepsTheFoundSubtreeUnderItsHeaders()
        {
            ImportAndSearch("Antenna");
            string output = Path.Combine(dir, "findings.xlsx");
            vm.BuildFindingsFile(output, true);
            Assert.Equal("Findings file " + output + " created", eng.WaitForTask());

            object[,] cells = Sheet(output, "Cost Objects");
            Assert.Equal(2, cells.GetLength(0));
            var antenna = Enumerable.Range(0, cells.GetLength(1)).ToDictionary(c => (string)cells[0, c], c => Convert.ToString(cells[1, c]));
            Assert.Equal(new[] { "2", "Antenna", "Hardware", "120", "900" },
                new[] { "Level", "Name", "Definition Name", "Weight (Number;;Input)", "Estimated Cost (Number;;Metric)" }.Select(h => antenna[h]));
        }

        [Fact]
        public void FindingsFromTemplateKeepsTheSearchedRowsAndTemplateColumns()
        {
            ImportAndSearch("Antenna");
            string template = Path.Combine(dir, "template.xlsx");
            var headers = new ExcelData();
            headers.SetDataSize(1, 5);
            new[] { "Level", "Row", "Name", "Definition Name", "Weight (Number;;Input)" }.Select((h, i) => { headers.SetCell(0, i, h); return h; }).ToList();
            new ExcelAccess().SaveFile(template, headers);

            string output = Path.Combine(dir, "findings.xlsx");
            vm.BuildFindingsFileFromTemplate(template, output, true);
            Assert.Equal("Findings file " + output + " created", eng.WaitForTask());

            object[,] cells = Sheet(output, "Cost Objects");
            Assert.Equal(2, cells.GetLength(0));
            Assert.Equal("Antenna", cells[1, 2]);
            Assert.Equal("Hardware", cells[1, 3]);
            Assert.Equal("Weight (Number;;Input)", cells[0, 4]);
            Assert.Equal("120", Convert.ToString(cells[1, 4]));
        }

        [Fact]
        public void FindingsFromATemplateWithNoInputColumnsKeepsItsMetrics()
        {
            ImportAndSearch("Antenna");
            string template = Path.Combine(dir, "template.xlsx");
            var headers = new ExcelData();
            headers.SetDataSize(1, 5);
            new[] { "Level", "Row", "Name", "Definition Name", "Estimated Cost (Number;;Metric)" }.Select((h, i) => { headers.SetCell(0, i, h); return h; }).ToList();
            new ExcelAccess().SaveFile(template, headers);

            string output = Path.Combine(dir, "findings.xlsx");
            vm.BuildFindingsFileFromTemplate(template, output, true);
            Assert.Equal("Findings file " + output + " created", eng.WaitForTask());

            object[,] cells = Sheet(output, "Cost Objects");
            Assert.Equal("Antenna", cells[1, 2]);
            Assert.Equal("900", Convert.ToString(cells[1, 4]));
        }

        [Fact]
        public void FindingsFileOfAMissingProjectReportsTheError()
        {
            string file = ImportAndSearch("Antenna");
            File.Delete(file);
            vm.BuildFindingsFile(Path.Combine(dir, "findings.xlsx"), false);
            Assert.Contains("Radar.tpprj", eng.WaitForTask());
            Assert.False(File.Exists(Path.Combine(dir, "findings.xlsx")));
        }

        [Fact]
        public void PhaseChartHoldsCostByPhaseAndLabor()
        {
            ImportAndSearch("Antenna");
            string output = Path.Combine(dir, "graph.xlsx");
            vm.CreatePhaseChart(output);
            Assert.Empty(eng.Messages);

            object[,] cells = Sheet(output, "Data");
            Assert.Equal(new object[] { "Radar", 500d, 400d, 600d }, Enumerable.Range(0, 4).Select(c => cells[1, c]));
            Assert.Equal("Labor Requirment", cells[0, 8]);
            Assert.Equal(300d, cells[1, 8]);
        }

        [Fact]
        public void OpeningAFileThatIsNotAProjectShowsWhy()
        {
            string file = Path.Combine(dir, "old.tpprj");
            File.WriteAllText(file, "<Workbook/>");
            eng.OpenProject(new List<string> { file }, new List<List<int>> { new List<int>() });
            Assert.Empty(eng.Trees);
            Assert.Contains("Only projects from TruePlanning 2014.2 and 2016.0 are supported", Assert.Single(eng.Messages));
        }
    }
}

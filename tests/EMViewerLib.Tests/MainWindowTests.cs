using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Data.SQLite;
using EMViewerLib.Domain;
using EMViewerViewModel.ViewModel;
using LaunchPadUtility;
using MvvmFoundation.Wpf;
using Xunit;

namespace EMViewerLib.Tests
{
    /// <summary>The main view model as the mapping window (033 EMVTreeR) creates and answers it.</summary>
    public class MainWindowTests
    {
        // The program's base directory ends with a separator; the test host's does not.
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;

        static MainWindowViewModel Window(Messenger msg, string pickedFile, LaunchInfo launch = null)
        {
            MapFileTestsSetup.Registry();
            // The window's own strings, loaded as EMVTreeR.GetLocalStrings loads them.
            IStringMapper sm = StringMapperFactory.GetCurrentMapper();
            foreach (System.Collections.DictionaryEntry entry in EMViewerTree.LocalResources.EMVTreeRes.ResourceManager.GetResourceSet(System.Globalization.CultureInfo.InvariantCulture, true, true))
            {
                sm.SetValue(entry.Key.ToString(), entry.Value.ToString());
            }
            SortedDictionary<string, string> settings = new SortedDictionary<string, string> { { "ShowZeroActs", "false" }, { "SuspendGridUpdate", "false" }, { "Log", "false" } };
            MainWindowViewModel vm = new MainWindowViewModel(settings, msg, Dir, launch ?? new LaunchInfo(), sm);
            // The window's file dialog answers with the picked file, as HandleGetExternalFileName does.
            vm.GetExternalProductFileNameEvent += (s, e) => msg.NotifyColleagues("SetExternalFileName", pickedFile);
            return vm;
        }

        [Fact]
        public void OpenMapCommandFillsTreesWhileInstallAndLicenceChecksKeepProjectCommandsOff()
        {
            string map = Path.Combine(Path.GetTempPath(), "open-" + Guid.NewGuid() + ".tpmap");
            File.Copy(Path.Combine(Dir, "Data", "Sample.tpmap"), map);
            Messenger msg = new Messenger();
            MainWindowViewModel vm = Window(msg, map);
            List<CommandControl.Commands> menus = null;
            vm.ManageMenusEvent += (s, e) => menus = e.cc;

            vm.CmdOpenTPMap.Execute(null);

            Assert.False(vm.TruePlanningIsInstalled);
            Assert.Contains(Path.GetFileNameWithoutExtension(map), vm.MainTitle);
            Assert.NotNull(vm.tpSFvm.GetTreeViewById(Development));
            Assert.Contains(CommandControl.Commands.CloseTPMap, menus);
            Assert.DoesNotContain(CommandControl.Commands.OpenTPProject, menus);
            Assert.DoesNotContain(CommandControl.Commands.SaveTPMap, menus);
            File.Delete(map);
        }
    
        [Fact]
        public void CommandLineModeOpensTheMapFileItWasGiven()
        {
            // As App.Main builds it for "EMViewerTree.exe commandline Sample.tpmap", and EMVTreeR copies it.
            string map = Path.Combine(Path.GetTempPath(), "cmd-" + Guid.NewGuid() + ".tpmap");
            File.Copy(Path.Combine(Dir, "Data", "Sample.tpmap"), map);
            LaunchInfo launch = new LaunchInfo(LaunchInfo.LaunchMode.CommandLine, map);
            launch.CurExternalProduct.Name = "commandline";
            MainWindowViewModel vm = Window(new Messenger(), null, new LaunchInfo(launch));

            vm.RunCommandLineLaunch();

            Assert.Contains(Path.GetFileNameWithoutExtension(map), vm.MainTitle);
            Assert.NotNull(vm.tpSFvm.GetTreeViewById(Development2));
            File.Delete(map);
        }

        /// <summary>
        /// Opens the map through Open, then the cost tool project behind the licence gate of Import > TruePlanning
        /// Project: the steps OpenTPProject takes after its file dialog.
        /// </summary>
        static MainWindowViewModel ProjectWindow(Messenger msg)
        {
            MainWindowViewModel vm = Window(msg, Path.Combine(Dir, "Data", "Sample.tpmap"));
            vm.CmdOpenTPMap.Execute(null);
            vm.OpenTruePlanningProject(new TPProjectDetails { FileName = Path.Combine(Dir, "Data", "Radar.xml") });
            vm.FillTree();
            TPProject.Instance.FillPBSAssignmentsAndWbsFromFile(Path.Combine(Dir, "Data", "Sample.tpmap"));
            msg.NotifyColleagues("RefillPBS");
            return vm;
        }

        static readonly Guid Radar = new Guid("00000000-0000-0000-0000-0000000000b1"), Radar2 = new Guid("00000000-0000-0000-0000-0000000000b2");
        static readonly Guid Design = new Guid("00000000-0000-0000-0000-0000000000a2"), Build = new Guid("00000000-0000-0000-0000-0000000000a3");
        static readonly Guid Development = new Guid("00000000-0000-0000-0000-0000000000c1"), Development2 = new Guid("00000000-0000-0000-0000-0000000000c2");

        static int Assigned(Guid activity, Guid wbs)
        {
            return TPProject.Instance.GetPBSAct(activity).myRes.SelectMany(r => r.AssignmentElements.Values).Count(a => a.WbsElementId == wbs);
        }

        [Fact]
        public void ProjectFromCostToolShowsGlobalTreeAndPatternSavedInUserCacheIsApplied()
        {
            Messenger msg = new Messenger();
            MainWindowViewModel vm = ProjectWindow(msg);
            TPProject p = TPProject.Instance;
            Assert.Equal("Hardware", ((GcoCostObjectViewModel)vm.gcoVM.Children.Single().Children.Single()).Name);
            Assert.Equal(new[] { "Radar", "Radar 2" }, vm.tpSFForCOvm.Children.Single().Children.Cast<TPCostObjectViewModel>().Select(c => c.Name));

            // The cost tool's per-user cache of its installation (version 16.4), with the table the patterns are kept in.
            string db = Path.Combine(Path.GetTempPath(), "TruePlanning_16_4", "UserCache", "UserCache");
            Directory.CreateDirectory(Path.GetDirectoryName(db));
            using (SQLiteConnection c = new SQLiteConnection("DataSource = " + db))
            {
                c.Open();
                new SQLiteCommand("DROP TABLE IF EXISTS Patterns; CREATE TABLE Patterns (PatternId GUID, Name TEXT, Pattern TEXT)", c).ExecuteNonQuery();
            }

            // Create pattern: the global Development activity of Hardware dropped on 1.1 Design, saved as "Half".
            p.RecordPatternActivityDrop("Hardware", "Development", Design, 50);
            vm.LaunchSavePatternDlgEvent += (s, e) => vm.PatternName = "Half";
            vm.SavePattern();
            p.LoadPatternsFromDB();
            Assert.Equal(new[] { "Half" }, vm.GetPatternNames());

            // Apply pattern (new): the dialog's pattern box, PBS and WBS selections, then Apply.
            vm.SetSelectedPattern("Half");
            msg.NotifyColleagues("COTreeItemSelected", Radar);
            msg.NotifyColleagues("WbsTreeItemSelected", Build);
            vm.ApplyPatternNewClicked();

            Assert.Equal(2, Assigned(Development, Design));
            Assert.Equal(0, Assigned(Development2, Design));

            // Apply pattern: Radar 2 dropped on 1.2 Build in the dialog's WBS tree (WbsPatternApply.OnTBDragDrop).
            vm.PatternApply(vm.ConstructPatternApplyParaString(Build.ToString(), Radar2.ToString()));
            Assert.Equal(1, Assigned(Development2, Design));
        }

        [Fact]
        public void WbsImportedFromExcelReplacesTheWbsTree()
        {
            string xlsx = Path.Combine(Path.GetTempPath(), "wbs-" + Guid.NewGuid() + ".xlsx");
            using (OfficeOpenXml.ExcelPackage package = new OfficeOpenXml.ExcelPackage(new FileInfo(xlsx)))
            {
                OfficeOpenXml.ExcelWorksheet sheet = package.Workbook.Worksheets.Add("WBS");
                string[,] rows = { { "KeyId", "Name" }, { "1", "Air Vehicle" }, { "1.1", "Design" }, { "2", "Support" } };
                for (int r = 0; r < rows.GetLength(0); r++)
                    for (int c = 0; c < 2; c++)
                        sheet.Cells[r + 1, c + 1].Value = rows[r, c];
                package.Save();
            }
            Messenger msg = new Messenger();
            ProjectWindow(msg);

            // Behind the licence gate of Import > WBS from Excel: the file its dialog returns (HandleGetNewWbsFileName).
            msg.NotifyColleagues("WBSSoureFileSelected", xlsx);

            Assert.Equal("2 Support", TPProject.Instance.GetWBSItemFullName("2"));
            File.Delete(xlsx);
        }

        [Fact]
        public void ExportMappingToExcelWritesWbsAndMappingSheets()
        {
            Messenger msg = new Messenger();
            MainWindowViewModel vm = ProjectWindow(msg);
            TPProject.Instance.RecordDrop(Development, Design, 100, 100, false, 0);
            string xls = Path.Combine(Path.GetTempPath(), "map-" + Guid.NewGuid() + ".xls");
            // The window's save dialog and its SaveMappingToExcel handler.
            vm.SaveExternalProductFileNameEvent += (s, e) => msg.NotifyColleagues("SetExternalFileName", xls);
            vm.ExportMappingDataToExcelEvent += (s, e) => vm.ExportMappingToFile(e.fileName, true);

            vm.CmdExportMappingToExcel.Execute(null);

            using (OfficeOpenXml.ExcelPackage package = new OfficeOpenXml.ExcelPackage(new FileInfo(xls)))
            {
                Assert.Equal(2, package.Workbook.Worksheets.Count);
                OfficeOpenXml.ExcelWorksheet mapping = package.Workbook.Worksheets["Mapping"];
                Assert.Equal(new object[] { "Project.Radar", "Development", "Labor", "1.1 Design", 100.0 }, Enumerable.Range(1, 5).Select(c => mapping.Cells[2, c].Value));
            }
            File.Delete(xls);
        }

        [Fact]
        public void WbsCopyRepeatsAssignmentsOnTargetCostObjectFromTargetElement()
        {
            ProjectWindow(new Messenger());
            TPProject p = TPProject.Instance;
            p.RecordDrop(Development, Design, 100, 100, false, 0);

            // Behind the licence gate of the CO tree's Copy WBS: the copy that the dialog's Copy button asks for,
            // from Radar to Radar 2 with 1.2 Build chosen as the first target element.
            p.CopyWbs(Radar, Radar2, Build, false);

            Assert.Equal(1, Assigned(Development2, Build));
            Assert.Equal(0, Assigned(Development2, Design));
        }
    }
}

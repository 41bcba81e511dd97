using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using EvroRix;
using OfficeOpenXml;
using Xunit;

namespace EvroRix.Tests
{
    public class JobTests
    {
        internal static string WriteWorkbook(string folder, string name, object[][] rows)
        {
            string path = Path.Combine(folder, name);
            using (var package = new ExcelPackage())
            {
                var sheet = package.Workbook.Worksheets.Add("Cost Objects");
                for (int r = 0; r < rows.Length; r++)
                    for (int c = 0; c < rows[r].Length; c++)
                        sheet.Cells[r + 1, c + 1].Value = rows[r][c];
                package.SaveAs(new FileInfo(path));
            }
            return path;
        }

        /// <summary>Closes any open project without saving it, then imports four parts through File > Import Excel.</summary>
        internal static string ImportParts()
        {
            TestEnvironment.Start();
            Workspace workspace = ApplicationSpace.Workspace;
            workspace.CloseProject(GlobalDefinitions.MessageBoxActionEnum.SaveAndCloseProject);
            if (workspace.Project.IsOpen) ApplicationSpace.EvroRixMessageBox.No();
            string file = WriteWorkbook(TestEnvironment.NewFolder("import"), "parts.xlsx", new[]
            {
                new object[] { "Name", "Weight (Mass; lbs; Input)", "Cost (Currency; $,USA,2020; Metric)", "Definition Name" },
                new object[] { "Part A", 10.0, 1000.0, "Hardware Component" },
                new object[] { "Part B", 20.0, 2100.0, "Hardware Component" },
                new object[] { "Part C", 30.0, 2900.0, "Hardware Component" },
                new object[] { "Part D", 40.0, 4200.0, "Hardware Component" },
            });
            workspace.ImportExcel(GlobalDefinitions.OpenFileDialogActionEnum.ImportExcel);
            ApplicationSpace.EvroRixOpenFileDialog.FileName = file;
            ApplicationSpace.EvroRixOpenFileDialog.DialogResult = DialogResult.OK;
            return file;
        }

        [Fact]
        public void ImportExcelFillsTheDataGrid()
        {
            ImportParts();

            DataTable table = ApplicationSpace.Workspace.DataGridDataTable;
            Assert.Equal(new[] { "Name", "Weight", "Cost", "Definition Name" }, table.Columns.Cast<DataColumn>().Select(c => c.ColumnName).Where(n => n != "Id"));
            Assert.Equal(4, table.Rows.Count);
            Assert.Equal(30.0, Convert.ToDouble(table.Rows[2]["Weight"]));
            Assert.Same(table, ApplicationSpace.MainDataGridUserControl.GetDataGridView().DataSource);
            Assert.True(ApplicationSpace.Workspace.Project.IsOpen);
        }

        [Fact]
        public void SearchTextKeepsTheCategoryBeingBrowsed()
        {
            ImportParts();
            GlobalDefinitions.FilterConditions conditions = ApplicationSpace.Workspace.TreeViewFilterConditions;
            conditions.SearchStringList.Add("Part B");
            conditions.Conditions.Add(new GlobalDefinitions.ParentItem { Name = "Definition Name", ValueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Text"] },
                new GlobalDefinitions.ChildItem());
            conditions.SelectedCategory = "Definition Name";
            ApplicationSpace.SearchUserControl.DoSearch();

            DataTable category = ApplicationSpace.Workspace.TreeViewCategoryDataTable;
            conditions.SetDefault();
            Assert.NotNull(category);
            Assert.Equal("Definition Name", category.Rows[0]["Name"]);
        }

        [Fact]
        public void SaveAsWritesAKnowledgeFileThatAnUnlicensedCopyMayNotOpen()
        {
            ImportParts();
            string file = Path.Combine(TestEnvironment.NewFolder("save"), "parts.tpfkb");

            ApplicationSpace.Workspace.SaveAsProject();
            ApplicationSpace.EvroRixSaveFileDialog.FileName = file;
            ApplicationSpace.EvroRixSaveFileDialog.DialogResult = DialogResult.OK;
            using (var zip = System.IO.Compression.ZipFile.OpenRead(file))
                Assert.Contains("data.xlsx", zip.Entries.Select(e => e.FullName));
            Assert.False(ApplicationSpace.Workspace.Project.IsDirty);

            ApplicationSpace.Workspace.CloseProject(GlobalDefinitions.MessageBoxActionEnum.SaveAndCloseProject);
            Assert.False(ApplicationSpace.Workspace.Project.IsOpen);
            Assert.Equal(file, ApplicationSpace.MainForm.GetRibbon().RibbonAppButton.AppButtonRecentDocs[0].Tag);

            ApplicationSpace.Workspace.OpenProjectFile(file);
            Assert.Equal("Unlicensed EvroRix can not open knowledgebase file!", ApplicationSpace.EvroRixMessageBox.Text);
            Assert.False(ApplicationSpace.Workspace.Project.IsOpen);
        }
    
        /// <summary>Clicks a cell of the main data grid, as the user does to pick the column the finders work on.</summary>
        internal static void ClickDataCell(int row, string column)
        {
            var grid = ApplicationSpace.MainDataGridUserControl.GetDataGridView();
            ApplicationSpace.MainDataGridUserControl.dataGridViewDataTabMainGrid_CellMouseDown(grid,
                new DataGridViewCellMouseEventArgs(grid.Columns[column].Index, row, 0, 0, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)));
        }

        [Fact]
        public void DistributionFinderMeanBecomesAFinding()
        {
            ImportParts();
            ClickDataCell(0, "Weight");
            ApplicationSpace.MainForm.SelectPage("Distribution Finder");
            var stats = ApplicationSpace.DistributionFinderUserControl.GetStatisticsDataGridView();

            Assert.Equal(12.9099, Convert.ToDouble(stats.Rows.Cast<DataGridViewRow>().Single(r => r.Cells[0].Value.ToString() == "Standard Deviation").Cells[1].Value), 4);

            ApplicationSpace.DistributionFinderUserControl.SelectCell("Mean", "Data");
            ApplicationSpace.MainForm.CreateFinding();
            ApplicationSpace.SaveFindingForm.kryptonButtonOK_Click(null, null);

            FindingContent content = ApplicationSpace.Workspace.ProjectFindings.SelectMany(f => f.FindingContents.Values.Cast<FindingContent>()).Single();
            Assert.Equal("Weight", content.ColumnName);
            Assert.Equal(25.0, content.Value);
        }
    
        internal static void CreateMeanFinding(string column)
        {
            ClickDataCell(0, column);
            ApplicationSpace.MainForm.SelectPage("Distribution Finder");
            ApplicationSpace.DistributionFinderUserControl.SelectCell("Mean", "Data");
            ApplicationSpace.MainForm.CreateFinding();
            ApplicationSpace.SaveFindingForm.kryptonButtonOK_Click(null, null);
        }

        /// <summary>File > Open: the menu's OpenProject shows the dialog, and its Open button opens the chosen file.</summary>
        internal static void OpenThroughTheDialog(string file)
        {
            ApplicationSpace.Workspace.OpenProject();
            ApplicationSpace.EvroRixOpenFileDialog.FileName = file;
            ApplicationSpace.EvroRixOpenFileDialog.DialogResult = DialogResult.OK;
        }

        [Fact]
        public void FileOpenShowsTheFindingsOfAnExportedFileAndRefusesAFileThatIsNotAZip()
        {
            ImportParts();
            CreateMeanFinding("Cost");
            string folder = TestEnvironment.NewFolder("fileopen");
            string file = Path.Combine(folder, "parts.tpfnd");
            ApplicationSpace.Workspace.ExportFindings(GlobalDefinitions.ExportFindingsEnum.Project);
            ApplicationSpace.EvroRixSaveFileDialog.FileName = file;
            ApplicationSpace.EvroRixSaveFileDialog.DialogResult = DialogResult.OK;

            // The imported project is still open and unsaved: Open asks first, and No closes it without saving.
            OpenThroughTheDialog(file);
            ApplicationSpace.EvroRixMessageBox.No();
            Assert.Equal("parts", ApplicationSpace.Workspace.Project.Name);
            Assert.Equal(2550.0, ApplicationSpace.Workspace.ProjectFindings.SelectMany(f => f.FindingContents.Values.Cast<FindingContent>()).Single().Value);

            string broken = Path.Combine(folder, "broken.tpfnd");
            File.WriteAllText(broken, "not a zip");
            ApplicationSpace.Workspace.CloseProject(GlobalDefinitions.MessageBoxActionEnum.SaveAndCloseProject);
            OpenThroughTheDialog(broken);
            Assert.False(ApplicationSpace.Workspace.Project.IsOpen);
            Assert.Contains("Central Directory", ApplicationSpace.EvroRixMessageBox.Text);
        }

        [Fact]
        public void ExportAllDataWritesTheGridToExcel()
        {
            ImportParts();
            string file = Path.Combine(TestEnvironment.NewFolder("export"), "all.xlsx");
            ApplicationSpace.Workspace.ExportExcel(false);
            ApplicationSpace.EvroRixSaveFileDialog.FileName = file;
            ApplicationSpace.EvroRixSaveFileDialog.DialogResult = DialogResult.OK;
            using (var package = new ExcelPackage(new FileInfo(file)))
            {
                var sheet = package.Workbook.Worksheets["Cost Objects"];
                Assert.Equal("Weight(Mass;lbs;Input)", sheet.Cells[1, 3].Value);
                Assert.Equal("Part D", sheet.Cells[5, 2].Value);
                Assert.Equal(4200.0, Convert.ToDouble(sheet.Cells[5, 4].Value));
            }
        }

        [Fact]
        public void CurveFinderFitsTrendLines()
        {
            ImportParts();
            ClickDataCell(0, "Cost");
            ApplicationSpace.MainForm.SelectPage("Curve Finder");
            // The best fit against Weight is listed first; the linear fit is y = 104 x - 50 for these points.
            DataGridViewRow best = ApplicationSpace.CurveFinderUserControl.GetStatisticsDataGridView().Rows[0];
            Assert.Equal("Weight", best.Cells[0].Value);
            var equations = ApplicationSpace.CurveFinderUserControl.GetCurveEquationCurveUserControl().GetCurveEquationDataGridView().Rows
                .Cast<DataGridViewRow>().ToDictionary(r => r.Cells[1].Value.ToString(), r => r.Cells[3].Value.ToString());
            Assert.Equal("104.000 * [Weight] - 50.000", equations["Linear"]);
            Assert.Equal(5, equations.Count);
        }
    
        [Fact]
        public void AddingACurveEquationWithNoCellSelectedLeavesTheFindingAsItIs()
        {
            ImportParts();
            ClickDataCell(0, "Cost");
            ApplicationSpace.MainForm.SelectPage("Curve Finder");
            // Cost solved for a Weight of 50, and the first fit's solved value made a finding.
            CurveEquationUserControl curve = ApplicationSpace.CurveFinderUserControl.GetCurveEquationCurveUserControl();
            curve.GetDefineIndepentVariableTextBox().Text = "50";
            curve.kryptonTextBoxDefineIndepentVariable_KeyDown(null, new KeyEventArgs(Keys.Enter));
            DataGridView grid = curve.GetCurveEquationDataGridView();
            curve.kryptonDataGridViewCurveEquation_CellMouseDown(grid, new DataGridViewCellMouseEventArgs(grid.Columns["Solved [Cost]"].Index, 0, 0, 0, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)));
            ApplicationSpace.MainForm.CreateFinding();
            ApplicationSpace.SaveFindingForm.kryptonButtonOK_Click(null, null);
            // Then described on the findings page, as Edit Finding does.
            ApplicationSpace.Workspace.ProjectFindings.Single().Description = "Fitted on four parts";

            grid.ClearSelection();
            curve.AddFindingEquation(null, null);
            Assert.Equal("Fitted on four parts", ApplicationSpace.Workspace.ProjectFindings.Single().Description);
        }

        [Fact]
        public void MultiCurveFinderRegressesWithAnova()
        {
            ImportParts();
            ClickDataCell(0, "Cost");
            ApplicationSpace.MainForm.SelectPage("MultiCurve Finder");
            ApplicationSpace.MultiCurveFinderUserControl.GetSIVCheckedListControl().SetItemChecked(0, true);

            var anova = ApplicationSpace.MultiCurveFinderUserControl.GetAnovaDataGridView().Rows;
            Assert.Equal("Regression", anova[0].Cells[0].Value);
            Assert.Equal(5408000.0, Convert.ToDouble(anova[0].Cells[1].Value), 3);
            var weight = ApplicationSpace.MultiCurveFinderUserControl.GetCoefficentsDataGridView().Rows[0];
            Assert.Equal("Weight", weight.Cells[0].Value);
            Assert.Equal(104.0, Convert.ToDouble(weight.Cells[1].Value), 6);
        }

        [Fact]
        public void AddingAMultiCurveEquationWithNoCellSelectedLeavesTheFindingAsItIs()
        {
            ImportParts();
            ClickDataCell(0, "Cost");
            ApplicationSpace.MainForm.SelectPage("MultiCurve Finder");
            ApplicationSpace.MultiCurveFinderUserControl.GetSIVCheckedListControl().SetItemChecked(0, true);
            MultiCurveChartUserControl chart = ApplicationSpace.MultiCurveFinderUserControl.GetMultiCurveChartUserControl();
            DataGridView grid = chart.GetDependentVariableDataGridView();
            // The predicted Cost made a finding, then described on the findings page, as Edit Finding does.
            grid.ClearSelection();
            grid.Rows[0].Cells["Value"].Selected = true;
            ApplicationSpace.MainForm.CreateFinding();
            ApplicationSpace.SaveFindingForm.kryptonButtonOK_Click(null, null);
            ApplicationSpace.Workspace.ProjectFindings.Single().Description = "Fitted on four parts";

            grid.ClearSelection();
            chart.AddFindingEquation(null, null);
            Assert.Equal("Fitted on four parts", ApplicationSpace.Workspace.ProjectFindings.Single().Description);
        }

        [Fact]
        public void DependencyFinderVariablesStayLockedWithoutALicence()
        {
            ImportParts();
            ClickDataCell(0, "Cost");
            var variables = ApplicationSpace.DependencyFinderUserControl.GetSIVCheckedListControl();
            Assert.Equal(new object[] { "Weight" }, variables.Items.Cast<object>());
            Assert.False(variables.Enabled);
            Assert.False(ApplicationSpace.DependencyFinderUserControl.GetDependentVariableComboBoxControl().Enabled);
        }

        [Fact]
        public void OptionsAreKeptInTheRegistry()
        {
            ImportParts();
            uint before = ApplicationSpace.ApplicationOptions.Decimal;
            var optionsForm = new OptionsForm();
            Assert.Same(ApplicationSpace.ApplicationOptions, optionsForm.PropertyGrid.SelectedObject);
            ApplicationSpace.ApplicationOptions.Decimal = before == 2 ? 4u : 2u;
            optionsForm.Close();

            Assert.Equal(before == 2 ? 4u : 2u, new AppOptions().Decimal);
            ApplicationSpace.ApplicationOptions.Decimal = before;
            optionsForm.Close();
        }
    
        [Fact]
        public void DataSetFileKeepsDataAndFindingsAndReopens()
        {
            ImportParts();
            CreateMeanFinding("Weight");
            var info = new DataSetDBInfo();
            info.DataSetId = Guid.NewGuid();
            info.Name = "parts";
            info.Version = ApplicationSpace.ApplicationInfo.GetVersion();
            info.TimeStamp = DateTime.UtcNow;
            info.ConnectionString = "DataSource = " + Path.Combine(TestEnvironment.NewFolder("dataset"), "parts.tpds");
            Workspace workspace = ApplicationSpace.Workspace;
            workspace.SaveDataSetToDatabase(info, workspace.DataGridDataTable, workspace.ProjectFindings, workspace.Categories, false);
            Assert.True(File.Exists(info.FullPath));

            // Handing the file on to the cost tool needs its install folder.
            string saved = info.FullPath;
            info.ConnectionString = "DataSource = " + Path.Combine(TestEnvironment.Root, "dataset", "parts2.tpds");
            var error = Assert.Throws<Exception>(() => workspace.SaveDataSetToDatabase(info, workspace.DataGridDataTable, workspace.ProjectFindings, workspace.Categories, true));
            Assert.Equal("Can't find 'InstallDir' in registry.", error.Message);

            workspace.CloseProject(GlobalDefinitions.MessageBoxActionEnum.SaveAndCloseProject);
            ApplicationSpace.EvroRixMessageBox.No();
            workspace.OpenProjectFile(saved);
            Assert.Equal(4, workspace.DataGridDataTable.Rows.Count);
            Assert.Equal(25.0, workspace.ProjectFindings.SelectMany(f => f.FindingContents.Values.Cast<FindingContent>()).Single().Value);
        }
    
        [Fact]
        public void CreateFindingsGroupsTheRowsByTheChosenColumn()
        {
            ImportParts();
            var saveFindingsForm = new SaveFindingsForm();
            ((ListBox)saveFindingsForm.Controls.Find("kryptonListBoxGroupByColumns", true).Single()).Items.Add("Name");
            saveFindingsForm.kryptonButtonOK_Click(null, null);

            // One finding a part, each over its one row.
            Assert.Equal(4, ApplicationSpace.Workspace.ProjectFindings.Count);
            Assert.All(ApplicationSpace.Workspace.ProjectFindings, f => Assert.Equal(1, f.Observations));
        }

        [Fact]
        public void AFindingValueOutsideTheCostToolsRangeOfItsColumnFails()
        {
            ImportParts();
            // The range the import gives a column that one of the cost tool's inputs matches: Weight, 0 to 100000 lbs.
            ColumnInfo weight = ApplicationSpace.Workspace.Project.GetColumnInfoByColumnName("Weight");
            weight.DefaultCostObjectInputDefinitionId = "I1";
            Tuple<double, double> range = ApplicationSpace.Workspace.GetTPCompliantMinMaxTuple(weight);
            weight.TPCompliantMin = range.Item1;
            weight.TPCompliantMax = range.Item2;

            Assert.Equal(GlobalDefinitions.TPRangeCheckEnum.Pass, ApplicationSpace.Workspace.GetTPRangeCompliant("Weight", 25.0));
            Assert.Equal(GlobalDefinitions.TPRangeCheckEnum.Failed, ApplicationSpace.Workspace.GetTPRangeCompliant("Weight", 200000.0));
        }

        [Fact]
        public void FindingsPageEditsAndDeletesAFinding()
        {
            ImportParts();
            CreateMeanFinding("Weight");
            OpenFindingsUserControl findingsPage = ApplicationSpace.OpenFindingsUserControl;
            Assert.Equal(1, findingsPage.GetFindingsDataGridView().Rows.Count);

            Finding finding = ApplicationSpace.Workspace.ProjectFindings.Single();
            var editFindingForm = new EditFindingForm();
            editFindingForm.Finding = finding;
            editFindingForm.OnEditFindingFormButtonClicked += (s, e) => ApplicationSpace.Workspace.EditFinding(finding, null);
            editFindingForm.GetFindingNameTextBox().Text = "Mean weight";
            editFindingForm.kryptonButtonOK_Click(null, null);
            Assert.Equal("Mean weight", findingsPage.GetFindingsDataGridView().Rows[0].Cells["Name"].Value);

            findingsPage.DeleteSelectedFinding();
            ApplicationSpace.EvroRixMessageBox.Yes();
            Assert.Empty(ApplicationSpace.Workspace.ProjectFindings);
        }
    
        [Fact]
        public void CalibrationReachesTheCostTool()
        {
            ImportParts();
            ApplicationSpace.MainForm.CalibrateFindings();
            CalibrateFindingsForm form = ApplicationSpace.CalibrateFindingsForm;
            form.GetInputComboBox().SelectedItem = "Weight";
            form.GetTargetComboBox().SelectedItem = "Cost";
            // The iterations box lets a '.' through; Run waits for a whole number.
            form.SetIterations("30.5");
            Assert.False(form.GetOKButtonEnabled());
            form.SetIterations("30");
            Assert.True(form.GetOKButtonEnabled());
            form.kryptonButtonOK_Click(null, null);

            // The stand-in of the cost tool calibrates nothing, so the calibrated column comes back empty.
            Assert.IsType<TruePlanningApi_16_4.ApplicationClass>(ApplicationSpace.ComApp);
            DataColumn calibrated = ApplicationSpace.Workspace.EvroRixDBDataTable.Columns["Weight-Cost"];
            Assert.NotNull(calibrated);
            Assert.All(ApplicationSpace.Workspace.EvroRixDBDataTable.Rows.Cast<DataRow>(), row => Assert.True(row.IsNull(calibrated)));
        }
    
        [Fact]
        public void ImportStopsAtAUnitTheReferenceDataDoesNotKnow()
        {
            ImportParts();
            ApplicationSpace.Workspace.CloseProject(GlobalDefinitions.MessageBoxActionEnum.SaveAndCloseProject);
            ApplicationSpace.EvroRixMessageBox.No();
            string file = WriteWorkbook(TestEnvironment.NewFolder("badunit"), "parts.xlsx", new[]
            {
                new object[] { "Name", "Weight (Mass; stone; Input)" },
                new object[] { "Part A", 10.0 },
            });
            ApplicationSpace.Workspace.ImportExcel(GlobalDefinitions.OpenFileDialogActionEnum.ImportExcel);
            ApplicationSpace.EvroRixOpenFileDialog.FileName = file;
            ApplicationSpace.EvroRixOpenFileDialog.DialogResult = DialogResult.OK;

            Assert.False(ApplicationSpace.ImportValidationForm.IsValid);
            DataGridViewRow error = ApplicationSpace.ImportValidationForm.GetValidationDataGridView().Rows[0];
            Assert.Contains("Data unit 'stone' is not supported!", error.Cells.Cast<DataGridViewCell>().Select(c => Convert.ToString(c.Value)));
            Assert.Null(ApplicationSpace.Workspace.DataGridDataTable);

            // Cancelling the validation ends the import without data.
            ApplicationSpace.ImportValidationForm.kryptonButtonCancel_Click(null, null);
            Assert.False(ApplicationSpace.Workspace.ImportOptions.ValidationSucceed);
        }
    
        [Fact]
        public void NormalizeColumnConvertsPoundsToKilograms()
        {
            ImportParts();
            ClickDataCell(0, "Weight");
            NormalizeColumnForm form = ApplicationSpace.MainForm.NormalizeColumn();
            form.GetUnitComboBox().SelectedItem = "kg";
            form.GetApplyCheckBox().Checked = true;
            form.kryptonButtonOK_Click(null, null);

            DataTable table = ApplicationSpace.Workspace.DataGridDataTable;
            Assert.Equal(10 / 2.20462262, Convert.ToDouble(table.Rows[0]["Weight"]), 6);
            Assert.Equal("Weight(Mass;kg;Input)", ApplicationSpace.Workspace.GetAdjustedColumnNameWithUNCInfo("Weight", true));
        }

        [Fact]
        public void DatabaseJsonClearsAbsentPartsAndASheetThenFillsTheDistribution()
        {
            TestEnvironment.Start();
            var sheet = SpreadsheetGear.Factory.GetWorkbook().Worksheets["Sheet1"];
            var written = new FindingContent(Guid.Empty);
            written.DistributionDataTable.Columns.Add("Statistics");
            written.DistributionDataTable.Columns.Add("Data");
            written.DistributionDataTable.Rows.Add("Mean", "25");
            written.Method = "Curve Fit";
            written.ToExcelWorksheet(sheet, 1);

            var content = new FindingContent(Guid.Empty);
            content.RegressionEquation.DefineX = 5;
            content.ControlsInfoFromDatabaseJsonString("{}");
            Assert.True(content.RegressionEquation.IsEmpty());
            content.FromExcelWorksheet(sheet, new Finding());
            Assert.Equal("25", content.DistributionDataTable.Rows[0]["Data"]);
        }

        [Fact]
        public void MergingACostObjectTheProjectAlreadyHoldsStillMergesTheRest()
        {
            var project = new Project();
            var costObject = new CostObject();
            project.CostObjects.Add(costObject.Id, costObject);
            project.TempCostObjects.Add(costObject.Id, costObject);
            project.TempAttributeDefinitions.Add("Weight", new AttributeDefinition());
            project.AddTempConatainersToMainContainers();
            Assert.True(project.AttributeDefinitions.Contains("Weight"));
        }
    }
}

using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Krypton.Docking;
using Krypton.Navigator;
using Krypton.Ribbon;
using Krypton.Toolkit;

namespace EvroRix
{
    /// <summary>
    /// The main window: a ribbon with a command for each workspace job, and a dockable workspace
    /// whose pages hold the data grid, the finders, the findings and the search.
    /// </summary>
    public class MainForm : KryptonForm
    {
        private KryptonRibbon kryptonRibbon = new KryptonRibbon();
        private KryptonDockableWorkspace kryptonDockableWorkspace = new KryptonDockableWorkspace();
        private ToolStripMenuItem menuRecentDocuments = new ToolStripMenuItem("Recent Documents");
        private ToolStripMenuItem menuView = new ToolStripMenuItem("View");

        public FormClosingEventArgs FormClosingEventArgs { get; private set; }
        public GlobalDefinitions.ApplicationState PreApplicationState { get; private set; }

        public MainForm()
        {
            Name = "MainForm";
            StartPosition = FormStartPosition.Manual;
            Text = ApplicationSpace.ApplicationInfo.Description;
            Icon = Properties.Resources.MainIcon;
            ApplicationSpace.ApplicationOptions.LoadCurrentWindowPositionAndSize(this);

            kryptonDockableWorkspace.Dock = DockStyle.Fill;
            AddPage(ApplicationSpace.MainDataGridUserControl, "Data");
            AddPage(ApplicationSpace.DistributionFinderUserControl, "Distribution Finder");
            AddPage(ApplicationSpace.DependencyFinderUserControl, "Dependency Finder");
            AddPage(ApplicationSpace.CurveFinderUserControl, "Curve Finder");
            AddPage(ApplicationSpace.MultiCurveFinderUserControl, "MultiCurve Finder");
            AddPage(ApplicationSpace.OpenFindingsUserControl, "Findings");
            if (ApplicationSpace.SearchUserControl is EvroRixBaseControl searchPage)
            {
                AddPage(searchPage, "Search");
            }

            Workspace workspace = ApplicationSpace.Workspace;
            kryptonRibbon.Items.Add(Menu("File",
                Command("New", (s, e) => NewProject()),
                Command("Open...", (s, e) => workspace.OpenProject()),
                Command("Save", (s, e) => workspace.SaveProject()),
                Command("Save As...", (s, e) => workspace.SaveAsProject()),
                Command("Close", (s, e) => workspace.CloseProject(GlobalDefinitions.MessageBoxActionEnum.SaveAndCloseProject)),
                menuRecentDocuments,
                new ToolStripSeparator(),
                Command("Import Excel...", (s, e) => workspace.ImportExcel(GlobalDefinitions.OpenFileDialogActionEnum.ImportExcel)),
                Command("Replace Data Source...", (s, e) => workspace.ImportExcel(GlobalDefinitions.OpenFileDialogActionEnum.ReplaceDataSource)),
                Command("Export All Data...", (s, e) => workspace.ExportExcel(false)),
                Command("Export Filtered Data...", (s, e) => workspace.ExportExcel(true)),
                Menu("Export Findings",
                    Command("Project", (s, e) => workspace.ExportFindings(GlobalDefinitions.ExportFindingsEnum.Project)),
                    Command("Shared", (s, e) => workspace.ExportFindings(GlobalDefinitions.ExportFindingsEnum.Shared)),
                    Command("Both", (s, e) => workspace.ExportFindings(GlobalDefinitions.ExportFindingsEnum.Both))),
                new ToolStripSeparator(),
                Command("Exit", (s, e) => Close())));
            kryptonRibbon.Items.Add(Menu("Home",
                Command("Create Finding", (s, e) => CreateFinding()),
                Command("Create Findings...", (s, e) => new SaveFindingsForm().ShowDialog()),
                Command("Calibrate Findings...", (s, e) => CalibrateFindings()),
                Command("Normalize Column...", (s, e) => NormalizeColumn()),
                Command("Add Text Property...", (s, e) => ApplicationSpace.AddTextPropertyForm.ShowDialog()),
                Command("Auto Filter Columns", (s, e) => workspace.AutoFilterColumns()),
                Command("Apply TruePlanning Ranges", (s, e) => workspace.ApplyTPRanges(workspace.ProjectFindings)),
                new ToolStripSeparator(),
                Command("Copy", (s, e) => workspace.CopyToClipboard()),
                Command("Paste", (s, e) => workspace.PasteFromClipboard())));
            kryptonRibbon.Items.Add(menuView);
            kryptonRibbon.Items.Add(Menu("Tools", Command("Options...", (s, e) => new OptionsForm().ShowDialog())));
            kryptonRibbon.Items.Add(Menu("Help",
                Command("Help", (s, e) => ShowHelp()),
                Command("Check for Updates...", (s, e) => new CheckForUpdatesForm().ShowDialog()),
                Command("About", (s, e) => new AboutForm().ShowDialog())));
            menuRecentDocuments.DropDownOpening += (s, e) => FillRecentDocuments();
            menuRecentDocuments.DropDownItems.Add(new ToolStripMenuItem());

            Controls.Add(kryptonDockableWorkspace);
            Controls.Add(kryptonRibbon);
            MainMenuStrip = kryptonRibbon;

            workspace.OnProjectChanged += (s, e) => SetMenuControlState();
            workspace.OnUpdateMenuStates += (s, e) => SetMenuControlState();
            FormClosing += MainForm_FormClosing;
            SetMenuControlState();
        }

        private void AddPage(EvroRixBaseControl control, string name)
        {
            var page = new EvroRixBasePage(name, control).Page;
            kryptonDockableWorkspace.Pages.Add(page);
            var item = new ToolStripMenuItem(name) { Checked = true, CheckOnClick = true };
            item.CheckedChanged += (s, e) => page.Visible = item.Checked;
            menuView.DropDownItems.Add(item);
        }

        private static ToolStripMenuItem Menu(string text, params ToolStripItem[] items)
        {
            var menu = new ToolStripMenuItem(text);
            menu.DropDownItems.AddRange(items);
            return menu;
        }

        private static ToolStripMenuItem Command(string text, EventHandler click)
        {
            return new ToolStripMenuItem(text, null, (s, e) =>
            {
                try { click(s, e); }
                catch (Exception ex) { ApplicationSpace.EvroRixMessageBox.Show(ex.Message); }
            });
        }

        public KryptonRibbon GetRibbon()
        {
            return kryptonRibbon;
        }

        public KryptonDockableWorkspace GetKryptonDockableWorkspace()
        {
            return kryptonDockableWorkspace;
        }

        /// <summary>Brings the page of that name to the front.</summary>
        public void SelectPage(string pageName)
        {
            KryptonPage page = kryptonDockableWorkspace.Pages.FirstOrDefault(p => p.UniqueName == pageName);
            if (page != null)
            {
                page.Visible = true;
                kryptonDockableWorkspace.ActivePage = page;
            }
        }

        /// <summary>The title names the project; saving needs an open project.</summary>
        public void SetMenuControlState()
        {
            Project project = ApplicationSpace.Workspace.Project;
            Text = ApplicationSpace.ApplicationInfo.Description + (project.IsOpen ? " - [" + project.Name + (project.IsDirty ? "*" : "") + "]" : "");
            var file = (ToolStripMenuItem)kryptonRibbon.Items[0];
            foreach (ToolStripItem item in file.DropDownItems)
            {
                if (item.Text == "Save" || item.Text == "Save As..." || item.Text == "Close" || item.Text.StartsWith("Export"))
                {
                    item.Enabled = project.IsOpen;
                }
            }
        }

        private void FillRecentDocuments()
        {
            menuRecentDocuments.DropDownItems.Clear();
            foreach (KryptonRibbonRecentDoc recentDoc in kryptonRibbon.RibbonAppButton.AppButtonRecentDocs)
            {
                KryptonRibbonRecentDoc current = recentDoc;
                menuRecentDocuments.DropDownItems.Add(current.Text, null, (s, e) => current.PerformClick());
            }
        }

        public void ShowHelp()
        {
            var helpForm = new HelpForm();
            helpForm.Show();
            helpForm.Navigate(ApplicationSpace.ApplicationInfo.GetHelpUrl(Name));
        }

        /// <summary>Closes the open project (asking to save it when changed), then starts a new one.</summary>
        public void NewProject()
        {
            ApplicationSpace.Workspace.CloseProject(GlobalDefinitions.MessageBoxActionEnum.SaveCloseAndNewProject);
            if (!ApplicationSpace.Workspace.Project.IsOpen)
            {
                ApplicationSpace.Workspace.NewProject();
            }
        }

        /// <summary>Asks the active finder to create a finding from its selection.</summary>
        public void CreateFinding()
        {
            var options = ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions;
            options.CreateFindingButtonClicked = true;
            options.GroupName = kryptonDockableWorkspace.ActivePage.UniqueName;
            ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions = options;
        }

        public void CalibrateFindings()
        {
            var options = ApplicationSpace.Workspace.RibbonBarHomeTabCalibrationGroupOptions;
            options.CalibrateFindingsButtonClicked = true;
            ApplicationSpace.CalibrateFindingsForm.ShowDialog();
            ApplicationSpace.Workspace.RibbonBarHomeTabCalibrationGroupOptions = options;
        }

        /// <summary>Normalizes the column selected in the data grid; the choice is applied when the dialog closes with OK.</summary>
        public NormalizeColumnForm NormalizeColumn()
        {
            string columnName = ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName;
            if (columnName.Length == 0)
            {
                ApplicationSpace.EvroRixMessageBox.Show("Select a column in the data grid first.");
                return null;
            }
            var normalizeColumnForm = new NormalizeColumnForm();
            normalizeColumnForm.ColumnName = columnName;
            normalizeColumnForm.OnClosedForm += (s, e) => ApplyNormalization(columnName);
            normalizeColumnForm.ShowDialog();
            return normalizeColumnForm;
        }

        /// <summary>
        /// Gives the column the type, unit, country, base year, language and kind chosen in the normalize
        /// dialog: converts its values first when asked, then its cost objects and its stored column info.
        /// </summary>
        private void ApplyNormalization(string columnName)
        {
            Workspace workspace = ApplicationSpace.Workspace;
            Project project = workspace.Project;
            ColumnInfo source = project.SrcColumnInfo;
            ColumnInfo destination = source.Copy();
            UnitConversion chosen = project.DstnColumnInfo.UnitConversion;
            destination.UnitConversion.ValueTypeShortName = chosen.ValueTypeShortName;
            destination.UnitConversion.Unit = chosen.Unit;
            destination.UnitConversion.CountryCode = chosen.CountryCode;
            destination.UnitConversion.EconomicBaseYear = chosen.EconomicBaseYear;
            destination.UnitConversion.SoftwareLanguageId = chosen.SoftwareLanguageId;
            destination.UnitConversion.Kind = chosen.Kind;
            destination.UnitConversion.FullUnit = "";
            ApplicationSpace.ParseColumnHeaderEngine.ContructFullUnit(destination.UnitConversion);
            destination.FullName = workspace.ContructColumnNameWithUNCInfo(destination.Name, destination.UnitConversion);
            string nonMangledName = project.GetUnMangledColumnName(columnName, false);

            if (project.ApplyConversion)
            {
                foreach (DataRow row in workspace.EvroRixDBDataTable.Rows)
                {
                    if (!row.IsNull(columnName))
                    {
                        source.UnitConversion.Value = Convert.ToDouble(row[columnName]);
                        ApplicationSpace.DataUnitConversionEngine.ConvertUnits(source.UnitConversion, destination.UnitConversion);
                        row[columnName] = destination.UnitConversion.Value;
                    }
                }
                workspace.UpdateValueInModel(columnName, nonMangledName, source.UnitConversion, destination.UnitConversion);
                workspace.UpdateFilterCondition(columnName, source.UnitConversion, destination.UnitConversion);
            }
            if (source.UnitConversion.Kind != destination.UnitConversion.Kind)
            {
                workspace.UpdateKindInCostObjects(project.CostObjects, nonMangledName, source, destination);
            }
            workspace.UpdateDataTypeInCostObjects(project.CostObjects, nonMangledName, destination);
            workspace.UpdateNameToUNCDictInProject(columnName, nonMangledName, destination);
            project.IsDirty = true;
            ApplicationSpace.SearchUserControl.DoSearch();
        }

        /// <summary>
        /// Closing asks to save a changed project first; the answer may cancel the close. In a
        /// planner transaction the findings are handed back on the way out.
        /// </summary>
        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            FormClosingEventArgs = e;
            PreApplicationState = ApplicationSpace.ApplicationState;
            if (ApplicationSpace.ApplicationState == GlobalDefinitions.ApplicationState.TransactionalNew)
            {
                ApplicationSpace.ApplicationState = GlobalDefinitions.ApplicationState.TransactionalNewExit;
            }
            else if (ApplicationSpace.ApplicationState == GlobalDefinitions.ApplicationState.TransactionalEdit)
            {
                ApplicationSpace.ApplicationState = GlobalDefinitions.ApplicationState.TransactionalEditExit;
            }
            else
            {
                ApplicationSpace.ApplicationState = GlobalDefinitions.ApplicationState.Exit;
            }
            ApplicationSpace.Workspace.CloseProject(GlobalDefinitions.MessageBoxActionEnum.SaveAndCloseProject);
            if (!e.Cancel)
            {
                ApplicationSpace.ApplicationOptions.SaveCurrentWindowPositionAndSize(this);
            }
        }
    }
}

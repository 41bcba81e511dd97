/*
 * Holds the state of one open project and the lookup caches it needs, and drives its open, save,
 * close, import and export flows. Most flows are split in two: a method sets an action value on
 * the shared message box, open dialog or save dialog and shows it, and a handler subscribed in the
 * constructor reads that value back to continue. Projects are stored either as zipped folders of
 * Excel files (.tpfkb for full knowledgebases, .tpfnd for findings) built in a temp folder, or as
 * database data sets (.tpds or no extension) through the database engine. Property setters raise
 * events so UI controls refresh; callers often reassign the same instance to broadcast an in-place
 * change. The class also rebuilds cost objects from data tables, encodes unit information into
 * column headers, and creates and prunes findings from distribution statistics and compliant value
 * ranges.
 */
using Serilog;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO.Compression;
using System.Linq;
using System.Windows.Forms;
using static EvroRix.GlobalDefinitions;

namespace EvroRix
{
    public class Workspace
    {
        /// <summary>
        /// Full cost-object table of the project. Its setter sets the primary key and also repoints
        /// the query table, so the two start out as the same instance.
        /// </summary>
        private DataTable m_evroRixDBDataTable;
        /// <summary>
        /// Table that queries run against. The database table setter points it at the same table,
        /// and PushFindingToControls points it at either the grid table or the database table,
        /// depending on the project's main data source.
        /// </summary>
        private DataTable m_evroRixQueryDataTable;

        /// <summary>
        /// Lookup caches filled from the "Cache" connection in SetDefaultValues. They are built
        /// only while one of them is still null, so they survive project closes.
        /// </summary>
        private DataTypes m_dataTypes;
        private DataUnitConversions m_dataUnitConversions;
        private Countries m_countries;
        private SoftwareLanguages m_softwareLanguages;
        private CVFactors m_cvFactors;
        private Escalations m_escalations;
        private ExchangeRates m_exchangeRates;
        /// <summary>
        /// Catalog-based definitions filled from the "CatalogCache" connection. Construction order
        /// matters: cost object definitions take the catalogs, while input and output definitions
        /// take the cost object definitions.
        /// </summary>
        private Catalogs m_catalogs;
        private CostObjectDefinitions m_costObjectDefinitions;
        private CostObjectInputDefinitions m_costObjectInputDefinitions;
        private DataItemSelections m_dataItemSelections;
        private CostObjectOutputDefinitions m_costObjectOutputDefinitions;

        private Project m_project = new Project();
        /// <summary>
        /// Path of the current project file. An empty value means the project has no file yet, and
        /// SaveProjectLogic then asks for a file name instead of writing.
        /// </summary>
        private string m_evroRixDBFilePath = "";
        /// <summary>
        /// Wrapper for the temp folder used to unzip archives on open and to build them on save.
        /// SetDefaultValues points its KBFolderPath at a fixed TempEvroRix folder under the temp
        /// path.
        /// </summary>
        private EvroRixFile m_tempEvroRixFile = new EvroRixFile();
        /// <summary>
        /// Copy of the finding content currently being worked on. CloseProject clears it, deletes
        /// reset it to default, and PushFindingToControls reads it to fill the views.
        /// </summary>
        private FindingContent m_findingContent;
        /// <summary>
        /// Copy of the content last sent to the controls by PushFindingToControls.
        /// IsCostObjectFinding checks it, and CloseProjectLogic clears it.
        /// </summary>
        private FindingContent m_lastPushedFindingContent;
        private Findings m_projectFindings = new Findings();
        private Categories m_categories = new Categories();
        private Calibrations m_calibrations = new Calibrations();
        /// <summary>
        /// Filter conditions shown in the tree view. Assigning them through the property also marks
        /// the project dirty.
        /// </summary>
        private FilterConditions m_treeViewFilterConditions;
        private DataTable m_treeViewPropertyDataTable;
        private DataTable m_treeViewCategoryDataTable;

        private DataTable m_distributionDataTable;
        private DataTable m_costObjectDataTable;
        private DataTable m_dataGridDataTable;
        private DataTable m_unsortedDataGridTable;
        /// <summary>
        /// Per-column check state for the curve and multi-curve finders, keyed by column name. The
        /// grid table setter adds entries only for new columns, so user choices survive grid
        /// refreshes until SetDefaultValues replaces the dictionary.
        /// </summary>
        private Dictionary<string, ColumnCheckedStateInFinders> m_columnCheckedStateInFindersDict;
        private Dictionary<string, DataGridView> m_lastHighlightedDGVInControlsDict;

        private RibbonBarViewTabOptions m_ribbonBarViewTabOptions = new RibbonBarViewTabOptions();
        private RibbonBarHomeTabOptions m_ribbonBarHomeTabOptions = new RibbonBarHomeTabOptions();
        private RibbonBarHomeTabFindingGroupOptions m_ribbonBarHomeTabFindingGroupOptions = new RibbonBarHomeTabFindingGroupOptions();
        private RibbonBarHomeTabCalibrationGroupOptions m_ribbonBarHomeTabCalibrationGroupOptions = new RibbonBarHomeTabCalibrationGroupOptions();

        /// <summary>
        /// Map from cost object definition names to a flag. It is exposed through
        /// CostObjectDefinitionNames and is not touched elsewhere in the class.
        /// </summary>
        private Dictionary<string, bool> m_coDefinitionNames = new Dictionary<string, bool>();

        private DistributionFinderOptions m_distributionFinderOptions = new DistributionFinderOptions();
        private DependencyFinderOptions m_dependencyFinderOptions = new DependencyFinderOptions();

        private ImportOptions m_importOptions = new ImportOptions();
        private DataSet m_importSourceDataSet;
        private ExportOptions m_exportOptions = new ExportOptions();

        private DataTable m_propertyTable;
        private string m_recentDocumentPath = "";
        private TFCursorState m_tfCursorState = new TFCursorState();

        /// <summary>
        /// Engines created lazily by SetDefaultValues. Later resets call SetDefaultValues on the
        /// validation and create-findings engines, while the distribution, multi-curve and database
        /// engines are kept as they are.
        /// </summary>
        private FindingValidationEngine m_findingValidationEngine;
        private DistributionEngine m_distributionEngine;
        private MultiCurveFitEngine m_multiCurveFitEngine;
        private CreateFindingsEngine m_createFindingsEngine;
        private DatabaseEngine m_databaseEngine;

        /// <summary>
        /// Every event is raised only after a null check, so nothing happens when no listener is
        /// attached. Apart from the push and equation events, all are raised with EventArgs.Empty.
        /// </summary>
        public event AddFindingEventHandler OnAddFinding;
        public event FindingAddedEventHandler OnFindingAdded;
        public event FindingDeletedEventHandler OnFindingDeleted;
        public event FindingContentDeletedEventHandler OnFindingContentDeleted;
        public event FindingEditedEventHandler OnFindingEdited;
        public event FindingUpdatedEventHandler OnFindingUpdated;

        public event PushFindingToControlsEventHandler OnPushFindingToControls;
        public event AddFindingEquationEventHandler OnAddFindingEquation;
        public event PostAddFindingEquationEventHandler OnPostAddFindingEquation;

        public event TreeViewFilterConditionsChangedEventHandler OnTreeViewFilterConditionsChanged;
        public event TreeViewPropertyDataTableChangedEventHandler OnTreeViewPropertyDataTableChanged;
        public event TreeViewCategoryDataTableChangedEventHandler OnTreeViewCategoryDataTableChanged;
        public event DataGridViewDataSourceChangedEventHandler OnDataGridViewDataSourceChanged;
        public event DistributionDataGridViewDataSourceChangedEventHandler OnDistributionDataGridViewDataSourceChanged;
        public event OpenClickedEventHandler OnOpenClicked;

        public event RibbonBarViewTabOptionsChangedEventHandler OnRibbonBarViewTabOptionsChanged;
        public event RibbonBarHomeTabOptionsChangedEventHandler OnRibbonBarHomeTabOptionsChanged;
        public event OnRibbonBarHomeTabFindingGroupOptionsChangedEventHandler OnRibbonBarHomeTabFindingGroupOptionsChanged;
        public event OnRibbonBarHomeTabCalibrationGroupOptionsChangedEventHandler OnRibbonBarHomeTabCalibrationGroupOptionsChanged;
        public event DitributionFinderOptionsChangedEventHandler OnDitributionFinderOptionsChanged;
        public event DependencyFinderOptionsChangedEventHandler OnDependencyFinderOptionsChanged;

        public event ProjectChangedEventHandler OnProjectChanged;
        public event ImportExcelFinishedEventHandler OnImportExcelFinished;
        public event UpdateMenuStatesEventHandler OnUpdateMenuStates;

        public DatabaseEngine DatabaseEngine
        {
            get { return m_databaseEngine; }
        }

        /// <summary>
        /// SetDefaultValues runs first so that the caches, engines and temp folder exist before any
        /// subscribed handler can fire. The shared dialogs, message box, save-data-set form and the
        /// static ImportOptions event must already exist on ApplicationSpace when a Workspace is
        /// built.
        /// </summary>
        public Workspace()
        {
            SetDefaultValues();

            ApplicationSpace.EvroRixMessageBox.OnMessageBoxButtonClicked += new EvroRixMessageBox.MessageBoxButtonClickedEventHandler(EvroRixMessageBox_OnMessageBoxButtonClicked);
            ApplicationSpace.EvroRixOpenFileDialog.OnEvroRixOpenFileDialogOpenClicked += new EvroRixOpenFileDialog.EvroRixOpenFileDialogOpenClickedEvenHandler(EvroRixOpenFileDialog_OnEvroRixOpenFileDialogOpenClicked);
            ApplicationSpace.EvroRixSaveFileDialog.OnEvroRixSaveFileDialogSaveClicked += new EvroRixSaveFileDialog.EvroRixSaveFileDialogSaveClickedEvenHandler(EvroRixSaveFileDialog_OnEvroRixSaveFileDialogSaveClicked);
            ImportOptions.OnImportOptionValidationSucceedChanged += new ImportOptions.ImportOptionValidationSucceedChangedEventHandler(ImportOptions_OnImportOptionValidationSucceedChanged);
            ApplicationSpace.SaveDataSetForm.FormClosed += new FormClosedEventHandler(SaveDataSetForm_FormClosed);
        }

        /// <summary>
        /// Returns the workspace to its no-project state. The constructor calls it, and so does
        /// CloseProjectLogic after it records the recent document.
        /// </summary>
        public void SetDefaultValues()
        {
            // If any one catalog-based cache is null, all five are rebuilt together. The shared
            // Connections object is switched to "CatalogCache" first because each constructor
            // receives that object.
            if (m_catalogs == null || m_costObjectDefinitions == null || m_costObjectInputDefinitions == null || m_dataItemSelections == null || m_costObjectOutputDefinitions == null)
            {
                ApplicationSpace.ApplicationOptions.Connections.SwitchConnection("CatalogCache");
                m_catalogs = new Catalogs(ApplicationSpace.ApplicationOptions.Connections);
                m_costObjectDefinitions = new CostObjectDefinitions(ApplicationSpace.ApplicationOptions.Connections, m_catalogs);
                m_costObjectInputDefinitions = new CostObjectInputDefinitions(ApplicationSpace.ApplicationOptions.Connections, m_costObjectDefinitions);
                m_dataItemSelections = new DataItemSelections(ApplicationSpace.ApplicationOptions.Connections, m_catalogs);
                m_costObjectOutputDefinitions = new CostObjectOutputDefinitions(ApplicationSpace.ApplicationOptions.Connections, m_costObjectDefinitions);
            }

            // The same rebuild rule applies to the seven general caches, read after switching the
            // shared connection to "Cache".
            if (m_dataTypes == null || m_dataUnitConversions == null || m_countries == null || m_cvFactors == null || m_escalations == null || m_exchangeRates == null || m_softwareLanguages == null)
            {
                ApplicationSpace.ApplicationOptions.Connections.SwitchConnection("Cache");
                m_dataTypes = new DataTypes(ApplicationSpace.ApplicationOptions.Connections);
                m_dataUnitConversions = new DataUnitConversions(ApplicationSpace.ApplicationOptions.Connections);
                m_countries = new Countries(ApplicationSpace.ApplicationOptions.Connections);
                m_softwareLanguages = new SoftwareLanguages(ApplicationSpace.ApplicationOptions.Connections);
                m_cvFactors = new CVFactors(ApplicationSpace.ApplicationOptions.Connections);
                m_escalations = new Escalations(ApplicationSpace.ApplicationOptions.Connections);
                m_exchangeRates = new ExchangeRates(ApplicationSpace.ApplicationOptions.Connections);
            }

            m_evroRixDBFilePath = "";

            m_tfCursorState.SetDefaultValues();

            // Assigning null through the property also clears the query table, because the setter
            // copies the value into it.
            EvroRixDBDataTable = null;
            // The temp folder is deleted recursively so that files unzipped or built for an
            // earlier project cannot end up in the next archive. Its path is then stored for later
            // CreateKBFolder and UnZipKBFile calls.
            string tempKBFolder = GlobalDefinitions.GetTempPath() + (@"TempEvroRix\");
            if (System.IO.Directory.Exists(tempKBFolder))
            {
                System.IO.Directory.Delete(tempKBFolder, true);
            }
            m_tempEvroRixFile.KBFolderPath = tempKBFolder;

            // Assigning a new filter object goes through the setter, which raises the filter and
            // project events and sets IsDirty on the current project. This happens before
            // m_project.SetDefaultValues runs further down.
            TreeViewFilterConditions = new FilterConditions();

            TreeViewPropertyDataTable = null;
            TreeViewCategoryDataTable = null;

            // The table is disposed before the reference is dropped. Setting null through the
            // property still rebuilds the independent variable list, requests a combo box rebuild,
            // and raises OnDataGridViewDataSourceChanged.
            if (DataGridDataTable != null)
            {
                DataGridDataTable.Dispose();
            }
            DataGridDataTable = null;

            if (UnsortedDataGridTable != null)
            {
                UnsortedDataGridTable.Dispose();
            }
            UnsortedDataGridTable = null;

            DistributionDataTable = null;
            CostObjectDataTable = null;

            if (ImportSourceDataSet != null)
            {
                ImportSourceDataSet.Dispose();
            }
            ImportSourceDataSet = null;

            if (PropertyTable != null)
            {
                PropertyTable.Dispose();
            }
            PropertyTable = null;

            if (EvroRixDBDataTable != null)
            {
                EvroRixDBDataTable.Dispose();
            }
            EvroRixDBDataTable = null;

            // Both dictionaries are replaced with new empty ones rather than cleared, so code
            // still holding the old instances keeps its old contents.
            m_columnCheckedStateInFindersDict = new Dictionary<string, ColumnCheckedStateInFinders>();
            m_lastHighlightedDGVInControlsDict = new Dictionary<string, DataGridView>();

            // Option objects are reset in place with SetDefault instead of through their setters,
            // so no ribbon or finder change events are raised here.
            m_ribbonBarViewTabOptions.SetDefault();
            m_ribbonBarHomeTabOptions.SetDefault();
            m_ribbonBarHomeTabFindingGroupOptions.SetDefault();

            m_distributionFinderOptions.SetDefault();
            m_dependencyFinderOptions.SetDefault();

            m_importOptions.SetDefault();

            m_exportOptions.SetDefault();

            m_project.SetDefaultValues();

            // Findings and categories are emptied in place, so the Findings instance held by other
            // code stays the same object.
            m_projectFindings.Clear();
            m_categories.Clear();
            m_calibrations.SetDefaultValues();

            // The validation engine is created on the first call and only reset on later calls.
            // The create-findings engine below follows the same rule.
            if (m_findingValidationEngine == null)
            {
                m_findingValidationEngine = new FindingValidationEngine();
            }
            else
            {
                m_findingValidationEngine.SetDefaultValues();
            }

            if (m_distributionEngine == null)
            {
                m_distributionEngine = new DistributionEngine();
            }

            if (m_multiCurveFitEngine == null)
            {
                m_multiCurveFitEngine = new MultiCurveFitEngine();
            }

            if (m_createFindingsEngine == null)
            {
                m_createFindingsEngine = new CreateFindingsEngine();
            }
            else
            {
                m_createFindingsEngine.SetDefaultValues();
            }

            if (m_databaseEngine == null)
            {
                m_databaseEngine = new DatabaseEngine();
            }
        }

        /// <summary>
        /// When the save-data-set form closes while the application is in the TransactionalNewExit
        /// state, the project is closed without another prompt.
        /// </summary>
        private void SaveDataSetForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (ApplicationSpace.ApplicationState == ApplicationState.TransactionalNewExit)
            {
                CloseProjectLogic();
            }
        }

        /// <summary>
        /// Continues whatever flow showed the shared message box. The flow is identified by
        /// MessageBoxActionEnum, which CloseProject or another caller set before showing the box. A
        /// null message box makes the handler do nothing.
        /// </summary>
        private void EvroRixMessageBox_OnMessageBoxButtonClicked(object sender, EventArgs e)
        {
            if (ApplicationSpace.EvroRixMessageBox == null)
            {
                return;
            }

            switch (ApplicationSpace.EvroRixMessageBox.MessageBoxActionEnum)
            {
                // Yes saves the project; the save path closes the project itself once the file is
                // written and the project is clean. No discards changes and closes. Any other
                // result cancels the pending main-form close and restores the state saved before
                // exiting began.
                case MessageBoxActionEnum.SaveAndCloseProject:
                    {
                        if (ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.Yes)
                        {
                            SaveProject();
                        }
                        else if (ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.No)
                        {
                            CloseProjectLogic();

                            // After a discard during a new-transaction exit that still has a
                            // return path, there are no findings to send back. The current form
                            // close is cancelled, and the user is asked again with the CloseApp
                            // action.
                            if (ApplicationSpace.ApplicationState == ApplicationState.TransactionalNewExit && ApplicationSpace.TempFilePathFromTP != "")
                            {
                                ApplicationSpace.MainForm.FormClosingEventArgs.Cancel = true;
                                ApplicationSpace.ApplicationState = ApplicationSpace.MainForm.PreApplicationState;
                                ApplicationSpace.EvroRixMessageBox.MessageBoxActionEnum = MessageBoxActionEnum.CloseApp;
                                ApplicationSpace.EvroRixMessageBox.Show("There is no open project with findings to send back to the TruePlanner. Click 'OK' to close EvroRix application. Click 'Cancel' to return to the EvroRix application.", "Close Application", MessageBoxButtons.OKCancel, MessageBoxIcon.Question);
                            }
                        }
                        else // Cancel
                        {
                            // Cancelling keeps the main form open by setting Cancel on the stored
                            // closing event arguments, and puts back the application state saved
                            // before the exit attempt.
                            ApplicationSpace.MainForm.FormClosingEventArgs.Cancel = true;
                            ApplicationSpace.ApplicationState = ApplicationSpace.MainForm.PreApplicationState;
                        }
                    }
                    break;

                // Yes saves and then calls CloseProject with SaveAndCloseProject. If the save left
                // the project clean, that call closes without prompting, and OpenProject follows.
                // If the project is still dirty, CloseProject shows a prompt again first.
                case MessageBoxActionEnum.SaveCloseAndOpenNewProject:
                    {
                        if (ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.Yes)
                        {
                            SaveProject();

                            CloseProject(MessageBoxActionEnum.SaveAndCloseProject);

                            OpenProject();
                        }
                        else if (ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.No)
                        {
                            CloseProjectLogic();

                            OpenProject();
                        }
                    }
                    break;

                // The open dialog's action is set to OpenProject before anything else. That way
                // the import validation handler takes its open-project branch when the recent
                // file's data finishes importing.
                case MessageBoxActionEnum.SaveCloseAndOpenRecentProject:
                    {
                        ApplicationSpace.EvroRixOpenFileDialog.OpenFileDialogActionEnum = OpenFileDialogActionEnum.OpenProject;

                        if (ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.Yes)
                        {
                            SaveProject();

                            CloseProject(MessageBoxActionEnum.SaveAndCloseProject);
                            
                            OpenProjectFile(m_recentDocumentPath);
                        }
                        else if (ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.No)
                        {
                            CloseProjectLogic();

                            OpenProjectFile(m_recentDocumentPath);
                        }
                        else if (ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.Cancel)
                        {
                            // Cancel clears the remembered recent path, so the next OpenProject
                            // shows the file dialog instead of retrying this file.
                            m_recentDocumentPath = "";
                        }
                    }
                    break;

                // Same save-or-discard pattern as above, but the file opened afterwards is the one
                // chosen in the open dialog, whose FileName is still set.
                case MessageBoxActionEnum.SaveCloseAndOpenFileDialogProject:
                    {
                        if (ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.Yes)
                        {
                            SaveProject();

                            CloseProject(MessageBoxActionEnum.SaveAndCloseProject);

                            OpenProjectFile(ApplicationSpace.EvroRixOpenFileDialog.FileName);
                        }
                        else if (ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.No)
                        {
                            CloseProjectLogic();

                            OpenProjectFile(ApplicationSpace.EvroRixOpenFileDialog.FileName);
                        }
                    }
                    break;

                // Same save-or-discard pattern, followed by a new untitled project instead of an
                // opened file.
                case MessageBoxActionEnum.SaveCloseAndNewProject:
                    {
                        if (ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.Yes)
                        {
                            SaveProject();

                            CloseProject(MessageBoxActionEnum.SaveAndCloseProject);

                            NewProject();
                        }
                        else if (ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.No)
                        {
                            CloseProjectLogic();

                            NewProject();
                        }
                    }
                    break;

                // This action comes from CloseProject's OK/Cancel prompt, which is shown when not
                // all findings are valid. OK closes without saving, and Cancel keeps the main form
                // open.
                case MessageBoxActionEnum.CloseProject:
                    {
                        if (ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.OK)
                        {
                            CloseProjectLogic();
                        }
                        else if (ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.Cancel)
                        {
                            ApplicationSpace.MainForm.FormClosingEventArgs.Cancel = true;
                            ApplicationSpace.ApplicationState = ApplicationSpace.MainForm.PreApplicationState;
                        }
                    }
                    break;

                // Only a Yes answer runs the create-findings engine. Any other answer drops the
                // request.
                case MessageBoxActionEnum.CreateFinding:
                    {
                        if (ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.Yes)
                        {
                            m_createFindingsEngine.CreateFindings();
                        }
                    }
                    break;
            }
        }

        /// <summary>
        /// Runs after the user confirms the shared open dialog. An empty file name ends the handler
        /// with no action.
        /// </summary>
        private void EvroRixOpenFileDialog_OnEvroRixOpenFileDialogOpenClicked(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(ApplicationSpace.EvroRixOpenFileDialog.FileName))
            {
                return;
            }

            // Import and replace share the import path. Replace first empties the project's main
            // containers, resets the filter conditions and drops the database table, so the import
            // starts from nothing.
            if (ApplicationSpace.EvroRixOpenFileDialog.OpenFileDialogActionEnum == OpenFileDialogActionEnum.ImportExcel || ApplicationSpace.EvroRixOpenFileDialog.OpenFileDialogActionEnum == OpenFileDialogActionEnum.ReplaceDataSource)
            {
                if (ApplicationSpace.EvroRixOpenFileDialog.OpenFileDialogActionEnum == OpenFileDialogActionEnum.ReplaceDataSource)
                {
                    Project.ClearMainContainers();

                    ApplicationSpace.Workspace.TreeViewFilterConditions.SetDefault();
                    ApplicationSpace.Workspace.EvroRixDBDataTable = null;
                }

                ApplicationSpace.Workspace.ImportOptions.ExcelFileName = ApplicationSpace.EvroRixOpenFileDialog.FileName;

                ApplicationSpace.ImportEngine.Import();

                // Importing data with no project open creates an untitled project to hold it.
                if (!ApplicationSpace.Workspace.Project.IsOpen)
                {
                    ApplicationSpace.Workspace.NewProject();
                }
            }
            else if (ApplicationSpace.EvroRixOpenFileDialog.OpenFileDialogActionEnum == OpenFileDialogActionEnum.OpenProject)
            {
                // With a project already open, the request goes through CloseProject so unsaved
                // changes are prompted for. The chosen file is then opened by CloseProject itself
                // or by the message box handler.
                if (Project.IsOpen)
                {
                    CloseProject(MessageBoxActionEnum.SaveCloseAndOpenFileDialogProject);
                }
                else
                {
                    OpenProjectFile(ApplicationSpace.EvroRixOpenFileDialog.FileName);
                }
            }
        }

        /// <summary>
        /// Runs after the user confirms the shared save dialog. Each SaveFileDialogActionEnum value
        /// selects a different writer, and an empty file name does nothing.
        /// </summary>
        private void EvroRixSaveFileDialog_OnEvroRixSaveFileDialogSaveClicked(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(ApplicationSpace.EvroRixSaveFileDialog.FileName))
            {
                return;
            }

            if (ApplicationSpace.EvroRixSaveFileDialog.SaveFileDialogActionEnum == SaveFileDialogActionEnum.SaveProject)
            {
                // The chosen path becomes the project path, and PostSaveFileOperation writes the
                // file because the project is dirty or the action is SaveAs.
                m_evroRixDBFilePath = ApplicationSpace.EvroRixSaveFileDialog.FileName;

                PostSaveFileOperation();

                // A save that was requested as part of save-and-close finishes by closing the
                // project once the file has been written.
                if (ApplicationSpace.EvroRixMessageBox.MessageBoxActionEnum == MessageBoxActionEnum.SaveAndCloseProject && !m_project.IsDirty)
                {
                    CloseProjectLogic();
                }
            }
            else if (ApplicationSpace.EvroRixSaveFileDialog.SaveFileDialogActionEnum == SaveFileDialogActionEnum.SaveAsProject)
            {
                // With the path now set, SaveAsProject reruns SaveProjectLogic. That call goes
                // straight to PostSaveFileOperation, which writes even a clean project because the
                // action is SaveAs.
                m_evroRixDBFilePath = ApplicationSpace.EvroRixSaveFileDialog.FileName;

                SaveAsProject();
            }
            else if (ApplicationSpace.EvroRixSaveFileDialog.SaveFileDialogActionEnum == SaveFileDialogActionEnum.ExportAllData)
            {
                // False exports the full database table and true exports the filtered grid table.
                // In both cases the project action is returned to Search afterwards.
                SaveDataToExcelFile(ApplicationSpace.EvroRixSaveFileDialog.FileName, false);
                
                Project.ProjectActionEnum = ProjectActionEnum.Search;
            }
            else if (ApplicationSpace.EvroRixSaveFileDialog.SaveFileDialogActionEnum == SaveFileDialogActionEnum.ExportFilteredData)
            {
                SaveDataToExcelFile(ApplicationSpace.EvroRixSaveFileDialog.FileName, true);
                
                Project.ProjectActionEnum = ProjectActionEnum.Search;
            }
            else if (ApplicationSpace.EvroRixSaveFileDialog.SaveFileDialogActionEnum == SaveFileDialogActionEnum.ExportFindings)
            {
                // Only the Project and Both scopes write a file here. Both builds a separate
                // Findings collection first. Either way the forCalibrationRun flag is false, so
                // the temp folder is deleted after zipping.
                if (ApplicationSpace.Workspace.ExportOptions.ExportEnum == ExportFindingsEnum.Project)
                {
                    ApplicationSpace.Workspace.ExportFindings(ApplicationSpace.Workspace.ProjectFindings, ApplicationSpace.EvroRixSaveFileDialog.FileName, false);
                }
                else if (ApplicationSpace.Workspace.ExportOptions.ExportEnum == ExportFindingsEnum.Both)
                {
                    Findings findings = new Findings();
                    findings.AddFindings(ApplicationSpace.Workspace.ProjectFindings);
                    
                    ApplicationSpace.Workspace.ExportFindings(findings, ApplicationSpace.EvroRixSaveFileDialog.FileName, false);
                }
            }

            // The dialog's state is reset after every non-empty confirmation, including the export
            // branches.
            ApplicationSpace.EvroRixSaveFileDialog.SetDefaultValues();
        }

        /// <summary>
        /// Continues an open, import or replace flow once ImportOptions reports a change in its
        /// validation result. The open dialog's action tells which flow started the import, so that
        /// action must still be set when ImportEngine.Import finishes.
        /// </summary>
        private void ImportOptions_OnImportOptionValidationSucceedChanged(object sender, EventArgs e)
        {
            if (ApplicationSpace.Workspace.ImportOptions.ValidationSucceed)
            {
                if (ApplicationSpace.EvroRixOpenFileDialog.OpenFileDialogActionEnum == OpenFileDialogActionEnum.OpenProject)
                {
                    // For .tpfkb and .tpfnd files, OpenProjectFile has already unzipped the
                    // archive into the temp folder. Calibrations and filter conditions are read
                    // from there before PostOpenFileOperation deletes the folder.
                    string knowledgebaseFileExtension = System.IO.Path.GetExtension(EvroRixDBFilePath);

                    if (knowledgebaseFileExtension == ".tpfkb" || knowledgebaseFileExtension == ".tpfnd")
                    {
                        string calibrationsExcelFilePath = m_tempEvroRixFile.KBFolderPath + GlobalDefinitions.GetKBControlFileName(GlobalDefinitions.KBFileTagEnum.CalibrationsEXCEL);

                        if (System.IO.File.Exists(calibrationsExcelFilePath))
                        {
                            ApplicationSpace.Workspace.Calibrations.FillFromExcelFile(calibrationsExcelFilePath);
                            
                            // The flag stays true while the open event and the post-import logic
                            // run, and is reset to false right after them.
                            ApplicationSpace.Workspace.Calibrations.ImportingCalibrationsHandled = true;
                        }

                        string treeViewFilterConditionsFilePath = m_tempEvroRixFile.KBFolderPath + GlobalDefinitions.GetKBControlFileName(GlobalDefinitions.KBFileTagEnum.FilterConditions);

                        // Filter conditions are read from the XML file when present. Otherwise the
                        // Excel file that SaveToFileNew writes is used.
                        if (System.IO.File.Exists(treeViewFilterConditionsFilePath))
                        {                            
                            m_treeViewFilterConditions.FromXMLFile(treeViewFilterConditionsFilePath);
                        }
                        else
                        {
                            treeViewFilterConditionsFilePath = m_tempEvroRixFile.KBFolderPath + GlobalDefinitions.GetKBControlFileName(GlobalDefinitions.KBFileTagEnum.FilterConditionsEXCEL);

                            if (System.IO.File.Exists(treeViewFilterConditionsFilePath))
                            {
                                m_treeViewFilterConditions.FromExcelFile(treeViewFilterConditionsFilePath);
                            }
                        }
                    }

                    // PropertiesFromDataGrid is true only when the loaded conditions are not
                    // empty.
                    if (m_treeViewFilterConditions.IsEmptyCondition())
                    {
                        m_treeViewFilterConditions.PropertiesFromDataGrid = false;
                    }
                    else
                    {
                        m_treeViewFilterConditions.PropertiesFromDataGrid = true;
                    }

                    // OnOpenClicked is raised before the findings are imported and the project is
                    // marked open, so listeners see the loaded filter conditions first.
                    if (OnOpenClicked != null)
                    {
                        OnOpenClicked(this, EventArgs.Empty);
                    }

                    OpenProjectPostImportValiationLogic();
                    ApplicationSpace.Workspace.Calibrations.ImportingCalibrationsHandled = false;
                }
                else if (ApplicationSpace.EvroRixOpenFileDialog.OpenFileDialogActionEnum == OpenFileDialogActionEnum.ImportExcel)
                {
                    // An Excel import into the current project marks it dirty and tells listeners
                    // the import is done.
                    Project.IsDirty = true;

                    if (OnProjectChanged != null)
                    {
                        OnProjectChanged(this, EventArgs.Empty);
                    }

                    if (OnImportExcelFinished != null)
                    {
                        OnImportExcelFinished(this, EventArgs.Empty);
                    }
                }
                else if (ApplicationSpace.EvroRixOpenFileDialog.OpenFileDialogActionEnum == OpenFileDialogActionEnum.ReplaceDataSource)
                {
                    // After the data source is replaced, existing findings are revalidated against
                    // the new data with range checks turned on.
                    Project.IsDirty = true;

                    if (OnImportExcelFinished != null)
                    {
                        OnImportExcelFinished(this, EventArgs.Empty);
                    }

                    UpdateExistingFindings(ApplicationSpace.Workspace.ProjectFindings, true);
                }
            }

            // The dialog's state is reset whether or not validation succeeded, so the next open or
            // import starts from a clean action value.
            ApplicationSpace.EvroRixOpenFileDialog.SetDefaultValues();
        }

        /// <summary>
        /// The validation engine updates the given findings in place. Listeners then get
        /// OnFindingUpdated, and the main form switches to the Findings page and refreshes its menu
        /// states.
        /// </summary>
        public void UpdateExistingFindings(Collection<Finding> findings, bool validateRange)
        {
            m_findingValidationEngine.UpdateExistingFindings(findings, validateRange);

            if (OnFindingUpdated != null)
            {
                OnFindingUpdated(this, EventArgs.Empty);
            }

            ApplicationSpace.MainForm.SelectPage("Findings");
            ApplicationSpace.MainForm.SetMenuControlState();
        }

        /// <summary>
        /// Setting the project raises OnProjectChanged before anything else. When the new project
        /// is not open, its four column-info dictionaries are cleared after that.
        /// </summary>
        public Project Project
        {
            get { return m_project; }
            set
            {
                m_project = value;

                if (OnProjectChanged != null)
                {
                    OnProjectChanged(this, EventArgs.Empty);
                }

                if (!m_project.IsOpen)
                {
                    m_project.InputLongNameLowerCaseColInfos.Clear();
                    m_project.OutputLongNameLowerCaseColInfos.Clear();
                    m_project.AttributeLongNameLowerCaseColInfos.Clear();
                    m_project.MangledColumnNameColInfos.Clear();
                }
            }
        }

        public string EvroRixDBFilePath
        {
            get { return m_evroRixDBFilePath; }
            set { m_evroRixDBFilePath = value; }
        }

        public TFCursorState TFCursorState
        {
            get { return m_tfCursorState; }
            set { m_tfCursorState = value; }
        }

        /// <summary>
        /// A primary key is set only when the table has an "Id" column. UpdateValueInModel depends
        /// on it for Rows.Find. The query table is also pointed at the same table, including when
        /// the value is null.
        /// </summary>
        public DataTable EvroRixDBDataTable
        {
            get { return m_evroRixDBDataTable; }
            set
            {
                m_evroRixDBDataTable = value;

                if (m_evroRixDBDataTable != null)
                {
                    if (m_evroRixDBDataTable.Columns.IndexOf("Id") >= 0)
                    {
                        m_evroRixDBDataTable.PrimaryKey = new DataColumn[] { m_evroRixDBDataTable.Columns["Id"] };
                    }
                }

                EvroRixQueryDataTable = m_evroRixDBDataTable;
            }
        }

        public DataTable EvroRixQueryDataTable
        {
            get { return m_evroRixQueryDataTable; }
            set { m_evroRixQueryDataTable = value; }
        }

        public DataTypes DataTypes
        {
            get { return m_dataTypes; }
        }

        public DataUnitConversions DataUnitConversions
        {
            get { return m_dataUnitConversions; }
        }

        public Countries Countries
        {
            get { return m_countries; }
        }

        public SoftwareLanguages SoftwareLanguages
        {
            get { return m_softwareLanguages; }
        }

        public CVFactors CVFactors
        {
            get { return m_cvFactors; }
            set { m_cvFactors = value; }
        }

        public Escalations Escalations
        {
            get { return m_escalations; }
            set { m_escalations = value; }
        }

        public ExchangeRates ExchangeRates
        {
            get { return m_exchangeRates; }
            set { m_exchangeRates = value; }
        }

        public Catalogs Catalogs
        {
            get { return m_catalogs; }
            set { m_catalogs = value; }
        }

        public CostObjectDefinitions CostObjectDefinitions
        {
            get { return m_costObjectDefinitions; }
            set { m_costObjectDefinitions = value; }
        }

        public CostObjectInputDefinitions CostObjectInputDefinitions
        {
            get { return m_costObjectInputDefinitions; }
            set { m_costObjectInputDefinitions = value; }
        }

        public DataItemSelections DataItemSelections
        {
            get { return m_dataItemSelections; }
            set { m_dataItemSelections = value; }
        }

        public CostObjectOutputDefinitions CostObjectOutputDefinitions
        {
            get { return m_costObjectOutputDefinitions; }
            set { m_costObjectOutputDefinitions = value; }
        }

        public FindingContent FindingContent
        {
            get { return m_findingContent; }
            set { m_findingContent = value; }
        }

        public FindingContent LastPushedFindingContent
        {
            get { return m_lastPushedFindingContent; }
            set { m_lastPushedFindingContent = value; }
        }

        public Findings ProjectFindings
        {
            get { return m_projectFindings; }
            set
            {
                m_projectFindings = value;
            }
        }

        public Categories Categories
        {
            get { return m_categories; }
            set { m_categories = value; }
        }

        public Calibrations Calibrations
        {
            get { return m_calibrations; }
            set { m_calibrations = value; }
        }

        /// <summary>
        /// Every assignment, even of the same instance, raises the filter-change event, sets
        /// IsDirty and raises OnProjectChanged. AutoFilterColumns relies on this to broadcast
        /// changes made in place.
        /// </summary>
        public FilterConditions TreeViewFilterConditions
        {
            get { return m_treeViewFilterConditions; }
            set
            {
                m_treeViewFilterConditions = value;

                if (OnTreeViewFilterConditionsChanged != null)
                {
                    OnTreeViewFilterConditionsChanged(this, EventArgs.Empty);
                }

                Project.IsDirty = true;

                if (OnProjectChanged != null)
                {
                    OnProjectChanged(this, EventArgs.Empty);
                }
            }
        }

        public DataTable TreeViewPropertyDataTable
        {
            get { return m_treeViewPropertyDataTable; }
            set
            {
                m_treeViewPropertyDataTable = value;

                if (OnTreeViewPropertyDataTableChanged != null)
                {
                    OnTreeViewPropertyDataTableChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Assigning the distribution table raises the event that rebinds the distribution grid.
        /// Null is passed on like any other value.
        /// </summary>
        public DataTable DistributionDataTable
        {
            get { return m_distributionDataTable; }
            set
            {
                m_distributionDataTable = value;

                if (OnDistributionDataGridViewDataSourceChanged != null)
                {
                    OnDistributionDataGridViewDataSourceChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// A non-null table is always renamed "Cost Objects", whatever name it had before.
        /// </summary>
        public DataTable CostObjectDataTable
        {
            get { return m_costObjectDataTable; }
            set
            {
                m_costObjectDataTable = value;

                if (m_costObjectDataTable != null)
                {
                    m_costObjectDataTable.TableName = "Cost Objects";
                }
            }
        }

        /// <summary>
        /// The table is expected to have an "Id" column, which becomes its primary key. The numeric
        /// column lists are rebuilt from the new table before the finder check states are filled
        /// in.
        /// </summary>
        public DataTable DataGridDataTable
        {
            get { return m_dataGridDataTable; }
            set
            {
                m_dataGridDataTable = value;

                if (m_dataGridDataTable != null)
                {
                    ApplicationSpace.Workspace.Project.CompletedNotAllSameNumericColumnList = RebuildCompletedNotAllSameNumericColumnList(m_dataGridDataTable);
                    RebuildNumericColumnList(m_dataGridDataTable);

                    m_dataGridDataTable.PrimaryKey = new DataColumn[] { m_dataGridDataTable.Columns["Id"] };

                    // New numeric columns start checked in the curve finder and unchecked in the
                    // multi-curve finder. Columns already in the dictionary keep their current
                    // state.
                    foreach (string numericColumn in this.Project.CompletedNotAllSameNumericColumnList)
                    {
                        if (!m_columnCheckedStateInFindersDict.ContainsKey(numericColumn))
                        {
                            ColumnCheckedStateInFinders columnCheckedStateInFinders = new ColumnCheckedStateInFinders();
                            columnCheckedStateInFinders.CheckedInCurveFinder = true;
                            columnCheckedStateInFinders.CheckedInMultiCurveFinder = false;

                            m_columnCheckedStateInFindersDict.Add(numericColumn, columnCheckedStateInFinders);
                        }
                    }
                }

                // These steps run for null too. Assigning null therefore still clears dependent
                // lists and tells the grid its source changed.
                ApplicationSpace.RebuildDVComboBox = true;
                RebuildIndependentVariableList();

                if (OnDataGridViewDataSourceChanged != null)
                {
                    OnDataGridViewDataSourceChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// A primary key is set only when an "Id" column exists. A null table is stored without any
        /// other change.
        /// </summary>
        public DataTable UnsortedDataGridTable
        {
            get { return m_unsortedDataGridTable; }
            set
            {
                m_unsortedDataGridTable = value;

                if (m_unsortedDataGridTable != null)
                {
                    if (m_unsortedDataGridTable.Columns.IndexOf("Id") >= 0)
                    {
                        m_unsortedDataGridTable.PrimaryKey = new DataColumn[] { m_unsortedDataGridTable.Columns["Id"] };
                    }
                }
            }
        }

        public Dictionary<string, ColumnCheckedStateInFinders> ColumnCheckedStateInFindersDict
        {
            get { return m_columnCheckedStateInFindersDict; }
            set { m_columnCheckedStateInFindersDict = value; }
        }

        public Dictionary<string, DataGridView> LastHighlightedDGVInControlsDict
        {
            get { return m_lastHighlightedDGVInControlsDict; }
            set { m_lastHighlightedDGVInControlsDict = value; }
        }

        public DataTable TreeViewCategoryDataTable
        {
            get { return m_treeViewCategoryDataTable; }
            set
            {
                m_treeViewCategoryDataTable = value;

                if (OnTreeViewCategoryDataTableChanged != null)
                {
                    OnTreeViewCategoryDataTableChanged(this, EventArgs.Empty);
                }
            }
        }

        public RibbonBarViewTabOptions RibbonBarViewTabOptions
        {
            get { return m_ribbonBarViewTabOptions; }
            set
            {
                m_ribbonBarViewTabOptions = value;

                if (OnRibbonBarViewTabOptionsChanged != null)
                {
                    OnRibbonBarViewTabOptionsChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// The cursor state is built from the old options before they are replaced. A selected
        /// column that is now hidden is cleared. An empty selection requests a combo box rebuild,
        /// and that request is withdrawn after listeners run, but only when there are listeners.
        /// </summary>
        public RibbonBarHomeTabOptions RibbonBarHomeTabOptions
        {
            get { return m_ribbonBarHomeTabOptions; }
            set
            {
                m_tfCursorState.Build();

                m_ribbonBarHomeTabOptions = value;

                if (m_ribbonBarHomeTabOptions.HiddenColumnList.Contains(m_ribbonBarHomeTabOptions.SelectedColumnName))
                {
                    m_ribbonBarHomeTabOptions.SelectedColumnName = "";
                }

                if (m_ribbonBarHomeTabOptions.SelectedColumnName == "")
                {
                    ApplicationSpace.RebuildDVComboBox = true;
                }

                if (OnRibbonBarHomeTabOptionsChanged != null)
                {
                    OnRibbonBarHomeTabOptionsChanged(this, EventArgs.Empty);

                    ApplicationSpace.RebuildDVComboBox = false;
                }
            }
        }

        /// <summary>
        /// CreateFindingButtonClicked works as a one-shot flag. Listeners see it set during the
        /// event, and it is cleared right after.
        /// </summary>
        public RibbonBarHomeTabFindingGroupOptions RibbonBarHomeTabFindingGroupOptions
        {
            get { return m_ribbonBarHomeTabFindingGroupOptions; }
            set
            {
                m_ribbonBarHomeTabFindingGroupOptions = value;

                if (OnRibbonBarHomeTabFindingGroupOptionsChanged != null)
                {
                    OnRibbonBarHomeTabFindingGroupOptionsChanged(this, EventArgs.Empty);
                }

                if (m_ribbonBarHomeTabFindingGroupOptions.CreateFindingButtonClicked)
                {
                    m_ribbonBarHomeTabFindingGroupOptions.CreateFindingButtonClicked = false;
                }
            }
        }

        /// <summary>
        /// CalibrateFindingsButtonClicked is cleared after the event in the same one-shot way.
        /// </summary>
        public RibbonBarHomeTabCalibrationGroupOptions RibbonBarHomeTabCalibrationGroupOptions
        {
            get { return m_ribbonBarHomeTabCalibrationGroupOptions; }
            set
            {
                m_ribbonBarHomeTabCalibrationGroupOptions = value;

                if (OnRibbonBarHomeTabCalibrationGroupOptionsChanged != null)
                {
                    OnRibbonBarHomeTabCalibrationGroupOptionsChanged(this, EventArgs.Empty);
                }

                if (m_ribbonBarHomeTabCalibrationGroupOptions.CalibrateFindingsButtonClicked)
                {
                    m_ribbonBarHomeTabCalibrationGroupOptions.CalibrateFindingsButtonClicked = false;
                }
            }
        }

        public EvroRixFile TempEvroRixFile
        {
            get { return m_tempEvroRixFile; }
            set { m_tempEvroRixFile = value; }
        }

        /// <summary>
        /// Listeners of the distribution finder run first. The chosen column is then copied into
        /// the home tab options and broadcast, and the distribution options are reset. Reading
        /// DistributionFinderOptions after the setter therefore returns defaults; the chosen column
        /// lives on only in the home tab options.
        /// </summary>
        public DistributionFinderOptions DistributionFinderOptions
        {
            get { return m_distributionFinderOptions; }
            set
            {
                m_distributionFinderOptions = value;

                if (OnDitributionFinderOptionsChanged != null)
                {
                    OnDitributionFinderOptionsChanged(this, EventArgs.Empty);
                }

                m_ribbonBarHomeTabOptions.ClearColumnRowSelection();
                m_ribbonBarHomeTabOptions.SelectedColumnName = m_distributionFinderOptions.SelectedColumnName;

                RibbonBarHomeTabOptions = m_ribbonBarHomeTabOptions;

                m_distributionFinderOptions.SetDefault();
            }
        }

        /// <summary>
        /// The dependent variable becomes the selected column. A selected row id is taken only when
        /// exactly one grid cell is selected, and it is read from that row's "Id" cell. Unlike the
        /// distribution setter, the home tab options are broadcast before this finder's own event.
        /// </summary>
        public DependencyFinderOptions DependencyFinderOptions
        {
            get { return m_dependencyFinderOptions; }
            set
            {
                m_dependencyFinderOptions = value;

                m_ribbonBarHomeTabOptions.SelectedColumnName = m_dependencyFinderOptions.DependentVariable;

                if (ApplicationSpace.MainDataGridUserControl.GetDataGridView().SelectedCells.Count != 1)
                {
                    m_ribbonBarHomeTabOptions.SelectedRowId = Guid.Empty;
                }
                else
                {
                    int mouseDownRowIndex = ApplicationSpace.MainDataGridUserControl.GetDataGridView().SelectedCells[0].RowIndex;
                    m_ribbonBarHomeTabOptions.SelectedRowId = (Guid)ApplicationSpace.MainDataGridUserControl.GetDataGridView().Rows[mouseDownRowIndex].Cells["Id"].Value;
                }

                RibbonBarHomeTabOptions = m_ribbonBarHomeTabOptions;

                if (OnDependencyFinderOptionsChanged != null)
                {
                    OnDependencyFinderOptionsChanged(this, EventArgs.Empty);
                }
            }
        }

        public ImportOptions ImportOptions
        {
            get { return m_importOptions; }
            set { m_importOptions = value; }
        }

        public DataSet ImportSourceDataSet
        {
            get { return m_importSourceDataSet; }
            set { m_importSourceDataSet = value; }
        }

        public ExportOptions ExportOptions
        {
            get { return m_exportOptions; }
            set { m_exportOptions = value; }
        }

        public DataTable PropertyTable
        {
            get { return m_propertyTable; }
            set { m_propertyTable = value; }
        }

        public string RecentDocumentPath
        {
            get { return m_recentDocumentPath; }
            set { m_recentDocumentPath = value; }
        }

        public Dictionary<string, bool> CostObjectDefinitionNames
        {
            get { return m_coDefinitionNames; }
            set { m_coDefinitionNames = value; }
        }

        public FindingValidationEngine ValidationEngine
        {
            get
            {
                return m_findingValidationEngine;
            }
            set
            {
                m_findingValidationEngine = value;
            }
        }

        public DistributionEngine DistributionEngine
        {
            get
            {
                return m_distributionEngine;
            }
            set
            {
                m_distributionEngine = value;
            }
        }

        public MultiCurveFitEngine MultiCurveFitEngine
        {
            get
            {
                return m_multiCurveFitEngine;
            }
            set
            {
                m_multiCurveFitEngine = value;
            }
        }

        public CreateFindingsEngine CreateFindingsEngine
        {
            get
            {
                return m_createFindingsEngine;
            }
            set
            {
                m_createFindingsEngine = value;
            }
        }

        public FindingContent GetFindingContent(Guid findingId, string findingContentName)
        {
            return m_projectFindings.GetFindingContent(findingId, findingContentName);
        }

        /// <summary>
        /// Scans every content of every project finding and returns the first one with the given
        /// id, or null if none matches.
        /// </summary>
        public FindingContent GetFindingContent(Guid findingContentId)
        {
            foreach (Finding finding in m_projectFindings)
            {
                foreach (DictionaryEntry de in finding.FindingContents)
                {
                    FindingContent findingContent = (FindingContent)de.Value;
                    if (findingContent.Id == findingContentId)
                    {
                        return findingContent;
                    }
                }
            }
            return null;
        }

        public Finding GetFinding(Guid findingId)
        {
            return m_projectFindings.GetFinding(findingId);
        }

        /// <summary>
        /// The project is opened as "Untitled" and marked dirty, so closing it later asks to save.
        /// Setting the border style to None and back leaves it unchanged but makes the form apply
        /// it again; this is done only when the application owner is EvroRix.
        /// </summary>
        public void NewProject()
        {
            ApplicationSpace.Workspace.Project.Name = "Untitled";
            ApplicationSpace.Workspace.Project.IsOpen = true;
            ApplicationSpace.Workspace.Project.IsDirty = true;

            if (OnProjectChanged != null)
            {
                OnProjectChanged(this, EventArgs.Empty);
            }

            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
            {
                FormBorderStyle formBorderStyle = ApplicationSpace.MainForm.FormBorderStyle;
                ApplicationSpace.MainForm.FormBorderStyle = FormBorderStyle.None;
                ApplicationSpace.MainForm.FormBorderStyle = formBorderStyle;
            }
        }

        /// <summary>
        /// If no project is open, the method returns without clearing the current content. A dirty
        /// project gets a prompt whose answer goes to the message box handler with messageEnum as
        /// the action. A clean project is closed at once, after any transactional copy is written,
        /// and then the follow-up that messageEnum names is run.
        /// </summary>
        public void CloseProject(MessageBoxActionEnum messageEnum)
        {
            if (!ApplicationSpace.Workspace.Project.IsOpen)
            {
                return;
            }

            if (ApplicationSpace.Workspace.Project.IsDirty)
            {
                bool savingFinding = true;

                string messageBoxText = "[" + ApplicationSpace.Workspace.Project.Name + "] is not saved, ";

                // In the two transactional exit states the prompt always offers to save and send
                // findings. Otherwise a save prompt is shown only when all findings are valid, and
                // a plain close question is shown when they are not.
                if (ApplicationSpace.ApplicationState == ApplicationState.TransactionalNewExit || ApplicationSpace.ApplicationState == ApplicationState.TransactionalEditExit)
                {
                    messageBoxText += "do you want to save it and send the findings to TruePlanner?";
                }
                else
                {
                    savingFinding = ApplicationSpace.Workspace.ProjectFindings.AreAllFindingsValid();
                    if (savingFinding)
                    {
                        messageBoxText += "do you want to save it?";
                    }
                    else
                    {
                        messageBoxText = "Do you want to close the project?";
                    }
                }

                ApplicationSpace.EvroRixMessageBox.MessageBoxActionEnum = messageEnum;
                if (savingFinding)
                {
                    // Yes/No/Cancel is used when saving is offered, and OK/Cancel under the "Quit"
                    // caption otherwise. The handler matches these results per action.
                    ApplicationSpace.EvroRixMessageBox.Show(messageBoxText, "Save", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation);
                }
                else
                {
                    ApplicationSpace.EvroRixMessageBox.Show(messageBoxText, "Quit", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation);
                }
            }
            else
            {
                // The project is clean, so PostSaveFileOperation writes only the extra
                // transactional copy, if the exit state asks for one.
                PostSaveFileOperation();
                CloseProjectLogic();

                // messageEnum == MessageBoxActionEnum.SaveAndCloseProject, no need to do anything else.
                if (messageEnum == MessageBoxActionEnum.SaveCloseAndOpenFileDialogProject)
                {
                    OpenProjectFile(ApplicationSpace.EvroRixOpenFileDialog.FileName);
                }
                else if (messageEnum == MessageBoxActionEnum.SaveCloseAndOpenRecentProject)
                {
                    OpenProjectFile(m_recentDocumentPath);
                }
                else if (messageEnum == MessageBoxActionEnum.SaveCloseAndOpenNewProject)
                {
                    OpenProject();
                }
            }

            // The current content is cleared on both paths, even while a prompt is still waiting
            // for an answer.
            m_findingContent = null;
        }

        /// <summary>
        /// Closing a project that is not open does nothing, so repeated calls are harmless. The
        /// recent document is recorded before SetDefaultValues empties the project path.
        /// </summary>
        private void CloseProjectLogic()
        {
            if (!m_project.IsOpen)
            {
                return;
            }

            m_project.IsOpen = false;
            m_project.MainDataSourceEnum = MainDataSourceEnum.MainData;
            m_lastPushedFindingContent = null;
            AddRecentDocument(ApplicationSpace.Workspace.EvroRixDBFilePath, true);
            SetDefaultValues();
            ApplicationSpace.CalibrateFindingsForm.ClearOnCloseProject();

            // The message box and save dialog are reset only in the Full and Exit states. In other
            // states their action values survive the close for later handlers to read.
            if (ApplicationSpace.ApplicationState == ApplicationState.Full || ApplicationSpace.ApplicationState == ApplicationState.Exit)
            {
                ApplicationSpace.EvroRixMessageBox.SetDefaultValues();
                ApplicationSpace.EvroRixSaveFileDialog.SetDefaultValues();
            }

            if (OnProjectChanged != null)
            {
                OnProjectChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Entries are matched on the full path stored in Tag, not on the displayed file name. Only
        /// the first match is removed, from both the ribbon and the stored options, and the loop
        /// stops there so the collection is not enumerated after it changes.
        /// </summary>
        public void RemoveRecentDocument(string recentDocmentPath)
        {
            foreach (Krypton.Ribbon.KryptonRibbonRecentDoc item in ApplicationSpace.MainForm.GetRibbon().RibbonAppButton.AppButtonRecentDocs)
            {
                if (item.Tag.ToString() == recentDocmentPath)
                {
                    ApplicationSpace.MainForm.GetRibbon().RibbonAppButton.AppButtonRecentDocs.Remove(item);
                    ApplicationSpace.ApplicationOptions.RemoveRecentDocument(recentDocmentPath);
                    break;
                }
            }
        }

        /// <summary>
        /// Empty paths are skipped, and the three transactional edit states never add recent
        /// documents. An existing entry for the path is moved rather than duplicated.
        /// </summary>
        public void AddRecentDocument(string recentDocmentPath, bool addToTop)
        {
            if (string.IsNullOrEmpty(recentDocmentPath))
            {
                return;
            }

            if (ApplicationSpace.ApplicationState == ApplicationState.TransactionalEdit || ApplicationSpace.ApplicationState == ApplicationState.TransactionalFullEdit || ApplicationSpace.ApplicationState == ApplicationState.TransactionalEditExit)
            {
                return;
            }

            Krypton.Ribbon.KryptonRibbonRecentDoc recentDocDocToRemove = null;

            // This file is already in the list so we need to remove it from the place it currently 
            // so we can insert it at the top of the list. 
            foreach (Krypton.Ribbon.KryptonRibbonRecentDoc item in ApplicationSpace.MainForm.GetRibbon().RibbonAppButton.AppButtonRecentDocs)
            {
                if (item.Tag.ToString() == recentDocmentPath)
                {
                    // If the path is already the only entry, it is already at the top, so nothing
                    // changes.
                    if (ApplicationSpace.MainForm.GetRibbon().RibbonAppButton.AppButtonRecentDocs.Count == 1)
                    {
                        return;
                    }

                    recentDocDocToRemove = item;
                    break;
                }
            }
            if (recentDocDocToRemove != null)
            {
                ApplicationSpace.MainForm.GetRibbon().RibbonAppButton.AppButtonRecentDocs.Remove(recentDocDocToRemove);
                ApplicationSpace.ApplicationOptions.RecentDocumentList.Remove(recentDocmentPath);
            }

            // When the ribbon list is full, its last entry is dropped. For example, with a limit
            // of 10 and 10 entries, the entry at index 9 goes, so the list holds 10 again after
            // the insert. Only the ribbon entry is removed here.
            if (ApplicationSpace.MainForm.GetRibbon().RibbonAppButton.AppButtonRecentDocs.Count == GlobalDefinitions.RecentDocNum)
            {
                ApplicationSpace.MainForm.GetRibbon().RibbonAppButton.AppButtonRecentDocs.RemoveAt(GlobalDefinitions.RecentDocNum - 1);
            }

            Krypton.Ribbon.KryptonRibbonRecentDoc recentDocument = new Krypton.Ribbon.KryptonRibbonRecentDoc();
            recentDocument.Text = System.IO.Path.GetFileName(recentDocmentPath);
            // Text shows only the file name, and Tag keeps the full path that click handling and
            // removal compare against.
            recentDocument.Tag = string.Copy(recentDocmentPath);
            recentDocument.Click += new System.EventHandler(this.recentDocumentDoc_Click);

            // Adding to the top updates both the ribbon and the stored options list. Appending
            // touches only the ribbon.
            if (addToTop)
            {
                ApplicationSpace.MainForm.GetRibbon().RibbonAppButton.AppButtonRecentDocs.Insert(0, recentDocument);
                ApplicationSpace.ApplicationOptions.AddRecentDocument(recentDocument.Tag.ToString());
            }
            else
            {
                ApplicationSpace.MainForm.GetRibbon().RibbonAppButton.AppButtonRecentDocs.Add(recentDocument);
            }
        }

        /// <summary>
        /// Clicking the recent entry of the project that is already open does nothing. Otherwise
        /// the path is remembered, and OpenProject then skips the file dialog because the
        /// remembered path is non-empty.
        /// </summary>
        public void recentDocumentDoc_Click(object sender, EventArgs e)
        {
            Krypton.Ribbon.KryptonRibbonRecentDoc recentDocument = (Krypton.Ribbon.KryptonRibbonRecentDoc)sender;

            if (m_project.IsOpen && m_recentDocumentPath == recentDocument.Tag.ToString())
            {
                return;
            }

            m_recentDocumentPath = recentDocument.Tag.ToString();

            OpenProject();
        }

        /// <summary>
        /// The project action is set before the shared save logic runs, because SaveProjectLogic
        /// and PostSaveFileOperation branch on it.
        /// </summary>
        public void SaveProject()
        {
            ApplicationSpace.Workspace.Project.ProjectActionEnum = ProjectActionEnum.Save;
            SaveProjectLogic();
        }

        public void SaveAsProject()
        {
            ApplicationSpace.Workspace.Project.ProjectActionEnum = ProjectActionEnum.SaveAs;
            SaveProjectLogic();
        }

        /// <summary>
        /// A plain Save of a clean project does nothing, while SaveAs always continues. Without a
        /// project path, the save is handed to a dialog whose handler completes it. With a path,
        /// the file is written directly.
        /// </summary>
        private void SaveProjectLogic()
        {
            try
            {
                if (ApplicationSpace.Workspace.Project.ProjectActionEnum == ProjectActionEnum.Save && !ApplicationSpace.Workspace.Project.IsDirty)
                {
                    return;
                }

                if (ApplicationSpace.Workspace.EvroRixDBFilePath.Length == 0)
                {
                    // In batch finding creation the project is saved through the save-data-set
                    // form instead of a file dialog. Closing that form may close the project
                    // during a new-transaction exit.
                    if (ApplicationSpace.ApplicationOptions.BatchFindingCreation)
                    {
                        ApplicationSpace.SaveDataSetForm.ShowDialog();
                    }
                    else
                    {
                        // The file dialog proposes the project name and is tagged SaveProject, so
                        // its handler stores the path and writes the file.
                        ApplicationSpace.EvroRixSaveFileDialog.Filter = "EvroRix Knowledgebase File|*.tpfkb";
                        ApplicationSpace.EvroRixSaveFileDialog.Title = "Save";
                        ApplicationSpace.EvroRixSaveFileDialog.FileName = ApplicationSpace.Workspace.Project.Name;
                        ApplicationSpace.EvroRixSaveFileDialog.RestoreDirectory = true;
                        ApplicationSpace.EvroRixSaveFileDialog.SaveFileDialogActionEnum = SaveFileDialogActionEnum.SaveProject;
                        ApplicationSpace.EvroRixSaveFileDialog.ShowDialog();
                    }
                }
                else
                {
                    PostSaveFileOperation();

                    // The project is closed right after the write only when the save belongs to a
                    // save-and-close request, the write left the project clean, and the
                    // application is in one of the three exit states.
                    if (ApplicationSpace.EvroRixMessageBox.MessageBoxActionEnum == MessageBoxActionEnum.SaveAndCloseProject && !m_project.IsDirty)
                    {
                        if (ApplicationSpace.ApplicationState == ApplicationState.TransactionalEditExit ||
                            ApplicationSpace.ApplicationState == ApplicationState.TransactionalNewExit ||
                            ApplicationSpace.ApplicationState == ApplicationState.Exit)
                        {
                            CloseProjectLogic();
                        }
                    }
                }
            }
            catch (Exception saveException)
            {
                // Any failure removes the partly built temp folder and shows the error. The
                // project is left open and unchanged.
                m_tempEvroRixFile.DeleteTempFolder();
                ApplicationSpace.EvroRixMessageBox.Show(saveException.Message);
            }
        }

        /// <summary>
        /// The project file is written when there are unsaved changes or the action is SaveAs.
        /// Afterwards, during a transactional exit, an extra copy is written for the calling
        /// application, and the return path is cleared so that copy is made only once.
        /// </summary>
        private void PostSaveFileOperation()
        {
            if (m_project.IsDirty || ApplicationSpace.Workspace.Project.ProjectActionEnum == ProjectActionEnum.SaveAs)
            {
                SaveProjectToFile(m_evroRixDBFilePath);
            }

            if (ApplicationSpace.Workspace.Project.IsOpen)
            {
                if (ApplicationSpace.ApplicationState == ApplicationState.TransactionalNewExit)
                {
                    // In a new-transaction exit the copy keeps the project's file name but goes
                    // into the folder of the return path. For example, folderA\proj.tpfkb with
                    // return path folderB\x.tpfkb writes folderB\proj.tpfkb. In an
                    // edit-transaction exit the return path itself is written.
                    string fileName = System.IO.Path.GetFileName(m_evroRixDBFilePath);
                    string filePathFromTP = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(ApplicationSpace.TempFilePathFromTP), fileName);
                    SaveProjectToFile(filePathFromTP);
                    ApplicationSpace.TempFilePathFromTP = "";
                }
                else if (ApplicationSpace.ApplicationState == ApplicationState.TransactionalEditExit)
                {
                    SaveProjectToFile(ApplicationSpace.TempFilePathFromTP);
                    ApplicationSpace.TempFilePathFromTP = "";
                }
            }
        }

        /// <summary>
        /// An empty or whitespace path does nothing. Files are built in the temp folder, zipped to
        /// the target, and the project becomes clean, returns to Search and is renamed after the
        /// file.
        /// </summary>
        private void SaveProjectToFile(string filePath)
        {
            try
            {
                if (string.IsNullOrEmpty(filePath) || string.IsNullOrWhiteSpace(filePath))
                {
                    return;
                }

                m_tempEvroRixFile.CreateKBFolder();
                
                SaveToFileNew(filePath);

                m_tempEvroRixFile.ZipKBFile(filePath);

                ApplicationSpace.Workspace.Project.IsDirty = false;
                ApplicationSpace.Workspace.Project.ProjectActionEnum = ProjectActionEnum.Search;

                m_project.Name = System.IO.Path.GetFileNameWithoutExtension(filePath);

                if (OnProjectChanged != null)
                {
                    OnProjectChanged(this, EventArgs.Empty);
                }
            }
            catch (Exception fileSaveException)
            {
                ApplicationSpace.EvroRixMessageBox.Show(fileSaveException.Message);
            }
            finally
            {
                // Delete the folder built.
                m_tempEvroRixFile.DeleteTempFolder();
            }
        }

        /// <summary>
        /// Main data, filter conditions and calibrations are written only for .tpfkb targets.
        /// Findings are written for every extension, so a .tpfnd archive holds findings alone.
        /// Every workbook is saved in the Excel8 binary .xls format.
        /// </summary>
        private void SaveToFileNew(string filePath)
        {
            if (System.IO.Path.GetExtension(filePath) == ".tpfkb")
            {
                SpreadsheetGear.IWorkbook wroskbookMainData = SpreadsheetGear.Factory.GetWorkbook();
                SpreadsheetGear.IWorksheet wroskbookMainDataSheet = wroskbookMainData.Worksheets["Sheet1"];
                wroskbookMainDataSheet.Name = "Cost Objects";
                SpreadsheetGear.IRange range = wroskbookMainDataSheet.Cells["A1"];
                // When calibrations exist, the main data sheet also gets a RowTempId column
                // carrying each row's Id.
                SaveDataToExcelWorksheet(range, false, ApplicationSpace.Workspace.Calibrations.CalibrationExists());
                string mainDataFilePath = System.IO.Path.Combine(m_tempEvroRixFile.KBFolderPath, GetKBControlFileName(KBFileTagEnum.MainData));
                wroskbookMainData.SaveAs(mainDataFilePath, SpreadsheetGear.FileFormat.Excel8);
                wroskbookMainData.Close();

                SpreadsheetGear.IWorkbook filterConditionsWorkbook = SpreadsheetGear.Factory.GetWorkbook();
                SpreadsheetGear.IWorksheet filterConditionsWorksheet = filterConditionsWorkbook.Worksheets["Sheet1"];
                filterConditionsWorksheet.Name = "FilterConditions";
                range = filterConditionsWorksheet.Cells["A1"];
                ApplicationSpace.Workspace.TreeViewFilterConditions.ToExcelWorksheet(range);
                string filterConditionsFilePath = System.IO.Path.Combine(m_tempEvroRixFile.KBFolderPath, GetKBControlFileName(KBFileTagEnum.FilterConditionsEXCEL));
                filterConditionsWorkbook.SaveAs(filterConditionsFilePath, SpreadsheetGear.FileFormat.Excel8);
                filterConditionsWorkbook.Close();

                // The calibrations workbook has a "Calibrations" sheet and an added "Status"
                // sheet. It is written only when calibrations exist and the calibrate form has
                // been created.
                if (ApplicationSpace.CalibrateFindingsForm != null && ApplicationSpace.Workspace.Calibrations.CalibrationExists())
                {
                    SpreadsheetGear.IWorkbook calibrationsWorkbook = SpreadsheetGear.Factory.GetWorkbook();
                    SpreadsheetGear.IWorksheet calibrationsWorksheet = calibrationsWorkbook.Worksheets["Sheet1"];
                    calibrationsWorksheet.Name = "Calibrations";
                    range = calibrationsWorksheet.Cells["A1"];
                    ApplicationSpace.Workspace.Calibrations.ToExcelWorksheet(range);

                    SpreadsheetGear.IWorksheet calibrationStatusWorksheet = calibrationsWorkbook.Worksheets.Add();
                    calibrationStatusWorksheet.Name = "Status";
                    range = calibrationStatusWorksheet.Cells["A1"];
                    ApplicationSpace.Workspace.Calibrations.CalibStatusToExcelWorksheet(range);

                    string calibrationsFilePath = System.IO.Path.Combine(m_tempEvroRixFile.KBFolderPath, GlobalDefinitions.GetKBControlFileName(GlobalDefinitions.KBFileTagEnum.CalibrationsEXCEL));
                    calibrationsWorkbook.SaveAs(calibrationsFilePath, SpreadsheetGear.FileFormat.Excel8);
                    calibrationsWorkbook.Close();
                }
            }

            ApplicationSpace.Workspace.ProjectFindings.ToExcelFiles(m_tempEvroRixFile.KBFolderPath, false);
        }

        /// <summary>
        /// Without a remembered recent path, the user picks a file. Unlicensed users can only pick
        /// findings files, and FilterIndex 1 selects the first filter pair. With a recent path, an
        /// open project is closed through the save prompt first, and otherwise the file opens
        /// directly.
        /// </summary>
        public void OpenProject()
        {
            try
            {
                if (m_recentDocumentPath == "")
                {
                    string dialogFilter = "";
                    if (ApplicationSpace.IsLicensed)
                    {
                        dialogFilter = "EvroRix Knowledgebase File (*.tpfkb)|*.tpfkb|EvroRix Findings File (*.tpfnd)|*.tpfnd|EvroRix DataSet File (*.tpds)|*.tpds";
                    }
                    else
                    {
                        dialogFilter = "EvroRix Findings File (*.tpfnd)|*.tpfnd";
                    }
                    ApplicationSpace.EvroRixOpenFileDialog.Filter = dialogFilter;
                    ApplicationSpace.EvroRixOpenFileDialog.FilterIndex = 1;
                    ApplicationSpace.EvroRixOpenFileDialog.RestoreDirectory = true;
                    ApplicationSpace.EvroRixOpenFileDialog.OpenFileDialogActionEnum = OpenFileDialogActionEnum.OpenProject;
                    ApplicationSpace.EvroRixOpenFileDialog.ShowDialog();
                }
                else
                {
                    if (ApplicationSpace.Workspace.Project.IsOpen)
                    {
                        ApplicationSpace.Workspace.CloseProject(MessageBoxActionEnum.SaveCloseAndOpenRecentProject);
                    }
                    else
                    {
                        OpenProjectFile(m_recentDocumentPath);
                    }
                }
            }
            catch (Exception ex)
            {
                ApplicationSpace.EvroRixMessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Opens a project file by extension. An empty extension or .tpds is read from the database
        /// engine, and anything else is unzipped as an archive. A missing file is reported and
        /// removed from the recent documents, and the remembered recent path is cleared so the next
        /// open shows the dialog.
        /// </summary>
        public void OpenProjectFile(string projectFileName, string findingIdStr = "")
        {
            if (string.IsNullOrEmpty(projectFileName))
            {
                return;
            }

            if (!System.IO.File.Exists(projectFileName))
            {
                string messageBoxText = "[" + projectFileName + "] doesn't exist!!!";
                string caption = "Document Not Found";
                ApplicationSpace.EvroRixMessageBox.Show(messageBoxText, caption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);

                RemoveRecentDocument(projectFileName);
                m_recentDocumentPath = "";

                return;
            }

            try
            {
                EvroRixDBFilePath = projectFileName;

                Project.ProjectActionEnum = ProjectActionEnum.Open;

                string extension = System.IO.Path.GetExtension(EvroRixDBFilePath);
                if (extension == string.Empty || extension == ".tpds")
                {
                    // Guid.TryParse sets findingId to Guid.Empty when findingIdStr cannot be
                    // parsed. With the default empty string, the engine therefore receives
                    // Guid.Empty, not the new Guid.
                    Guid findingId = Guid.NewGuid();
                    Guid.TryParse(findingIdStr, out findingId);

                    DataTable costObjectsTable = new DataTable();
                    DataTable findingContentsTable = new DataTable();
                    m_projectFindings.Clear();
                    m_treeViewFilterConditions.SetDefault();
                    // The engine fills the cost object table and loads findings, filter conditions
                    // and calibrations straight into the workspace fields passed by ref. That is
                    // why findings and filters are reset just before the call.
                    m_databaseEngine.OpenDataSetFromDatabase(projectFileName, findingId, ref costObjectsTable, ref findingContentsTable, ref m_projectFindings, ref m_treeViewFilterConditions, ref m_calibrations);
                    // When rows come back, they go through the import engine as MainData. With no
                    // rows, the project opens in FindingData mode and runs the post-import steps
                    // directly.
                    if (costObjectsTable.Rows.Count > 0)
                    {
                        costObjectsTable.TableName = "Cost Objects";

                        Project.MainDataSourceEnum = MainDataSourceEnum.MainData;

                        ApplicationSpace.Workspace.ImportOptions.DataTable = costObjectsTable;
                        ApplicationSpace.ImportEngine.Import();
                    }
                    else
                    {
                        Project.MainDataSourceEnum = MainDataSourceEnum.FindingData;
                        OpenProjectPostImportValiationLogic();
                    }

                    if (m_projectFindings.Count > 0)
                    {
                        ApplicationSpace.MainForm.SelectPage("Findings");
                    }
                }
                else
                {
                    // The archive is unzipped into the temp folder. The main-data file is looked
                    // for under its control name first and under "data.xls" second.
                    m_tempEvroRixFile.UnZipKBFile(projectFileName);

                    string costObjectsFilePath = m_tempEvroRixFile.KBFolderPath + GlobalDefinitions.GetKBControlFileName(GlobalDefinitions.KBFileTagEnum.MainData);
                    if (!System.IO.File.Exists(costObjectsFilePath))
                    {
                        costObjectsFilePath = m_tempEvroRixFile.KBFolderPath + "data.xls";
                    }

                    if (System.IO.File.Exists(costObjectsFilePath))
                    {
                        // Opening cost object data requires a licence. The exception raised here
                        // goes to the catch below like any other failure.
                        if (!ApplicationSpace.IsLicensed)
                        {
                            throw new Exception("Unlicensed EvroRix can not open knowledgebase file!");
                        }

                        Project.MainDataSourceEnum = MainDataSourceEnum.MainData;

                        ApplicationSpace.Workspace.ImportOptions.ExcelFileName = costObjectsFilePath;
                        ApplicationSpace.ImportEngine.Import();
                    }
                    else
                    {
                        // An archive with no main data opens as findings only and switches to the
                        // Findings page.
                        Project.MainDataSourceEnum = MainDataSourceEnum.FindingData;
                        OpenProjectPostImportValiationLogic();

                        ApplicationSpace.MainForm.SelectPage("Findings");
                    }

                    // Calibrations are loaded from the unzipped folder when the archive holds
                    // them.
                    string calibrationsFilePath = m_tempEvroRixFile.KBFolderPath + GlobalDefinitions.GetKBControlFileName(GlobalDefinitions.KBFileTagEnum.CalibrationsEXCEL);

                    if (System.IO.File.Exists(calibrationsFilePath))
                    {
                        Calibrations.FillFromExcelFile(calibrationsFilePath);
                    }
                }
            }
            catch (Exception openException)
            {
                // A failed open leaves the project closed with no path, resets the action, dialog
                // file name and temp folder, and shows the error.
                Project.IsOpen = false;
                EvroRixDBFilePath = "";
                PostOpenFileOperation();
                ApplicationSpace.EvroRixMessageBox.Show(openException.Message);
            }
        }

        /// <summary>
        /// Ends an open: the action returns to Search, the temp folder is deleted and the dialog
        /// file name is cleared. Anything that reads the unzipped files must therefore run before
        /// this.
        /// </summary>
        public void PostOpenFileOperation()
        {
            Project.ProjectActionEnum = ProjectActionEnum.Search;
            m_tempEvroRixFile.DeleteTempFolder();
            ApplicationSpace.EvroRixOpenFileDialog.FileName = "";
        }

        /// <summary>
        /// Finishes an open once the import has been validated. Database opens already loaded their
        /// findings, so listeners are only told about them. Archive opens import the findings from
        /// the temp folder, mark the project open, and then run the equation step for older
        /// curve-fit findings.
        /// </summary>
        private void OpenProjectPostImportValiationLogic()
        {
            string extension = System.IO.Path.GetExtension(EvroRixDBFilePath);
            if (extension == string.Empty || extension == ".tpds")
            {
                if (OnFindingAdded != null)
                {
                    OnFindingAdded(this, EventArgs.Empty);
                }
                
                if (!String.IsNullOrEmpty(EvroRixDBFilePath))
                {
                    Project.Name = System.IO.Path.GetFileNameWithoutExtension(EvroRixDBFilePath);
                }

                Project.IsOpen = true;

                if (OnProjectChanged != null)
                {
                    OnProjectChanged(this, EventArgs.Empty);
                }
            }
            else
            {
                // The folder is recreated if it no longer exists, so the findings import has a
                // folder to read even when the archive held no findings.
                if (!System.IO.Directory.Exists(m_tempEvroRixFile.KBFolderPath))
                {
                    m_tempEvroRixFile.CreateKBFolder();
                }

                ExcuteImportFindings(m_tempEvroRixFile.KBFolderPath);

                if (!String.IsNullOrEmpty(EvroRixDBFilePath))
                {
                    Project.Name = System.IO.Path.GetFileNameWithoutExtension(EvroRixDBFilePath);
                }

                Project.IsOpen = true;

                if (OnProjectChanged != null)
                {
                    OnProjectChanged(this, EventArgs.Empty);
                }

                AddEquationForPreviousFindings();
            }

            PostOpenFileOperation();
        }

        /// <summary>
        /// Only sets up and shows the dialog. The import itself runs in the open dialog handler and
        /// finishes in the validation handler.
        /// </summary>
        public void ImportExcel(OpenFileDialogActionEnum actionEnum)
        {
            // if actionEnum == OpenFileDialogActionEnum.ReplaceDataSource, it's the same as importing excel.
            ApplicationSpace.EvroRixOpenFileDialog.Filter = "Microsoft Excel files (*.xls, *.xlsx)|*.xls*|All files (*.*)|*.*";
            ApplicationSpace.EvroRixOpenFileDialog.FilterIndex = 1;
            ApplicationSpace.EvroRixOpenFileDialog.RestoreDirectory = true;
            ApplicationSpace.EvroRixOpenFileDialog.OpenFileDialogActionEnum = actionEnum;
            ApplicationSpace.EvroRixOpenFileDialog.ShowDialog();
        }

        /// <summary>
        /// Tags the save dialog with the all-data or filtered-data export action. The save dialog
        /// handler writes the file, and the action set here is returned to Search there.
        /// </summary>
        public void ExportExcel(bool exportFilteredData)
        {
            try
            {
                Project.ProjectActionEnum = ProjectActionEnum.Export;
                ApplicationSpace.EvroRixSaveFileDialog.Filter = "Microsoft Excel File|*.xlsx";
                ApplicationSpace.EvroRixSaveFileDialog.Title = "Export To Excel File";
                ApplicationSpace.EvroRixSaveFileDialog.RestoreDirectory = true;
                ApplicationSpace.EvroRixSaveFileDialog.FileName = "Untitled";
                if (exportFilteredData)
                {
                    ApplicationSpace.EvroRixSaveFileDialog.SaveFileDialogActionEnum = SaveFileDialogActionEnum.ExportFilteredData;
                }
                else
                {
                    ApplicationSpace.EvroRixSaveFileDialog.SaveFileDialogActionEnum = SaveFileDialogActionEnum.ExportAllData;
                }
                ApplicationSpace.EvroRixSaveFileDialog.ShowDialog();
            }
            catch (Exception ex)
            {
                ApplicationSpace.EvroRixMessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// The scope is stored in ExportOptions so the save dialog handler can decide which
        /// findings to write once a file name is chosen.
        /// </summary>
        public void ExportFindings(GlobalDefinitions.ExportFindingsEnum FindingScope)
        {
            try
            {
                ApplicationSpace.Workspace.ExportOptions.ExportEnum = FindingScope;
                ApplicationSpace.EvroRixSaveFileDialog.Filter = "EvroRix Findings File|*.tpfnd";
                ApplicationSpace.EvroRixSaveFileDialog.Title = "Export EvroRix";
                ApplicationSpace.EvroRixSaveFileDialog.FileName = "Untitled";
                ApplicationSpace.EvroRixSaveFileDialog.SaveFileDialogActionEnum = SaveFileDialogActionEnum.ExportFindings;
                ApplicationSpace.EvroRixSaveFileDialog.RestoreDirectory = true;
                ApplicationSpace.EvroRixSaveFileDialog.ShowDialog();
            }
            catch (Exception ex)
            {
                ApplicationSpace.EvroRixMessageBox.Show(ex.Message, "Export Findings Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Writes either the filtered grid table or the full database table into a worksheet,
        /// through a converted copy so the source table is left untouched. With no source table, an
        /// empty "Cost Objects" table is written.
        /// </summary>
        private void SaveDataToExcelWorksheet(SpreadsheetGear.IRange range, bool exportFilteredData, bool forCalibration)
        {
            DataTable dtData = new DataTable();
            if (exportFilteredData)
            {
                dtData = m_dataGridDataTable;
            }
            else
            {
                dtData = m_evroRixDBDataTable;
            }

            DataTable newDataTable = new DataTable();
            if (dtData != null)
            {
                newDataTable = ChangeTemporalData(dtData);

                // Filtered exports drop Level. Full exports add it from the cost object tree,
                // starting at 0 on the root node, and move it to the first column.
                if (exportFilteredData)
                {
                    if (newDataTable.Columns.Contains("Level"))
                    {
                        newDataTable.Columns.Remove("Level");
                    }
                }
                else
                {
                    if (!newDataTable.Columns.Contains("Level"))
                    {
                        ApplicationSpace.Workspace.AddLevelColumn(newDataTable, Project.CostObjectIdTree.Nodes[0], 0);
                        newDataTable.Columns["Level"].SetOrdinal(0);
                    }
                }

                // For calibration, each row's Id is copied into a string RowTempId column before
                // Id itself is removed.
                if (forCalibration)
                {
                    newDataTable.Columns.Add("RowTempId", typeof(System.String));
                    foreach (DataRow item in newDataTable.Rows)
                    {
                        item["RowTempId"] = item["Id"];
                    }
                }

                // The primary key is cleared first because a DataTable refuses to remove a column
                // that belongs to a constraint.
                newDataTable.PrimaryKey = null;
                newDataTable.Columns.Remove("Id");
            }

            // convert the mangled column names with UNC info back to the format in the Excel file.
            foreach (DataColumn col in newDataTable.Columns)
            {
                col.ColumnName = GetAdjustedColumnNameWithUNCInfo(col.ColumnName, false);
            }

            newDataTable.TableName = "Cost Objects";

            DataTableToExcelWorksheet(newDataTable, range);
        }

        /// <summary>
        /// Follows the same steps as the worksheet writer but saves a standalone Excel file and
        /// never adds RowTempId.
        /// </summary>
        private void SaveDataToExcelFile(string excelFilePath, bool exportFilteredData)
        {
            DataTable dtData = new DataTable();
            if (exportFilteredData)
            {
                dtData = m_dataGridDataTable;
            }
            else
            {
                dtData = m_evroRixDBDataTable;
            }

            DataTable newDataTable = new DataTable();
            if (dtData != null)
            {
                newDataTable = ChangeTemporalData(dtData);

                if (exportFilteredData)
                {
                    if (newDataTable.Columns.Contains("Level"))
                    {
                        newDataTable.Columns.Remove("Level");
                    }
                }
                else
                {
                    if (!newDataTable.Columns.Contains("Level"))
                    {
                        ApplicationSpace.Workspace.AddLevelColumn(newDataTable, Project.CostObjectIdTree.Nodes[0], 0);
                        newDataTable.Columns["Level"].SetOrdinal(0);
                    }
                }

                newDataTable.PrimaryKey = null;
                newDataTable.Columns.Remove("Id");
            }

            // convert the mangled column names with UNC info back to the format in the Excel file.
            foreach (DataColumn col in newDataTable.Columns)
            {
                col.ColumnName = GetAdjustedColumnNameWithUNCInfo(col.ColumnName, false);

                // Calibrated-input headers are exported as attributes. For example,
                // "Mass(Number;;CalibratedInput)" becomes "Mass(Number;;Attribute)".
                if (col.ColumnName.EndsWith(";CalibratedInput)"))
                {
                    col.ColumnName = col.ColumnName.Replace(";CalibratedInput)", ";Attribute)");
                }
            }

            newDataTable.TableName = "Cost Objects";

            DataTableToExcelFile(newDataTable, excelFilePath);
        }

        /// <summary>
        /// Returns a copy of dt in which each temporal column holds text built from the project's
        /// cost object inputs instead of its plain total. A null table gives null, and a table
        /// without "Id" throws.
        /// </summary>
        public DataTable ChangeTemporalData(DataTable dt)
        {
            if (dt == null)
            {
                return null;
            }

            if (!dt.Columns.Contains("Id"))
            {
                throw new Exception("Missing Id Column!");
            }

            // Clone copies only the schema, including the primary key. That lets the temporal
            // columns switch to string before any row is imported.
            DataTable newDataTable = dt.Clone();

            foreach (string item in Project.MangledTemporalColumnNameList)
            {
                if (dt.Columns.Contains(item))
                {
                    newDataTable.Columns[item].DataType = typeof(string);
                }
            }

            foreach (DataRow dataRow in dt.Rows)
            {
                newDataTable.ImportRow(dataRow);
            }

            foreach (string item in Project.MangledTemporalColumnNameList)
            {
                if (dt.Columns.Contains(item))
                {
                    foreach (DataRow dataRow in newDataTable.Rows)
                    {
                        // Each non-empty temporal cell is looked up by its row Id among the
                        // project's cost objects. It is rewritten from the input whose name equals
                        // the column's unmangled name.
                        if (dataRow[item] != null && dataRow[item].ToString() != "")
                        {
                            Guid id = (Guid)dataRow["Id"];
                            CostObject costObject = (CostObject)Project.CostObjects[id];
                            string itemName = ApplicationSpace.Workspace.Project.GetUnMangledColumnName(item, false);

                            IDictionaryEnumerator iDictionaryEnumerator = costObject.Inputs.GetEnumerator();
                            while (iDictionaryEnumerator.MoveNext())
                            {
                                CostObjectInput inputItem = (CostObjectInput)iDictionaryEnumerator.Value;
                                if (inputItem.Name == itemName)
                                {
                                    dataRow[item] = inputItem.UserValue.GenerateTotalWithTemporalDataString(costObject, inputItem);
                                }
                            }
                        }
                    }
                }
            }

            return newDataTable;
        }

        /// <summary>
        /// Adds unit information to a column name in parentheses. For a currency:
        /// name(T;U,C,Y[,Lang];Kind), with C the country code and Y the base year. For a software
        /// size: name(T;U,Lang;Kind). For anything else: name(T;FullUnit;Kind). A null conversion
        /// returns the name unchanged.
        /// </summary>
        public string ContructColumnNameWithUNCInfo(string columnName, UnitConversion unc)
        {
            string expandedColumnName = columnName;

            if (unc == null)
            {
                return expandedColumnName;
            }

            if (DataTypes.IsCurrency(unc.ValueTypeShortName))
            {
                expandedColumnName = expandedColumnName + "(" + unc.ValueTypeShortName + ";" + unc.Unit;
                expandedColumnName = expandedColumnName + "," + unc.CountryCode + "," + unc.EconomicBaseYear.Year.ToString();
                // The language display name is added only when the type is also a software size
                // and the language id resolves.
                if (DataTypes.IsSoftwareSize(unc.ValueTypeShortName) && SoftwareLanguages.GetById(unc.SoftwareLanguageId) != null)
                {
                    expandedColumnName = expandedColumnName + "," + SoftwareLanguages.GetById(unc.SoftwareLanguageId).DisplayName;
                }

                expandedColumnName = expandedColumnName + ";" + unc.Kind.ToString() + ")";
            }
            else if (DataTypes.IsSoftwareSize(unc.ValueTypeShortName) && SoftwareLanguages.GetById(unc.SoftwareLanguageId) != null)
            {
                expandedColumnName = expandedColumnName + "(" + unc.ValueTypeShortName + ";" + unc.Unit;
                expandedColumnName = expandedColumnName + "," + SoftwareLanguages.GetById(unc.SoftwareLanguageId).DisplayName;
                expandedColumnName = expandedColumnName + ";" + unc.Kind.ToString() + ")";
            }
            else
            {
                expandedColumnName = expandedColumnName + "(" + unc.ValueTypeShortName + ";" + unc.FullUnit + ";" + unc.Kind.ToString() + ")";
            }

            return expandedColumnName;
        }

        /// <summary>
        /// Rebuilds a full header for a column the project knows, and returns the name unchanged
        /// otherwise. needMangledName keeps the name as it appears in the table; otherwise the
        /// unmangled name is used.
        /// </summary>
        public string GetAdjustedColumnNameWithUNCInfo(string adjustedColumnName, bool needMangledName)
        {
            ColumnInfo colInfo = ApplicationSpace.Workspace.Project.GetColumnInfoByColumnName(adjustedColumnName);
            if (colInfo != null)
            {
                string countryCode = "";
                if (ApplicationSpace.Workspace.DataTypes.IsCurrency(colInfo.UnitConversion.ValueTypeShortName))
                {
                    // For currencies, the country code is turned into its numeric CountryId,
                    // because AddUNCInfoToAdjustedColumnName expects an id and turns it back into
                    // a code.
                    countryCode = ApplicationSpace.Workspace.Countries.GetCountry(colInfo.UnitConversion.CountryCode).CountryId.ToString();
                }

                string mangledColumnName = "";
                if (needMangledName)
                {
                    mangledColumnName = string.Copy(adjustedColumnName);
                }
                else
                {
                    mangledColumnName = string.Copy(ApplicationSpace.Workspace.Project.GetUnMangledColumnName(adjustedColumnName, false));
                }

                // Calibrated columns are always written with the CalibratedInput kind, whatever
                // kind their conversion holds.
                if (colInfo.UnitConversion.CalibColumnInfo.Calibrated)
                {
                    ApplicationSpace.Workspace.AddUNCInfoToAdjustedColumnName(ref mangledColumnName, colInfo.UnitConversion.ValueTypeShortName,
                        colInfo.UnitConversion.Unit, countryCode, colInfo.UnitConversion.EconomicBaseYear, Kind.CalibratedInput);
                }
                else
                {
                    ApplicationSpace.Workspace.AddUNCInfoToAdjustedColumnName(ref mangledColumnName, colInfo.UnitConversion.ValueTypeShortName,
                        colInfo.UnitConversion.Unit, countryCode, colInfo.UnitConversion.EconomicBaseYear, colInfo.UnitConversion.Kind);
                }

                return mangledColumnName;
            }

            return adjustedColumnName;
        }

        /// <summary>
        /// Appends "(type;units[,country[,year]];Kind)" to the name. For example, "Mass" with type
        /// "Number" becomes "Mass(Number;;Input)", and a currency with year MinValue becomes
        /// "Cost(T;U,CC;Input)". An empty name is left unchanged.
        /// </summary>
        public void AddUNCInfoToAdjustedColumnName(ref string adjustedColumnName, string dataType, string units, string countryId, DateTime eby, Kind kind)
        {
            if (string.IsNullOrEmpty(adjustedColumnName))
            {
                return;
            }

            adjustedColumnName = adjustedColumnName + "(" + dataType;

            // Units are written only for non-"Number" types with a non-empty unit. Otherwise an
            // empty unit slot is kept, so the header still has three parts.
            if (units.Length > 0 && dataType != "Number")
            {
                adjustedColumnName = adjustedColumnName + ";" + units;

                if (ApplicationSpace.Workspace.DataTypes.IsCurrency(dataType))
                {
                    // countryId must be numeric text, because it goes through Convert.ToInt32
                    // before the country lookup.
                    string countryCode = ApplicationSpace.Workspace.Countries.GetCountry(Convert.ToInt32(countryId)).CountryCode;
                    adjustedColumnName = adjustedColumnName + "," + countryCode;

                    if (eby != DateTime.MinValue)
                    {
                        adjustedColumnName = adjustedColumnName + "," + eby.Year.ToString();
                    }
                }
            }
            else
            {
                adjustedColumnName = adjustedColumnName + ";";
            }

            adjustedColumnName = adjustedColumnName + ";" + kind.ToString();

            adjustedColumnName = adjustedColumnName + ")";
        }

        /// <summary>
        /// Records the parsed column info under the lowercase name in the project's temp dictionary
        /// for its kind. The first header seen for a name wins. Blank and reserved names are
        /// skipped, and kinds other than Input, Metric and Attribute are not recorded.
        /// </summary>
        public void UpdateProjectTempDictionaries(string columnName)
        {
            if (string.IsNullOrWhiteSpace(columnName))
            {
                return;
            }

            if (ApplicationSpace.ImportEngine.IsReservedColumnName(columnName))
            {
                return;
            }

            ColumnInfo columnInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(columnName);
            string nameLowerCase = columnInfo.Name.ToLower();

            if (columnInfo.UnitConversion.Kind == Kind.Input)
            {
                if (!ApplicationSpace.Workspace.Project.TempInputLongNameLowerCaseColInfos.ContainsKey(nameLowerCase))
                {
                    ApplicationSpace.Workspace.Project.TempInputLongNameLowerCaseColInfos.Add(nameLowerCase, columnInfo);
                }
            }
            else if (columnInfo.UnitConversion.Kind == Kind.Metric)
            {
                if (!ApplicationSpace.Workspace.Project.TempOutputLongNameLowerCaseColInfos.ContainsKey(nameLowerCase))
                {
                    ApplicationSpace.Workspace.Project.TempOutputLongNameLowerCaseColInfos.Add(nameLowerCase, columnInfo);
                }
            }
            else if (columnInfo.UnitConversion.Kind == Kind.Attribute)
            {
                if (!ApplicationSpace.Workspace.Project.TempAttributeLongNameLowerCaseColInfos.ContainsKey(nameLowerCase))
                {
                    ApplicationSpace.Workspace.Project.TempAttributeLongNameLowerCaseColInfos.Add(nameLowerCase, columnInfo);
                }
            }
        }

        /// <summary>
        /// Returns the parsed name, a mangled name that avoids clashes with both the temp and main
        /// dictionaries, and the header "mangled(type;fullUnit;Kind)". Reserved names return null.
        /// </summary>
        public Tuple<string, string, string> GetMangledTuple(string columnName)
        {
            if (ApplicationSpace.ImportEngine.IsReservedColumnName(columnName))
            {
                return null;
            }

            ColumnInfo columnInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(columnName);
            string mangledLongName = ApplicationSpace.Workspace.Project.GetMangledColumnName(columnInfo.Name, columnInfo.UnitConversion.Kind, ApplicationSpace.Workspace.Project.TempInputLongNameLowerCaseColInfos, ApplicationSpace.Workspace.Project.TempOutputLongNameLowerCaseColInfos, ApplicationSpace.Workspace.Project.TempAttributeLongNameLowerCaseColInfos, ApplicationSpace.Workspace.Project.InputLongNameLowerCaseColInfos, ApplicationSpace.Workspace.Project.OutputLongNameLowerCaseColInfos, ApplicationSpace.Workspace.Project.AttributeLongNameLowerCaseColInfos);
            string adjustedColumnName = mangledLongName + "(" + columnInfo.UnitConversion.ValueTypeShortName + ";" + columnInfo.UnitConversion.FullUnit + ";" + columnInfo.UnitConversion.Kind.ToString() + ")";

            return (new Tuple<string, string, string>(columnInfo.Name, mangledLongName, adjustedColumnName));
        }

        /// <summary>
        /// The content is copied, and snapshots of the current distribution and cost object tables
        /// are attached to the copy so later changes to the views do not alter it. OnAddFinding
        /// fires before the copy is stored, and OnFindingAdded fires after.
        /// </summary>
        public void AddFindingContent(Finding newFinding, FindingContent newFindingContent, int fcIndex = 0)
        {
            string backupFilePath = "";
            try
            {
                m_findingContent = newFindingContent.Copy();
                m_findingContent.DistributionDataTable = (m_distributionDataTable == null ? null : m_distributionDataTable.Copy());
                m_findingContent.CostObjectDataTable = (m_costObjectDataTable == null ? null : m_costObjectDataTable.Copy());

                if (OnAddFinding != null)
                {
                    OnAddFinding(this, EventArgs.Empty);
                }

                AddProjectFindingContent(newFinding, m_findingContent, fcIndex);

                if (OnFindingAdded != null)
                {
                    OnFindingAdded(this, EventArgs.Empty);
                }
            }
            catch (Exception addFindingException)
            {
                ApplicationSpace.EvroRixMessageBox.Show(addFindingException.Message);
            }
            finally
            {
                if (System.IO.File.Exists(backupFilePath))
                {
                    System.IO.File.Delete(backupFilePath);
                }
                // The temp folder is deleted whether or not adding succeeded.
                m_tempEvroRixFile.DeleteTempFolder();
            }
        }

        /// <summary>
        /// Stores the content together with the current filter conditions and grid table. It then
        /// marks the project dirty and raises OnProjectChanged. A null finding or content does
        /// nothing.
        /// </summary>
        public void AddProjectFindingContent(Finding finding, FindingContent projectFindingContent, int fcIndex)
        {
            if (finding == null || projectFindingContent == null)
            {
                return;
            }

            m_projectFindings.AddFindingContent(finding, projectFindingContent, fcIndex, m_treeViewFilterConditions, m_dataGridDataTable);

            Project.IsDirty = true;

            if (OnProjectChanged != null)
            {
                OnProjectChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Returns null when the name is empty or the file does not exist. Otherwise it returns a
        /// buffer sized to the file length, filled by a single Read.
        /// </summary>
        private byte[] GetBinaryData(string fileName)
        {
            byte[] binaryData = null;

            if (string.IsNullOrEmpty(fileName) || !System.IO.File.Exists(fileName))
            {
                return binaryData;
            }

            binaryData = new byte[0];

            System.IO.FileStream fileStream = new System.IO.FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read);
            binaryData = new byte[fileStream.Length];
            fileStream.Read(binaryData, 0, (int)binaryData.Length);
            fileStream.Close();

            return binaryData;
        }

        /// <summary>
        /// Writes the findings as Excel files into the temp folder and zips that folder to the
        /// given name. Errors are shown, not thrown.
        /// </summary>
        public void ExportFindings(Findings findings, string tempFindingFileName, bool forCalibrationRun)
        {
            try
            {
                m_tempEvroRixFile.CreateKBFolder();

                findings.ToExcelFiles(m_tempEvroRixFile.KBFolderPath, forCalibrationRun);
                m_tempEvroRixFile.ZipKBFile(tempFindingFileName);
            }
            catch (Exception addFindingException)
            {
                ApplicationSpace.EvroRixMessageBox.Show(addFindingException.Message);
            }
            finally
            {
                // Don't delete the folder if the purpose is to create findings for calibration run.
                if (!forCalibrationRun)
                {
                    m_tempEvroRixFile.DeleteTempFolder();
                }
            }
        }

        /// <summary>
        /// On return, tempFindingFileName holds the full path inside the temp folder, because the
        /// folder path is prefixed to the name passed in.
        /// </summary>
        public void ExportTempFindings(Findings findings, ref string tempFindingFileName)
        {
            try
            {
                m_tempEvroRixFile.CreateKBFolder();
                string tempExcelFilePath = m_tempEvroRixFile.KBFolderPath + "findings.xlsx";
                findings.ToExcelFiles(tempExcelFilePath, false);
                tempFindingFileName = m_tempEvroRixFile.KBFolderPath + tempFindingFileName;
                m_tempEvroRixFile.ZipKBFile(tempFindingFileName);
            }
            catch (Exception ex)
            {
                ApplicationSpace.EvroRixMessageBox.Show(ex.Message);
            }
            finally
            {
                m_tempEvroRixFile.DeleteTempFolder();
            }
        }

        /// <summary>
        /// Writes one binary column of the current record to a file. An existing file is deleted
        /// first, null data leaves no file, and a partly written file is deleted when an error
        /// occurs.
        /// </summary>
        private void BinaryColumnToFile(TPDotNetDll.Database.RecordReader reader, string columnName, string fileName)
        {
            try
            {
                if (reader == null || string.IsNullOrEmpty(fileName))
                {
                    return;
                }

                if (System.IO.File.Exists(fileName))
                {
                    System.IO.File.Delete(fileName);
                }

                byte[] fileData = reader.ReadByteArray(columnName);
                if (fileData == null)
                {
                    return;
                }

                System.IO.FileStream fileStream = new System.IO.FileStream(fileName, System.IO.FileMode.Create, System.IO.FileAccess.Write);
                fileStream.Write(fileData, 0, fileData.Length);
                fileStream.Close();
            }
            catch (Exception ex)
            {
                ApplicationSpace.EvroRixMessageBox.Show(ex.Message);
                if (System.IO.File.Exists(fileName))
                {
                    System.IO.File.Delete(fileName);
                }
            }
        }

        /// <summary>
        /// Removes the whole finding and marks the project dirty. If the current content belongs to
        /// it, matched by content name, the content is reset and the search runs again before
        /// OnFindingDeleted is raised.
        /// </summary>
        public void DeleteFinding(Finding findingToDelete)
        {
            try
            {
                if (findingToDelete == null)
                {
                    return;
                }

                m_projectFindings.RemoveFinding(findingToDelete);

                Project.IsDirty = true;

                if (OnProjectChanged != null)
                {
                    OnProjectChanged(this, EventArgs.Empty);
                }

                if (m_findingContent != null && findingToDelete.FindingContents.Contains(m_findingContent.Name))
                {
                    m_findingContent.SetDefault();

                    ApplicationSpace.SearchUserControl.DoSearch();
                }

                if (OnFindingDeleted != null)
                {
                    OnFindingDeleted(this, EventArgs.Empty);
                }
            }
            catch (Exception delFindingException)
            {
                ApplicationSpace.EvroRixMessageBox.Show(delFindingException.Message);
            }
        }

        /// <summary>
        /// Removes one content without events or dirty marking; callers add those. A finding left
        /// with no contents is removed. A finding still marked invalid has its validation cleared
        /// once all of its remaining contents are valid.
        /// </summary>
        public void DeleteFindingContentCore(FindingContent findingContentToDelete)
        {
            if (findingContentToDelete == null)
            {
                return;
            }

            m_projectFindings.RemoveFindingContent(findingContentToDelete, true);

            Finding finding = m_projectFindings.GetFinding(findingContentToDelete.FindingId);
            if (finding != null)
            {
                if (finding.FindingContents.Count == 0)
                {
                    m_projectFindings.RemoveFinding(finding);
                }
                else if (!finding.UpdateValidation.IsValid())
                {
                    bool allValid = true;
                    foreach (DictionaryEntry de in finding.FindingContents)
                    {
                        FindingContent fc = (FindingContent)de.Value;
                        if (!fc.UpdateValidation.IsValid())
                        {
                            allValid = false;
                            break;
                        }
                    }

                    if (allValid)
                    {
                        finding.UpdateValidation.Clear();
                    }
                }
            }
        }

        /// <summary>
        /// Wraps the core removal with the dirty flag, OnProjectChanged, a reset and new search
        /// when the removed content is the current one, and OnFindingContentDeleted.
        /// </summary>
        public void DeleteFindingContent(FindingContent findingContentToDelete)
        {
            try
            {
                DeleteFindingContentCore(findingContentToDelete);

                Project.IsDirty = true;

                if (OnProjectChanged != null)
                {
                    OnProjectChanged(this, EventArgs.Empty);
                }

                if (m_findingContent != null && m_findingContent.Id == findingContentToDelete.Id)
                {
                    m_findingContent.SetDefault();

                    ApplicationSpace.SearchUserControl.DoSearch();
                }

                if (OnFindingContentDeleted != null)
                {
                    OnFindingContentDeleted(this, EventArgs.Empty);
                }
            }
            catch (Exception delFindingException)
            {
                ApplicationSpace.EvroRixMessageBox.Show(delFindingException.Message);
            }
        }

        /// <summary>
        /// Applies the same per-content rules as DeleteFindingContentCore to each item, then marks
        /// the project dirty and raises each event once for the whole batch. An empty list still
        /// marks the project dirty and raises the events, and a null list does nothing.
        /// </summary>
        public void DeleteFindingContents(List<FindingContent> findingContentToDeleteList)
        {
            try
            {
                if (findingContentToDeleteList == null)
                {
                    return;
                }

                foreach (FindingContent findingContentToDelete in findingContentToDeleteList)
                {
                    m_projectFindings.RemoveFindingContent(findingContentToDelete, true);

                    Finding finding = m_projectFindings.GetFinding(findingContentToDelete.FindingId);
                    if (finding != null)
                    {
                        if (finding.FindingContents.Count == 0)
                        {
                            m_projectFindings.RemoveFinding(finding);
                        }
                        else if (!finding.UpdateValidation.IsValid())
                        {
                            bool allValid = true;
                            foreach (DictionaryEntry de in finding.FindingContents)
                            {
                                FindingContent fc = (FindingContent)de.Value;
                                if (!fc.UpdateValidation.IsValid())
                                {
                                    allValid = false;
                                    break;
                                }
                            }

                            if (allValid)
                            {
                                finding.UpdateValidation.Clear();
                            }
                        }
                    }
                }

                Project.IsDirty = true;

                if (OnProjectChanged != null)
                {
                    OnProjectChanged(this, EventArgs.Empty);
                }

                if (m_findingContent != null && findingContentToDeleteList.FirstOrDefault(x => x.Id == m_findingContent.Id) != null)
                {
                    m_findingContent.SetDefault();

                    ApplicationSpace.SearchUserControl.DoSearch();
                }

                if (OnFindingContentDeleted != null)
                {
                    OnFindingContentDeleted(this, EventArgs.Empty);
                }
            }
            catch (Exception delFindingException)
            {
                ApplicationSpace.EvroRixMessageBox.Show(delFindingException.Message);
            }
        }

        public void UpdateCalibratedFindings()
        {

        }

        /// <summary>
        /// The current content becomes a copy of the edited content, while the edited instance
        /// itself is what the project findings store.
        /// </summary>
        public void EditFinding(Finding finding, FindingContent editFindingContent)
        {
            try
            {
                if (editFindingContent != null)
                {
                    m_findingContent = editFindingContent.Copy();
                }

                ApplicationSpace.Workspace.ProjectFindings.SetFindingContent(finding, editFindingContent);

                Project.IsDirty = true;

                if (OnProjectChanged != null)
                {
                    OnProjectChanged(this, EventArgs.Empty);
                }

                if (OnFindingEdited != null)
                {
                    OnFindingEdited(this, EventArgs.Empty);
                }
            }
            catch (Exception editFindingException)
            {
                ApplicationSpace.EvroRixMessageBox.Show(editFindingException.Message);
            }
            finally
            {
                m_tempEvroRixFile.DeleteTempFolder();
            }
        }

        public void UpdateMenuStates()
        {
            if (OnUpdateMenuStates != null)
            {
                OnUpdateMenuStates(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Loads the current content's finding into the views. The content and its finding must
        /// exist. MessageEnum is PushFinding while the setters raise their events, then goes back
        /// to BroadCastMessage.
        /// </summary>
        public void PushFindingToControls()
        {
            m_lastPushedFindingContent = m_findingContent.Copy();

            ApplicationSpace.Workspace.Project.MessageEnum = MessageEnum.PushFinding;

            Finding finding = GetFinding(m_findingContent.FindingId);
            // The filter conditions are set first because the property table is built from them
            // and from the grid table. Assigning them also marks the project dirty.
            TreeViewFilterConditions = finding.FilterConditions.Copy();
            TreeViewCategoryDataTable = new DataTable();
            // The grid gets a copy of the finding's stored table with unit information removed
            // from the column headers.
            DataGridDataTable = ApplicationSpace.Workspace.CopyDataTableAndRemoveUNCInfoFromColumnName(finding.DataGridDataTable);
            TreeViewPropertyDataTable = LinqQuery.GeneratePropertyDataTable(DataGridDataTable, TreeViewFilterConditions);

            // In MainData mode queries run on the finding's grid table. Otherwise they run on the
            // full database table.
            if (m_project.MainDataSourceEnum == MainDataSourceEnum.MainData)
            {
                EvroRixQueryDataTable = DataGridDataTable;
            }
            else
            {
                EvroRixQueryDataTable = EvroRixDBDataTable;
            }

            // Copies are pushed so that edits in the controls do not change the tables stored in
            // the content.
            DistributionDataTable = (m_findingContent.DistributionDataTable == null ? null : m_findingContent.DistributionDataTable.Copy());
            CostObjectDataTable = (m_findingContent.CostObjectDataTable == null ? null : m_findingContent.CostObjectDataTable.Copy());

            // The handler type takes EventArgs, but it receives a MyEventArgs carrying the pushed
            // content, which listeners can cast to.
            if (OnPushFindingToControls != null)
            {
                MyDataStruct myData = new MyDataStruct();
                myData.FindingContent = m_findingContent;
                var eventArgs = new MyEventArgs(myData);
                OnPushFindingToControls(this, eventArgs);
            }

            ApplicationSpace.Workspace.Project.MessageEnum = MessageEnum.BroadCastMessage;
        }

        /// <summary>
        /// Loads findings from an unzipped folder. With a version file, Excel files are tried first
        /// and XML is used if that fails; without one, only XML is read. The result is added to the
        /// project findings.
        /// </summary>
        private void ExcuteImportFindings(string folderPath)
        {
            Findings findingsFromZipFile = new Findings();

            if (GlobalDefinitions.HasVersionFile(folderPath))
            {
                if (!findingsFromZipFile.FromExcelFiles(folderPath))
                {
                    findingsFromZipFile.FromXMLFile(folderPath);
                }
            }
            else
            {
                findingsFromZipFile.FromXMLFile(folderPath);
            }

            m_projectFindings.AddFindings(findingsFromZipFile);

            if (OnFindingAdded != null)
            {
                OnFindingAdded(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Gives older input findings from curve fit or multi-curve fit that have no dependent
        /// variable a fresh equation. Listeners of OnAddFindingEquation create a new finding for
        /// each; its equation is copied back into the old finding, and the created findings are
        /// removed again.
        /// </summary>
        private void AddEquationForPreviousFindings()
        {
            FilterConditions oldTreeViewFilterConditions = TreeViewFilterConditions.Copy();
            // The filter conditions and the trendline display flags are copied first. The filter
            // is restored at the end, and the flags are handed to OnPostAddFindingEquation.
            Dictionary<Trendline.TrendLineType, bool> trendlineShowDict = new Dictionary<Trendline.TrendLineType, bool>(ApplicationSpace.ApplicationOptions.TrendlineShowDict);
            List<Finding> previousFindings = new List<Finding>();
            Dictionary<Guid, Guid> findingDict = new Dictionary<Guid, Guid>();

            foreach (Finding finding in m_projectFindings)
            {
                if (finding.Type != FindingType.InputFinding)
                {
                    continue;
                }

                if (finding.SelectedFindingContent.Equation.Dependent != "")
                {
                    continue;
                }

                if ((finding.SelectedFindingContent.Method == FindingMethodDict[FindingMethodEnum.CurveFit] ||
                    finding.SelectedFindingContent.Method == FindingMethodDict[FindingMethodEnum.MultiCurveFit]))
                {
                    previousFindings.Add(finding);
                }
            }

            foreach (Finding finding in previousFindings)
            {
                if (OnAddFindingEquation != null)
                {
                    // After each event, the id of the finding that FindingContent then points to
                    // is paired with the old finding's id. With no listener attached, no pairs are
                    // made and nothing is copied.
                    Guid previousFindingId = finding.Id;

                    MyDataStruct myData = new MyDataStruct();
                    myData.FindingContent = finding.SelectedFindingContent;
                    var eventArgs = new MyEventArgs(myData);
                    OnAddFindingEquation(this, eventArgs);

                    findingDict.Add(previousFindingId, ApplicationSpace.Workspace.FindingContent.FindingId);
                }
            }

            // Copy created finding to previous findings
            foreach (KeyValuePair<Guid, Guid> kvPair in findingDict)
            {
                Finding createdFinding = m_projectFindings.GetFinding(kvPair.Value);
                Finding previousFinding = m_projectFindings.GetFinding(kvPair.Key);

                // From an input finding the whole selected equation is copied. From other
                // findings, the content with the old finding's column name supplies it, and the
                // copy is skipped when no such content exists.
                if (createdFinding.Type == FindingType.InputFinding)
                {
                    previousFinding.SelectedFindingContent.Equation = createdFinding.SelectedFindingContent.Equation.Copy();
                }
                else
                {
                    FindingContent updatedFindingContent = createdFinding.GetFindingContent(previousFinding.SelectedFindingContent.ColumnName);
                    if (updatedFindingContent != null)
                    {
                        previousFinding.SelectedFindingContent.Equation = updatedFindingContent.Equation.Copy();
                    }
                }

                // The current content is cleared when it points at a created finding that is about
                // to be removed.
                if (m_findingContent != null && m_findingContent.FindingId == createdFinding.Id)
                {
                    m_findingContent = null;
                }
            }

            // Remove created findings 
            foreach (KeyValuePair<Guid, Guid> kvPair in findingDict)
            {
                Finding createdFinding = m_projectFindings.GetFinding(kvPair.Value);

                if (createdFinding != null)
                {
                    m_projectFindings.Remove(createdFinding);
                }
            }

            if (OnFindingAdded != null)
            {
                OnFindingAdded(this, EventArgs.Empty);
            }

            TreeViewFilterConditions = oldTreeViewFilterConditions.Copy();

            if (OnOpenClicked != null)
            {
                OnOpenClicked(this, EventArgs.Empty);
            }

            if (OnPostAddFindingEquation != null)
            {
                MyDataStruct myData = new MyDataStruct();
                myData.TrendlineShowDict = trendlineShowDict;
                var eventArgs = new MyEventArgs(myData);
                OnPostAddFindingEquation(this, eventArgs);
            }

            ApplicationSpace.MainDataGridUserControl.GetDataGridView().ClearSelection();

            // In the Full state the column selection is cleared and broadcast, so no column stays
            // selected after opening.
            if (ApplicationSpace.ApplicationState == ApplicationState.Full)
            {
                ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName = "";
                ApplicationSpace.Workspace.RibbonBarHomeTabOptions.PreviousSelectedColumnName = "";
                ApplicationSpace.Workspace.RibbonBarHomeTabOptions = ApplicationSpace.Workspace.RibbonBarHomeTabOptions;
            }

            ApplicationSpace.MainForm.SelectPage("Findings");
        }

        /// <summary>
        /// The button's Checked state is toggled here in code; a checked button means the column is
        /// shown. The hidden list is updated to match and the options are reassigned to broadcast
        /// the change.
        /// </summary>
        private void columnVisibiltyCheckBox_Click(object sender, EventArgs e)
        {
            ToolStripButton item = (ToolStripButton)sender;
            if (item.Checked == true)
            {
                item.Checked = false;
                ApplicationSpace.Workspace.RibbonBarHomeTabOptions.HiddenColumnList.Add(item.Text);
            }
            else
            {
                item.Checked = true;
                ApplicationSpace.Workspace.RibbonBarHomeTabOptions.HiddenColumnList.Remove(item.Text);
            }

            ApplicationSpace.Workspace.RibbonBarHomeTabOptions = ApplicationSpace.Workspace.RibbonBarHomeTabOptions;
        }

        /// <summary>
        /// Rebuilds the menu with one button per column visible under the current view option.
        /// Buttons are checked unless their column is in the hidden list. A null menu does nothing.
        /// </summary>
        public void RefillColumnVisibilityMenuContextCollection(ContextMenuStrip contextMenuStripColumnShow)
        {
            if (contextMenuStripColumnShow == null)
            {
                return;
            }

            contextMenuStripColumnShow.Items.Clear();
            List<string> columnList = GlobalDefinitions.GetColumnListBasedOnViewOption(ApplicationSpace.Workspace.DataGridDataTable, ApplicationSpace.Workspace.RibbonBarHomeTabOptions.DataGridViewOption);
            ToolStripButton[] columnVisibilityMenuArray = new ToolStripButton[columnList.Count];
            int i = 0;
            foreach (string columnName in columnList)
            {
                ToolStripButton menuButton = new ToolStripButton(columnName);
                if (!ApplicationSpace.Workspace.RibbonBarHomeTabOptions.HiddenColumnList.Contains(menuButton.Text))
                {
                    menuButton.Checked = true;
                }
                menuButton.Click += new EventHandler(this.columnVisibiltyCheckBox_Click);
                columnVisibilityMenuArray[i] = menuButton;
                i++;
            }

            contextMenuStripColumnShow.Items.AddRange(columnVisibilityMenuArray);
            SetColumnShowMaxSize(contextMenuStripColumnShow);
        }

        /// <summary>
        /// The menu first takes its previous maximum as its size, then gets a new maximum of 20% of
        /// the main form's width and 80% of its height. For example, a 1000x800 form gives a
        /// 200x640 maximum.
        /// </summary>
        public void SetColumnShowMaxSize(ContextMenuStrip contextMenuStripColumnShow)
        {
            contextMenuStripColumnShow.Width = contextMenuStripColumnShow.MaximumSize.Width;
            contextMenuStripColumnShow.Height = contextMenuStripColumnShow.MaximumSize.Height;

            int ctxmwWidthMax = (int)(ApplicationSpace.MainForm.Width * 0.20);
            int ctxmwHeightMax = (int)(ApplicationSpace.MainForm.Height * 0.80);
            Size ctxmSize = new Size(ctxmwWidthMax, ctxmwHeightMax);
            contextMenuStripColumnShow.MaximumSize = ctxmSize;
        }

        /// <summary>
        /// Pasting with no project open creates an untitled project to receive the data.
        /// </summary>
        public void PasteFromClipboard()
        {
            if (!m_project.IsOpen)
            {
                NewProject();
            }

            ClipboardEngine clipboardEngine = new ClipboardEngine();
            clipboardEngine.Paste();
        }

        public void CopyToClipboard()
        {
            ClipboardEngine.Copy();
        }

        /// <summary>
        /// Returns the name mangled against both the temp and main column-info dictionaries, so it
        /// does not clash with existing names of other kinds.
        /// </summary>
        public string AdjustColumnNameForConfliction(string name, Kind kind)
        {
            return ApplicationSpace.Workspace.Project.GetMangledColumnName(name, kind, ApplicationSpace.Workspace.Project.TempInputLongNameLowerCaseColInfos, ApplicationSpace.Workspace.Project.TempOutputLongNameLowerCaseColInfos, ApplicationSpace.Workspace.Project.TempAttributeLongNameLowerCaseColInfos, ApplicationSpace.Workspace.Project.InputLongNameLowerCaseColInfos, ApplicationSpace.Workspace.Project.OutputLongNameLowerCaseColInfos, ApplicationSpace.Workspace.Project.AttributeLongNameLowerCaseColInfos);
        }

        /// <summary>
        /// Converts the item named nonManagledName in every cost object from the source kind to the
        /// target kind. Each name dictionary is moved along with it, where the first entry wins.
        /// Input and CalibratedInput count as one source kind, and any target that is not
        /// recognised becomes an attribute.
        /// </summary>
        public void UpdateKindInCostObjects(OrderedDictionary costObjects, string nonManagledName, ColumnInfo srcColInfo, ColumnInfo dstnColInfo)
        {
            IDictionaryEnumerator iEnum = costObjects.GetEnumerator();
            string lastDeletedAttributeName = "";
            while (iEnum.MoveNext())
            {
                CostObject co = (CostObject)iEnum.Value;
                if (srcColInfo.UnitConversion.Kind == Kind.Input || srcColInfo.UnitConversion.Kind == Kind.CalibratedInput)
                {
                    IDictionaryEnumerator iCoiEnum = co.Inputs.GetEnumerator();
                    while (iCoiEnum.MoveNext())
                    {
                        CostObjectInput costObjectInput = (CostObjectInput)iCoiEnum.Value;
                        if (costObjectInput.Name == nonManagledName)
                        {
                            m_project.InputLongNameLowerCaseColInfos.Remove(costObjectInput.Name.ToLower());

                            // An input becomes an output when the target is Metric. Otherwise it
                            // becomes an attribute, and the shared definition is added the first
                            // time it is seen.
                            if (dstnColInfo.UnitConversion.Kind == Kind.Metric)
                            {
                                CostObjectOutput newOutput = this.CreateOutputFromInput(costObjectInput);
                                co.Inputs.Delete(costObjectInput);
                                co.Outputs.Add(newOutput.ShortName, newOutput);

                                if (!m_project.OutputLongNameLowerCaseColInfos.ContainsKey(newOutput.Name.ToLower()))
                                {
                                    m_project.OutputLongNameLowerCaseColInfos.Add(newOutput.Name.ToLower(), dstnColInfo);
                                }
                            }
                            else
                            {
                                CostObjectAttribute newAttr = new CostObjectAttribute();
                                AttributeDefinition newDef = new AttributeDefinition();
                                this.CreateAttributeAndDefFromInput(costObjectInput, newAttr, newDef);
                                co.Inputs.Delete(costObjectInput);

                                if (!m_project.AttributeDefinitions.Contains(newDef.InternalName))
                                {
                                    m_project.AttributeDefinitions.Add(newDef.InternalName, newDef);
                                }
                                co.Attributes.Add(newAttr.InternalName, newAttr);

                                if (!m_project.AttributeLongNameLowerCaseColInfos.ContainsKey(newDef.Name.ToLower()))
                                {
                                    m_project.AttributeLongNameLowerCaseColInfos.Add(newDef.Name.ToLower(), dstnColInfo);
                                }
                            }
                            // Only the first matching item per cost object is converted before the
                            // loop moves to the next cost object.
                            break;
                        }
                    }
                }
                else if (srcColInfo.UnitConversion.Kind == Kind.Metric)
                {
                    IDictionaryEnumerator iCooEnum = co.Outputs.GetEnumerator();
                    while (iCooEnum.MoveNext())
                    {
                        CostObjectOutput costObjectOutput = (CostObjectOutput)iCooEnum.Value;
                        if (costObjectOutput.Name == nonManagledName)
                        {
                            m_project.OutputLongNameLowerCaseColInfos.Remove(costObjectOutput.Name.ToLower());

                            if (dstnColInfo.UnitConversion.Kind == Kind.Input || dstnColInfo.UnitConversion.Kind == Kind.CalibratedInput)
                            {
                                CostObjectInput newInput = this.CreateInputFromOutput(costObjectOutput, co);
                                co.Outputs.Delete(costObjectOutput);
                                co.Inputs.Add(newInput.ShortName, newInput);

                                if (!m_project.InputLongNameLowerCaseColInfos.ContainsKey(newInput.Name.ToLower()))
                                {
                                    m_project.InputLongNameLowerCaseColInfos.Add(newInput.Name.ToLower(), dstnColInfo);
                                }
                            }
                            else
                            {
                                CostObjectAttribute newAttr = new CostObjectAttribute();
                                AttributeDefinition newDef = new AttributeDefinition();
                                this.CreateAttributeAndDefFromOutput(costObjectOutput, newAttr, newDef);
                                co.Outputs.Delete(costObjectOutput);

                                if (!m_project.AttributeDefinitions.Contains(newDef.InternalName))
                                {
                                    m_project.AttributeDefinitions.Add(newDef.InternalName, newDef);
                                }
                                co.Attributes.Add(newAttr.InternalName, newAttr);

                                if (!m_project.AttributeLongNameLowerCaseColInfos.ContainsKey(newDef.Name.ToLower()))
                                {
                                    m_project.AttributeLongNameLowerCaseColInfos.Add(newDef.Name.ToLower(), dstnColInfo);
                                }
                            }
                            break;
                        }
                    }
                }
                else
                {
                    IDictionaryEnumerator iCoaEnum = co.Attributes.GetEnumerator();
                    while (iCoaEnum.MoveNext())
                    {
                        CostObjectAttribute costObjectAttribute = (CostObjectAttribute)iCoaEnum.Value;
                        AttributeDefinition attDef = (AttributeDefinition)ApplicationSpace.Workspace.Project.AttributeDefinitions[costObjectAttribute.InternalName];
                        if (attDef.Name == nonManagledName)
                        {
                            m_project.AttributeLongNameLowerCaseColInfos.Remove(attDef.Name.ToLower());

                            if (dstnColInfo.UnitConversion.Kind == Kind.Input || dstnColInfo.UnitConversion.Kind == Kind.CalibratedInput)
                            {
                                CostObjectInput newInput = this.CreateInputFromAttributeAndDef(costObjectAttribute, attDef, co);
                                // The definition's internal name is remembered so that, after all
                                // cost objects are converted, it can be removed from the project's
                                // attribute definitions.
                                lastDeletedAttributeName = costObjectAttribute.InternalName;
                                co.Attributes.Delete(costObjectAttribute);
                                co.Inputs.Add(newInput.ShortName, newInput);

                                if (!m_project.InputLongNameLowerCaseColInfos.ContainsKey(newInput.Name.ToLower()))
                                {
                                    m_project.InputLongNameLowerCaseColInfos.Add(newInput.Name.ToLower(), dstnColInfo);
                                }
                            }
                            else
                            {
                                CostObjectOutput newOutput = this.CreateOutputFromAttributeAndDef(costObjectAttribute, attDef);
                                lastDeletedAttributeName = costObjectAttribute.InternalName;
                                co.Attributes.Delete(costObjectAttribute);
                                co.Outputs.Add(newOutput.ShortName, newOutput);

                                if (!m_project.OutputLongNameLowerCaseColInfos.ContainsKey(newOutput.Name.ToLower()))
                                {
                                    m_project.OutputLongNameLowerCaseColInfos.Add(newOutput.Name.ToLower(), dstnColInfo);
                                }
                            }
                            break;
                        }
                    }
                }
            }

            m_project.AttributeDefinitions.Remove(lastDeletedAttributeName);
        }

        /// <summary>
        /// Replaces the stored column info for both the mangled name and the unmangled name with
        /// copies of colInfo. An entry that is not already present throws instead of being added.
        /// An empty unmangled name or null info does nothing.
        /// </summary>
        public void UpdateNameToUNCDictInProject(string mangledName, string nonMangledName, ColumnInfo colInfo)
        {
            if (string.IsNullOrEmpty(nonMangledName) || colInfo == null)
            {
                return;
            }

            if (m_project.MangledColumnNameColInfos.ContainsKey(mangledName.ToLower()))
            {
                m_project.MangledColumnNameColInfos[mangledName.ToLower()] = colInfo.Copy();
            }
            else
            {
                throw new Exception("Can not find unit conversion!!!");
            }

            string nonMangledNameLowerCase = nonMangledName.ToLower();
            if (colInfo.UnitConversion.Kind == Kind.Input || colInfo.UnitConversion.Kind == Kind.CalibratedInput)
            {
                if (m_project.InputLongNameLowerCaseColInfos.ContainsKey(nonMangledNameLowerCase))
                {
                    m_project.InputLongNameLowerCaseColInfos[nonMangledNameLowerCase] = colInfo.Copy();
                }
                else
                {
                    throw new Exception("Can not find unit conversion!!!");
                }
            }

            if (colInfo.UnitConversion.Kind == Kind.Metric)
            {
                if (m_project.OutputLongNameLowerCaseColInfos.ContainsKey(nonMangledNameLowerCase))
                {
                    m_project.OutputLongNameLowerCaseColInfos[nonMangledNameLowerCase] = colInfo.Copy();
                }
                else
                {
                    throw new Exception("Can not find unit conversion!!!");
                }
            }

            if (colInfo.UnitConversion.Kind == Kind.Attribute)
            {
                if (m_project.AttributeLongNameLowerCaseColInfos.ContainsKey(nonMangledNameLowerCase))
                {
                    m_project.AttributeLongNameLowerCaseColInfos[nonMangledNameLowerCase] = colInfo.Copy();
                }
                else
                {
                    throw new Exception("Can not find unit conversion!!!");
                }
            }
        }

        /// <summary>
        /// Sets data type and unit on the matching item of every cost object. For currencies it
        /// also sets the country id text and the base or output year. For attributes, type and unit
        /// go on the shared definition, while currency fields go on each attribute.
        /// </summary>
        public void UpdateDataTypeInCostObjects(OrderedDictionary costObjects, string nonManagledName, ColumnInfo colInfo)
        {
            IDictionaryEnumerator iEnum = costObjects.GetEnumerator();
            bool isCurrency = ApplicationSpace.Workspace.DataTypes.IsCurrency(colInfo.UnitConversion.ValueTypeShortName);

            while (iEnum.MoveNext())
            {
                CostObject co = (CostObject)iEnum.Value;
                if (colInfo.UnitConversion.Kind == Kind.Input || colInfo.UnitConversion.Kind == Kind.CalibratedInput)
                {
                    IDictionaryEnumerator iCoiEnum = co.Inputs.GetEnumerator();
                    while (iCoiEnum.MoveNext())
                    {
                        CostObjectInput costObjectInput = (CostObjectInput)iCoiEnum.Value;
                        if (costObjectInput.Name == nonManagledName)
                        {
                            costObjectInput.DataType = colInfo.UnitConversion.ValueTypeShortName;
                            costObjectInput.Units = colInfo.UnitConversion.Unit;

                            if (isCurrency)
                            {
                                costObjectInput.EconomicBaseYear = colInfo.UnitConversion.EconomicBaseYear;
                                costObjectInput.Country = m_countries.GetCountry(colInfo.UnitConversion.CountryCode).CountryId.ToString();
                            }
                            break;
                        }
                    }
                }
                else if (colInfo.UnitConversion.Kind == Kind.Metric)
                {
                    IDictionaryEnumerator iCooEnum = co.Outputs.GetEnumerator();
                    while (iCooEnum.MoveNext())
                    {
                        CostObjectOutput costObjectOutput = (CostObjectOutput)iCooEnum.Value;
                        if (costObjectOutput.Name == nonManagledName)
                        {
                            costObjectOutput.DataType = colInfo.UnitConversion.ValueTypeShortName;
                            costObjectOutput.Units = colInfo.UnitConversion.Unit;

                            if (isCurrency)
                            {
                                costObjectOutput.Country = m_countries.GetCountry(colInfo.UnitConversion.CountryCode).CountryId.ToString();
                                costObjectOutput.OutputYear = colInfo.UnitConversion.EconomicBaseYear;
                            }
                            break;
                        }
                    }
                }
                else
                {
                    IDictionaryEnumerator iCoaEnum = co.Attributes.GetEnumerator();
                    while (iCoaEnum.MoveNext())
                    {
                        CostObjectAttribute costObjectAttribute = (CostObjectAttribute)iCoaEnum.Value;
                        AttributeDefinition attDef = (AttributeDefinition)ApplicationSpace.Workspace.Project.AttributeDefinitions[costObjectAttribute.InternalName];
                        if (attDef.Name == nonManagledName)
                        {
                            attDef.DataType = colInfo.UnitConversion.ValueTypeShortName;
                            attDef.Units = colInfo.UnitConversion.Unit;

                            if (isCurrency)
                            {
                                costObjectAttribute.Country = m_countries.GetCountry(colInfo.UnitConversion.CountryCode).CountryId.ToString();
                                costObjectAttribute.EconomicBaseYear = colInfo.UnitConversion.EconomicBaseYear;
                                costObjectAttribute.Units = colInfo.UnitConversion.Unit;
                            }
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Brings the model in line with a database column whose values have already been converted
        /// to new units. Totals are read from the table row found by cost object Id, temporal
        /// values are converted one by one, and unit and currency fields are set on the first
        /// matching item of each kind.
        /// </summary>
        public void UpdateValueInModel(string columnName, string nonMangledName, UnitConversion srcUNC, UnitConversion dstnUNC)
        {
            if (string.IsNullOrEmpty(columnName) || string.IsNullOrEmpty(nonMangledName) || m_evroRixDBDataTable == null)
            {
                return;
            }

            IDictionaryEnumerator iEnum = ApplicationSpace.Workspace.Project.CostObjects.GetEnumerator();
            while (iEnum.MoveNext())
            {
                CostObject co = (CostObject)iEnum.Value;

                IDictionaryEnumerator iCoiEnum = co.Inputs.GetEnumerator();
                while (iCoiEnum.MoveNext())
                {
                    CostObjectInput costObjectInput = (CostObjectInput)iCoiEnum.Value;
                    // Inputs are matched on their plain name, case-insensitively. Outputs and
                    // attributes are matched on their clash-adjusted names.
                    if (string.Compare(costObjectInput.Name, nonMangledName, true) == 0)
                    {
                        costObjectInput.Units = dstnUNC.Unit;

                        if (DataTypes.IsCurrency(costObjectInput.DataType))
                        {
                            costObjectInput.Country = Countries.GetCountry(dstnUNC.CountryCode).CountryId.ToString();
                            costObjectInput.EconomicBaseYear = dstnUNC.EconomicBaseYear;
                        }

                        costObjectInput.UserValue.Total = m_evroRixDBDataTable.Rows.Find(co.Id)[columnName].ToString();
                        if (costObjectInput.UserValue.TemporalDataValues.Count > 0)
                        {
                            for (int i = 0; i < costObjectInput.UserValue.TemporalDataValues.Count; i++)
                            {
                                // srcUNC is reused for each temporal value: its Value is
                                // overwritten, converted into dstnUNC, and the result is read
                                // back.
                                srcUNC.Value = costObjectInput.UserValue.TemporalDataValues[i];
                                ApplicationSpace.DataUnitConversionEngine.ConvertUnits(srcUNC, dstnUNC);
                                costObjectInput.UserValue.TemporalDataValues[i] = Convert.ToDouble(dstnUNC.Value);
                            }
                        }
                        break;
                    }
                }

                IDictionaryEnumerator iCoiEnum2 = co.Outputs.GetEnumerator();
                while (iCoiEnum2.MoveNext())
                {
                    CostObjectOutput costObjectOutput = (CostObjectOutput)iCoiEnum2.Value;
                    if (string.Compare(AdjustColumnNameForConfliction(costObjectOutput.Name, Kind.Metric), nonMangledName, true) == 0)
                    {
                        costObjectOutput.Units = dstnUNC.Unit;

                        if (DataTypes.IsCurrency(costObjectOutput.DataType))
                        {
                            costObjectOutput.Country = Countries.GetCountry(dstnUNC.CountryCode).CountryId.ToString();
                            costObjectOutput.OutputYear = dstnUNC.EconomicBaseYear;
                        }

                        costObjectOutput.CalculatedValue.Total = m_evroRixDBDataTable.Rows.Find(co.Id)[columnName].ToString();
                        if (costObjectOutput.CalculatedValue.TemporalDataValues.Count > 0)
                        {
                            for (int i = 0; i < costObjectOutput.CalculatedValue.TemporalDataValues.Count; i++)
                            {
                                srcUNC.Value = costObjectOutput.CalculatedValue.TemporalDataValues[i];
                                ApplicationSpace.DataUnitConversionEngine.ConvertUnits(srcUNC, dstnUNC);
                                costObjectOutput.CalculatedValue.TemporalDataValues[i] = Convert.ToDouble(dstnUNC.Value);
                            }
                        }
                        break;
                    }
                }

                IDictionaryEnumerator iCoiEnum3 = co.Attributes.GetEnumerator();
                while (iCoiEnum3.MoveNext())
                {
                    CostObjectAttribute costObjectAttribute = (CostObjectAttribute)iCoiEnum3.Value;
                    AttributeDefinition attDef = (AttributeDefinition)ApplicationSpace.Workspace.Project.AttributeDefinitions[costObjectAttribute.InternalName];
                    if (string.Compare(AdjustColumnNameForConfliction(attDef.Name, Kind.Attribute), nonMangledName, true) == 0)
                    {
                        attDef.Units = dstnUNC.Unit;

                        if (DataTypes.IsCurrency(attDef.DataType))
                        {
                            costObjectAttribute.Country = Countries.GetCountry(dstnUNC.CountryCode).CountryId.ToString();
                            costObjectAttribute.EconomicBaseYear = dstnUNC.EconomicBaseYear;
                        }

                        // Attributes get their total and units from the table, but they have no
                        // temporal values to convert.
                        costObjectAttribute.UserValue.Total = m_evroRixDBDataTable.Rows.Find(co.Id)[columnName].ToString();
                        costObjectAttribute.Units = dstnUNC.Unit;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Converts the Min and Max of the first condition on columnName into the new units. Bounds
        /// that are not set are left alone.
        /// </summary>
        public void UpdateFilterCondition(string columnName, UnitConversion srcUNC, UnitConversion dstnUNC)
        {
            foreach (KeyValuePair<ParentItem, ChildItem> kvPair in m_treeViewFilterConditions.Conditions)
            {
                if (kvPair.Key.Name == columnName)
                {
                    if (kvPair.Value.Min.HasValue)
                    {
                        srcUNC.Value = Convert.ToDouble(kvPair.Value.Min);
                        ApplicationSpace.DataUnitConversionEngine.ConvertUnits(srcUNC, dstnUNC);
                        kvPair.Value.Min = Convert.ToDouble(dstnUNC.Value);
                    }

                    if (kvPair.Value.Max.HasValue)
                    {
                        srcUNC.Value = Convert.ToDouble(kvPair.Value.Max);
                        ApplicationSpace.DataUnitConversionEngine.ConvertUnits(srcUNC, dstnUNC);
                        kvPair.Value.Max = Convert.ToDouble(dstnUNC.Value);
                    }
                    break;
                }
            }
        }

        /// <summary>
        /// Replaces the currency part of a unit with the country's currency symbol and keeps any
        /// "/per" part. For example, "X" becomes "S" and "X/hour" becomes "S/hour". Three or more
        /// parts, such as "a/b/c", throw. Empty parts are dropped, so "X/" counts as one part.
        /// </summary>
        public string GetAdjustCurrencyUnit(string currencyUnitString, string countryCode)
        {
            string adjustedCurrencyUnit = currencyUnitString;

            var currencyUnitArray = currencyUnitString.Split(new[] { "/" }, StringSplitOptions.RemoveEmptyEntries);
            if (currencyUnitArray.Length == 1)
            {
                adjustedCurrencyUnit = ApplicationSpace.Workspace.Countries.GetCountry(countryCode).CurrencySymbol;
            }
            else if (currencyUnitArray.Length == 2)
            {
                adjustedCurrencyUnit = ApplicationSpace.Workspace.Countries.GetCountry(countryCode).CurrencySymbol + "/" + currencyUnitArray[1];
            }
            else
            {
                throw new Exception("Invalid Currency Units!");
            }

            return adjustedCurrencyUnit;
        }

        /// <summary>
        /// Rebuilds the project model from the current finding's stored grid table. Headers get
        /// unit information while keeping their mangled names, and the rows are loaded into the
        /// temp containers and then moved into the main ones. Without a current content, nothing
        /// happens.
        /// </summary>
        public void ReConstructProjectModel()
        {
            if (m_findingContent == null)
            {
                return;
            }

            DataTable dt = GetFinding(m_findingContent.FindingId).DataGridDataTable.Copy();

            foreach (DataColumn col in dt.Columns)
            {
                col.ColumnName = GetAdjustedColumnNameWithUNCInfo(col.ColumnName, true);
            }

            m_project.ClearTempContainers();
            m_project.ClearMainContainers();
            UpdateProject(dt, true);
            m_project.AddTempConatainersToMainContainers();
            m_project.ClearTempContainers();
        }

        /// <summary>
        /// Builds cost objects in the project's temp containers from the table rows. Rows whose Id
        /// is new create cost objects; rows whose Id is already in TempCostObjects update matching
        /// items and may add new ones. The "Id" column must come before the value columns, because
        /// those columns need the cost object found by it.
        /// </summary>
        public void UpdateProject(DataTable costObjectsTable, bool updateLowerCaseLongNameToUNCInTempContainers)
        {
            Dictionary<int, ColumnInfo> d = new Dictionary<int, ColumnInfo>();

            foreach (DataRow dataRow in costObjectsTable.Rows)
            {
                CostObject costObject = null;
                CostObject newCostObject = null;
                Guid id = Guid.Empty;

                foreach (DataColumn dataColumn in costObjectsTable.Columns)
                {
                    // Headers are parsed once per column ordinal and cached, not once per cell.
                    if (!d.ContainsKey(dataColumn.Ordinal))
                    {
                        ColumnInfo cInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(dataColumn.ColumnName);
                        d.Add(dataColumn.Ordinal, cInfo);
                    }

                    ColumnInfo columnInfo = d[dataColumn.Ordinal];

                    if (columnInfo.Name == "Id")
                    {
                        id = new Guid(dataRow[dataColumn].ToString());
                        if (ApplicationSpace.Workspace.Project.TempCostObjects.Contains(id))
                        {
                            costObject = (CostObject)ApplicationSpace.Workspace.Project.TempCostObjects[id];
                        }
                        else
                        {
                            newCostObject = new CostObject();
                            newCostObject.Id = id;
                        }
                    }
                    else if (columnInfo.Name == "Name")
                    {
                        // Name, Definition Name and Worksheet Set are only set on new cost
                        // objects. Level is skipped because the id tree carries that information.
                        if (newCostObject != null)
                        {
                            newCostObject.Name = dataRow[dataColumn].ToString();
                        }
                    }
                    else if (columnInfo.Name == "Definition Name")
                    {
                        if (newCostObject != null)
                        {
                            newCostObject.DefinitionName = dataRow[dataColumn].ToString();
                        }
                    }
                    else if (columnInfo.Name == "Level")
                    {
                        continue;
                    }
                    else if (columnInfo.Name == "Worksheet Set")
                    {
                        if (newCostObject != null)
                        {
                            newCostObject.WorksheetSet = dataRow[dataColumn].ToString();
                        }
                    }
                    else
                    {
                        bool isCurrency = ApplicationSpace.Workspace.DataTypes.IsCurrency(columnInfo.UnitConversion.ValueTypeShortName);
                        string convertedValue = "";
                        List<double> temporalValueList = new List<double>();
                        bool isTemporalData = false;
                        string scaleNameWithPostfixR = "";

                        // Date cells are parsed as text first. If that fails, a number is read as
                        // an OLE Automation date through DateTime.FromOADate, and any other text
                        // leaves the value empty.
                        if (columnInfo.UnitConversion.ValueTypeShortName == "Date")
                        {
                            string dateString = dataRow[dataColumn].ToString();
                            DateTime dt = new DateTime();
                            if (DateTime.TryParse(dateString, out dt))
                            {
                                convertedValue = dt.ToShortDateString();
                            }
                            else
                            {
                                double dateNum = 0;
                                if (double.TryParse(dataRow[dataColumn].ToString(), out dateNum))
                                {
                                    DateTime dt2 = DateTime.FromOADate(dateNum);
                                    convertedValue = dt2.ToShortDateString();
                                }
                            }
                        }
                        else
                        {
                            convertedValue = dataRow[dataColumn].ToString();
                            isTemporalData = IsTemporalDataString(convertedValue);
                            // For temporal strings, both the model and the table cell get the
                            // parsed total, and the column is recorded as temporal. The series
                            // values and scale go to new inputs.
                            if (isTemporalData)
                            {
                                string parentValue = string.Copy(convertedValue);
                                double totalValue = 0;
                                ParseTemporalDataString(parentValue, ref scaleNameWithPostfixR, ref totalValue, ref temporalValueList);
                                convertedValue = totalValue.ToString();
                                dataRow[dataColumn] = totalValue.ToString();

                                if (!ApplicationSpace.Workspace.Project.TempMangledTemporalColumnNameList.Contains(columnInfo.Name))
                                {
                                    ApplicationSpace.Workspace.Project.TempMangledTemporalColumnNameList.Add(columnInfo.Name);
                                }
                            }
                        }

                        if (costObject == null)
                        {
                            // Empty values create no item on a new cost object. An input name
                            // already present is skipped, and attribute definitions are shared
                            // through TempAttributeDefinitions keyed by column name.
                            if (convertedValue != "")
                            {
                                if (columnInfo.UnitConversion.Kind == Kind.Input || columnInfo.UnitConversion.Kind == Kind.CalibratedInput)
                                {
                                    if (!newCostObject.Inputs.Contains(columnInfo.Name))
                                    {
                                        CostObjectInput costObjectInput = new CostObjectInput();
                                        costObjectInput.Name = columnInfo.Name;
                                        costObjectInput.DataType = columnInfo.UnitConversion.ValueTypeShortName;
                                        costObjectInput.UserValue.Total = convertedValue;
                                        if (isTemporalData)
                                        {
                                            costObjectInput.UserValue.TemporalDataValues.AddRange(temporalValueList);
                                            GlobalDefinitions.SetAlgorithmOrTemporalScale(costObjectInput, scaleNameWithPostfixR);
                                        }
                                        if (isCurrency)
                                        {
                                            costObjectInput.Country = columnInfo.UnitConversion.CountryId;
                                            costObjectInput.EconomicBaseYear = columnInfo.UnitConversion.EconomicBaseYear;
                                        }
                                        costObjectInput.Units = columnInfo.UnitConversion.Unit;
                                        costObjectInput.Calibrated = (columnInfo.UnitConversion.Kind == Kind.CalibratedInput) ? true : false;
                                        newCostObject.Inputs.Add(costObjectInput.Name, costObjectInput);
                                    }
                                }
                                else if (columnInfo.UnitConversion.Kind == Kind.Metric)
                                {
                                    CostObjectOutput costObjectOutput = new CostObjectOutput();
                                    costObjectOutput.Name = columnInfo.Name;
                                    costObjectOutput.DataType = columnInfo.UnitConversion.ValueTypeShortName;
                                    costObjectOutput.CalculatedValue.Total = convertedValue;
                                    if (isCurrency)
                                    {
                                        costObjectOutput.Country = columnInfo.UnitConversion.CountryId;
                                        costObjectOutput.OutputYear = columnInfo.UnitConversion.EconomicBaseYear;
                                    }
                                    costObjectOutput.Units = columnInfo.UnitConversion.Unit;
                                    newCostObject.Outputs.Add(costObjectOutput.Name, costObjectOutput);
                                }
                                else
                                {
                                    if (!ApplicationSpace.Workspace.Project.TempAttributeDefinitions.Contains(columnInfo.Name))
                                    {
                                        AttributeDefinition attDef = new AttributeDefinition();
                                        attDef.Name = columnInfo.Name;
                                        attDef.InternalName = columnInfo.Name;
                                        attDef.DataType = columnInfo.UnitConversion.ValueTypeShortName;
                                        attDef.Units = columnInfo.UnitConversion.Unit;
                                        ApplicationSpace.Workspace.Project.TempAttributeDefinitions.Add(attDef.InternalName, attDef);
                                    }

                                    if (!newCostObject.Attributes.Contains(columnInfo.Name))
                                    {
                                        CostObjectAttribute costObjectAttribute = new CostObjectAttribute();
                                        costObjectAttribute.InternalName = columnInfo.Name;
                                        if (ApplicationSpace.Workspace.DataTypes.IsNumericType(columnInfo.UnitConversion.ValueTypeShortName) && convertedValue == "")
                                        {
                                            costObjectAttribute.UserValue.Total = "0.0";
                                        }
                                        else
                                        {
                                            costObjectAttribute.UserValue.Total = convertedValue;
                                        }

                                        if (isCurrency)
                                        {
                                            costObjectAttribute.Country = columnInfo.UnitConversion.CountryId;
                                            costObjectAttribute.EconomicBaseYear = columnInfo.UnitConversion.EconomicBaseYear;
                                        }
                                        costObjectAttribute.Units = columnInfo.UnitConversion.Unit;
                                        newCostObject.Attributes.Add(costObjectAttribute.InternalName, costObjectAttribute);
                                    }
                                }
                            }
                        }
                        else
                        {
                            // For an existing cost object, the item with the same name (ignoring
                            // case) is updated only when its currency country or base year
                            // differs, or, for non-currencies, its units differ.
                            bool hasSameName = false;
                            if (columnInfo.UnitConversion.Kind == Kind.Input || columnInfo.UnitConversion.Kind == Kind.CalibratedInput)
                            {
                                IDictionaryEnumerator iCoiEnum = costObject.Inputs.GetEnumerator();
                                while (iCoiEnum.MoveNext())
                                {
                                    CostObjectInput costObjectInput = (CostObjectInput)iCoiEnum.Value;
                                    if (string.Compare(costObjectInput.Name, columnInfo.Name, true) == 0)
                                    {
                                        hasSameName = true;

                                        if (isCurrency)
                                        {
                                            if (costObjectInput.Country != columnInfo.UnitConversion.CountryId || costObjectInput.EconomicBaseYear != columnInfo.UnitConversion.EconomicBaseYear)
                                            {
                                                // Temporal values are rescaled by the ratio of the
                                                // new total to the old one. For example, an old
                                                // total of 100 and a new cell of 250 give a factor
                                                // of 2.5, so [40, 60] becomes [100, 150]. The old
                                                // total is read with invariant culture.
                                                if (costObjectInput.UserValue.TemporalDataValues.Count > 0)
                                                {
                                                    double newUserValue = Convert.ToDouble(dataRow[dataColumn].ToString());
                                                    double oldUserValue = Convert.ToDouble(costObjectInput.UserValue.Total, System.Globalization.CultureInfo.InvariantCulture);
                                                    double multipleFactor = newUserValue / oldUserValue;
                                                    for (int i = 0; i < costObjectInput.UserValue.TemporalDataValues.Count; i++)
                                                    {
                                                        costObjectInput.UserValue.TemporalDataValues[i] = costObjectInput.UserValue.TemporalDataValues[i] * multipleFactor;
                                                    }
                                                }

                                                costObjectInput.DataType = columnInfo.UnitConversion.ValueTypeShortName;
                                                costObjectInput.UserValue.Total = convertedValue;
                                                costObjectInput.Country = columnInfo.UnitConversion.CountryId;
                                                costObjectInput.EconomicBaseYear = columnInfo.UnitConversion.EconomicBaseYear;
                                                costObjectInput.Units = columnInfo.UnitConversion.Unit;
                                                break;
                                            }
                                        }
                                        else if (costObjectInput.Units != columnInfo.UnitConversion.Unit)
                                        {
                                            if (costObjectInput.UserValue.TemporalDataValues.Count > 0)
                                            {
                                                double newUserValue = Convert.ToDouble(dataRow[dataColumn].ToString());
                                                double oldUserValue = Convert.ToDouble(costObjectInput.UserValue.Total, System.Globalization.CultureInfo.InvariantCulture);
                                                double multipleFactor = newUserValue / oldUserValue;
                                                for (int i = 0; i < costObjectInput.UserValue.TemporalDataValues.Count; i++)
                                                {
                                                    costObjectInput.UserValue.TemporalDataValues[i] = costObjectInput.UserValue.TemporalDataValues[i] * multipleFactor;
                                                }
                                            }

                                            costObjectInput.DataType = columnInfo.UnitConversion.ValueTypeShortName;
                                            costObjectInput.UserValue.Total = convertedValue;
                                            costObjectInput.Units = columnInfo.UnitConversion.Unit;
                                            break;
                                        }

                                        break;
                                    }
                                }

                                // A missing item is added only when
                                // updateLowerCaseLongNameToUNCInTempContainers is set.
                                if (!hasSameName & updateLowerCaseLongNameToUNCInTempContainers)
                                {
                                    CostObjectInput costObjectInput = new CostObjectInput();
                                    costObjectInput.Name = columnInfo.Name;
                                    costObjectInput.DataType = columnInfo.UnitConversion.ValueTypeShortName;
                                    costObjectInput.UserValue.Total = convertedValue;
                                    if (isTemporalData)
                                    {
                                        costObjectInput.UserValue.TemporalDataValues.AddRange(temporalValueList);
                                        GlobalDefinitions.SetAlgorithmOrTemporalScale(costObjectInput, scaleNameWithPostfixR);
                                    }

                                    if (isCurrency)
                                    {
                                        costObjectInput.Country = columnInfo.UnitConversion.CountryId;
                                        costObjectInput.EconomicBaseYear = columnInfo.UnitConversion.EconomicBaseYear;
                                    }

                                    costObjectInput.Units = columnInfo.UnitConversion.Unit;
                                    costObject.Inputs.Add(costObjectInput.Name, costObjectInput);
                                }
                            }
                            else if (columnInfo.UnitConversion.Kind == Kind.Metric)
                            {
                                IDictionaryEnumerator iCooEnum = costObject.Outputs.GetEnumerator();
                                while (iCooEnum.MoveNext())
                                {
                                    CostObjectOutput costObjectOutput = (CostObjectOutput)iCooEnum.Value;
                                    if (string.Compare(costObjectOutput.Name, columnInfo.Name, true) == 0)
                                    {
                                        hasSameName = true;

                                        if (isCurrency)
                                        {
                                            // Existing currency outputs are compared on country
                                            // alone; the output year does not trigger an update.
                                            if (costObjectOutput.Country != columnInfo.UnitConversion.CountryId)
                                            {
                                                if (costObjectOutput.CalculatedValue.TemporalDataValues.Count > 0)
                                                {
                                                    double newUserValue = Convert.ToDouble(dataRow[dataColumn].ToString());
                                                    double oldUserValue = Convert.ToDouble(costObjectOutput.CalculatedValue.Total, System.Globalization.CultureInfo.InvariantCulture);
                                                    double multipleFactor = newUserValue / oldUserValue;
                                                    for (int i = 0; i < costObjectOutput.CalculatedValue.TemporalDataValues.Count; i++)
                                                    {
                                                        costObjectOutput.CalculatedValue.TemporalDataValues[i] = costObjectOutput.CalculatedValue.TemporalDataValues[i] * multipleFactor;
                                                    }
                                                }

                                                costObjectOutput.DataType = columnInfo.UnitConversion.ValueTypeShortName;
                                                costObjectOutput.CalculatedValue.Total = convertedValue;
                                                costObjectOutput.Country = columnInfo.UnitConversion.CountryId;
                                                costObjectOutput.OutputYear = columnInfo.UnitConversion.EconomicBaseYear;
                                                costObjectOutput.Units = columnInfo.UnitConversion.Unit;
                                                break;
                                            }
                                        }
                                        else if (costObjectOutput.Units != columnInfo.UnitConversion.Unit)
                                        {
                                            if (costObjectOutput.CalculatedValue.TemporalDataValues.Count > 0)
                                            {
                                                double newUserValue = Convert.ToDouble(dataRow[dataColumn].ToString());
                                                double oldUserValue = Convert.ToDouble(costObjectOutput.CalculatedValue.Total, System.Globalization.CultureInfo.InvariantCulture);
                                                double multipleFactor = newUserValue / oldUserValue;
                                                for (int i = 0; i < costObjectOutput.CalculatedValue.TemporalDataValues.Count; i++)
                                                {
                                                    costObjectOutput.CalculatedValue.TemporalDataValues[i] = costObjectOutput.CalculatedValue.TemporalDataValues[i] * multipleFactor;
                                                }
                                            }

                                            costObjectOutput.DataType = columnInfo.UnitConversion.ValueTypeShortName;
                                            costObjectOutput.CalculatedValue.Total = convertedValue;
                                            costObjectOutput.Units = columnInfo.UnitConversion.Unit;
                                            break;
                                        }

                                        break;
                                    }
                                }

                                if (!hasSameName & updateLowerCaseLongNameToUNCInTempContainers)
                                {
                                    CostObjectOutput costObjectOutput = new CostObjectOutput();
                                    costObjectOutput.Name = columnInfo.Name;
                                    costObjectOutput.DataType = columnInfo.UnitConversion.ValueTypeShortName;
                                    costObjectOutput.CalculatedValue.Total = convertedValue;
                                    if (isCurrency)
                                    {
                                        costObjectOutput.Country = columnInfo.UnitConversion.CountryId;
                                        costObjectOutput.OutputYear = columnInfo.UnitConversion.EconomicBaseYear;
                                    }
                                    costObjectOutput.Units = columnInfo.UnitConversion.Unit;
                                    costObject.Outputs.Add(costObjectOutput.Name, costObjectOutput);
                                }
                            }
                            else
                            {
                                IDictionaryEnumerator iCoaEnum = costObject.Attributes.GetEnumerator();
                                while (iCoaEnum.MoveNext())
                                {
                                    CostObjectAttribute costObjectAttribute = (CostObjectAttribute)iCoaEnum.Value;
                                    AttributeDefinition attDef = (AttributeDefinition)ApplicationSpace.Workspace.Project.TempAttributeDefinitions[costObjectAttribute.InternalName];
                                    if (string.Compare(attDef.Name, columnInfo.Name, true) == 0)
                                    {
                                        hasSameName = true;

                                        if (isCurrency)
                                        {
                                            if (costObjectAttribute.Country != columnInfo.UnitConversion.CountryId || costObjectAttribute.EconomicBaseYear != columnInfo.UnitConversion.EconomicBaseYear)
                                            {
                                                attDef.DataType = columnInfo.UnitConversion.ValueTypeShortName;
                                                costObjectAttribute.UserValue.Total = convertedValue;
                                                costObjectAttribute.Country = columnInfo.UnitConversion.CountryId;
                                                costObjectAttribute.EconomicBaseYear = columnInfo.UnitConversion.EconomicBaseYear;
                                                costObjectAttribute.Units = columnInfo.UnitConversion.Unit;
                                                attDef.Units = columnInfo.UnitConversion.Unit;
                                                break;
                                            }
                                        }
                                        else if (costObjectAttribute.Units != columnInfo.UnitConversion.Unit)
                                        {
                                            costObjectAttribute.UserValue.Total = convertedValue;
                                            costObjectAttribute.Units = columnInfo.UnitConversion.Unit;
                                            attDef.DataType = columnInfo.UnitConversion.ValueTypeShortName;
                                            attDef.Units = columnInfo.UnitConversion.Unit;
                                            break;
                                        }

                                        break;
                                    }
                                }

                                if (!hasSameName & updateLowerCaseLongNameToUNCInTempContainers)
                                {
                                    if (!ApplicationSpace.Workspace.Project.TempAttributeDefinitions.Contains(columnInfo.Name))
                                    {
                                        AttributeDefinition attDef = new AttributeDefinition();
                                        attDef.Name = columnInfo.Name;
                                        attDef.InternalName = columnInfo.Name;
                                        attDef.DataType = columnInfo.UnitConversion.ValueTypeShortName;
                                        attDef.Units = columnInfo.UnitConversion.Unit;
                                        ApplicationSpace.Workspace.Project.TempAttributeDefinitions.Add(attDef.InternalName, attDef);
                                    }

                                    CostObjectAttribute costObjectAttribute = new CostObjectAttribute();
                                    costObjectAttribute.InternalName = columnInfo.Name;
                                    if (ApplicationSpace.Workspace.DataTypes.IsNumericType(columnInfo.UnitConversion.ValueTypeShortName) && convertedValue == "")
                                    {
                                        costObjectAttribute.UserValue.Total = "0.0";
                                    }
                                    else
                                    {
                                        costObjectAttribute.UserValue.Total = convertedValue;
                                    }

                                    if (isCurrency)
                                    {
                                        costObjectAttribute.Country = columnInfo.UnitConversion.CountryId;
                                        costObjectAttribute.EconomicBaseYear = columnInfo.UnitConversion.EconomicBaseYear;
                                    }
                                    costObjectAttribute.Units = columnInfo.UnitConversion.Unit;
                                    costObject.Attributes.Add(costObjectAttribute.InternalName, costObjectAttribute);
                                }
                            }
                        }
                    }
                }

                // A new cost object is stored only after all of its columns are processed, so a
                // duplicate Id later in the table finds it and updates it.
                if (newCostObject != null)
                {
                    ApplicationSpace.Workspace.Project.TempCostObjects.Add(newCostObject.Id, newCostObject);
                }
            }

            // The temp id tree is rebuilt from this table only when ImportOptions has no DataTable
            // set.
            if (m_importOptions.DataTable == null)
            {
                UpdateTempCostObjectIdTree(costObjectsTable);
            }

            if (updateLowerCaseLongNameToUNCInTempContainers)
            {
                m_project.UpdateLowerCaseLongNameToUNCInTempContainers();
            }
        }

        /// <summary>
        /// Rebuilds the temp id tree under a root node whose text is a new random Guid. With a
        /// Level column, each row becomes a child of the most recent earlier row one level up, or
        /// of the root when there is none. Without one, every row hangs directly under the root.
        /// </summary>
        private void UpdateTempCostObjectIdTree(DataTable costObjectsTable)
        {
            ApplicationSpace.Workspace.Project.TempCostObjectIdTree.Nodes.Clear();

            TreeNode treeNode = new TreeNode();
            treeNode.Text = Guid.NewGuid().ToString();
            ApplicationSpace.Workspace.Project.TempCostObjectIdTree.Nodes.Add(treeNode);

            if (costObjectsTable.Columns.Contains("Level"))
            {
                List<int> levelList = new List<int>();
                List<Guid> guidList = new List<Guid>();

                foreach (DataRow dataRow in costObjectsTable.Rows)
                {
                    Guid id = new Guid(dataRow["Id"].ToString());

                    // A missing level is written back into the row as 1, which makes the row a
                    // top-level node.
                    if (dataRow["Level"] == System.DBNull.Value)
                    {
                        dataRow["Level"] = 1;
                    }

                    int level = Convert.ToInt32(dataRow["Level"]);
                    levelList.Add(level);
                    guidList.Add(id);

                    // For example, levels 1,2,2,1,2 give rows 2 and 3 as children of row 1, row 4
                    // under the root, and row 5 under row 4. This matches AddLevelColumn, which
                    // gives the root 0 and its children 1.
                    int lastIndex = levelList.LastIndexOf(level - 1);
                    if (lastIndex >= 0)
                    {
                        Guid parentId = guidList[lastIndex];
                        TreeNode parentTreeNode = ApplicationSpace.Workspace.Project.GetTreeNode(ApplicationSpace.Workspace.Project.TempCostObjectIdTree.Nodes[0], parentId.ToString());
                        TreeNode newTreeNode = new TreeNode();
                        newTreeNode.Text = id.ToString();
                        parentTreeNode.Nodes.Add(newTreeNode);
                    }
                    else
                    {
                        TreeNode newTreeNode = new TreeNode();
                        newTreeNode.Text = id.ToString();
                        treeNode.Nodes.Add(newTreeNode);
                    }
                }
            }
            else
            {
                foreach (DataRow dataRow in costObjectsTable.Rows)
                {
                    Guid id = new Guid(dataRow["Id"].ToString());
                    TreeNode newTreeNode = new TreeNode();
                    newTreeNode.Text = id.ToString();
                    ApplicationSpace.Workspace.Project.TempCostObjectIdTree.Nodes[0].Nodes.Add(newTreeNode);
                }
            }
        }

        // remove all unit conversion symbol from columns info.
        public DataTable CopyDataTableAndRemoveUNCInfoFromColumnName(DataTable dt)
        {
            if (dt == null)
            {
                return null;
            }

            // The copy keeps all rows. Each non-reserved column is renamed to its parsed plain
            // name, so "Mass(Weight;kg;Input)" becomes "Mass", unless a column with that plain
            // name already exists; that column then keeps its full header.
            DataTable newDataTable = dt.Copy();

            foreach (DataColumn col in newDataTable.Columns)
            {
                if (ApplicationSpace.ImportEngine.IsReservedColumnName(col.ColumnName))
                {
                    continue;
                }

                ColumnInfo cInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(col.ColumnName.Trim());

                // Check Duplicates
                if (newDataTable.Columns.Contains(cInfo.Name))
                {
                    continue;
                }
                else
                {
                    col.ColumnName = cInfo.Name;
                }
            }

            return newDataTable;
        }

        /// <summary>
        /// Walks the tree depth first and writes each node's depth into the row whose Id equals the
        /// node text. Nodes without a row are skipped, but their children are still visited.
        /// Rows.Find needs a primary key, which the export copy gets through Clone in
        /// ChangeTemporalData.
        /// </summary>
        public void AddLevelColumn(DataTable dt, TreeNode treeNode, int level)
        {
            if (dt == null || treeNode == null)
            {
                return;
            }

            if (!dt.Columns.Contains("Level"))
            {
                dt.Columns.Add("Level", typeof(System.String));
            }

            string idStr = treeNode.Text;
            Guid id = new Guid(idStr);
            DataRow dr = dt.Rows.Find(id);
            if (dr != null)
            {
                dr["Level"] = level.ToString();
            }

            if (treeNode.Nodes.Count <= 0)
            {
                return;
            }
            else
            {
                level++;
                foreach (TreeNode newTreeNode in treeNode.Nodes)
                {
                    AddLevelColumn(dt, newTreeNode, level);
                }
            }
        }

        /// <summary>
        /// Returns true when a column's stored conversion differs from a recorded one in a way that
        /// needs values converted. Types are compared first. Currencies compare country, base year
        /// and language, and for rate types also the part after the slash. Software sizes compare
        /// unit and language, then rate denominators. All other types compare the full unit,
        /// ignoring case.
        /// </summary>
        public bool NeedUpdateValueWithUnits(ColumnInfo columnInfo, UnitConversion unc)
        {
            bool flag = false;

            if (columnInfo.UnitConversion.ValueTypeShortName != unc.ValueTypeShortName)
            {
                flag = true;
            }
            else if (DataTypes.IsCurrency(columnInfo.UnitConversion.ValueTypeShortName))
            {
                if (columnInfo.UnitConversion.CountryCode != unc.CountryCode ||
                    columnInfo.UnitConversion.EconomicBaseYear.Year != unc.EconomicBaseYear.Year ||
                    columnInfo.UnitConversion.SoftwareLanguageId != unc.SoftwareLanguageId)
                {
                    flag = true;
                }
                else if (ApplicationSpace.Workspace.DataTypes.IsRate(columnInfo.UnitConversion.ValueTypeShortName))
                {
                    string numerator = GlobalDefinitions.GetDenominator(unc.Unit);
                    string denominator = GlobalDefinitions.GetDenominator(columnInfo.UnitConversion.Unit);

                    if (String.Compare(numerator, denominator) != 0)
                    {
                        flag = true;
                    }
                }
            }
            else if (DataTypes.IsSoftwareSize(columnInfo.UnitConversion.ValueTypeShortName))
            {
                if (columnInfo.UnitConversion.Unit != unc.Unit || columnInfo.UnitConversion.SoftwareLanguageId != unc.SoftwareLanguageId)
                {
                    flag = true;
                }
                else if (ApplicationSpace.Workspace.DataTypes.IsRate(columnInfo.UnitConversion.ValueTypeShortName))
                {
                    string numerator = GlobalDefinitions.GetDenominator(unc.Unit);
                    string denominator = GlobalDefinitions.GetDenominator(columnInfo.UnitConversion.Unit);

                    if (String.Compare(numerator, denominator) != 0)
                    {
                        flag = true;
                    }
                }
            }
            else if (String.Compare(columnInfo.UnitConversion.FullUnit, unc.FullUnit, true) != 0)
            {
                flag = true;
            }

            return flag;
        }

        /// <summary>
        /// Returns true when any conversion recorded in TempNormalizeDict for the column's
        /// lowercase name differs as decided by NeedUpdateValueWithUnits. A name with no entry
        /// returns false.
        /// </summary>
        public bool NeedConversion(ColumnInfo columnInfo)
        {
            bool returnValue = false;
            if (!ApplicationSpace.Workspace.Project.TempNormalizeDict.ContainsKey(columnInfo.Name.ToLower()))
            {
                return returnValue;
            }

            foreach (KeyValuePair<Guid, UnitConversion> keyValuePair in ApplicationSpace.Workspace.Project.TempNormalizeDict[columnInfo.Name.ToLower()])
            {
                var unc = keyValuePair.Value;

                if (NeedUpdateValueWithUnits(columnInfo, unc))
                {
                    returnValue = true;
                    break;
                }
            }

            return returnValue;
        }

        /// <summary>
        /// The create-finding button is enabled only in the Full, TransactionalNew and
        /// TransactionalNewDataSet states, and only when the caller allows it. The options are
        /// reassigned to broadcast the change.
        /// </summary>
        public void EnableDisableCreateFindingButton(bool canCreateFinding)
        {
            bool isNotEditState = false;
            if (ApplicationSpace.ApplicationState == ApplicationState.Full || ApplicationSpace.ApplicationState == ApplicationState.TransactionalNew || ApplicationSpace.ApplicationState == ApplicationState.TransactionalNewDataSet)
            {
                isNotEditState = true;
            }

            bool createFindingEnabled = true;
            createFindingEnabled = isNotEditState && canCreateFinding;

            ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions.CreateFindingButtonEnabled = createFindingEnabled;
            ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions = ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions;
        }

        /// <summary>
        /// An input made from an output copies name, short name (falling back to the name when
        /// empty), type, units, country, output year as base year, algorithm, total and the
        /// temporal values. A null output gives null.
        /// </summary>
        private CostObjectInput CreateInputFromOutput(CostObjectOutput srcItem, CostObject co)
        {
            if (srcItem == null)
            {
                return null;
            }

            CostObjectInput srcInput = new CostObjectInput();
            srcInput.Name = srcItem.Name;

            if (srcItem.ShortName == "")
            {
                srcInput.ShortName = srcItem.Name;
            }
            else
            {
                srcInput.ShortName = srcItem.ShortName;
            }

            srcInput.DataType = srcItem.DataType;
            srcInput.Units = srcItem.Units;
            srcInput.Country = srcItem.Country;
            srcInput.EconomicBaseYear = srcItem.OutputYear;
            srcInput.UserValue.Algorithm = srcItem.CalculatedValue.Algorithm;
            srcInput.UserValue.Total = srcItem.CalculatedValue.Total;
            srcInput.UserValue.TemporalDataValues.Clear();
            srcInput.UserValue.TemporalDataValues.AddRange(srcItem.CalculatedValue.TemporalDataValues);

            return srcInput;
        }

        /// <summary>
        /// An input made from an attribute takes its name, short name and type from the definition
        /// and its values from the attribute. It starts with no temporal values.
        /// </summary>
        private CostObjectInput CreateInputFromAttributeAndDef(CostObjectAttribute srcItem, AttributeDefinition srcDef, CostObject co)
        {
            if (srcItem == null || srcDef == null)
            {
                return null;
            }

            CostObjectInput newInput = new CostObjectInput()
            {
                Name = srcDef.Name,
                ShortName = srcDef.InternalName,
                DataType = srcDef.DataType,
                Units = srcItem.Units,
                Country = srcItem.Country,
                EconomicBaseYear = srcItem.EconomicBaseYear,
                UserValue = { Algorithm = srcItem.UserValue.Algorithm, Total = srcItem.UserValue.Total }
            };

            newInput.UserValue.TemporalDataValues.Clear();

            return newInput;
        }

        /// <summary>
        /// An output made from an input copies name, short name (falling back to the name when
        /// empty), type, units, country, base year as output year, algorithm and total. Temporal
        /// values are not carried over.
        /// </summary>
        private CostObjectOutput CreateOutputFromInput(CostObjectInput srcItem)
        {
            if (srcItem == null)
            {
                return null;
            }

            CostObjectOutput newOutput = new CostObjectOutput();
            newOutput.Name = srcItem.Name;

            if (srcItem.ShortName == "")
            {
                newOutput.ShortName = srcItem.Name;
            }
            else
            {
                newOutput.ShortName = srcItem.ShortName;
            }

            newOutput.DataType = srcItem.DataType;
            newOutput.Units = srcItem.Units;
            newOutput.Country = srcItem.Country;
            newOutput.OutputYear = srcItem.EconomicBaseYear;
            newOutput.CalculatedValue.Algorithm = srcItem.UserValue.Algorithm;
            newOutput.CalculatedValue.Total = srcItem.UserValue.Total;
            newOutput.CalculatedValue.TemporalDataValues.Clear();

            return newOutput;
        }

        private CostObjectOutput CreateOutputFromAttributeAndDef(CostObjectAttribute srcItem, AttributeDefinition srcDef)
        {
            if (srcItem == null || srcDef == null)
            {
                return null;
            }

            CostObjectOutput newOutput = new CostObjectOutput()
            {
                Name = srcDef.Name,
                ShortName = srcDef.InternalName,
                DataType = srcDef.DataType,
                Units = srcItem.Units,
                Country = srcItem.Country,
                OutputYear = srcItem.EconomicBaseYear,
                CalculatedValue = { Algorithm = srcItem.UserValue.Algorithm, Total = srcItem.UserValue.Total }
            };

            newOutput.CalculatedValue.TemporalDataValues.Clear();

            return newOutput;
        }

        /// <summary>
        /// Fills the given attribute and its definition from an input, using the input name as both
        /// the name and the internal name. Notes are copied only from inputs. Any null argument
        /// leaves the targets unchanged.
        /// </summary>
        private void CreateAttributeAndDefFromInput(CostObjectInput srcItem, CostObjectAttribute newItem, AttributeDefinition newDef)
        {
            if (srcItem == null || newItem == null || newDef == null)
            {
                return;
            }

            newDef.Name = srcItem.Name;
            newDef.InternalName = srcItem.Name;
            newDef.DataType = srcItem.DataType;
            newDef.Units = srcItem.Units;

            newItem.Country = srcItem.Country;
            newItem.EconomicBaseYear = srcItem.EconomicBaseYear;
            newItem.InternalName = srcItem.Name;
            newItem.Notes = srcItem.Notes;
            newItem.Units = srcItem.Units;
            newItem.UserValue.Algorithm = srcItem.UserValue.Algorithm;
            newItem.UserValue.Total = srcItem.UserValue.Total;
        }

        private void CreateAttributeAndDefFromOutput(CostObjectOutput srcItem, CostObjectAttribute newItem, AttributeDefinition newDef)
        {
            if (srcItem == null || newItem == null || newDef == null)
            {
                return;
            }

            newDef.Name = srcItem.Name;
            newDef.InternalName = srcItem.Name;
            newDef.DataType = srcItem.DataType;
            newDef.Units = srcItem.Units;

            newItem.Country = srcItem.Country;
            newItem.EconomicBaseYear = srcItem.OutputYear;
            newItem.InternalName = srcItem.Name;
            newItem.Units = srcItem.Units;
            newItem.UserValue.Algorithm = srcItem.CalculatedValue.Algorithm;
            newItem.UserValue.Total = srcItem.CalculatedValue.Total;
        }

        /// <summary>
        /// Lists the names of existing findings that share a name with an incoming finding. A name
        /// appears once per incoming finding that matches it. A null dictionary gives an empty
        /// list.
        /// </summary>
        public List<string> GetExistingFindingNamesHavingSameName(Dictionary<string, List<Finding>> findingsDict)
        {
            List<string> nameList = new List<string>();

            if (findingsDict == null)
            {
                return nameList;
            }

            foreach (KeyValuePair<string, List<Finding>> kvPair in findingsDict)
            {
                foreach (Finding newFinding in kvPair.Value)
                {
                    Finding existingFinding = ApplicationSpace.Workspace.ProjectFindings.GetFinding(newFinding.Name);

                    if (existingFinding != null)
                    {
                        nameList.Add(existingFinding.Name);
                    }
                }
            }

            return nameList;
        }

        /// <summary>
        /// Each incoming finding replaces any existing finding with the same name and is otherwise
        /// added. Listeners are told once at the end, and the main form switches to the Findings
        /// page.
        /// </summary>
        public void AddFindingsToCache(Dictionary<string, List<Finding>> findingsDict)
        {
            if (findingsDict == null)
            {
                return;
            }

            foreach (KeyValuePair<string, List<Finding>> kvPair in findingsDict)
            {
                foreach (Finding newFinding in kvPair.Value)
                {
                    Finding existingFinding = ApplicationSpace.Workspace.ProjectFindings.GetFinding(newFinding.Name);
                    if (existingFinding != null)
                    {
                        ApplicationSpace.Workspace.ProjectFindings.RemoveFinding(existingFinding);
                    }

                    ApplicationSpace.Workspace.ProjectFindings.Add(newFinding);
                }
            }

            if (OnFindingAdded != null)
            {
                OnFindingAdded(this, EventArgs.Empty);
            }

            ApplicationSpace.MainForm.SelectPage("Findings");
            ApplicationSpace.MainForm.SetMenuControlState();
        }

        /// <summary>
        /// Builds one cost object finding over all rows of dt with copies of the filter and the
        /// table. It holds one distribution content per qualifying numeric column. Null inputs give
        /// null.
        /// </summary>
        public Finding CreateFindingForAllNumericColumns(DataTable dt, FilterConditions filterConditions, string findingName)
        {
            if (dt == null || filterConditions == null)
            {
                return null;
            }

            Finding finding = new Finding();
            finding.Name = findingName;
            finding.Type = FindingType.CostObjectFinding;
            finding.FilterConditions = filterConditions.Copy();
            finding.DataGridDataTable = dt.Copy();
            finding.Observations = dt.Rows.Count;

            CreateFindingContents(finding);

            return finding;
        }

        /// <summary>
        /// Builds one finding per distinct non-null value of columnName, in sorted order, each
        /// filtered to that value and named "prefix - value" (for example "Region - North").
        /// Findings with fewer than sampleSize rows or no contents are dropped. Invalid inputs give
        /// null.
        /// </summary>
        public List<Finding> CreateFindingsBySingleColumn(DataTable dt, FilterConditions filterConditions, string findingNamePrefix, string columnName, int sampleSize)
        {
            if (dt == null || filterConditions == null || !dt.Columns.Contains(columnName) || sampleSize <= 0)
            {
                return null;
            }

            List<Finding> findingList = new List<Finding>();
            DataView dv = new DataView(dt);
            dv.Sort = columnName;
            DataTable distinctTable = dv.ToTable(true, new string[] { columnName});
            foreach (DataRow dr in distinctTable.Rows)
            {
                if (dr[0] == DBNull.Value)
                {
                    continue;
                }

                string parentItemName = dr[0].ToString();

                Finding finding = new Finding();
                if (findingNamePrefix == string.Empty)
                {
                    finding.Name = parentItemName;
                }
                else
                {
                    finding.Name = findingNamePrefix + " - " + parentItemName;
                }
                finding.Type = FindingType.CostObjectFinding;
                finding.FilterConditions = filterConditions.Copy();

                System.Type type = dt.Columns[columnName].DataType;
                
                bool notFound = true;
                // An existing condition on the column is narrowed to the value: Min and Max both
                // set for numbers, StartDate and EndDate for dates. Other types leave the
                // condition as it is.
                foreach (KeyValuePair<ParentItem, ChildItem> kvPair in finding.FilterConditions.Conditions)
                {
                    if (kvPair.Key.Name == columnName)
                    {
                        if (IsNumericType(type))
                        {
                            kvPair.Value.Min = Convert.ToDouble(dr[0]);
                            kvPair.Value.Max = Convert.ToDouble(dr[0]);
                        }
                        else if (type == typeof(System.DateTime))
                        {
                            kvPair.Value.StartDate = Convert.ToDateTime(dr[0]);
                            kvPair.Value.EndDate = Convert.ToDateTime(dr[0]);
                        }
                        notFound = false;
                        break;
                    }
                }

                // Without a condition, a new one is created by column type: a number range, a date
                // range, or a one-name list for text. Any other type throws.
                if (notFound)
                {
                    ParentItem pi = new ParentItem();
                    pi.Name = columnName;
                    ChildItem ci = new ChildItem();
                    if (IsNumericType(type))
                    {
                        pi.ValueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Number"];
                        ci.Min = Convert.ToDouble(dr[0]);
                        ci.Max = Convert.ToDouble(dr[0]);
                    }
                    else if (type == typeof(System.DateTime))
                    {
                        pi.ValueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Date"];
                        ci.StartDate = Convert.ToDateTime(dr[0]);
                        ci.EndDate = Convert.ToDateTime(dr[0]);
                    }
                    else if (type == typeof(System.String))
                    {
                        pi.ValueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Text"];
                        ci.NameList.Add(parentItemName);
                    }
                    else
                    {
                        throw new Exception("Invalid data type: " + type.ToString());
                    }
                    finding.FilterConditions.Conditions.Add(pi, ci);
                }

                LinqQuery lq = new LinqQuery(finding.FilterConditions, dt);
                finding.DataGridDataTable = lq.GenerateDataGridDataTable();

                if (finding.DataGridDataTable == null || finding.DataGridDataTable.Rows.Count < sampleSize)
                {
                    continue;
                }

                finding.Observations = finding.DataGridDataTable.Rows.Count;

                CreateFindingContents(finding);

                if (finding.FindingContents.Count > 0)
                {
                    findingList.Add(finding);
                }
            }

            return findingList;
        }

        /// <summary>
        /// Adds a distribution content for each completed numeric column of the finding's table.
        /// Column info comes from the project or else from parsing the header; if none is found,
        /// the method returns at once and keeps the contents already added.
        /// </summary>
        public void CreateFindingContents(Finding finding)
        {
            if (finding == null || finding.DataGridDataTable == null)
            {
                return;
            }

            List<string> completedNumericColumnList = GetCompletedNumericColumnList(finding.DataGridDataTable);
            foreach (DataColumn col in finding.DataGridDataTable.Columns)
            {
                if (completedNumericColumnList.Contains(col.ColumnName))
                {
                    ColumnInfo colInfo = ApplicationSpace.Workspace.Project.GetColumnInfoByColumnName(col.ColumnName);
                    if (colInfo == null)
                    {
                        colInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(col.ColumnName);
                    }

                    if (colInfo == null)
                    {
                        return;
                    }

                    DataType dataType = this.DataTypes.GetDataType(colInfo.UnitConversion.ValueTypeShortName);

                    if (DataTypes.IsNumericType(dataType.ValueType))
                    {
                        DataTable distributionDataTable = ApplicationSpace.Workspace.DistributionEngine.GenerateDistributionStatisticsTable(finding.DataGridDataTable, col.ColumnName);
                        if (distributionDataTable != null)
                        {
                            FindingContent findingContent = new FindingContent(finding.Id);
                            findingContent.Name = col.ColumnName;
                            findingContent.ColumnName = col.ColumnName;
                            findingContent.Kind = colInfo.UnitConversion.Kind;
                            // The content uses the Distribution method with Mean as its value, the
                            // standard deviation as its spread, and optimistic and pessimistic
                            // values derived from mean, standard deviation, min and max.
                            findingContent.Method = "Distribution";
                            findingContent.Type = "Mean";
                            findingContent.DistributionDataTable = distributionDataTable.Copy();
                            findingContent.Value = FindingValidationEngine.GetStatisticValue(findingContent.DistributionDataTable, findingContent.Type);
                            findingContent.StdEOrStdD = FindingValidationEngine.GetStatisticValue(findingContent.DistributionDataTable, "Standard Deviation");
                            double? mean = FindingValidationEngine.GetStatisticValue(findingContent.DistributionDataTable, "Mean");
                            double? min = FindingValidationEngine.GetStatisticValue(findingContent.DistributionDataTable, "Min");
                            double? max = FindingValidationEngine.GetStatisticValue(findingContent.DistributionDataTable, "Max");
                            findingContent.Optimistic = findingContent.CalculateOptimistic(mean, findingContent.StdEOrStdD, min);
                            findingContent.Pessimistic = findingContent.CalculatePessimistic(mean, findingContent.StdEOrStdD, max);

                            // one-for-one so one dgv control.
                            string key = ApplicationSpace.MainDataGridUserControl.GetDataGridView().Name;
                            // The main grid selection is recorded as row 0 of the content's
                            // column, so pushing the finding later can highlight it again.
                            DataGridViewControl dgv_dataGridControl = new DataGridViewControl();
                            dgv_dataGridControl.SelectedCells.Clear();
                            dgv_dataGridControl.Name = key;
                            DataGridViewControl.SelectedCellClass dgv_selectedCell = new DataGridViewControl.SelectedCellClass();
                            dgv_selectedCell.RowIndex = 0; // Row,
                            dgv_selectedCell.ColumnName = findingContent.ColumnName; // Column,
                            dgv_dataGridControl.SelectedCells.Add(dgv_selectedCell);
                            findingContent.DataGridViewControlDict.Add(key, dgv_dataGridControl);

                            key = ApplicationSpace.DistributionFinderUserControl.GetStatisticsDataGridView().Name;
                            DataGridViewControl dgv_statisticsControl = new DataGridViewControl();
                            dgv_statisticsControl.Name = key;
                            // The statistics grid selection points at the Data cell of the "Mean"
                            // row, and is stored only when exactly one such row exists.
                            DataRow[] dataRows = distributionDataTable.Select("[Statistics] = '" + findingContent.Type + "'");
                            if (dataRows.Length == 1)
                            {
                                DataGridViewControl.SelectedCellClass dgv_statisticSelectedCell = new DataGridViewControl.SelectedCellClass();
                                dgv_statisticSelectedCell.RowIndex = distributionDataTable.Rows.IndexOf(dataRows[0]); // Row,
                                dgv_statisticSelectedCell.ColumnName = "Data"; // Column,
                                dgv_statisticsControl.SelectedCells.Add(dgv_statisticSelectedCell);
                                findingContent.DataGridViewControlDict.Add(key, dgv_statisticsControl);
                            }

                            // The compliant range check and validation run before the content is
                            // stored, keyed by column name. The finding is marked invalid when the
                            // content is.
                            findingContent.TPRangeCompliant = ApplicationSpace.Workspace.GetTPRangeCompliant(findingContent.ColumnName, findingContent.Value);
                            ApplicationSpace.Workspace.ValidationEngine.ValidateTPRange(findingContent);

                            finding.FindingContents.Add(findingContent.Name, findingContent);
                            ApplicationSpace.Workspace.ValidationEngine.InvalidateFindingIfItsContentIsInValid(finding, findingContent);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns true when the last pushed content belongs to a project finding of the cost
        /// object type.
        /// </summary>
        public bool IsCostObjectFinding()
        {
            if (LastPushedFindingContent == null || ProjectFindings == null)
            {
                return false;
            }

            foreach (Finding finding in ProjectFindings)
            {
                if (LastPushedFindingContent.FindingId == finding.Id && finding.Type == FindingType.CostObjectFinding)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Returns true in the two transactional edit states when the current content is not
        /// default, or when the open findings control asks to replace. Without a current content,
        /// it returns false before the control is checked.
        /// </summary>
        public bool IsReplacingFinding()
        {
            if (m_findingContent == null)
            {
                return false;
            }

            if (ApplicationSpace.ApplicationState == ApplicationState.TransactionalEdit && !m_findingContent.IsDefault())
            {
                return true;
            }

            if (ApplicationSpace.ApplicationState == ApplicationState.TransactionalFullEdit && !m_findingContent.IsDefault())
            {
                return true;
            }

            if (ApplicationSpace.OpenFindingsUserControl.ReplaceFinding)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Saves the data set through the database engine. When asked, it also registers the data
        /// set with the command-line tool in the install directory. Missing findings, info, path or
        /// categories make it return without saving.
        /// </summary>
        public void SaveDataSetToDatabase(DataSetDBInfo dataSetDBInfo, DataTable dt, Findings findings, Categories categories, bool addToTruePlanningDB)
        {
            if (findings == null || dataSetDBInfo == null || string.IsNullOrEmpty(dataSetDBInfo.FullPath) || categories == null)
            {
                return;
            }

            m_databaseEngine.SaveDataSetToDatabase(dataSetDBInfo, dt, findings, categories);

            if (addToTruePlanningDB)
            {
                string tpInstallDir = GlobalDefinitions.GetTruePlanningInstallDirPath();
                string tpToolPath = System.IO.Path.Combine(tpInstallDir, "TPTool.exe");

                if (string.IsNullOrEmpty(tpInstallDir))
                {
                    throw new Exception("Can't find 'InstallDir' in registry.");
                }

                if (!System.IO.File.Exists(tpToolPath))
                {
                    throw new Exception("Can't find TPTool.exe in this directory: " + tpToolPath);
                }

                ProcessStartInfo startInfo;
                ProcessWindowStyle windowStyle = ProcessWindowStyle.Normal;
                windowStyle = ProcessWindowStyle.Hidden;
                // The path is wrapped in double quotes so that paths with spaces reach the tool as
                // one argument after "AddDataSet -f".
                string cmdArg = "AddDataSet -f \"" + dataSetDBInfo.FullPath + "\"";

                startInfo = new ProcessStartInfo(tpToolPath, cmdArg)
                {
                    CreateNoWindow = false,
                    UseShellExecute = true,
                    WindowStyle = windowStyle,
                    WorkingDirectory = tpInstallDir
                };

                Process process = Process.Start(startInfo);

                if (process == null)
                {
                    throw new ApplicationException("Error in RunShell " + startInfo.FileName + startInfo.Arguments);
                }

                // The wait limit is 1 × 3600 × 1000 = 3,600,000 ms. Running past it, or a non-zero
                // exit code, throws an ApplicationException naming the command.
                int TIMEOUT_IN_MILLISEC = (1 * 3600 * 1000);      // 3600 secs (1 hr)
                bool bResult = process.WaitForExit(TIMEOUT_IN_MILLISEC);
                if (bResult == false)
                {
                    throw new ApplicationException("Timeout ( >1 hr. ) in RunShell " + process.StartInfo.FileName + process.StartInfo.Arguments);
                }

                int exitCode = process.ExitCode;
                if (exitCode != 0)
                {
                    throw new ApplicationException("Error " + exitCode + " in RunShell " + process.StartInfo.FileName + process.StartInfo.Arguments);
                }
            }
        }

        /// <summary>
        /// With CreateCostObjectFindingOnly set, a cost object finding with the same filter
        /// conditions is reused, or a new cost object finding is made. Otherwise a new finding of
        /// default type is returned.
        /// </summary>
        public Finding GetNewOrExistingCostObjectFinding()
        {
            Finding newFinding = null;

            if (ApplicationSpace.ApplicationOptions.CreateCostObjectFindingOnly)
            {
                newFinding = GetCotObjectFindingWithTheSameFilterConditions();
                if (newFinding == null)
                {
                    newFinding = new Finding();
                    newFinding.Type = FindingType.CostObjectFinding;
                }
            }
            else
            {
                newFinding = new Finding();
            }

            return newFinding;
        }

        /// <summary>
        /// Returns the first non-input finding whose filter conditions equal the tree view's
        /// conditions, or null when there is none.
        /// </summary>
        public Finding GetCotObjectFindingWithTheSameFilterConditions()
        {
            foreach (Finding finding in ProjectFindings)
            {
                if (finding.Type != FindingType.InputFinding)
                {
                    if (finding.FilterConditions.Equals(TreeViewFilterConditions))
                    {
                        return finding;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// For a known finding, other findings with the new name count as duplicates. For an
        /// unknown id, any finding with that name does. Names are compared case-sensitively.
        /// </summary>
        public bool HasDuplicatedFindingName(Guid findingId, string newFindingName)
        {
            Finding finding = GetFinding(findingId);

            if (finding != null)
            {
                foreach (Finding finding2 in ApplicationSpace.Workspace.ProjectFindings)
                {
                    if (finding2.Id != finding.Id && finding2.Name == newFindingName)
                    {
                        return true;
                    }
                }
            }
            else
            {
                foreach (Finding finding2 in ApplicationSpace.Workspace.ProjectFindings)
                {
                    if (finding2.Name == newFindingName)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Reports whether another content of the finding already uses the column name, or the
        /// content being checked uses it itself. An unknown finding or no match returns None.
        /// </summary>
        public GlobalDefinitions.CreateFindingValidationErrorEnum CheckDuplicatedFindingContentColumnName(Guid findingId, Guid findingContentId, string newFindingContentColumnName)
        {
            Finding finding = GetFinding(findingId);

            if (finding != null)
            {
                foreach (DictionaryEntry de in finding.FindingContents)
                {
                    FindingContent fc = (FindingContent)de.Value;
                    if (fc.ColumnName == newFindingContentColumnName)
                    {
                        if (fc.Id == findingContentId)
                        {
                            return GlobalDefinitions.CreateFindingValidationErrorEnum.DuplicatedFCColumnNameSameFC;
                        }
                        else
                        {
                            return GlobalDefinitions.CreateFindingValidationErrorEnum.DuplicatedFCColumnNameDifferentFC;
                        }
                    }
                }
            }

            return GlobalDefinitions.CreateFindingValidationErrorEnum.None;
        }

        /// <summary>
        /// Clamps the tree view filter to each grid column's compliant range. It reassigns the
        /// filter only when something changed, so listeners are notified and the project is marked
        /// dirty once.
        /// </summary>
        public void AutoFilterColumns()
        {
            if (m_dataGridDataTable == null || m_dataGridDataTable.Columns.Count == 0)
            {
                return;
            }

            bool filterConditionChanged = false;

            foreach (DataColumn col in m_dataGridDataTable.Columns)
            {
                if (AutoFilterColumn(col.ColumnName, m_treeViewFilterConditions))
                {
                    filterConditionChanged = true;
                }
            }

            if (filterConditionChanged)
            {
                TreeViewFilterConditions = m_treeViewFilterConditions;
            }
        }

        /// <summary>
        /// Fits a column's filter to its compliant range. The column must be known and both bounds
        /// must be numbers, and only double and long types are accepted; others throw. It returns
        /// true when the filter changed.
        /// </summary>
        public bool AutoFilterColumn(string columnName, FilterConditions filterConditions)
        {
            if (string.IsNullOrWhiteSpace(columnName) || filterConditions == null)
            {
                return false;
            }

            if (!ApplicationSpace.Workspace.Project.MangledColumnNameColInfos.ContainsKey(columnName.ToLower()))
            {
                return false;
            }

            ColumnInfo columnInfo = ApplicationSpace.Workspace.Project.MangledColumnNameColInfos[columnName.ToLower()];
            if (double.IsNaN(columnInfo.TPCompliantMin) || double.IsNaN(columnInfo.TPCompliantMax))
            {
                return false;
            }

            bool hasChanged = false;

            ParentItem pi = new ParentItem();

            pi.Name = columnInfo.Name;

            int valueType = DataTypes.GetDataType(columnInfo.UnitConversion.ValueTypeShortName).ValueType;
            IntrinsicTypeEnum iType = DataTypes.ValueTypeToIntrinsicTypeDict[valueType];
            if (iType == IntrinsicTypeEnum.Double || iType == IntrinsicTypeEnum.Long)
            {
                pi.ValueType = DataTypes.ShortNameToValueTypeDict["Number"];
            }
            else
            {
                throw new Exception("Invalid data type: " + columnInfo.UnitConversion.ValueTypeShortName);
            }

            // With no condition for the column, the full compliant range is added. With one, only
            // bounds that are set are tightened. For example, a range of [10, 500] turns [0, 1000]
            // into [10, 500], while a lone Min of 20 stays as it is.
            if (!filterConditions.Conditions.ContainsKey(pi))
            {
                ChildItem ci = new ChildItem();
                ci.Min = columnInfo.TPCompliantMin;
                ci.Max = columnInfo.TPCompliantMax;
                filterConditions.Conditions.Add(pi, ci);
                hasChanged = true;
                return hasChanged;
            }

            ChildItem childItem = filterConditions.Conditions[pi];
            if (childItem.Min.HasValue)
            {
                if (childItem.Min.Value < columnInfo.TPCompliantMin)
                {
                    childItem.Min = columnInfo.TPCompliantMin;
                    hasChanged = true;
                }
            }

            if (childItem.Max.HasValue)
            {
                if (childItem.Max.Value > columnInfo.TPCompliantMax)
                {
                    childItem.Max = columnInfo.TPCompliantMax;
                    hasChanged = true;
                }
            }

            return hasChanged;
        }

        /// <summary>
        /// Converts the default input definition's minimum and maximum into the column's own units.
        /// The source unit is the part of the definition's Units before the first ':', so "kg:lb"
        /// gives "kg". Missing info, id or definition gives null.
        /// </summary>
        public Tuple<double, double> GetTPCompliantMinMaxTuple(ColumnInfo columnInfo)
        {
            if (columnInfo == null)
            {
                return null;
            }

            if (columnInfo.DefaultCostObjectInputDefinitionId == string.Empty)
            {
                return null;
            }

            CostObjectInputDefinition coi = this.CostObjectInputDefinitions.GetCostObjectInputDefinition(columnInfo.DefaultCostObjectInputDefinitionId);
            if (coi == null)
            {
                return null;
            }

            double minConverted;
            double maxConverted;

            UnitConversion dstnUNC = columnInfo.UnitConversion;
            UnitConversion srcUNC = new UnitConversion();
            srcUNC.ValueTypeShortName = columnInfo.UnitConversion.ValueTypeShortName;

            if (coi.Units != string.Empty)
            {
                string[] unitsArray = coi.Units.Split(':');
                if (unitsArray.Length > 0)
                {
                    srcUNC.Unit = unitsArray[0];
                }
            }

            // For currencies, the source country and economic year come from lookups with the
            // fixed code 840, applied only when both lookups succeed.
            if (DataTypes.IsCurrency(srcUNC.ValueTypeShortName))
            {
                Country c = this.Countries.GetCountry(840);
                Escalation esc = this.Escalations.GetEscalation(840);
                if (c != null && esc != null)
                {
                    srcUNC.CountryCode = c.CountryCode;
                    srcUNC.EconomicBaseYear = new System.DateTime(esc.EconomicYear, 1, 1);
                }
            }

            srcUNC.Kind = columnInfo.UnitConversion.Kind;
            srcUNC.Value = coi.MinValue;
            ApplicationSpace.DataUnitConversionEngine.ConvertUnits(srcUNC, dstnUNC);
            minConverted = System.Convert.ToDouble(dstnUNC.Value);

            srcUNC.Value = coi.MaxValue;
            ApplicationSpace.DataUnitConversionEngine.ConvertUnits(srcUNC, dstnUNC);
            maxConverted = System.Convert.ToDouble(dstnUNC.Value);

            return (new Tuple<double, double>(minConverted, maxConverted));
        }

        /// <summary>
        /// Returns Unknown when the value or the column's compliant range is missing. Otherwise the
        /// bounds are inclusive: with [10, 500], 10 and 500 pass and 501 fails.
        /// </summary>
        public TPRangeCheckEnum GetTPRangeCompliant(string columnName, System.Nullable<double> value)
        {
            if (!value.HasValue)
            {
                return TPRangeCheckEnum.Unknown;
            }

            ColumnInfo columnInfo = this.Project.GetColumnInfoByColumnName(columnName);

            if (columnInfo == null || !columnInfo.HasTPCompliantRangeDefined())
            {
                return TPRangeCheckEnum.Unknown;
            }

            if (value.Value < columnInfo.TPCompliantMin || value.Value > columnInfo.TPCompliantMax)
            {
                return TPRangeCheckEnum.Failed;
            }

            return TPRangeCheckEnum.Pass;
        }

        /// <summary>
        /// Collects every invalid content of every invalid finding and deletes them in one batch,
        /// so the project is marked dirty and listeners are told once. A null or empty list does
        /// nothing.
        /// </summary>
        public void RemoveInvalidFindingContents(Collection<Finding> findings)
        {
            if (findings == null || findings.Count == 0)
            {
                return;
            }

            List<FindingContent> findingContentToDelete = new List<FindingContent>();

            foreach (Finding finding in findings)
            {
                if (!finding.UpdateValidation.IsValid())
                {
                    foreach (DictionaryEntry de in finding.FindingContents)
                    {
                        FindingContent findingContent = (FindingContent)de.Value;
                        if (!findingContent.UpdateValidation.IsValid())
                        {
                            findingContentToDelete.Add(findingContent);
                        }
                    }
                }
            }

            ApplicationSpace.Workspace.DeleteFindingContents(findingContentToDelete);
        }

        public void ApplyTPRanges(Collection<Finding> findings)
        {
            if (findings == null || findings.Count == 0)
            {
                return;
            }

            // key == Finding Id,
            // value == List of finding contents.
            Dictionary<Guid, List<FindingContent>> idToFindingContentDict = new Dictionary<Guid, List<FindingContent>>();

            // A finding qualifies only when each of its invalid contents has exactly one error and
            // that error is out of range. A content with any other error excludes the whole
            // finding.
            foreach (Finding finding in findings)
            {
                if (!finding.UpdateValidation.IsValid())
                {
                    bool allInvalid = true;
                    List<FindingContent> invalidFindingContentList = new List<FindingContent>();
                    foreach (DictionaryEntry de in finding.FindingContents)
                    {
                        FindingContent findingContent = (FindingContent)de.Value;
                        if (!findingContent.UpdateValidation.IsValid())
                        {
                            if (findingContent.UpdateValidation.ValidationErrors.Count == 1 && findingContent.UpdateValidation.ValidationErrors[0].Error == UpdateValidationErrorEnum.OutOfTruePlanningRange)
                            {
                                invalidFindingContentList.Add(findingContent);
                            }
                            else
                            {
                                allInvalid = false;
                                break;
                            }
                        }
                    }

                    if (allInvalid)
                    {
                        idToFindingContentDict.Add(finding.Id, invalidFindingContentList);
                    }
                }
            }

            if (idToFindingContentDict.Count > 0)
            {
                Collection<Finding> updatedFindings = new Collection<Finding>();
                foreach (Guid findingId in idToFindingContentDict.Keys)
                {
                    Finding finding = ApplicationSpace.Workspace.ProjectFindings.GetFinding(findingId);
                    foreach (FindingContent fc in idToFindingContentDict[findingId])
                    {
                        // Distribution contents keep their finding and have its filter clamped to
                        // the compliant range instead. Other contents are deleted without events.
                        if (fc.Method == FindingMethodDict[FindingMethodEnum.Distribution])
                        {
                            ApplicationSpace.Workspace.AutoFilterColumn(fc.ColumnName, finding.FilterConditions);
                        }
                        else
                        {
                            ApplicationSpace.Workspace.DeleteFindingContentCore(fc);
                        }
                    }
                    Finding updatedFinding = ApplicationSpace.Workspace.ProjectFindings.GetFinding(findingId);
                    if (updatedFinding != null)
                    {
                        updatedFindings.Add(finding);
                    }
                }

                // The affected findings are revalidated with range checks turned off, which also
                // raises OnFindingUpdated and refreshes the Findings page.
                ApplicationSpace.Workspace.UpdateExistingFindings(updatedFindings, false);
            }
        }

        /// <summary>
        /// Returns a table with only the given columns, dropping rows that have an empty cell in a
        /// known column or a zero the column's input definition rules out. It returns null when no
        /// rows remain or the input is null.
        /// </summary>
        public DataTable RemoveEmptyOrZeroValues(DataTable sourceDataTable, string[] columnNames)
        {
            if (sourceDataTable == null || columnNames.Length == 0)
            {
                return null;
            }

            // ToTable with distinct set to false keeps every row, including duplicates.
            DataTable dt = new DataView(sourceDataTable).ToTable(false, columnNames);

            HashSet<DataRow> rowsToRemove = new HashSet<DataRow>();

            foreach (DataColumn dc in dt.Columns)
            {
                ColumnInfo ci = ApplicationSpace.Workspace.Project.GetColumnInfoByColumnName(dc.ColumnName);

                if (ci == null)
                {
                    continue;
                }

                CostObjectInputDefinition coid = ApplicationSpace.Workspace.CostObjectInputDefinitions.GetCostObjectInputDefinition(ci.DefaultCostObjectInputDefinitionId);

                foreach (DataRow dr in dt.Rows)
                {
                    if (dr[dc] == DBNull.Value || dr[dc].ToString().Length == 0)
                    {
                        rowsToRemove.Add(dr);
                        continue;
                    }

                    if (coid != null)
                    {
                        double value = 0;
                        if (double.TryParse(dr[dc].ToString(), out value))
                        {
                            if (value == 0 && coid.AllowZero != 0)
                            {
                                rowsToRemove.Add(dr);
                            }
                        }
                    }
                }
            }

            // Rows are removed only after the scan, because a DataTable cannot lose rows while its
            // rows are being enumerated. The HashSet removes a row that fails in several columns
            // only once.
            foreach (DataRow dr in rowsToRemove)
            {
                dt.Rows.Remove(dr);
            }

            if (dt.Rows.Count == 0)
            {
                return null;
            }

            return dt;
        }

        /// <summary>
        /// The two equation events carry MyEventArgs, holding either a finding content or the
        /// trendline flags. The other handler types take plain EventArgs.
        /// </summary>
        public delegate void AddFindingEquationEventHandler(object sender, MyEventArgs e);

        public delegate void AddFindingEventHandler(object sender, EventArgs e);

        public delegate void DataGridViewDataSourceChangedEventHandler(object sender, EventArgs e);

        public delegate void DependencyFinderOptionsChangedEventHandler(object sender, EventArgs e);

        public delegate void DistributionDataGridViewDataSourceChangedEventHandler(object sender, EventArgs e);

        public delegate void DitributionFinderOptionsChangedEventHandler(object sender, EventArgs e);

        public delegate void FindingAddedEventHandler(object sender, EventArgs e);

        public delegate void FindingContentDeletedEventHandler(object sender, EventArgs e);

        public delegate void FindingDeletedEventHandler(object sender, EventArgs e);

        public delegate void FindingEditedEventHandler(object sender, EventArgs e);

        public delegate void FindingUpdatedEventHandler(object sender, EventArgs e);

        public delegate void ImportExcelFinishedEventHandler(object sender, EventArgs e);

        public delegate void OnRibbonBarHomeTabCalibrationGroupOptionsChangedEventHandler(object sender, EventArgs e);

        public delegate void OnRibbonBarHomeTabFindingGroupOptionsChangedEventHandler(object sender, EventArgs e);

        public delegate void OpenClickedEventHandler(object sender, EventArgs e);

        public delegate void PostAddFindingEquationEventHandler(object sender, MyEventArgs e);

        public delegate void ProjectChangedEventHandler(object sender, EventArgs e);

        public delegate void PushFindingToControlsEventHandler(object sender, EventArgs e);

        public delegate void RibbonBarHomeTabOptionsChangedEventHandler(object sender, EventArgs e);

        public delegate void RibbonBarViewTabOptionsChangedEventHandler(object sender, EventArgs e);

        public delegate void TreeViewCategoryDataTableChangedEventHandler(object sender, EventArgs e);

        public delegate void TreeViewFilterConditionsChangedEventHandler(object sender, EventArgs e);

        public delegate void TreeViewPropertyDataTableChangedEventHandler(object sender, EventArgs e);

        public delegate void UpdateMenuStatesEventHandler(object sender, EventArgs e);
    }
}

/*
 * Main window that loads a project's data into an embedded SpreadsheetGear workbook view, opens
 * the settings dialogs, saves the configuration back to the project, and writes report and
 * BelroTix export files. Dialogs report back by setting the public *Result properties, and each
 * setter starts the next step, such as DataSourceViewResult = true leading to DataSourceConfirmed
 * and then GetData. In the TrueBOE owner mode, data loading and report creation run on two
 * BackgroundWorkers. In TrueBOEFixture mode they run synchronously, and no dialog is shown. Both
 * engines share one ReportDataSource and one ReportConfiguration, which InitializeEngines creates
 * on the first Open. Every data load ends in CreateReportFiles, which goes on to build a report
 * only while _createButtonClicked is set.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using TrueBOE.Model;
using TrueBOE.Views;
using Microsoft.Windows.Controls.Ribbon;
using Microsoft.WindowsAPICodePack.Dialogs;
using Serilog;
using SpreadsheetGear;
using System.Windows.Controls.Primitives;
using Microsoft.WindowsAPICodePack.Controls;
using System.Windows.Threading;

namespace TrueBOE
{
    /// <summary>
    /// Main class for the TrueBOE application.
    /// </summary> 
    /// <remarks>Don't do any error throwing or catching in backgroundwork that's called from it. it will throw back to the caller, and reset the background worker.</remarks>
    public partial class MainWindow : Window
    {
        #region Data Members

        /// <summary>
        /// Ensures GetData subscribes the data worker's three handlers only once; without it every
        /// load would add another set and each event would run its handler repeatedly.
        /// </summary>
        private bool _getDataBackgroundWorkerSet = false;
        /// <summary>
        /// Same one-time subscription guard for the report worker, checked in CreateReportFiles.
        /// </summary>
        private bool _generateReportBackgroundWorkerSet = false;
        /// <summary>
        /// Set by CreateButtonClicked and cleared by CreateReportFilesCompleted, or by
        /// CreateReportsCore when no report path was chosen. GetDataCompletedCore →
        /// CreateReportFiles reads it to decide whether a report follows the data load, and the
        /// SaveWordExcel branch of SaveReportDialogResult requires it.
        /// </summary>
        private bool _createButtonClicked = false;

        /// <summary>
        /// object to hold the major. 
        /// </summary> 
        private DataEngine _dataEngine;

        /// <summary>
        /// hold the reference to the report engine.
        /// </summary>
        private ReportEngine _reportEngine;

        /// <summary>
        /// hold the ReportDataSource instance.
        /// </summary>
        private ReportDataSource _reportDataSource;
        /// <summary>
        /// hold the ReportConfiguration instance.
        /// </summary>
        private ReportConfiguration _reportConfiguration;

        /// <summary>
        /// Makes InitializeEngines run once, so later Opens reuse the same engines, data source and
        /// configuration.
        /// </summary>
        private bool _initialized = false;

        private DataSourceView _dataSourceView;
        /// <summary>
        /// Written through DataSourceViewResult, whose setter starts the data load; the dialog
        /// receives this window in its constructor for that purpose.
        /// </summary>
        private System.Nullable<bool> _dataSourceViewResult;

        private OptionsView _optionsView;
        private System.Nullable<bool> _optionsViewResult;

        public GlobalSettingsView _globalSettingsView;
        private System.Nullable<bool> _globalSettingsViewResult;

        public DetailedSettingsView _detailedSettingsView;
        private System.Nullable<bool> _detailedSettingsViewResult;

        private AboutView _aboutView;
        private HelpView _helpView;

        /// <summary>
        /// Passed to DataEngine in InitializeEngines and to Global.BackgroundWorkerReportProgress
        /// in GetDataCore; its handlers are attached lazily in GetData.
        /// </summary>
        private BackgroundWorker _getDataBackGroundWorker = new BackgroundWorker();
        /// <summary>
        /// Passed to ReportEngine in InitializeEngines; its handlers are attached lazily in
        /// CreateReportFiles.
        /// </summary>
        private BackgroundWorker _generateReportBackGroundWorker = new BackgroundWorker();

        /// <summary>
        /// Written through SaveFileDialogResult, whose setter saves to the chosen file when the
        /// value is true.
        /// </summary>
        private System.Nullable<bool> _saveFileDialogResult;
        /// <summary>
        /// Written through SaveMessgeBoxResult, whose setter always runs SaveCore.
        /// </summary>
        private MessageBoxResult _saveMessgeBoxResult;

        /// <summary>
        /// Written through SaveReportDialogResult, whose setter picks report creation or BelroTix
        /// export from the dialog's action tag.
        /// </summary>
        private CommonFileDialogResult _saveReportDialogResult;

        #endregion //Data Members

        #region Constructors

        /// <summary>
        /// The constructor for MainWindow.
        /// </summary>
        public MainWindow()
        {
            // Must run before anything touches the named controls such as rbOpen, wbViewMain or
            // statStep.
            InitializeComponent();

            // The message box is a shared Global instance, so this subscription is removed again
            // in MWindow_Closing; the handler reacts only to the SaveOptions action.
            Global.TrueBOEMessageBox.OnMessageBoxButtonClicked += new TrueBOEMessageBox.MessageBoxButtonClickedEventHandler(TrueBOEMessageBox_OnMessageBoxButtonClicked);

        }

        #endregion //Constructors

        #region Properties

        public DataSourceView DataSourceView
        {
            get { return _dataSourceView; }
            set { _dataSourceView = value; }
        }

        /// <summary>
        /// Set by the data source window; proceeds when confirmed.
        /// </summary>
        public System.Nullable<bool> DataSourceViewResult
        {
            get { return _dataSourceViewResult; }
            set
            {
                _dataSourceViewResult = value;
                // Only true proceeds; false or null, as from a cancelled dialog, stores the value
                // and changes nothing else.
                if (_dataSourceViewResult == true)
                {
                    this.DataSourceConfirmed();
                }
            }
        }

        public OptionsView OptionsView
        {
            get { return _optionsView; }
            set { _optionsView = value; }
        }

        /// <summary>
        /// Set by the options window; applies the options when confirmed.
        /// </summary>
        public System.Nullable<bool> OptionsViewResult
        {
            get { return _optionsViewResult; }
            set
            {
                _optionsViewResult = value;
                if (_optionsViewResult == true)
                {
                    this.OptionsConfirmed();
                }
                // The buttons are refreshed whether or not the options were confirmed.
                this.EnableDisableControls(false);
            }
        }

        public GlobalSettingsView GlobalSettingsView
        {
            get { return _globalSettingsView; }
            set { _globalSettingsView = value; }
        }

        /// <summary>
        /// Set by the global settings window; applies the settings when confirmed.
        /// </summary>
        public System.Nullable<bool> GlobalSettingsViewResult
        {
            get { return _globalSettingsViewResult; }
            set
            {
                _globalSettingsViewResult = value;
                // Only true applies the settings; any other value is just stored.
                if (_globalSettingsViewResult == true)
                {
                    this.GlobalSettingsConfirmed();
                }
            }
        }

        public DetailedSettingsView DetailedSettingsView
        {
            get { return _detailedSettingsView; }
            set { _detailedSettingsView = value; }
        }

        /// <summary>
        /// Set by the detailed settings window; applies the settings when confirmed.
        /// </summary>
        public System.Nullable<bool> DetailedSettingsViewResult
        {
            get { return _detailedSettingsViewResult; }
            set
            {
                _detailedSettingsViewResult = value;
                // Only true marks the configuration for a rerun and rebuilds the column type map.
                if (_detailedSettingsViewResult == true)
                {
                    this.DetailedSettingsChangesConfirmed();
                }
            }
        }

        public AboutView AboutView
        {
            get { return _aboutView; }
            set { _aboutView = value; }
        }

        public HelpView HelpView
        {
            get { return _helpView; }
            set { _helpView = value; }
        }

        #endregion //Properties

        #region Event Handlers

        /// <summary>
        /// Get notified when the user clicks on a command button on a message box.
        /// </summary> 
        private void TrueBOEMessageBox_OnMessageBoxButtonClicked(object sender, EventArgs e)
        {
            // One message box serves several prompts, so the action tag set in SaveButtonClicked
            // is what marks this click as the answer to the save confirmation.
            if (Global.TrueBOEMessageBox.MessageBoxActionEnum == Global.MessageBoxActionEnum.SaveOptions)
            {
                // Goes through the property rather than the field so that SaveCore runs.
                this.SaveMessgeBoxResult = Global.TrueBOEMessageBox.MessageBoxResult;
            }
        }

        /// <summary>
        /// Show the license information.
        /// If not valid, close.
        /// </summary> 
        private void MWindow_Loaded(object sender, RoutedEventArgs e)
        {
            // An invalid license ends the application before any button is enabled; with a valid
            // one and no data loaded yet, EnableDisableControls(false) enables only Open, the
            // formula bar and the workbook view.
            if (CheckLicense())
            {
                this.EnableDisableControls(false);
            }
            else
            {
                if (Application.Current != null)
                {
                    // Application.Current can be null when the window runs without a WPF
                    // application object, so the shutdown is skipped then.
                    Application.Current.Shutdown();
                }
            }
        }

        /// <summary>
        /// the method that handles main form closing event.
        /// </summary>
        private void MWindow_Closing(object sender, CancelEventArgs e)
        {
            // The help window is shown modelessly and kept for reuse by HelpButtonClicked, so it
            // must be closed here; CloseWindow is set on it before Close.
            if (_helpView != null)
            {
                _helpView.CloseWindow = true;
                _helpView.Close();
            }

            if (_dataEngine != null)
            {
                // Only an engine created by a previous Open is closed.
                _dataEngine.Close();
            }

            // The workers and shared objects are only dereferenced here.
            _getDataBackGroundWorker = null;
            _generateReportBackGroundWorker = null;

            _reportEngine = null;
            _dataEngine = null;
            _reportDataSource = null;
            _reportConfiguration = null;

            // A new delegate for the same target and method compares equal, so this removes the
            // handler added in the constructor.
            Global.TrueBOEMessageBox.OnMessageBoxButtonClicked -= new TrueBOEMessageBox.MessageBoxButtonClickedEventHandler(TrueBOEMessageBox_OnMessageBoxButtonClicked);
        }

        /// <summary>
        /// called when the open button is clicked.
        /// </summary>
        private void Open_Click(object sender, RoutedEventArgs e)
        {
            this.OpenButtonClicked();
        }

        /// <summary>
        /// called when the options button is clicked.
        /// </summary>
        private void Options_Click(object sender, RoutedEventArgs e)
        {
            this.OptionsButtonClicked();
        }


        /// <summary>
        /// called when the detailed settings button is clicked.
        /// </summary>
        private void DetailedSettings_Click(object sender, RoutedEventArgs e)
        {
            this.DetailedSettingsButtonClicked();
        }


        /// <summary>
        /// called when the global settings button is clicked.
        /// </summary>
        private void GlobalSettings_Click(object sender, RoutedEventArgs e)
        {
            this.GlobalSettingsButtonClicked();
        }

        /// <summary>
        /// called when the save button is clicked.
        /// </summary>
        private void Save_Click(object sender, RoutedEventArgs e)
        {
            this.SaveButtonClicked();
        }

        /// <summary>
        /// called when the Create button is clicked.
        /// </summary>
        private void Create_Click(object sender, RoutedEventArgs e)
        {
            this.CreateButtonClicked();
        }

        /// <summary>
        /// called when the BelroTix button is clicked.
        /// </summary>
        private void BelroTix_Click(object sender, RoutedEventArgs e)
        {
            this.BelroTixButtonClicked();
        }

        /// <summary>
        /// called when the About button is clicked.
        /// </summary>
        private void About_Click(object sender, RoutedEventArgs e)
        {
            this.AboutButtonClicked();
        }

        /// <summary>
        /// called when the Help button is clicked.
        /// </summary>
        private void Help_Click(object sender, RoutedEventArgs e)
        {
            this.HelpButtonClicked();
        }

        #endregion //Event Handlers

        #region Implementation

        private void InitializeEngines()
        {
            // Later calls return at once, so the configuration and data source live for the whole
            // session.
            if (_initialized)
            {
                return;
            }
 
            _reportConfiguration = new ReportConfiguration();
            _reportDataSource = new ReportDataSource();
            // Both engines get the same data source and configuration objects, so what DataEngine
            // loads is what ReportEngine reads; each also gets its own worker.
            _dataEngine = new DataEngine(_reportDataSource, _reportConfiguration, _getDataBackGroundWorker);
            _reportEngine = new ReportEngine(_reportDataSource, _reportConfiguration, _generateReportBackGroundWorker);
            
            _initialized = true;
        }

        private bool CheckLicense()
        {
            // A non-empty error message is the only sign of an invalid license checked here.
            if (!String.IsNullOrEmpty(Global.LicenseInfo.ErrorMessage))
            {
                Global.TrueBOEMessageBox.Show(Global.LicenseInfo.ErrorMessage, "Invalid License", MessageBoxButton.OK, MessageBoxImage.Error);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Enable or disable controls. 
        /// </summary> 
        private void EnableDisableControls(bool disableButtons)
        {
            // true disables everything, including the workbook view, for the length of a load,
            // save, export or report run; false re-derives each button from the current data and
            // configuration.
            if (disableButtons)
            {
                this.rbOpen.IsEnabled = false;
                this.rbCreate.IsEnabled = false;
                this.rbBelroTix.IsEnabled = false;
                this.rbOptions.IsEnabled = false;
                this.rbCER.IsEnabled = false;
                this.rbWBS.IsEnabled = false;
                this.rbSave.IsEnabled = false;

                this.myFormulaBar.IsEnabled = false;
                this.wbViewMain.IsEnabled = false;

                return;
            } 

            this.rbOpen.IsEnabled = true;
            this.myFormulaBar.IsEnabled = true;

            this.wbViewMain.IsEnabled = true;
            // The workbook view's context menu is removed each time controls are enabled.
            this.wbViewMain.ContextMenu = null;

            // Until a project is loaded only Open and the workbook view are usable.
            if (_reportDataSource == null || _reportDataSource.IsDataSourceNull())
            {
                this.rbCreate.IsEnabled = false;
                this.rbOptions.IsEnabled = false;
                this.rbCER.IsEnabled = false;
                this.rbWBS.IsEnabled = false;
                this.rbSave.IsEnabled = false;
                this.rbBelroTix.IsEnabled = false;

            }
            else
            {
                // Create, CER, WBS and BelroTix depend on the configuration through DataEngine's
                // static checks, while Options and Save are always available once data exists.
                this.rbCreate.IsEnabled = DataEngine.ShouldEnableCreateButton(_reportConfiguration);
                this.rbOptions.IsEnabled = true; 
                this.rbCER.IsEnabled = DataEngine.ShouldEnableGlobalSettingsButton(_reportConfiguration);
                this.rbWBS.IsEnabled = DataEngine.ShouldEnableDetailSettingsButton(_reportConfiguration);
                this.rbSave.IsEnabled = true; 
                this.rbBelroTix.IsEnabled = DataEngine.ShouldEnableBelroTixButton(_reportConfiguration);
            }
        }
        #endregion //Implementation
 
        #region Control Buttons
        /// <summary>
        /// perform the open button click logic.
        /// </summary> 
        private void OpenButtonClicked()
        {
             Log.Information("The Open button is clicked.");

            try
            {
                // Creates the engines lazily on the first Open; the options and settings windows
                // use them, which is why their buttons stay disabled until data is loaded.
                this.InitializeEngines();
 
                // The view receives this window so it can set DataSourceViewResult when it closes.
                _dataSourceView = new DataSourceView(_dataEngine, _reportConfiguration, this);
                _dataSourceView.Owner = this;
                _dataSourceView.WindowStartupLocation = WindowStartupLocation.CenterOwner;
                // In any other owner mode the dialog is built but not shown, and the follow-up
                // runs only when DataSourceViewResult is set from outside.
                if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOE)
                {
                    _dataSourceView.ShowDialog();
                }
            }
            catch (Exception ex)
            {
                // Empties the data tables after a failure so no partly loaded data stays behind.
                _reportDataSource.ClearDataTables();
                Log.Error(ex, "Can't open project file.");
                Global.TrueBOEMessageBox.Show("Error: " + ex.ToString());
            }
        }

        /// <summary> 
        /// the data source is confirmed.
        /// Retrieve the data of the selected project.
        /// </summary> 
        private void DataSourceConfirmed()
        {
            // The wait cursor stays on until GetDataCompletedCore, CreateReportFiles or
            // CreateReportFilesCompleted sets it back.
            this.Cursor = Cursors.Wait;

            this.SetStatus("");

            // Captured before GetData clears the data source, so the name can be restored below
            // when the dialog produced none.
            string currentProjectFileName = _reportDataSource.ProjectFileName;

            // In TrueBOE mode this returns as soon as the worker starts, so ProjectFileName is
            // assigned below while the load still runs. In Fixture mode it is assigned only after
            // the load, and any report, have finished.
            this.GetData();

            // The test is against String.Empty only, so a null name from the dialog takes this
            // first branch.
            if(_dataSourceView.ProjectFileName != String.Empty)
            {
                _reportDataSource.ProjectFileName = _dataSourceView.ProjectFileName;
            }
            else
            {
                _reportDataSource.ProjectFileName = currentProjectFileName;
            }
        }


        /// <summary>
        /// perform the options button click logic.
        /// </summary> 
        private void OptionsButtonClicked()
        {
             Log.Information("The Options button is clicked.");

            try
            {
                // The view receives _dataEngine and this window; it reports back through
                // OptionsViewResult.
                _optionsView = new OptionsView(_dataEngine, this);
                _optionsView.Owner = this;
                _optionsView.WindowStartupLocation = WindowStartupLocation.CenterOwner;
                if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOE)
                {
                    _optionsView.ShowDialog();
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex, "Can't open Options window.");
                Global.TrueBOEMessageBox.Show("Error: " + ex.ToString());
            }
        }

        private void OptionsConfirmed()
        {
            // The resources column dictionary is rebuilt only when labor cost or total cost is
            // shown.
            if (_reportConfiguration.UserConfiguration.Options.ShowLaborCost || _reportConfiguration.UserConfiguration.Options.ShowTotalCost)
            {
                _reportConfiguration.CreateReportTableResourcesColumnDict();
            }
        }

        /// <summary>
        /// perform the detailsSettings button click logic.
        /// </summary> 
        private void DetailedSettingsButtonClicked()
        {
            Log.Information("The Detailed Settings button is clicked.");

            try
            {
                // Unlike the data source and options views, no Owner or startup location is set
                // here; the view gets the report engine and reports back through
                // DetailedSettingsViewResult.
                _detailedSettingsView = new DetailedSettingsView(_reportEngine, this);

                if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOE)
                {
                    _detailedSettingsView.ShowDialog();
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex, "Can't open Detailed Settings window.");
                Global.TrueBOEMessageBox.Show("Error: " + ex.ToString());
            }
        }

        private void DetailedSettingsChangesConfirmed()
        {
            // Rerun makes the next Create reload the data before generating (see
            // CreateReportsCore).
            _reportConfiguration.Rerun = true;
            _reportConfiguration.CreateMainDataColumnToDataTypeDict();
        }

        /// <summary>
        /// perform the settings button click logic.
        /// </summary> 
        private void GlobalSettingsButtonClicked()
        {
            Log.Information("The Global Settings button is clicked.");

            try
            {
                // Reports back through GlobalSettingsViewResult, whose confirmed path sets Rerun
                // and refreshes the buttons.
                _globalSettingsView = new GlobalSettingsView(_reportEngine, this);

                if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOE)
                {
                    _globalSettingsView.ShowDialog();
                }

            }
            catch (Exception ex)
            {
                Log.Error(ex, "Can't open Global Settings window.");
                Global.TrueBOEMessageBox.Show("Error: " + ex.ToString());
            }
        }

        private void GlobalSettingsConfirmed()
        {
            // The next Create reloads data, and the buttons are re-derived because their enabled
            // state depends on the configuration.
            _reportConfiguration.Rerun = true;
            this.EnableDisableControls(false);
        }

        /// <summary>
        /// perform the save button click logic.
        /// </summary> 
        private void SaveButtonClicked()
        {
            Log.Information("The Save button is clicked.");

            try
            {
                // The tag must be set before Show, because the click handler uses it to route the
                // answer to SaveMessgeBoxResult and then SaveCore.
                Global.TrueBOEMessageBox.MessageBoxActionEnum = Global.MessageBoxActionEnum.SaveOptions;
                // Defaults to No; nothing is saved here, because saving happens only once the Yes
                // answer arrives through the button-click event.
                Global.TrueBOEMessageBox.Show(NameDefinition.PromptConfirmSaveConfiguration,
                                             NameDefinition.MessageBoxTitleSaveConfiguration,
                                             MessageBoxButton.YesNo,
                                             MessageBoxImage.Question,
                                             MessageBoxResult.No);
            }
            catch (Exception ex)
            {
                Log.Error(ex, "Can't save Options.");
                Global.TrueBOEMessageBox.Show("Error: " + ex.ToString());
            }
        }

        /// <summary>
        /// Public accessors to the shared Global dialog and message box instances that the methods
        /// below use.
        /// </summary>
        public TrueBOESaveFileDialog GetSaveFileDialog()
        {
            return Global.TrueBOESaveFileDialog;
        }

        public TrueBOESaveReportDialog GetSaveReportDialog()
        {
            return Global.TrueBOESaveReportDialog;
        }

        public TrueBOEMessageBox GetTrueBOEMessageBox()
        {
            return Global.TrueBOEMessageBox;
        }

        public System.Nullable<bool> SaveFileDialogResult
        {
            get { return _saveFileDialogResult; }
            set
            {
                _saveFileDialogResult = value;
                // Only a confirmed dialog saves, using the file name the dialog holds.
                if (_saveFileDialogResult == true)
                {
                    this.SaveConfigurationBackToProjectFile(true, Global.TrueBOESaveFileDialog.FileName);
                }
            }
        }

        public MessageBoxResult SaveMessgeBoxResult
        {
            get { return _saveMessgeBoxResult; }
            set
            {
                _saveMessgeBoxResult = value;
                // Every assignment runs SaveCore, which itself ignores any answer other than Yes.
                this.SaveCore();
            }
        }
        /// <summary>
        /// Saves the user configuration after a Yes. A current-version project is saved in place
        /// with an empty file name, while an older one is first sent through a Save As dialog
        /// limited to .tpprj files.
        /// </summary>
        private void SaveCore()
        {
            if (SaveMessgeBoxResult != MessageBoxResult.Yes)
            {
                return;
            }

            string fileName = string.Empty;
            // Always true on both paths of this method; the dialog path passes its own true
            // through SaveFileDialogResult.
            bool proceed = true;

            if (_dataEngine.IsProjectCurrentVersion())
            {
                //Current version
                this.SaveConfigurationBackToProjectFile(proceed, fileName);
            }
            else
            {
                // The dialog is shared, so Reset clears settings left from an earlier use before
                // the filter and title are set.
                Global.TrueBOESaveFileDialog.Reset();
                Global.TrueBOESaveFileDialog.Filter = "TruePlanning Project Files (*.tpprj)|*.tpprj";
                Global.TrueBOESaveFileDialog.Title = "Save as";
                if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOE)
                {
                    Global.TrueBOESaveFileDialog.ShowDialog();
                    // Assigning through the property is what triggers the save when the dialog
                    // returned true.
                    this.SaveFileDialogResult = Global.TrueBOESaveFileDialog.SaveFileDialogResult;
                }
            }
        }


        private void SaveConfigurationBackToProjectFile(bool proceed, string fileName)
        {
            if(!proceed)
            {
                return;
            }

            this.Cursor = Cursors.Wait;
            // Controls stay disabled for the duration of the save; the finally block re-enables
            // them.
            this.EnableDisableControls(true);

            try
            {
                _dataEngine.SaveUserConfiguration(fileName);
                Global.TrueBOEMessageBox.Show(NameDefinition.PromptSaveConfigurationFinished, NameDefinition.MessageBoxTitleSaveConfiguration, MessageBoxButton.OK, MessageBoxImage.Information);
            }
            finally
            {
                this.EnableDisableControls(false);
                // Runs whether SaveUserConfiguration returns normally or throws. If it throws, the
                // exception still goes to the caller of this method.
                this.Cursor = Cursors.Arrow;
            }
        }
        /// <summary>
        /// Clears the view and data source and loads the project's data, on the worker in TrueBOE
        /// mode or inline in Fixture mode. Either way it ends in GetDataCompletedCore, which always
        /// calls CreateReportFiles.
        /// </summary>
        private void GetData()
        {

            // The view is emptied before the data source is cleared, and stays hidden until
            // GetDataCompletedCore shows it again.
            this.CloseExcelWorkbook();

            _reportDataSource.Clear();
            // Disabled here and re-enabled by GetDataCompletedCore on success, or by
            // CreateReportFilesCompleted when a report follows.
            this.EnableDisableControls(true);

            if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOE)
            { 
                if (!_getDataBackgroundWorkerSet)
                {
                    _getDataBackgroundWorkerSet = true;
                    _getDataBackGroundWorker.ProgressChanged += new ProgressChangedEventHandler(_getDataBackGroundWorker_ProgressChanged);
                    _getDataBackGroundWorker.DoWork += new DoWorkEventHandler(_getDataBackGroundWorker_DoWork);
                    _getDataBackGroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(_getDataBackGroundWorker_RunWorkerCompleted);
                }

                _getDataBackGroundWorker.WorkerReportsProgress = true;

                // RunWorkerAsync throws if the worker is still busy; the disabled buttons keep the
                // UI from starting a second load meanwhile.
                _getDataBackGroundWorker.RunWorkerAsync();
            }
            else if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOEFixture)
            {
                // Mirrors what BackgroundWorker does, capturing the exception and handing it to
                // the same completion code instead of letting it propagate.
                Exception error = null;

                try
                {
                    this.GetDataCore();
                }
                catch (Exception x)
                {
                    error = x;
                }
                finally
                {
                    this.GetDataCompletedCore(error);
                }
            }
        }

        /// <summary>
        /// perform the create button click logic.
        /// </summary> 
        private void CreateButtonClicked()
        {
            Log.Information("The Create button is clicked.");

            try
            {
            // Set before the dialog so that the SaveReportDialogResult setter goes on to create
            // the report.
            _createButtonClicked = true;

            #region Set Report Name and Path is Project path.
            // ReportPath is cleared after every report run, so each Create asks for a file name
            // again; it is non-empty here only when a rerun load is still finishing the previous
            // Create.
            if (_reportConfiguration.ReportPath == string.Empty)
            { 
                    Global.TrueBOESaveReportDialog.Reset();
                    // The same extension drives both the default file name and the dialog filter.
                    string reportFileExtension = DataEngine.GetReportFileNameExtension(_reportConfiguration);
                    Global.TrueBOESaveReportDialog.DefaultFileName = NameDefinition.BOEReportDefaultName + reportFileExtension;
                    Global.TrueBOESaveReportDialog.Title = NameDefinition.PromptSelectReportName;
                    Global.TrueBOESaveReportDialog.Filter = new CommonFileDialogFilter(NameDefinition.MicrosoftWordDocuments, "*" + reportFileExtension);
                    Global.TrueBOESaveReportDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                    // Tags the shared dialog so the SaveReportDialogResult setter knows to go on
                    // with report creation, not the BelroTix export.
                    Global.TrueBOESaveReportDialog.SaveReportActionEnum = Global.SaveReportActionEnum.SaveWordExcel;

                    if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOE)
                    {
                        Global.TrueBOESaveReportDialog.ShowDialog();
                        // Assigning through the property runs CreateReportNameAndPath and
                        // CreateReportsCore.
                        this.SaveReportDialogResult = Global.TrueBOESaveReportDialog.CommonFileDialogResult;
                    }
                    //Otherwise, wait until the amswer is entered then procceed.
                    //See CreateReportNameAndPath and CreateReportCore below.
                }
            else
            {
                #endregion
                // A path is already set, so generation proceeds without a dialog.
                this.CreateReportsCore();
            }
            }
            catch (Exception ex)
            {
                Log.Error(ex, "Can't create report files.");
                Global.TrueBOEMessageBox.Show("Error: " + ex.ToString());
            }
      }

        /// <summary>
        /// Save the report name and Path From File Save dialog.
        /// This is called after the Save File dialog is closed.
        /// </summary> 
        private void CreateReportNameAndPath()
        {
            // Only an OK with a non-empty name sets ReportName and ReportPath; otherwise
            // ReportPath stays empty and CreateReportsCore stops and clears the create flag.
            if ((this.SaveReportDialogResult == CommonFileDialogResult.Ok) && (Global.TrueBOESaveReportDialog.FileName != string.Empty))
            {
                //It's a fully specified path and name.
                int indexBeginning = Global.TrueBOESaveReportDialog.FileName.LastIndexOf('\\');
                //Check for a directory
                //0 -- a path to a file in root
                //-1 -- something else
                if ((indexBeginning < 0) || (indexBeginning == Global.TrueBOESaveReportDialog.FileName.Length - 1))
                {
                    //Ends with  '\' .
                    return; //Illegal path to a file.
                }

                string reportName = Path.GetFileNameWithoutExtension(Global.TrueBOESaveReportDialog.FileName);
                // For "C:\Reports\.docx", the name without extension is empty, so nothing is set.
                if (string.IsNullOrWhiteSpace(reportName))
                {
                    return; //Illegal path to a file.
                }

                _reportConfiguration.ReportName = reportName;
                // For "C:\Reports\BOE.docx", indexBeginning is 10, so ReportName becomes "BOE" and
                // ReportPath becomes "C:\Reports\", keeping the trailing backslash.
                _reportConfiguration.ReportPath = Global.TrueBOESaveReportDialog.FileName.Substring(0, indexBeginning + 1);
             }
        }

        private void CreateReportsCore()
        {
            // No usable path was chosen, so the flag is cleared, keeping a later data load from
            // starting a report.
            if (_reportConfiguration.ReportPath == string.Empty)
            {
                _createButtonClicked = false;
                return;
            }
            #region Create Report Files
            this.Cursor = Cursors.Wait;

            // CalculateCER being true makes GetDataCompletedCore clear Rerun after the reload
            // below.
            _reportConfiguration.CalculateCER = true;
            _reportConfiguration.CreateMainDataColumnToDataTypeDict();
            // When a rerun is pending, the data is reloaded first. The report then follows from
            // GetDataCompletedCore → CreateReportFiles, because _createButtonClicked is still set;
            // ProjectFileName is kept across the reload as in DataSourceConfirmed.
            if (_reportConfiguration.Rerun)
            {
                string currentProjectFileName = _reportDataSource.ProjectFileName;
                this.GetData();
                _reportDataSource.ProjectFileName = currentProjectFileName;
                return;
            }

            // Data is current, so generation starts directly.
            this.CreateReportFiles();

        }
        #endregion

        /// <summary>
        /// perform the BelroTix button click logic.
        /// </summary> 
        private void BelroTixButtonClicked()
        {
            Log.Information("The BelroTix button is clicked.");

            // The shared dialog is reset so that settings from a previous Create or export are not
            // reused.
            Global.TrueBOESaveReportDialog.Reset();

            string fileExtension = DataEngine.GetExportBelroTixFileNameExtension(_reportConfiguration);
            Global.TrueBOESaveReportDialog.DefaultFileName = NameDefinition.BelroTixDefaultName + fileExtension;
            Global.TrueBOESaveReportDialog.Title = NameDefinition.PromptSelectBelroTixFileName;
            Global.TrueBOESaveReportDialog.Filter = new CommonFileDialogFilter(NameDefinition.BelroTixImportFiles, "*" + fileExtension);
            Global.TrueBOESaveReportDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            // Routes the dialog result to ExportBelroTixFiles in the SaveReportDialogResult
            // setter.
            Global.TrueBOESaveReportDialog.SaveReportActionEnum = Global.SaveReportActionEnum.SaveBelroTix;

            if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOE)
            {
                Global.TrueBOESaveReportDialog.ShowDialog();
                // The setter sees the SaveBelroTix tag and calls ExportBelroTixFiles.
                this.SaveReportDialogResult = Global.TrueBOESaveReportDialog.CommonFileDialogResult;
            }
        }

        private void ExportBelroTixFiles()
        {
            //Cancel.
            if ((this.SaveReportDialogResult != CommonFileDialogResult.Ok) || (Global.TrueBOESaveReportDialog.FileName == string.Empty))
            {
                return;
            }

            try
            {
                this.Cursor = Cursors.Wait;
                this.EnableDisableControls(true);

                string errorMessage = string.Empty;
                // The engine reports problems through errorMessage; a non-empty value still counts
                // as files created, shown with an error title.
                _dataEngine.ExportBelroTixFiles(Global.TrueBOESaveReportDialog.FileName, ref errorMessage);

                if(errorMessage == string.Empty)
                {
                     Global.TrueBOEMessageBox.Show(NameDefinition.BelroTixImportFilesCreated,
                                                     NameDefinition.BelroTixImportFilesGeneration,
                                                     MessageBoxButton.OK,
                                                     MessageBoxImage.Information);
                }
                else
                {
                    string message = NameDefinition.BelroTixImportFilesCreated;
                    message = NameDefinition.BelroTixImportFilesCreated + "\n\n" + errorMessage;

                    Global.TrueBOEMessageBox.Show(message,
                                                    NameDefinition.BelroTixImportFilesCreatedWithError,
                                                    MessageBoxButton.OK,
                                                    MessageBoxImage.Error);
                }
            
            }
            catch (Exception ex)
            {
                Log.Error(ex, "Can't create BelroTix files.");
                // Only the exception message is shown here, whereas the other handlers show
                // ex.ToString().
                Global.TrueBOEMessageBox.Show(ex.Message);
            }
            finally
            {
                this.EnableDisableControls(false);
                this.Cursor = Cursors.Arrow;
            }
        }


        public CommonFileDialogResult SaveReportDialogResult
        {
            get { return _saveReportDialogResult; }
            set
            {
                _saveReportDialogResult = value;

                // One shared dialog serves both Create and BelroTix, and the action tag picks the
                // follow-up. Report creation also requires _createButtonClicked, so a stale
                // SaveWordExcel tag alone does nothing.
                if(Global.TrueBOESaveReportDialog.SaveReportActionEnum == Global.SaveReportActionEnum.SaveWordExcel)
                {
                    if (_createButtonClicked)
                    {
                        this.CreateReportNameAndPath();
                        this.CreateReportsCore();
                    }
                }
                else if (Global.TrueBOESaveReportDialog.SaveReportActionEnum == Global.SaveReportActionEnum.SaveBelroTix)
                {
                    this.ExportBelroTixFiles();
                }
            }
        }
 
        /// <summary>
        /// perform the about button click logic.
        /// </summary> 
        private void AboutButtonClicked()
        {
             Log.Information("The About button is clicked.");

            try
            {
                if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOE)
                {
                    _aboutView = new AboutView(Application.Current.MainWindow);
                    _aboutView.ShowDialog();
                }
                else
                {
                    _aboutView = new AboutView(null);
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex, "Can't open About window.");
                Global.TrueBOEMessageBox.Show("Error: " + ex.ToString());
            }
        }

        /// <summary>
        /// called when the help button is clicked.
        /// </summary>
        private void HelpButtonClicked()
        {
            Log.Information("The Help button is clicked.");

            try
            {

                if (_helpView == null)
                {
                    _helpView = new HelpView(Global.ApplicationInfo.GetHelpUrl("TrueBOE"));
                }

                if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOE)
                {
                    _helpView.Show();
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex, "Can't open Help window.");
                Global.TrueBOEMessageBox.Show("Error: " + ex.ToString());
            }
        }

        /// <summary>
        /// Starts report generation only when a Create is in progress; a load started by Open ends
        /// at the else branch, which resets the wait cursor set in DataSourceConfirmed.
        /// </summary>
        private void CreateReportFiles()
        {
            if (_createButtonClicked)
            {

                this.EnableDisableControls(true);

                if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOE)
                {
                    if (!_generateReportBackgroundWorkerSet)
                    {
                        _generateReportBackgroundWorkerSet = true;
                        _generateReportBackGroundWorker.ProgressChanged += new ProgressChangedEventHandler(_generateReportBackGroundWorker_ProgressChanged);
                        _generateReportBackGroundWorker.DoWork += new DoWorkEventHandler(_generateReportBackGroundWorker_DoWork);
                        _generateReportBackGroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(_generateReportBackGroundWorker_RunWorkerCompleted);
                    }

                    _generateReportBackGroundWorker.WorkerReportsProgress = true;

                    // Throws if the worker is busy; the buttons are disabled from just above until
                    // CreateReportFilesCompleted.
                    _generateReportBackGroundWorker.RunWorkerAsync();
                }
                else if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOEFixture)
                {
                    Exception error = null;

                    try
                    {
                        this.CreateReportFilesCore();
                    }
                    catch (Exception x)
                    {
                        error = x;
                    }
                    finally
                    {
                        this.CreateReportFilesCompleted(error);
                    }
                }
            }
            else
            {
                this.Cursor = Cursors.Arrow;
            }
        }

        /// <summary>
        /// BackgroundWorker raises this on the thread that started it, here the UI thread; an
        /// exception thrown in DoWork arrives as e.Error.
        /// </summary>
        void _generateReportBackGroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            this.CreateReportFilesCompleted(e.Error);
        }

        /// <summary>
        /// Both owner modes end here. Besides reporting the result, it re-enables the controls,
        /// clears ReportPath and the create flag so the next Create starts fresh, and restores the
        /// cursor.
        /// </summary>
        private void CreateReportFilesCompleted(Exception error)
        {
            if (error != null)
            {
                Log.Error(error, "Creating report encountered an error.");
                this.SetStatusBarState(Visibility.Hidden, false);
                this.ReportError(error.Message);
            }
            else
            {
                Log.Information("Creating report is completed.");
                this.SetStatusBarState(Visibility.Hidden, true);
                this.SetStatus("The report is created.");
                Global.TrueBOEMessageBox.Show(this, "The BOE report files have been created.", "Report Status", MessageBoxButton.OK, MessageBoxImage.Information);
            }

            this.EnableDisableControls(false); 
            _reportConfiguration.ReportPath = string.Empty;
            _createButtonClicked = false;
            this.Cursor = Cursors.Arrow;
        }


        /// <summary>
        /// Runs on a worker thread; exceptions are left to propagate so they reach
        /// RunWorkerCompleted through e.Error.
        /// </summary>
        void _generateReportBackGroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            this.CreateReportFilesCore();
        }

        private void CreateReportFilesCore()
        {
            Log.Information("Creating report is started");
            // Safe to call from the worker thread because SetStatusBarState dispatches to the UI
            // thread.
            this.SetStatusBarState(Visibility.Visible, true);

            int totalSteps = ReportEngine.GetCreateReportTotalSteps(_reportConfiguration);

            // Step counting starts at 1 out of the total computed from the configuration.
            _reportEngine.CreateReport(1, totalSteps);

        }

        private void _generateReportBackGroundWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Raised on the UI thread; every progress report must carry a non-null state, because
            // ToString is called on it.
            string text = e.UserState.ToString();

            this.SetStatus(text);
            Log.Information("Creating Report: {percentage}: {status}", e.ProgressPercentage, text);

            statProgressBar.Value = e.ProgressPercentage;
            // A ProgressPercentage of 45 sets the bar to 45 and the label to "45%".
            statProgressBarPercentage.Text = String.Format("{0}%", e.ProgressPercentage);
        }


        /// <summary> 
        /// close the current workbook.
        /// </summary> 
        private void CloseExcelWorkbook()
        {
            // The view's lock is held while its workbook is replaced and released in finally, even
            // if Close throws.
            this.wbViewMain.GetLock();
            try
            {
                this.wbViewMain.ActiveWorkbook.Close();
                // A fresh empty workbook keeps an active workbook in the view; DisplayDataCore
                // writes its first copied sheet into Worksheets[0].
                this.wbViewMain.ActiveWorkbookSet.Workbooks.Add();
                this.wbViewMain.Visibility = Visibility.Hidden;
                this.myFormulaBar.Visibility = Visibility.Hidden;
            }
            finally
            {
                this.wbViewMain.ReleaseLock();
            }
        }


        /// <summary> 
        /// start the BackgroundWorker for retrieving data.
        /// </summary> 
        void _getDataBackGroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            // Runs on a worker thread; exceptions are deliberately left uncaught so they reach
            // RunWorkerCompleted as e.Error.
            this.GetDataCore();
        }

        /// <summary> 
        /// retrieve the data and display it.
        /// </summary> 
        private void GetDataCore()
        {
            Log.Information("Getting data is started");
            this.SetStatusBarState(Visibility.Visible, true);
            // Tells the engine whether this load is part of a Create.
            _dataEngine.UpdateOperationName(_createButtonClicked);

            int totalSteps = ReportEngine.GetDataTotalSteps();

            // GetData returns the step counter it reached, FillData continues from it, and the
            // final count sets the progress value reported below.
            int parameterCounter = _dataEngine.GetData(1, totalSteps);
            parameterCounter = _dataEngine.FillData(parameterCounter, totalSteps);

            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(parameterCounter, totalSteps), "Displaying data...");

            // In TrueBOE mode this blocks the worker until the UI thread has copied the workbook.
            this.DisplayData(_reportDataSource.Workbook);
        }

        /// <summary> 
        /// the background worker retrieveData is finished.
        /// Initialize the report structure
        /// </summary> 
        void _getDataBackGroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            this.GetDataCompletedCore(e.Error);
        }

        /// <summary>
        /// Receives the exception from either owner mode. On error it reports, resets the cursor
        /// and stops, so no report is attempted; on success it shows the view, re-enables controls
        /// and hands on to CreateReportFiles.
        /// </summary>
        private void GetDataCompletedCore(Exception error)
        {
            if (error != null)
            {
                Log.Error(error, "Getting data encountered an error.");
                this.SetStatusBarState(Visibility.Hidden, false);
                this.ReportError(error.Message);
                this.Cursor = Cursors.Arrow;
                return;
            }
            
            Log.Information("Getting data is completed.");

            // The view and formula bar were hidden by CloseExcelWorkbook at the start of the load.
            this.wbViewMain.Visibility = Visibility.Visible;
            this.myFormulaBar.Visibility = Visibility.Visible;

            this.SetStatus("The data retrieving is completed.");
            this.EnableDisableControls(false);

            // A load run for a Create (CalculateCER set in CreateReportsCore) leaves the data
            // current, so Rerun is cleared; otherwise Rerun is set so the next Create reloads the
            // data.
            if (_reportConfiguration.CalculateCER)
            {
                _reportConfiguration.Rerun = false;
            }
            else
            {
                _reportConfiguration.Rerun = true;
            }

            this.SetStatusBarState(Visibility.Hidden, true);

            // Always called; it creates a report only when _createButtonClicked is set and
            // otherwise just resets the cursor.
            this.CreateReportFiles();
        }

        /// <summary> 
        /// the background worker retrieveData progress changed.
        /// </summary> 
        private void _getDataBackGroundWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Raised on the UI thread; every progress report must carry a non-null state, because
            // ToString is called on it.
            string text = e.UserState.ToString();

            Log.Information("Getting Data: {percentage}: {status}", e.ProgressPercentage, text);
            this.SetStatus(text);

            statProgressBar.Value = e.ProgressPercentage;
            statProgressBarPercentage.Text = String.Format("{0}%", e.ProgressPercentage);
        }

        /// <summary> 
        /// the method for printing a message to the report.
        /// </summary> 
        private void SetStatus(string inMsg)
        {
            // Writes statStep directly, so callers on a worker thread would need the dispatcher;
            // the callers in this class run on the UI thread.
            this.statStep.Text = inMsg;
        }

        /// <summary> 
        /// report error to users.
        /// </summary> 
        private void ReportError(string inMsg)
        {
            // The status line gets a generic text, and the detailed message is shown in a box only
            // in TrueBOE mode.
            this.SetStatus("The program is stopped due to the error.");

            if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOE)
            {
                Global.TrueBOEMessageBox.Show(inMsg, "TrueBOE encounted an error", MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }

        /// <summary>
        /// Show the grid in Spreadsheetgear window.
        /// </summary>
        /// <param name="workbook">SpreadsheetGear.IWorkbook - the workbook to be displayed</param>
        private void DisplayData(IWorkbook workbook)
        {
            // In TrueBOE mode this runs on the worker thread, so the copy is marshalled with a
            // synchronous Invoke; with no Application object nothing is displayed.
            if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOE)
            {
                if (Application.Current == null)
                {
                    return;
                }

                Application.Current.Dispatcher.Invoke(new Action(
                                           delegate
                                           {
                                               DisplayDataCore(workbook);
                                           }
                                        ));

            }
            else if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOEFixture)
            {
                DisplayDataCore(workbook);
            }
        }

        /// <summary>
        /// Copies every sheet that is neither Hidden nor VeryHidden from the source workbook into
        /// the view, then selects the main data sheet if one was copied.
        /// </summary>
        private void DisplayDataCore(IWorkbook workbook)
        {

            this.wbViewMain.GetLock();
            try
            {
                // ind counts copied sheets only. For source sheets [A visible, B hidden, MainData
                // visible], A goes into the existing Worksheets[0], B is skipped, and MainData is
                // added with ind 1, so Worksheets[1] is selected.
                int ind = 0;
                int MainDataIndex = -1;
                foreach (IWorksheet worksheet in workbook.Worksheets)
                {

                    if ((worksheet.Visible != SheetVisibility.Hidden) && (worksheet.Visible != SheetVisibility.VeryHidden))
                    {
                        IWorksheet newWorkSheet = null;
                        if (ind == 0)
                        {
                            newWorkSheet = this.wbViewMain.ActiveWorkbook.Worksheets[0];
                        }
                        else
                        {
                            newWorkSheet = wbViewMain.ActiveWorkbook.Worksheets.Add();
                        }

                        newWorkSheet.Name = worksheet.Name;
                        // Whole rows of the used range are pasted starting at A1, so a used range
                        // that begins below row 1 shifts up to start at row 1.
                        worksheet.UsedRange.EntireRow.Copy(newWorkSheet.Cells["A1"]);

                        if (newWorkSheet.Name == NameDefinition.WorksheetMainData)
                        {
                            MainDataIndex = ind;
                        }

                        ind++;
                    }

                }

                // -1 means no visible sheet had the main data name, so the selection is left as it
                // is.
                if (MainDataIndex != -1)
                {
                    this.wbViewMain.ActiveWorkbook.Worksheets[MainDataIndex].Select();
                }
            }
            finally
            {
                this.wbViewMain.ReleaseLock();
            }
        }

        /// <summary>
        /// Set the State of Status Bar.
        /// It must be called on the Main thread.
        /// </summary>
        private void SetStatusBarState(Visibility visibility, bool clearStatStep)
        {
            // Without an Application object there is no dispatcher, so the status bar is left
            // unchanged.
            if (Application.Current == null)
            {
                return;
            }

            // Invoke is synchronous and also works from the UI thread, which is why the
            // worker-side GetDataCore and CreateReportFilesCore can call this directly.
            Application.Current.Dispatcher.Invoke(
                new Action(
                delegate
                {
                    if (clearStatStep)
                    {
                        statStep.Text = "";
                    }
                    statProgressBarSeparator.Visibility = visibility;
                    // The bar's value is reset whenever it is shown or hidden, so a new run starts
                    // from 0.
                    statProgressBar.Value = 0;
                    statProgressBar.Visibility = visibility;
                    statProgressBarPercentage.Text = "";
                    statProgressBarPercentage.Visibility = visibility;
                }));
        }
        #endregion //Control Buttons
 
    }
}

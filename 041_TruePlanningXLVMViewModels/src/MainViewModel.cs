using System;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Diagnostics;
using LicenseManager;
using TPDotNetDll;
using TruePlanningXLDomain;
using TruePlanningXLBrain;

namespace TruePlanningXLVM.ViewModels
{
    public class MainViewModel
    {
        // Member variables
        private IBrain myBrain;
        private string resourceValue;
        private string curTPVersion;
        bool closeFromAPI = false;
        bool calculateAPIClose = false;
        string saveDialogOptionAPIClose;
        string saveAsFileNameAPIClose;
        private ApplicationInfo applicationInfo;
        private LicenseInfo licenseInfo;

        // Constructor for the ViewModel, converts the passed in Brain interface to a local IBrain object
        public MainViewModel(IBrain inBrain, string inTPVersion)
        {
            myBrain = inBrain;
            this.curTPVersion = inTPVersion;

            try
            {
                myBrain.LoadPreferences();

                // Creates the application info
                applicationInfo = new ApplicationInfo(Assembly.GetExecutingAssembly());
                // Initializes the license check, using the country code of the application
                licenseInfo = new LicenseInfo(CPLicenseManager.FRAMEWORK_ENTITY_TYPE_COM_M, applicationInfo.CountryCode);
            }
            catch (Exception e)
            {
                myBrain.SendErrMsg(e.Message, e.ToString());
            }
        }

        #region Events
        /// <summary>
        /// EventHandler for LaunchPreferencesDialogEvent, MainViewModel_LaunchPrefsEventArgs handles the ui (MainForm) for preferences in excel
        /// </summary>
        public event EventHandler<MainViewModel_LaunchPrefsEventArgs> LaunchPreferencesDialogEvent;

        /// <summary>
        /// EventHandler for LaunchMainViewInpMetDialogEvent, MainViewModel_LaunchInpMetEventArgs handles the ui (MainForm) for seleting Input and Metrics in Excel
        /// </summary>
        public event EventHandler<MainViewModel_LaunchInpMetEventArgs> LaunchMainViewInpMetDialogEvent;

        /// <summary>
        /// Eventhandler for SetMenuStatusEvent, MainViewModel_SetMenuStatusEventArgs handles keeping track of the menu status in Excel.
        /// </summary>
        public event EventHandler<MainViewModel_SetMenuStatusEventArgs> SetMenuStatusEvent;

        /// <summary>
        /// EventHandler for LaunchSetupCalibrationEvent, MainViewModel_SetupCalibrationEventArgs handles the ui (MainForm)for Setup Calibration in Excel
        /// </summary>
        public event EventHandler<MainViewModel_SetupCalibrationEventArgs> LaunchSetupCalibrationEvent;

        /// <summary>
        /// EventHandler for LaunchTemporalsEvent, MainViewModel_SetupTemporalEventArgs handles the ui (MainForm)for setting up temporals in Excel
        /// </summary>
        public event EventHandler<MainViewModel_SetupTemporalEventArgs> LaunchTemporalsEvent;

        /// <summary>
        /// EventHandler for DirtyProjectHandlingEvent, MainViewModel_DirtyProjectHanlingEventArgs supports the handling of a dirty project in Excel
        /// </summary>
        public event EventHandler<MainViewModel_DirtyProjectHanlingEventArgs> DirtyProjectHandlingEvent;

        /// <summary>
        /// EventHandler for DirtyExcelHandlingEvent, MainViewModel_DirtyExcelHandlingEventArgs, supports the handling of a dirty excel in excel
        /// </summary>
        public event EventHandler<MainViewModel_DirtyExcelHandlingEventArgs> DirtyExcelHandlingEvent;

        /// <summary>
        /// EventHandler for SelectCalculatorsEvent, MainViewModel_SelectCalculatorEventARgs, supports the handling of the calculator selected dialog form (ui)
        /// Passes on MainViewModel_SelectCalculatorsEventArgs to the UI for the dialog.
        /// </summary>
        public event EventHandler<MainViewModel_SelectCalculatorsEventArgs> SelectCalculatorsEvent;

        /// <summary>
        /// EventHandler for HelpFormEvent, MainViewModel_HelpFormEventArgs supports the handling of the help menu (ui) for the TruePlanning Dll help ui
        /// </summary>
        public event EventHandler<MainViewModel_HelpFormEventArgs> HelpFormEvent;

        /// <summary>
        /// EventHandler for LookupCalcValuesEvent, MainViewModel_LaunchLookupCalcValuesEventArgs, launches the look up calc values dialog from the UI (MainForm)
        /// </summary>
        public event EventHandler<MainViewModel_LaunchLookupCalcValuesEventArgs> LookupCalcValuesEvent;

        /// <summary>
        /// EventHandler for CreateProjectInfoEvent, MainViewModel_CreateProjectInfoEventArgs, creates the project info dialog
        /// </summary>
        public event EventHandler<MainViewModel_CreateProjectInfoEventArgs> CreateProjectInfoEvent;

        
        /// <summary>
        /// EventHandler for CreateInputViewSheetEvent, MainViewModel_CreateInputViewSheetEventArgs, creates the Input View Pbs sheet
        /// </summary>
        public event EventHandler<MainViewModel_CreateInputViewPbsEventArgs> CreateInputViewPbsEvent;
        public event EventHandler<MainViewModel_ReportsEventArgs> ReportsEvent;

        #endregion
        #region Public Methods - for calling from the UI

        /// <summary>
        /// Stores the given string value as the resource value
        /// </summary>
        /// <param name="val">Given string value</param>
        public void SetResourceValue(string val)
        {
            this.resourceValue = val;
        }

        /// <summary>
        /// Launches the Open Project command, works with the File -> Open menu option
        /// </summary>
        public void OpenProject(string wbName, string projectPath, bool calculate, string saveDialogOption = null, string saveAsFileName = null)
        {
            try
            {
                // The licence is checked before anything is logged or touched, so an unlicensed
                // call changes no project state and ends in the error report below.
                if (!licenseInfo.IsLicensed)
                {
                    throw new Exception(licenseInfo.ErrorMessage);
                }
                LogWorkbookName(wbName, "OpenProject");
                myBrain.LogMsg("MainViewModel.OpenProject - start");

                // For V2 - before opening a project we must make sure to calculate if needed.
                string origTPFilePath = myBrain.GetTPFileName();

                // Calculate first if the Excel project is dirty and MainForm/EXCEL was launched before a TP Project file opened
                if (myBrain.GetExcelDirty() && myBrain.IsProjectOpen() && calculate)
                    CalculateProject(wbName, true);

                // If the user selected the saveAs or cancelled, return the control back to the user
                if (this.ContinueWithProjectDirty(wbName, false, calculate, saveDialogOption, saveAsFileName) == false)
                {
                    myBrain.LogMsg("MainViewModel.OpenProject - Project was dirty, user chose not to continue");
                    return;
                }

                // Must clear out any previous data
                myBrain.SetCurrentOperation(CurrentOperation.OpenProject);
                myBrain.SendStatus("Opening project");

                // A null path means an interactive open, so the user picks the file. Callers that
                // pass a path skip the dialog.
                if (projectPath == null)
                {
                    myBrain.LogMsg("OpenTruePlanningProject - about to get TPFileName from user (so slow)");
                    projectPath = myBrain.FileSelectDialog();
                    myBrain.LogMsg("OpenTruePlanningProject - GotTP filename: " + projectPath);
                }

                // See if the user selected a valid project, if not return back to the user for another choice
                // If FileSelectDialog is canceled, below will fail and projectPath set to null. User can select a new file then.
                if (!myBrain.OpenTruePlanningProject(projectPath))
                {
                    // The empty string, not null, is the value tested here for "no project was
                    // open before".
                    if (origTPFilePath != "")
                        myBrain.SetTPFileName(origTPFilePath);
                    else
                    {
                        myBrain.LogMsg("MainViewModel.OpenProject - Project not opened, bail");
                        myBrain.SendStatus("");
                        myBrain.Clean(); // For refresh of Prefs
                        this.SetProjectStatusMsg("No Project Open");
                        this.SetProjectStatusMsg("ExcelProjectNone");
                        this.SetProjectStatusMsg("ProjectFileNone");
                    }
                    return;
                }

                // A non-empty string means the file version needs the user's approval. Answering
                // No returns with the project already loaded in the brain but not filled into
                // Excel.
                string verWarning = myBrain.GetProjectVersionStatus(projectPath);
                if (verWarning != "")
                {
                    myBrain.AskYesNo("File Version Warning", verWarning);
                    if (!myBrain.CheckIsYes()) { return; }
                }
                // We only get here if the project has been opened successfully, let's open it in the Excel ui.
                OpenProjectInternal();
                // Now that we have all COs created and filled
                // Cannot do at end of OpenProjectInternal because COs may be deleted by user using preferences after that is over
                // But this is an internal routine so cannot call this global routine
                myBrain.StorePbsStructure();
                this.SelectSheetById("Cost Objects");
                myBrain.SetOriginalWorkbookName(wbName);
                myBrain.LogMsg("MainViewModel.OpenProject - Complete");
            }
            catch (Exception e)
            {
                myBrain.LogMsg("MainViewModel.OpenProject - Error: " + e.ToString());
                myBrain.SendErrMsg(e.Message, e.ToString());
            }
            finally
            {
                // The finally block always resets to Idle, including after the early returns
                // above.
                myBrain.SetCurrentOperation(CurrentOperation.Idle);
            }
        }

        /// <summary>
        /// Launches the calculate command, called by the calculate button on the interface
        /// </summary>
        public bool CalculateProject(string wbName, bool worksheetSetsSheetChanged = true)
        {
            try
            {
                LogWorkbookName(wbName, "CalculateProject");
                // Make sure we have a TPFileName before calculating
                if (!this.myBrain.TestAndNotifyTPProjectOpen()) { return false; }

                if (!myBrain.ValidateSheetIDs())
                {
                    myBrain.SendMsg(myBrain.GetSheetIDsInvalidMsg());
                    return false;
                }

                // The focused sheet is remembered because calculating can switch sheets. It is
                // re-selected by name afterwards.
                string origSheetInFocus = this.GetCurrentSheet();
                // Required to differentiate between lowest level and higher level calculations
                myBrain.SetCurrentOperation(CurrentOperation.CalculateProject);
                // The brain already has an Excel update status, we reuse the status already present and fill it up for the top level project
                myBrain.CalculateProject(true, false, worksheetSetsSheetChanged);
                this.SelectSheetByName(origSheetInFocus);

                // Add code to update the status bar on the MainForm/Excel
                this.SetProjectStatusMsg("ExcelProjectSame");
                this.SetProjectStatusMsg("ProjectFileDifferent");
                return true;
            }
            catch (InputValidationException)
            {
                return false;
            }
            catch (Exception e)
            {
                myBrain.SendErrMsg(e.Message, e.ToString());
                return false;
            }
            finally
            {
                myBrain.SetCurrentOperation(CurrentOperation.Idle);
            }
            
        }

        /// <summary>
        /// Launches the save project command, works with the save TruePlanning file option on the menu
        /// </summary>
        public void SaveProject(string wbName, bool calculate)
        {
            LogWorkbookName(wbName, "SaveProject");
            try
            {
                // Make sure we have a TPFileName before calculating
                if (!myBrain.TestAndNotifyTPProjectOpen()) { return; }

                if (!myBrain.ValidateSheetIDs())
                {
                    myBrain.SendMsg(myBrain.GetSheetIDsInvalidMsg());
                    return;
                }

                // Required to differentiate between lowest level and higher level calculations
                myBrain.SetCurrentOperation(CurrentOperation.SaveProject);

                if (myBrain.GetExcelDirty() && myBrain.IsProjectOpen() && calculate)
                    this.CalculateProject(wbName, true);

                myBrain.SaveTruePlanningProject();
                this.SetProjectStatusMsg("ProjectFileSame");
            }
            catch (Exception ex)
            {
                // The engine refuses a plain save for projects from an older file version. That
                // case is recognised by this message text and shown as a localized hint to use
                // Save As. If the engine text changes, the generic error is shown instead.
                if(ex.Message.Contains("Use Save As method to save current project"))
                {
                    string message = myBrain.LRS("Err_ProjectFromOlderVersionUseSaveAs");
                    myBrain.SendMsg(message);
                }
                else
                {
                    myBrain.SendErrMsg(ex.Message, ex.ToString());
                }
            }
            finally
            {
                myBrain.SetCurrentOperation(CurrentOperation.Idle);
            }
        }

        /// <summary>
        /// Launches the 'SaveAs' command, works with the 'SaveAs' menu option
        /// </summary>
        public void SaveAsProject(string wbName, bool calculate, string saveAsFileName = null)
        {
            LogWorkbookName(wbName, "SaveAsProject");
            try
            {
                // Make sure we have a TPFileName before calculating
                if (!myBrain.TestAndNotifyTPProjectOpen()) { return; }

                if (!myBrain.ValidateSheetIDs())
                {
                    myBrain.SendMsg(myBrain.GetSheetIDsInvalidMsg());
                    return;
                }

                // Required to differentiate between lowest level and higher level calculations
                myBrain.SetCurrentOperation(CurrentOperation.SaveProject);

                if (myBrain.GetExcelDirty() && myBrain.IsProjectOpen() && calculate)
                {
                    // A false result covers validation errors and caught exceptions. In both cases
                    // the user has already been notified.
                    if (!this.CalculateProject(wbName, true)) { return; }
                }

                // Allows the project filename to be given from the menu
                if(myBrain.SaveAsTruePlanningProject(saveAsFileName))
                {
                    this.SetProjectStatusMsg("ProjectFileSame");
                    // The second status message carries the new file path so the ribbon shows the
                    // renamed project.
                    this.SetProjectStatusMsg(myBrain.GetTPFileName());
                }
            }
            catch (Exception e)
            {
                myBrain.SendErrMsg(e.Message, e.ToString());
            }
            finally
            {
                myBrain.SetCurrentOperation(CurrentOperation.Idle);
            }
        }

        /// <summary>
        /// Opens the favorites report form (ui) preloaded with live updating report data from excel, click save to save to a new excel sheet.
        /// Passes MainViewModel_ReportsEventArgs to the ui form to launch it on click.
        /// </summary>
        public void FavoritesReport(string wbName, int row)
        {
            LogWorkbookName(wbName, "Favorites Report");
            try
            {
                // Make sure we have a TPFileName before calculating
                if (!myBrain.TestAndNotifyTPProjectOpen()) { return; }

                //create the view model that will be used to show the excel sheet within the dialog; the logic and loading will be done initially and password checks on save then populate/create sheet if correct
                ReportsViewModel ReportsViewModel = new ReportsViewModel(myBrain, row);

                // Launch Reports dialog by firing the off the event and passing the Report View Model which holds data populated during open
                ReportsEvent.Invoke(this, new MainViewModel_ReportsEventArgs(ReportsViewModel));

            }
            catch (Exception e)
            {
                myBrain.SendErrMsg(e.Message, e.ToString());
            }
            finally
            {
                myBrain.SetCurrentOperation(CurrentOperation.Idle);
            }
        }

        //Creates the report sheet using programmatic favorites as a programmatic call
        public object[,] FavoritesReportWithoutDialog(string wbName, int row, string favoriteName)
        {
            LogWorkbookName(wbName, "Favorites Report");
            try
            {
                // Make sure we have a TPFileName before calculating
                if (!myBrain.TestAndNotifyTPProjectOpen()) { return new object[0,0]; }

                //create the view model that will be used to show the excel sheet within the dialog; the logic and loading will be done initially and password checks on save then populate/create sheet if correct
                ReportsViewModel ReportsViewModel = new ReportsViewModel(myBrain, row);
                object[,] rslt = ReportsViewModel.CreateReportSheet(favoriteName, row);
                return rslt;

            }
            catch (Exception e)
            {
                myBrain.SendErrMsg(e.Message, e.ToString());
            }
            finally
            {
                myBrain.SetCurrentOperation(CurrentOperation.Idle);
            }
            // Reached only after the catch block, so errors and the no-project case both give an
            // empty array, never null.
            return new object[0, 0];
        }

        public bool CalculateBeforeSave()
        {
            bool calcBefore = false;
            // Launch the dirty excel handler dialog only if the project is open and the sheet is dirty
            if (myBrain.GetExcelDirty() && myBrain.IsProjectOpen())
            {
                DirtyExcelHandlerViewModel dirtyEHVM = new DirtyExcelHandlerViewModel("Calculate");
                dirtyEHVM.CalcStr = "Calculate";
                dirtyEHVM.IgnoreStr = "Discard";
                if (DirtyExcelHandlingEvent != null)
                { DirtyExcelHandlingEvent(this, new MainViewModel_DirtyExcelHandlingEventArgs(dirtyEHVM)); }
                calcBefore = dirtyEHVM.Calculate;
            }
            return calcBefore;
        }
        // Close the application without removing the excel variables that are required by the api
        public void SetCloseApplicationVariables(string wbName, bool calculate, string saveDialogOption = null, string saveAsFileName = null)
        {
            LogWorkbookName(wbName, "SetCloseApplicationVariables");
            // Once set, ExcelClosing takes the API branch, and nothing in this class clears it
            // again.
            closeFromAPI = true;
            calculateAPIClose = calculate;
            saveDialogOptionAPIClose = saveDialogOption;
            saveAsFileNameAPIClose = saveAsFileName;
        }

        /// <summary>
        /// Launched by the Excel application when closing, handles saving if needed by calling into the ContinueWithProjectDirty method.
        /// </summary>
        public void ExcelClosing(string wbName)
        {
            LogWorkbookName(wbName, "ExcelClosing");
            string originalBookName = myBrain.GetOriginalWorkBookName();
            // The name is recorded when a project is opened or created. While it is null, any
            // closing workbook is treated as the TruePlanning book.
            if((originalBookName != null) && (wbName != originalBookName))
            {
                // This an Excel book not related to TruePlanning so ignore this close event
                //  Can happen theoretically if switching from one TP book to a non-TP book
                return;
            }
            // Added for API to handle close call from Excel adapter. 
            if (closeFromAPI)
            {
                // The API close follows the same calculate-then-prompt order as OpenProject, using
                // the stored options instead of asking.
                if (myBrain.GetExcelDirty() && myBrain.IsProjectOpen() && calculateAPIClose)
                    this.CalculateProject(wbName, true);
                this.ContinueWithProjectDirty(wbName, true, calculateAPIClose, saveDialogOptionAPIClose, saveAsFileNameAPIClose);
            }
            else
            {
                // Handle the dirty project if project is open
                this.ContinueWithProjectDirty(wbName, true, this.CalculateBeforeSave());
            }
            
            // Now we can clean out the brain program if user has not chosen to cancel out of the close project
            myBrain.StopTruePlanning(wbName);
            myBrain.Clean();
            this.SetProjectStatusMsg("ExcelProjectNone");
            this.SetProjectStatusMsg("ProjectFileNone");
            this.SetProjectStatusMsg("No Project Open");
        }

        /// <summary>
        /// Calls the Brain to fill the findings history sheet, user clicks this from the menu (development tool only).
        /// </summary>
        public void FindingsFullLoad(string wbName)
        {
            LogWorkbookName(wbName, "FindingsFillLoad");
            try
            {
                // Make sure we have a TPFileName before calculating
                if (!myBrain.TestAndNotifyTPProjectOpen()) { return; }

                // Handle the HistorySheetLoading in the brain code
                myBrain.FindingsFullLoad();
            }
            catch (Exception e)
            {
                myBrain.SendErrMsg(e.Message, e.ToString());
            }
        }

        /// <summary>
        /// Calls the Brain to run the input diff
        /// </summary>
        public void InputDiff(string wbName)
        {
            LogWorkbookName(wbName, "InputDiff");
            try
            {
                // Make sure we have a TPFileName before calculating
                if (!myBrain.TestAndNotifyTPProjectOpen()) { return; }

                // Handle the Use InputDiff in the brain code
                myBrain.InputDiff();
            }
            catch (Exception e)
            {
                myBrain.SendErrMsg(e.Message, e.ToString());
            }
        }

        /// <summary>
        /// Dialog to setup Markov Chain plus considerations
        /// </summary>
        public void SetupMCOptimizer(string wbName)
        {
            LogWorkbookName(wbName, "SetupMCOptimizer");
            try
            {
                // Determine which inputs (if any) are not applicable because there are MCOptimizer metrics for them
                List<int> removedCols = myBrain.FindMCOptimizerColumnsInInpMetData();

                SelInputMetricsViewModel viewModel = new SelInputMetricsViewModel(curTPVersion, false);
                viewModel.ConfigureVM(myBrain.GetPreferences().selectedImpMet, myBrain);

                // Allow User to select inputs in main view form instead of separate dialog.
                if (LaunchMainViewInpMetDialogEvent != null)
                {
                    LaunchMainViewInpMetDialogEvent(this, new MainViewModel_LaunchInpMetEventArgs(viewModel, false));
                }

                // Remove inputs from the viewModel which overlap MCOptimizer metrics
                viewModel.RemoveColumns(removedCols);

                // Add in inputs we normally don't see because they are in the selectedInputMetricsData, but are associated with MCOptimizer metrics
                //   Normally generated output inputs do not appear in the DataGrid used in the viewModel
                SortedDictionary<int,InputMetricSelection> data = myBrain.AddMCOptimizerColumnstoInpMetData(viewModel.GetSetInpMetData());

                // Setup the MCOptimizer column in the viewModel, it will generate an input selection for it if none exists
                viewModel.SetupMCOptimizer(data);
                // Commits the selection as if OK had been pressed, even if the user cancelled the
                // dialog.
                viewModel.OKClicked();
            }
            catch (Exception e)
            {
                myBrain.SendErrMsg(e.Message, e.ToString());
            }
        }

        /// <summary>
        /// Calls the brain to display the detailed Markov Chain results for the selected cost object
        /// </summary>
        public void DetailedMCResults(string wbName, int row, string activeSheetName)
        {
            LogWorkbookName(wbName, "DetailedMCResults");
            try
            {
                // Make sure we have a TPFileName before calculating
                if (!myBrain.TestAndNotifyTPProjectOpen()) { return; }

                // Handle the Use Markov Chain call by testing the current sheet
                //  and calling into the Brain
                if (activeSheetName != "PBS")
                {
                    myBrain.SendMsg("You have to be on the PBS sheet and select which cost object you want detailed results for.");
                    return;
                }

                myBrain.GetDetailedMCResults(row);
            }
            catch (Exception e)
            {
                myBrain.SendErrMsg(e.Message, e.ToString());
            }
        }

		/// <summary>
		/// Launches the About TruePlanningXL command (menu option)
		/// </summary>
		public void DisplayAbout()
		{
			string xlVersionTidBit = "";
			xlVersionTidBit = "TruePlanningXL Version:  " + System.Diagnostics.FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion;

			string currentProjectName;
			// A null file name shows "No Project Open". An empty string is shown as an empty
			// project name.
			if (myBrain.GetTPFileName() == null)
				currentProjectName = "No Project Open";
			else
				currentProjectName = myBrain.GetTPFileName();
			string projectTidBit = "Current Project: " + currentProjectName;

			myBrain.SendMsg(xlVersionTidBit + System.Environment.NewLine + System.Environment.NewLine + projectTidBit);
		}

        public void DisplayHelp()
        {
            HelpFormViewModel helpFormViewModel = new HelpFormViewModel();
            if (HelpFormEvent != null)
            {
                HelpFormEvent(this, new MainViewModel_HelpFormEventArgs(helpFormViewModel));
            }
        }

		/// <summary>
		/// Launches the Calibration Command
		/// </summary>
		public void RunCalibration(string wbName, bool worksheetSetsChanged = true)
		{
			LogWorkbookName(wbName, "RunCalibration");
			myBrain.LogMsg("MainViewModel.RunCalibration - Start");
			myBrain.SendStatus("Calculating before starting calibration");
			// Preferences are reloaded before the project check so the calibration setup read
			// below is current.
			myBrain.LoadPreferences();
			try
			{
				// Make sure we have a TPFileName before calculating
				if (!myBrain.TestAndNotifyTPProjectOpen()) { return; }

                if (!myBrain.ValidateSheetIDs())
                {
                    myBrain.SendMsg(myBrain.GetSheetIDsInvalidMsg());
                    return;
                }

				// Check to see if the current PBS sheet is setup for calibration
                //  this means the sheet has the required headers:
                //     CALIB_CO_A, CALIB_INPUT_A, CALIB_CO_METRIC, CALIB_METRIC, CALIB_STDEV, 
                //     CALIB_CO_B, CALIB_INPUT_B
				string sheetStatus = myBrain.CheckSheetIsSetUpForCalibration();
				if (sheetStatus == "Err_NoCalibrationHeaders")
				{
					myBrain.SendMsg(myBrain.LRS("Err_SetupCalibrationInPreferences"));
                    if (!myBrain.GetIsAPI())
                    {
                        this.SetupCalibration(wbName);
                    }
				}
				else if (sheetStatus == "Err_RequiredInputColumnsNotFound")
				{
					myBrain.SendMsg(myBrain.LRS("Err_RequiredInputColumnsNotFound"));
					if(!myBrain.GetIsAPI())
					{
					this.SetupCalibration(wbName);
					}
				}
				else if (sheetStatus == "Err_Calibration_CalibrationInputNotSelected")
				{
					myBrain.SendMsg(myBrain.LRS("Err_Calibration_CalibrationInputNotSelected"));
					if(!myBrain.GetIsAPI())
					{
					this.SetupCalibration(wbName);
					}
				}
				else if (sheetStatus == "Err_Calibration_CalibrationMetricNotSelected")
				{
					myBrain.SendMsg(myBrain.LRS("Err_Calibration_CalibrationMetricNotSelected"));
					if (!myBrain.GetIsAPI())
					{
						this.SetupCalibration(wbName);
					}
				}
				else if (sheetStatus == "DoubleCalibSetupValid")
				{
					myBrain.CalibrateDouble(worksheetSetsChanged);
				}
				else
				{
					myBrain.CalibrateBasic(worksheetSetsChanged);
				}
			}
			catch (Exception e)
			{
				myBrain.SendErrMsg(e.Message, e.ToString());
			}
		}

		/// <summary>
		///  Launches the Setup Calibration Command, launches the dialog where the user tells TP how to calibrate disparities in inputs and metrics.
		/// </summary>
		public void SetupCalibration(string wbName)
		{
			LogWorkbookName(wbName, "SetupCalibration");

            if (!myBrain.ValidatePbsID())
            {
                myBrain.SendMsg(myBrain.GetSheetIDsInvalidMsg());
                return;
            }
			//Preferences needed in the ViewModel/UI SetupCalibration Dialog
			Preferences prefs = myBrain.GetPreferences();
			CalibSetupViewModel calVM = new CalibSetupViewModel(prefs, myBrain);
			{
				if (LaunchSetupCalibrationEvent != null)
				{
                    LaunchSetupCalibrationEvent(this, new MainViewModel_SetupCalibrationEventArgs(calVM, myBrain.GetIsAPI()));
				}
			}
			//if user selects OK on dialog then the values set in the calVM are stored in the preferences
			if(!calVM.Cancled)
			{
				prefs.CalibrationCO_A = calVM.CalibCO_A;
				prefs.CalibrationCO_B = calVM.CalibCO_B;
				prefs.CalibrationCO_Metric = calVM.CalibCO_Metric;
				prefs.CalibrationInput_A = calVM.CalibInputA;
				prefs.CalibrationInput_B = calVM.CalibInputB;
				prefs.CalibrationMetric = calVM.CalibMetric;
				prefs.CalibrationTolerance = calVM.CalibTolerance;
				prefs.CalibrationMaxTries = calVM.CalibMaxTries;
				prefs.DoubleCalib = calVM.DoubleCalibCLicked;
				prefs.CalibrationApplyCalibrations = calVM.ApplyCalibrationsClicked;
				myBrain.UpdatePreferences(prefs);
				if(calVM.CreateColumnsClicked)
				calVM.CreateColumns();
			}
			// Preferences are saved even after a cancel, which also saves anything changed earlier
			// in the session.
			myBrain.SavePreferenceData();
		}

		/// <summary>
		/// Launches a refresh of the current sheet with the project information so that any updates to the the in-memory project data are displayed in the Excel sheet.
		/// </summary>
		public void Refresh()
		{
			try
			{
				myBrain.LoadPreferences();
				myBrain.FillExcelFromProject();
			}
			catch (Exception e)
			{
				myBrain.SendErrMsg(e.Message, e.ToString());
			}
		}

		/// <summary>
		/// Passes a message through to the brain's SendMsg
		/// </summary>
		public void SendMsg(string msg)
		{
			myBrain.SendMsg(msg);
		}

		/// <summary>
		/// Create a new project using the create project panel on the ribbon
		/// </summary>
		public void CreateProject(string wbName, string countryName = null, string escName = null, string pppYear = null,
			bool isMetricDefault = false, string fileName = null, bool preExistingEscal = true)
		{
			// Kept so that a failed create can reopen the project that was current before.
			string origTPFilePath = myBrain.GetTPFileName();
			// Set once the temporary global escalation is added. Every exit path after that
			// removes it again.
			bool glblEscalAdded = false;
			try
			{
				if (!myBrain.ValidateSheetIDs())
				{
					myBrain.SendMsg(myBrain.GetSheetIDsInvalidMsg());
					return;
				}

				myBrain.LogMsg("MainViewModel.CreateProject - start");
				myBrain.SendStatus("Getting default values");
				myBrain.LogMsg("MainViewModel.CreateProject - getting default values");
				myBrain.SetCurrentOperation(CurrentOperation.CreateProject);

				// Get the default values from the Preference file to display in the MainForm UI
				List<string> defaultValues = myBrain.GetCreateProjectDefaultValues();

				// Launch the create options panel if null 
				if (this.CreateProjectInfoEvent != null)
				{
					if (countryName == null || escName == null || pppYear == null)
					{
						CreateProjectInfoViewModel CreateProjectInfoViewModel = new CreateProjectInfoViewModel();
						// Index 0 holds the default country and index 1 the default escalation
						// name, as returned by the brain.
						CreateProjectInfoViewModel.CountryName = defaultValues[0];
						CreateProjectInfoViewModel.EscName = defaultValues[1];

						Tuple<List<string>, List<string>, List<string>> list = myBrain.GetCreateProjectInfoLists();
						CreateProjectInfoViewModel.Countries = list.Item1;
						CreateProjectInfoViewModel.Escalations = list.Item2;
						CreateProjectInfoViewModel.PPPYears = list.Item3;

						List<string> importedEscNames = new List<string>();
						List<string> importedCountries = new List<string>();
						List<string> importedYear = new List<string>();

						// Header row index 1 is used for the Escalations sheet, so values are read
						// from index 2 onward.
						if (sheetExistsByID("Escalations"))
						{
							importedEscNames = GetColumnValuesFromSheet(wbName, "Escalations", "Name", 1);
							importedCountries = GetColumnValuesFromSheet(wbName, "Escalations", "Country", 1);
							importedYear = GetColumnValuesFromSheet(wbName, "Escalations", "Year of Economics", 1);
						}

						// Only show the imported escalations that are not global escalation
						CreateProjectInfoViewModel.ImportedEscalationNames = new List<string>();
						CreateProjectInfoViewModel.ImportedCountryDictionary = new Dictionary<string, string>();
						CreateProjectInfoViewModel.ImportedYearDictionary = new Dictionary<string, string>();

						// Only sheet escalations whose names differ from the built-in global ones
						// are offered. The three lists are read from the same rows and stay
						// index-aligned. A name that appears twice on the sheet makes
						// Dictionary.Add throw, which ends in the outer catch.
						for (int i = 0; i < importedEscNames.Count; i++)
						{
							if (!CreateProjectInfoViewModel.Escalations.Contains(importedEscNames[i]))
							{
								CreateProjectInfoViewModel.ImportedEscalationNames.Add(importedEscNames[i]);
								CreateProjectInfoViewModel.ImportedCountryDictionary.Add(importedEscNames[i], importedCountries[i]);
								CreateProjectInfoViewModel.ImportedYearDictionary.Add(importedEscNames[i], importedYear[i]);
							}
						}
						CreateProjectInfoEvent(this, new MainViewModel_CreateProjectInfoEventArgs(CreateProjectInfoViewModel));

						if (CreateProjectInfoViewModel.IsCanceled)
							return;

						countryName = CreateProjectInfoViewModel.SelectedCountryName;
						escName = CreateProjectInfoViewModel.SelectedEscalName;
						pppYear = CreateProjectInfoViewModel.SelectedPPPYear;
						isMetricDefault = CreateProjectInfoViewModel.isMetricDefault;
						preExistingEscal = CreateProjectInfoViewModel.ExistingGlobalEscal;
						// A global default that shares its name with a sheet escalation is
						// refused, so the two sets cannot clash.
						if (importedEscNames.Contains(escName) && preExistingEscal == true)
						{
							SendMsg("The Escalations sheet contains an escalation set with the same name as the selected default escalation set."+
								" Please rename the escalation set within the sheet or select a different default escalation set."+
							" Alternatively, use the \"Custom Escalation\" tab to create a project which uses an escalation set from the Escalations sheet"+
								" as the project's default escalation set.");
							return;
						}
					}

					// Only built-in global selections are remembered as the next defaults. Custom
					// sheet escalations are not.
					if (preExistingEscal == true)
						myBrain.SetCreateProjectDefaultValues(countryName + ";" + escName + ";" + pppYear);
				}

				myBrain.SendStatus("Loading Preferences");
				myBrain.LoadPreferences();

				// A project can be created only from a PBS sheet with the minimum headers.
				// Otherwise the else branch throws.
				if (myBrain.ValidPBSSheetExists())
				{
					try
					{
						if (preExistingEscal == false)
						{
							// Add escalation Name to global escalation list and a tempory escalation file
							myBrain.SendStatus("Adding Global Escalation Set");
							myBrain.AddGlobalEscalationSet(escName, fileName);
							glblEscalAdded = true;
							TruePlanningXLDomain.ExcelData escalSheetData = myBrain.GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Escalations");
							object[,] escalColData = escalSheetData.GetSingleColumnArray(0);
							int k = 0;
							// Index 2 is the first data row below the header. Country and year are
							// then read from columns 1 and 2 of the matching row. When the last
							// row is passed with no match, the method throws so the project is not
							// created with the wrong escalation.
							for (int j = 2; j < escalColData.Length; j++)
							{
								if (escalColData[j, 0].ToString().Equals(escName))
								{
									k = j;
									break;
								}
								else if (j == (escalColData.Length - 1))
								{
									throw new Exception("Target Custom Escalation Set not found");
								}

							}
							countryName = escalSheetData.GetCell(k, 1).ToString();
							pppYear = escalSheetData.GetCell(k, 2).ToString() ;
						}

						// Launch the create project command
						myBrain.SendStatus("Creating project");
						myBrain.CreateTruePlanningProject(countryName, escName, pppYear, isMetricDefault, fileName);
						myBrain.FillProjectPropertiesIfNeeded();
					}
					catch (InputValidationException)
					{
						// A validation failure here is already reported by the brain. Only the
						// temporary global escalation is removed, and the previous project is not
						// restored.
						if (glblEscalAdded == true)
						{
							myBrain.RemoveGlobalEscalation(escName);
						}
						return;
					}
					SetProjectStatusMsg(myBrain.GetTPFileName());

					// Once the Project is created Calculate it to populate additional data
					myBrain.SendStatus("Updating and calculating project");
					// A first full calculation fills in derived data. Calculators run next, and
					// the project is recalculated only if they changed something.
					myBrain.CalculateProject(false, true, true);

					if (myBrain.RunCalculators(true))
					{
						myBrain.CalculateProject(false);
					}

					myBrain.Clean();
					// Saved with calculate false because the project was just calculated. The
					// Clean calls around it keep dirty flags from triggering another calculation
					// or prompt.
					this.SaveProject(wbName, false);
					myBrain.Clean();
					SetProjectStatusMsg("ExcelProjectSame");
					SetProjectStatusMsg("ProjectFileSame");
					myBrain.SendStatus("Create Project: Complete");
					// Records which workbook owns the project, so that ExcelClosing ignores other
					// workbooks.
					myBrain.SetOriginalWorkbookName(wbName);
				}
				else
				{
					throw new Exception("Cannot create project because a valid Excel sheet with the minimum required headers was not found. The required headers can be supplied by formatting a sheet from the 'Select Inputs/Metrics' menu option.");
				}
				// The temporary global escalation is needed only while the project is created. The
				// project keeps its own copy afterwards.
				if (glblEscalAdded == true)
				{
					myBrain.RemoveGlobalEscalation(escName);
				}
				// Notifies the xlWPF ribbon to update the ribbon itself
				if (this.SetMenuStatusEvent != null)
				{ SetMenuStatusEvent(this, new MainViewModel_SetMenuStatusEventArgs(string.Format("{0}", myBrain.GetTPFileName()))); }
			}
			catch (Exception e)
			{
				// cleanup the global escalation
				if (glblEscalAdded == true)
				{
					myBrain.RemoveGlobalEscalation(escName);
				}

				// Any project file already written under the new name is deleted, so a failed
				// create leaves no partial file.
				if(myBrain.GetTPFileName() != origTPFilePath && File.Exists(myBrain.GetTPFileName()))
				{
					File.Delete(myBrain.GetTPFileName());
				}

				myBrain.LogMsg("MainViewModel.OpenProject - Error: " + e.ToString());
				myBrain.SendErrMsg(e.Message, e.ToString());
				// With no earlier project, the engine is stopped and the status cleared. Otherwise
				// the earlier file is reopened and marked as differing from the sheet.
				if (String.IsNullOrEmpty(origTPFilePath))
				{
					myBrain.StopTruePlanning(wbName);
					this.SetProjectStatusMsg("ExcelProjectNone");
					this.SetProjectStatusMsg("ProjectFileNone");
					this.SetProjectStatusMsg("No Project Open");
				}
				else
				{
					myBrain.OpenTruePlanningProject(origTPFilePath);
					this.SetProjectStatusMsg(myBrain.GetTPFileName());
					this.SetProjectStatusMsg("ProjectFileSame");
					this.SetProjectStatusMsg("ExcelProjectDiferent");
					myBrain.SetOriginalWorkbookName(wbName);
				}
			}
			finally
			{
				myBrain.SetCurrentOperation(CurrentOperation.Idle);
			}
		}

        /// <summary>
        /// This method pops up the input view pbs module and creates a sheet upon clicking. The equivalent method dialog
        /// box for it in the dll is MainViewModel_CreateInputViewPbsEvenArgs. This method also gets all the view names
        /// and filters and passes it to the Model from the myBrain object.
        /// </summary>
        /// <returns></returns>
        public InputViewPbsViewModel CreateInputViewSheetViewModel(bool showDialog)
        {
            //load the preferences and set then get the corresponding lists to display in the required form. 
            myBrain.LoadPreferences();
            List<string> lstViews = new List<string>();
            List<string> lstFilters = new List<string>();
            InputViewPbsViewModel ObjInputViewPbsViewModel;

            //If the matched input views are not created yet, then the value of gettpfilename would be null
            if (myBrain.TestAndNotifyTPProjectOpen())
            {
                //Get the list of views and filters and pass it to the model
                lstViews = myBrain.GetInputViewNames();
                lstFilters = myBrain.GetFilterNames();
                ObjInputViewPbsViewModel = new InputViewPbsViewModel(lstViews, lstFilters);
            }
            else
            {
                ObjInputViewPbsViewModel = new InputViewPbsViewModel(lstViews, lstFilters);
                return ObjInputViewPbsViewModel;
            }
            
            // EventHandler to create the dialog box for the Input view pbs command.
            CreateInputViewPbsEvent(this, new MainViewModel_CreateInputViewPbsEventArgs(ObjInputViewPbsViewModel,showDialog));

            //return the model to be used outside.
            return ObjInputViewPbsViewModel;
        }

        /// <summary>
        /// This method checks the model for the correct view and filter that is required. If it already exists, 
        /// then the same sheet is activated rather than creating and returned on clicking the OK buttom of the ui.
        /// This method is used to implement the necessary logic.
        /// </summary>
        /// <param name="viewModel"></param>
        public void EvalIVVM(InputViewPbsViewModel viewModel)
        {
            if (!viewModel.IsCanceled)
            {
                string InputViewName = viewModel.SelectedInputViewName;
                //Get the desired Filter Name
                string CostObjectFilter = viewModel.SelectedCostObjectFilterOption;

                //if a sheet already exists with the desired filter and the input view, then just select the same sheet and dont create a new one.
                if (myBrain.CheckForSheetByTwoPartId("Input View", CostObjectFilter + "." + InputViewName))
                {
                    myBrain.ActivateSheetBySheetId("Input View", CostObjectFilter + "." + InputViewName);
                }
                else
                {
                    //if the desired sheet does not exist , it is created using the name and filter seleced.
                    myBrain.CreateInputViewPbsSheet(InputViewName, CostObjectFilter);
                }
            }
        }

        private bool sheetExistsByID(string sheetID)
        {
            return myBrain.CheckForSheetById(sheetID);
        }

		/// <summary>
		/// Expects the header in row index 1 and data from row index 2. If no "Name" header is
		/// found, column 0 is read instead. Cells are cast to string, so a non-text cell throws.
		/// </summary>
		private List<string> GetEscalNamesFromSheet(string wbName)
		{
			object[,] escalData = this.GetSheetDataByName("Escalations");
			List<string> list = new List<string>();
			int j = 0;
			for (int i = 0; i < escalData.GetLength(1); i++)
			{
				if ((string)escalData[1, i] == "Name")
				{
					j = i;
					break;
				}
			}
			for (int k = 2; k < escalData.GetLength(0); k++)
			{
				list.Add((string)escalData[k, j]);
			}
			return list;
		}

		/// <summary>
		/// headerRow is a zero-based index into the sheet data. If columnHeader is missing, column
		/// 0 is returned instead of an empty list. Every cell is read with ToString(), so a null
		/// cell throws.
		/// </summary>
		private List<string> GetColumnValuesFromSheet(string wbName, string sheetName, string columnHeader, int headerRow)
		{
			object[,] data = this.GetSheetDataByName(sheetName);
			List<string> list = new List<string>();
			int j = 0;
			for (int i = 0; i < data.GetLength(1); i++)
			{
				if (data[headerRow, i].ToString() == columnHeader)
				{
					j = i;
					break;
				}
			}
			for (int k = headerRow + 1; k < data.GetLength(0); k++)
			{
				list.Add(data[k, j].ToString());
			}
			return list;
		}

        /// <summary>
        /// Any edit marks the sheet as differing from the in-memory project before the brain
        /// records it.
        /// </summary>
        public void ExcelSheetChanged(string sheetName, int row, int column, object[,] value2, string sheetId)
        {
            SetProjectStatusMsg("ExcelProjectDiferent");
            myBrain.ExcelSheetChanged(sheetName, row, column, value2, sheetId);
        }
        /// <summary>
        /// Returns the auto-calc preference.
        /// </summary>
        /// <returns>whether auto-calc was on</returns>
        public bool AutoCalcOn()
        {
            return myBrain.GetPreferences().AutoCalc;
        }

        /// <summary>
        /// Toggles the auto-calc preference and saves it.
        /// </summary>
        public void FlipAutoCalc()
        {
            // The toggle takes effect in memory at once and is then saved to disk.
            myBrain.GetPreferences().AutoCalc = !myBrain.GetPreferences().AutoCalc;
            myBrain.SavePreferenceData();
        }

		/// <summary>
		/// Launches the RunCalculator command
		/// </summary>
		public void RunCalculators(string wbName)
		{
			try
			{
				LogWorkbookName(wbName, "Calculate Calculators");
				// Make sure we have a TPFileName before calculating
				if (!myBrain.TestAndNotifyTPProjectOpen()) { return; }

                if (!myBrain.ValidateSheetIDs())
                {
                    myBrain.SendMsg(myBrain.GetSheetIDsInvalidMsg());
                    return;
                }

				// Same focus restore as CalculateProject, because running calculators can switch
				// sheets.
				string origSheetInFocus = this.GetCurrentSheet();
				// Required to differentiate between lowest level and higher level calculations
				myBrain.SetCurrentOperation(CurrentOperation.CalculateProject);

				myBrain.RunCalculators();
				this.SelectSheetByName(origSheetInFocus);

				// Add code to update the status bar on the MainForm/Excel, on memory but not saved yet
				this.SetProjectStatusMsg("ExcelProjectDiferent");
				this.SetProjectStatusMsg("ProjectFileDifferent");
			}
			catch (InputValidationException)
			{ return; }
			catch (Exception e)
			{ myBrain.SendErrMsg(e.Message, e.ToString()); }
			finally
			{ myBrain.SetCurrentOperation(CurrentOperation.Idle); }
		}

        /// <summary>
        /// Launches the LookupCalcValues command
        /// </summary>
        public void LookupCalcValues(string wbName, string sheetName, int row, int col, string value = null)
        {
            try
            {
                LogWorkbookName(wbName, "Calculate Calculators");
                // Make sure we have a TPFileName before calculating
                if (!myBrain.TestAndNotifyTPProjectOpen()) { return; }

                // Get all the input values and values to populate dialog
                Tuple<string, string, string, string, string, List<string>, List<string>> calcValuesList = myBrain.GetCalculatorInputValues(sheetName, row, col);

                // Stop if the there was an issue reading the calc values
                if (calcValuesList.Item4.Count() == 0)
                {
                    return;
                }

                LookupCalcValViewModel viewModel = new LookupCalcValViewModel();


                // Generate the VM for the dialog
                viewModel.SetData(calcValuesList.Item1, calcValuesList.Item2, calcValuesList.Item3, calcValuesList.Item4,
                    calcValuesList.Item5, calcValuesList.Item6);

                // Only launch the dialog if value to replace hasn't been specified
                if (value == null && LookupCalcValuesEvent != null)
                {
                    LookupCalcValuesEvent(this, new MainViewModel_LaunchLookupCalcValuesEventArgs(viewModel));
                }
                else
                {
                    viewModel.InputSelected(value);
                    viewModel.IsCanceled(false);
                }

                // A leading apostrophe is doubled because Excel treats one leading apostrophe as a
                // text prefix and hides it. Doubling keeps the original apostrophe visible in the
                // cell.
                if(viewModel.SelectedVal != null && viewModel.SelectedVal.StartsWith("'"))
                    viewModel.InputSelected("'" + viewModel.SelectedVal);

                // if the user didn't cancel, change the sheet and return control to user also update the TPDataCache on myBrain
                if (!viewModel.IsCancled && !string.IsNullOrEmpty(viewModel.SelectedVal))
                {
                    // update the local TP cache on myBrain so we don't have to udpate the whole excel sheet 
                    // Check to see if the selected value is in the readable list;
                    // If so, replace the value with the parallel input value
                    if (calcValuesList.Item7.Count().Equals(0))
                    {
                        myBrain.UpdateCellOnSheet(sheetName, row, col, viewModel.SelectedVal);
                    }
                    else
                    {
                        // find the associate input value and popluate the cell with it, user won't see this
                        int ind = calcValuesList.Item6.IndexOf(viewModel.SelectedVal);
                        myBrain.UpdateCellOnSheet(sheetName, row, col, calcValuesList.Item7[ind]);
                    }
                }
            }
            catch (InputValidationException)
            { return; }
            catch (Exception e)
            { myBrain.SendErrMsg(e.Message, e.ToString()); }
            finally
            { myBrain.SetCurrentOperation(CurrentOperation.Idle); }
        }

        /// <summary>
        /// Launches the GetPivotData command
        /// </summary>
        public void GetPivotData(string wbName)
        {
            try
            {
                LogWorkbookName(wbName, "Get Pivot Data");
                // Make sure we have a TPFileName before calculating
                if (!myBrain.TestAndNotifyTPProjectOpen()) { return; }

                // Marked as a calculation so the brain handles it as a top-level operation. The
                // finally block resets it to Idle.
                myBrain.SetCurrentOperation(CurrentOperation.CalculateProject);

                myBrain.GetPivotData();

            }
            catch (InputValidationException)
            { return; }
            catch (Exception e)
            { myBrain.SendErrMsg(e.Message, e.ToString()); }
            finally
            { myBrain.SetCurrentOperation(CurrentOperation.Idle); }
        }

        /// <summary>
        /// Launches the Open Project command. Used for ModelCenter integration.
        /// </summary>
        public void OpenProjectForModelCenter(string wbName)
        {
            // After the API open, the project is calculated at once so the outputs match the
            // sheet.
            myBrain.ApiOpenProjectForModelCenter();
            CalculateProject(wbName);
        }

        /// <summary>
        /// Non-interactive calibration setup. The event lets the UI bind the view model, then the
        /// API values overwrite it, and the result is always applied with columns created. No
        /// subscriber throws, which is reported as an error.
        /// </summary>
        public void SetupCalibrationForApi(string co_A, string inputA, string coMetric, string metric, double tolerance, int maxTries, bool doubleCalib, bool applyCalibrations)
        {
            try
            {
                //Preferences needed in the ViewModel/UI SetupCalibration Dialog
                Preferences prefs = myBrain.GetPreferences();
                CalibSetupViewModel calVM = new CalibSetupViewModel(prefs, myBrain);
                LaunchSetupCalibrationEvent(this, new MainViewModel_SetupCalibrationEventArgs(calVM, true));
                calVM.SetDataFromAPI(co_A, inputA, coMetric, metric, tolerance, maxTries, doubleCalib, applyCalibrations);

                prefs.CalibrationCO_A = calVM.CalibCO_A;
                prefs.CalibrationCO_B = calVM.CalibCO_B;
                prefs.CalibrationCO_Metric = calVM.CalibCO_Metric;
                prefs.CalibrationInput_A = calVM.CalibInputA;
                prefs.CalibrationInput_B = calVM.CalibInputB;
                prefs.CalibrationMetric = calVM.CalibMetric;
                prefs.CalibrationTolerance = calVM.CalibTolerance;
                prefs.CalibrationMaxTries = calVM.CalibMaxTries;
                prefs.DoubleCalib = calVM.DoubleCalibCLicked;
                prefs.CalibrationApplyCalibrations = calVM.ApplyCalibrationsClicked;
                myBrain.UpdatePreferences(prefs);
                calVM.CreateColumns();
                myBrain.SavePreferenceData();
            }
            catch (Exception e)
            {
                myBrain.SendErrMsg(e.Message, e.ToString());
            }
        }

        /// <summary>
        /// Launches the LookUpValueInfo command
        /// </summary>
        public Tuple<string[], string[]> LookUpValueInputInfo(string wbName, string sheetName, int row, int col)
        {
            try
            {
                LogWorkbookName(wbName, "Calculate Calculators");
                // Make sure we have a TPFileName before calculating
                if (!myBrain.TestAndNotifyTPProjectOpen()) { return new Tuple<string[], string[]>(null, null); }

                // Get all the input values and values to populate dialog
                Tuple<string, string, string, string, string, List<string>, List<string>> calcValuesList = myBrain.GetCalculatorInputValues(sheetName, row, col);
                // The first array holds Item1 to Item5 in order and the second the readable
                // choices. Both are null when no project is open or an error occurred.
                return new Tuple<string[], string[]>(new string[] { calcValuesList.Item1, 
                    calcValuesList.Item2, calcValuesList.Item3, calcValuesList.Item4, calcValuesList.Item5},
                    calcValuesList.Item6.ToArray());
            }
            catch (InputValidationException)
            { return new Tuple<string[], string[]>(null, null); }
            catch (Exception e)
            { myBrain.SendErrMsg(e.Message, e.ToString()); return new Tuple<string[], string[]>(null, null); }
            finally
            { myBrain.SetCurrentOperation(CurrentOperation.Idle); }
        }

        public object[,] GetSheetDataByName(string sheetName, bool textOnly = false)
        {
            return this.myBrain.GetSheetDataByName(sheetName, textOnly).Data;
        }

        public object[,] GetColumn(int column, string sheetName, bool textOnly = false)
        {
            return this.myBrain.GetSheetDataByName(sheetName, textOnly).GetSingleColumnArray(column);
        }

        public object[,] GetRow(int row, string sheetName, bool textOnly = false)
        {
            return this.myBrain.GetSheetDataByName(sheetName, textOnly).GetSingleRowArray(row);
        }

        public string GetCurrentProject()
        {
            return myBrain.GetTPFileName();
        }

        /// <summary>
        /// Returns the brain's Excel-dirty flag, so true means the sheet has edits not yet
        /// calculated.
        /// </summary>
        public bool GetCalculatedFlag()
        {
            return myBrain.GetExcelDirty();
        }

        /// <summary>
        /// Returns the project-dirty flag, so true means the project has unsaved changes.
        /// </summary>
        public bool GetProjectSavedFlag()
        {
            return myBrain.GetProjectDirty();
        }

        public void SetIsAPI(bool isAPI)
        {
            myBrain.SetIsAPI(isAPI);
        }

        public string GetAPIMessage()
        {
            return myBrain.GetAPIMessage();
        }

        public void SelectProjectData(bool projectProperties, bool worksheetSets, bool escalations, bool uncertainty, bool attributes, bool notes, bool activities, bool resources, bool findingsActResMultipliers)
        {
            myBrain.SetProjectDataPreferences(projectProperties, worksheetSets, escalations, uncertainty, attributes, notes, activities, resources, findingsActResMultipliers);
            myBrain.FillExcelFromPreferences();
            myBrain.SavePreferenceData();
        }

        public void LaunchPreferences()
        {
            SheetSelectorViewModel prefsVM = new SheetSelectorViewModel(myBrain);
            prefsVM.SetPrefs(myBrain.GetPreferences());
            {
                if (LaunchPreferencesDialogEvent != null)
                {
                    LaunchPreferencesDialogEvent(this, new MainViewModel_LaunchPrefsEventArgs(prefsVM));
                }
            }
            // Preferences change only on OK. A cancelled dialog leaves both memory and the file
            // unchanged.
            if (!prefsVM.IsCancled)
            {
                myBrain.UpdatePreferences(prefsVM.GetPrefs());
                myBrain.SavePreferenceData();
            }
        }

        /// <summary>
        /// Launches the Input and Metric selection form
        /// </summary>
        public SelInputMetricsViewModel LaunchInputMetricSelect(bool displayEmptyImpMetMsg, bool showDialog)
        {
            // The focused sheet is restored after the dialog because selecting inputs can create
            // or activate sheets.
            string origSheetInFocus = GetCurrentSheet();
            myBrain.LoadPreferences();  // Setup PreferenceData Object
            SelInputMetricsViewModel viewModel = new SelInputMetricsViewModel(curTPVersion, displayEmptyImpMetMsg);
            viewModel.ConfigureVM(myBrain.GetPreferences().selectedImpMet, myBrain);
            viewModel.SetDisplayEmptyInpMetMsg(displayEmptyImpMetMsg);

            if (LaunchMainViewInpMetDialogEvent != null)
            {
                // The PBS ID check runs only when a UI is attached. Without one the view model is
                // returned unvalidated and nothing is shown.
                if (!myBrain.ValidatePbsID())
                {
                    myBrain.SendMsg(myBrain.GetSheetIDsInvalidMsg());
                    return viewModel;
                }
                LaunchMainViewInpMetDialogEvent(this, new MainViewModel_LaunchInpMetEventArgs(viewModel, showDialog));
            }

            SelectSheetByName(origSheetInFocus);
            return viewModel;
        }

		/// <summary>
		/// Launches the temporals selection form
		/// </summary>
		public TemporalSelectedViewModel LaunchTemporalSelect(bool showDialog)
		{
			myBrain.LoadPreferences();  // Setup PreferenceData Object

			TemporalSelectedViewModel viewModel = new TemporalSelectedViewModel(curTPVersion);
			List<string> selectedTemporals = myBrain.GetPreferences().GetSelectedTemporalInputFullPaths();
			List<InputMetricSelection> availTemporals = myBrain.GetPreferences().selTemporalInputs.Values.ToList();
			viewModel.ConvfigureVM(selectedTemporals, myBrain);

			if (LaunchTemporalsEvent != null)
			{
				LaunchTemporalsEvent(this, new MainViewModel_SetupTemporalEventArgs(viewModel, showDialog));
			}
			// A cancelled dialog leaves the temporal preferences unchanged and unsaved.
			if (viewModel.IsCancled) { return viewModel; }
			List<string> selTemporals = viewModel.SelectedTemporals;
			Preferences prefs = myBrain.GetPreferences();
			prefs.UpdateSelectedTemporalInputs(selTemporals);
			myBrain.UpdatePreferences(prefs);
			myBrain.SavePreferenceData();
			return viewModel;
		}

        /// <summary>
        /// Launches the calculator selector form
        /// </summary>
        public CalculatorSelectedViewModel LaunchCalculatorSelector(bool showDialog)
        {
            string origSheetInFocus = GetCurrentSheet();
            myBrain.LoadPreferences(); // Setup PreferenceData Object
            CalculatorSelectedViewModel viewModel = new CalculatorSelectedViewModel(curTPVersion);
            viewModel.ConvfigureVM(myBrain.GetPreferences().selCalculators, myBrain);

            if (SelectCalculatorsEvent != null)
            {
                SelectCalculatorsEvent(this, new MainViewModel_SelectCalculatorsEventArgs(viewModel, showDialog));
            }

            SelectSheetByName(origSheetInFocus);

            return viewModel;
        }

        /// <summary>
        /// This method is so that a tp project is never left out unsaved when the operation is closing the excel book when xl closes,
        /// starting a new project, or starting an existing project. The method achieves this by handling any projectDirty
        /// state and either saving it, saveAsing it or discarding it, otherwise the method cancels the parent operation
        /// currently in play. Called specifically for the Open and Save handlers of the lowest level UI. Basically Excel handles
        /// the cancellation of a number of operations, but since TruePlanning builds on top of existing file formats we must
        /// handle manually.
        /// </summary>
        private bool ContinueWithProjectDirty(string wbName, bool excelClosing, bool calculate, string saveDialogOption = null, string saveAsFileName = null)
        {
            // Launch the dirty project handler dialog only if the project is dirty
            if (myBrain.GetProjectDirty() || calculate)
            {
                string userChoice = "Cancel";
                // First, initialize the viewModel
                DirtyProjectHandlerViewModel viewModel = new DirtyProjectHandlerViewModel("Save", "SaveAs", "Discard", "Cancel", !excelClosing);

                // Get the user selection from the Dialog in the UI 
                if (string.IsNullOrEmpty(saveDialogOption))
                {
                    viewModel.userSelectedAction = userChoice;
                    if (this.DirtyProjectHandlingEvent != null) { this.DirtyProjectHandlingEvent(this, new MainViewModel_DirtyProjectHanlingEventArgs(viewModel)); }
                }
                else
                {
                    viewModel.userSelectedAction = saveDialogOption;
                }

                // Handle the users response
                bool continueWithOp = false;
                if (viewModel.userSelectedAction == viewModel.CancelStr)
                {
                    continueWithOp = false;
                }
                else if (viewModel.userSelectedAction == viewModel.SaveStr)
                {
                    continueWithOp = true;
                    // calculate is passed on so the save can calculate pending edits first. When
                    // called from OpenProject this calculation has already run.
                    this.SaveProject(wbName, calculate);
                }
                else if (viewModel.userSelectedAction == viewModel.SaveAsStr)
                {
                    continueWithOp = true;
                    this.SaveAsProject(wbName, calculate, saveAsFileName);
                }
                else if (viewModel.userSelectedAction == viewModel.IgnoreStr)
                {
                    // Discard any changes to the existng project since the user does not care to save them, you can lose data
                    continueWithOp = true;
                }
                return continueWithOp;
            }
            else
                return true;
        }
        #endregion
        #region Private methods

        /// <summary>
        /// Passes the message through to the SetMenuStausEvent so that the main excel sheet can be updated.
        /// </summary>
        private void SetProjectStatusMsg(string msg)
        {
            if (this.SetMenuStatusEvent != null)
            {
                SetMenuStatusEvent(this, new MainViewModel_SetMenuStatusEventArgs(msg));
            }
        }

        /// <summary>
        /// Logs the workbook name to trace issues on close ups
        /// </summary>
        private void LogWorkbookName(string wbName, string methodName)
        {
            myBrain.LogMsg(String.Format("Current workbook: {0} for method: {1}", wbName, methodName));
        }

        //
        // Methods for to control access to the sheet
        //

        /// <summary>
        /// Selects the sheet in Excel by the given sheet name.
        /// </summary>
        /// <param name="sheetName">Sheet to select by name.</param>
        private void SelectSheetByName(string sheetName)
        {
            myBrain.SelectSheetByName(sheetName);
        }

        /// <summary>
        /// Selects the sheet in Excel by the given sheet id.
        /// </summary>
        /// <param name="sheetId">Sheet to select by id.</param>
        private void SelectSheetById(string sheetId)
        {
            myBrain.SelectSheetById(sheetId);
        }

        /// <summary>
        /// Gets a list of sheets in Excel by name.
        /// </summary>
        /// <returns>List of sheet names.</returns>
        private List<string> GetListOfSheetNames()
        {
            return myBrain.GetListOfSheets();
        }

        /// <summary>
        /// Called to retrieve the sheet name for the unexpected sheet addition by diffing the original list and the updated one
        /// </summary>
        private string GetNewSheet(List<string> origSheetNames)
        {
            // Returns the first sheet name missing from origSheetNames, or an empty string when
            // the workbook has no sheets.
            List<string> newSheetNames = myBrain.GetListOfSheets();
            IEnumerable<string> sheetName = newSheetNames.Except(origSheetNames);
            
            string newSheet = String.Empty;
            
            if (newSheetNames.Count() > 0) { newSheet = sheetName.First(); }

            return newSheet;
        }

        /// <summary>
        /// Get the current sheet in Excel.
        /// </summary>
        /// <returns>Current sheet name.</returns>
        private string GetCurrentSheet()
        {
            return myBrain.GetCurrentSheet();
        }

        /// <summary>
        /// Handles the opening of the project, private method that works off the UI state plus calls several Brain methods to populate the UI.
        /// </summary>
        private void OpenProjectInternal()
        {
            // The user's auto-calc setting is saved before loading and restored in finally.
            // Filling sheets would otherwise start a calculation for each change.
            bool autoCalcSetting = myBrain.GetPreferences().AutoCalc;

            try
            {
                myBrain.SendStatus("Loading Preferences");
                myBrain.LogMsg("MainViewMode.OpenProjectInternal: Loading  Preferences");

                myBrain.LoadPreferences();

                // Set after LoadPreferences, because a reload would bring the saved value back.
                myBrain.GetPreferences().AutoCalc = false;      // Turn Off for Project Load  
                                                                // Create the Selects sheets, if we don't have a proper PBS sheet
                if (myBrain.GetPreferences().IncludeAllInputs)
                {
                    myBrain.LogMsg("MainViewMode.OpenProjectInternal: Creating all inputs Excel sheet. ");
                    myBrain.CreateCOSheetAllInputs();
                }
                else if (!myBrain.ValidPBSSheetExists())
                {
                    if (!myBrain.AnyInputMetricSelected())
                    {
                        LaunchInputMetricSelect(true, true);
                        myBrain.LoadPreferences();
                        if (!myBrain.AnyInputMetricSelected())
                        {
                            myBrain.SendMsg(myBrain.LRS("Err_NotEnoughDataToOpenSheet"));
                            return;
                        }
                    }

                    myBrain.LogMsg("MainViewMode.OpenProjectInternal: Creating CO sheet");
                    myBrain.CreateCOSheets();
                }
                
                myBrain.SendStatus("Creating Temporal Sheets");
                myBrain.CreateTemporalSheets();

                myBrain.SendStatus("Creating Calculator Sheets");
                myBrain.CreateCalculatorSheets();
                myBrain.SendStatus("Filling Excel with project data");
                myBrain.LogMsg("MainViewMode.OpenProjectInternal: Filling Excel with project data");
                //Re-populate data so that we can calculate after the open process is complete
                if (myBrain.GetPreferences().OnlyUpdateOutputsOnOpen)
                {
                    myBrain.FillPBSSheet();
                }
                else
                {
                    myBrain.FillExcelFromProject();
                }

                myBrain.SendStatus("Project Data Loaded");
                myBrain.LogMsg("MainViewMode.OpenProjectInternal: Project Data Loaded");
                // Clean runs after the fill so the writes made while loading do not count as user
                // edits.
                myBrain.Clean();

                // Add code to update the status bar on the MainForm/Excel
                SetProjectStatusMsg(myBrain.GetTPFileName());

                if (myBrain.GetPreferences().OnlyUpdateOutputsOnOpen)
                { SetProjectStatusMsg("ExcelProjectDiferent"); }
                else
                { SetProjectStatusMsg("ExcelProjectSame"); }
                
                SetProjectStatusMsg("ProjectFileSame");
            }
            finally
            {
                myBrain.GetPreferences().AutoCalc = autoCalcSetting;  // Revert back to pref
            }
        }

        /// <summary>
        /// Private helper method for converting excel number values to doubles
        /// </summary>
        private double CO2D(object obj)
        {
            if (obj == null) return 0.0;
            double result = 0;
            if (!(Double.TryParse(obj.ToString(), out result)))
            {
                result = 0.0;
            }
            return result;
        }

        /// <summary>
        /// Private helper method for converting excel number values to integers
        /// </summary>
        private int CO2I(object obj)
        {
            if (obj == null) return 0;
            int result = 0;
            if (!(int.TryParse(obj.ToString(), out result)))
            {
                result = 0;
            }
            return result;
        }

        /// <summary>
        /// Private helper method for checking to see if we can convert excel number value to a double
        /// </summary>
        private bool IOaD(object obj)
        {
            if (obj == null) return false;
            double result = 0;
            return Double.TryParse(obj.ToString(), out result);
        }

        /// <summary>
        /// Private helper method for checking to see if we can convert excel number value to an integer
        /// </summary>
        private bool IOaI(object obj)
        {
            if (obj == null) return false;
            int result = 0;
            return int.TryParse(obj.ToString(), out result);
        }

        /// <summary>
        /// Private helper method for checking to see if we can convert excel object to string
        /// </summary>
        private string CO2S(object obj)
        {
            if (obj == null) return String.Empty;
            else return obj.ToString();
        }
        #endregion

    }
}

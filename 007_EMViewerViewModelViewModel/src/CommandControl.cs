using System;
using System.Collections.Generic;

namespace EMViewerViewModel.ViewModel
{
    /// <summary>
    /// use this class when adding a new command
    /// 1.  add a name to the Commands list
    /// 2.  elsewhere:  create an instance of RelayCommand
    /// 3.  in the constructor: "instance"."CanRunCommandDelegate = CanRunUpdateState
    /// 3a. and "instance".ClearStateDelegate = ClearState
    /// 4.  add a function for CanRunUpdateState and return false if
    ///     the command cannot be run under the current conditions
    /// 5.  add a case statement for the new option in public void UpdateCommandState
    ///     (Commands cmd) {...}  and modify the state as required
    /// 6.  add the new command to the CommandList
    /// </summary>
    public class CommandControl
    {
        /// <summary>
        /// Every value except Undefined has its own branch in CanRunCommand. Undefined must stay
        /// last. Anything unmatched falls to the default branch, which treats it like Undefined and
        /// is never runnable.
        /// </summary>
        public enum Commands
        {
            ApplyPattern,
            CloseTPMap,
            CreatePattern,
            ExitApp,
            ExportToAceit,
            ExportToBOEMax,
            ExportToExcel,
            ExportWBSToExcel,
            ExportMappingToExcel,
            ExportToBelroTix,
            ExportToQDV,
            ExportTPGen,
            ImportTPGen,
            ImportTPMapToQDV,
            ImportWbsFromAceit,
            ImportWbsFromBOEMax,
            ImportWbsFromExcel,
            ImportWbsWithMappingsFromExcel,
            ImportWbsFromBelroTix,
            ImportWbsFromQDV,
            /// <summary>
            /// ImportWbsStart, ImportWbsWithMappingsStart and the two MappingValidation values are
            /// not in the menu list. They exist only so their callers can push state through
            /// UpdateCommandState.
            /// </summary>
            ImportWbsStart,                  // state changer command
            ImportWbsWithMappingsStart,      // state changer command
            LaunchAbout,
            MakeAssignment,
            MappingWorksheet,
            EditMapping,
            NewTPMap,
            OpenTPMap,
            OpenTPProject,
            SaveAsTPMap,
            SaveTPMap,             
            ShowHideZeroValueActivities,
            SuspendGridUpdate,
            MappingValidationSucceed,        // state changer command
            MappingValidationFailed,         // state changer command
            Undefined // always last
        }

        /// <summary>
        /// The four state flags are set only by the UpdateState methods. They start false and are
        /// all cleared again by CloseTPMap and ExitApp.
        /// </summary>
        private bool TPMapState;
        private bool TPProjectState;
        private bool WbsState;
        private bool QDVState;
        /// <summary>
        /// TPInstalled is fixed at construction and no command ever changes it. When it is false,
        /// every command that tests it stays unavailable for the life of this instance.
        /// </summary>
        private bool TPInstalled;
        /// <summary>
        /// This list sets the order and membership of what GetAvailableMenuList returns. A command
        /// left out of it never appears in a menu, even when CanRunCommand would allow it.
        /// </summary>
        private List<Commands> cmdForMenu;

        #region constructor and helpers

        /// <summary>
        /// tpInst gates new-map, save, project and most import/export commands for this instance's
        /// lifetime.
        /// </summary>
        public CommandControl(bool tpInst)
        {
            // initial conditions
            TPInstalled = tpInst;

            TPMapState = false;
            TPProjectState = false;
            WbsState = false;
            QDVState = false;

            cmdForMenu = new List<Commands>();
            cmdForMenu.Add(Commands.ApplyPattern);
            cmdForMenu.Add(Commands.CloseTPMap);
            cmdForMenu.Add(Commands.CreatePattern);
            cmdForMenu.Add(Commands.ExitApp);
            cmdForMenu.Add(Commands.ExportToExcel);
            cmdForMenu.Add(Commands.ExportWBSToExcel);
            cmdForMenu.Add(Commands.ExportMappingToExcel);
            cmdForMenu.Add(Commands.ExportToAceit);
            cmdForMenu.Add(Commands.ExportToAceit);
            cmdForMenu.Add(Commands.ExportToBOEMax);
            cmdForMenu.Add(Commands.ExportToBelroTix);
            cmdForMenu.Add(Commands.ExportToQDV);
            cmdForMenu.Add(Commands.ExportTPGen);
            cmdForMenu.Add(Commands.ImportTPGen);
            cmdForMenu.Add(Commands.ImportTPMapToQDV);
            cmdForMenu.Add(Commands.ImportWbsFromAceit);
            cmdForMenu.Add(Commands.ImportWbsFromAceit);
            cmdForMenu.Add(Commands.ImportWbsFromBOEMax);
            cmdForMenu.Add(Commands.ImportWbsFromExcel);
            cmdForMenu.Add(Commands.ImportWbsWithMappingsFromExcel);
            cmdForMenu.Add(Commands.ImportWbsFromBelroTix);
            cmdForMenu.Add(Commands.ImportWbsFromQDV);
            cmdForMenu.Add(Commands.LaunchAbout);
            cmdForMenu.Add(Commands.OpenTPMap);
            cmdForMenu.Add(Commands.OpenTPProject);
            cmdForMenu.Add(Commands.NewTPMap);
            cmdForMenu.Add(Commands.SaveAsTPMap);
            cmdForMenu.Add(Commands.SaveTPMap);
            cmdForMenu.Add(Commands.SuspendGridUpdate);
            cmdForMenu.Add(Commands.ShowHideZeroValueActivities);
            cmdForMenu.Add(Commands.MappingWorksheet);
            cmdForMenu.Add(Commands.EditMapping);
        }
        #endregion

        #region public methods

        /// <summary>
        /// Called by all classes processing Commands to determine of the
        /// command is runnable. 
        /// </summary>
        /// <param name="cmd"></param>
        /// <returns>True if runnable, False if not</returns>
        public bool CanRunCommand(Commands cmd)
        {
            // Starts false so that any command without a matching branch is reported as not
            // runnable.
            bool rc = false;

            switch (cmd)
            {
                case Commands.ApplyPattern:
                    rc = CanRunApplyPattern();
                    break;
                case Commands.CloseTPMap:
                    rc = CanRunCloseTPMap();
                    break;
                case Commands.CreatePattern:
                    rc = CanRunCreatePattern();
                    break;
                case Commands.ExitApp:
                    rc = CanRunExitApp();
                    break;
                case Commands.ExportToAceit:
                    rc = CanRunExportToAceit();
                    break;
                case Commands.ExportToBOEMax:
                    rc = CanRunExportToBOEMax();
                    break;
                case Commands.ExportToExcel:
                    rc = CanRunExportToExcel();
                    break;
                case Commands.ExportWBSToExcel:
                    rc = CanRunExportWBSToExcel();
                    break;
                case Commands.ExportMappingToExcel:
                    rc = CanRunExportMappingToExcel();
                    break;
                case Commands.ExportToBelroTix:
                    rc = CanRunExportToBelroTix();
                    break;
                case Commands.ExportToQDV:
                    rc = CanRunExportToQDV();
                    break;
                case Commands.ExportTPGen:
                    rc = CanRunExportTPGen();
                    break;
                case Commands.ImportTPGen:
                    rc = CanRunImportTPGen();
                    break;
                case Commands.ImportTPMapToQDV:
                    rc = CanRunImportTPMapToQDV();
                    break;
                case Commands.ImportWbsFromAceit:
                    rc = CanRunImportWbsFromAceit();
                    break;
                case Commands.ImportWbsFromBOEMax:
                    rc = CanRunImportWbsFromBOEMax();
                    break;
                case Commands.ImportWbsFromExcel:
                    rc = CanRunImportWbsFromExcel();
                    break;
                case Commands.ImportWbsWithMappingsFromExcel:
                    rc = CanRunImportWbsWithMappingsFromExcel();
                    break;
                case Commands.ImportWbsFromBelroTix:
                    rc = CanRunImportWbsFromBelroTix();
                    break;
                case Commands.ImportWbsFromQDV:
                    rc = CanRunImportWbsFromQDV();
                    break;
                case Commands.ImportWbsStart:
                    rc = CanRunImportWbsStart();
                    break;
                case Commands.ImportWbsWithMappingsStart:
                    rc = CanRunImportWbsWithMappingsStart();
                    break;
                case Commands.LaunchAbout:
                    rc = CanRunLaunchAbout();
                    break;
                case Commands.OpenTPMap:
                    rc = CanRunOpenTPMap();
                    break;
                case Commands.OpenTPProject:
                    rc = CanRunOpenTPProject();
                    break;
                case Commands.NewTPMap:
                    rc = CanRunNewTPMap();
                    break;
                case Commands.SaveAsTPMap:
                    rc = CanRunSavAsTPMap();
                    break;
                case Commands.SaveTPMap:
                    rc = CanRunSaveTPMap();
                    break;
                case Commands.ShowHideZeroValueActivities:
                    rc = CanRunShowHideZeroValueActivities();
                    break;
                case Commands.SuspendGridUpdate:
                    rc = CanRunSuspendGridUpdate();
                    break;
                case Commands.MakeAssignment:
                    rc = CanRunMakeAssignment();
                    break;
                case Commands.MappingWorksheet:
                    rc = CanRunMappingWorksheet();
                    break;
                case Commands.EditMapping:
                    rc = CanRunEditMapping();
                    break;
                // Undefined and any unlisted value both resolve to false, so a new enum member
                // stays disabled until it gets its own case here.
                case Commands.Undefined:
                    rc = CanRunUndefined();
                    break;
                default:
                    rc = CanRunUndefined();
                    break;
            }

            return rc;
        }

        /// <summary>
        /// New map is possible if TP is installed
        /// </summary>
        /// <returns></returns>
        private bool CanRunNewTPMap()
        {
            // Unlike opening an existing map, creating one requires the installed flag.
            return TPInstalled;
        }

        /// <summary>
        /// Open map can always be run
        /// </summary>
        /// <returns></returns>
        private bool CanRunOpenTPMap()
        {
            return true;
        }

        /// <summary>
        /// TPMap must be active
        /// </summary>
        /// <returns></returns>
        private bool CanRunCloseTPMap()
        {
            // Closing is offered only once a map has been opened, created or restored by a
            // successful mapping validation.
            return TPMapState;
        }

        /// <summary>
        /// Not installed, TPMap and TPProject must be active
        /// </summary>
        /// <returns></returns>
        private bool CanRunSaveTPMap()
        {
            bool rc = false;

            // The map, the install flag and the project must all be present before the map can be
            // saved. A map opened without a project cannot be saved.
            if (TPMapState && TPInstalled && TPProjectState)
            {
                rc = true;
            }
            return rc;
        }

        /// <summary>
        /// Not installed, TPMap and TPProject must be active
        /// </summary>
        /// <returns></returns>
        private bool CanRunSavAsTPMap()
        {
            bool rc = false;
            
            if (TPMapState && TPInstalled && TPProjectState)
            {
                rc = true;
            }
            return rc;
        }

        /// <summary>
        /// Not installed, TPMap must be active but not TPProject
        /// </summary>
        /// <returns></returns>
        private bool CanRunOpenTPProject()
        {
            bool rc = false;
            // This is a non-short-circuit AND, which gives the same result on bools. Opening a
            // project is offered only while a map is loaded and no project is open yet. It
            // disappears once OpenTPProject has run.
            if(TPMapState & TPInstalled & !TPProjectState)
            {
                rc = true;
            }
            return rc;
        }

        /// <summary>
        /// QDV installed
        /// </summary>
        /// <returns></returns>
        private bool CanRunImportTPMapToQDV()
        {
            // This depends only on the QDV flag, which only ImportWbsFromQDV sets and only
            // CloseTPMap and ExitApp clear.
            return QDVState;
        }

        /// <summary>
        /// Not installed, TPMap must be active & TPProject must be open & QDV not installed
        /// </summary>
        /// <returns></returns>
        private bool CanRunImportWbsFromExcel()
        {
            // All the Excel, Aceit, BelroTix, QDV and TPGen imports need map, project and install
            // flag. They are blocked once a QDV import has happened, so a second import from any
            // source is refused after a QDV import.
            return TPMapState & TPProjectState & TPInstalled & !QDVState;
        }

        /// <summary>
        /// Not installed, TPMap must be active & TPProject must be open & QDV not installed
        /// </summary>
        /// <returns></returns>
        private bool CanRunImportWbsWithMappingsFromExcel()
        {
            return TPMapState & TPProjectState & TPInstalled & !QDVState;
        }

        /// <summary>
        /// Not installed, TPMap must be active & TPProject must be open & QDV not installed
        /// </summary>
        /// <returns></returns>
        private bool CanRunImportWbsFromAceit()
        {
            return TPMapState & TPProjectState & TPInstalled & !QDVState;
        }

        /// <summary>
        /// Not implemented
        /// </summary>
        /// <returns></returns>
        private bool CanRunImportWbsFromBOEMax()
        {
            // This always returns false, so this command never reaches the menu regardless of
            // state.
            return false;
        }

        /// <summary>
        /// TPMap must be active & TPProject must be open & QDV not installed
        /// </summary>
        /// <returns></returns>
        private bool CanRunImportWbsFromBelroTix()
        {
            return TPMapState & TPProjectState & TPInstalled & !QDVState;
        }

        /// <summary>
        /// TPMap must be active & TPProject must be open & QDV not installed
        /// </summary>
        /// <returns></returns>
        private bool CanRunImportWbsFromQDV()
        {
            return TPMapState & TPProjectState & TPInstalled & !QDVState;
        }

        /// <summary>
        /// Not installed, Start can always be run
        /// </summary>
        /// <returns></returns>
        private bool CanRunImportWbsStart()
        {
            // Always true, because this command is a state changer rather than a menu entry.
            Boolean state = true;
            return state;
        }

        /// <summary>
        /// Not installed, Start can always be run
        /// </summary>
        /// <returns></returns>
        private bool CanRunImportWbsWithMappingsStart()
        {
            return true;
        }

        /// <summary>
        /// TPMap must be active & TPProject must be open & QDV not installed
        /// </summary>
        /// <returns></returns>
        private bool CanRunImportTPGen()
        {
            return TPMapState & TPProjectState & TPInstalled & !QDVState;
        }

        /// <summary>
        /// Not installed, TPMap and WBS must be active, QDV not installed
        /// </summary>
        /// <returns></returns>
        private bool CanRunExportTPGen()
        {
            bool rc = false;
            // Export needs an imported WBS (WbsState), not just an open project. The TPGen, Aceit
            // and BelroTix exports are also refused after a QDV import.
            if (TPMapState && WbsState && TPInstalled && !QDVState)
            {
                rc = true;
            }
            return rc;
        }

        /// <summary>
        /// Not installed, TPMap and WBS must be active
        /// </summary>
        /// <returns></returns>
        private bool CanRunExportToExcel()
        {
            bool rc = false;
            // The Excel exports need map, WBS and install flag. Unlike the other exports, they
            // stay available after a QDV import.
            if (TPMapState && WbsState && TPInstalled)
            {
                rc = true;
            }
            return rc;
        }

        /// <summary>
        /// Not installed, TPMap and WBS must be active
        /// </summary>
        /// <returns></returns>
        private bool CanRunExportMappingToExcel()
        {
            bool rc = false;
            if (TPMapState && WbsState && TPInstalled)
            {
                rc = true;
            }
            return rc;
        }
/// <summary>
/// Not installed, TPMap and WBS must be active
/// </summary>
/// <returns></returns>
        private bool CanRunExportWBSToExcel()
        {
            bool rc = false;
            if (TPMapState && WbsState && TPInstalled)
            {
                rc = true;
            }
            return rc;
        }

        /// <summary>
        /// Not installed, TPMap and WBS must be active, QDV not installed
        /// </summary>
        /// <returns></returns>
        private bool CanRunExportToAceit()
        {
            bool rc = false;
            if (TPMapState && WbsState && TPInstalled && !QDVState)
            {
                rc = true;
            }
            return rc;
        }

        /// <summary>
        /// Not installed, not implemented
        /// </summary>
        /// <returns></returns>
        private bool CanRunExportToBOEMax()
        {
            return false;
        }

        /// <summary>
        /// Not installed, TPMap and WBS must be active, QDV not installed
        /// </summary>
        /// <returns></returns>
        private bool CanRunExportToBelroTix()
        {
            bool rc = false;
            if (TPMapState && WbsState && TPInstalled && !QDVState)
            {
                rc = true;
            }
            return rc;
        }

        /// <summary>
        /// QDV installed
        /// </summary>
        /// <returns></returns>
        private bool CanRunExportToQDV()
        {
            // Export to QDV is offered only after a WBS came from QDV, which mirrors the !QDVState
            // test on the other exports.
            return QDVState;
        }

        private bool CanRunLaunchAbout()
        {
            return true;
        }

        private bool CanRunShowHideZeroValueActivities()
        {
            // Only a loaded map is needed. No project or WBS is required.
            return TPMapState;
        }       

        private bool CanRunExitApp()
        {
            return true;
        }

        private bool CanRunMakeAssignment()
        {
            // This tests only WbsState. Any import that set the WBS flag makes assignment
            // possible, whatever the install flag says.
            return WbsState;
        }

        private bool CanRunUndefined() { return false; }
    
        private bool CanRunCreatePattern()
        {
            // Pattern and mapping commands need all four conditions: map, project, install flag
            // and an imported WBS.
            return TPMapState & TPProjectState & TPInstalled & WbsState;
        }

        private bool CanRunApplyPattern()
        {
            return TPMapState & TPProjectState & TPInstalled & WbsState;
        }

        private bool CanRunMappingWorksheet()
        {
            return TPMapState & TPProjectState & TPInstalled & WbsState;
        }

       private bool CanRunEditMapping()
        {
            return TPMapState & TPProjectState & TPInstalled & WbsState;
        }

        /// <summary>
        /// Not installed, TPMap and WBS must be active
        /// </summary>
        /// <returns></returns>
        private bool CanRunSuspendGridUpdate()
        {
            bool rc = false;
            // Grid suspension needs the same conditions as the Excel exports.
            if (TPMapState && WbsState && TPInstalled)
            {
                rc = true;
            }
            return rc;
        }

        /// <summary>
        /// Called (to have a "list of available commands") from each of the 
        /// ...DropdownViewModel
        /// </summary>
        /// <returns></returns>
        public List<Commands> GetAvailableMenuList()
        {
            // Builds a new list on each call, in the same order as cmdForMenu. Callers get a
            // snapshot that does not follow later state changes.
            List<Commands> rc = new List<Commands>();

            foreach (Commands cmd in cmdForMenu)
            {
                // Each entry is evaluated against the state at the moment of this call. After a
                // state change the list must be fetched again.
                if (CanRunCommand(cmd))
                    rc.Add(cmd);
            }

            return rc;
        }

        // 
        // All commands that include a change in state run this method!!
        // and then initiate a property changed command to trigger the 
        // appropriate menu commands to run their 'CanRun' methods
        // 
        /// <summary>
        /// Updates the internal state after the given command has run
        /// </summary>
        /// <param name="cmd"></param>
        public void UpdateCommandState(Commands cmd)
        {
            // This only changes flags. It does not check CanRunCommand first, so callers must
            // check runnability themselves before calling it.
            switch (cmd)
            {
                case Commands.ApplyPattern:
                    UpdateStateApplyPattern();
                    break;
                case Commands.CloseTPMap:
                    UpdateStateCloseTPMap();
                    break;
                case Commands.CreatePattern:
                    UpdateStateCreatePattern();
                    break;
                case Commands.ExitApp:
                    UpdateStateExitApp();
                    break;
                case Commands.ExportToAceit:
                    UpdateStateExportToAceit();
                    break;
                case Commands.ExportToExcel:
                    UpdateStateExportToExcel();
                    break;
                case Commands.ExportWBSToExcel:
                    UpdateStateExportWBSToExcel();
                    break;
                case Commands.ExportMappingToExcel:
                    UpdateStateExportMappingToExcel();
                    break;
                case Commands.ExportToBelroTix:
                    UpdateStateExportToBelroTix();
                    break;
                case Commands.ExportToQDV:
                    UpdateStateExportToQDV();
                    break;
                case Commands.ExportTPGen:
                    UpdateStateExportTPGen();
                    break;
                case Commands.ImportTPGen:
                    UpdateStateImportTPGen();
                    break;
                case Commands.ImportTPMapToQDV:
                    UpdateStateImportTPMapToQDV();
                    break;
                case Commands.ImportWbsFromAceit:
                    UpdateStateImportWbsFromAceit();
                    break;
                case Commands.ImportWbsFromBOEMax:
                    UpdateStateImportWbsFromBOEMax();
                    break;
                case Commands.ImportWbsFromExcel:
                    UpdateStateImportWbsFromExcel();
                    break;
                case Commands.ImportWbsWithMappingsFromExcel:
                    UpdateStateImportWbsWithMappingsFromExcel();
                    break;
                case Commands.ImportWbsFromBelroTix:
                    UpdateStateImportWbsFromBelroTix();
                    break;
                case Commands.ImportWbsFromQDV:
                    UpdateStateImportWbsFromQDV();
                    break;
                case Commands.ImportWbsStart:
                    UpdateStateImportStart();
                    break;
                case Commands.ImportWbsWithMappingsStart:
                    UpdateStateImportMappingsStart();
                    break;
                case Commands.LaunchAbout:
                    UpdateStateLaunchAbout();
                    break;
                case Commands.OpenTPMap:
                    UpdateStateOpenTPMap();
                    break;
                case Commands.OpenTPProject:
                    UpdateStateOpenTPProject();
                    break;
                case Commands.NewTPMap:
                    UpdateStateNewTPMap();
                    break;
                case Commands.SaveAsTPMap:
                    UpdateStateSavAsTPMap();
                    break;
                case Commands.SaveTPMap:
                    UpdateStateSaveTPMap();
                    break;
                case Commands.ShowHideZeroValueActivities:
                    UpdateStateShowHideZeroValueActivities();
                    break;
                case Commands.MakeAssignment:
                    UpdateStateMakeAssignment();
                    break;
                case Commands.Undefined:
                    UpdateStateUndefined();
                    break;
                case Commands.SuspendGridUpdate:
                    UPdateStateSuspendGridUpdate();
                    break;
                case Commands.MappingValidationSucceed:
                    UpdateStateMappingChanged(true);
                    break;
                case Commands.MappingValidationFailed:
                    UpdateStateMappingChanged(false);
                    break;
               // Unknown values are ignored and leave the state unchanged.
               default:
                    UpdateStateUndefined();
                    break;
            }
        }
        #endregion // public methods

        #region actions for Update state
        // 
        // When writing a new command/action, be sure to write it's 
        // corresponding UpdateStateXXXX here or it will not run.     
        // 
        private void UpdateStateApplyPattern()
        {
        }

        private void UpdateStateCreatePattern()
        {
        }

        private void UpdateStateNewTPMap()
        {
            // A new map discards any project and WBS flags from the previous map. QDVState is left
            // as it was.
            this.TPMapState = true;
            this.TPProjectState = false;
            this.WbsState = false;
        }

        private void UpdateStateOpenTPMap()
        {
            this.TPMapState = true;
            this.TPProjectState = false;
            this.WbsState = false;
        }

        private void UpdateStateCloseTPMap()
        {
            // Closing is the only command besides ExitApp that clears QDVState. That re-enables
            // the non-QDV imports and exports.
            this.TPMapState = false;
            this.TPProjectState = false;
            this.WbsState = false;
            this.QDVState = false;
        }

        private void UpdateStateSaveTPMap()
        {
        }

        private void UpdateStateSavAsTPMap()
        {
        }

        private void UpdateStateOpenTPProject()
        {
            // Opening a project resets WbsState, so the exports stay disabled until a WBS is
            // imported.
            this.TPMapState = true;
            this.TPProjectState = true;
            this.WbsState = false;
        }

        private void UpdateStateImportTPMapToQDV()
        {
        }

        private void UpdateStateImportWbsFromExcel()
        {
            // A successful import implies map and project are loaded and marks the WBS as present.
            // Only the QDV import also sets QDVState.
            this.TPMapState = true;
            this.TPProjectState = true;
            this.WbsState = true;
        }

        private void UpdateStateImportWbsWithMappingsFromExcel()
        {
            this.TPMapState = true;
            this.TPProjectState = true;
            this.WbsState = true;
        }

        private void UpdateStateImportWbsFromAceit()
        {
            this.TPMapState = true;
            this.TPProjectState = true;
            this.WbsState = true;
        }

        private void UpdateStateImportWbsFromBOEMax()
        {
            this.TPMapState = true;
            this.TPProjectState = true;
            this.WbsState = true;
        }

        private void UpdateStateImportWbsFromBelroTix()
        {
            this.TPMapState = true;
            this.TPProjectState = true;
            this.WbsState = true;
        }

        private void UpdateStateImportWbsFromQDV()
        {
            this.TPMapState = true;
            this.TPProjectState = true;
            this.WbsState = true;
            // This flag switches the tool into QDV mode. It blocks the other imports and most
            // exports until the map is closed.
            this.QDVState = true;
        }

        private void UpdateStateImportStart()
        {
            // Starting an import clears WbsState before the import completes. A failed import
            // therefore leaves the export commands disabled.
            this.TPMapState = true;
            this.TPProjectState = true;
            this.WbsState = false;
        }

        private void UpdateStateImportMappingsStart()
        {
            this.TPMapState = true;
            this.TPProjectState = true;
            this.WbsState = false;
        }

        private void UpdateStateImportTPGen()
        {
            this.TPMapState = true;
            this.TPProjectState = true;
            this.WbsState = true;
        }

        private void UpdateStateExportTPGen()
        {
        }

        private void UpdateStateExportToAceit()
        {
        }

        private void UpdateStateExportToExcel()
        {
        }

        private void UpdateStateExportWBSToExcel()
        {
        }

        private void UpdateStateExportMappingToExcel()
        {
        }

        private void UpdateStateExportToBelroTix()
        {
        }

        private void UpdateStateExportToQDV()
        {
        }

        private void UpdateStateLaunchAbout()
        {
        }

        private void UpdateStateShowHideZeroValueActivities()
        {
        }

        private void UpdateStateExitApp()
        {
            //  app will end, reset 
            this.TPMapState = false;
            this.TPProjectState = false;
            this.WbsState = false;
            this.QDVState = false;
        }

        /// <summary>
        /// The assignment window is launched elsewhere
        /// </summary>
        private void UpdateStateMakeAssignment()
        {
        }

        private void UpdateStateUndefined()
        {
            // this is a valid option!
        }

        private void UPdateStateSuspendGridUpdate()
        {
        }

        private void UpdateStateMappingChanged(bool isValid)
        {
            // Validation failure clears only the map flag. Project and WBS flags stay set, but
            // every command that also tests TPMapState becomes unavailable.
            if (isValid)
            {
                TPMapState = true;
            }
            else
            {
                TPMapState = false;
            }
        }
        # endregion
    }
}

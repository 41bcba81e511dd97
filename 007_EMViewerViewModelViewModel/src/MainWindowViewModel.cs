/*
 * Drives the main window of a WPF mapping tool. It holds session state for one map file and the
 * project reached through TPProject.Instance, and exposes ICommand properties and child view
 * models for binding. It talks to the view through C# events and to sibling view models through
 * Messenger messages keyed by strings. A typical command checks CommandControl, raises an event so
 * the view shows a dialog, and then reads the chosen path back from a field, where an empty field
 * means cancel. It then calls tpProj, refills the trees, reloads the grid and republishes the
 * menus. Drops onto the WBS go through per-tree multi-select state, a percentage dialog and a
 * record call chosen by the active tab.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Input;
using System.Text.RegularExpressions;
using System.Text;

using Microsoft.Win32;
using MvvmFoundation.Wpf;
using EMViewerLib.DAL;
using EMViewerLib.Domain;
using static EMViewerLib.Global;
using LaunchPadUtility;
using Utility = EMViewerLib.Domain.Utility;

namespace EMViewerViewModel.ViewModel
{
    /// <summary>
    /// Derives from ObservableObject so setters can call RaisePropertyChanged. Only IsBusy,
    /// MainTitle, MainTitleAssign, the three menu toggle strings and LogOnOffFlag raise change
    /// notifications; every other public property changes without telling bindings.
    /// </summary>
    public class MainWindowViewModel : ObservableObject
    {
        #region Declares
        //Used to access internal TrueMapper Domain Object
        private readonly TPProject tpProj;
        /// <summary>
        /// Set to null when reading EMVLog.Instance throws. The logging calls in this class
        /// (log.AddMessage and both LogMessage overloads) dereference it directly.
        /// </summary>
        private EMVLog log;
        //Messegner used to interact with subviews
        private Messenger myMsg;

        //Used internally to determine if traffic light colors turn green in the MapperView
        private bool _isValidMappingFile;  

        //Private variables to backup public properties Enable XAML binding  
        private bool _isBusy;
   
        /// <summary>
        /// Backing fields for the tab filter switches. The constructor starts with children
        /// excluded and life-cycle inputs and metrics included; the two hide-zero flags keep the
        /// default false.
        /// </summary>
        private bool _ShouldIncludeChildren;
        private bool _ShouldIncludeLifeCycleInputs;
        private bool _ShouldIncludeLifeCycleMetrics;
        private bool _HideZeroValueInputs;
        private bool _HideZeroValueMetrics;
        /// <summary>
        /// Working flag of IsTruePlanningInstalled. The method's return value is what lands in
        /// _IsTruePlanningInstalled, which the rest of the class reads.
        /// </summary>
        private bool _TPInstalled;

        //Used by codebehind to find out if last tab selected was the global tab.
        public string curSelectedTab { get; set; }       
        //Asking about about kids used to prevent asking about kids when dropping COs on the CO tab
        bool AskedAboutKids;

        // Indicates if the new file command was executed which forces save as prompt even if there is a current file.
        bool _IsNewFile;

        // Main windows title
        private string _MainTitle;

        // Assign window title
        private string _MainTitleAssign;
        

        // ViewModel to load TPMap Name.
        private string _TPMapName;
        
        // ViewModel to load TPQDV File Name.
        private string _NewWbsFileName;

        // ViewModel to load TPQDV File Name.
        private string _ExternalProductFileName;

        // ViewModel to handle display zero activities toggle
        private string _DisplayZeroActs;
        // indicates if display is on (true) or off(false)
        private bool _DisplayZeroActsFlag;

        // ViewModel to handle global setting of not updating grid
        private string _SuspendGridUpdate;
       
        // indicates if suspend grid is on (true) or off(false)
        private bool _SuspendGridUpdateFlag;

        //ViewModel to handle Global Options Log On Off Menu Item
        string _OptionsLogOnOffString;
        //ViewModel to handle Global Options Log On Off Menu Item Flag
        bool _OptionsLogOnOffFlag;

        //Used to store TPQDV project info which stores Login credentials etc.
        private TPProjectDetails _curProjectDetails;

        //Launch Info object containing launch mode and external product (external file or project file etc. if any)
        LaunchInfo myLaunchInfo; 

        //Object used to control what commands are enabled or disabled for menus
        private CommandControl myCommandControl;

        //String replacement object to allow language replacements.
        private IStringMapper myStringMapper;

        //Used to find cached image strings and provide support for a command to force a images cache refresh
        private IImageHandler myImgHandler;

        /// <summary>
        /// Computed once in the constructor and handed to CommandControl there. A later change in
        /// install or licence state is not seen by this instance.
        /// </summary>
        private bool _IsTruePlanningInstalled;

        // WbsTree used to process patterns.
        private WbsTopTreeItem wbsPatternVM;

        /// <summary>
        /// Only written into log messages to tell the handlers' calls apart by instance.
        /// </summary>
        private Guid InstanceID;

        // Prog Id of the supported TruePlanning version.
        private const string TPProgId = "TruePlanningApi_16_4.Application.1";

        // Last cost object selected in the PBS tree.
        private Guid lastSelectCOId = Guid.Empty;

        #endregion

        #region Events

        //ViewModel used to send the View a Message (currently shows a messagebox)
        public event EventHandler<MainWindowViewModel_DisplayMsgEventArgs> DisplayMessageEvent;

        //ViewModel used to indicate the version was not set on launch and that the project needs to be selected
        public event EventHandler<MainWindowViewModel_GetUserToSelectProject> SelectProjectEvent;

        //ViewModel used to indicate the project was not set on launch and an external product file needs to be selected
        public event EventHandler<MainWindowViewModel_GetExternalProductFile> GetExteranlProductFileEvent;

        //ViewModel used to indicate that launch info has been changed and allows View to respond.
        public event EventHandler<MainWindowViewModel_LaunchInfoChange> LaunchInfoChangeEvent;

        // ViewModel used to indicate that View to get New TPMapFileName.
        public event EventHandler<MainWindowViewModel_GetNewTPMapFileNameEventArgs> GetNewTPMapFileNameEvent;

        // ViewModel used to indicate that View to get New TPMapFileName.
        public event EventHandler<MainWindowViewModel_SaveAsTPMapFileNameEventArgs> SaveAsTPMapFileNameEvent;

        // ViewModel used to indicate that View to get New WBS file name.
        public event EventHandler<MainwindowViewModel_GetNewWbsFileNameEventArgs> GetNewWbsFileNameEvent;

        // ViewModel used to indicate that View to get New External Product file name using standard save file dialog.
        public event EventHandler<MainWindowViewModel_GetExternalProductFileNameEventArgs> GetExternalProductFileNameEvent;
    
        //View Model used to indicate that View to Hide or Show Generic COs Tab
        public event EventHandler<MainWindowViewModel_HideGenericCOsTabEventArgs> HideGenericCOsTabEvent;

        // ViewModel used to indicate that View to get New External Product file name using standard save file dialog.
        public event EventHandler<MainWindowViewModel_SaveExternalProductFileNameEventArgs> SaveExternalProductFileNameEvent;        

        // Viewmodel used to indicate that we need to change the buttongs in the menus
        public event EventHandler<MainWindowViewModel_ManageMenusEventArgs> ManageMenusEvent;

        // Viewmodel used to indicate that we need to export results
        public event EventHandler<MainwindowViewModel_ExportResultDataToExcel> ExportResultDataToExcelEvent;

        // Viewmodel used to indicate that we need to export Mapping data
        public event EventHandler<MainwindowViewModel_ExportMappingDataToExcel> ExportMappingDataToExcelEvent;

        // Viewmodel used to indicate that we need to export WBS data
        public event EventHandler<MainwindowViewModel_ExportWBSDataToExcel> ExportWBSDataToExcelEvent;

        // Viewmodel used to indicate that we need to toggle the state of displaying zero cost activities
        public event EventHandler<MainWindowViewModel_ToggleShowHideZeroActs> ToggleShowHideZeroActEvent;

        // ViewModel used to indicate that we need to export BelroTix data
        public event EventHandler<MainWindowViewModel_ExportBelroTixDataEventArgs> ExportBelroTixDataEvent;

        // Viewmodel used to indicate that we need to toggle the state of displaying zero cost activities
        public event EventHandler<MainWindowViewModel_SuspendGridUpdate> SuspendGridUpdateEvent;

        //ViewModel used to indicate that View to Toggle the Global Options Log On Off Setting
        public event EventHandler<MainWindowViewModel_ToggleOptionsLogOnOffEvent> ToggleOptionsLogOnOffEvent;

        // Viewmodel used to indicate that we need to exit application
        public event EventHandler<EventArgs> ExitAppEvent;

        // ViewModel used to indicate that View to ask user what to do when
        // a mapping file exists that will be cleared or overwritten
        public event EventHandler<EventArgs> AskUserToConfirmMappingClearOrOverwrittenEvent;

        /// <summary>
        /// Raised by MapFileClosing for a dirty project. UserWantsToSaveMappingData is read right
        /// after raising it, so a handler has to set Yes, No or Cancel before it returns.
        /// </summary>
        public event EventHandler<EventArgs> AskUserToSaveMappingEvent;
        /// <summary>
        /// Raised by MapFileClosing for a clean project that has a map name while not exiting. If
        /// the handler leaves UserWantsToSaveMappingData at No, the close is refused.
        /// </summary>
        public event EventHandler<EventArgs> AskUserAboutCloseCurrentMapEvent;

        // ViewModel used to indicate that View to close the application menu.
        public event EventHandler<EventArgs> CloseApplicationMenuEvent;
        //ViewModel used to indicate that View to Launch Create Pattern
        public event EventHandler<EventArgs> LaunchCreatePatternEvent;
        //ViewModel used to indicate that View to Launch Apply Pattern
        public event EventHandler<EventArgs> LaunchApplyPatternEvent;
        //ViewModel used to indicate that View to Apply Pattern New
        public event EventHandler<EventArgs> LaunchApplyPatternNewEvent;
        //ViewModel used to indicate that View to Launch Mapping Worksheet
        public event EventHandler<EventArgs> LaunchMappingWorksheetEvent;
        //ViewModel used to indicate that View to Launch Edit Mapping
        public event EventHandler<EventArgs> LaunchEditMappingEvent;

        // CostObjectViewModel used to indicate that View to launch the Percentage Dialog
        public event EventHandler<MapperViewModel_LaunchPercentDlgEventArgs> LaunchPercentDlgEvent;

        // CostObjectViewModel used to indicate that View to launch the Percentage Dialog
        public event EventHandler<MapperViewModel_LaunchDetailedPercentDlgEventArgs> LaunchDetailedPercentDlgEvent;

        // CostObjectViewModel used to indicate that View to launch the Percentage Dialog
        public event EventHandler<MapperViewModel_LaunchDetailedResPercentDlgEventArgs> LaunchDetailedResPercentDlgEvent;

        // CostObjectViewModel used to indicate that View to launch the Include Children Dialog
        public event EventHandler<MapperViewModel_IncludeChildrenDlgEventArgs> IncludeChildrenDlgEvent;

        // WbsCopyViewModel used to indicate that View to launch the Copy Wbs section Dialog
        public event EventHandler<MapperViewModel_LaunchWbsCopyDlgEventArgs> LaunchWbsCopyDlgEvent;

        // WbsCopyViewModel used to indicate that View to launch the Copy Wbs section Dialog
        public event EventHandler<MapperViewModel_AllowExitEventArgs> AllowExitEvent;

        //ViewModel used to indicate that View to Launch Save pattern DLG
        public event EventHandler<MapperViewModel_LaunchSavePatternDlgEventArgs> LaunchSavePatternDlgEvent;

        #endregion

        #region Public Viewmodels

        /// <summary>
        /// Tab view models created once in the constructor. tlbvm gets inputs, actInfo activities,
        /// metricInfo metrics and noteInfo notes. All four are loaded by CostObjectTreeItemSelected
        /// and emptied by ClearTabData.
        /// </summary>
        public TestListBoxViewModel tlbvm { get; private set; }
        /// <summary>
        /// Main PBS tree. It is built twice in the constructor and the second instance is kept. It
        /// is refilled from tpProj.GetPbsTreeBase whenever the project or its assignments change.
        /// </summary>
        public TPSystemFolderViewModel tpSFvm { get; private set; }
        /// <summary>
        /// Activity tab; the ShouldIncludeChildren setter and CostObjectTreeItemSelected pick
        /// either the with-children or the plain activity query for it.
        /// </summary>
        public ActivityInfoViewModel actInfo { get; private set; }
        public MetricInfoViewModel metricInfo { get; private set; }
        public NoteViewModel noteInfo { get; private set; }
        /// <summary>
        /// Holds the list of external products. The constructor registers a single entry named
        /// TPQDV, which ImportQDVWbsHandler later selects by that exact name.
        /// </summary>
        public ExternalProductViewModel extProdMod { get; private set; }

        /// <summary>
        /// Read-only view of the install and licence result computed at construction.
        /// </summary>
        public bool TruePlanningIsInstalled { get { return _IsTruePlanningInstalled; } }
        //PBS Window for PBS selection in the Cost Object dialog
        public TPSystemFolderViewModel tpSFForCOvm { get; private set; }

        // View Models used to manage WBS and all related Vms to allow for Drag Drop Operations
        public WbsTopTreeItem wbsVM { get; private set; }
        /// <summary>
        /// Generic cost object tree. It is the source for drops on the global tab and for pattern
        /// drops, is filled from tpProj.GCOTree, and has its own multi-select state further down.
        /// </summary>
        public GcoTopTreeItem gcoVM { get; private set; }

        // View model used to pass new WBS section to bew copied
        public WbsCopyViewModel wbsCopyVM { get; private set; }

        // Main display data source viewmodel
        public DataTable worksheetDataSource { get; private set; }
        #endregion

        #region Public Viewmodel Properties

        /// <summary>
        /// Percent from the plain percentage dialog. Both drop methods reset it to 0 before showing
        /// a dialog. It is passed to the cost object, global and pattern record calls.
        /// </summary>
        public double latestPercent { get; set; }

        /// <summary>
        /// Written by the percentage dialog handlers and read right after each dialog in both drop
        /// methods; true ends the drop with nothing recorded. Nothing here resets it, so every
        /// dialog showing has to write it.
        /// </summary>
        public bool UserCancledPercentAssignment { get; set; }      

        /// <summary>
        /// Answer of the include-children dialog. CostObjectDropped forces it to false for a cost
        /// object without children; otherwise the last answer is reused.
        /// </summary>
        public bool UserYes { get; set; }

        /// <summary>
        /// Labor percent from the detailed dialogs. For a resource drop it is also copied into
        /// latestNonLaborPercent and latestPercent.
        /// </summary>
        public double latestLaborPercent { get; set; }

        /// <summary>
        /// Non-labor percent, forwarded unchanged with the labor percent to RecordDrop and
        /// RecordResourceDrop.
        /// </summary>
        public double latestNonLaborPercent { get; set; }

        /// <summary>
        /// Hours figure that goes to the record calls together with latestLaborHoursSpecified,
        /// which says whether the hours were given.
        /// </summary>
        public double latestLaborHours { get; set; }

        public bool latestLaborHoursSpecified { get; set; }

        /// <summary>
        /// Filled by the save-pattern dialog handler. SavePattern blanks it first and then passes
        /// whatever is left to tpProj.SavePattern.
        /// </summary>
        public string PatternName { get; set; }

        /// <summary>
        /// Shared answer slot for the close prompts. MapFileClosing sets it to No before asking,
        /// OnProjectOpened2 sets it to No, and SaveMapperData and SaveGenActs set it back to No
        /// after writing.
        /// </summary>
        public UserWantsToSaveState UserWantsToSaveMappingData { get; set; }

        /// <summary>
        /// Answer of the overwrite prompt in both WBS import handlers; false there abandons the
        /// import. It is read without being reset first.
        /// </summary>
        public bool UserWantsToClearOrOverwriteTheMappings { get; set; }

        public Guid PBSItemIdToLocate { get; set; }

        /// <summary>
        /// Copy of the appPath constructor argument; the same value is handed to tpProj.SetAppPath.
        /// </summary>
        public string AppPath { get; set; }

        /// <summary>
        /// Public read of _SuspendGridUpdateFlag, which only SetSuspendGridUpdate writes. While it
        /// is true, ReloadGrid skips sending the grid message.
        /// </summary>
        public bool SuspendGridUpdateFlag
        {
            get
            {
                return _SuspendGridUpdateFlag;
            }
            private set
            {
            }
        }

        #endregion

        #region Last selected items
        /// <summary>
        /// Last PBS cost object picked, looked up through tpProj by COTreeItemSelected.
        /// ApplyPatternNewClicked needs it and PBSTreeItemsCleared forgets it.
        /// </summary>
        private PBSTreeCO lastSelectedPBSTreeCO { get; set; }
        /// <summary>
        /// Last PBS activity and resource picked, looked up by ActTreeItemSelected and
        /// ResTreeItemSelected and forgotten by PBSTreeItemsCleared.
        /// </summary>
        private PBSTreeAct lastSelectedPBSTreeAct { get; set; }
        private PBSTreeResource lastSelectedPBSTreeRes { get; set; }
        /// <summary>
        /// Last WBS item picked, set by WbsTreeItemSelected; it is the target WBS element for
        /// ApplyPatternNewClicked.
        /// </summary>
        private WbsTreeBase lastSelectedWBSTreeItem { get; set; }
        /// <summary>
        /// Set by SetSelectedPattern. It is null when no stored pattern has the requested name, and
        /// ConvertPatternDBToPattern then returns null.
        /// </summary>
        private PatternDB lastSelectedPatternDB { get; set; }
        #endregion

        #region Creation
        /// <summary>
        /// Wires the view model in a fixed order: plain fields, commands, message registrations,
        /// environment variables, the project object and its events, child view models, trees, and
        /// finally the three menu toggles read from EnvVars. envVars must hold the show-zero,
        /// suspend-grid and log keys indexed in the last steps, or SortedDictionary throws
        /// KeyNotFoundException. It must not already hold the currency symbol key, because
        /// SetEnvVars adds that key first and Add throws ArgumentException on a duplicate.
        /// </summary>
        public MainWindowViewModel(SortedDictionary<String, String> envVars, Messenger msg, 
                                   String appPath, LaunchInfo launchInfo, IStringMapper sm)
        {
            #region Initialize
            
            // The mapping file counts as invalid until WBSWithMappingsFileOpened has validated
            // one.
            _isValidMappingFile = false;
            _isBusy = false;
                        
            _ShouldIncludeChildren = false;
            _ShouldIncludeLifeCycleInputs = true;
            _ShouldIncludeLifeCycleMetrics = true;
            _TPInstalled = false;
            _IsNewFile = false;

            _MainTitle = "Northwind TrueMapper";

            // An empty map name means no map is open. Save, Open Project, the close prompt and
            // several default-name choices all test for it.
            _TPMapName = String.Empty;
            _ExternalProductFileName = String.Empty;

            // No tree selections yet, so ApplyPatternNewClicked returns early until the trees
            // report some.
            lastSelectedPBSTreeCO = null;
            lastSelectedPBSTreeAct = null;
            lastSelectedPBSTreeRes = null;

            lastSelectedWBSTreeItem = null;

            lastSelectedPatternDB = null;

            //want to be careful here NOT to set UserWantsToSaveMappingData to No in the constructor!

            PBSItemIdToLocate = Guid.Empty;
            
            
            // Kept for the whole session and edited field by field by the command handlers. After
            // each change of mode or file it is handed back through tpProj.SetLaunchInfo.
            myLaunchInfo = launchInfo;
            
            myStringMapper = sm;

            // Image handler shared with the tree view models; UpdateImageDirectory rebuilds its
            // cache.
            myImgHandler = ImageHandlerFactory.GetImageHandler();
            #endregion
            #region Commands
            // Each RelayCommand wraps a public handler without a CanExecute predicate. Whether a
            // command may run is decided inside the handler by CommandControl.CanRunCommand, and
            // UpdateMenus shows that to the view.
            ProjectClosing = new RelayCommand(MenuCloseProject);
            CmdLoadNewTPMap = new RelayCommand(LoadNewWbsHandler);
            CmdOpenTPMap = new RelayCommand(OpenTPMapHandler);
            CmdCloseTPMap = new RelayCommand(CloseTPMapHandler);
            CmdSaveTPMap = new RelayCommand(SaveTPMapHandler);
            CmdSaveAsTPMap = new RelayCommand(SaveAsTPMapHandler);
            
            CmdImportNewWbs = new RelayCommand(ImportNewWbsHandler);
            CmdImportNewWbsWithMappings = new RelayCommand(ImportNewWbsWithMappingsHandler);
            CmdImportBelroTixWbs = new RelayCommand(ImportBelroTixWbsHandler);
            CmdImportQDVWbs = new RelayCommand(ImportQDVWbsHandler);
            CmdImportTPMapIntoQDV = new RelayCommand(ImportTPMapIntoQDV);
            CmdExportDataToAceit = new RelayCommand(ExportDataToAceitHandler);
            CmdLaunchAboutBox = new RelayCommand(LaunchAboutBoxHandler);
            CmdImportAceitWbs = new RelayCommand(ImportAceitWbs);
            CmdBOEMaxWbs = new RelayCommand(ImportBOEMaxWbs);
            CmdExit = new RelayCommand(ExitApp);
            CmdImportGeneric = new RelayCommand(ImportGeneric);
            CmdOpenTPProject = new RelayCommand(OpenTPProject);
            
            CmdExportDataToExcel = new RelayCommand(ExportDataToExcel);
            CmdExportMappingToExcel = new RelayCommand(ExportMappingToExcel);
            CmdExportWBSToExcel = new RelayCommand(ExportWBSToExcel);

            CmdExportGenActs = new RelayCommand(ExportGenActs);
            
            CmdShowHideZeroActs = new RelayCommand(ShowHideZeroActs);
            CmdSuspendGridUpdate = new RelayCommand(SuspendGridUpdate);

            CmdOptionsLogOnOff = new RelayCommand(OptionsLogOnOff);
            
            CmdExportDataToBOEMax = new RelayCommand(ExportDataToBOEMax);
            CmdExportQDV = new RelayCommand(ExportQDV);
            CmdExportBelroTix = new RelayCommand(ExportBelroTix);
            CmdCreatePattern = new RelayCommand(CreatePattern);
            CmdApplyPattern = new RelayCommand(ApplyPattern);
            CmdApplyPatternNew = new RelayCommand(ApplyPatternNew);
            CmdMappingWorksheet = new RelayCommand(MappingWorksheet);
            CmdEditMapping = new RelayCommand(EditMapping);

#endregion
            #region Messaging system
            // Messages below are matched by their key string, so senders must use the exact
            // spelling registered here, including WBSSoureFileSelected and
            // WBSWithMappingsSoureFileSelected.
            myMsg = msg;
            //Get any messages about an item being selected in the tree. For Example the CostObject
            //may need the item's assign worksheet data canges to look at the new CO.
            msgTreeItemNotification = COTreeItemSelected;
            // A cost object selection refreshes the four tabs and remembers the cost object for
            // pattern application.
            msg.Register<Guid>("COTreeItemSelected", msgTreeItemNotification);

            delWBSFileOpened = WBSFileOpened;
            // Sent by WBSSourceFileSelected to load a plain WBS file into tpProj.
            msg.Register<String>("HandleWBSFileOpened", delWBSFileOpened);

            delWBSWithMappingsFileOpened = WBSWithMappingsFileOpened;
            // Sent by WBSWithMappingsSourceFileSelected and WBSSourceFileSelectedExposed; it
            // validates the file before loading it.
            msg.Register<String>("HandleWBSWithMappingsFileOpened", delWBSWithMappingsFileOpened);

            delClearTabs = ClearTabData;
            // Empties the four tab view models without touching the trees.
            msg.Register("ClearTabData", delClearTabs);

            delLoadProjectFromViewerFile = LoadProjectFromViewerFile;
            // Sent by OpenTPMapHandler, RunTruePlanningAutoLaunch and RunCommandLineLaunch. It
            // fills tpProj and the main PBS tree from a map file.
            msg.Register<String>("LoadProjectFromViewerFile", delLoadProjectFromViewerFile);

            delLoadProjectFromExternal = LoadProjectFromExternal;
            // Asks the view to pick a file for the named external product; an unknown product
            // throws the Err_0001 text.
            msg.Register<String>("LoadProjectFromExternal", delLoadProjectFromExternal);

            delSaveViewerFile = SaveViewerFile;
            // Writes the full XML of the project to the given path.
            myMsg.Register<String>("SaveViewerFile", delSaveViewerFile);

            delProcessExternalFile= ProcessExternalFile;
            // Converts an external file and switches the launch into PatternDialogLaunch mode.
            myMsg.Register<String>("ProcessExternalFile", delProcessExternalFile);

            delSetTPMapName = SetTPMapName;
            // Sets the map name in both this view model and tpProj, so a save dialog can report
            // its chosen path this way.
            myMsg.Register<String>("SetTPMapName", delSetTPMapName);

            delSetNewWbsFileName = SetNewWbsFileName;
            // Writes the WBS path that the import handlers read after raising
            // GetNewWbsFileNameEvent.
            myMsg.Register<String>("SetNewWbsFileName", delSetNewWbsFileName);

            delSetExternalFileName = SetExternalFileName;
            // Writes the path that the handlers using the external-product dialogs read after
            // raising their event.
            myMsg.Register<String>("SetExternalFileName", delSetExternalFileName);

            delWBSSourceFileSelected = WBSSourceFileSelected;
            // Sent by ImportNewWbsHandler with the chosen WBS file.
            myMsg.Register<String>("WBSSoureFileSelected", delWBSSourceFileSelected);

            delWBSWithMappingsSourceFileSelected = WBSWithMappingsSourceFileSelected;
            // Sent by ImportNewWbsWithMappingsHandler with the chosen WBS file.
            myMsg.Register<String>("WBSWithMappingsSoureFileSelected", delWBSWithMappingsSourceFileSelected);

            delPbsTreeItemSelected = PbsTreeItemSelected;
            // PbsTreeItemSelected is registered here and again below for
            // WbsCopyPbsElementSelected, so one notification runs both handlers.
            myMsg.Register<Guid>("PbsTreeItemSelected", delPbsTreeItemSelected);
            
            actTreeItemSelected = ActTreeItemSelected;
            // Activity and resource selections only cache the PBS item; unlike cost objects they
            // do not refresh the tabs.
            myMsg.Register<Guid>("ActTreeItemSelected", actTreeItemSelected);

            resTreeItemSelected = ResTreeItemSelected;
            myMsg.Register<Guid>("ResTreeItemSelected", resTreeItemSelected);

            pbsTreeItemsCleared = PBSTreeItemsCleared;
            // Forgets all three cached PBS selections.
            myMsg.Register("PBSTreeItemsCleared", pbsTreeItemsCleared);
            

            delExportData = ExportData;
            // Exports all data using the current show-zero-activities flag.
            myMsg.Register<String>("ExportData", delExportData);

            delLoadMapperFile = LoadMapperFile;
            // Replaces PBS assignments and the WBS with those from a map file.
            myMsg.Register<String>("LoadMapperFile", delLoadMapperFile);

            delLoadGenActsFile = LoadGenActsFile;
            // Sent by ImportGeneric; it clears PBS assignments and adds generic ones from a file.
            myMsg.Register<String>("LoadGenActsFile", delLoadGenActsFile);

            delSaveMapperData = SaveMapperData;
            // Sent by the save handlers; it stores the mapping XML and resets the save answer.
            myMsg.Register<String>("SaveMapperData", delSaveMapperData);

            delSaveGenActs = SaveGenActs;
            // Sent by ExportGenActs; it stores the mapping XML in its second form.
            myMsg.Register<String>("SaveGenActs", delSaveGenActs);

            delLaunchWbsCopyDlg = LaunchWbsCopyDlg;
            // Opens the WBS copy dialog for a cost object. The two handlers registered after it
            // fill in the copy targets.
            myMsg.Register<Guid>("LaunchWbsCopyDlg", delLaunchWbsCopyDlg);

            delWbsCopyPbsElementSelected = WbsCopyPbsElementSelected;
            myMsg.Register<Guid>("PbsTreeItemSelected", delWbsCopyPbsElementSelected);

            delWbsCopyWbsElementSelected = WbsCopyWbsElementSelected;
            // Selections in the copy dialog's WBS tree set its WBS target.
            myMsg.Register<Guid>("WbsCopyWbsElementSelected", delWbsCopyWbsElementSelected);

            wbsTreeItemSelected = WbsTreeItemSelected;
            // WBS tree selections are cached for pattern application.
            myMsg.Register<Guid>("WbsTreeItemSelected", wbsTreeItemSelected);

            delRefillWBS = RefillWbs;
            // Rebuilds the WBS tree, refreshes the PBS context menus and reloads the grid.
            myMsg.Register("RefillWBS", delRefillWBS);

            delRefillPBS = RefillPBS;
            // Rebuilds both PBS trees, the WBS tree and the generic cost object tree from tpProj.
            myMsg.Register("RefillPBS", delRefillPBS);

            delClearMapperViewModel = ClearMapperViewModel;
            // Sent by MapFileClosing and ClearAllWindows to empty every tree.
            myMsg.Register("ClearMapperViewModel", delClearMapperViewModel);

            delClearWBSNoReload = ClearWBSNoReload;
            // Sent from import error paths. It empties only the WBS tree and does not reload the
            // grid.
            myMsg.Register("ClearWBSNoReload", delClearWBSNoReload);
            #endregion
            #region TrueMapper system initializatoin
            // Stored before SetEnvVars because nothing in SetEnvVars needs it, while
            // tpProj.SetAppPath below does.
            AppPath = appPath;
            /*
             * Order is important here. Setting the environment variables which includes currency
             * formatting for TruePlanning must come before constructing the TreeViewModel which uses
             * environmental constants like currency symbol.
             */
            SetEnvVars(envVars);
            //Object that handles launch data
            try
            {
                // The log is fetched inside try so that a failure leaves it null instead of
                // stopping construction.
                log = EMVLog.Instance;
            }
            catch
            {
                log = null;
            }
            // The project object comes from a static Instance property. The log, string mapper and
            // handlers attached below therefore stay on it beyond this view model.
            tpProj = TPProject.Instance;          
            tpProj.SetLog(log);
            tpProj.SetStringMapper(myStringMapper);
            // A close resets the launch info; a dirty-state change rebuilds the window title.
            tpProj.ProjectClosedEvent += OnProjectClosed;
            tpProj.ProjectDirtyStatusChangedEvent += HandleProjectDirtyFlag;
            tpProj.SetAppPath(appPath);
            // Called after SetAppPath and before the install check.
            tpProj.SetLifeCycle();
            // Runs after tpProj is configured because the check calls tpProj.ConfigureEnvironment
            // and IsTPLicensed. The stored result gates the registry entry and command
            // availability.
            _IsTruePlanningInstalled = IsTruePlanningInstalled();
            if (TruePlanningIsInstalled)
            {
                // The registry entry is set only when the install and licence check passed.
                tpProj.SetQdvRegistryEntry();
            }
            // tpProj receives the launch info as passed in, before any handler changes it.
            tpProj.SetLaunchInfo(myLaunchInfo);

            
            #endregion
            #region Tabs and panes
            //View Model for Test Tab
            tlbvm = new TestListBoxViewModel();
            //View Model for the PBSTree pane
            tpSFvm = new TPSystemFolderViewModel(null, myMsg, EnvVars, myStringMapper, myImgHandler, log);
            //View Model for the JournalPane
            actInfo = new ActivityInfoViewModel();
            //View Model for the Metric Tab
            metricInfo = new MetricInfoViewModel();
            //View Model for the Note Tab
            noteInfo = new NoteViewModel();
            
            // View Model for external product mapping data
            extProdMod = new ExternalProductViewModel();
            
            // Populate the External Product ViewModel and its properties
            ExternalProduct ep = new ExternalProduct
            {
                Name = "TPQDV",
                DefaultName = "Output",
                ExePath = "QDVInt.exe",
                Extension = "tpqdv"
            };
            // The external product list starts with exactly the one TPQDV entry built just above.
            extProdMod.ExternalProducts = new List<ExternalProduct>{ep};
#endregion
            #region wire up events
            tpProj.ProjectClosedEvent += OnProjectClosed;
            // CommandControl gets the install result, which sets the starting command state for
            // every menu handler.
            myCommandControl = new CommandControl(TruePlanningIsInstalled);
            #endregion
            #region Fill data vools

            // Initially both trees get the same top PBS items.
            InstanceID = new Guid();

            //Fill up the PBS tree
            tpSFvm = new TPSystemFolderViewModel(null, myMsg, EnvVars, myStringMapper, myImgHandler, log);
            // Trees are filled only when tpProj already reports an open project; otherwise they
            // stay empty until a map or project command fills them.
            if (tpProj.IsProjectOpen())
            {
                tpSFvm.FillTree(tpProj.GetPbsTreeBase());
                // ExpandCOsOnLaunch opens the cost object level once the tree has data.
                tpSFvm.ExpandCOsOnLaunch();
            }  
            
            //Fill up the PBS for CO tree
            tpSFForCOvm = new TPSystemFolderViewModel(null, myMsg, false, EnvVars, myStringMapper, myImgHandler, log);
            // The CO-tab tree uses the constructor overload with false and gets the same PBS data
            // as the main tree.
            if (tpProj.IsProjectOpen())
            {
                tpSFForCOvm.FillTree(tpProj.GetPbsTreeBase());
                tpSFForCOvm.ExpandCOsOnLaunch();
            }  

            // Fill up the WBS tree only if there is a View to render
            // and there is a WBS model.

            wbsVM = new WbsTopTreeItem(tpProj.WbsTree, msg);

            // The generic tree is built straight from tpProj.GCOTree, with no open-project check.
            gcoVM = new GcoTopTreeItem(tpProj.GCOTree, myImgHandler, myMsg);
#endregion
            // All three toggles read EnvVars, so they must come after SetEnvVars.
            // OptionsLogOnOffToggle is given a fixed label because SetOptionsLogOnOff changes only
            // the flag and log state, not the text.
            SetDisplayZeroActsMenu();
            // When updates are not suspended this also sends LoadAssignmentDataToGrid, so myMsg
            // must already be set.
            SetSuspendGridUpdate();
            OptionsLogOnOffToggle = "Log";
            SetOptionsLogOnOff();
            // Ends construction by toggling IsBusy, so a view bound to it receives a change.
            RefreshGrid();
        }
#endregion

        /// <summary>
        /// Querys the registry hive of the current user for TruePlanning installs
        /// </summary>
        /// <returns>List of Strings containing the version Prog Ids.</returns>
        private List<String> GetAllVersions()
        {
            // A one-item list holding the single supported ProgId. IsTruePlanningInstalled treats
            // any entry in this list that resolves as an install.
            List<String> tpProdIDs = new List<string>
            {
                TPProgId   //TruePlanning 16.4
            };
            return tpProdIDs;       
        }

        /// <summary>
        /// Used by old view codebehind to access the message object created for new MVM pattern view.
        /// </summary>
        /// <returns></returns>
        public Messenger GetCurMessageObj()
        {
            // Hands out the same Messenger instance the constructor registered on, so code-behind
            // messages reach these handlers.
            return myMsg;
        }

#region Messaging Stuff
        // Viewmodel Messaging system setup - i.e. Subview lifecicle management methods.

        private System.Action pbsTreeItemsCleared;
        /// <summary>
        /// Delegates passed to Messenger.Register in the constructor, one field per message.
        /// </summary>
        private System.Action<Guid> msgTreeItemNotification = null;
        private System.Action<Guid> actTreeItemSelected = null;
        private System.Action<Guid> resTreeItemSelected = null;
        private Action<String> delWBSFileOpened;
        private Action<String> delWBSWithMappingsFileOpened;
        private Action<String> delLoadProjectFromViewerFile;
        private Action<String> delSaveViewerFile;
        private Action<String> delLoadProjectFromExternal;
        private Action<String> delProcessExternalFile;
        private Action<String> delSetTPMapName;
        private Action<String> delSetNewWbsFileName;
        private Action<String> delSetExternalFileName;
        private Action<String> delWBSSourceFileSelected;
        private Action<String> delWBSWithMappingsSourceFileSelected;
        private Action<String> delLoadMapperFile;
        private Action<String> delLoadGenActsFile;
        private Action<String> delSaveMapperData;
        private Action<String> delSaveGenActs;
        private Action<Guid> delLaunchWbsCopyDlg;
        private Action<Guid> delWbsCopyPbsElementSelected;
        private Action<Guid> delWbsCopyWbsElementSelected;
        private Action delRefillWBS;
        private Action delRefillPBS;
        private Action delClearMapperViewModel;
        private Action delClearWBSNoReload;
        private Action<String> delExportData;

        /// <summary>
        /// Once these are null, ApplyPatternNewClicked returns early until a cost object is picked
        /// again.
        /// </summary>
        internal void PBSTreeItemsCleared()
        {
            lastSelectedPBSTreeCO = null;
            lastSelectedPBSTreeAct = null;
            lastSelectedPBSTreeRes = null;
            
            LogMessage("MainWindowsViewModel.PBSTreeItemsCleared. ", "Super Verbose");
        }
        /// <summary>
        /// Refreshes the four tabs through CostObjectTreeItemSelected, which also sets
        /// lastSelectCOId. It then caches the PBS cost object for pattern application.
        /// </summary>
        internal void COTreeItemSelected(Guid coId)
        {
            CostObjectTreeItemSelected(coId);
            lastSelectedPBSTreeCO = tpProj.GetPBSCO(coId);
            LogMessage("MainWindowsViewModel.COTreeItemSelected ID:" + coId.ToString(), "Super Verbose");
        }
        /// <summary>
        /// Caches the PBS activity for later use; no tab is refreshed.
        /// </summary>
        internal void ActTreeItemSelected(Guid actId)
        {
            lastSelectedPBSTreeAct = tpProj.GetPBSAct(actId);
            LogMessage("MainWindowsViewModel.ActTreeItemSelected ID:" + actId.ToString(), "Super Verbose");
        }
        /// <summary>
        /// Caches the PBS resource with tpProj.GetPBSRes; no tab is refreshed.
        /// </summary>
        internal void ResTreeItemSelected(Guid resId)
        {
            lastSelectedPBSTreeRes = tpProj.GetPBSRes(resId);
            LogMessage("MainWindowsViewModel.ActTreeItemSelected ID:" + resId.ToString(), "Super Verbose");
        }

        private System.Action<Guid> wbsTreeItemSelected = null;

        /// <summary>
        /// Loads a plain WBS file into tpProj. NewWBSFileOpened reports failure through errMsg
        /// instead of throwing, so a non-empty errMsg is turned into an exception and shown like
        /// any other error.
        /// </summary>
        internal void WBSFileOpened(String fileName)
        {
            try
            {
                log.AddMessage("called: MainWindowViewModel:WBSFileOpened");
                log.AddMessage("Opening wbs file: " + fileName);

                string errMsg = string.Empty;
                // The second argument is false here and true in WBSWithMappingsFileOpened; the
                // third passes the current log switch.
                tpProj.NewWBSFileOpened(fileName, false, log.LogEnabled, ref errMsg);

                if (!string.IsNullOrEmpty(errMsg))
                {
                    // Converting the returned text into an exception routes it into the same catch
                    // and DisplayMessage path as real exceptions.
                    throw new Exception(errMsg);
                }

                log.AddMessage("finished: MainWindowViewModel:WBSFileOpened");
            }
            catch (Exception e)
            {
               // Errors are shown, not rethrown, so the sender of HandleWBSFileOpened continues
               // after a failed load.
               DisplayMessage(e.Message);
            }
        }

        /// <summary>
        /// Validates the mapping file first and loads it only if validation passes.
        /// _isValidMappingFile is cleared on entry and set between the two steps, so a load error
        /// after validation still leaves it true.
        /// </summary>
        internal void WBSWithMappingsFileOpened(String fileName)
        {
            try
            {
                _isValidMappingFile = false;
                log.AddMessage("called: MainWindowViewModel:WBSWihtMappingsFileOpened");
                log.AddMessage("Opening wbs file: " + fileName);

                // An empty string from ValidateMappingFile means the file passed.
                string errMsg = tpProj.ValidateMappingFile(fileName);
                if (errMsg != string.Empty)
                {
                    throw new Exception(errMsg);
                }
                // Set before the load, so WBSWithMappingsSourceFileSelected refills the tree for
                // any file that passed validation.
                _isValidMappingFile = true;
                string errMsg1 = string.Empty;
                tpProj.NewWBSFileOpened(fileName, true, log.LogEnabled, ref errMsg1);

                if (!string.IsNullOrEmpty(errMsg1))
                {
                    throw new Exception(errMsg1);
                }

                log.AddMessage("finished: MainWindowViewModel:WBSWihtMappingsFileOpened");
            }
            catch (Exception e)
            {
                DisplayMessage(e.Message);
            }
        }

        private Action delClearTabs;
        /// <summary>
        /// Empties the input, activity, metric and note tabs. The trees and tpProj data are
        /// untouched.
        /// </summary>
        public void ClearTabData()
        {
           tlbvm.ClearData();
           actInfo.ClearData();
           metricInfo.ClearData();
           noteInfo.ClearData();
        }

        /// <summary>
        /// Fills tpProj's PBS and WBS from a saved map file, then rebuilds only the main PBS tree.
        /// Every sender shown follows with RefillPBS to rebuild the other trees.
        /// </summary>
        internal void LoadProjectFromViewerFile(string fileName)
        {
            tpProj.FillPbsAndWbsFromFile(fileName);

            tpSFvm.FillTree(tpProj.GetPbsTreeBase());
            tpSFvm.ExpandCOsOnLaunch();
        }
        /// <summary>
        /// Raises IsBusy around the full-XML write so the view can show a busy state.
        /// </summary>
        internal void SaveViewerFile(string fileName)
        {
            IsBusy = true;
            
            tpProj.StoreFullXml(fileName);

            IsBusy = false;
        }
        /// <summary>
        /// Looks up display and licence info for the named product. A null result throws the
        /// Err_0001 text back to the sender; otherwise the view is asked to pick a file of that
        /// product.
        /// </summary>
        internal void LoadProjectFromExternal(string externalProductName)
        {
            List<string> licInfo = extProdMod.GetDisplayInfo(externalProductName);

            if (licInfo == null)
            {
                throw new Exception(myStringMapper.GetValue("Err_0001"));
            }

            if (GetExteranlProductFileEvent != null)
            {
                GetExteranlProductFileEvent(this, new MainWindowViewModel_GetExternalProductFile(licInfo));
            }
        }
        /// <summary>
        /// Converts the external file through tpProj and switches the launch into
        /// PatternDialogLaunch. The converted file becomes LaunchFileName, the original becomes
        /// TargetFile, and the view is then asked to pick a project. A failure is logged, shown
        /// with Err_0002 and followed by tpProj.CloseTruePlanning.
        /// </summary>
        internal void ProcessExternalFile(string extFileName)
        {
            try
            {
                String fileName = tpProj.ProcessExternalFile(extProdMod.GetCurrentExternalProduct(), extFileName);

                myLaunchInfo.LaunchFileName = fileName;
                myLaunchInfo.TargetFile = extFileName;
                myLaunchInfo.curLaunchMode = LaunchInfo.LaunchMode.PatternDialogLaunch;
                myLaunchInfo.CurExternalProduct = extProdMod.GetCurrentExternalProduct();
                // The updated launch info goes back to tpProj before either event, so handlers
                // that query tpProj see the new mode.
                tpProj.SetLaunchInfo(myLaunchInfo);

                if (LaunchInfoChangeEvent != null)
                {
                    LaunchInfoChangeEvent(this, new MainWindowViewModel_LaunchInfoChange(myLaunchInfo));
                }

                if (SelectProjectEvent != null)
                {
                    // The view is given TargetFile, the original external file, not the converted
                    // one.
                    SelectProjectEvent(this, new MainWindowViewModel_GetUserToSelectProject(myLaunchInfo.TargetFile));
                }
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.Message);
                DisplayMessage(String.Format(myStringMapper.GetValue("Err_0002"), e.Message));
                tpProj.CloseTruePlanning();
            }
        }
        /// <summary>
        /// The field drives this class's cancel checks and default names; tpProj holds the copy
        /// used for the model and the title.
        /// </summary>
        internal void SetTPMapName(String inTPMapName)
        {
            _TPMapName = inTPMapName;  // here for UI binding only.

            tpProj.SetTPMapName(_TPMapName); // here for model setting.
        }
        internal void SetNewWbsFileName(String inFileName)
        {
            _NewWbsFileName = inFileName;  // here for UI binding only.
        }
        internal void SetExternalFileName(String inExtFileName)
        {
            _ExternalProductFileName = inExtFileName;  // here for UI binding only.
        }
        /// <summary>
        /// Loads the file through the HandleWBSFileOpened message, then refills the WBS tree and
        /// reloads the grid. Load errors are caught and shown inside WBSFileOpened, so the refill
        /// runs either way with whatever tpProj.WbsTree holds.
        /// </summary>
        internal void WBSSourceFileSelected(string fileName)
        {
            log.AddMessage(string.Format("called MapperViewModel:WBSSourceFileSelected for instance: {0}", InstanceID));
            IsBusy = true;

            myMsg.NotifyColleagues("HandleWBSFileOpened", fileName);

            // The tree is rebuilt from tpProj after the message, so it reflects the file only if
            // the message was handled before NotifyColleagues returned.
            wbsVM.FillTree(tpProj.WbsTree);
            RefreshGrid();
            // RefreshGrid only toggles IsBusy; ReloadGrid is the call that asks for new grid data,
            // unless updates are suspended.
            ReloadGrid();
            IsBusy = false;
            log.AddMessage("finished MapperViewModel:WBSSourceFileSelected");
        }
        /// <summary>
        /// Same path as WBSSourceFileSelected but with validation. The refill runs only if
        /// _isValidMappingFile was set while the message was handled, which needs the handler to
        /// finish before NotifyColleagues returns.
        /// </summary>
        internal void WBSWithMappingsSourceFileSelected(string fileName)
        {
            log.AddMessage(string.Format("called MapperViewModel:WBSWithMappingsSourceFileSelected for instance: {0}", InstanceID));
            IsBusy = true;

            myMsg.NotifyColleagues("HandleWBSWithMappingsFileOpened", fileName);
            if (_isValidMappingFile)
            {
                wbsVM.FillTree(tpProj.WbsTree);
                RefreshGrid();
                ReloadGrid();
            }
            IsBusy = false;
            log.AddMessage("finished MapperViewModel:WBSWithMappingsSourceFileSelected");
        }
        /// <summary>
        /// Clears the existing PBS assignments before loading, so old and new assignments are not
        /// mixed. A failure is shown with the full exception text. The grid refresh and the IsBusy
        /// reset run on both outcomes.
        /// </summary>
        internal void LoadMapperFile(string fileName)
        {
            log.AddMessage(string.Format("called MapperViewModel:LoadMapperFile for instance: {0}", InstanceID));
            IsBusy = true;

            try
            {
                // Cleared in the view model tree first; the model side is replaced by
                // FillPBSAssignmentsAndWbsFromFile.
                tpSFvm.ClearAssignments();

                tpProj.FillPBSAssignmentsAndWbsFromFile(fileName);
                wbsVM.FillTree(tpProj.WbsTree);

                // Force subtrees to update highlighting.
                tpSFvm.ResetContextMenu();

            }
            catch (Exception e)
            {
                // ToString includes the exception type and stack trace, not only the message.
                String msg = myStringMapper.GetValue("Err_0003") + " " + e.ToString();
                DisplayMessage(msg);
            }
            RefreshGrid();
            IsBusy = false;
        }
        /// <summary>
        /// Same shape as LoadMapperFile, but the file's generic assignments are added through
        /// AddGenericAssignments instead of replacing PBS assignments and WBS.
        /// </summary>
        internal void LoadGenActsFile(string fileName)
        {
            log.AddMessage(string.Format("called MapperViewModel:LoadGenActsFile for instance: {0}", InstanceID));
            IsBusy = true;

            try
            {
                tpSFvm.ClearAssignments(); 

                tpProj.AddGenericAssignments(fileName);
                wbsVM.FillTree(tpProj.WbsTree);

                // Force subtrees to update highlighting.
                tpSFvm.ResetContextMenu();

            }
            catch (Exception e)
            {
                String msg = myStringMapper.GetValue("Err_0003") + " " + e.ToString();
                DisplayMessage(msg);
            }
            RefreshGrid();
            IsBusy = false;
        }
        /// <summary>
        /// Stores the mapping XML and marks the save as done by setting the answer to No.
        /// </summary>
        internal void SaveMapperData(string fileName)
        {
            log.AddMessage(string.Format("called MapperViewModel:SaveMapperData for instance: {0}",InstanceID));
            IsBusy = true;
 
            // An exception here leaves IsBusy true and the answer unchanged, because there is no
            // try block.
            tpProj.StoreMappingXml(fileName);

            // Reset flag once saved.
            UserWantsToSaveMappingData = UserWantsToSaveState.No;
           
            IsBusy = false;
        }
        /// <summary>
        /// Differs from SaveMapperData only in passing false as the second argument; the log text
        /// is shared with it.
        /// </summary>
        internal void SaveGenActs(string fileName)
        {
            log.AddMessage(string.Format("called MapperViewModel:SaveMapperData for instance: {0}", InstanceID));
            IsBusy = true;

            tpProj.StoreMappingXml(fileName,false);

            // Reset flag once saved.
            UserWantsToSaveMappingData = UserWantsToSaveState.No;

            IsBusy = false;
        }
        /// <summary>
        /// Uses the SaveAsTPMap permission as its gate. A fresh WbsCopyViewModel is built only when
        /// a handler is attached, with the source taken from the cost object and all targets
        /// blanked.
        /// </summary>
        internal void LaunchWbsCopyDlg(Guid inCOId)
        {
            if (!CommonCommandControl.CanRunCommand(CommandControl.Commands.SaveAsTPMap))
            {
                return;
            }
            if (LaunchWbsCopyDlgEvent != null)
            {
                wbsCopyVM = new WbsCopyViewModel();
                wbsCopyVM.SelectedPbsSourceId = inCOId;
                // The false argument is passed to GetPbsElementPath both here and for the target
                // path, so source and target paths use the same form.
                wbsCopyVM.SelectedPbsSourcePath = tpProj.GetPbsElementPath(inCOId, false);
                wbsCopyVM.SelectedPbsTargetPath = string.Empty;
                wbsCopyVM.SelectedWbsTargetPath = string.Empty;
                LaunchWbsCopyDlgEvent(this, new MapperViewModel_LaunchWbsCopyDlgEventArgs(inCOId));
            }
        }
        /// <summary>
        /// Runs on every PbsTreeItemSelected message. Before any copy dialog has opened wbsCopyVM
        /// is null and it returns; afterwards it keeps updating the target of the most recent
        /// dialog.
        /// </summary>
        internal void WbsCopyPbsElementSelected(Guid inCOId)
        {
            if (null == wbsCopyVM)
            {
                return;
            }

            // We only allow pbs to select COs
            wbsCopyVM.SelectedPbsTargetId = inCOId;
            string tempPath = tpProj.GetPbsElementPath(inCOId, false);
            wbsCopyVM.SelectedPbsTargetPath=tempPath;
        }
        internal void WbsCopyWbsElementSelected(Guid inWbsId)
        {
            if (null == wbsCopyVM)
            {
                return;
            }

            // The WBS target id and its display path are set together so the dialog shows what
            // CopyWBSSection will use.
            wbsCopyVM.SelectedWbsTargetId = inWbsId;
            wbsCopyVM.SelectedWbsTargetPath = tpProj.GetWbsElementPath(inWbsId);
        }
        /// <summary>
        /// Caches the WBS item as the pattern target for ApplyPatternNewClicked.
        /// </summary>
        internal void WbsTreeItemSelected(Guid wbsId)
        {
            lastSelectedWBSTreeItem = tpProj.GetWBSItem(wbsId);
            LogMessage("MainWindowsViewModel.WBSTreeItemSelected ID:" + wbsId.ToString(), "Super Verbose");
        }
        /// <summary>
        /// Rebuilds the WBS tree and refreshes both PBS context menus, then reloads the grid unless
        /// updates are suspended.
        /// </summary>
        internal void RefillWbs()
        {
            wbsVM.FillTree(tpProj.WbsTree);
            tpSFvm.ResetContextMenu();
            tpSFForCOvm.ResetContextMenu();
            ReloadGrid();
        }
        /// <summary>
        /// Refills and expands both PBS trees and resets their context menus, then rebuilds the WBS
        /// and generic trees. The grid is not reloaded here.
        /// </summary>
        internal void RefillPBS()
        {
            tpSFvm.FillTree(tpProj.GetPbsTreeBase());
            tpSFvm.ExpandCOsOnLaunch();
            tpSFvm.ResetContextMenu();

            tpSFForCOvm.FillTree(tpProj.GetPbsTreeBase());
            tpSFForCOvm.ExpandCOsOnLaunch();
            tpSFForCOvm.ResetContextMenu();

            //Fill up the WBS tree only if there is a View to render
            //and there is a WBS model.

            wbsVM.FillTree(tpProj.WbsTree);
            gcoVM.FillTree(tpProj.GCOTree);
        }
        /// <summary>
        /// Passes null to FillTree on all four trees, then toggles IsBusy. The tabs are left as
        /// they are.
        /// </summary>
        internal void ClearMapperViewModel()
        {
            tpSFvm.FillTree(null);
            tpSFForCOvm.FillTree(null);
            wbsVM.FillTree(null);
            gcoVM.FillTree(null);
            RefreshGrid();
        }
        /// <summary>
        /// Only the WBS tree is emptied, so the PBS trees and grid keep their state after a failed
        /// import.
        /// </summary>
        internal void ClearWBSNoReload()
        {
            wbsVM.FillTree(null);
        }
        //Provide communication between the the PbsView and the 
        //costobject window.
        private Action<Guid> delPbsTreeItemSelected;
        /// <summary>
        /// Only toggles IsBusy. The copy-dialog work for this message is done by
        /// WbsCopyPbsElementSelected, which is registered on the same key.
        /// </summary>
        internal void PbsTreeItemSelected(Guid COId)
        {
            IsBusy = true;
            IsBusy = false;
        }
        /// <summary>
        /// _DisplayZeroActsFlag comes from the environment value read by SetDisplayZeroActsMenu.
        /// </summary>
        internal void ExportData(string fileName)
        {
            IsBusy = true;
            tpProj.ExportAllData(fileName, _DisplayZeroActsFlag);
            IsBusy = false;
        }
#endregion

#region Event handlers
        /// <summary>
        /// Calls Reset on the shared launch info whenever tpProj raises ProjectClosedEvent.
        /// </summary>
        private void OnProjectClosed(object sender, TPProject_ProjectClosedArgs e)
        {
            myLaunchInfo.Reset();
        }
        /// <summary>
        /// Each dirty-state change rebuilds the title from tpProj.
        /// </summary>
        private void HandleProjectDirtyFlag(object sender, TPProject_ProjectDirtyStatusArgs e)
        {
            SetMainTitle();
        }
#endregion
#region Methods required by View but not modelling any View Mode, i.e., exception to MVVM pattern used.
        
	/// <summary>
        /// Calls the Truemapper interface to close the TruePlanning pseudo process.
        /// </summary>
	public void CloseTruePlanning()
        {
            // Closes the external application through tpProj first, then empties the main PBS tree
            // and the tabs and closes the project.
            tpProj.CloseTruePlanning();
            CloseTruePlanningProject();
            
        }

        /// <summary>
        /// Calls the TruePlanningProject to close the project. Does cleanup and releases interface to the TruePlanning application.
        /// </summary>
        private void CloseTruePlanningProject()
        {
            // IsBusy brackets the teardown. Only the main PBS tree is emptied here; callers that
            // need every tree emptied use ClearMapperViewModel.
            IsBusy = true;
            tpSFvm.FillTree(null);
            ClearTabData();
            tpProj.CloseProject();
            IsBusy = false;
        }

        /// <summary>
        /// Calls TruePlanningProject to open a TruePlanning Project by passing the project detail object and
        /// handling all dialog issues related to login if necessary.
        /// </summary>
        /// <param name="detail">The TruePlanningProjectDetails struck describing the project</param>
        public void OpenTruePlanningProject(TPProjectDetails detail)
        {
            // The name is logged before OpenProject, so it is recorded even if opening throws to
            // the caller.
            log.AddMessage("Opened: " + detail.Name);

            tpProj.OpenProject(detail);
        }        

        /// <summary>
        /// Asks the user if he or she wants to save the current mapping data.
        /// This is only called on a close. Other modification commands will
        /// clear the data and continue on. Closing, however, requires a 
        /// conscious decision on the part of the user.
        /// </summary>
        /// <param name="exiting">Indicates that the application is exiting.</param>
        public bool MapFileClosing(bool exiting)
        {
            // Returns false to tell the caller to stop. For a dirty project the user is asked:
            // Cancel stops, Yes saves through SaveTPMapHandler, No discards. For a clean project
            // with a map name and exiting false, the user is asked and an answer left at No stops.
            // Every other case closes without asking. Example: a clean named map with exiting true
            // skips the prompt and closes.
            bool result = true;
            
            //Initialize flag indicating if data has changed and if user wants to write to file.
            //if MappingFileChanged then ask user if he'd like to overwrite it
            //if MappingFileChanged is false and tempInputFile is not empty ask if he'd like to save anyway
            //if MappingFileChanged is false, ask user if he's sure he wants to clear data. 
            UserWantsToSaveMappingData = UserWantsToSaveState.No;

            if (tpProj.IsProjectDirty())
            {
                if (AskUserToSaveMappingEvent != null)
                {

                    // The handler must set UserWantsToSaveMappingData before returning, because it
                    // is read on the next line.
                    AskUserToSaveMappingEvent(this, new EventArgs());
                }
                // With no handler attached the answer stays No, so a dirty project closes without
                // saving.
                if (UserWantsToSaveMappingData == UserWantsToSaveState.Cancel)
                {
                    result = false;
                }
                if (UserWantsToSaveMappingData == UserWantsToSaveState.Yes)
                {
                    // SaveTPMapHandler shows its own save dialog when the map is new or unnamed.
                    SaveTPMapHandler();
                }
            }
            else if (!string.IsNullOrEmpty(_TPMapName) && exiting == false)
            {
                 if (AskUserAboutCloseCurrentMapEvent != null)
                {
                    AskUserAboutCloseCurrentMapEvent(this, new EventArgs());
                }
                // No is the default set above, so a missing handler, or one that leaves the answer
                // alone, refuses the close.
                if (UserWantsToSaveMappingData == UserWantsToSaveState.No)
                {
                    result = false;
                }
            }

            // Always close related assets
            if (result == true)
            {
                // Teardown runs in this order: close the external application and project, clear
                // tpProj data, forget the map name so later commands see no open map, empty every
                // tree, reload the grid, then raise HideGenericCOsTabEvent with false.
                CloseTruePlanning();
                tpProj.ClearData();
                _TPMapName = String.Empty;
                myMsg.NotifyColleagues("ClearMapperViewModel");
                ReloadGrid();
                if (HideGenericCOsTabEvent != null)
                {
                    HideGenericCOsTabEvent(this, new MainWindowViewModel_HideGenericCOsTabEventArgs(false));
                }
            }

            // Raised on both outcomes, carrying the final answer. A Yes save may already have been
            // reset to No by SaveMapperData.
            if (AllowExitEvent != null)
            {
                AllowExitEvent(this, new MapperViewModel_AllowExitEventArgs(UserWantsToSaveMappingData));
            }

            return result;
        }

        /// <summary>
        /// Passes through to TruePlanningProject.
        /// </summary>
        public String GetWBSItemFullName(String entry)
        {
            // Pass-through; the full-name format is decided by tpProj.
            return tpProj.GetWBSItemFullName(entry);
        }

        /// <summary>
        /// Passes up the Mapping column and Data Type of the Mapping Table.
        /// This data used to validate TP Maps before save.
        /// </summary>
        /// <returns>Ordered List of Columnn Names and Types</returns>
        public OrderedDictionary GetMappingColumnAndTypes(string worksheetName)
        {
            // Only the exact name "Mapping" selects the mapping worksheet. Any other name,
            // including a different case, is treated as the attribute worksheet.
            return worksheetName == "Mapping"
                ? tpProj.GetMappingColumnAndTypes(WorksheetType.Mapping)
                : tpProj.GetMappingColumnAndTypes(WorksheetType.Attribute); 
        }

        /// <summary>
        /// Checks the list of wbs full names for validity and returns a list of full names that are valid.
        /// </summary>
        public List<String> GetValidatedWBSFullNames(List<String> wbsFullNames)
        {
            // Pass-through; the returned list holds only the names tpProj accepts.
            return tpProj.GetValidatedWBSFullNames(wbsFullNames);
        }

        /// <summary>
        /// Checks the wbs full name - if not valid retval = false otherwise retval = true
        /// </summary>
        public bool IsValidWBSFullName(String wbsFullName)
        {
            return tpProj.IsValidWBSFullName(wbsFullName);
        }

        /// <summary>
        /// Checks DataSet against TruePlanning values for Resource Type 
        /// and returns invalid resource types and row indexes(in arguments)
        /// </summary>
        /// <param name="ds">Dataset to validate</param>
        /// <param name="invalidMappingRowIndexes">Returns integer values based on actual jocation in Dataset</param>
        /// <param name="invalidMappingAttributeRow"></param>
        /// <returns>Whether we validated sucessfully or found invalid resource types</returns>
        public bool ValidateResourceType(DataSet ds, 
            List<int> invalidMappingRowIndexes, ref int invalidMappingAttributeRow)
        {
            // Pass-through. Invalid rows are reported by adding to the caller's list and through
            // the ref argument.
            return tpProj.ValidateResourceType(ds, 
                invalidMappingRowIndexes, ref invalidMappingAttributeRow);
        }
#endregion

#region Viewmodel Properties

        #region Public Properties
        /// <summary>
        /// Indicates that the view model is busy.
        /// </summary>
        public bool IsBusy
        {
            get
            {
                // Backing read for the busy flag that RefreshGrid and the long-running handlers
                // toggle.
                return _isBusy;
            }
            set
            {
                // Notifies only on a real change, so setting true and then false in one call
                // produces two notifications.
                if (_isBusy != value)
                {
                    _isBusy = value;
                    RaisePropertyChanged("IsBusy");
                }
            }
        }       

        /// <summary>
        /// Gets and sets the value for Main Window Title
        /// </summary>
        public string MainTitle
        {
            get
            {
                // Replaced through SetMainTitle or HandleProjectDirtyFlag2; the constructor starts
                // it with a fixed product title.
                return _MainTitle;
            }
            set
            {
                // Skips the notification when the same title is set again.
                if (_MainTitle != value)
                {
                    _MainTitle = value;
                    RaisePropertyChanged(@"MainTitle");
                }
            }
        }

        /// <summary>
        /// Gets and sets the value for the display zero activities toggle
        /// </summary>
        public string DisplayZeroActsToggle
        {
            get
            {
                return _DisplayZeroActs;
            }
            set
            {
                // The label is set by SetDisplayZeroActsMenu and names the action the menu will
                // take next.
                if (value != _DisplayZeroActs)
                {
                    _DisplayZeroActs = value;
                    RaisePropertyChanged(@"DisplayZeroActsToggle");
                }

            }
        }

        /// <summary>
        /// Gets and sets the value for the suspend Grid Update toggle
        /// </summary>
        public string SuspendGridUpdateToggle
        {
            get
            {
                return _SuspendGridUpdate;
            }
            set
            {
                // The label is set by SetSuspendGridUpdate and names the action the menu will take
                // next.
                if (value != _SuspendGridUpdate)
                {
                    _SuspendGridUpdate = value;
                    RaisePropertyChanged(@"SuspendGridUpdateToggle");
                }

            }
        }

        /// <summary>
        /// Gets and sets the value for the Log On/Off toggle
        /// </summary>
        public string OptionsLogOnOffToggle
        {
            get
            {
                return _OptionsLogOnOffString;
            }
            set
            {
                // Set once by the constructor to a fixed label; SetOptionsLogOnOff does not change
                // it.
                if (value != _OptionsLogOnOffString)
                {
                    _OptionsLogOnOffString = value;
                    RaisePropertyChanged(@"OptionsLogOnOffToggle");
                }

            }
        }

        /// <summary>
        /// Gets and sets whether we should include children
        /// </summary>
        public bool ShouldIncludeChildren
        {
            // Returns the stored switch; the setter does the reloading.
            get
            {
                return _ShouldIncludeChildren;
            }
            set
            {
                _ShouldIncludeChildren = value;
                // Before any cost object is picked, only the flag changes. Afterwards the activity
                // tab reloads at once for lastSelectCOId. No PropertyChanged is raised.
                if (lastSelectCOId != Guid.Empty)
                {
                    if (_ShouldIncludeChildren)
                    {
                        // The with-children query is used when the switch is on, matching what
                        // CostObjectTreeItemSelected does.
                        actInfo.AddActivityData(tpProj.GetActivityInfoIncKids(lastSelectCOId));
                    }
                    else
                    {
                        actInfo.AddActivityData(tpProj.GetActivityInfo(lastSelectCOId));
                    }
                }
            }
        }

        /// <summary>
        /// The inputs query takes both the life-cycle and hide-zero flags, so this setter and
        /// HideZeroValueInputs each reload with the current pair.
        /// </summary>
        public bool ShouldIncludeLifeCycleInputs
        { 
            get
            {
                return _ShouldIncludeLifeCycleInputs;
            }
            set
            {
                _ShouldIncludeLifeCycleInputs = value;

                // Reloads the inputs tab for the last cost object, or only stores the flag if none
                // was picked yet.
                if (lastSelectCOId != Guid.Empty)
                {
                    tlbvm.LoadInputs(tpProj.GetInputs(lastSelectCOId, _ShouldIncludeLifeCycleInputs, _HideZeroValueInputs));
                }
            }
        }

        /// <summary>
        /// The metrics query takes both the life-cycle and hide-zero metric flags, so this setter
        /// and HideZeroValueMetrics share one reload call.
        /// </summary>
        public bool ShouldIncludeLifeCycleMetrics
        {
            get
            {
                return _ShouldIncludeLifeCycleMetrics;
            }
            set
           {
               _ShouldIncludeLifeCycleMetrics = value;
               if (lastSelectCOId != Guid.Empty)
               {
                   // Reloads the metrics tab for the last cost object with the new life-cycle
                   // setting.
                   metricInfo.AddMetricData(tpProj.GetMetricInfo(lastSelectCOId, _ShouldIncludeLifeCycleMetrics, _HideZeroValueMetrics));
               }
           }
        }

        /// <summary>
        /// Pairs with ShouldIncludeLifeCycleInputs in the same GetInputs call.
        /// </summary>
        public bool HideZeroValueInputs
        {
            get
            {
                return _HideZeroValueInputs;
            }
            set
            {
                _HideZeroValueInputs = value;

                if (lastSelectCOId != Guid.Empty)
                {
                    // Same reload as the life-cycle inputs setter, now with the hide-zero flag
                    // changed.
                    tlbvm.LoadInputs(tpProj.GetInputs(lastSelectCOId, _ShouldIncludeLifeCycleInputs, _HideZeroValueInputs));
                }
            }
        }

        /// <summary>
        /// Pairs with ShouldIncludeLifeCycleMetrics in the same GetMetricInfo call.
        /// </summary>
        public bool HideZeroValueMetrics
        {
            get
            {
                return _HideZeroValueMetrics;
            }
            set
            {
                _HideZeroValueMetrics = value;

                if (lastSelectCOId != Guid.Empty)
                {
                    // Same reload as the life-cycle metrics setter, now with the hide-zero flag
                    // changed.
                    metricInfo.AddMetricData(tpProj.GetMetricInfo(lastSelectCOId, _ShouldIncludeLifeCycleMetrics, _HideZeroValueMetrics));
                }
            }
        }

        /// <summary>
        /// Gets and sets the value for Main Window Title
        /// </summary>
        public string MainTitleAssign
        {
            get
            {
                // Set only by HandleProjectDirtyFlag2 from tpProj's assign window title.
                return _MainTitleAssign;
            }
            set
            {
                if (_MainTitleAssign != value)
                {
                    _MainTitleAssign = value;
                    RaisePropertyChanged(@"MainTitleAssign");
                }
            }
        }       

        /// <summary>
        /// Gets or Sets the TPQDV Connection Details.
        /// Used to store Target Project and credential details.
        /// </summary>
        public TPProjectDetails CurProjectDetails
        {
            // Set to null before the project dialog in OpenTPProject and RunQDVAutoLaunch, and
            // replaced by details holding only the chosen file name once a file is picked.
            get
            {
               return _curProjectDetails;
            }
            set
            {

                // Stored without notification; nothing in this class reads it back after opening.
                _curProjectDetails = value;
            }
        }        

        /// <summary>
        /// Gets the environment variables.
        /// </summary>
        public SortedDictionary<String, String> EnvVars { get; private set; }

        /// <summary>
        /// Rebuilds EnvVars from scratch: the currency symbol first, then every caller pair. During
        /// construction tpProj and tpSFvm are both still null, so the currency key is added without
        /// a symbol and no tree is updated; a call after construction sets both.
        /// </summary>
        public void SetEnvVars(SortedDictionary<String, String> data)
        {
            // A new dictionary each time, so keys missing from the new data are gone afterwards.
            EnvVars = new SortedDictionary<string, string>();

            // 'CurrencySymbol' is set in the TPProject constructor. Requires registry.
            if (tpProj != null)
            {
                // The symbol is read from tpProj; the key name comes from Utility so every reader
                // uses the same key.
                EnvVars.Add(Utility.GetCurrencySymbolStr(), tpProj.CurrencySymbol);
            }
            else
            {
                EnvVars.Add(Utility.GetCurrencySymbolStr(), ""); 
            }
            
            //don't add the mumber format as we are handling that internaly IN csharp.
            foreach (KeyValuePair<String, String> keypair in data)
            {
                // A caller key equal to the currency key makes Add throw ArgumentException;
                // SortedDictionary keeps the pairs in key order regardless of input order.
                EnvVars.Add(keypair.Key, keypair.Value);
            }
            
            if (tpSFvm != null)
            {
                // Pushes the new dictionary into the main PBS tree once it exists.
                tpSFvm.SetEnvVars(EnvVars);
            }
        }
#region testing
        public void TestMessage(string payload)
        {
        }
  
        private String GetEnvVarValue(String key)
        {
            // Throws a plain exception for a missing key instead of the dictionary's own
            // KeyNotFoundException.
            if (!EnvVars.Keys.Contains(key))
            {
                throw new Exception("EnvironmentKey not found");
            }
            return EnvVars[key];
        }
#endregion
#endregion

#region TruePlanning Interface methods
        public List<TPProjectDetails> GetProjectDetails()
        {
            // this.ToString() gives the type name, so start and end lines can be paired in the
            // log.
            log.AddMessage("Start" + this.ToString() + ":GetProjectDetails");
            
            List<TPProjectDetails> tempList;
            // The list comes straight from tpProj; nothing is filtered here.
            tempList = tpProj.GetProjectList();

            log.AddMessage("End" + this.ToString() + ":GetProjectDetails");
            return tempList;
        }

        public string GetDefaultTPVersion()
        {
            return "TruePlanning_16_4";
        }
#endregion
#region Methods used by the PBS TreeView
#region Fill Events
        // Get a list of pattern names from the pattern xml db
        public List<String> GetPatternNames()
        {
            // Returns names in PatternDBs order with duplicates kept; the list is empty when
            // tpProj is null.
            List<string> names = new List<string>();

            if (tpProj == null)
            {
                return names;
            }
          
            foreach (PatternDB p in tpProj.PatternDBs)
            {
                names.Add(p.Name);                
            }
            
            return names;
        }
        /// <summary>
        /// Picks the first pattern whose name matches exactly, case-sensitive. A miss leaves
        /// lastSelectedPatternDB null, which makes ApplyPatternNewClicked return early.
        /// </summary>
        public void SetSelectedPattern(String patternName)
        {
            if (tpProj == null)
            {
                return;
            }

            lastSelectedPatternDB = tpProj.PatternDBs.FirstOrDefault(x => x.Name == patternName);
        }

        // SubView View Model "passes up" an "apply pattern" command to the main window view model
        public void ApplyPatternNewClicked()
        {
            // Needs all three selections. It turns the stored pattern into tpProj's current
            // pattern, then applies it at the selected WBS item for the selected cost object,
            // using the same id~!~id string that PatternApply parses.
            if (null == lastSelectedPBSTreeCO || null == lastSelectedWBSTreeItem || null == lastSelectedPatternDB)
            {
                return;
            }

            //need to reconstruct pattern to put back into tpproj
            //i.e. convert pattern DB to pattern
            tpProj.SetPattern(ConvertPatternDBToPattern());

            // The WBS id comes first and the PBS id second, the order PatternApply expects.
            string wbsElementId = ConstructPatternApplyParaString(lastSelectedWBSTreeItem.UniqueId.ToString(), lastSelectedPBSTreeCO.Id.ToString());
            PatternApply(wbsElementId);
        }
        /// <summary>
        /// Joins the ids with ~!~, the separator PatternApply and the drop methods split on; "a"
        /// and "b" give "a~!~b". An empty id yields an empty string, which PatternApply splits into
        /// one piece and rejects with Err_0018.
        /// </summary>
        public String ConstructPatternApplyParaString(String wbsId, String pbsItemId)
        {
            if (String.IsNullOrEmpty(wbsId) || String.IsNullOrEmpty(pbsItemId))
            {
                return String.Empty;
            }
            return wbsId.ToString() + "~!~" + pbsItemId.ToString();
        }
        /// <summary>
        /// Builds a Pattern rooted at tpProj's top WBS id, copies the name and cost object types,
        /// then adds one PatternWbsElement per dynamic WBS id together with its assignments.
        /// Returns null when no pattern is selected.
        /// </summary>
        public Pattern ConvertPatternDBToPattern()
        {
            if (null == lastSelectedPatternDB)
            {
                return null;
            }

            // The root is tpProj's current top WBS id, not anything stored in the pattern database
            // entry.
            Pattern p = new Pattern(tpProj.GetTopWbsId());
            p.Name = lastSelectedPatternDB.Name;
            p.COTypesList.AddRange(lastSelectedPatternDB.COTypesList);
            // New elements are added to the dictionary returned here, keyed by each element's
            // UniqueId.
            SortedDictionary<Guid, PatternWbsElement> pElements = p.GetPatternElements();

            // Order counts up from 1 in the enumeration order of DynamicIdToAssignments: three
            // entries get 1, 2 and 3.
            int order = 0;

            // EACH DYNAMIC WBS ID BECOMES A PATTERN ELEMENT HOLDING ITS ASSIGNMENTS.
            foreach (KeyValuePair<string, SortedDictionary<string, double>> dynamicEntry in lastSelectedPatternDB.DynamicIdToAssignments)
            {
                PatternWbsElement pElement = new PatternWbsElement();
                pElement.DynamicWbsId = dynamicEntry.Key;

                // ORDER SPECIFIES THE ORDER IN WHICH TO PROCESS WHEN APPLYING PATTERN
                order++;
                pElement.Order = order;

                foreach (KeyValuePair<string, double> assignment in dynamicEntry.Value)
                {
                    // Each inner pair is an assignment key and its number, added to the element as
                    // they come.
                    pElement.AddWbsAssignment(assignment.Key, assignment.Value);
                }

                pElements.Add(pElement.UniqueId, pElement);
            }

            return p;
        }
        #endregion

        /// <summary>
        /// Called from codebehind when standard event is fired that tree is filled.
        /// </summary>
        public void FillTree()
        {
            // Asks tpProj to build its trees, then fills only the main PBS tree. OpenTPProject and
            // RunQDVAutoLaunch follow with RefillPBS or RefillWBS for the others.
            log.AddMessage("Filled Tree for newly opened project");
            tpProj.FillTrees();
            tpSFvm.FillTree(tpProj.GetPbsTreeBase());
            tpSFvm.ExpandCOsOnLaunch();
        }
#endregion
#region Grid Data manipulations - passes throught o TpProj.
        public void ExportMappingToFile(string fileName, bool includingMapping)
        {
            // Pass-through; the includingMapping switch is interpreted by tpProj.
            tpProj.ExportMappingToFile(fileName, includingMapping);
        }
        /// <summary>
        /// Pass through to grab the mapping dataset for display
        /// </summary>
        public DataTable ToMappingAttributeTable()
        {
            // A failure is shown with the Err_InvalidMappingColumnName text and returns null, so
            // callers must handle a null table.
            try
            {
                return tpProj.ToMappingAttributesTable();
            }
            catch (Exception e)
            {
                DisplayMessage(myStringMapper.GetValue("Err_InvalidMappingColumnName") + e.ToString());
            }
            return null;
        }
        
        /// <summary>
        /// Pass through to grab the mapping dataset for display
        /// </summary>
        public DataTable ToMappingTable()
        {
            try
            {
                // Same error handling as ToMappingAttributeTable: the message is shown and null is
                // returned.
                return tpProj.ToMappingTable();
            }
            catch (Exception e)
            {
                DisplayMessage(myStringMapper.GetValue("Err_InvalidMappingColumnName") + e.ToString());
            }
            return null;
        }

        /// <summary>
        /// Pass the data into the TPProject object to fill the assignment matrix.
        /// </summary>
        /// <param name="TPMapDataSet">The Dataset from the view which represents
        /// the mapping data in the viewer ToMapping Method.
        /// </param>
        public void FromMappingDataSet(DataSet ds)
        {
            // uses this only used for loading an Excel Data File.
            tpProj.FromMappingDataSet(ds);

            // now the reverse - point tree to updated matrix
            myMsg.NotifyColleagues("LoadAssignmentDataToGrid");
        }

        public void LocateMeInTree(String co, String act, String res, String wbsIdName)
        {
            
        }

        public void CostObjectTreeItemSelected(Guid COId)
        {
            // Stored first so the filter setters can reload the tabs for this cost object later.
            lastSelectCOId = COId;

            //Update the testing tab
            tlbvm.LoadInputs(tpProj.GetInputs(COId, _ShouldIncludeLifeCycleInputs,
                _HideZeroValueInputs));

            // The activity query follows the include-children switch; inputs and metrics use their
            // own flag pairs.
            if (_ShouldIncludeChildren)
            {
                actInfo.AddActivityData(tpProj.GetActivityInfoIncKids(COId));
            }
            else
            {
                // Activities of this cost object only, without its children.
                actInfo.AddActivityData(tpProj.GetActivityInfo(COId));
            }
            //Update the metric tab
            metricInfo.AddMetricData(tpProj.GetMetricInfo(COId, ShouldIncludeLifeCycleMetrics, _HideZeroValueMetrics));

            //Update the notebook tab
            noteInfo.AddNoteData(tpProj.GetNoteInfo(COId));
        }

#endregion
#region Membership Methods (not sure if these are necessary)

        public CommandControl CommonCommandControl
        {
            get
            {
                // The same CommandControl instance the command handlers update, exposed so other
                // view code can check permissions.
                return myCommandControl;
            }
        }

        public void LogMessage(string msg)
        {
            // Writes at the log's default detail level.
            log.AddMessage(msg);
        }

        public void LogMessage(String msg, String detailLevel)
        {
            // The drop and tree code passes "Verbose" or "Super Verbose" as the detail level.
            log.AddMessage(msg, detailLevel);
        }
#endregion
#region Class Private Utility methods 
        /// <summary>
        /// Called by the constructor to determine if TruePlanning is installed.
        /// </summary>
        /// <returns>True if TruePlanning Installed, false if not.</returns>
        private bool IsTruePlanningInstalled()
        {
            // Installed means that a listed ProgId resolves and that, after ConfigureEnvironment,
            // tpProj reports a licence. Any exception counts as not installed after being passed
            // to DisplayMessage. This runs inside the constructor, before any view can subscribe
            // to DisplayMessageEvent.
            _TPInstalled = false;

            try
            {
                foreach (String versionStr in GetAllVersions())
                {
                    // With false as the second argument, GetTypeFromProgID returns null for an
                    // unregistered ProgId instead of throwing.
                    if (Type.GetTypeFromProgID(versionStr, false) != null)
                    {
                        _TPInstalled = true;
                    }
                }

                if (_TPInstalled)
                {
                    // The environment is configured only after a registered ProgId is found and
                    // before the licence check.
                    tpProj.ConfigureEnvironment();
                    // Registered but unlicensed counts as not installed.
                    if (!tpProj.IsTPLicensed())
                    {
                        _TPInstalled = false;
                    } 
                }
            }
            catch (Exception e)
            {
                DisplayMessage(e.ToString());
                _TPInstalled = false;
            } 

            return _TPInstalled;
        }

        /// <summary>
        /// Sets the Environment var which causes activities with a zero total to be either
        /// displayed or hidden. Also sets the Flag used by the code behind to respond to view requests.
        /// </summary>
        public void SetDisplayZeroActsMenu()
        {
            // Case-insensitive compare, so "TRUE" and "True" turn the display on and any other
            // text turns it off. Throws KeyNotFoundException if EnvVars lacks the key.
            if (String.Compare(EnvVars[Utility.GetShowZeroActsStr()], "true", true) == 0)
            {
                // The menu label names the action the toggle will take next: while zero-cost
                // activities are shown, it offers to hide them.
                DisplayZeroActsToggle = "Hide Activities With Zero Total Cost";
                _DisplayZeroActsFlag = true;
            }
            else
            {
                DisplayZeroActsToggle = "Show Activities With Zero Total Cost";
                _DisplayZeroActsFlag = false;
            }
        }

        /// <summary>
        /// Sets the environment var which controls whether grid updates are refreshed to the screen.
        /// </summary>
        public void SetSuspendGridUpdate()
        {
            // Same key lookup rule as SetDisplayZeroActsMenu; the label again names the next
            // action.
            if (String.Compare(EnvVars[Utility.GetSuspendGridUpdateStr()], "true", true) == 0)
            {
                SuspendGridUpdateToggle = "Reactivate Grid Update";
                _SuspendGridUpdateFlag = true;
            }
            else
            {
                SuspendGridUpdateToggle = "Suspend Grid Update";
                _SuspendGridUpdateFlag = false;
                // Only the not-suspended branch reloads, so ending suspension immediately catches
                // the grid up.
                ReloadGrid();                
            }
        }

        /// <summary>
        /// Sets the environment var which controls whether Logs are written out.
        /// </summary>
        public void SetOptionsLogOnOff()
        {
            // The log object's own switch is set together with the bound flag; a null log throws
            // here.
            if (String.Compare(EnvVars[Utility.GetLogStr()], "true", true) == 0)
            {
                LogOnOffFlag = true;
                log.LogEnabled = true;
            }
            else
            {
                LogOnOffFlag = false;
                log.LogEnabled = false;
            }
        }

        /// <summary>
        /// Updates View Model for Main Window Title
        /// </summary>
        private void SetMainTitle()
        { 
            // The title comes from tpProj so it reflects the current map name and dirty state.
            MainTitle = tpProj.GetCurrentMainWindowTitle();
        }

        /// <summary>
        /// Handles launch from external file requireing a version menu selection (select project event)
        /// </summary>
        public void ProcessProjectSelectLaunch()
        {
            // Acts only in ExternalFileLaunch mode and asks the view to pick a project for the
            // launch file. If a handler throws, the external application is closed and the error
            // is shown with Err_0004.
            if (myLaunchInfo.curLaunchMode == LaunchInfo.LaunchMode.ExternalFileLaunch)
            {
                try
                {
                    if (SelectProjectEvent != null)
                    {
                        SelectProjectEvent(this, new MainWindowViewModel_GetUserToSelectProject(myLaunchInfo.LaunchFileName));
                    }
                }
                catch (Exception e)
                {
                    log.AddMessage("Error: " + e.Message);
                    // The application is closed before the message is shown, so the view reports
                    // an already-closed session.
                    tpProj.CloseTruePlanning();

                    DisplayMessage(myStringMapper.GetValue("Err_0004") + " " + e.ToString());                   
                }
            }
        }

        /// <summary>
        /// Called from the codebehind to determine if it should fill the view for a new project
        /// or from 'open with'
        /// </summary>
        public bool IsProjectOpenFromFile()
        {
            // Pass-through to tpProj's own record of how the project was opened.
            return tpProj.IsOpenProjectFromFile();
        }

        /// <summary>
        /// Used to set the last used version in the xml file for next time the project is launched.
        /// </summary>
        public void SetLastUsedVersion(String version)
        {
            // Pass-through; stored by tpProj for the next launch.
            tpProj.SetLastVersionUsed(version);
        }

        /// <summary>
        /// Called when we need to get the last version used
        /// </summary>
        public String GetLastUsedVersion()
        {
            return tpProj.GetLastVersionUsed();
        }

        /// <summary>
        /// Returns the value for the string the code behind expects if a version was never set
        /// on a previous save of the TPMap.
        /// </summary>
        public String GetVersionNotSetString()
        {
            return "NotFound";
        }
#endregion

#region Event Raisers

        /// <summary>
        /// raises the DisplayMessageEvent
        /// </summary>
        /// <param name="msg">string to display</param>
        public void DisplayMessage(string msg)
        {
            // With no subscriber the message is dropped without notice. Almost every catch block
            // in the class reports through this method.
            if (DisplayMessageEvent != null)
            {
                DisplayMessageEvent(this, new MainWindowViewModel_DisplayMsgEventArgs(msg));
            }
        }

        /// <summary>
        /// Raises the 'manageMenus' event
        /// </summary>
        public void UpdateMenus()
        {
            if (ManageMenusEvent != null)
            {
                // Sends the full list of menus CommandControl currently allows, so the view can
                // rebuild its menus after any state change.
                ManageMenusEvent(this, new MainWindowViewModel_ManageMenusEventArgs(myCommandControl.GetAvailableMenuList()));
            }
        }
#endregion

        /// <summary>
        /// Close event on the Cost Object Dialog requires no updates to grids.
        /// </summary>
        private void ClearAllWindows()
        {
            // Used by error paths to empty the tabs and, through ClearMapperViewModel, every tree.
            // tpProj's data is left in place.
            ClearTabData();
            myMsg.NotifyColleagues("ClearMapperViewModel");
        }

#region Button Bar methods
        /// <summary>
        /// Determines if the command can be run.
        /// </summary>
        public bool CanRunPerformDrop()
        {
            // The drop permission reuses the ExportToExcel command state.
            return myCommandControl.CanRunCommand(CommandControl.Commands.ExportToExcel);
        }

        /// <summary>
        /// Raises Application Menu Close event.
        /// </summary>
        private void CloseAppMenu()
        {
            // Asks the view to close the application menu before the handler goes on to its
            // dialogs.
            if (CloseApplicationMenuEvent != null)
            {
                CloseApplicationMenuEvent(this, new EventArgs());
            }
        }
#endregion

        /// <summary>
        /// Rebuilds the image cache.
        /// </summary>
        public void UpdateImageDirectory()
        {
            // Rebuilds the image cache from scratch, giving the handler the string mapper and log
            // to use.
            LogMessage("MainWindowsViewModel.UpdateImageDirectory Start","Verbose");
            LogMessage("MainWindowsViewModel.UpdateImageDirectory calling myImageHandler.CreateAndFillImageCache","Verbose");
            // delete the image cache collection
            myImgHandler.CreateAndFillImageCache(myStringMapper, log);

            LogMessage("MainWindowsViewModel.UpdateImageDirectory End", "Verbose");
        }
#endregion
#region Commands

#region MapMenu
#region Interface

        /// <summary>
        /// Bound to the close-project menu; MenuCloseProject runs the same path as the Close Map
        /// button.
        /// </summary>
        public ICommand ProjectClosing { get; private set; }

        public void MenuCloseProject()
        {
           // Delegates entirely to CloseTPMapHandler, including its permission and save checks.
           CloseTPMapHandler();
        }
#endregion

#endregion
#region Button Bar
#region New Map
        /// <summary>
        /// Bound to the New Map button; despite the handler name it starts a new map file.
        /// </summary>
        public ICommand CmdLoadNewTPMap { get; private set; }
        /// <summary>
        /// Launches the new tpquantity and determines if a values was picked.
        /// If the user canceled it sets the view back to the prior setting.
        /// If the user selects an item it kicks off the load all over again.
        /// </summary>
        public void LoadNewWbsHandler()
        {
            // Starts a new map. After the permission check and a successful MapFileClosing, it
            // names the map after the default file in the user's Documents folder and marks it new
            // so the next save asks for a path. It then switches the launch mode to NewFile and
            // updates tpProj and the title. On error the windows are cleared and the state falls
            // back to CloseTPMap.
            try
            {
                // The application menu closes before the permission check, even when the command
                // then turns out not to be runnable.
                CloseAppMenu();

                if (!myCommandControl.CanRunCommand(CommandControl.Commands.NewTPMap))
                {
                    return;
                }

                // false from MapFileClosing means the user cancelled or refused, so the current
                // map stays.
                if (!MapFileClosing(false))
                {
                    return;
                }
                // WaitCursor and the ArrowCursor in finally bracket the work for any view
                // listening to those messages.
                myMsg.NotifyColleagues("WaitCursor");
                _IsNewFile = true;
                // Environment.SpecialFolder.Personal is the user's Documents folder; the file name
                // is a string-mapper value.
                _TPMapName = Environment.GetFolderPath(Environment.SpecialFolder.Personal)+ "\\" + myStringMapper.GetValue("File_Default_TPMap_Name");
                myLaunchInfo.LaunchFileName = _TPMapName;
                myLaunchInfo.curLaunchMode = LaunchInfo.LaunchMode.NewFile;
                // Reset the grid
                ReloadGrid();

                // tpProj gets the new-map name through its own method, not SetTPMapName.
                tpProj.SetNewTPMapName(_TPMapName);
                SetMainTitle();
                // Selects the first child of the main PBS tree.
                tpSFvm.SetFirstChildSelected();

                // Moves CommandControl to the state that follows a new map, and UpdateMenus in
                // finally publishes it.
                myCommandControl.UpdateCommandState(CommandControl.Commands.NewTPMap);

            }
            catch (Exception e)
            {
                // Empties the tabs and all trees so a half-built new map is not shown.
                ClearAllWindows();
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(e.ToString());
                myCommandControl.UpdateCommandState(CommandControl.Commands.CloseTPMap);
            }
            finally
            {
                // finally restores the cursor and menus on success, error and the early returns
                // alike.
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
        }
#endregion
#region Open Map

        public ICommand CmdOpenTPMap { get; private set; }
        /// <summary>
        /// Launches the TPMap select from file explorer dialog, opens and closes MapFile and PBSFile, 
        /// then fills associated view models.
        /// </summary>
        public void OpenTPMapHandler()
        {
            // Borrows the external-product file dialog to pick a map file.
            // _ExternalProductFileName is saved, blanked, filled by the dialog, moved into
            // _TPMapName and restored. An empty result counts as a cancel and sets the CloseTPMap
            // state, since MapFileClosing has already closed the previous map.
            try
            {
                CloseAppMenu();

                if (!myCommandControl.CanRunCommand(CommandControl.Commands.OpenTPMap))
                {
                    return;
                }

                if (!MapFileClosing(false)) 
                {
                    return;
                }

                // Suggests the current map name, or the string-mapped default when none is set.
                string tempMapName = _TPMapName == string.Empty ? myStringMapper.GetValue("File_Default_TPMap_Name") : _TPMapName;

                // A throwaway product description that only sets up the dialog's default name,
                // extension and title.
                ExternalProduct tp = new ExternalProduct();

                tp.DefaultName = tempMapName;
                tp.ExePath = string.Empty;
                tp.Extension = myStringMapper.GetValue("File_Default_TPMap_Extension");
                tp.Name = myStringMapper.GetValue("File_Default_TPMap_AppName");

                // The previous external-product path is kept so that the same field can carry the
                // map path back and then be put back as it was.
                String tempFileStr = _ExternalProductFileName;
                _ExternalProductFileName = string.Empty;
                if (GetExternalProductFileNameEvent != null)
                {
                    GetExternalProductFileNameEvent(this, new MainWindowViewModel_GetExternalProductFileNameEventArgs(tp));
                }
                _TPMapName = _ExternalProductFileName;
                _ExternalProductFileName = tempFileStr;

                // An empty map name here also means no map is open, matching the state
                // MapFileClosing left.
                if (_TPMapName == string.Empty)
                {
                    myCommandControl.UpdateCommandState(CommandControl.Commands.CloseTPMap);
                    return;
                }

                // A map opened from disk is not new, so the next save writes without a dialog.
                _IsNewFile = false;

                myLaunchInfo.LaunchFileName = _TPMapName;
                // NewFile mode is used for an opened map too.
                myLaunchInfo.curLaunchMode = LaunchInfo.LaunchMode.NewFile;

                // Renames the current external product of the launch info in place.
                myLaunchInfo.CurExternalProduct.Name = "MapFromFile";

                tpProj.SetLaunchInfo(myLaunchInfo);

                myMsg.NotifyColleagues("WaitCursor");

                // LoadProjectFromViewerFile fills tpProj and the main PBS tree; RefillPBS then
                // rebuilds the CO, WBS and generic trees from that data.
                myMsg.NotifyColleagues("LoadProjectFromViewerFile", _TPMapName);
                myMsg.NotifyColleagues("RefillPBS");
                if (HideGenericCOsTabEvent != null)
                {
                    // Passes true here, where the new-project paths pass false.
                    HideGenericCOsTabEvent(this, new MainWindowViewModel_HideGenericCOsTabEventArgs(true));
                }
                // Reset the grid
                ReloadGrid();

                // The name is given to tpProj only after loading succeeds, so the title uses it
                // from here on.
                tpProj.SetTPMapName(_TPMapName);
                SetMainTitle();
                tpSFvm.SetFirstChildSelected();

                myCommandControl.UpdateCommandState(CommandControl.Commands.OpenTPMap);
            }
            catch (Exception e)
            {
                ClearAllWindows();
                log.AddMessage("Error: " + e.ToString());
                string errMsg = e.ToString();

                // A message containing "contain any PBS" is replaced by the Err_0005 text. The
                // match runs on ToString, which includes the stack trace.
                if (e.ToString().Contains("contain any PBS"))
                {
                    errMsg = myStringMapper.GetValue("Err_0005");
                }

                // Err_0006 is a format string with one slot for the message.
                DisplayMessage(string.Format(myStringMapper.GetValue("Err_0006"), errMsg));
                myCommandControl.UpdateCommandState(CommandControl.Commands.CloseTPMap);
            }
            finally
            {
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
        }

#endregion
#region Close Map
        public ICommand CmdCloseTPMap { get; private set; }
        /// <summary>
        /// This is the Close Map methodase as the close handler for the form also uses it.
        /// </summary>
        public void CloseTPMapHandler()
        {

            // When CloseTPMap is not runnable, AllowExitEvent is raised with Yes and nothing is
            // closed. Otherwise it runs the same MapFileClosing path as the other commands.
            // finally refreshes the title and menus on every path.
            try
            {
                CloseAppMenu();

                if (!myCommandControl.CanRunCommand(CommandControl.Commands.CloseTPMap))
                {
                     if (AllowExitEvent != null)
                     {
                        // Yes tells the view that exiting is allowed even though no close took
                        // place.
                        AllowExitEvent(this, new MapperViewModel_AllowExitEventArgs(UserWantsToSaveState.Yes));
                     }
                    return;
                }

                // A refused or cancelled close leaves the map open; MapFileClosing has already
                // raised AllowExitEvent with the answer.
                if (!MapFileClosing(false))
                {
                    return;
                }
                // After a close there is no new file pending, so a later save asks for a path only
                // if the name is empty.
                _IsNewFile = false;
                myCommandControl.UpdateCommandState(CommandControl.Commands.CloseTPMap);
            }
            catch (Exception e)
            {
                ClearAllWindows();
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(myStringMapper.GetValue("Err_0007") + " " + e.ToString());
            }
            finally
            {
               // The title is rebuilt even after errors, so it matches whatever tpProj now holds.
               SetMainTitle();
               UpdateMenus();
            }
        }
#endregion
#region Save map
        
        public ICommand CmdSaveTPMap { get; private set; }
        /// <summary>
        /// Displays the TPMapFile Save dialog and saves the MapFile with the file name selected.
        /// </summary>
        public void SaveTPMapHandler()
        {
            // Asks for a path only for an unnamed or new map. The mapping goes to _TPMapName and,
            // when the launch file name differs, also to myLaunchInfo.LaunchFileName. So a map
            // picked under a new name during the dialog is written to both paths.
            try
            {
                CloseAppMenu();

                // No dialog is shown when saving is not allowed in the current state.
                if (!myCommandControl.CanRunCommand(CommandControl.Commands.SaveTPMap))
                {
                    return;
                }

                //Raise the 'SaveFileDial' event using the View Model.
                if ((String.IsNullOrEmpty(_TPMapName)) || _IsNewFile)
                {
                    if (GetNewTPMapFileNameEvent != null)
                    {
                        // Suggests the default map name in the user's Documents folder.
                        string tempFilename = Environment.GetFolderPath(Environment.SpecialFolder.Personal)+ "\\" + myStringMapper.GetValue("File_Default_TPMap_Name");
                        GetNewTPMapFileNameEvent(this, new MainWindowViewModel_GetNewTPMapFileNameEventArgs(tempFilename));
                    }
                }

                // Exit if user cancels.
                if (_TPMapName == String.Empty || _TPMapName == null)
                {
                    // The dialog is expected to report a path through SetTPMapName; an empty or
                    // null name after it means cancel.
                    return;
                }

                // Cleared once a path exists, so later saves go straight to that path.
                _IsNewFile = false;

                myMsg.NotifyColleagues("WaitCursor");
              
                // Goes through the SaveMapperData message, which also resets the save answer to
                // No.
                myMsg.NotifyColleagues("SaveMapperData", _TPMapName);

                // The second write keeps the file named in the launch info up to date when the map
                // was saved under another name.
                if (_TPMapName != myLaunchInfo.LaunchFileName)
                {
                   myMsg.NotifyColleagues("SaveMapperData", myLaunchInfo.LaunchFileName);
                }
                
                // Don't change the name and title because we're doing a Save not a SaveAs
                myCommandControl.UpdateCommandState(CommandControl.Commands.SaveTPMap);             
            }
            catch (Exception o)
            {
                // Errors are shown with Err_0008. Unlike Save As, the windows are not cleared
                // here.
                log.AddMessage("Error: " + o.ToString());
                DisplayMessage(myStringMapper.GetValue("Err_0008") + " " + o.ToString());             
            }
            finally
            {
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
        }
#endregion
#region Save as Map

        public ICommand CmdSaveAsTPMap { get; private set; }
        /// <summary>
        /// Displays the TPMapFile SaveAs dialog and saves the MapFile with the file name selected.
        /// </summary>
        public void SaveAsTPMapHandler()
        {
            try
            {
                CloseAppMenu();

                // The dialog is skipped when Save As is not allowed in the current state.
                if (!myCommandControl.CanRunCommand(CommandControl.Commands.SaveAsTPMap))
                {
                       return;
                }
                
                // Suggests the current name, or the string-mapped default when none is set.
                string tempMapName = String.IsNullOrEmpty(_TPMapName) ? myStringMapper.GetValue("File_Default_TPMap_Name") :
                                     _TPMapName;

                //if cancel is clicked this will be set to empty on return and no save will be done.
                string tempFileStr = _TPMapName;

                //Call Menu Interface that handles save as
                if (SaveAsTPMapFileNameEvent != null)
                {
                    // The handler is expected to set the new name through SetTPMapName before
                    // returning.
                    SaveAsTPMapFileNameEvent(this, new MainWindowViewModel_SaveAsTPMapFileNameEventArgs(tempMapName));
                }
                
                // Exit if user cancels.
                if (_TPMapName == String.Empty || _TPMapName == null)
                {
                    // On cancel the earlier name is put back, so the open map keeps its name.
                    _TPMapName = tempFileStr;
                    return;
                }

                _IsNewFile = false;

                myMsg.NotifyColleagues("WaitCursor");
                
                //Just write out the name.
                myMsg.NotifyColleagues("SaveMapperData", _TPMapName);
                
                // The title changes because the map now has a new name, which Save does not do.
                SetMainTitle();
                myCommandControl.UpdateCommandState(CommandControl.Commands.SaveAsTPMap);             
            }
            catch (Exception e)
            {
                // A failed Save As also clears the tabs and trees.
                ClearAllWindows();
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(myStringMapper.GetValue("Err_0008") + " " + e.ToString());                
            }
            finally
            {
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
        }
#endregion
#region Open project
        
        public ICommand CmdOpenTPProject { get; private set; }
        /// <summary>
        /// Opens a TruePlanning Project and fills the Pbs Tree - this is the first method to be called
        /// when we launch from external product (tpquantity or aceit so far)
        /// </summary>
        public void OpenTPProject()
        {
            // Opens a project file for the current map. It needs a map name (Err_0009 otherwise),
            // shows an OpenFileDialog filtered to .tpprj, opens the project and fills the trees,
            // then loads assignments and WBS from the launch file. Lock and licence errors get
            // their own texts; any failure closes the project and clears the windows.
            try
            {
                CloseAppMenu();

                if (!myCommandControl.CanRunCommand(CommandControl.Commands.OpenTPProject))
                {
                    return;
                }

                // Only an empty name is rejected; a null name passes this check.
                if (_TPMapName == String.Empty)
                {
                    throw new Exception(myStringMapper.GetValue("Err_0009"));
                }
   
                // The map name is saved and put back after the dialog so the project dialog cannot
                // disturb it.
                string tempFileStr = _TPMapName;

                // Select project file name using File Explorer type of dialog.
                _curProjectDetails = null;
               
                // RestoreDirectory returns the process working directory to where it was after the
                // dialog closes.
                var tpProjDialog = new OpenFileDialog
                {
                    Filter = "TruePlanning Project Files (*.tpprj)|*.tpprj",
                    RestoreDirectory = true
                };
                // ShowDialog returns bool?; anything but true, including null, is a cancel.
                if (tpProjDialog.ShowDialog() != true)
                {
                    return;
                }
                myMsg.NotifyColleagues("WaitCursor");

                _curProjectDetails = new TPProjectDetails();
                // The details carry only the file name; no credentials are set on this path.
                _curProjectDetails.FileName = tpProjDialog.FileName;

                // Put the mapfile name halfway back together so we don't leave this.
                _TPMapName = tempFileStr;
                // The mode is set to NewFile before the project opens; the three checks below read
                // it again after opening and filling.
                myLaunchInfo.curLaunchMode = LaunchInfo.LaunchMode.NewFile;
                myLaunchInfo.LaunchFileName = _TPMapName;

                // The project opens before FillTree, because FillTree asks tpProj to build trees
                // from the open project.
                OpenTruePlanningProject(_curProjectDetails); 
                FillTree();

                LogMessage("Start " + this.ToString() + ":PostProejctOpen");
                if (myLaunchInfo.curLaunchMode == LaunchInfo.LaunchMode.NewFile)
                {
                    // In NewFile mode, assignments and WBS load from the map file and all PBS-side
                    // trees are rebuilt.
                    tpProj.FillPBSAssignmentsAndWbsFromFile(myLaunchInfo.LaunchFileName);
                    myMsg.NotifyColleagues("RefillPBS");
                    SetMainTitle();
                }
                if (myLaunchInfo.curLaunchMode == LaunchInfo.LaunchMode.ExternalFileLaunch)
                {
                    // Recon Launch
                    tpProj.FillPBSAssignmentsAndWbsFromFile(myLaunchInfo.LaunchFileName);
                    // In the external-file modes, only the WBS side is rebuilt after loading.
                    myMsg.NotifyColleagues("RefillWBS");
                    SetMainTitle();
                }
                if (myLaunchInfo.curLaunchMode == LaunchInfo.LaunchMode.PatternDialogLaunch)
                {
                    // Recon Launch
                    tpProj.FillPBSAssignmentsAndWbsFromFile(myLaunchInfo.LaunchFileName);
                    myMsg.NotifyColleagues("RefillWBS");
                    SetMainTitle();
                }
                LogMessage("End " + this.ToString() + ":PostProejctOpen");
               
                // Reset the grid
                ReloadGrid();
                if (HideGenericCOsTabEvent != null)
                {
                    HideGenericCOsTabEvent(this, new MainWindowViewModel_HideGenericCOsTabEventArgs(false));
                }
                // Selects the first child of the main PBS tree once all trees hold the new data.
                tpSFvm.SetFirstChildSelected();
                
              
                //Now update the state of the commands availabel
                if (tpProj.GetPBSCostObjectCount() > 1)
                {
                    myCommandControl.UpdateCommandState(CommandControl.Commands.OpenTPProject);
                }

                // The WBS import state advances only when a WBS tree was loaded.
                if (tpProj.WbsTree != null)
                {
                    myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsFromExcel);
                }

                
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                string errMsg = e.ToString();
                // Use specific error message if available.
                if (e.Message.Contains("locked"))
                {
                    errMsg = myStringMapper.GetValue("Err_0010");
                }
                else if (e.Message.Contains("not licensed"))
                {
                    errMsg = myStringMapper.GetValue("Err_0029");
                }
                else
                {
                    errMsg = String.Format(myStringMapper.GetValue("Err_0011"), errMsg);
                }

                DisplayMessage(errMsg);
                // CloseTruePlanning empties the main PBS tree and tabs; ClearAllWindows then
                // empties the remaining trees.
                CloseTruePlanning();
                ClearAllWindows();
                // The state falls back to NewTPMap, the state that follows a new map.
                myCommandControl.UpdateCommandState(CommandControl.Commands.NewTPMap);

            }
            finally
            {
            myMsg.NotifyColleagues("ArrowCursor");
            UpdateMenus();
            }
        }
#endregion
#region Import new wbs
        public ICommand CmdImportNewWbs { get; private set; }
        /// <summary>
        /// Displays the wbs save as dialog, then opens the wbs file and fills the WBS view.
        /// </summary>
        public void ImportNewWbsHandler()
        {
            // Asks for a WBS spreadsheet with wbs.xlsx suggested and keeps the earlier name on
            // cancel. When the project is dirty and has mapping assignments, the user must confirm
            // overwriting them. The load goes through the WBSSoureFileSelected message, after
            // which the project is marked dirty.
            try
            {
                if (!myCommandControl.CanRunCommand(CommandControl.Commands.ImportWbsFromExcel))
                {
                    return;
                }

                // Saved so a cancelled dialog does not lose the earlier WBS name.
                string tempFileStr = _NewWbsFileName;
              
                //Show New WBS Dialog
                _NewWbsFileName = string.Empty;
                if (GetNewWbsFileNameEvent != null)
                {
                    // The dialog is expected to report its path through SetNewWbsFileName.
                    GetNewWbsFileNameEvent(this, new MainwindowViewModel_GetNewWbsFileNameEventArgs("wbs.xlsx"));
                }

                // The state moves to ImportWbsStart before the cancel check, so it is already set
                // when the method returns on cancel.
                myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsStart);
                
                // Exit if user cancels.
                if (_NewWbsFileName == null || _NewWbsFileName == String.Empty)
                {
                    _NewWbsFileName = tempFileStr;
                    return;
                }

                // The prompt appears only when the project is dirty and has mappings; a clean
                // project is overwritten without asking.
                if (tpProj.IsProjectDirty() && tpProj.ProjectHasMappingAssignments())
                {
                    if (AskUserToConfirmMappingClearOrOverwrittenEvent != null)
                    {
                        AskUserToConfirmMappingClearOrOverwrittenEvent(this, new EventArgs());
                    }

                    // The answer is read right after raising the event, so the handler must set it
                    // first.
                    if (UserWantsToClearOrOverwriteTheMappings == false)
                    {
                        return;
                    }
                }
                myMsg.NotifyColleagues("WaitCursor");
                // The message's handler loads the file, refills the WBS tree and reloads the grid.
                myMsg.NotifyColleagues("WBSSoureFileSelected", _NewWbsFileName);
                // Marked dirty after the load, so the close prompt will offer to save.
                tpProj.MakeProjectDirty();
                myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsFromExcel);
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(myStringMapper.GetValue("Err_0012") + e.ToString());
                // Only the WBS tree is emptied on failure; the PBS trees keep their state.
                myMsg.NotifyColleagues("ClearWBSNoReload");
            }
            finally
            {
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
        }
#endregion
#region Import New WBS file with mappings
        
        public ICommand CmdImportNewWbsWithMappings { get; private set; }
        /// <summary>
        /// Displays the wbs save as dialog, then opens the wbs file with mappings
        /// and fills the WBS and Mapper based on mapping in the file
        /// </summary>
        public void ImportNewWbsWithMappingsHandler()
        {
            // Same flow as ImportNewWbsHandler, using the mapping-aware permission, states and
            // message. The tree is refilled only when the mapping file passed validation.
            try
            {
                if (!myCommandControl.CanRunCommand(CommandControl.Commands.ImportWbsWithMappingsFromExcel))
                {
                    return;
                }

                string tempFileStr = _NewWbsFileName;

                //Show New WBS Dialog
                _NewWbsFileName = string.Empty;
                if (GetNewWbsFileNameEvent != null)
                {
                    GetNewWbsFileNameEvent(this, new MainwindowViewModel_GetNewWbsFileNameEventArgs("wbs.xlsx"));
                }

                // As in ImportNewWbsHandler, the start state is set before the cancel check.
                myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsWithMappingsStart);

                // Exit if user cancels.
                if (_NewWbsFileName == null || _NewWbsFileName == String.Empty)
                {
                    _NewWbsFileName = tempFileStr;
                    return;
                }

                if (tpProj.IsProjectDirty() && tpProj.ProjectHasMappingAssignments())
                {
                    if (AskUserToConfirmMappingClearOrOverwrittenEvent != null)
                    {
                        AskUserToConfirmMappingClearOrOverwrittenEvent(this, new EventArgs());
                    }

                    if (UserWantsToClearOrOverwriteTheMappings == false)
                    {
                        return;
                    }
                }
                myMsg.NotifyColleagues("WaitCursor");
                // The handler validates the file before loading, and refills only when validation
                // passed.
                myMsg.NotifyColleagues("WBSWithMappingsSoureFileSelected", _NewWbsFileName);
                tpProj.MakeProjectDirty();
                myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsWithMappingsFromExcel);
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(myStringMapper.GetValue("Err_0012") + e.ToString());
                myMsg.NotifyColleagues("ClearWBSNoReload");
            }
            finally
            {
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
        }
#endregion
#region Import BelroTix
        
        public ICommand CmdImportBelroTixWbs { get; private set; }
        /// <summary>
        /// Launches and connects to BelroTix and retrieves a WBS. Fills the WbsTree and WbsList
        /// Then creates the PBS-WBS mapping matrix.
        /// </summary>
        public void ImportBelroTixWbsHandler()
        {
            // Pulls a WBS through tpProj.GetWBSfromBelroTix, rebuilds the WBS tree and both PBS
            // context menus, reloads the grid and marks the project dirty. On error only the WBS
            // tree is emptied.
            try
            {
                if (!myCommandControl.CanRunCommand(CommandControl.Commands.ImportWbsFromBelroTix))
                {
                    return;
                }

                myMsg.NotifyColleagues("WaitCursor");

                // No file dialog on this path; tpProj fetches the WBS itself.
                tpProj.GetWBSfromBelroTix();        
                wbsVM.FillTree(tpProj.WbsTree);
                tpSFvm.ResetContextMenu();
                tpSFForCOvm.ResetContextMenu();
                ReloadGrid();
                tpProj.MakeProjectDirty();
                myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsFromBelroTix);
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(myStringMapper.GetValue("Err_0013") + " " + e.ToString());
                myMsg.NotifyColleagues("ClearWBSNoReload");
            }
            finally
            {
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }   
        }
#endregion

#region Import new wbs from external product
        public ICommand CmdImportQDVWbs { get; private set; }
        /// <summary>
        /// Imports RECON QDV Wbs
        /// </summary>
        public void ImportQDVWbsHandler()
        {
            // Selects the TPQDV entry registered in the constructor and asks for a file of that
            // type. Unless cancelled, it converts the file with ProcessExternalFile, makes the
            // result the launch file in PatternDialogLaunch mode, loads it into tpProj and
            // rebuilds the WBS tree.
            try
            {
                if (!myCommandControl.CanRunCommand(CommandControl.Commands.ImportWbsFromQDV))
                {
                    return;
                }
                // The start state is set before the dialog, so it stays set after a cancel.
                myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsStart);

                _ExternalProductFileName = String.Empty;
                // The name must match the entry built in the constructor exactly.
                extProdMod.SetCurrentProdctByName("TPQDV");
                extProdMod.GetCurrentExternalProduct();
                
                if (GetExternalProductFileNameEvent != null)
                {
                    GetExternalProductFileNameEvent(this, new MainWindowViewModel_GetExternalProductFileNameEventArgs(extProdMod.GetCurrentExternalProduct()));
                }

                // Exit if user cancels.
                if (_ExternalProductFileName == String.Empty)
                {
                    return;
                }

                myMsg.NotifyColleagues("WaitCursor");
                // The converted file, not the picked one, becomes the launch file; the picked one
                // becomes TargetFile.
                myLaunchInfo.LaunchFileName = tpProj.ProcessExternalFile(extProdMod.GetCurrentExternalProduct(), _ExternalProductFileName);
                myLaunchInfo.TargetFile = _ExternalProductFileName;
                myLaunchInfo.curLaunchMode = LaunchInfo.LaunchMode.PatternDialogLaunch;
                myLaunchInfo.CurExternalProduct = extProdMod.GetCurrentExternalProduct();
                tpProj.SetLaunchInfo(myLaunchInfo);

                myMsg.NotifyColleagues("WaitCursor");
                // Assignments and WBS load from the converted file, then RefillWBS rebuilds that
                // side.
                tpProj.FillPBSAssignmentsAndWbsFromFile(myLaunchInfo.LaunchFileName);
                myMsg.NotifyColleagues("RefillWBS");
                ReloadGrid();
                myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsFromQDV);
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                // Err_0002 is formatted here with the file name and the exception text.
                DisplayMessage(String.Format(myStringMapper.GetValue("Err_0002"), _ExternalProductFileName, e.ToString()));
                myMsg.NotifyColleagues("ClearWBSNoReload");
            }
            finally
            {
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
        }
#endregion
        #region Import TPMap into TPQDV
        /// <summary>
        /// Imports the TPMap file into QDV
        /// </summary>
        public ICommand CmdImportTPMapIntoQDV { get; private set; }
        public void ImportTPMapIntoQDV()
        {
            // Picks a map file with the same field swap as OpenTPMapHandler, then loads PBS
            // assignments and WBS from it with the TPQDV-specific loader. It leaves _TPMapName set
            // to the chosen file, or empty after a cancel.
            try
            {
                if (!myCommandControl.CanRunCommand(CommandControl.Commands.ImportTPMapToQDV))
                {
                    return;
                }
                // The state moves to ImportTPMapToQDV before the dialog.
                myCommandControl.UpdateCommandState(CommandControl.Commands.ImportTPMapToQDV);

                // Suggests the current map name or the string-mapped default.
                string tempMapName = _TPMapName == string.Empty ? myStringMapper.GetValue("File_Default_TPMap_Name") : _TPMapName;

                ExternalProduct tp = new ExternalProduct();

                tp.DefaultName = tempMapName;
                tp.ExePath = string.Empty;
                tp.Extension = myStringMapper.GetValue("File_Default_TPMap_Extension");
                tp.Name = myStringMapper.GetValue("File_Default_TPMap_AppName");

                String tempFileStr = _ExternalProductFileName;
                _ExternalProductFileName = string.Empty;
                if (GetExternalProductFileNameEvent != null)
                {
                    GetExternalProductFileNameEvent(this, new MainWindowViewModel_GetExternalProductFileNameEventArgs(tp));
                }
                // The dialog result replaces the current map name here, before the cancel check.
                _TPMapName = _ExternalProductFileName;
                _ExternalProductFileName = tempFileStr;

                if (_TPMapName == string.Empty)
                {
                    myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsFromQDV);
                    return;
                }
               
                //Call code to load up tree from tpmap file
                tpProj.FillPBSAssignmentsAndWbsFromFileForTPQDV(_TPMapName);
                // Only the grid is reloaded after loading; no tree refill message is sent on this
                // path.
                ReloadGrid();


                myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsFromQDV);
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(String.Format(myStringMapper.GetValue("Err_0002"), _TPMapName,e.ToString()));
            }
            finally
            {
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
        }
        #endregion
#region Import wbs from Aceit
        public ICommand CmdImportAceitWbs { get; private set; }
        
        /// <summary>
        /// Temporarily repurposes myLaunchInfo. A copy is taken first; the picked .acem file is
        /// converted into an intermediate file, loaded, the WBS rebuilt and the intermediate file
        /// deleted; then the four launch fields are copied back. The copy-back runs only when
        /// nothing threw.
        /// </summary>
        public void ImportAceitWbs()
        {
            try
            {
                if (!myCommandControl.CanRunCommand(CommandControl.Commands.ImportWbsFromAceit))
                {
                    return;
                }
                // The four-argument constructor makes a separate LaunchInfo holding the current
                // values, so they can be copied back later.
                LaunchInfo tempLaunchInfo = new LaunchInfo(myLaunchInfo.curLaunchMode, myLaunchInfo.LaunchFileName, myLaunchInfo.TargetFile, myLaunchInfo.CurExternalProduct);

                ExternalProduct ap = new ExternalProduct();

                // ExePath is relative; the product description goes to tpProj.ProcessExternalFile,
                // which works with it.
                ap.DefaultName = "Sample";
                ap.ExePath = "Aceit\\AceitInt.exe";
                ap.Extension = "acem";
                ap.Name = "Aceit";
                
                _ExternalProductFileName = string.Empty;
                
                if (GetExternalProductFileNameEvent != null)
                {
                    GetExternalProductFileNameEvent(this, new MainWindowViewModel_GetExternalProductFileNameEventArgs(ap));
                }
                
                // Exit if user cancels.
                if (_ExternalProductFileName == String.Empty)
                {
                    return;
                }

                // The start state is set only after a file was picked, unlike ImportQDVWbsHandler.
                myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsStart);

                myMsg.NotifyColleagues("WaitCursor");

                // Package data to Aceit via the external file interface.
                String newFile = tpProj.ProcessExternalFile(ap, _ExternalProductFileName);

                // Have data in new file - fill tree.
                tpProj.FillPBSAssignmentsAndWbsFromFile(newFile);
                
                // Update views here.
                myMsg.NotifyColleagues("RefillWBS");

                // Delete extraction file to not put insufficient WBS into TP Map to be saved
                File.Delete(newFile);

                // Clean up to remove the transient state where Aceit set the stage for the
                // source
                myLaunchInfo.CurExternalProduct = tempLaunchInfo.CurExternalProduct;
                myLaunchInfo.LaunchFileName = tempLaunchInfo.LaunchFileName;
                myLaunchInfo.TargetFile = tempLaunchInfo.TargetFile;
                // All four fields are restored, including the mode, so later commands run in the
                // earlier launch mode.
                myLaunchInfo.curLaunchMode = tempLaunchInfo.curLaunchMode;
               
                //Set Dirty Flag as data has changed as a result of bulk import operation.
                tpProj.MakeProjectDirty();
               
                // Moves CommandControl to the post-import state once the data is loaded and marked
                // dirty.
                myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsFromAceit);
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());                
                DisplayMessage(String.Format(myStringMapper.GetValue("Err_0014"), _ExternalProductFileName, e.ToString()));
                myMsg.NotifyColleagues("ClearWBSNoReload");
            }
            finally
            {
            myMsg.NotifyColleagues("ArrowCursor");
            UpdateMenus();
            }
        }
#endregion
#region Import Generic from TPMapper
        public ICommand CmdImportGeneric { get; private set; }
        /// <summary>
        /// Asks for a generic-activities file using string-mapped defaults and loads it through
        /// LoadGenActsFile, which clears PBS assignments before adding the generic ones.
        /// </summary>
        public void ImportGeneric()
        {
            try
            {
                if (!myCommandControl.CanRunCommand(CommandControl.Commands.ImportTPGen))
                {
                    return;
                }

                // The default file name, extension and dialog title all come from the string
                // mapper.
                String tempFileName = myStringMapper.GetValue("File_Default_TPGen_Name");
                ExternalProduct ap = new ExternalProduct();

                ap.DefaultName = tempFileName;
                ap.ExePath = string.Empty;
                ap.Extension = myStringMapper.GetValue("File_Default_TPGen_Extension");
                ap.Name = myStringMapper.GetValue("File_Default_TPGen_AppName");

                _ExternalProductFileName = string.Empty;

                if (GetExternalProductFileNameEvent != null)
                {
                    GetExternalProductFileNameEvent(this, new MainWindowViewModel_GetExternalProductFileNameEventArgs(ap));
                }

                // Exit if user cancels.
                if (_ExternalProductFileName == String.Empty)
                {
                    return;
                }

                myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsStart);

                myMsg.NotifyColleagues("WaitCursor");
                // LoadGenActsFile catches and shows its own load errors, so this method continues
                // to reload the grid either way.
                myMsg.NotifyColleagues("LoadGenActsFile", _ExternalProductFileName);
                
                                
                // Reset the grid
                ReloadGrid();

                // Marked dirty after the load so the close prompt offers to save.
                tpProj.MakeProjectDirty();
                myCommandControl.UpdateCommandState(CommandControl.Commands.ImportTPGen);
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(myStringMapper.GetValue("Err_0015") + " " + e.ToString());
                myMsg.NotifyColleagues("ClearWBSNoReload");
            }
            finally
            {
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
        }
#endregion

#region Export data to external product
        public ICommand CmdExportDataToAceit { get; private set; }

        /// <summary>
        /// Exports to an .acem file. The project's full XML is written to a temporary map file
        /// under ExternalProductSave launch info, packaged for the external product, and the
        /// temporary file is deleted. Finally the earlier launch info is given back to tpProj.
        /// </summary>
        public void ExportDataToAceitHandler()
        {
            // Saved before try, so finally can restore it on every exit, including the early
            // permission return.
            string tempFileStr = _ExternalProductFileName;

            try
            {
                if (!myCommandControl.CanRunCommand(CommandControl.Commands.ExportToAceit))
                {
                    return;
                }

                // The current launch info is copied so tpProj can be handed it again after the
                // temporary launch info.
                LaunchInfo tempLaunchInfo = new LaunchInfo(myLaunchInfo.curLaunchMode, myLaunchInfo.LaunchFileName, myLaunchInfo.TargetFile, myLaunchInfo.CurExternalProduct);

                String tempFileName = string.IsNullOrEmpty(_TPMapName) ? myStringMapper.GetValue("File_Default_TPGen_Name") : _TPMapName;

                // Only the bare file name is offered: "C:\maps\plant.tpmap" becomes "plant".
                tempFileName = Path.GetFileNameWithoutExtension(tempFileName);

                ExternalProduct ap = new ExternalProduct();
                ap.ExePath = "Aceit\\AceitInt.exe";

                
                ap.DefaultName = tempFileName;
                ap.Extension = "acem";
                ap.Name = "Aceit";

                _ExternalProductFileName = string.Empty;

                if (GetExternalProductFileNameEvent != null)
                {
                    GetExternalProductFileNameEvent(this, new MainWindowViewModel_GetExternalProductFileNameEventArgs(ap));
                }

                // Exit if user cancels.
                if (_ExternalProductFileName == String.Empty)
                {
                    return;
                }

                myMsg.NotifyColleagues("WaitCursor");

                // Save current project as a new temp project file.
                String tempTPMap = tpProj.CreateTempTPMapFile();

                // Set up launch info so that the aceit interface knows what to expect and 
                // save new temp TP Map file, use full xml to preserve data.
                LaunchInfo tempLaunchInfo2 = new LaunchInfo();
                // A fresh LaunchInfo describes the export: product, ExternalProductSave mode, the
                // temporary map as launch file and the picked .acem path as target.
                tempLaunchInfo2.CurExternalProduct = ap;
                tempLaunchInfo2.curLaunchMode = LaunchInfo.LaunchMode.ExternalProductSave;
                tempLaunchInfo2.LaunchFileName = tempTPMap;
                tempLaunchInfo2.TargetFile = _ExternalProductFileName;

                // tpProj gets the export launch info before StoreFullXml so the written file
                // carries it.
                tpProj.SetLaunchInfo(tempLaunchInfo2);
                tpProj.StoreFullXml(tempTPMap);
                // Package data to Aceit via the external product interface.
                tpProj.PackageExternalFile(ap, tempTPMap);

                // Delete intermediate file.
                File.Delete(tempTPMap);
                // Runs only on success; after an error tpProj keeps the export launch info.
                tpProj.SetLaunchInfo(tempLaunchInfo);
                myCommandControl.UpdateCommandState(CommandControl.Commands.ExportToAceit);
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());

                DisplayMessage(String.Format(myStringMapper.GetValue("Err_0016"), _ExternalProductFileName, e.ToString()));
            }
            finally
            {
                // Restored on every path, so the picked .acem path does not stay in the field.
                _ExternalProductFileName = tempFileStr;
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
        }

        public ICommand CmdExportDataToExcel { get; private set; }

        /// <summary>
        /// Asks for a spreadsheet path and passes it to the view through
        /// ExportResultDataToExcelEvent; the handler does the export. The earlier value of
        /// _ExternalProductFileName is restored in finally.
        /// </summary>
        public void ExportDataToExcel()
        {
            string tempFileStr = _ExternalProductFileName;
            
            try
            {
                // Defaults to the map's bare name, or the string-mapped generic name when no map
                // is open.
                String tempFileName = string.IsNullOrEmpty(_TPMapName) ? myStringMapper.GetValue("File_Default_TPGen_Name") : _TPMapName;

                tempFileName = Path.GetFileNameWithoutExtension(tempFileName);

                ExternalProduct ep = new ExternalProduct();

                ep.DefaultName = tempFileName;
                ep.ExePath = "Excel.exe";
                ep.Extension = "xlsx";
                ep.Name = "Excel";

                _ExternalProductFileName = string.Empty;

                if (SaveExternalProductFileNameEvent != null)
                {
                    SaveExternalProductFileNameEvent(this, new MainWindowViewModel_SaveExternalProductFileNameEventArgs(ep));
                }

                // Exit if user cancels.
                if (_ExternalProductFileName == String.Empty)
                {
                    // Restored here too, although finally does it again on the way out.
                    _ExternalProductFileName = tempFileStr;
                    return;
                }

                if (ExportResultDataToExcelEvent != null)
                {
                    // This event carries only the path; the view pulls the data itself.
                    ExportResultDataToExcelEvent(this, new MainwindowViewModel_ExportResultDataToExcel(_ExternalProductFileName));
                }
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(String.Format(myStringMapper.GetValue("Err_0016"), _ExternalProductFileName, e.ToString()));
            }
            finally
            {
                _ExternalProductFileName = tempFileStr;
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
        }

        public ICommand CmdExportMappingToExcel { get; private set; }

        /// <summary>
        /// Same flow as ExportDataToExcel, but raises ExportMappingDataToExcelEvent. No permission
        /// check runs first.
        /// </summary>
        public void ExportMappingToExcel()
        {
            string tempFileStr = _ExternalProductFileName;

            try
            {
                String tempFileName = string.IsNullOrEmpty(_TPMapName) ? myStringMapper.GetValue("File_Default_TPGen_Name") : _TPMapName;

                tempFileName = Path.GetFileNameWithoutExtension(tempFileName);

                ExternalProduct ep = new ExternalProduct();

                ep.DefaultName = tempFileName;
                ep.ExePath = "Excel.exe";
                ep.Extension = "xlsx";
                ep.Name = "Excel";

                _ExternalProductFileName = string.Empty;

                if (SaveExternalProductFileNameEvent != null)
                {
                    SaveExternalProductFileNameEvent(this, new MainWindowViewModel_SaveExternalProductFileNameEventArgs(ep));
                }

                // Exit if user cancels.
                if (_ExternalProductFileName == String.Empty)
                {
                    _ExternalProductFileName = tempFileStr;
                    return;
                }

                if (ExportMappingDataToExcelEvent != null)
                {
                    // The view handler exports the mapping data to the chosen path.
                    ExportMappingDataToExcelEvent(this, new MainwindowViewModel_ExportMappingDataToExcel(_ExternalProductFileName));
                }
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(String.Format(myStringMapper.GetValue("Err_0016"), _ExternalProductFileName, e.ToString()));
            }
            finally
            {
                _ExternalProductFileName = tempFileStr;
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
        }

        public ICommand CmdExportWBSToExcel { get; private set; }

        /// <summary>
        /// Same flow as ExportDataToExcel, but raises ExportWBSDataToExcelEvent. No permission
        /// check runs first.
        /// </summary>
        public void ExportWBSToExcel()
        {
            string tempFileStr = _ExternalProductFileName;

            try
            {
                String tempFileName = string.IsNullOrEmpty(_TPMapName) ? myStringMapper.GetValue("File_Default_TPGen_Name") : _TPMapName;

                tempFileName = Path.GetFileNameWithoutExtension(tempFileName);

                ExternalProduct ep = new ExternalProduct();

                ep.DefaultName = tempFileName;
                ep.ExePath = "Excel.exe";
                ep.Extension = "xlsx";
                ep.Name = "Excel";

                _ExternalProductFileName = string.Empty;

                if (SaveExternalProductFileNameEvent != null)
                {
                    SaveExternalProductFileNameEvent(this, new MainWindowViewModel_SaveExternalProductFileNameEventArgs(ep));
                }

                // Exit if user cancels.
                if (_ExternalProductFileName == String.Empty)
                {
                    _ExternalProductFileName = tempFileStr;
                    return;
                }

                if (ExportWBSDataToExcelEvent != null)
                {
                    // The view handler exports the WBS data to the chosen path.
                    ExportWBSDataToExcelEvent(this, new MainwindowViewModel_ExportWBSDataToExcel(_ExternalProductFileName));
                }
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(String.Format(myStringMapper.GetValue("Err_0016"), _ExternalProductFileName, e.ToString()));
            }
            finally
            {
                _ExternalProductFileName = tempFileStr;
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
        }

#endregion

#region Launch about box
        public ICommand CmdLaunchAboutBox { get; private set; }

        /// <summary>
        /// Sends a fixed text through DisplayMessageEvent and does nothing else.
        /// </summary>
        public void LaunchAboutBoxHandler()
        {
            if (DisplayMessageEvent != null)
            {
                string message = "LaunchAboutBoxHandler called!!!!";
                DisplayMessageEvent(this, new MainWindowViewModel_DisplayMsgEventArgs(message));
            }
        }
#endregion
#region Export gen acts
        public ICommand CmdExportGenActs { get; private set; }
        /// <summary>
        /// Saves the generic activities through the SaveGenActs message to a path chosen in the
        /// save dialog. An error clears all windows, and finally restores the earlier
        /// external-product path.
        /// </summary>
        public void ExportGenActs()
        {
            string tempFileStr = _ExternalProductFileName;

            try
            {
                if (!myCommandControl.CanRunCommand(CommandControl.Commands.ExportTPGen))
                {
                    return;
                }

                ExternalProduct ap = new ExternalProduct();
                // Defaults to the map's bare name, or the string-mapped generic name when no map
                // is open.
                String tempFileName = string.IsNullOrEmpty(_TPMapName) ? myStringMapper.GetValue("File_Default_TPGen_Name") : _TPMapName;

                tempFileName = Path.GetFileNameWithoutExtension(tempFileName);

                ap.DefaultName = tempFileName;
                ap.ExePath = "TrueMapper.exe";
                ap.Extension = myStringMapper.GetValue("File_Default_TPGen_Extension");
                ap.Name = myStringMapper.GetValue("File_Default_TPGen_AppName");

                _ExternalProductFileName = string.Empty;

                if (SaveExternalProductFileNameEvent != null)
                {
                    SaveExternalProductFileNameEvent(this, new MainWindowViewModel_SaveExternalProductFileNameEventArgs(ap));
                }

                // Exit if user cancels.
                if (_ExternalProductFileName == String.Empty)
                {
                    _ExternalProductFileName = tempFileStr;
                    return;
                }
                myMsg.NotifyColleagues("WaitCursor");
                // The message writes the mapping XML in its second form and resets the save
                // answer.
                myMsg.NotifyColleagues("SaveGenActs", _ExternalProductFileName);

                myCommandControl.UpdateCommandState(CommandControl.Commands.ExportTPGen);
            }
            catch (Exception e)
            {
                // Clears tabs and trees on failure, like the map save-as error path.
                ClearAllWindows();
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(myStringMapper.GetValue("Err_0017") + " " + e.ToString());
            }
            finally
            {
                _ExternalProductFileName = tempFileStr;
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
        }
#endregion
#region Exit app
        public ICommand CmdExit { get; private set; }
        /// <summary>
        /// Calls the View to exit the app.
        /// </summary>
        public void ExitApp()
        {
            // The view decides how to exit; this class does not check for unsaved data here.
            if (ExitAppEvent != null)
            {
                ExitAppEvent(this, new EventArgs());
            }
        }
#endregion

#region Show/Hide Zero Acts
        
        public ICommand CmdShowHideZeroActs { get; private set; }
        /// <summary>
        /// Calls the View to toggle the state of zero cost activities
        /// </summary>
        public void ShowHideZeroActs()
        {
            // The view performs the toggle; this only brackets it with the wait and arrow cursors.
            myMsg.NotifyColleagues("WaitCursor");
            if (ToggleShowHideZeroActEvent != null)
            {
                // The "x" payload is not read anywhere in this class.
                ToggleShowHideZeroActEvent(this, new MainWindowViewModel_ToggleShowHideZeroActs("x"));
            }
            myMsg.NotifyColleagues("ArrowCursor");
        }
#endregion

#region Export to QDV
        
        public ICommand CmdExportQDV { get; private set; }
        public void ExportQDV()
        {
            // Calls tpProj directly, with no permission check; exceptions reach the command's
            // caller.
            tpProj.SaveToExternalProduct();
        }
#endregion

#region Export BelroTix
        
        public ICommand CmdExportBelroTix { get; private set; }
        /// <summary>
        /// Displays export belrotix Save dialog and saves the BelroTix File.
        /// </summary>
        public void ExportBelroTix()
        {
            try
            {
                // Export is gated on the ImportWbsFromBelroTix command state.
                if (!myCommandControl.CanRunCommand(CommandControl.Commands.ImportWbsFromBelroTix))
                {
                    return;
                }

                // The BelroTix dialog returns its path through _TPMapName. The result is taken
                // into tempMapName, and the real map name is restored whether or not the user
                // cancelled.
                string tempFileStr = _TPMapName;

                //Raise the 'SaveFileDial' event using the View Model.
                if (ExportBelroTixDataEvent != null)
                {
                    // The suggested file name is fixed; the chosen path comes back through the
                    // map-name field.
                    ExportBelroTixDataEvent(this, new MainWindowViewModel_ExportBelroTixDataEventArgs("BelroTixData.csv"));
                }

                string tempMapName = _TPMapName;
                //Restore back map name whether we cancel or not.
                _TPMapName = tempFileStr;

                // The path taken before the restore decides whether anything is exported.
                if (string.IsNullOrEmpty(tempMapName))
                {
                    return;
                }

                myMsg.NotifyColleagues("WaitCursor");

                // tempMapName here holds the export path, not a map.
                tpProj.ExportBelroTix(tempMapName);
                               
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(myStringMapper.GetValue("Err_0013") + " " + e.ToString());
                myMsg.NotifyColleagues("ClearWBSNoReload");
            }
            finally
            {
                myMsg.NotifyColleagues("ArrowCursor"); 
                UpdateMenus();
            }
        }

#endregion

#region Export BOEMax
        
        public ICommand CmdExportDataToBOEMax { get; private set; }
        /// <summary>
        /// Export to BOEMax
        /// </summary>
        public void ExportDataToBOEMax()
        {
            // Exports through tpProj.ExportBOEMax after the permission check, with no file dialog.
            // Errors share the Err_0013 text with the other WBS exchange commands.
            try
            {
                if (!myCommandControl.CanRunCommand(CommandControl.Commands.ExportToBOEMax))
                {
                    return;
                }

                myMsg.NotifyColleagues("WaitCursor");

                // tpProj handles the whole export with no path passed from here.
                tpProj.ExportBOEMax();

            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(myStringMapper.GetValue("Err_0013") + " " + e.ToString());
                myMsg.NotifyColleagues("ClearWBSNoReload");
            }
            finally
            {
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
        }
#endregion
#region Create Pattern 
        
        public ICommand CmdCreatePattern { get; private set; }
        /// <summary>
        /// Called by View, sent up here to then be sent to Codebehind, this is another
        /// exception to the MVVM pattern.
        /// </summary>
        public void CreatePattern()
        {
            // Only raises the event for the view. An exception from a handler is logged and shown.
            try
            {
                if (LaunchCreatePatternEvent != null)
                {
                    LaunchCreatePatternEvent(this, new EventArgs());
                }
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(e.ToString());
            }
        }
#endregion
#region Apply Pattern 
        
        public ICommand CmdApplyPattern { get; private set; }
        /// <summary>
        /// Called by View, sent up here to then be sent to Codebehind, this is another
        /// exception to the MVVM pattern.
        /// </summary>
        public void ApplyPattern()
        {
            try
            {
                // The launch event is raised only when tpProj already holds a pattern.
                if (LaunchApplyPatternEvent != null && tpProj.PatternExists())
                {
                    LaunchApplyPatternEvent(this, new EventArgs());
                }
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(e.ToString());
            }
        }
#endregion
#region Apply Pattern New

        public ICommand CmdApplyPatternNew { get; private set; }
        /// <summary>
        /// Called by View, sent up here to then be sent to Codebehind, this is another
        /// exception to the MVVM pattern.
        /// </summary>
        public void ApplyPatternNew()
        {
            try
            {
                if (LaunchApplyPatternNewEvent != null)
                {
                    // Raised without checking for a pattern; the new apply flow checks its own
                    // selections in ApplyPatternNewClicked.
                    LaunchApplyPatternNewEvent(this, new EventArgs());
                }
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(e.ToString());
            }
        }
#endregion
#region Mapping Worksheet
        
        public ICommand CmdMappingWorksheet { get; private set; }
        /// <summary>
        /// Called by View, sent up here to then be sent to Codebehind, this is another
        /// exception to the MVVM pattern.
        /// </summary>
        public void MappingWorksheet()
        {
            try
            {
                if (LaunchMappingWorksheetEvent != null)
                {
                    // Only asks the view to open the mapping worksheet.
                    LaunchMappingWorksheetEvent(this, new EventArgs());
                }
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(e.ToString());
            }
        }
#endregion
#region EditMapping
        
        public ICommand CmdEditMapping { get; private set; }
        /// <summary>
        /// Called by View, sent up here to then be sent to Codebehind, this is another
        /// exception to the MVVM pattern.
        /// </summary>
        public void EditMapping()
        {
            try
            {
                if (LaunchEditMappingEvent != null)
                {
                    // Only asks the view to open the mapping editor.
                    LaunchEditMappingEvent(this, new EventArgs());
                }
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(e.ToString());
            }
        }
#endregion

#region Import wbs from BOEMax

        public ICommand CmdBOEMaxWbs { get; private set; }
        /// <summary>
        /// Launches and connects to BOEMax and retrieves a WBS. Fills the WbsTree and WbsList
        /// Then creates the PBS-WBS mapping matrix.
        /// </summary>
        public void ImportBOEMaxWbs()
        {
            // Pulls a WBS through tpProj.GetWBSfromBOEMax, rebuilds the WBS tree and both PBS
            // context menus, reloads the grid and marks the project dirty. On error only the WBS
            // tree is emptied.
            try
            {
                if (!myCommandControl.CanRunCommand(CommandControl.Commands.ImportWbsFromBOEMax))
                {
                    return;
                }

                myMsg.NotifyColleagues("WaitCursor");

                // No file dialog on this path; tpProj fetches the WBS itself.
                tpProj.GetWBSfromBOEMax();
                wbsVM.FillTree(tpProj.WbsTree);
                tpSFvm.ResetContextMenu();
                tpSFForCOvm.ResetContextMenu();
                ReloadGrid();
                tpProj.MakeProjectDirty();
                myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsFromBOEMax);
            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(myStringMapper.GetValue("Err_0013") + " " + e.ToString());
                myMsg.NotifyColleagues("ClearWBSNoReload");
            }
            finally
            {
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
        }
#endregion
#region Suspend Grid Update Methods
        public ICommand CmdSuspendGridUpdate { get; private set; }
        /// <summary>
        /// Calls the View to toggle the state of Suspend Grid Update
        /// </summary>
        public void SuspendGridUpdate()
        {
            // The view performs the toggle; this only brackets it with cursor messages.
            myMsg.NotifyColleagues("WaitCursor");
            if (SuspendGridUpdateEvent != null)
            {
                // The "x" payload is not read anywhere in this class.
                SuspendGridUpdateEvent(this, new MainWindowViewModel_SuspendGridUpdate("x"));
            }
            myMsg.NotifyColleagues("ArrowCursor");
        }

#endregion

#region Options

        public ICommand CmdOptionsLogOnOff { get; private set; }

        /// <summary>
        /// Bound flag for the log menu item; SetOptionsLogOnOff sets it together with
        /// log.LogEnabled.
        /// </summary>
        public bool LogOnOffFlag {
            get
            {
                return _OptionsLogOnOffFlag;
            }
            set
            {
                // Notifies only on a real change.
                if(_OptionsLogOnOffFlag != value)
                {
                    _OptionsLogOnOffFlag = value;
                    RaisePropertyChanged(@"LogOnOffFlag");
                }
           }         
        }

        /// <summary>
        /// Calls the View to toggle the state of Log On/Off
        /// </summary>
        public void OptionsLogOnOff()
        {
            // The view performs the toggle; this only raises the event.
            if (ToggleOptionsLogOnOffEvent != null)
            {
                ToggleOptionsLogOnOffEvent(this, new MainWindowViewModel_ToggleOptionsLogOnOffEvent("x"));
            }

        }
#endregion
#endregion
#endregion
#region Pattern Methods
// This is called by the code behind the window.  When loading the window this would be where one might
// query the model to supply a list of pattern names (there could be a UI to delete any pattern in this list).
// when the user selects a given pattern and gets it "ready" to be applied to a PBS element, this 
// all the business logic to get this done.
        public void PatternClear()
        {
            // Removes tpProj's current pattern.
            tpProj.ClearPattern();
        }
        /// <summary>
        /// Splits "wbsId~!~pbsId" into two GUIDs and applies the current pattern at that WBS
        /// element for that PBS item. A message containing the pattern-unsupported text is shown on
        /// its own; anything else is shown with its full ToString. Example: "x~!~y" fails in the
        /// Guid constructor and is shown in full.
        /// </summary>
        public void PatternApply(String WbsIdAndSourceId)
        {
            try
            {
                // SORT OUT WBS ID FROM SOURCE ID (COID, ACTID, RESID).
                string[] stringbuf = Regex.Split(WbsIdAndSourceId, "~!~");
                // Exactly two parts are needed; a string with the separator twice gives three
                // parts and is rejected.
                if (stringbuf.Length != 2)
                {
                    throw new Exception(myStringMapper.GetValue("Err_0018"));
                }

                // new Guid(string) throws FormatException for text that is not a GUID; the catch
                // below shows it.
                Guid WbsId = new Guid(stringbuf[0]);
                Guid pbsItemId = new Guid(stringbuf[1]);

                // tpProj applies the pattern held by tpProj.SetPattern, so a pattern must be set
                // before this call.
                tpProj.ApplyPattern(WbsId, pbsItemId);
            }
            catch (Exception e)
            {
                // The match is on Message, so only the plain text is shown for this known case.
                if (e.Message.Contains("WBS element selected does not support pattern"))
                {
                    DisplayMessage(e.Message);
                }
                else
                {
                    DisplayMessage(e.ToString());
                }
            }
        }

        public void ShowCurrentPattern()
        {
            tpProj.ShowPattern("Current Pattern");
        }
        /// <summary>
        /// PatternName is blanked, the dialog handler is expected to fill it, and
        /// tpProj.SavePattern then gets whatever it holds. Without a handler nothing is saved.
        /// </summary>
        public void SavePattern()
        {
            PatternName = String.Empty;

            if (LaunchSavePatternDlgEvent != null)
            {
                LaunchSavePatternDlgEvent(this, new MapperViewModel_LaunchSavePatternDlgEventArgs(String.Empty));

                tpProj.SavePattern(PatternName);
            }
        }

        /// <summary>
        /// Handles a drop from the generic tree onto a pattern WBS. It needs MakeAssignment
        /// permission, parses the id pair, resets latestPercent and shows the plain percentage
        /// dialog, then records the drop unless cancelled. Unlike PatternApply it has no catch, so
        /// a malformed id pair throws to the caller.
        /// </summary>
        public void PatternPBSElementDropped(String WbsIdAndSourceId)
        {
            //Check state
            if (!myCommandControl.CanRunCommand(CommandControl.Commands.MakeAssignment))
            {
                return;
            }

            // SORT OUT WBS ID FROM SOURCE ID (COID, ACTID, RESID).
            string[] stringbuf = Regex.Split(WbsIdAndSourceId, "~!~");
            // Same two-part rule as PatternApply: the WBS id first, then the source id.
            if (stringbuf.Length != 2)
            {
                throw new Exception(myStringMapper.GetValue("Err_0018"));
            }

            // The WBS part stays a string; PatternActivityDropped parses it for each record call.
            string WbsUniqueId = stringbuf[0];
            Guid PatternActUniqueId = new Guid(stringbuf[1]);

            IsBusy = true;
            // Zeroed before the dialog, so a dialog that does not set it records 0.
            latestPercent = 0;

            if (LaunchPercentDlgEvent != null)
            {
                log.AddMessage(string.Format("called MapperViewModel:PatternPBSElementDropped, firing , instance id: {0}", InstanceID));
                LaunchPercentDlgEvent(this, new MapperViewModel_LaunchPercentDlgEventArgs(string.Empty));
            }

            // The cancel flag is written by the dialog handler during the event above.
            if (UserCancledPercentAssignment)
            {
                IsBusy = false;
                return;
            }

            // The pattern-specific recorder resolves the generic element to names before
            // recording.
            PatternActivityDropped(WbsUniqueId, PatternActUniqueId);
            IsBusy = false;

        }
        #endregion
#region Drag/Drop Methods
        /// <summary>
        /// Callled by Mouse UP event on the PBS tree and performs drag and drop
        /// </summary>
        /// <param name="WbsIdAndSourceId"></param>
        public void ActivityDroppedMethod(String WbsIdAndSourceId)
        {
            //Check state
            if (!myCommandControl.CanRunCommand(CommandControl.Commands.MakeAssignment))
            {
                return;
            }

            // The drop runs in stages: parse "wbsId~!~sourceId", show the dialog for the current
            // tab, stop if cancelled, record every selected element of the active tree, rebuild
            // both PBS trees keeping expanded nodes, reselect the dropped element and reapply all
            // highlighting. Parse errors and missing elements throw to the caller.
            LogMessage(string.Format("ActivityDroppedMethod called with WbsId and SourceId: {0}", WbsIdAndSourceId),"Verbose");

            // SORT OUT WBS ID FROM SOURCE ID (COID, ACTID, RESID).
            string[] stringbuf = Regex.Split(WbsIdAndSourceId, "~!~");
            if (stringbuf.Length != 2)
            {
                // The id pair must split into exactly two parts, like PatternApply.
                throw new Exception(myStringMapper.GetValue("Err_0018"));
            }

            String WbsId = stringbuf[0];
            Guid sourceId = new Guid(stringbuf[1]);

            IsBusy = true;
            // Zeroed before any dialog, so a dialog that does not set it records 0.
            latestPercent = 0;

            //Do not show percent screen if we are certain the source is a generic CO, then use everything (0).
            //Need to consider global tab
            if (curSelectedTab == "Tab_PBS")
            {
                // On the PBS tab the source decides the dialog. An activity gets the detailed
                // labor/non-labor dialog fed with its context-menu table; a resource gets the
                // resource dialog.
                if (LaunchDetailedPercentDlgEvent != null)
                {
                    log.AddMessage(string.Format("called MapperViewModel:ActivityDropped, firing , instance id: {0}", InstanceID));
                    TPActivityViewModel activityVM = tpSFvm.GetTreeViewById(sourceId) as TPActivityViewModel;

                    DataTable detailTable = null;

                    if (activityVM != null)
                    {
                        // The activity's context-menu table is passed to the dialog as its detail
                        // data.
                        detailTable = activityVM.CMenuDataTable;
                        LaunchDetailedPercentDlgEvent(this, new MapperViewModel_LaunchDetailedPercentDlgEventArgs(detailTable));
                    }
                    else
                    {
                        // When the source is not an activity, it is looked up again as a resource;
                        // if it is neither, no dialog appears and the last answers stay in place.
                        TPResourceViewModel resVM = tpSFvm.GetTreeViewById(sourceId) as TPResourceViewModel;

                        if (resVM != null)
                        {
                            detailTable = resVM.CMenuDataTable;

                            // Launch the resource percentage dialog.
                            if (LaunchDetailedResPercentDlgEvent != null)          
                            {
                                LaunchDetailedResPercentDlgEvent(this, new MapperViewModel_LaunchDetailedResPercentDlgEventArgs(detailTable));
                                latestNonLaborPercent = latestLaborPercent; // yes its right. get nonlabor when labor flag set. set to one for res
                                latestPercent = latestLaborPercent; // yes its right. get nonlabor when labor flag set. set to one for res
                            }
                        }
                    }
                }
            }
            else if (LaunchPercentDlgEvent != null)
            {
                log.AddMessage(string.Format("called MapperViewModel:ActivityDropped, firing , instance id: {0}", InstanceID));
                // Tabs other than Tab_PBS show the plain percentage dialog, which fills
                // latestPercent.
                LaunchPercentDlgEvent(this, new MapperViewModel_LaunchPercentDlgEventArgs(string.Empty));
            }

            if (UserCancledPercentAssignment)
            {
                // A cancel ends the drop before anything is recorded or rebuilt.
                IsBusy = false;
                return;
            }

            log.AddMessage("ActivityDroppedMethod: percent provided by user");

            // These remember which tree the drop came from and which element to reselect;
            // coIdToReturn ends up as the last element processed.
            Guid coIdToReturn = Guid.Empty;
            bool isCOTreeDrag = false;
            bool isPBSActTreeDrag = false;
            bool isPBSResTreeDrag = false;

            if (curSelectedTab == "Tab_Global")
            {
                // On the global tab sourceId is a generic tree id, and GlobalActivityDropped
                // resolves the names from gcoVM.
                GlobalActivityDropped(WbsId, sourceId);
            }
            else if (curSelectedTab == "Tab_CO")
            {
                log.AddMessage("ActivityDroppedMethod: CO Tab used");
                
                // The CO tree must have a selected cost object, or Err_0019 is thrown. That cost
                // object is dropped only when there is no multi-selection.
                TPCostObjectViewModel es = tpSFForCOvm.GetSelectedTreeViewModel() as TPCostObjectViewModel;

                if (es == null)
                {
                    throw new Exception(myStringMapper.GetValue("Err_0019"));
                }

                // Get them here for forcing selecting in subtree.
                coIdToReturn = sourceId;
                isCOTreeDrag = true;

                log.AddMessage(string.Format("ActivityDroppedMethod: Processing selected CO elements for drop. Elemenet count: {0}",currentCOTreeElements.Count()));
                // Cleared once per drop and set true after each cost object, so only the first one
                // can trigger the include-children dialog. Later parents reuse whatever UserYes
                // holds.
                AskedAboutKids = false;
                // A multi-selection built by COTreeMouseUp takes priority over the tree's single
                // selection.
                if (selectedCOTreeElements.Count() > 0)
                {
                    int totalSelected =  selectedCOTreeElements.Count();
                    int i = 1;

                    foreach (TPCostObjectViewModel item in selectedCOTreeElements)
                    {
                        log.AddMessage(string.Format("ActivityDroppedMethod: Multiple selected: {0}/{1} - {2} - {3}", i, totalSelected, item.Name, item.UniqueId.ToString()), "Verbose");
                        // Each cost object is recorded separately, with the same percent and
                        // children answer.
                        CostObjectDropped(item, WbsId);
                        AskedAboutKids = true;
                        i++;
                    }
                }
                else
                {
                    log.AddMessage(string.Format("ActivityDroppedMethod: Single CO selected: {0} - {1}", es.Name, es.UniqueId.ToString()), "Verbose");
                    CostObjectDropped(es, WbsId);
                }
             }
             else
             {
                 // Any other tab takes the PBS multi-selection if there is one, else the single
                 // element under sourceId. Each element must be an activity or a resource;
                 // otherwise the drop stops with an exception, and elements already processed stay
                 // recorded.
                 List<TreeViewItemViewModel> itemsToDrop = new List<TreeViewItemViewModel>();

                 if (selectedPbsTreeElements.Count() > 0)
                 {
                     itemsToDrop.AddRange(selectedPbsTreeElements);
                 }
                 else
                 {
                     // With no multi-selection, the element is looked up by the dropped id; a
                     // missing id leaves the list empty and nothing is recorded.
                     TreeViewItemViewModel treeElement = tpSFvm.GetTreeViewById(sourceId);

                     if (treeElement != null)
                     {
                         itemsToDrop.Add(treeElement);
                     }
                 }

                int totalSelected = itemsToDrop.Count();
                int i = 1;

                foreach (TreeViewItemViewModel element in itemsToDrop)
                {
                    // sourceId is overwritten per element, so coIdToReturn follows the last one.
                    sourceId = element.UniqueId;

                    TPActivityViewModel aVM;

                    aVM = tpSFvm.GetTreeViewById(sourceId) as TPActivityViewModel;
                    if (aVM == null)
                    {
                        TPResourceViewModel rVM;

                        rVM = tpSFvm.GetTreeViewById(sourceId) as TPResourceViewModel;
                        if (rVM == null)
                        {
                            throw new Exception("Invalid Id in PbsTree on drop");
                        }
                        else
                        {
                            // Get them here for forcing selecting in subtree.
                            coIdToReturn = sourceId;
                            isPBSResTreeDrag = true;
                            log.AddMessage(string.Format("ActivityDroppedMethod, Resource(s): Multiple selected: {0}/{1} - {2} - {3}", i, totalSelected, rVM.Name, rVM.UniqueId.ToString()), "Verbose");
                            // Records the resource with the labor, non-labor and hours values,
                            // then refreshes menus and grid for this element.
                            InstanceOfResourceDropped(rVM, WbsId);
                            i++;
                        }
                    }
                    else
                    {
                        // Get them here for forcing selecting in subtree.
                        coIdToReturn = sourceId;
                        isPBSActTreeDrag = true;
                        log.AddMessage(string.Format("ActivityDroppedMethod, Activities: Multiple selected: {0}/{1} - {2} - {3}", i, totalSelected, aVM.Name, aVM.UniqueId.ToString()), "Verbose");
                        // Records the activity with the same values from the detailed dialog.
                        InstanceOfActivityDropped(aVM, WbsId);
                        i++;
                    }
                }
            }
            // Done here!
            SortedDictionary<Guid, List<bool>> openElementsMap = new SortedDictionary<Guid, List<bool>>();
            // Expanded nodes are captured before FillTree replaces them and reopened afterwards,
            // so the user's open branches survive the rebuild; the CO tree gets the same
            // treatment.
            tpSFvm.ExpandedMap(ref openElementsMap);

            tpSFvm.FillTree(tpProj.GetPbsTreeBase());
            tpSFvm.ExpandTree(openElementsMap);
            // Context menus are refreshed after the rebuild so their assignment markers reflect
            // the recorded drops.
            tpSFvm.ResetContextMenu();

            SortedDictionary<Guid, List<bool>> openElementsMapForCO = new SortedDictionary<Guid, List<bool>>();
            tpSFForCOvm.ExpandedMap(ref openElementsMapForCO);

            // The CO tree is rebuilt from the same PBS data as the main tree.
            tpSFForCOvm.FillTree(tpProj.GetPbsTreeBase());
            tpSFForCOvm.ExpandTree(openElementsMapForCO);
            tpSFForCOvm.ResetContextMenu();

            
            if (isCOTreeDrag)
            {
                // Assumes the element still exists in the rebuilt CO tree under the same id.
                tpSFForCOvm.GetTreeViewById(coIdToReturn).IsSelected = true;
            }
            else if (isPBSActTreeDrag)
            {
                // Reselects the last dropped activity in the main PBS tree.
                tpSFvm.GetTreeViewById(coIdToReturn).IsSelected = true;
            }
            else if (isPBSResTreeDrag)
            {
                // Reselects the last dropped resource in the main PBS tree.
                tpSFvm.GetTreeViewById(coIdToReturn).IsSelected = true;
            }

            //Reselect the item that's on the tree - no matter if we highlighted it or not during the drag.
            SetPbsHighlighting (selectedPbsTreeElements);
            // Highlighting is reapplied after the rebuild because FillTree created new nodes.
            SetCOHighlighting (selectedCOTreeElements);
            SetGcoHighlighting(selectedGcoTreeElements);
            
            log.AddMessage("ActivityDroppedMethod - complete");
            // Cleared only on the normal path; an exception above leaves IsBusy true.
            IsBusy = false;
        }
        /// <summary>
        /// Records one activity drop with the values from the detailed dialog. WbsId must be a GUID
        /// string, or the Guid constructor throws. Menus and grid refresh after each element, not
        /// once per drop.
        /// </summary>
        private void InstanceOfActivityDropped(TPActivityViewModel aVM, String WbsId) 
        {
            Guid tempGuid = aVM.Id;
            // The WBS id is parsed per element from the text taken from the drop string.
            Guid tempId = new Guid(WbsId);
           
            tpProj.RecordDrop(tempGuid, tempId, latestLaborPercent,latestNonLaborPercent,
                            latestLaborHoursSpecified, latestLaborHours);

            tpSFvm.ResetContextMenu();
            tpSFForCOvm.ResetContextMenu();
            RefreshGrid();
        }
        /// <summary>
        /// Resource version of InstanceOfActivityDropped, recorded through RecordResourceDrop with
        /// the same values.
        /// </summary>
        private void InstanceOfResourceDropped(TPResourceViewModel rVM, String WbsId)
        {
            Guid tempGuid = rVM.Id;
            Guid tempId = new Guid(WbsId);

            tpProj.RecordResourceDrop(tempGuid, tempId, latestLaborPercent, latestNonLaborPercent,
                            latestLaborHoursSpecified, latestLaborHours);

            tpSFvm.ResetContextMenu();
            tpSFForCOvm.ResetContextMenu();
            RefreshGrid();
        }
        /// <summary>
        /// A parent cost object triggers the include-children dialog only while AskedAboutKids is
        /// false. A leaf forces UserYes to false, so children are never included for it. The drop
        /// is recorded with latestPercent.
        /// </summary>
        private void CostObjectDropped(TPCostObjectViewModel cVM, String WbsId)
        {
            if (tpProj.COIsParent(cVM.CostObjectId))
            {
                if (!AskedAboutKids)
                {
                    if (IncludeChildrenDlgEvent != null)
                    {
                        // The dialog handler sets UserYes during the event, before the record call
                        // below reads it.
                        IncludeChildrenDlgEvent(this, new MapperViewModel_IncludeChildrenDlgEventArgs());
                    }
                    // Set even without a handler, so the dialog is not retried for the rest of
                    // this drop.
                    AskedAboutKids = true;
                }
            }
            else
            {
                UserYes = false;
            }

            // The fourth argument says whether the cost object's children are included.
            tpProj.RecordCostObjectDropped(cVM.CostObjectId, new Guid(WbsId), latestPercent, UserYes);
            RefreshGrid();
        }    
        /// <summary>
        /// Resolves the dropped generic element to names, because pattern records name the cost
        /// object, activity and resource. A cost object drop records one entry per child and
        /// requires every child to be an activity under it; an activity records itself under its
        /// parent; a resource records itself with its activity and cost object. A broken parent
        /// chain throws a mapped error.
        /// </summary>
        private void PatternActivityDropped(String WbsId, Guid patternActId)
        {
            // The id is looked up up to three times, once per element type, until one cast
            // succeeds.
            GcoCostObjectViewModel gVM = gcoVM.GetGcoTreeviewById(patternActId) as GcoCostObjectViewModel;

            if (gVM != null)
            {
                // Dropped CO
                foreach (GcoTreeViewItemViewModel item in gVM.Children)
                {
                    GcoActivityViewModel aVM = item as GcoActivityViewModel;

                    if (aVM == null)
                    {
                        // Any child that is not an activity stops the drop; children recorded
                        // before it stay recorded.
                        throw new Exception(myStringMapper.GetValue("Err_0020"));
                    }
                    if (!(aVM.GetParent() is GcoCostObjectViewModel))
                    {
                        throw new Exception(myStringMapper.GetValue("Err_0021"));
                    }

                    String co = gVM.Name;
                    String act = aVM.Name;

                    // One record per child activity, all with the same percent and WBS target.
                    tpProj.RecordPatternActivityDrop(co, act, new Guid(WbsId), latestPercent);
                }
            }
            else
            {  // Dropped activity or resource
                // Not a cost object: tried next as an activity.
                GcoActivityViewModel activityVM = gcoVM.GetGcoTreeviewById(patternActId) as GcoActivityViewModel;

                if (activityVM != null)
                {
                    GcoCostObjectViewModel co = activityVM.GetParent() as GcoCostObjectViewModel;
                    if (co == null)
                    {
                        throw new Exception(myStringMapper.GetValue("Err_0024"));
                    }
           
                    String coName = co.Name;
                    String actName = activityVM.Name;

                    tpProj.RecordPatternActivityDrop(coName, actName, new Guid(WbsId), latestPercent);
                }
                else
                { // Not an activity - a resource
                    // Neither cost object nor activity: it must be a resource, or Err_0022 is
                    // thrown.
                    GcoResourceViewModel resourceVM = gcoVM.GetGcoTreeviewById(patternActId) as GcoResourceViewModel;

                    if (resourceVM == null)
                    {
                        throw new Exception(myStringMapper.GetValue("Err_0022"));
                    }

                    GcoActivityViewModel actVM = resourceVM.GetParent() as GcoActivityViewModel;

                    if (actVM == null)
                    {
                        throw new Exception(myStringMapper.GetValue("Err_0023"));
                    }

                    GcoCostObjectViewModel cosVM = actVM.GetParent() as GcoCostObjectViewModel;
                    if (cosVM == null)
                    {
                        throw new Exception(myStringMapper.GetValue("Err_0024"));
                    }

                    String coName = cosVM.Name;
                    String actName = actVM.Name;

                    // Resource drops carry all three names so the pattern can find the resource
                    // under its activity and cost object.
                    tpProj.RecordPatternResourceDrop(coName, actName, resourceVM.Name, new Guid(WbsId), latestPercent); 
                }
            }
        }
        /// <summary>
        /// Same resolution as PatternActivityDropped but recording global drops. An activity or
        /// resource drop takes the whole generic multi-selection when one exists; each element is
        /// resolved by its own type.
        /// </summary>
        private void GlobalActivityDropped(String WbsId, Guid globalActId)
        {
            // A dropped cost object ignores the multi-selection and records all of its child
            // activities.
            GcoCostObjectViewModel gVM = gcoVM.GetGcoTreeviewById(globalActId) as GcoCostObjectViewModel;
            
            if (gVM != null)
            {
                // Dropped CO
               foreach (GcoTreeViewItemViewModel item in gVM.Children)
                {
                    GcoActivityViewModel aVM = item as GcoActivityViewModel;

                    if (aVM == null)
                    {
                        throw new Exception(myStringMapper.GetValue("Err_0020"));
                    }
                    if (!(aVM.GetParent() is GcoCostObjectViewModel))
                    {
                        throw new Exception(myStringMapper.GetValue("Err_0021"));
                    }

                    String co = gVM.Name;
                    String act = aVM.Name;

                    tpProj.RecordGlobalActivityDrop(co, act, new Guid(WbsId), latestPercent);
                }
            }
            else
            {  // Dropped activity or resource - could be multiple act/res selected.
                List<GcoTreeViewItemViewModel> itemsToDrop = new List<GcoTreeViewItemViewModel>();

                // The multi-selection from GcoTreeMouseUp wins over the single dropped id.
                if (selectedGcoTreeElements.Count() > 0)
                {
                    itemsToDrop.AddRange(selectedGcoTreeElements);
                }
                else
                {
                    // A missing id leaves the list empty, so nothing is recorded and no error is
                    // raised.
                    if (gcoVM.GetGcoTreeviewById(globalActId) != null)
                    {
                        itemsToDrop.Add(gcoVM.GetGcoTreeviewById(globalActId));
                    }
                }

                foreach (GcoTreeViewItemViewModel itemToDrop in itemsToDrop)
                {
                    GcoActivityViewModel activityVM = itemToDrop as  GcoActivityViewModel;

                    if (activityVM == null)
                    {
                        GcoResourceViewModel resourceVM = itemToDrop as GcoResourceViewModel;

                        if (resourceVM == null)
                        {
                            throw new Exception(myStringMapper.GetValue("Err_0022"));
                        }

                        GcoActivityViewModel actVM = resourceVM.GetParent() as GcoActivityViewModel;

                        if (actVM == null)
                        {
                            throw new Exception(myStringMapper.GetValue("Err_0023"));
                        }

                        GcoCostObjectViewModel cosVM = actVM.GetParent() as GcoCostObjectViewModel;
                        if (cosVM == null)
                        {
                            throw new Exception(myStringMapper.GetValue("Err_0024"));
                        }

                        String coName = cosVM.Name;
                        String actName = actVM.Name;

                        // Resources record with cost object, activity and resource names plus the
                        // shared percent.
                        tpProj.RecordGlobalResourceDrop(coName, actName, resourceVM.Name, new Guid(WbsId), latestPercent);
                    }
                    else
                    {
                        GcoCostObjectViewModel co = activityVM.GetParent() as GcoCostObjectViewModel;
                        if (co == null)
                        {
                            throw new Exception(myStringMapper.GetValue("Err_0024"));
                        }

                        String coName = co.Name;
                        String actName = activityVM.Name;

                        // Activities record with their parent cost object's name.
                        tpProj.RecordGlobalActivityDrop(coName, actName, new Guid(WbsId), latestPercent);
                    }
                }
            }
        }
        /// <summary>
        /// Stores the tab name that ActivityDroppedMethod branches on. RefreshGrid runs for every
        /// name except exactly "Global".
        /// </summary>
        public void PbsTabSelected(string tabName)
        {
            curSelectedTab = tabName;
            if (tabName != "Global")
            {
                RefreshGrid();
            }
        }
#endregion
        /// <summary>
        /// Forces the refresh of the grid regardless of the SuspendUpdate flag
        /// </summary>
        public void RefreshGrid()
        {
               // Does not reload data. It only sets IsBusy true and then false, which raises two
               // IsBusy notifications; ReloadGrid is the method that asks for new grid data.
               IsBusy = true;
               IsBusy = false;
        }

        public DataSet GetDataForDisplay(ref SortedDictionary<Int32, DataFormatViewModel>  formatData)
        {

            // Gets the grid data and cell formats from tpProj using the show-zero flag, and
            // converts each format into the view's DataFormatViewModel with the same bold flag,
            // row, column and per-sheet colour. A null data set returns before formatData is
            // cleared, so the caller's earlier formats remain.
            LogMessage(this.ToString() + ".GetDataForDisplay " + "Start");

            SortedDictionary<Int32, DataFormatInfo> formatDataModel = new SortedDictionary<Int32, DataFormatInfo>();

            LogMessage(this.ToString() + ".GetDataForDisplay " + "calling tpProj.GetDataForDisplay");

            // The format entries come back through the ref dictionary filled by tpProj.
            DataSet ds =  tpProj.GetDataForDisplay(_DisplayZeroActsFlag, ref formatDataModel);

            LogMessage(this.ToString() + ".GetDataForDisplay " + "Complete tpProj.GetDataFordisplay");

            if (ds == null)
            {
                return null;
            }

            #region Setup cell colors

            // Cleared only once data exists, then rebuilt entry by entry under the same keys.
            formatData.Clear();
            
            foreach(KeyValuePair<Int32, DataFormatInfo> entry in formatDataModel)
            {
                DataFormatViewModel temp = new DataFormatViewModel();

                DataFormatInfo curVal = entry.Value;
                temp.bold = curVal.bold;
                temp.colId = curVal.colId;
                temp.rowId = curVal.rowId;

                foreach (string str in curVal.GetListOfSheets())
                {
                    // The colour enums are mapped one to one by name between the model and the
                    // view model.
                    switch (curVal.GetColorForSheet(str))
                    {
                        case DataFormatInfo.CellColor.Green:
                            temp.SetColorForSheet(str, DataFormatViewModel.CellColor.Green);
                            break;
                        case DataFormatInfo.CellColor.Neutral:
                            temp.SetColorForSheet(str, DataFormatViewModel.CellColor.Neutral);
                            break;
                        case DataFormatInfo.CellColor.Red:
                            temp.SetColorForSheet(str, DataFormatViewModel.CellColor.Red);
                            break;
                        case DataFormatInfo.CellColor.Yellow:
                            temp.SetColorForSheet(str, DataFormatViewModel.CellColor.Yellow);
                            break;
                        default:
                            // A colour with no view model match throws Err_0025 and the whole
                            // display call fails.
                            throw new Exception(myStringMapper.GetValue("Err_0025"));
                    }
                }
                formatData.Add(entry.Key, temp);
            }

            LogMessage(this.ToString() + ".GetDataForDisplay " + "Cell color setup complete");
            
            #endregion

            LogMessage(this.ToString() + ".GetDataForDisplay " + "End");

            return ds;
        }

        public bool IsTPProjectOpen()
        {
            // Pass-through to tpProj's open-project state.
            return tpProj.IsProjectOpen();
        }

        public void SaveMapperData()
        {
        }

        private String GetEnvVarValue2(String key)
        {
            // Same check as GetEnvVarValue, but with the mapped Err_0026 text.
            if (!EnvVars.Keys.Contains(key))
            {
                throw new Exception(myStringMapper.GetValue("Err_0026"));
            }
            return EnvVars[key];
        }

        /// <summary>
        /// Public variant that always takes the mapping-validating load and then refills the tree,
        /// whether or not validation passed. Load errors are shown inside
        /// WBSWithMappingsFileOpened; this catch adds Err_0027 for anything else that throws.
        /// </summary>
        public void WBSSourceFileSelectedExposed(string fileName)
        {
            log.AddMessage("called MapperViewModel:WBSSourceFileSelectedExposed");
            IsBusy = true;
            try
            {
                myMsg.NotifyColleagues("HandleWBSWithMappingsFileOpened", fileName);

                wbsVM.FillTree(tpProj.WbsTree);
                RefreshGrid();
                ReloadGrid();
            }
            catch (Exception e)
            {
                String message = myStringMapper.GetValue("Err_0027") + e.Message;
                DisplayMessage(message);
            }
            IsBusy = false;
            log.AddMessage("finished MapperViewModel:WBSSourceFileSelectedExposed");
        }
#region Event Handlers
        private void OnProjectClosed2(object sender, TPProject_ProjectClosedArgs e)
        {
            // Passes null to FillTree on all four trees, then toggles IsBusy.
            tpSFvm.FillTree(null);
            tpSFForCOvm.FillTree(null);
            wbsVM.FillTree(null);
            gcoVM.FillTree(null);
            RefreshGrid();
        }

        private void OnProjectOpened2(object sender, EventArgs e)
        {
            // Refills both PBS trees and the generic tree, then sets the save answer to No.
            tpSFvm.FillTree(tpProj.GetPbsTreeBase());
            tpSFvm.ExpandCOsOnLaunch();

            tpSFForCOvm.FillTree(tpProj.GetPbsTreeBase());
            tpSFForCOvm.ExpandCOsOnLaunch();

            gcoVM.FillTree(tpProj.GCOTree);

            UserWantsToSaveMappingData = UserWantsToSaveState.No;
        }

        #endregion

        public void FillTreesForNewProject()
        {
            // Refills both PBS trees and the generic tree without touching the WBS tree or the
            // grid.
            tpSFvm.FillTree(tpProj.GetPbsTreeBase());
            tpSFvm.ExpandCOsOnLaunch();

            tpSFForCOvm.FillTree(tpProj.GetPbsTreeBase());
            tpSFForCOvm.ExpandCOsOnLaunch();

            gcoVM.FillTree(tpProj.GCOTree);
        }

        private void HandleProjectDirtyFlag2(object sender, TPProject_ProjectDirtyStatusArgs e)
        {
            // Uses the mapper window titles from tpProj instead of the main title used by
            // HandleProjectDirtyFlag.
            MainTitle = tpProj.GetCurrentMapperWindowTitle();
            MainTitleAssign = tpProj.GetCurrentMapperAssignWindowTitle();
        }


        /// <summary>
        /// Each call builds and fills a new PBS tree with the same constructor overload as the
        /// CO-tab tree; this class keeps no reference to it.
        /// </summary>
        public TPSystemFolderViewModel GetPbsVMForWbsCopy()
        {
            // Local PBS View Model for pbs tree
            TPSystemFolderViewModel localpbsVM = new TPSystemFolderViewModel(null, myMsg, false, EnvVars, myStringMapper, myImgHandler, log);
            localpbsVM.FillTree(tpProj.GetPbsTreeBase());
            localpbsVM.ExpandCOsOnLaunch();
            return localpbsVM;
        }

        /// <summary>
        /// Builds a separate WBS tree over the same tpProj.WbsTree, with parent checking turned
        /// off.
        /// </summary>
        public WbsTopTreeItem GetWbsVMforWbsCopy()
        {
            // Local WBS View Model for WBS tree - context menu,
            // i.e. check parent is turned off in this local view model.
            WbsTopTreeItem localWbsVM = new WbsTopTreeItem(tpProj.WbsTree, myMsg);
            localWbsVM.SetCheckParent(false);

            return localWbsVM;
        }

        public void CopyWBSSection()
        {
            if (wbsCopyVM == null)
            {
                return;
            }
            // Copies using the ids gathered by the copy dialog's selection handlers; true includes
            // children, while CopyWBSSectionNoKids passes false.
            tpProj.CopyWbs(wbsCopyVM.SelectedPbsSourceId, wbsCopyVM.SelectedPbsTargetId, wbsCopyVM.SelectedWbsTargetId, true);
        }
        
        public void CopyWBSSectionNoKids()
        {
            if (wbsCopyVM == null)
            {
                return;
            }
            tpProj.CopyWbs(wbsCopyVM.SelectedPbsSourceId, wbsCopyVM.SelectedPbsTargetId, wbsCopyVM.SelectedWbsTargetId, false);
        }

        public WbsTopTreeItem GetPatternWbsTree()
        {
            // Replaces the stored pattern tree on each call, built over the current tpProj.WbsTree
            // with parent checking off.
            wbsPatternVM = new WbsTopTreeItem(tpProj.WbsTree, myMsg);

            // Local WBS View Model for WBS tree - context menu,
            // i.e. check parent is turned off in this local view model.
            wbsPatternVM.SetCheckParent(false);

            return wbsPatternVM;
        }
        /// <summary>
        /// Clears assignments on the cost object passed in, with or without its children. It also
        /// clears the node with the same UniqueId in the main PBS tree, if found. Then it marks the
        /// project dirty, refreshes menus and grid and reapplies all three highlightings; finally
        /// resets IsBusy.
        /// </summary>
        public void ClearCOAssignments(TPCostObjectViewModel model, bool clearChildren)
        {
            try
            {
                IsBusy = true;
                if (clearChildren == true)
                {
                    model.ClearAssignments();
                }
                else
                {
                    model.ClearImmediateAssignments(true);
                }

                // Need to force tree to clear in other tab andui.

                TreeViewItemViewModel viewModel = tpSFvm.GetTreeViewById(model.UniqueId);

                // The passed model may come from either PBS tree, so the main tree's node is
                // looked up by id and cleared as well.
                if (viewModel != null)
                {
                    if (clearChildren == true)
                    {
                        viewModel.ClearAssignments();
                    }
                    else
                    {
                        viewModel.ClearImmediateAssignments(true);
                    }
                }

                // Force subtrees to update highlighting.
                tpSFvm.ResetContextMenu();
                tpSFForCOvm.ResetContextMenu();
                // Goes through tpProj, which raises the dirty event that updates the title.
                ProjectDirtyStatusChanged(true);
                RefreshGrid();

                // Reset highlighting
                SetPbsHighlighting(selectedPbsTreeElements);
                SetCOHighlighting(selectedCOTreeElements);
                SetGcoHighlighting(selectedGcoTreeElements);

            }
            finally
            {
                IsBusy = false;
            }
        }

        public void ProjectDirtyStatusChanged(bool changed)
        {
            tpProj.ProjectDirtyStatusChanged(changed);
        } 
        /// <summary>
        /// Turns a generic tree id into the InternalName triple that
        /// tpProj.ClearAssignmentsFromGlobal expects. A cost object leaves activity and resource
        /// unset, and an activity leaves resource unset. A broken parent chain throws Err_0021.
        /// </summary>
        public void GlobalElementCleared(Guid globalId)
        {
            string co = string.Empty;
            string act = string.Empty;
            string res = string.Empty;

            // InternalName is used here, while the drop methods use Name.
            GcoCostObjectViewModel coVM = gcoVM.GetGcoTreeviewById(globalId) as GcoCostObjectViewModel;

            if (coVM != null)
            {
               co = coVM.InternalName;
            }
            else
            {
                GcoActivityViewModel actVM = gcoVM.GetGcoTreeviewById(globalId) as GcoActivityViewModel;

                if (actVM != null)
                {
                    coVM = actVM.GetParent() as GcoCostObjectViewModel;
                    if (coVM == null)
                    {
                        throw new Exception(myStringMapper.GetValue("Err_0021"));
                    }
 
                    co = coVM.InternalName;
                    act = actVM.InternalName;
                }
                else
                {
                    GcoResourceViewModel resVM = gcoVM.GetGcoTreeviewById(globalId) as GcoResourceViewModel;

                    // Reached when the id is neither a cost object nor an activity; the resource's
                    // parents are walked up to the cost object.
                    actVM = resVM.GetParent() as GcoActivityViewModel;
                    if (actVM == null)
                    {
                        throw new Exception(myStringMapper.GetValue("Err_0021"));
                    }

                    coVM = actVM.GetParent() as GcoCostObjectViewModel;
                    if (coVM == null)
                    {
                        throw new Exception(myStringMapper.GetValue("Err_0021"));
                    }

                    co = coVM.InternalName;
                    act = actVM.InternalName;
                    res = resVM.InternalName;
                }
            }

            // The three names together identify which global assignments tpProj removes.
            tpProj.ClearAssignmentsFromGlobal(co, act, res);
        }

        public string GetWindowsLayoutFileName(bool isPriceDefault, string priceDefaultLocation)
        {
            // Path logic lives in FileManager; this only forwards both arguments.
            return FileManager.GetWindowLocationFilePath(isPriceDefault, priceDefaultLocation);
        }

        public bool IsReservedColumn(string columnName)
        {
            // Pass-through; tpProj decides which column names are reserved.
            return tpProj.IsReservedColumn(columnName);
        }

#region Tree dragging Drag Driop Methods for Selecting Multiple Items
#region PBS TreeView
        /// <summary>
        /// Multi-select state for the PBS tree: the last click and whether Ctrl was held, whether a
        /// drag started since that mouse-down, the committed selection, and the candidate built at
        /// mouse-down.
        /// </summary>
        private bool PbsLastClickWithCtrl;
        private TreeViewItemViewModel lastAddedPbsTreeView;
        private bool PbsDragInitiated;
        private List<TreeViewItemViewModel> selectedPbsTreeElements = new List<TreeViewItemViewModel>();
        private List<TreeViewItemViewModel> currentPbsTreeElements = new List<TreeViewItemViewModel>();

        /// <summary>
        /// Handles Mouse Down in the pbs tree to handle multiselect controlled drag drop
        /// </summary>
        public void PbsTreeMouseDown(bool ctrlUsed, TreeViewItemViewModel instance)
        {
            // Records the click and builds the candidate from the committed selection plus the
            // clicked item, then highlights the candidate. PbsTreeMouseUp decides whether the
            // candidate becomes the selection.
            PbsLastClickWithCtrl = ctrlUsed;
            lastAddedPbsTreeView = instance;

            // We're doing this jazz, so this isn't one
            PbsDragInitiated = false;

            // The candidate is rebuilt from scratch on every mouse-down.
            currentPbsTreeElements.Clear();

            if (selectedPbsTreeElements.Count() > 0)
            {
                currentPbsTreeElements.AddRange(selectedPbsTreeElements);
            }

            // Only one we care about when starting a new drag/drop operation is the currently selected instance.
            if (currentCOTreeElements.Where(z => z.UniqueId == instance.UniqueId).Count() == 0)
            {
                currentPbsTreeElements.Add(instance);
            }

            // Highlights the candidate at once, before mouse-up settles the selection.
            SetPbsHighlighting(currentPbsTreeElements);
        }
      
        /// <summary>
        /// First brings the owning cost object into view in the CO tree. For a resource, activity
        /// or activities node the parent cost object id is used; for anything else, the node's own
        /// id. The selection is then settled by the rules below, in order.
        /// </summary>
        public void PbsTreeMouseUp(TreeViewItemViewModel instance)
        {
            Guid wbsId = instance.UniqueId;

            // Exact type checks, so subclasses of these view models are treated as other nodes.
            if (instance.GetType() == typeof(TPResourceViewModel))
            {
                wbsId = ((TPResourceViewModel)instance).GetParentCOId(); 
            }

            if (instance.GetType() == typeof(TPActivityViewModel))
            {
                wbsId = ((TPActivityViewModel)instance).GetParentCOId();
            }
            if (instance.GetType() == typeof(TPActivitiesViewModel))
            {
                wbsId = ((TPActivitiesViewModel)instance).GetParentCOId(); 
            }
            log.AddMessage("MainWindowViewModel.PbsTreeMousepUp Mouse up on type: " + instance.GetType().FullName + " with parent id of: " + wbsId.ToString(), "Super Verbose");

            // Assumes the id exists in the CO tree; GetCOTreeViewForFocus logs the found item's
            // type.
            TreeViewItemViewModel coTreeViewModel = GetCOTreeViewForFocus(wbsId);
            SetCOHighlighting(new List<TreeViewItemViewModel> { coTreeViewModel});

            // Asks the CO view to scroll to the owning cost object.
            myMsg.NotifyColleagues("BringCOElementIntoFocus", wbsId);          

            // Ctrl-drag of an existing multi-selection keeps it, growing it to the candidate when
            // the candidate is larger.
            if (PbsDragInitiated && (selectedPbsTreeElements.Count() > 1) && PbsLastClickWithCtrl)
            {
                if (currentPbsTreeElements.Count() > selectedPbsTreeElements.Count())
                {
                    selectedPbsTreeElements.Clear();
                    selectedPbsTreeElements.AddRange(currentPbsTreeElements);
                }
                SetPbsHighlighting(selectedPbsTreeElements);
                return;
            }
            
            // A plain drag makes the dragged item the whole selection.
            if (PbsDragInitiated && !PbsLastClickWithCtrl)
            {
                selectedPbsTreeElements.Clear();
                selectedPbsTreeElements.Add(lastAddedPbsTreeView);
                SetPbsHighlighting(selectedPbsTreeElements);
                return;
            }
            
            // Clicking anything other than an activity or resource clears the selection.
            if (!IsTreeViewItemActOrRes(lastAddedPbsTreeView))
            {
                selectedPbsTreeElements.Clear();
                SetPbsHighlighting(selectedPbsTreeElements);
                return;
            }

            // 1st element doesn't really need a comaprison with the Ctrl button check
            if (selectedPbsTreeElements.Count() == 0)
            {
                // The first pick starts the selection regardless of Ctrl.
                selectedPbsTreeElements.Add(lastAddedPbsTreeView);
                SetPbsHighlighting(selectedPbsTreeElements);
                return;
            }

            // A click without Ctrl replaces the selection.
            if (!PbsLastClickWithCtrl)
            {
                selectedPbsTreeElements.Clear();
                selectedPbsTreeElements.Add(lastAddedPbsTreeView);
                SetPbsHighlighting(selectedPbsTreeElements);
                return;
            }

            // A Ctrl-click on a different node type restarts the selection with it, so the
            // selection holds one type. Example: activities A and B are selected; Ctrl-click
            // resource R leaves just R.
            if (!NewPbsTreeViewSameAsSelected(lastAddedPbsTreeView))
            {
                selectedPbsTreeElements.Clear();
                selectedPbsTreeElements.Add(lastAddedPbsTreeView);
                SetPbsHighlighting(selectedPbsTreeElements);
                return;
            }

            // A Ctrl-click on an already selected item removes it: with A and B selected,
            // Ctrl-click A leaves B.
            if (PbsInstanceIsDup(lastAddedPbsTreeView))
            {
                selectedPbsTreeElements.RemoveAll(z=>z.UniqueId == lastAddedPbsTreeView.UniqueId);

                SetPbsHighlighting(selectedPbsTreeElements);
                return;
            }

            // Otherwise the candidate is committed: with A selected, Ctrl-click B gives A and B.
            selectedPbsTreeElements.Clear();
            selectedPbsTreeElements.AddRange(currentPbsTreeElements);
            SetPbsHighlighting(selectedPbsTreeElements);
 
        }

        public void SetPbsTreeDragDropInitiated()
        {
            // Called by the view when a drag starts; the next mouse-down clears it.
            PbsDragInitiated = true;
        }

        public TreeViewItemViewModel GetPbsTreeViewForFocus(Guid id)
        {
            // Looks the id up in the main PBS tree; null if absent.
            return tpSFvm.GetTreeViewById(id);
        }

        private void SetPbsHighlighting(List<TreeViewItemViewModel> tList)
        {
            // Highlighting is done by the tree view model from the given list.
            tpSFvm.HightlightTree(tList);
        }

        /// <summary>
        /// True for PBS activities and resources, the only kinds that can be multi-selected in this
        /// tree.
        /// </summary>
        private bool IsTreeViewItemActOrRes(TreeViewItemViewModel item)
        {
            bool isRetVal = false;

            if (item is TPActivityViewModel)
            {
                isRetVal = true;
            }

            if (!isRetVal && item is TPResourceViewModel)
            {
                isRetVal = true;
            }

            return isRetVal;
        }

        /// <summary>
        /// Compares full type names with the first selected item; false when nothing is selected.
        /// </summary>
        private bool NewPbsTreeViewSameAsSelected(TreeViewItemViewModel item)
        {
            bool isRetVal = false;

            if (selectedPbsTreeElements.Count() > 0 )
            {
                string thisguy = item.GetType().ToString();
                string selectedGuy = selectedPbsTreeElements.First().GetType().ToString();

                if (thisguy == selectedGuy)
                {
                    isRetVal = true;
                }
            }

            return isRetVal;
        }

        /// <summary>
        /// Matches by UniqueId, not by reference, so a rebuilt node still counts as selected.
        /// </summary>
        private bool PbsInstanceIsDup(TreeViewItemViewModel instance)
        {
            bool isRetVal = false;

            if (selectedPbsTreeElements.Where(z => z.UniqueId == instance.UniqueId).Count() > 0)
            {
                isRetVal = true;
            }

            return isRetVal;
        }
        #endregion
        #region CO TreeView
        /// <summary>
        /// Multi-select state for the CO tree, with the same meaning as the PBS fields above.
        /// </summary>
        private bool COLastClickWithCtrl;
        private TreeViewItemViewModel lastAddedCOTreeView;
        private bool CODragInitiated;
        private List<TreeViewItemViewModel> selectedCOTreeElements = new List<TreeViewItemViewModel>();
        private List<TreeViewItemViewModel> currentCOTreeElements = new List<TreeViewItemViewModel>();
        
        /// <summary>
        /// Same as PbsTreeMouseDown, but the clicked item is always appended. A Ctrl-click on an
        /// already selected cost object therefore puts it in the candidate twice; without a drag,
        /// mouse-up removes it by the duplicate rule.
        /// </summary>
        public void COTreeMouseDown(bool ctrlUsed, TreeViewItemViewModel instance)
        {
            COLastClickWithCtrl = ctrlUsed;
            lastAddedCOTreeView = instance;

            // We're doing this jazz, so this isn't one
            CODragInitiated = false;

            currentCOTreeElements.Clear();

            if (selectedCOTreeElements.Count() > 0)
            {
                currentCOTreeElements.AddRange(selectedCOTreeElements);
            }

            currentCOTreeElements.Add(instance);
            

            SetCOHighlighting(currentCOTreeElements);
        }

        /// <summary>
        /// Mirrors PbsTreeMouseUp for cost objects. It first highlights the clicked item in the
        /// main PBS tree and asks for it to be brought into focus there.
        /// </summary>
        public void COTreeMouseUp(TreeViewItemViewModel instance)
        {
            SetPbsHighlighting(new List<TreeViewItemViewModel> { instance}); 
            
            // Asks the PBS view to scroll to the same element by its id.
            myMsg.NotifyColleagues("BringPbsElementIntoFocus", instance.UniqueId);      
            
            // Ctrl-drag of an existing multi-selection keeps it, growing it to the candidate when
            // larger.
            if (CODragInitiated && (selectedCOTreeElements.Count() > 1) && COLastClickWithCtrl)
            {
                if (currentCOTreeElements.Count() > selectedCOTreeElements.Count())
                {
                    selectedCOTreeElements.Clear();
                    selectedCOTreeElements.AddRange(currentCOTreeElements);
                }
                SetCOHighlighting(selectedCOTreeElements);
                return;
            }

            if (CODragInitiated && !COLastClickWithCtrl)
            {
                selectedCOTreeElements.Clear();
                selectedCOTreeElements.Add(lastAddedCOTreeView);
                SetCOHighlighting(selectedCOTreeElements);
                return;
            }

            // Only cost objects can be multi-selected in this tree; clicking anything else clears
            // the selection.
            if (!IsTreeViewCO(lastAddedCOTreeView))
            {
                selectedCOTreeElements.Clear();
                SetCOHighlighting(selectedCOTreeElements);
                return;
            }

            // 1st element doesn't really need a comaprison with the Ctrl button check
            if (selectedCOTreeElements.Count() == 0)
            {
                selectedCOTreeElements.Add(lastAddedCOTreeView);
                SetCOHighlighting(selectedCOTreeElements);
                return;
            }

            if (!COLastClickWithCtrl)
            {
                selectedCOTreeElements.Clear();
                selectedCOTreeElements.Add(lastAddedCOTreeView);
                SetCOHighlighting(selectedCOTreeElements);
                return;
            }

            // A Ctrl-click on a different node type restarts the selection with that node.
            if (!NewCOTreeViewSameAsSelected(lastAddedCOTreeView))
            {
                selectedCOTreeElements.Clear();
                selectedCOTreeElements.Add(lastAddedCOTreeView);
                SetCOHighlighting(selectedCOTreeElements);
                return;
            }

            // A Ctrl-click on a selected cost object removes every entry with its UniqueId.
            if (COInstanceIsDup(lastAddedCOTreeView))
            {
                selectedCOTreeElements.RemoveAll(z => z.UniqueId == lastAddedCOTreeView.UniqueId);
                
                SetCOHighlighting(selectedCOTreeElements);
                return;
            }

            // Otherwise the candidate, the earlier selection plus the click, is committed.
            selectedCOTreeElements.Clear();
            selectedCOTreeElements.AddRange(currentCOTreeElements);
            SetCOHighlighting(selectedCOTreeElements);
        }

        public void SetCOTreeDragDropInitiated()
        {
            CODragInitiated = true;
        }

        /// <summary>
        /// Assumes the id exists in the CO tree, because the log line reads the found item's type.
        /// </summary>
        public TreeViewItemViewModel GetCOTreeViewForFocus(Guid id)
        {
            TreeViewItemViewModel itemViewModel = tpSFForCOvm.GetTreeViewById(id);
            log.AddMessage("MainWindoViewModel.GetCOTreeViewForFocus Id=: " + id.ToString() + " target type: " + itemViewModel.GetType().FullName,"Super Verbose");
            return itemViewModel;
        }

        /// <summary>
        /// Builds space-separated lists of ids and type names for a Super Verbose log line, then
        /// highlights.
        /// </summary>
        private void SetCOHighlighting(List<TreeViewItemViewModel> tList)
        {
            StringBuilder ids = new StringBuilder();
            StringBuilder types = new StringBuilder();

            foreach (TreeViewItemViewModel item in tList)
            {
                ids.Append(" " + item.UniqueId.ToString() + ":");
                types.Append(" " + item.GetType().FullName + ":");
            }
            log.AddMessage("MainWindoViewModel.SetCOHighlighting Ids: " + ids.ToString() + " target types: " + types.ToString(),"Super Verbose");
            tpSFForCOvm.HightlightTree(tList);
        }

        /// <summary>
        /// Matches by UniqueId, as PbsInstanceIsDup does.
        /// </summary>
        private bool COInstanceIsDup(TreeViewItemViewModel instance)
        {
            bool isRetVal = false;

            if (selectedCOTreeElements.Where(z => z.UniqueId == instance.UniqueId).Count() > 0)
            {
                isRetVal = true;
            }

            return isRetVal;
        }

        /// <summary>
        /// True only for cost objects.
        /// </summary>
        private bool IsTreeViewCO(TreeViewItemViewModel item)
        {
            bool isRetVal = false;

            if (item is TPCostObjectViewModel)
            {
                isRetVal = true;
            }

            return isRetVal;
        }

        /// <summary>
        /// Compares full type names with the first selected cost object; false when nothing is
        /// selected.
        /// </summary>
        private bool NewCOTreeViewSameAsSelected(TreeViewItemViewModel item)
        {
            bool isRetVal = false;

            if (selectedCOTreeElements.Count() > 0)
            {
                string thisguy = item.GetType().ToString();
                string selectedGuy = selectedCOTreeElements.First().GetType().ToString();

                if (thisguy == selectedGuy)
                {
                    isRetVal = true;
                }
            }

            return isRetVal;
        }
        #endregion     
        #region Global TreeView
        /// <summary>
        /// Multi-select state for the generic tree, with the same meaning as the PBS fields.
        /// </summary>
        private bool GcoLastClickWithCtrl;
        private GcoTreeViewItemViewModel lastAddedGcoTreeView;
        private bool GcoDragInitiated;
        private List<GcoTreeViewItemViewModel> selectedGcoTreeElements = new List<GcoTreeViewItemViewModel>();
        private List<GcoTreeViewItemViewModel> currentGcoTreeElements = new List<GcoTreeViewItemViewModel>();
        
        /// <summary>
        /// Same as COTreeMouseDown: the clicked generic item is always appended to the candidate.
        /// </summary>
        public void GcoTreeMouseDown(bool ctrlUsed, GcoTreeViewItemViewModel instance)
        {
            GcoLastClickWithCtrl = ctrlUsed;
            lastAddedGcoTreeView = instance;

            // We're doing this jazz, so this isn't one
            GcoDragInitiated = false;

            currentGcoTreeElements.Clear();

            if (selectedGcoTreeElements.Count() > 0)
            {
                currentGcoTreeElements.AddRange(selectedGcoTreeElements);
            }

            currentGcoTreeElements.Add(instance);

            SetGcoHighlighting(currentGcoTreeElements);
        }
      
        /// <summary>
        /// Same rules as PbsTreeMouseUp, for generic activities and resources, without the
        /// cross-tree focus step.
        /// </summary>
        public void GcoTreeMouseUp(GcoTreeViewItemViewModel instance)
        {
            if (GcoDragInitiated && (selectedGcoTreeElements.Count() > 1) && GcoLastClickWithCtrl)
            {
                if (currentGcoTreeElements.Count() > selectedGcoTreeElements.Count())
                {
                    selectedGcoTreeElements.Clear();
                    selectedGcoTreeElements.AddRange(currentGcoTreeElements);
                }
                SetGcoHighlighting(selectedGcoTreeElements);
                return;
            }
            
            if (GcoDragInitiated && !GcoLastClickWithCtrl)
            {
                selectedGcoTreeElements.Clear();
                selectedGcoTreeElements.Add(lastAddedGcoTreeView);
                SetGcoHighlighting(selectedGcoTreeElements);
                return;
            }
            
            // Clicking a generic cost object clears the multi-selection.
            if (!IsTreeViewGcoActOrRes(lastAddedGcoTreeView))
            {
                selectedGcoTreeElements.Clear();
                SetGcoHighlighting(selectedGcoTreeElements);
                return;
            }

            // 1st element doesn't really need a comaprison with the Ctrl button check
            if (selectedGcoTreeElements.Count() == 0)
            {
                selectedGcoTreeElements.Add(lastAddedGcoTreeView);
                SetGcoHighlighting(selectedGcoTreeElements);
                return;
            }

            if (!GcoLastClickWithCtrl)
            {
                selectedGcoTreeElements.Clear();
                selectedGcoTreeElements.Add(lastAddedGcoTreeView);
                SetGcoHighlighting(selectedGcoTreeElements);
                return;
            }

            if (!NewGcoTreeViewSameAsSelected(lastAddedGcoTreeView))
            {
                selectedGcoTreeElements.Clear();
                selectedGcoTreeElements.Add(lastAddedGcoTreeView);
                SetGcoHighlighting(selectedGcoTreeElements);
                return;
            }

            if (GcoInstanceIsDup(lastAddedGcoTreeView))
            {
                selectedGcoTreeElements.RemoveAll(z => z.UniqueId == lastAddedGcoTreeView.UniqueId);
                
                SetGcoHighlighting(selectedGcoTreeElements);
                return;
            }

            selectedGcoTreeElements.Clear();
            selectedGcoTreeElements.AddRange(currentGcoTreeElements);
            SetGcoHighlighting(selectedGcoTreeElements);
        }

        public void SetGcoTreeDragDropInitiated()
        {
            // Called by the view when a drag starts; the next mouse-down clears it.
            GcoDragInitiated = true;
        }

        public GcoTreeViewItemViewModel GetGcoTreeViewForFocus(Guid id)
        {
            // Looks the id up in the generic tree; null if absent.
            return gcoVM.GetTreeViewById(id);
        }

        private void SetGcoHighlighting(List<GcoTreeViewItemViewModel> tList)
        {
            // Highlighting is done by the generic tree view model from the given list.
            gcoVM.HightlightTree(tList);
        }
        
        private bool GcoInstanceIsDup(GcoTreeViewItemViewModel instance)
        {
            bool isRetVal = false;

            if (selectedGcoTreeElements.Where(z => z.UniqueId == instance.UniqueId).Count() > 0)
            {
                isRetVal = true;
            }

            return isRetVal;
        }

        /// <summary>
        /// True for generic activities and resources, the only kinds that can be multi-selected
        /// here.
        /// </summary>
        private bool IsTreeViewGcoActOrRes(GcoTreeViewItemViewModel item)
        {
            bool isRetVal = false;

            if (item is GcoActivityViewModel)
            {
                isRetVal = true;
            }

            if (!isRetVal && item is GcoResourceViewModel)
            {
                isRetVal = true;
            }

            return isRetVal;
        }

        /// <summary>
        /// Compares full type names with the first selected generic item; false when nothing is
        /// selected.
        /// </summary>
        private bool NewGcoTreeViewSameAsSelected(GcoTreeViewItemViewModel item)
        {
            bool isRetVal = false;

            if (selectedGcoTreeElements.Count() > 0)
            {
                string thisguy = item.GetType().ToString();
                string selectedGuy = selectedGcoTreeElements.First().GetType().ToString();

                if (thisguy == selectedGuy)
                {
                    isRetVal = true;
                }
            }

            return isRetVal;
        }
        #endregion
#endregion

#region Auto Launch using Recon

        public void RunQDVAutoLaunch()
        {
            //From New

            try
            {
                // Automatic start path that chains New Map and Open Project. It asks for a new map
                // name with Output suggested, then opens a project file chosen in an
                // OpenFileDialog and fills the trees. It then loads assignments and WBS from
                // myLaunchInfo.LaunchFileName and moves the command state on for opening and
                // import. A cancelled name dialog sets CloseTPMap; a cancelled project dialog just
                // returns.
                if (!myCommandControl.CanRunCommand(CommandControl.Commands.NewTPMap))
                {
                    return;
                }
       
                //Raise the 'SaveFileDial' event using the View Model.
                if ((GetNewTPMapFileNameEvent != null))
                {
                    // The handler is expected to report the chosen name through SetTPMapName.
                    GetNewTPMapFileNameEvent(this, new MainWindowViewModel_GetNewTPMapFileNameEventArgs("Output"));
                }

                // Exit if user cancels.
                if (_TPMapName == String.Empty || _TPMapName == null)
                {
                    // A cancel sets the state to CloseTPMap so the menus show no open map.
                    myCommandControl.UpdateCommandState(CommandControl.Commands.CloseTPMap);
                    return;
                }

                // Passes the name to tpProj here, since the SetTPMapName message handler may not
                // have run.
                tpProj.SetTPMapName(_TPMapName);
                myCommandControl.UpdateCommandState(CommandControl.Commands.NewTPMap);
 
                //from open map
                if (!myCommandControl.CanRunCommand(CommandControl.Commands.OpenTPProject))
                {
                    // The second half checks its own permission after the NewTPMap state change
                    // above.
                    return;
                }

                if (_TPMapName == String.Empty)
                {
                    throw new Exception(myStringMapper.GetValue("Err_0028"));
                }

                // Saved and restored around the dialog, as in OpenTPProject.
                string tempFileStr = _TPMapName;

                // Select project file name using File Explorer type of dialog.
                _curProjectDetails = null;

                var tpProjDialog = new OpenFileDialog
                {
                    Filter = "TruePlanning Project Files (*.tpprj)|*.tpprj",
                    RestoreDirectory = true
                };
                if (tpProjDialog.ShowDialog() != true)
                {
                    return;
                }
                myMsg.NotifyColleagues("WaitCursor");

                _curProjectDetails = new TPProjectDetails();
                _curProjectDetails.FileName = tpProjDialog.FileName;

                // Put the mapfile name halfway back together so we don't leave this.
                _TPMapName = tempFileStr;

                // The project opens before FillTree, as in OpenTPProject.
                OpenTruePlanningProject(_curProjectDetails);
                FillTree();

                LogMessage("Start " + this.ToString() + ":PostProejctOpen");
                // Assignments and WBS come from the launch file, not from the newly chosen map
                // name.
                tpProj.FillPBSAssignmentsAndWbsFromFile(myLaunchInfo.LaunchFileName);
                myMsg.NotifyColleagues("RefillPBS");
                SetMainTitle();
                LogMessage("End " + this.ToString() + ":PostProejctOpen");

                // Reset the grid
                ReloadGrid();
                if (HideGenericCOsTabEvent != null)
                {
                    HideGenericCOsTabEvent(this, new MainWindowViewModel_HideGenericCOsTabEventArgs(false));
                }
                tpSFvm.SetFirstChildSelected();


                //Now update the state of the commands availabel
                if (tpProj.GetPBSCostObjectCount() > 1)
                {
                    myCommandControl.UpdateCommandState(CommandControl.Commands.OpenTPProject);
                }

                if (tpProj.WbsTree != null)
                {
                    myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsFromExcel);
                }

                // ImportWbsFromQDV state is set last so the menus reflect an imported WBS.
                myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsFromQDV);
            }

            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                // Reports the external-product path held in _ExternalProductFileName, not the map
                // name.
                DisplayMessage(String.Format("Unable to import Acit WBS from {0}: Error: {1} ", _ExternalProductFileName, e.ToString()));
                myMsg.NotifyColleagues("ClearWBSNoReload");
                // A failure closes the external application and project and falls back to
                // CloseTPMap.
                CloseTruePlanning();
                myCommandControl.UpdateCommandState(CommandControl.Commands.CloseTPMap);
            }
            finally
            {
                myMsg.NotifyColleagues("ArrowCursor");
                SetMainTitle();
                UpdateMenus();
            }
        }

        public void RunTruePlanningAutoLaunch()
        {
            //From OpenTPMap

            try
            {
                // Automatic start from the map file named in myLaunchInfo. It loads the map like
                // OpenTPMapHandler but with no dialog and no MapFileClosing, then reloads
                // assignments and WBS with the NoCOM loader, refills, sets command states and
                // marks the project open in tpProj. An empty launch file name sets CloseTPMap and
                // returns.
                _TPMapName = myLaunchInfo.LaunchFileName;

            // The map name is copied from the launch info before the permission check, so it stays
            // set even if the check fails.
            if (!myCommandControl.CanRunCommand(CommandControl.Commands.OpenTPMap))
            {
                return;
            }
            //This is opening an existing file as part of the launch and not the event collateral as old version did.
            if (_TPMapName == string.Empty)
            {
                myCommandControl.UpdateCommandState(CommandControl.Commands.CloseTPMap);
                return;
            }
            myMsg.NotifyColleagues("WaitCursor");

            // LoadProjectFromViewerFile fills tpProj and the main PBS tree; RefillPBS rebuilds the
            // rest.
            myMsg.NotifyColleagues("LoadProjectFromViewerFile", _TPMapName);
            myMsg.NotifyColleagues("RefillPBS");
            if (HideGenericCOsTabEvent != null)
            {
                // Passes false here, where OpenTPMapHandler passes true.
                HideGenericCOsTabEvent(this, new MainWindowViewModel_HideGenericCOsTabEventArgs(false));
            }
            // Reset the grid
            ReloadGrid();

            tpProj.SetTPMapName(_TPMapName);
            SetMainTitle();

            tpSFvm.SetFirstChildSelected();

            myCommandControl.UpdateCommandState(CommandControl.Commands.OpenTPMap);

               
                LogMessage("Start " + this.ToString() + ":PostProjectOpen");
                // The second load uses the NoCOM variant on the same launch file, then the trees
                // are rebuilt again.
                tpProj.FillPBSAssignmentsAndWbsFromFileNoCOM(myLaunchInfo.LaunchFileName);
                myMsg.NotifyColleagues("RefillPBS");
                SetMainTitle();
                LogMessage("End " + this.ToString() + ":PostProejctOpen");

                // Reset the grid
                ReloadGrid();
                if (HideGenericCOsTabEvent != null)
                {
                    HideGenericCOsTabEvent(this, new MainWindowViewModel_HideGenericCOsTabEventArgs(false));
                }
                // Selects the first child again after the second refill.
                tpSFvm.SetFirstChildSelected();


                //Now update the state of the commands availabel
                if (tpProj.GetPBSCostObjectCount() > 1)
                {
                    myCommandControl.UpdateCommandState(CommandControl.Commands.OpenTPProject);
                }

                if (tpProj.WbsTree != null)
                {
                    myCommandControl.UpdateCommandState(CommandControl.Commands.ImportWbsFromExcel);
                }

                // tpProj is told the project is open explicitly, because this path never calls
                // OpenProject.
                tpProj.SetProjectOpen(true);

            }
            catch (Exception e)
            {
                log.AddMessage("Error: " + e.ToString());
                DisplayMessage(String.Format("Unable to open TrueMapper using map file: {0}: Error: {1} ", _TPMapName, e.ToString()));
                myMsg.NotifyColleagues("ClearWBSNoReload");
                // A failure closes the external application and project and falls back to
                // CloseTPMap.
                CloseTruePlanning();
                myCommandControl.UpdateCommandState(CommandControl.Commands.CloseTPMap);
            }
            finally
            {
                myMsg.NotifyColleagues("ArrowCursor");
                SetMainTitle();
                UpdateMenus();
            }
        }

        public void RunCommandLineLaunch()
        {
            //FROM LOAD
             try
            {
                // Command-line start. It works like OpenTPMapHandler, but the map path comes from
                // myLaunchInfo.LaunchFileName instead of a dialog, and MapFileClosing still runs
                // first.
                CloseAppMenu();

                if (!myCommandControl.CanRunCommand(CommandControl.Commands.OpenTPMap))
                {
                    return;
                }

                // Runs the close checks before the launch file name is read.
                if (!MapFileClosing(false))
                {
                    return;
                }
                // An empty launch file name counts as no map and sets the CloseTPMap state.
                _TPMapName = myLaunchInfo.LaunchFileName;
                if (_TPMapName == string.Empty)
                {
                    myCommandControl.UpdateCommandState(CommandControl.Commands.CloseTPMap);
                    return;
                }

                _IsNewFile = false;

                myLaunchInfo.LaunchFileName = _TPMapName;
                myLaunchInfo.curLaunchMode = LaunchInfo.LaunchMode.NewFile;

                myMsg.NotifyColleagues("WaitCursor");

                // Loads tpProj and the main PBS tree from the launch file; RefillPBS then rebuilds
                // the rest.
                myMsg.NotifyColleagues("LoadProjectFromViewerFile", _TPMapName);
                myMsg.NotifyColleagues("RefillPBS");
                if (HideGenericCOsTabEvent != null)
                {
                    // Passes true, as OpenTPMapHandler does.
                    HideGenericCOsTabEvent(this, new MainWindowViewModel_HideGenericCOsTabEventArgs(true));
                }
                // Reset the grid
                ReloadGrid();

                tpProj.SetTPMapName(_TPMapName);
                SetMainTitle();
                tpSFvm.SetFirstChildSelected();

                // Moves CommandControl to the post-open state; UpdateMenus in finally publishes
                // it.
                myCommandControl.UpdateCommandState(CommandControl.Commands.OpenTPMap);
            }
            catch (Exception e)
            {
                ClearAllWindows();
                log.AddMessage("Error: " + e.ToString());
                string errMsg = e.ToString();

                if (e.ToString().Contains("contain any PBS"))
                {
                    errMsg = myStringMapper.GetValue("Err_0005");
                }

                DisplayMessage(string.Format(myStringMapper.GetValue("Err_0006"), errMsg));
                myCommandControl.UpdateCommandState(CommandControl.Commands.CloseTPMap);
            }
            finally
            {
                myMsg.NotifyColleagues("ArrowCursor");
                UpdateMenus();
            }
            


        }
        /// <summary>
        /// Asks for fresh grid data with LoadAssignmentDataToGrid unless grid updates are
        /// suspended. While suspended the request is skipped, and SetSuspendGridUpdate sends one
        /// when suspension ends.
        /// </summary>
        private void ReloadGrid()
        {
            if (!_SuspendGridUpdateFlag)
            {
                myMsg.NotifyColleagues("LoadAssignmentDataToGrid");
            }
        }
#endregion
        /// <summary>
        /// Answers from the close prompts. In MapFileClosing's dirty-project branch, Yes saves
        /// first, No closes without saving and Cancel stops the close. In its clean-project branch,
        /// No stops the close and any other value closes.
        /// </summary>
        public enum UserWantsToSaveState { Yes, No, Cancel };
    }
}

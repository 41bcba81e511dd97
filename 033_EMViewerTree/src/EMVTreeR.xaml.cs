/*
 * Hosts the main mapping window: it builds the view model and a shared messenger, binds the docked
 * Project, Mapping, Edit Mapping and Results panels to it, and answers the view model's events
 * with file dialogs, message boxes and modal sub-dialogs. User answers go back either as view
 * model properties or as messenger notifications keyed by strings such as "SetTPMapName" and
 * "SetExternalFileName". Result data comes back as a DataSet whose tables are copied into
 * SpreadsheetGear WorkbookViews, one per result kind, with freeze panes, colours and number
 * formats. Per-sheet scroll rows are kept in fields and restored on each reload. The docking
 * layout is loaded from a file when the window loads and saved again when it closes.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Resources;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using EMViewerViewModel.ViewModel;
using LaunchPadUtility;
using LicenseManager;
using Microsoft.Win32;
using SpreadsheetGear;
using SpreadsheetGear.Data;
using SpreadsheetGear.Windows.Controls;
using Xceed.Wpf.AvalonDock.Layout;
using Xceed.Wpf.AvalonDock.Layout.Serialization;

namespace EMViewerTree
{
    /// <summary>
    /// Interaction logic for EMVTreeR.xaml
    /// </summary>
    public partial class EMVTreeR : Window
    {
        /// <summary>
        /// Created once in ConstructorCode before any handler is attached. Almost every handler
        /// below reads it or writes an answer onto it, and Window_Closing calls it without a null
        /// check.
        /// </summary>
        private MainWindowViewModel myMainVM = null;
        /// <summary>
        /// Shared by the view model, the tree controls and the pattern dialogs. The window sends on
        /// it with NotifyColleagues(key, value) and registers its own LoadData and cursor callbacks
        /// on it.
        /// </summary>
        private MvvmFoundation.Wpf.Messenger myMsg = null;
        /// <summary>
        /// Set by the field initializer, so it exists before the constructor body calls
        /// GetLocalStrings. The same instance is handed to the view model and to the dialogs, so
        /// strings loaded into it here are seen there too.
        /// </summary>
        private IStringMapper myStringMapper = StringMapperFactory.GetCurrentMapper();
        /// <summary>
        /// Each constructor makes its own copy. ConstructorCode reads its launch mode to choose the
        /// start-up path, and LoadProjectFromExteranlProduct writes the chosen file into it.
        /// </summary>
        private LaunchInfo myLaunchInfo = null;

        /// <summary>
        /// These eight fields remember, for each results sheet, the scroll row of pane index 2.
        /// ScrollChanged writes them and SetWBWithDataTable passes them back on the next reload, so
        /// a refreshed sheet reopens at the same place. ConstructorCode sets all of them to 3.
        /// </summary>
        int percentLastRow;
        int percentNLLastRow;
        int hoursLastRow;
        int costLaborLastRow;
        int costNonLaborRow;
        int costTotalRow;
        int wbsTotalLastRow;
        /// <summary>
        /// The Dev, Prod and OnS fiscal-year sheets are also reloaded with this value, but in
        /// ScrollChanged only the Wbs_Fiscal_Year sheet writes it.
        /// </summary>
        int wbsFiscalYearLastRow;

        /// <summary>
        /// Kept in fields as the exact delegate instances registered with the messenger in
        /// ConstructorCode.
        /// </summary>
        private Action delLoadData;
        private Action delWaitCursor;
        private Action delArrowCursor;

        /// <summary>
        /// Keys for the results sheets. tableNames is a SortedDictionary over this enum, so
        /// declaration order is its iteration order. Undefined has no entry and is the fallback
        /// when a worksheet name matches nothing.
        /// </summary>
        private enum TableNameEnum
        {
            Percent_Labor,
            Percent_Non_Labor,
            Hours,
            Cost_Labor,
            Cost_Non_Labor,
            Cost_Total,
            Wbs_Totals,
            Wbs_Fiscal_Year,
            Wbs_Fiscal_Year_Dev,
            Wbs_Fiscal_Year_Prod,
            Wbs_Fiscal_Year_OnS,
            Undefined,
        };

        /// <summary>
        /// Set to true only by the parameterless constructor. Both constructors set it after
        /// ConstructorCode returns, so while construction and any auto-launch are running it still
        /// holds its default of false. Dialog code reads it to decide whether to give the dialog an
        /// owner.
        /// </summary>
        public bool DialogShown { get; set; }

        /// <summary>
        /// Keyed by the internal table name at index 0 of tableNames. Each load or clear of a
        /// results grid adds the view under that key or replaces the old one.
        /// </summary>
        SortedDictionary<string, WorkbookView> WorkbookViewList = new SortedDictionary<string, WorkbookView>();
        /// <summary>
        /// Each value is a two-item list. Item 0 is the internal name, used to look up DataSet
        /// tables and WorkbookViewList keys. Item 1 is the localized worksheet name that the sheet
        /// tab shows and that ScrollChanged maps back from. Filled by GetLocalStrings.
        /// </summary>
        SortedDictionary<TableNameEnum, List<string>> tableNames = null;
 
        /// <summary>
        /// Created on the first Help click and then reused; WindowClosingCommon closes it.
        /// </summary>
        HelpWindow _helpWindow = null;

        /// <summary>
        /// GetLocalStrings has to run before ConstructorCode. The view model is built with the
        /// mapper, and any grid load during start-up looks up tableNames, which would still be
        /// null.
        /// </summary>
        public EMVTreeR()
        {
            this.InitializeComponent();

            myLaunchInfo = new LaunchInfo();
            GetLocalStrings();
            ConstructorCode(myLaunchInfo);
            DialogShown = true;
        }

        /// <summary>
        /// Same sequence as the parameterless constructor, but it works on a copy of the caller's
        /// launch info and ends with DialogShown false.
        /// </summary>
        public EMVTreeR(LaunchInfo launchInfo)
        {
            this.InitializeComponent();

            myLaunchInfo = new LaunchInfo(launchInfo);
            GetLocalStrings();
            ConstructorCode(myLaunchInfo);
            DialogShown = false;
        }

        /// <summary>
        /// Wires the whole window in a fixed order: first the panels are shown, then the messenger
        /// and view model are created, then the view model events are subscribed, then the child
        /// controls get their data contexts. After that the scroll rows are reset, the messenger
        /// callbacks registered and the menus enabled, and only at the end is the start-up action
        /// for the launch mode run. Events raised by that action can only reach handlers that are
        /// already attached.
        /// </summary>
        void ConstructorCode(LaunchInfo launchInfo)
        {            
            // Makes all four docked panels visible before the layout file, loaded later in
            // Window_Loaded, can replace them.
            Results.Show();
            Project.Show();
            Mapping.Show();
            EditMapping.Show();

            myMainVM = null;
            // The messenger is created before the view model because the view model constructor
            // takes it, together with the settings map from GetSettings, the application base
            // folder, the launch info and the mapper.
            myMsg = new MvvmFoundation.Wpf.Messenger();
            myMainVM = new EMViewerViewModel.ViewModel.MainWindowViewModel(this.GetSettings(), myMsg, AppDomain.CurrentDomain.BaseDirectory, launchInfo, myStringMapper);
            this.DataContext = myMainVM;

            // Handlers that ask the user something write the answer back onto the view model, for
            // example UserWantsToSaveMappingData or UserYes, instead of returning it. Handlers
            // that pick a file send the path through the messenger. UnHookEvents detaches only
            // part of this list.
            myMainVM.DisplayMessageEvent += HandleDisplayMessage;
            myMainVM.SelectProjectEvent += HandleGetUserToSelectProject;
            myMainVM.AskUserToConfirmMappingClearOrOverwrittenEvent += this.HandleConfirmMappingOverwritten;
            myMainVM.AskUserToSaveMappingEvent += this.HandleSaveDirtyProject;
            myMainVM.AskUserAboutCloseCurrentMapEvent += this.HandleCloseCurrentMap;
            myMainVM.GetExteranlProductFileEvent += this.HandleLoadProjectFromExternal;
            myMainVM.LaunchInfoChangeEvent += HandleLaunchInfoChange;
            myMainVM.GetNewTPMapFileNameEvent += this.HandleCreateNewTPMapEvent;
            myMainVM.SaveAsTPMapFileNameEvent += this.HandleSaveAsTPMapEvent;
            myMainVM.GetNewWbsFileNameEvent += this.HandleGetNewWbsFileName;
            myMainVM.GetExternalProductFileNameEvent += this.HandleGetExternalFileName;
            myMainVM.HideGenericCOsTabEvent += this.HandleHideGenericCOTab;
            myMainVM.SaveExternalProductFileNameEvent += this.HandleSaveExternalFileName;
            myMainVM.ExitAppEvent += this.ExitApp;
            myMainVM.ManageMenusEvent += ManageMenus;
            myMainVM.ExportResultDataToExcelEvent += ExportToExcel;
            myMainVM.ExportMappingDataToExcelEvent += ExportMappingToExcel;
            myMainVM.ExportWBSDataToExcelEvent += ExportWBSToExcel;
            myMainVM.ToggleShowHideZeroActEvent += ToggleShowHideZeroActs;
            myMainVM.SuspendGridUpdateEvent += ToggleSuspendGridUpdates;
            myMainVM.ToggleOptionsLogOnOffEvent += ToggleOptionsLogOnOff;
            myMainVM.AllowExitEvent += AllowExit;
            myMainVM.CloseApplicationMenuEvent += CloseAppMenu;
            myMainVM.LaunchCreatePatternEvent += this.HandleLaunchCreatePatternEvent;
            myMainVM.LaunchApplyPatternEvent += this.HandleLaunchApplyPatternEvent;
            myMainVM.LaunchApplyPatternNewEvent += this.HandleLaunchApplyPatternNewEvent;
            myMainVM.LaunchMappingWorksheetEvent += this.HandleLaunchMappingWorksheetEvent;
            myMainVM.LaunchEditMappingEvent += this.HandleLaunchEditMappingEvent;
            myMainVM.LaunchPercentDlgEvent += this.HandleLaunchPercentDlg;
            myMainVM.LaunchDetailedPercentDlgEvent += this.HandleLaunchDetailedPercentDlg;
            myMainVM.LaunchDetailedResPercentDlgEvent += this.HandleLaunchDetailedResPercentDlg;
            myMainVM.IncludeChildrenDlgEvent += this.HandleIncludeChildrenDlg;
            myMainVM.LaunchWbsCopyDlgEvent += this.HandleLaunchWbsCopyDlgEvent;
            myMainVM.ExportBelroTixDataEvent += this.HandleExportBelroTixData;
            myMainVM.LaunchSavePatternDlgEvent += this.HandleLaunchSavePatternDlg;

            // Child controls are found by their XAML name inside each docked panel. A control that
            // is not found is skipped without an error, so renaming one in XAML silently leaves it
            // without a data context.
            ProjectWin.DataContext = myMainVM;

            System.Windows.Controls.DataGrid projectData1 = ProjectWin.FindName("myDataGridInputs") as System.Windows.Controls.DataGrid;
            if (projectData1 != null)
            {
                // The three project grids are bound to separate view-model parts and locked
                // against editing and row insertion, so they only display data.
                projectData1.DataContext = myMainVM.tlbvm;
                projectData1.CanUserAddRows = false;
                projectData1.IsReadOnly = true;
            }
            System.Windows.Controls.DataGrid projectData2 = ProjectWin.FindName("myDataGridActivities") as System.Windows.Controls.DataGrid;
            if (projectData2 != null)
            {
                projectData2.DataContext = myMainVM.actInfo;
                projectData2.CanUserAddRows = false;
                projectData2.IsReadOnly = true;
            }
            System.Windows.Controls.DataGrid projectData3 = ProjectWin.FindName("myDataGridMetric") as System.Windows.Controls.DataGrid;
            if (projectData3 != null)
            {
                projectData3.DataContext = myMainVM.metricInfo;
                projectData3.CanUserAddRows = false;
                projectData3.IsReadOnly = true;
            }
            System.Windows.Controls.TextBlock projectNotes = ProjectWin.FindName("OneNote") as System.Windows.Controls.TextBlock;
            if (projectNotes != null)
            {
                projectNotes.DataContext = myMainVM.noteInfo;
            }

            MappingWin.DataContext = myMainVM;

            // Each mapping tree gets its own part of the view model as data context. It also gets
            // the shared messenger and the main view model, so it can send notifications and call
            // back into the mapper logic.
            PBSTree pbsTree = MappingWin.FindName("myTreeY") as PBSTree;
            if (pbsTree != null)
            {
                pbsTree.SetMessenger(myMsg);
                pbsTree.DataContext = myMainVM.tpSFvm;
                pbsTree.SetMapperViewModel(myMainVM);
            }

            GCOTree gcoTree = MappingWin.FindName("myGcoTreeX") as GCOTree;
            if (gcoTree != null)
            {
                gcoTree.DataContext = myMainVM.gcoVM;
                gcoTree.SetMapperViewModel(myMainVM, myMsg);
            }

            COTree coTree = MappingWin.FindName("myCOTreeX") as COTree;
            if (coTree != null)
            {
                coTree.SetMessenger(myMsg);
                coTree.DataContext = myMainVM.tpSFForCOvm;
                coTree.SetMapperViewModel(myMainVM);
            }

            WBSTree wbsTree = MappingWin.FindName("myTreeZ") as WBSTree;
            if (wbsTree != null)
            {
                wbsTree.DataContext = myMainVM.wbsVM;
                wbsTree.SetMessenger(myMsg);
                wbsTree.SetMapperViewModel(myMainVM);
            }

            // The Edit Mapping panel takes the view model through Initialize, not a DataContext.
            // newMyLoad later calls its Update or Clear.
            EditMappingWin.Initialize(myMainVM);

            ResultsWin.DataContext = myMainVM;

            // Starting scroll rows for every results sheet, used until ScrollChanged records a
            // real position.
            percentLastRow = 3;
            percentNLLastRow = 3;
            hoursLastRow = 3;
            costLaborLastRow = 3;
            costNonLaborRow = 3;
            costTotalRow = 3;
            wbsTotalLastRow = 3;
            wbsFiscalYearLastRow = 3;

            // Messenger callbacks: "LoadAssignmentDataToGrid" refreshes the results grids and
            // "WaitCursor"/"ArrowCursor" switch the busy cursor, so other components can trigger
            // them without a reference to this window.
            delLoadData = this.LoadData;
            myMsg.Register("LoadAssignmentDataToGrid", delLoadData);

            delWaitCursor = this.WaitCursor;
            myMsg.Register("WaitCursor", delWaitCursor);

            delArrowCursor = this.ArrowCursor;
            myMsg.Register("ArrowCursor", delArrowCursor);

            // The initial menu state comes from a CommandControl built from the view model's
            // install flag. Later updates arrive through ManageMenusEvent and go through the same
            // InternalManageMenus.
            CommandControl cc = new CommandControl(myMainVM.TruePlanningIsInstalled);
            InternalManageMenus(cc.GetAvailableMenuList());
            myMainVM.UpdateImageDirectory();

            // For an external-product launch, the product name is compared with two exact,
            // case-sensitive literals. Any other name starts nothing, and the window opens with no
            // auto-launch and no new WBS load.
            if (myLaunchInfo.curLaunchMode == LaunchInfo.LaunchMode.ExternalProduct)
            {
                if (myLaunchInfo.CurExternalProduct.Name == "TPQDV")
                {
                    myMainVM.RunQDVAutoLaunch();
                }
                else if (myLaunchInfo.CurExternalProduct.Name == "TruePlanning")
                {
                    myMainVM.RunTruePlanningAutoLaunch();
                }
            }
            else if (myLaunchInfo.curLaunchMode == LaunchInfo.LaunchMode.CommandLine)
            {
                myMainVM.RunCommandLineLaunch();
            }
            else
            {
                // Any launch mode other than external product or command line falls through to
                // loading a new WBS.
                myMainVM.LoadNewWbsHandler();
            }
        }

        /// <summary>
        /// Removes the view model subscriptions made in ConstructorCode before the window closes,
        /// but not all of them. The export, pattern, mapping worksheet, edit mapping, WBS copy and
        /// BelroTix handlers stay attached.
        /// </summary>
        public void UnHookEvents()
        {
            if (myMainVM != null)
            {
                myMainVM.DisplayMessageEvent -= HandleDisplayMessage;
                myMainVM.SelectProjectEvent -= HandleGetUserToSelectProject;
                myMainVM.AskUserToConfirmMappingClearOrOverwrittenEvent -= this.HandleConfirmMappingOverwritten;
                myMainVM.AskUserToSaveMappingEvent -= this.HandleSaveDirtyProject;
                myMainVM.AskUserAboutCloseCurrentMapEvent -= this.HandleCloseCurrentMap;
                myMainVM.GetExteranlProductFileEvent -= this.HandleLoadProjectFromExternal;
                myMainVM.LaunchInfoChangeEvent -= HandleLaunchInfoChange;
                myMainVM.GetNewTPMapFileNameEvent -= this.HandleCreateNewTPMapEvent;
                myMainVM.SaveAsTPMapFileNameEvent -= this.HandleSaveAsTPMapEvent;
                myMainVM.GetNewWbsFileNameEvent -= this.HandleGetNewWbsFileName;
                myMainVM.GetExternalProductFileNameEvent -= this.HandleGetExternalFileName;
                myMainVM.HideGenericCOsTabEvent -= this.HandleHideGenericCOTab;
                myMainVM.SaveExternalProductFileNameEvent -= this.HandleSaveExternalFileName;
                myMainVM.ExitAppEvent -= this.ExitApp;
                myMainVM.ManageMenusEvent -= ManageMenus;
                myMainVM.ToggleShowHideZeroActEvent -= ToggleShowHideZeroActs;
                myMainVM.SuspendGridUpdateEvent -= ToggleSuspendGridUpdates;
                myMainVM.ToggleOptionsLogOnOffEvent -= ToggleOptionsLogOnOff;
                myMainVM.AllowExitEvent -= AllowExit;
                myMainVM.CloseApplicationMenuEvent -= CloseAppMenu;
            }
            if (myMainVM != null)
            {
                myMainVM.LaunchPercentDlgEvent -= this.HandleLaunchPercentDlg;
                myMainVM.LaunchDetailedPercentDlgEvent -= this.HandleLaunchDetailedPercentDlg;
                myMainVM.LaunchDetailedResPercentDlgEvent -= this.HandleLaunchDetailedResPercentDlg;
                myMainVM.IncludeChildrenDlgEvent -= this.HandleIncludeChildrenDlg;
                myMainVM.LaunchSavePatternDlgEvent -= this.HandleLaunchSavePatternDlg;
            }
        }
        
        /// <summary>
        /// Copies every string of the window's resource set into the shared mapper, then builds
        /// tableNames using localized sheet names taken from that mapper. The lookup uses the
        /// current UI culture, and the two true flags let the resource manager create the set if
        /// needed and fall back to parent cultures.
        /// </summary>
        private void GetLocalStrings()
        {
            ResourceManager myManager = new System.Resources.ResourceManager("EMViewerTree.LocalResources.EMVTreeRes", typeof(EMVTreeR).Assembly);

            using (System.Resources.ResourceSet resourceSet = myManager.GetResourceSet(System.Threading.Thread.CurrentThread.CurrentUICulture, true, true))
            {
                foreach (System.Collections.DictionaryEntry entry in resourceSet)
                {
                    myStringMapper.SetValue(entry.Key.ToString(), entry.Value.ToString());
                }
            }

            // The internal names are fixed and do not follow the enum spelling exactly. For
            // example, Cost_Non_Labor maps to "Cost_NonLabor" and Wbs_Fiscal_Year to
            // "Wbs_FiscalYear". Whatever builds the DataSet must use these exact table names, or
            // ds.Tables returns nothing for that sheet.
            tableNames = new SortedDictionary<TableNameEnum, List<string>>();
            tableNames.Add(TableNameEnum.Percent_Labor, new List<string>() { "Percent_Labor", myStringMapper.GetValue("WkBk_Percent_Labor") });
            tableNames.Add(TableNameEnum.Percent_Non_Labor, new List<string>() { "Percent_Non_Labor", myStringMapper.GetValue("WkBk_Percent_Non_Labor") });
            tableNames.Add(TableNameEnum.Hours, new List<string>() { "Hours", myStringMapper.GetValue("WkBk_Hours") });
            tableNames.Add(TableNameEnum.Cost_Labor, new List<string>() { "Cost_Labor", myStringMapper.GetValue("WkBk_Cost_Labor") });
            tableNames.Add(TableNameEnum.Cost_Non_Labor, new List<string>() { "Cost_NonLabor", myStringMapper.GetValue("WkBk_Cost_Non_Labor") });
            tableNames.Add(TableNameEnum.Cost_Total, new List<string>() { "Cost_Total", myStringMapper.GetValue("WkBk_Cost_Total") });
            tableNames.Add(TableNameEnum.Wbs_Totals, new List<string>() { "Wbs_Totals", myStringMapper.GetValue("WkBk_Wbs_Totals") });
            tableNames.Add(TableNameEnum.Wbs_Fiscal_Year, new List<string>() { "Wbs_FiscalYear", myStringMapper.GetValue("WkBk_Wbs_FiscalYear") });
            tableNames.Add(TableNameEnum.Wbs_Fiscal_Year_Dev, new List<string>() { "Wbs_FY_Dev", myStringMapper.GetValue("WkBk_Wbs_FY_Dev") });
            tableNames.Add(TableNameEnum.Wbs_Fiscal_Year_Prod, new List<string>() { "Wbs_FY_Prod", myStringMapper.GetValue("WkBk_Wbs_FY_Prod") });
            tableNames.Add(TableNameEnum.Wbs_Fiscal_Year_OnS, new List<string>() { "Wbs_FY_OnS", myStringMapper.GetValue("WkBk_Wbs_FY_OnS") });
        }

        /// <summary>
        /// Returns the internal name, or an empty string for a key without an entry, which in
        /// practice means Undefined.
        /// </summary>
        private string GetTableNameFromEnum(TableNameEnum tne)
        {
            string retVal = string.Empty;

            if (tableNames.Keys.Contains(tne))
            {
                retVal = tableNames[tne][0];
            }

            return retVal;
        }

        /// <summary>
        /// Returns the localized sheet name, or an empty string for a key without an entry.
        /// </summary>
        private string GetWorksheetNameEnum(TableNameEnum tne)
        {
            string retVal = string.Empty;
            
            if (tableNames.Keys.Contains(tne))
            {
                retVal = tableNames[tne][1];
            }

            return retVal;
        }

        /// <summary>
        /// Reverse lookup from a sheet's tab name, using case-sensitive string equality. The loop
        /// does not stop at the first hit, so if two entries share a localized name, the later one
        /// in enum order wins. No match gives Undefined.
        /// </summary>
        private TableNameEnum GetTableNameEnumFromWorksheetName(string name)
        {
            TableNameEnum retVal = TableNameEnum.Undefined;
            foreach (KeyValuePair<TableNameEnum, List<string>> kvp in tableNames)
            {
                if (name == kvp.Value[1])
                {
                    retVal = kvp.Key;
                }
            }

            return retVal;
        }
        
        /// <summary>
        /// Builds the name-to-value map handed to the view model. It first adds every setting's
        /// declared default value as a string, then overwrites ShowZeroActs, SuspendGridUpdate and
        /// Log with their current saved values, so only those three reflect the user's choices.
        /// </summary>
        private SortedDictionary<string, string> GetSettings()
        {
            SortedDictionary<string, string> retVal = new SortedDictionary<string, string>();

            foreach (SettingsProperty property in Properties.Settings.Default.Properties)
            {
                retVal.Add(property.Name, property.DefaultValue.ToString());
            }

            // ShowZeroActs
            string p = Properties.Settings.Default.ShowZeroActs;
            retVal["ShowZeroActs"] = p;

            p = Properties.Settings.Default.SuspendGridUpdate;
            retVal["SuspendGridUpdate"] = p;

            p = Properties.Settings.Default.Log;
            retVal["Log"] = p;

            return retVal;
        }

        /// <summary>
        /// Shared error path for the handlers' catch blocks. It always uses an error icon and the
        /// localized title.
        /// </summary>
        private void DisplayMessage(string msg)
        {
            MessageBoxButton but = MessageBoxButton.OK;
            MessageBoxImage img = MessageBoxImage.Error;
            MessageBox.Show(msg, myStringMapper.GetValue("Msg_DisplayMessageTitle"), but, img);
        }

        /// <summary>
        /// Replaces the docking layout from a saved file. If the file is missing or empty, the
        /// current layout stays.
        /// </summary>
        public void LoadLayout(bool isPriceDefault)
        {
            string file = GetLayouFile(isPriceDefault);

            if (System.IO.File.Exists(file) == true)
            {
                // Can't load empty layout file.
                if (String.IsNullOrEmpty(System.IO.File.ReadAllText(file)))
                    return;

                // Deserializing creates new LayoutAnchorable objects, so the Project, Results,
                // Mapping and EditMapping fields have to be re-pointed right afterwards, or the
                // menu handlers would show stale panels.
                using (var reader = new System.IO.StreamReader(file))
                {
                    var deserializer = new XmlLayoutSerializer(dockingManager);
                    deserializer.Deserialize(reader);
                    SyncDockDataToWindows();
                }
            }
        }

        /// <summary>
        /// Asks the view model for the layout file name. If that file does not exist, it uses the
        /// default-layout name instead. The result can still be a missing file, which LoadLayout
        /// checks for.
        /// </summary>
        string GetLayouFile(bool isPriceDefault)
        {
            string retVal = myMainVM.GetWindowsLayoutFileName(isPriceDefault, Properties.Resources.PriceTMWindowsLocation);
            if (!System.IO.File.Exists(retVal))
            {
                retVal = myMainVM.GetWindowsLayoutFileName(true, Properties.Resources.PriceTMWindowsLocation);
            }

            return retVal;
        }

        /// <summary>
        /// Matches panels by their fixed English titles. If no panel has a given title, the field
        /// keeps its old object. If several match, the last one found wins.
        /// </summary>
        private void SyncDockDataToWindows()
        {
            foreach (LayoutAnchorable la in dockingManager.Layout.Descendents().OfType<LayoutAnchorable>().Where(lc => lc.Title == "Project"))
            {
                Project = la;
            }
            foreach (LayoutAnchorable la in dockingManager.Layout.Descendents().OfType<LayoutAnchorable>().Where(lc => lc.Title == "Results"))
            {
                Results = la;
            }
            foreach (LayoutAnchorable la in dockingManager.Layout.Descendents().OfType<LayoutAnchorable>().Where(lc => lc.Title == "Mapping Assignment Window"))
            {
                Mapping = la;
            }
            foreach (LayoutAnchorable la in dockingManager.Layout.Descendents().OfType<LayoutAnchorable>().Where(lc => lc.Title == "Edit Mapping Window"))
            {
                EditMapping = la;
            }
        }

        /// <summary>
        /// Always writes to the file name the view model returns for false with no default
        /// location, creating the folder first if needed. Any existing file is overwritten, and
        /// Window_Loaded reads the same file on the next start.
        /// </summary>
        private void StoreLayout()
        {
            string file = myMainVM.GetWindowsLayoutFileName(false, null);
            string dir = System.IO.Path.GetDirectoryName(file);
            
            if (!System.IO.Directory.Exists(dir))
            {
                System.IO.Directory.CreateDirectory(dir);
            }

            using (var writer = new System.IO.StreamWriter(file))
            {
                var serializer = new XmlLayoutSerializer(dockingManager);
                serializer.Serialize(writer);
            }
        }

        /// <summary>
        /// These menu handlers re-show a docked panel through its field, which
        /// SyncDockDataToWindows keeps pointed at the live panel after a layout load.
        /// </summary>
        private void DisplayMappingWindow(object sender, RoutedEventArgs e)
        {
            this.Mapping.Show();
        }

        private void DisplayProjectWindow(object sender, RoutedEventArgs e)
        {
            this.Project.Show();
        }

        private void DisplayResultsWindow(object sender, RoutedEventArgs e)
        {
            this.Results.Show();
        }

        private void DisplayEditMappingsWindow(object sender, RoutedEventArgs e)
        {
            this.EditMapping.Show();
        }

        /// <summary>
        /// Loads the default layout by passing true. It stays in effect until the window closes,
        /// when StoreLayout saves it as the user layout.
        /// </summary>
        private void ResetPriceWorkspace(object sender, RoutedEventArgs e)
        {
            LoadLayout(true);
        }

        /// <summary>
        /// Shows the project picker modally with a SelectProjectViewModel built on the main view
        /// model, logging each step. When DialogShown is true the application main window becomes
        /// the owner.
        /// </summary>
        private void SelectProject()
        {
            myMainVM.LogMessage("Start " + this.ToString() + "MenuOpenClicked");
            myMainVM.LogMessage("About to create SelectProjectViewModel");
            SelectProjectViewModel vm = new SelectProjectViewModel(myMainVM);
            myMainVM.LogMessage("Created SelectedProjectViewModel");
            SelectProject dlg = null;
            // For modal dialog, set owner
            if (DialogShown)
            {
                dlg = new SelectProject(Application.Current.MainWindow);
            }
            else
            {
                dlg = new SelectProject(null);
            }

            dlg.DataContext = vm;
            // Open the dialog box modally 
            myMainVM.LogMessage("About to show select project dialog");
            dlg.ShowDialog();
            myMainVM.LogMessage("Back from select project dialog");

            object result = dlg.SelectedProject;
            myMainVM.LogMessage("Selected project = " + dlg.SelectedProject);
            dlg = null;
            myMainVM.LogMessage("End " + this.ToString() + "MenuOpenClicked");
            // Brings this window back to the front after the modal picker closes.
            this.Activate();
        }

        /// <summary>
        /// Closes the ribbon application menu drop-down when the view model asks. If the named menu
        /// is not found, nothing happens.
        /// </summary>
        private void CloseAppMenu(object sender, EventArgs e)
        {
            Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenu appMenu = this.FindName("appMenu") as Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenu;
            if (appMenu != null)
            {
                appMenu.IsDropDownOpen = false;
            }
        }
        
        /// <summary>
        /// Messages containing a fixed English phrase open a non-modal CustomMessageBox titled as
        /// an import error. That box gets a log folder under the user's Personal (Documents) folder
        /// and the current Log setting, read with Convert.ToBoolean. All other messages use a plain
        /// message box.
        /// </summary>
        private void HandleDisplayMessage(object sender, MainWindowViewModel_DisplayMsgEventArgs e)
        {
            if (e.Msg.Contains("Click the link below to open"))
            {
                bool log = Convert.ToBoolean(Properties.Settings.Default.Log);
                string title = "Import Error";
                string path = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "TrueMapperLog");

                CustomMessageBox cmb = new CustomMessageBox(title, e.Msg, path, log);
                cmb.Show();
            }
            else
            {
                MessageBox.Show(e.Msg);
            }
        }

        private void HandleGetUserToSelectProject(object sender, MainWindowViewModel_GetUserToSelectProject e)
        {
            this.SelectProject();
        }

        /// <summary>
        /// Answers the save prompt through UserWantsToSaveMappingData. If the save command can run,
        /// Yes, No and Cancel map straight to the three states. If it cannot, the user only chooses
        /// between continuing without saving (OK gives No) and stopping (Cancel).
        /// </summary>
        private void HandleSaveDirtyProject(object sender, EventArgs e)
        {
            if (myMainVM.CommonCommandControl.CanRunCommand(CommandControl.Commands.SaveTPMap))
            {
                MessageBoxButton but = MessageBoxButton.YesNoCancel;
                MessageBoxImage img = MessageBoxImage.Question;

                MessageBoxResult result = MessageBox.Show(myStringMapper.GetValue("Msg_SaveMappingFile"), myStringMapper.GetValue("Msg_SaveMappingFileTitle"), but, img);

                if (result == MessageBoxResult.Yes)
                {
                    myMainVM.UserWantsToSaveMappingData = MainWindowViewModel.UserWantsToSaveState.Yes;
                }
                else if (result == MessageBoxResult.No)
                {
                    myMainVM.UserWantsToSaveMappingData = MainWindowViewModel.UserWantsToSaveState.No;
                }
                else
                {
                    myMainVM.UserWantsToSaveMappingData = MainWindowViewModel.UserWantsToSaveState.Cancel;
                }
            }
            else
            {
                MessageBoxButton but = MessageBoxButton.OKCancel;
                MessageBoxImage img = MessageBoxImage.Question;

                MessageBoxResult result = MessageBox.Show(myStringMapper.GetValue("Msg_SaveMappingFileInvalidState"), myStringMapper.GetValue("Msg_SaveMappingFileTitle"), but, img);

                if (result == MessageBoxResult.OK)
                {
                    myMainVM.UserWantsToSaveMappingData = MainWindowViewModel.UserWantsToSaveState.No;
                }
                else
                {
                    myMainVM.UserWantsToSaveMappingData = MainWindowViewModel.UserWantsToSaveState.Cancel;
                }
            }
        }

        /// <summary>
        /// Writes UserWantsToClearOrOverwriteTheMappings only for Yes or No. Any other result
        /// leaves the property at its previous value.
        /// </summary>
        private void HandleConfirmMappingOverwritten(object sender, EventArgs e)
        {
            MessageBoxButton but = MessageBoxButton.YesNo;
            MessageBoxImage img = MessageBoxImage.Question;
            MessageBoxResult result = MessageBox.Show(myStringMapper.GetValue("Msg_ConfirmMappingOverwritten"), myStringMapper.GetValue("Msg_ConfirmMappingOverwrittenTitle"), but, img);

            if (result == MessageBoxResult.Yes)
            {
                myMainVM.UserWantsToClearOrOverwriteTheMappings = true;
            }
            else if (result == MessageBoxResult.No)
            {
                myMainVM.UserWantsToClearOrOverwriteTheMappings = false;
            }
        }

        /// <summary>
        /// Yes and No map to the Yes and No save states. Any other result leaves
        /// UserWantsToSaveMappingData unchanged.
        /// </summary>
        private void HandleCloseCurrentMap(object sender, EventArgs e)
        {
            MessageBoxButton but = MessageBoxButton.YesNo;
            MessageBoxImage img = MessageBoxImage.Question;
            MessageBoxResult result = MessageBox.Show(myStringMapper.GetValue("Msg_CloseCurrentMapFile"), myStringMapper.GetValue("Msg_CloseCurrentMapFileTitle"), but, img);

            if (result == MessageBoxResult.Yes)
            {
                myMainVM.UserWantsToSaveMappingData = MainWindowViewModel.UserWantsToSaveState.Yes;
            }
            else if (result == MessageBoxResult.No)
            {
                myMainVM.UserWantsToSaveMappingData = MainWindowViewModel.UserWantsToSaveState.No;
            }
        }

        private void HandleLoadProjectFromExternal(object sender, MainWindowViewModel_GetExternalProductFile e)
        {
            LoadProjectFromExteranlProduct(e.Msg);
        }

        /// <summary>
        /// The list must hold exactly four entries, in order: product name, default file name,
        /// executable path, extension. For example, name "X", default "Model" and extension "abc"
        /// give a proposed file "Model.abc", default extension ".abc" and filter "X |*.abc". Any
        /// other count throws with a localized message.
        /// </summary>
        private void LoadProjectFromExteranlProduct(List<string> fileDescriptionData)
        {
            if (fileDescriptionData.Count() != 4)
            {
                throw new Exception(myStringMapper.GetValue("Err_InvalidExtProdDescriptors"));
            }

            string extProdName = fileDescriptionData[0];
            string defFileName = fileDescriptionData[1];
            string exePath = fileDescriptionData[2];
            string extension = fileDescriptionData[3];
            string fileName = string.Empty;

            Microsoft.Win32.OpenFileDialog dlg = new Microsoft.Win32.OpenFileDialog();
            dlg.FileName = string.Format("{0}.{1}", defFileName, extension);
            dlg.DefaultExt = string.Format(".{0}", extension);
            dlg.Filter =  string.Format("{0} |*.{1}", extProdName, extension);
            dlg.CheckFileExists = true;

            bool? result = null;
            // When DialogShown is true, the dialog is owned by this window's Owner; otherwise it
            // has no owner.
            if (DialogShown)
            {
                result = dlg.ShowDialog(this.Owner);
            }
            else
            {
                result = dlg.ShowDialog();
            }

            if (result == true)
            {
                try
                {
                    this.Cursor = Cursors.Wait;
                    fileName = dlg.FileName;

                    // The launch info is updated before the messenger notification, so whatever
                    // handles "ProcessExternalFile" can already read the new file from it.
                    // Exceptions thrown by those handlers are caught below and shown in full.
                    myLaunchInfo.LaunchFileName = fileName;
                    myLaunchInfo.TargetFile = fileName;

                    myMsg.NotifyColleagues("ProcessExternalFile", fileName);

                    this.Cursor = Cursors.Arrow;
                }
                catch (Exception ex)
                {
                    DisplayMessage(ex.ToString());
                    this.Cursor = Cursors.Arrow;
                }
            }
        }

        /// <summary>
        /// Shows a fixed English notice and changes nothing else.
        /// </summary>
        private void HandleLaunchInfoChange(object sender, MainWindowViewModel_LaunchInfoChange e)
        {
            MessageBox.Show("LaunchInfo Change event fired");
        }

        /// <summary>
        /// Modal; once it returns, the entered percent and the cancel flag are copied onto the view
        /// model.
        /// </summary>
        private void HandleLaunchPercentDlg(object sender, MapperViewModel_LaunchPercentDlgEventArgs e)
        {
            ActivityPercentage dlg = new ActivityPercentage(Application.Current.MainWindow);
            dlg.ShowDialog();

            myMainVM.latestPercent = dlg.PercentValue;
            myMainVM.UserCancledPercentAssignment = dlg.UserCanceled;
        }

        /// <summary>
        /// Parses with the current culture. Null, empty or unparseable text gives 0, so "12.5"
        /// becomes 12.5 under an invariant-style culture and "abc" becomes 0.
        /// </summary>
        private static double GetDoubleFromString(string val)
        {
            double number;
            if (!double.TryParse(val, out number))
            {
                number = 0;
            }

            return number;
        }

        /// <summary>
        /// The dialog edits its own view model. After ShowDialog returns, the labor percent, labor
        /// hours and non-labor percent text is turned into numbers with GetDoubleFromString, so a
        /// blank field reaches the main view model as 0 and not as an error.
        /// </summary>
        private void HandleLaunchDetailedPercentDlg(object sender, MapperViewModel_LaunchDetailedPercentDlgEventArgs e)
        {
            DetailedActivityAssignmentDlgViewModel vm = new DetailedActivityAssignmentDlgViewModel(myStringMapper);
            vm.ResourceInfo = e.Msg;

            DetailedActivityPercentage dlg = new DetailedActivityPercentage(vm, myStringMapper, Application.Current.MainWindow);
            dlg.ShowDialog();

            myMainVM.latestLaborPercent = GetDoubleFromString(vm.PercentLabor);
            myMainVM.latestLaborHours = GetDoubleFromString(vm.HoursLabor);
            myMainVM.latestNonLaborPercent = GetDoubleFromString(vm.PercentNonLabor);
            myMainVM.latestLaborHoursSpecified = vm.HoursSpecified;

            myMainVM.UserCancledPercentAssignment = dlg.UserCanceled;
        }

        /// <summary>
        /// Same hand-back as the detailed activity dialog, but through the resource dialog, whose
        /// constructor does not take the string mapper.
        /// </summary>
        private void HandleLaunchDetailedResPercentDlg(object sender, MapperViewModel_LaunchDetailedResPercentDlgEventArgs e)
        {
            DetailedActivityAssignmentDlgViewModel vm = new DetailedActivityAssignmentDlgViewModel(myStringMapper);
            vm.ResourceInfo = e.Msg;

            DetailedResourcePercentage dlg = new DetailedResourcePercentage(vm, Application.Current.MainWindow);
            dlg.ShowDialog();

            myMainVM.latestLaborPercent = GetDoubleFromString(vm.PercentLabor);
            myMainVM.latestLaborHours = GetDoubleFromString(vm.HoursLabor);
            myMainVM.latestNonLaborPercent = GetDoubleFromString(vm.PercentNonLabor);
            myMainVM.latestLaborHoursSpecified = vm.HoursSpecified;

            myMainVM.UserCancledPercentAssignment = dlg.UserCanceled;
        }

        /// <summary>
        /// Any answer other than Yes, including closing the box, sets UserYes to false.
        /// </summary>
        public void HandleIncludeChildrenDlg(object sender, MapperViewModel_IncludeChildrenDlgEventArgs e)
        {
            MessageBoxButton but = MessageBoxButton.YesNo;
            MessageBoxImage img = MessageBoxImage.Question;

            MessageBoxResult result = MessageBox.Show(myStringMapper.GetValue("Msg_IncludeChildrenInAssignement"), myStringMapper.GetValue("Msg_IncludeChildrenInAssignementTitle"), but, img);

            if (result == MessageBoxResult.Yes)
            {
                myMainVM.UserYes = true;
            }
            else
            {
                myMainVM.UserYes = false;
            }
        }

        /// <summary>
        /// Copies PatternName from the dialog after it closes, whatever button closed it.
        /// </summary>
        private void HandleLaunchSavePatternDlg(object sender, MapperViewModel_LaunchSavePatternDlgEventArgs e)
        {
            SavePattern dlg = new SavePattern(Application.Current.MainWindow);
            
            dlg.DataContext = myMainVM;

            dlg.ShowDialog();
            myMainVM.PatternName = dlg.PatternName;
        }

        /// <summary>
        /// Always sends "SetTPMapName": the chosen path when the user confirms, or an empty string
        /// when the dialog is cancelled. Overwriting an existing file asks first, and the folder
        /// must exist.
        /// </summary>
        public void HandleCreateNewTPMapEvent(object sender, MainWindowViewModel_GetNewTPMapFileNameEventArgs e)
        {
            string fileName = string.Empty;

            Microsoft.Win32.SaveFileDialog dlg = new Microsoft.Win32.SaveFileDialog();
            dlg.FileName = e.Msg;
            dlg.DefaultExt = myStringMapper.GetValue("Msg_TrueMapperFileExtension");
            dlg.Filter = myStringMapper.GetValue("Msg_TrueMapperFileFilter");
            dlg.CheckFileExists = false;
            dlg.CheckPathExists = true;
            dlg.OverwritePrompt = true;

            bool? result = dlg.ShowDialog();

            if (result == true)
            {
                fileName = dlg.FileName;
                myMsg.NotifyColleagues("SetTPMapName", fileName);
            }
            else
            {
                myMsg.NotifyColleagues("SetTPMapName", string.Empty);
            }
        }

        /// <summary>
        /// Same contract as HandleCreateNewTPMapEvent: the messenger always gets either the new
        /// path or an empty string.
        /// </summary>
        public void HandleSaveAsTPMapEvent(object sender, MainWindowViewModel_SaveAsTPMapFileNameEventArgs e)
        {
            Microsoft.Win32.SaveFileDialog dlg = new Microsoft.Win32.SaveFileDialog();
            dlg.FileName = e.Msg;
            dlg.DefaultExt = myStringMapper.GetValue("Msg_TrueMapperFileExtension");
            dlg.Filter = myStringMapper.GetValue("Msg_TrueMapperFileFilter");
            dlg.CheckFileExists = false;
            dlg.CheckPathExists = true;
            dlg.OverwritePrompt = true;

            bool? result = dlg.ShowDialog();

            if (result == true)
            {
                myMsg.NotifyColleagues("SetTPMapName", dlg.FileName);
            }
            else
            {
                myMsg.NotifyColleagues("SetTPMapName", string.Empty);
            }
        }

        /// <summary>
        /// Sends "SetNewWbsFileName" only when a file is picked. A cancel sends nothing, unlike the
        /// map-name dialogs.
        /// </summary>
        public void HandleGetNewWbsFileName(object sender, MainwindowViewModel_GetNewWbsFileNameEventArgs e)
        {
            string fileName = string.Empty;

            Microsoft.Win32.OpenFileDialog dlg = new Microsoft.Win32.OpenFileDialog();
            dlg.FileName = e.Msg;
            dlg.DefaultExt = myStringMapper.GetValue("Msg_ExcelDefaultExtension");
            dlg.Filter = myStringMapper.GetValue("Msg_ExcelFilter");

            bool? result = null;
            if (DialogShown)
            {
                result = dlg.ShowDialog(this.Owner);
            }
            else
            {
                result = dlg.ShowDialog();
            }

            if (result == true)
            {
                try
                {
                    this.Cursor = Cursors.Wait;
                    fileName = dlg.FileName;
                    myMsg.NotifyColleagues("SetNewWbsFileName", fileName);
                    this.Cursor = Cursors.Arrow;
                }
                catch (Exception ex)
                {
                    DisplayMessage(ex.ToString());
                    this.Cursor = Cursors.Arrow;
                }
            }
        }

        /// <summary>
        /// Returns at once if the event has no product description. Otherwise it builds the open
        /// dialog from the product's name, default name and extension, in the same format as
        /// LoadProjectFromExteranlProduct.
        /// </summary>
        public void HandleGetExternalFileName(object sender, MainWindowViewModel_GetExternalProductFileNameEventArgs e)
        {
            ExternalProduct ep = e.ep;

            if (ep == null)
            {
                return;
            }

            string extProdName = ep.Name;
            string defFileName = ep.DefaultName;
            string exePath = ep.ExePath;
            string extension = ep.Extension;
            string fileName = string.Empty;

            Microsoft.Win32.OpenFileDialog dlg = new Microsoft.Win32.OpenFileDialog();
            dlg.FileName = string.Format("{0}.{1}", defFileName, extension);
            dlg.DefaultExt = string.Format(".{0}", extension);
            dlg.Filter = string.Format("{0} |*.{1}", extProdName, extension);
            dlg.CheckFileExists = true;

            // Prompt to open a previously existing file!
            bool? result = null;
            if (DialogShown)
            {
                result = dlg.ShowDialog(this.Owner);
            }
            else
            {
                result = dlg.ShowDialog();
            }

            if (result == true)
            {
                try
                {
                    this.Cursor = Cursors.Wait;
                    fileName = dlg.FileName;
                    myMsg.NotifyColleagues("SetExternalFileName", fileName);
                    this.Cursor = Cursors.Arrow;
                }
                catch (Exception ex)
                {
                    DisplayMessage(ex.ToString());
                    this.Cursor = Cursors.Arrow;
                }
            }
            else // Cancel button clicked -- none file picked
            {
                // On cancel, an empty "SetExternalFileName" notification is still sent, so
                // receivers always get a reply from the open dialog.
                try
                {
                    this.Cursor = Cursors.Wait;
                    fileName = dlg.FileName;
                    myMsg.NotifyColleagues("SetExternalFileName", string.Empty);
                    this.Cursor = Cursors.Arrow;
                }
                catch (Exception ex)
                {
                    DisplayMessage(ex.ToString());
                    this.Cursor = Cursors.Arrow;
                }
            }
        }

        /// <summary>
        /// Save-side counterpart of HandleGetExternalFileName. It prompts before creating or
        /// overwriting a file, and on cancel it sends nothing.
        /// </summary>
        public void HandleSaveExternalFileName(object sender, MainWindowViewModel_SaveExternalProductFileNameEventArgs e)
        {
            ExternalProduct ep = e.ep;

            if (ep == null)
            {
                return;
            }

            string extProdName = ep.Name;
            string defFileName = ep.DefaultName;
            string exePath = ep.ExePath;
            string extension = ep.Extension;
            string fileName = string.Empty;

            Microsoft.Win32.SaveFileDialog dlg = new Microsoft.Win32.SaveFileDialog();
            dlg.FileName = string.Format("{0}.{1}", defFileName, extension);
            dlg.DefaultExt = string.Format(".{0}", extension);
            dlg.Filter = string.Format("{0} |*.{1}", extProdName, extension);
            dlg.CreatePrompt = true;
            dlg.OverwritePrompt = true;

            bool? result = dlg.ShowDialog();
            if (result == true)
            {
                try
                {
                    this.Cursor = Cursors.Wait;
                    fileName = dlg.FileName;
                    myMsg.NotifyColleagues("SetExternalFileName", fileName);
                    this.Cursor = Cursors.Arrow;
                }
                catch (Exception ex)
                {
                    DisplayMessage(ex.ToString());
                    this.Cursor = Cursors.Arrow;
                }
            }
        }

        /// <summary>
        /// Hidden keeps the tab's layout space, while Visible restores it. Whatever bHide is, the
        /// "Tab_CO" tab is then selected.
        /// </summary>
        public void HandleHideGenericCOTab(object sender, MainWindowViewModel_HideGenericCOsTabEventArgs e)
        {
            bool bHide = e.Hide;

            System.Windows.Controls.TabItem tab = MappingWin.FindName("Tab_Global") as System.Windows.Controls.TabItem;
            if (tab != null)
            {
                if (bHide == true)
                {
                    tab.Visibility = System.Windows.Visibility.Hidden;
                }
                else
                {
                    tab.Visibility = System.Windows.Visibility.Visible;
                }
            }

            System.Windows.Controls.TabItem tabGen = MappingWin.FindName("Tab_CO") as System.Windows.Controls.TabItem;
            if (tabGen != null)
            {
                tabGen.IsSelected = true;
            }
        }      
        
        /// <summary>
        /// Close raises Window_Closing, so the save check and cleanup there still run and can
        /// cancel the exit.
        /// </summary>
        public void ExitApp(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Order matters: the layout is saved while the docking manager is intact, then the
        /// external application is closed through the view model, and then the handlers are
        /// detached. Setting CloseWindow before Close lets the help window know this is a real
        /// close.
        /// </summary>
        void WindowClosingCommon()
        {
            StoreLayout();
            myMainVM.CloseTruePlanning();
            UnHookEvents();

            if (_helpWindow != null)
            {
                _helpWindow.CloseWindow = true;
                _helpWindow.Close();
            }
        }

        /// <summary>
        /// The pattern tree is bound to a pattern WBS tree from the view model, and the generic
        /// tree shares gcoVM with the main mapping panel. The dialog is modal and returns nothing
        /// here.
        /// </summary>
        private void HandleLaunchCreatePatternEvent(object sender, EventArgs e)
        {
            PatternCreate dlg = new PatternCreate(Application.Current.MainWindow);
            dlg.myTreeCopy.SetMapperViewModel(myMainVM);
            dlg.myTreeCopy.SetMessenger(myMsg);
            dlg.myTreeCopy.SetMapperViewModel(myMainVM);
            dlg.myTreeCopy.DataContext = myMainVM.GetPatternWbsTree();

            dlg.myGOTree.DataContext = myMainVM.gcoVM;
            dlg.myGOTree.SetMapperViewModel(myMainVM, myMsg);

            dlg.ShowDialog();
        }

        /// <summary>
        /// Binds the WBS copy tree to the live wbsVM, so changes made in the dialog act on the same
        /// view model as the main WBS tree. The other tree gets a separate PBS view model for WBS
        /// copying.
        /// </summary>
        private void HandleLaunchApplyPatternEvent(object sender, EventArgs e)
        {
            PatternApply dlg = new PatternApply(Application.Current.MainWindow);
            dlg.myTreeCopy.SetMapperViewModel(myMainVM);
            dlg.myTreeCopy.SetMessenger(myMsg);
            dlg.myTreeCopy.SetMapperViewModel(myMainVM);
            dlg.myTreeCopy.DataContext = myMainVM.wbsVM;

            dlg.myCOTree.SetMapperViewModel(myMainVM);
            dlg.myCOTree.SetMessenger(myMsg);
            dlg.myCOTree.DataContext = myMainVM.GetPbsVMForWbsCopy();

            dlg.ShowDialog();
        }

        /// <summary>
        /// Like HandleLaunchApplyPatternEvent, but the dialog itself also receives the main view
        /// model as DataContext and the shared messenger.
        /// </summary>
        private void HandleLaunchApplyPatternNewEvent(object sender, EventArgs e)
        {
            PatternApplyNew dlg = new PatternApplyNew(Application.Current.MainWindow);
            dlg.myWBSPatternApply.SetMapperViewModel(myMainVM);
            dlg.myWBSPatternApply.SetMessenger(myMsg);
            dlg.myWBSPatternApply.SetMapperViewModel(myMainVM);
            dlg.myWBSPatternApply.DataContext = myMainVM.wbsVM;

            dlg.myPBSTree.SetMapperViewModel(myMainVM);
            dlg.myPBSTree.SetMessenger(myMsg);
            dlg.myPBSTree.DataContext = myMainVM.GetPbsVMForWbsCopy();

            dlg.DataContext = myMainVM;
            dlg.SetMessenger(myMsg);

            dlg.ShowDialog();
        }

        private void HandleLaunchMappingWorksheetEvent(object sender, EventArgs e)
        {
        }

        private void HandleLaunchEditMappingEvent(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Passes the event's COId to the copy dialog and binds it to the view model's wbsCopyVM.
        /// </summary>
        private void HandleLaunchWbsCopyDlgEvent(object sender, MapperViewModel_LaunchWbsCopyDlgEventArgs e)
        {
            WBSCopy dlg = new WBSCopy(myMsg, myMainVM, e.COId, Application.Current.MainWindow);
            dlg.DataContext = myMainVM.wbsCopyVM;
            dlg.ShowDialog();
        }

        private void ManageMenus(object sender, MainWindowViewModel_ManageMenusEventArgs e)
        {
            InternalManageMenus(e.cc);
        }

        /// <summary>
        /// Every control listed is set on each call: enabled if its command is in the list,
        /// disabled otherwise. A list with no commands therefore disables every control it covers.
        /// Where the application menu and quick-access toolbar share a command, both are kept in
        /// step.
        /// </summary>
        private void InternalManageMenus(List<CommandControl.Commands> cList)
        {
            bool bEnable = false;

            // MENU_NEW_1:
            bEnable = cList.Contains(CommandControl.Commands.NewTPMap);
            AppMenu_New.IsEnabled = bEnable;
            qaNew.IsEnabled = bEnable;

            // MENU_CLOSE_1
            bEnable = cList.Contains(CommandControl.Commands.CloseTPMap);
            AppMenu_Close.IsEnabled = bEnable;
            qaClose.IsEnabled = bEnable;

            // MENU_EXPORTTOEXCEL_1
            bEnable = cList.Contains(CommandControl.Commands.ExportToExcel);
            Export_Excel.IsEnabled = bEnable;

            // MENU_EXPORTTOEXCELMAPPING_1
            bEnable = cList.Contains(CommandControl.Commands.ExportMappingToExcel);
            Export_MappingExcel.IsEnabled = bEnable;

            // MENU_EXPORTTOEXCELWBS_1
            bEnable = cList.Contains(CommandControl.Commands.ExportWBSToExcel);
            Export_WBSExcel.IsEnabled = bEnable;

            // MENU_EXPORTTOACEIT_1
            bEnable = cList.Contains(CommandControl.Commands.ExportToAceit);
            Export_Aceit.IsEnabled = bEnable;

            // MENU_EXPORTTOBOEMAX_1
            bEnable = cList.Contains(CommandControl.Commands.ExportToBOEMax);
            Export_BOEMax.IsEnabled = bEnable;

            // MENU_EXPORTTOTP_1
            bEnable = cList.Contains(CommandControl.Commands.ExportTPGen);
            Export_TPGen.IsEnabled = bEnable;

            // MENU_EXPORTTOPP_1
            bEnable = cList.Contains(CommandControl.Commands.ExportToBelroTix);
            // The "BelroTix" export button is named Export_QDV and follows ExportToBelroTix.
            Export_QDV.IsEnabled = bEnable;

            // MENU_IMPORTFROMGENERIC_1
            bEnable = cList.Contains(CommandControl.Commands.ImportTPGen);
            Import_WbsGen.IsEnabled = bEnable;   

            // MENU_IMPORTFROMQDVMAPPER_1
            bEnable = cList.Contains(CommandControl.Commands.ImportTPMapToQDV);
            TPMap_IntoQDV.IsEnabled = bEnable;

            // MENU_IMPORTFROMQDV_1
            bEnable = cList.Contains(CommandControl.Commands.ImportWbsFromQDV);
            Import_Aceit.IsEnabled = bEnable;

            // MENU_IMPORTFROMBOEMax_1
            bEnable = cList.Contains(CommandControl.Commands.ImportWbsFromBOEMax);
            Import_WBSBOEMax.IsEnabled = bEnable;

            // MENU_IMPORTFROMEXCELWBS_1
            bEnable = cList.Contains(CommandControl.Commands.ImportWbsFromExcel);
            Import_WbsExcel.IsEnabled = bEnable;

            // MENU_IMPORTFROMEXCELMAPPING_1
            bEnable = cList.Contains(CommandControl.Commands.ImportWbsWithMappingsFromExcel);
            Import_MappingExcel.IsEnabled = bEnable;

            // MENU_OPENWEXTERNALTOOL_1
            bEnable = cList.Contains(CommandControl.Commands.ImportWbsFromQDV);
            Import_WbsQDV.IsEnabled = bEnable;            

            // MENU_OPEN_1
            bEnable = cList.Contains(CommandControl.Commands.OpenTPMap);
            AppMenu_Open.IsEnabled = bEnable;
            qaOpen.IsEnabled = bEnable;

            // MENU_IMPORTFLOWTPMAP_1
            bEnable = cList.Contains(CommandControl.Commands.OpenTPProject);
            Import_TPProj.IsEnabled = bEnable;

            // MENU_SAVEAS_1
            bEnable = cList.Contains(CommandControl.Commands.SaveAsTPMap);
            AppMenu_SaveAs.IsEnabled = bEnable;
            qaSaveAs.IsEnabled = bEnable;

            // MENU_SAVE_1
            bEnable = cList.Contains(CommandControl.Commands.SaveTPMap);
            AppMenu_Save.IsEnabled = bEnable;
            qaSave.IsEnabled = bEnable;

            // MENU_CREATEPATTERN_1
            bEnable = cList.Contains(CommandControl.Commands.CreatePattern);
            Mapping_CreatePattern.IsEnabled = bEnable;

            // MENU_APPLYPATTERN_1
            bEnable = cList.Contains(CommandControl.Commands.ApplyPattern);
            Mapping_ApplyPattern.IsEnabled = bEnable;

            // MENU_IbCheck_1
            bEnable = cList.Contains(CommandControl.Commands.EditMapping);

            // MENU_SUSPEND_GRID_UPDATE_1
            bEnable = cList.Contains(CommandControl.Commands.SuspendGridUpdate);
            this.SuspendGridUpdateBtn.IsEnabled = bEnable;
        }

        /// <summary>
        /// The three export events go to two writers: results come from the grids in this window,
        /// while mapping and WBS exports are both written by the view model, with a flag telling
        /// whether mappings are included.
        /// </summary>
        private void ExportToExcel(object sender, MainwindowViewModel_ExportResultDataToExcel e)
        {
            SaveResultsToExcel(e.fileName);
        }

        private void ExportMappingToExcel(object sender, MainwindowViewModel_ExportMappingDataToExcel e)
        {
            SaveMappingToExcel(e.fileName, true);
        }

        private void ExportWBSToExcel(object sender, MainwindowViewModel_ExportWBSDataToExcel e)
        {
            SaveMappingToExcel(e.fileName, false);
        }

        /// <summary>
        /// Flips the setting, saves it, sends the full settings map back to the view model and
        /// reloads the grids. LoadData skips that reload while grid updates are suspended.
        /// </summary>
        private void ToggleShowHideZeroActs(object sender, MainWindowViewModel_ToggleShowHideZeroActs e)
        {
            try
            {
                // Compared without regard to case. Any stored value other than "true", including
                // an empty string, is treated as false and becomes "true".
                if (String.Compare(Properties.Settings.Default.ShowZeroActs, "true", true) == 0)
                {
                    Properties.Settings.Default.ShowZeroActs = "false";
                    Properties.Settings.Default.Save();
                }
                else
                {
                    Properties.Settings.Default.ShowZeroActs = "true";
                    Properties.Settings.Default.Save();
                }

                myMainVM.SetEnvVars(GetSettings());
                myMainVM.SetDisplayZeroActsMenu();
                LoadData();
            }
            catch (Exception ex)
            {
                DisplayMessage(ex.ToString());
                this.Cursor = Cursors.Arrow;
            }
        }

        /// <summary>
        /// Same toggle pattern for SuspendGridUpdate, but there is no grid reload. The view model
        /// picks the new state up through SetSuspendGridUpdate, which LoadData later reads as
        /// SuspendGridUpdateFlag.
        /// </summary>
        private void ToggleSuspendGridUpdates(object sender, MainWindowViewModel_SuspendGridUpdate e)
        {
            try
            {
                if (String.Compare(Properties.Settings.Default.SuspendGridUpdate, "true", true) == 0)
                {
                    Properties.Settings.Default.SuspendGridUpdate = "false";
                    Properties.Settings.Default.Save();
                }
                else
                {
                    Properties.Settings.Default.SuspendGridUpdate = "true";
                    Properties.Settings.Default.Save();
                }

                myMainVM.SetEnvVars(GetSettings());
                myMainVM.SetSuspendGridUpdate();
            }
            catch (Exception ex)
            {
                DisplayMessage(ex.ToString());
                this.Cursor = Cursors.Arrow;
            }
        }

        /// <summary>
        /// Same toggle pattern for the Log setting. HandleDisplayMessage reads the saved value
        /// directly the next time it runs.
        /// </summary>
        private void ToggleOptionsLogOnOff(object sender, MainWindowViewModel_ToggleOptionsLogOnOffEvent e)
        {
            try
            {
                if (String.Compare(Properties.Settings.Default.Log, "true", true) == 0)
                {
                    Properties.Settings.Default.Log = "false";
                    Properties.Settings.Default.Save();
                }
                else
                {
                    Properties.Settings.Default.Log = "true";
                    Properties.Settings.Default.Save();
                }

                myMainVM.SetEnvVars(GetSettings());
                myMainVM.SetOptionsLogOnOff();
            }
            catch (Exception ex)
            {
                DisplayMessage(ex.ToString());
                this.Cursor = Cursors.Arrow;
            }
        }

        /// <summary>
        /// Checked by Window_Closing; set or cleared only by AllowExit.
        /// </summary>
        bool preventExit = false;
        /// <summary>
        /// Only the Cancel state blocks closing. Any other state clears the flag, so a closing
        /// attempt that was cancelled does not block a later one.
        /// </summary>
        private void AllowExit(object sender, MapperViewModel_AllowExitEventArgs e)
        {
            if (e.state == MainWindowViewModel.UserWantsToSaveState.Cancel)
            {
                preventExit = true;
            }
            else
            {
                preventExit = false;
            }
        }

        /// <summary>
        /// CSV save dialog whose result is sent on the same "SetTPMapName" key as the map dialogs:
        /// the chosen path, or an empty string on cancel.
        /// </summary>
        public void HandleExportBelroTixData(object sender, MainWindowViewModel_ExportBelroTixDataEventArgs e)
        {
            SaveFileDialog dlg = new SaveFileDialog();
            dlg.FileName = e.Msg;
            dlg.DefaultExt = "csv";
            dlg.Filter = "Comma Separated Value|*.csv";
            dlg.CheckFileExists = false;
            dlg.CheckPathExists = true;
            dlg.OverwritePrompt = true;

            bool? result = dlg.ShowDialog();

            if (result == true)
            {
                myMsg.NotifyColleagues("SetTPMapName", dlg.FileName);
            }
            else
            {
                myMsg.NotifyColleagues("SetTPMapName", string.Empty);
            }
        }

        /// <summary>
        /// Loads the user layout (false); GetLayouFile falls back to the default layout when no
        /// saved user layout exists.
        /// </summary>
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            this.LoadLayout(false);
        }

        /// <summary>
        /// MapFileClosing is called first, and preventExit is checked right after it. When the
        /// close is cancelled, the layout is not stored and the handlers stay attached, so the
        /// window keeps working as before.
        /// </summary>
        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            myMainVM.MapFileClosing(true);

            if (preventExit == true)
            {
                e.Cancel = true;
                return;
            }

            WindowClosingCommon();
        }

        /// <summary>
        /// Shows only the expiration date when there is no licensee, and both lines otherwise. The
        /// install folder comes from the registry, and a missing key throws a localized error
        /// before the About box is created.
        /// </summary>
        private void AboutClicked(object sender, RoutedEventArgs e)
        {
            // Get TP serial number
            string skuSerialNumber = "";
            CPLicenseManager licMgr = new CPLicenseManager(CPLicenseManager.FRAMEWORK_ENTITY_TYPE_TRUEMAPPER_M, 1033);
            if (String.IsNullOrEmpty(licMgr.GetLicensee()))
            {
                skuSerialNumber = "Expiration Date: " + licMgr.GetExpirationDate();
            }
            else
            {
                skuSerialNumber = "Licensed To: " + licMgr.GetLicensee() + System.Environment.NewLine +
                                    "Expiration Date: " + licMgr.GetExpirationDate();
            }

            // About version display
            string mj = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart.ToString();
            // The executable's file major and minor version become part of the registry key name.
            // A file version of 15.1 gives a key ending in "_15_1", so the key must match the
            // running build's version.
            string mn = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart.ToString();
            // Get TP install folder
            string subkey = @"Software\PRICE Systems\TruePlanning_" + mj + "_" + mn;
            // Opened read-only under the current user's hive.
            Microsoft.Win32.RegistryKey rkold = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(subkey, false);
            if (rkold == null)
            {
                throw new Exception(myStringMapper.GetValue("Err_0030"));
            }
            AboutForm dlg = new AboutForm(skuSerialNumber, rkold.GetValue("InstallDir").ToString());
            dlg.ShowDialog();
        }

        /// <summary>
        /// Uses the same version-based registry lookup as AboutClicked, here to find the help
        /// folder.
        /// </summary>
        private void HelpClicked(object sender, RoutedEventArgs e)
        {
            // Get TP install folder
            string mj = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart.ToString();
            string mn = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart.ToString();
            string subkey = @"Software\PRICE Systems\TruePlanning_" + mj + "_" + mn;
            Microsoft.Win32.RegistryKey rkold = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(subkey, false);
            if (rkold == null)
            {
                throw new Exception(myStringMapper.GetValue("Err_0030"));
            }

            // Display help
            if (_helpWindow == null)
            {
                // The help URL is built only when the window is first created. Later clicks
                // re-show the same window with whatever page it last showed.
                string hurl = rkold.GetValue("HelpDir").ToString() + @"\TruePlanner\TruePlanner.htm#cshid=Mapper";
                _helpWindow = new HelpWindow();
                System.Uri hqr = new System.Uri(hurl);
                _helpWindow.webBrowser1.Source = hqr;
            }
            _helpWindow.Show();
        }

        /// <summary>
        /// Copies the active sheet of each of the eleven result grids into a fresh workbook and
        /// saves it as an Open XML (.xlsx) file. Each grid is locked while its sheet is copied.
        /// </summary>
        private void SaveResultsToExcel(string fileName)
        {            
            IWorkbook workbook = Factory.GetWorkbook();

            WorkbookView wb = null;

            wb = ResultsWin.FindName("WBFiscalYearTotalCost") as WorkbookView;
            if (wb != null)
            {
                wb.GetLock();
                // Every copy is inserted right after the first sheet, so sheets copied later end
                // up before earlier ones. The final order is the reverse of these blocks, with the
                // first sheet staying first.
                wb.ActiveSheet.CopyAfter(workbook.Worksheets[0]);
                wb.ReleaseLock();
            }

            wb = ResultsWin.FindName("WBWbsTotalCost") as WorkbookView;
            if (wb != null)
            {
                wb.GetLock();
                wb.ActiveSheet.CopyAfter(workbook.Worksheets[0]);
                wb.ReleaseLock();
            }

            wb = ResultsWin.FindName("WBTotalCost") as WorkbookView;
            if (wb != null)
            {
                wb.GetLock();
                wb.ActiveSheet.CopyAfter(workbook.Worksheets[0]);
                wb.ReleaseLock();
            }
            
            wb = ResultsWin.FindName("WBNonLaborCost") as WorkbookView;
            if (wb != null)
            {
                wb.GetLock();
                wb.ActiveSheet.CopyAfter(workbook.Worksheets[0]);
                wb.ReleaseLock();
            }

            wb = ResultsWin.FindName("WBLaborCost") as WorkbookView;
            if (wb != null)
            {
                wb.GetLock();
                wb.ActiveSheet.CopyAfter(workbook.Worksheets[0]);
                wb.ReleaseLock();
            }

            wb = ResultsWin.FindName("WBHours") as WorkbookView;
            if (wb != null)
            {
                wb.GetLock();
                wb.ActiveSheet.CopyAfter(workbook.Worksheets[0]);
                wb.ReleaseLock();
            }

            wb = ResultsWin.FindName("WBPercentNonLabor") as WorkbookView;
            if (wb != null)
            {
                wb.GetLock();
                wb.ActiveSheet.CopyAfter(workbook.Worksheets[0]);
                wb.ReleaseLock();
            }

            wb = ResultsWin.FindName("WBPercentLabor") as WorkbookView;
            if (wb != null)
            {
                wb.GetLock();
                wb.ActiveSheet.CopyAfter(workbook.Worksheets[0]);
                wb.ReleaseLock();
            }

            wb = ResultsWin.FindName("WBFiscalYearDevCost") as WorkbookView;
            if (wb != null)
            {
                wb.GetLock();
                wb.ActiveSheet.CopyAfter(workbook.Worksheets[0]);
                wb.ReleaseLock();
            }

            wb = ResultsWin.FindName("WBFiscalYearProdCost") as WorkbookView;
            if (wb != null)
            {
                wb.GetLock();
                wb.ActiveSheet.CopyAfter(workbook.Worksheets[0]);
                wb.ReleaseLock();
            }

            wb = ResultsWin.FindName("WBFiscalYearOnSCost") as WorkbookView;
            if (wb != null)
            {
                wb.GetLock();
                wb.ActiveSheet.CopyAfter(workbook.Worksheets[0]);
                wb.ReleaseLock();
            }

            // Scrub data of '(2)'
            foreach (IWorksheet iws in workbook.Worksheets)
            {
                // Removes a " (2)" suffix a copied sheet's name may carry, so the saved tabs keep
                // the grids' sheet names.
                iws.Name = iws.Name.Replace(" (2)", "");
            }

            workbook.SaveAs(fileName, FileFormat.OpenXMLWorkbook);

            workbook.Close();
        }

        /// <summary>
        /// The flag passes through unchanged: true from the mapping export, false from the WBS
        /// export.
        /// </summary>
        private void SaveMappingToExcel(string fileName, bool includingMapping)
        {
            myMainVM.ExportMappingToFile(fileName, includingMapping);
        }

        /// <summary>
        /// Asks the view model for the result DataSet and for the per-cell formatting map, which is
        /// filled through the ref argument. When data comes back, each found grid is filled from
        /// its table. When null comes back, every grid and the Edit Mapping panel are cleared.
        /// Grids missing from the Results panel are skipped.
        /// </summary>
        private void newMyLoad()
        {
            myMainVM.LogMessage("Start " + this.ToString() + ".myNewLoad");

            SortedDictionary<int, DataFormatViewModel> dataFormatting = new SortedDictionary<int, DataFormatViewModel>();
            DataSet myDataSet = myMainVM.GetDataForDisplay(ref dataFormatting);

            myMainVM.LogMessage(this.ToString() + " GetDataForDisplay complete");

            if (myDataSet != null)
            {
                WorkbookView wb = null;

                wb = ResultsWin.FindName("WBPercentLabor") as WorkbookView;
                if (wb != null)
                {
                    // The six labor, hours and cost sheets get the formatting map, so they receive
                    // colours and a freeze column based on the deepest indent.
                    SetWBWithDataTable(myDataSet, TableNameEnum.Percent_Labor, dataFormatting, percentLastRow, wb);
                }

                wb = ResultsWin.FindName("WBPercentNonLabor") as WorkbookView;
                if (wb != null)
                {
                    SetWBWithDataTable(myDataSet, TableNameEnum.Percent_Non_Labor, dataFormatting, percentNLLastRow, wb);
                }

                wb = ResultsWin.FindName("WBHours") as WorkbookView;
                if (wb != null)
                {
                    SetWBWithDataTable(myDataSet, TableNameEnum.Hours, dataFormatting, hoursLastRow, wb);
                }

                wb = ResultsWin.FindName("WBLaborCost") as WorkbookView;
                if (wb != null)
                {
                    SetWBWithDataTable(myDataSet, TableNameEnum.Cost_Labor, dataFormatting, costLaborLastRow, wb);
                }

                wb = ResultsWin.FindName("WBNonLaborCost") as WorkbookView;
                if (wb != null)
                {
                    SetWBWithDataTable(myDataSet, TableNameEnum.Cost_Non_Labor, dataFormatting, costNonLaborRow, wb);
                }
                
                wb = ResultsWin.FindName("WBTotalCost") as WorkbookView;
                if (wb != null)
                {
                    SetWBWithDataTable(myDataSet, TableNameEnum.Cost_Total, dataFormatting, costTotalRow, wb);
                }

                wb = ResultsWin.FindName("WBWbsTotalCost") as WorkbookView;
                if (wb != null)
                {
                    // The WBS totals and fiscal-year sheets are loaded without a formatting map,
                    // so SetWBWithDataTable uses an indent of 1 and does no colouring.
                    SetWBWithDataTable(myDataSet, TableNameEnum.Wbs_Totals, null, wbsTotalLastRow, wb);
                }

                wb = ResultsWin.FindName("WBFiscalYearTotalCost") as WorkbookView;
                if (wb != null)
                {
                    SetWBWithDataTable(myDataSet, TableNameEnum.Wbs_Fiscal_Year, null, wbsFiscalYearLastRow, wb);
                }

                wb = ResultsWin.FindName("WBFiscalYearDevCost") as WorkbookView;
                if (wb != null)
                {
                    // The Dev, Prod and OnS sheets reuse the fiscal-year scroll row.
                    SetWBWithDataTable(myDataSet, TableNameEnum.Wbs_Fiscal_Year_Dev, null, wbsFiscalYearLastRow, wb);
                }

                wb = ResultsWin.FindName("WBFiscalYearProdCost") as WorkbookView;
                if (wb != null)
                {
                    SetWBWithDataTable(myDataSet, TableNameEnum.Wbs_Fiscal_Year_Prod, null, wbsFiscalYearLastRow, wb);
                }

                wb = ResultsWin.FindName("WBFiscalYearOnSCost") as WorkbookView;
                if (wb != null)
                {
                    SetWBWithDataTable(myDataSet, TableNameEnum.Wbs_Fiscal_Year_OnS, null, wbsFiscalYearLastRow, wb);
                }

                // The Edit Mapping panel is refreshed only on the data path. The clear path below
                // calls Clear instead.
                EditMappingWin.Update();
            }
            else
            {
                WorkbookView wb = null;

                wb = ResultsWin.FindName("WBPercentLabor") as WorkbookView;
                if (wb != null)
                {
                    ClearWB(TableNameEnum.Percent_Labor, wb);
                }

                wb = ResultsWin.FindName("WBPercentNonLabor") as WorkbookView;
                if (wb != null)
                {
                    ClearWB(TableNameEnum.Percent_Non_Labor, wb);
                }

                wb = ResultsWin.FindName("WBHours") as WorkbookView;
                if (wb != null)
                {
                    ClearWB(TableNameEnum.Hours, wb);
                }

                wb = ResultsWin.FindName("WBLaborCost") as WorkbookView;
                if (wb != null)
                {
                    ClearWB(TableNameEnum.Cost_Labor, wb);
                }

                wb = ResultsWin.FindName("WBNonLaborCost") as WorkbookView;
                if (wb != null)
                {
                    ClearWB(TableNameEnum.Cost_Non_Labor, wb);
                }

                wb = ResultsWin.FindName("WBTotalCost") as WorkbookView;
                if (wb != null)
                {
                    ClearWB(TableNameEnum.Cost_Total, wb);
                }

                wb = ResultsWin.FindName("WBWbsTotalCost") as WorkbookView;
                if (wb != null)
                {
                    ClearWB(TableNameEnum.Wbs_Totals, wb);
                }

                wb = ResultsWin.FindName("WBFiscalYearTotalCost") as WorkbookView;
                if (wb != null)
                {
                    ClearWB(TableNameEnum.Wbs_Fiscal_Year, wb);
                }

                wb = ResultsWin.FindName("WBFiscalYearDevCost") as WorkbookView;
                if (wb != null)
                {
                    ClearWB(TableNameEnum.Wbs_Fiscal_Year_Dev, wb);
                }

                wb = ResultsWin.FindName("WBFiscalYearProdCost") as WorkbookView;
                if (wb != null)
                {
                    ClearWB(TableNameEnum.Wbs_Fiscal_Year_Prod, wb);
                }

                wb = ResultsWin.FindName("WBFiscalYearOnSCost") as WorkbookView;
                if (wb != null)
                {
                    ClearWB(TableNameEnum.Wbs_Fiscal_Year_OnS, wb);
                }

                EditMappingWin.Clear();
            }

            myMainVM.LogMessage("End " + this.ToString() + ".myNewLoad");
        }

        /// <summary>
        /// Registers the view under its internal table name, then clears the contents and
        /// formatting of the active worksheet while holding the workbook lock.
        /// </summary>
        private void ClearWB(TableNameEnum tne, WorkbookView wb)
        {
            string workbookName = GetTableNameFromEnum(tne);

            SetMemberRefToWorkbookView(workbookName, wb);

            wb.GetLock();
            wb.ActiveWorkbook.ActiveWorksheet.Cells.Clear();
            wb.ReleaseLock();
        }

        /// <summary>
        /// Rebuilds one results sheet inside the workbook lock: it clears the sheet, copies the
        /// table in at A1, freezes the header rows and indent columns, restores the saved scroll
        /// row, colours flagged cells, and sets number formats, the title row and column widths.
        /// The indent is the largest formatting column, or 1 without a map. If the DataSet has no
        /// table with the internal name, ds.Tables returns null for that sheet.
        /// </summary>
        private void SetWBWithDataTable(DataSet ds, TableNameEnum tne, SortedDictionary<int, DataFormatViewModel> dm, int scrollRow, WorkbookView wb)
        {
            string workbookName = GetTableNameFromEnum(tne);

            // Calculate Maximum indent level of given spreadsheet, for setting freeze panes.
            int indentIndex = 1;
            if (dm != null)
            {
                indentIndex = GetMaxIndent(dm);
            }

            SetMemberRefToWorkbookView(workbookName, wb);

            // Every change to the workbook below happens between GetLock and the ReleaseLock at
            // the end.
            wb.GetLock();

            // Track the scroll position so it can be restored after a reload
            wb.ScrollPositionChanged += ScrollChanged;

            DataTable dataTable = ds.Tables[workbookName];

            IWorksheet ws = wb.ActiveWorkbook.ActiveWorksheet;

            // The tab gets the localized name because ScrollChanged maps that name back to the
            // enum to know which scroll field to update.
            ws.Name = GetWorksheetNameEnum(tne);

            ws.Cells.Clear();

            // Columns A and B are set to text before the data is copied, so fiscal-year and WBS
            // codes are stored as typed and not converted to numbers.
            if (workbookName.Contains("Wbs"))
            {
                // Leave wbs fiscal year codes in there as
                // strings
                ws.Cells["A:B"].EntireColumn.NumberFormat = "@";
            }

            IRange tmp = ws.Cells[0, 0];
            // With SetDataFlags.None the column captions go into row 0 and the data rows start at
            // row 1, which is why the formatting below treats row 0 as the title row.
            tmp.CopyFromDataTable(dataTable, SetDataFlags.None);

            int columnCount = ws.UsedRange.ColumnCount;
            int rowCount = ws.UsedRange.RowCount;

            // Formatting to workbook
            IWorksheetWindowInfo wwi = wb.ActiveWorksheetWindowInfo;

            // Set Freeze Pane settings for workbook.
            wwi.ScrollColumn = 0;
            // With a deepest indent column of 4, SplitColumns is 7, so columns 0 to 6 stay frozen:
            // the indent columns plus three more, the last of which (column indentIndex + 2) is
            // the line-total column coloured below. Two rows stay frozen at the top.
            wwi.SplitColumns = indentIndex + 3;
            wwi.ScrollRow = 0;
            wwi.SplitRows = 2;
            wwi.FreezePanes = true;

            if (wwi.Panes.Count > 2)
            {
                // The saved row goes only to pane index 2, which exists only when freezing created
                // more than two panes.
                wwi.Panes[2].ScrollRow = scrollRow;
            }

            // Calculate and set row height for spreadsheet
            tmp = ws.Cells[0, 0, 0, columnCount];
            tmp.RowHeight = 10;

            // Set colors on spreadheet
            if (dm != null)
            {
                foreach (KeyValuePair<int, DataFormatViewModel> keyVal in dm)
                {
                    // Map entries with a negative row or column are ignored. Each remaining entry
                    // styles both its own cell and the line-total cell in the same row.
                    if (keyVal.Value.rowId >= 0 && keyVal.Value.colId >= 0)
                    {
                        tmp = ws.Cells[keyVal.Value.rowId, keyVal.Value.colId]; // Column Body
                        IRange lineTotal = ws.Cells[keyVal.Value.rowId, indentIndex + 2];

                        if (keyVal.Value.bold == true)
                        {
                            tmp.Font.Bold = true;
                        }

                        // The colour depends on the sheet as well as the cell, through
                        // GetColorForSheet with the internal table name. Any value not listed,
                        // including a plain one, falls to the default branch.
                        switch (keyVal.Value.GetColorForSheet(workbookName))
                        {
                            case DataFormatViewModel.CellColor.Green:
                                // An RGB green (0, 153, 0), applied together with bold to the
                                // cell and its line total.
                                Color clr = Color.FromArgb(0, 153, 0);
                                tmp.Font.Color = clr;
                                lineTotal.Font.Color = clr;

                                tmp.Font.Bold = true;
                                lineTotal.Font.Bold = true;
                                break;

                            case DataFormatViewModel.CellColor.Red:
                                tmp.Font.ColorIndex = 2;
                                lineTotal.Font.ColorIndex = 2;
                                break;

                            case DataFormatViewModel.CellColor.Yellow:
                                tmp.Font.Color = Colors.Orange; // Orange 
                                lineTotal.Font.Color = Colors.Orange;
                                break;

                            default:
                                tmp.Font.ColorIndex = 0;
                                lineTotal.Font.ColorIndex = 0;
                                break;
                        }
                    }
                }
            }

            // Format the numbers and percentages.
            if (workbookName.Contains("Cost"))
            {
                // The checks run in order, Cost before Percent, Hours and Wbs, so a name
                // containing more than one of these words is formatted by the first match. The
                // percent range starts one row lower (row 2) than the cost and hours ranges (row
                // 1).
                tmp = ws.Cells[1, indentIndex, rowCount, columnCount];
                tmp.NumberFormat = "#,##0";
            }
            else if (workbookName.Contains("Percent"))
            {
                tmp = ws.Cells[2, indentIndex, rowCount, columnCount];
                tmp.NumberFormat = "#,###%";
            }
            else if (workbookName.Contains("Hours"))
            {
                tmp = ws.Cells[1, indentIndex, rowCount, columnCount];
                tmp.NumberFormat = "#,###";
            }
            else if (workbookName.Contains("Wbs"))
            {
                // On WBS sheets the first two columns stay text and every column from 2 onward
                // gets a whole-number format, regardless of the indent.
                tmp = ws.Cells[1, 0, rowCount, 1];
                tmp.NumberFormat = "@";

                tmp = ws.Cells[1, 2, rowCount, columnCount];
                tmp.NumberFormat = "#,##0";
            }

            // Format titles.

            // Reset all titles to default formatting
            tmp = ws.Cells[0, 0, 0, columnCount];
            // The whole title row is wrapped and turned 90 degrees. Its final height is 80,
            // replacing the 10 set earlier.
            tmp.WrapText = true;
            tmp.Orientation = 90;
            tmp.Columns.RowHeight = 80;

            // Format cell values - Adjust the column width.
            tmp = ws.Cells[2, indentIndex, rowCount, columnCount];
            // Auto-fits every used column first. The indent columns are then narrowed to width 5,
            // and the first three columns from the indent onward are fitted again.
            ws.UsedRange.Columns.AutoFit();

            // Set the widths for all the numeric data columns.
            tmp = ws.Cells[0, 0, 0, indentIndex - 1];
            tmp.ColumnWidth = 5;

            tmp = ws.Cells[0, indentIndex, rowCount, indentIndex];
            tmp.Columns.AutoFit();

            tmp = ws.Cells[0, indentIndex, rowCount, indentIndex + 1];
            tmp.Columns.AutoFit();

            tmp = ws.Cells[0, indentIndex, rowCount, indentIndex + 2];
            tmp.Columns.AutoFit();
            // Locks the cells of the indent and line-total columns together with the title row in
            // that range. This affects editing only if the sheet is protected.
            tmp.Locked = true;

            // Releases the lock taken at the start; the workbook is unlocked from here on.
            wb.ReleaseLock();
        }

        /* 
         * Scroll handler for saving/restoring WorkbookView scroll value position.
         * This is due to destructive of all UI element bindings when TreeView root is set to null/empty/new.
        */
        public void ScrollChanged(object sender, ScrollPositionChangedEventArgs e)
        {
            // Works out which sheet scrolled from its current tab name through
            // GetTableNameEnumFromWorksheetName. It then copies pane index 2's scroll row into
            // that sheet's field, and only when more than two panes exist.
            WorkbookView senderWV = sender as WorkbookView;
            if (senderWV != null)
            {
                IWorksheetWindowInfo wwi = senderWV.ActiveWorksheetWindowInfo;

                TableNameEnum tne = GetTableNameEnumFromWorksheetName(senderWV.ActiveSheet.Name);
                switch (tne)
                {
                    case TableNameEnum.Hours:
                        if (wwi.Panes.Count > 2)
                        {
                            hoursLastRow = wwi.Panes[2].ScrollRow;
                        }
                        break;
                    case TableNameEnum.Percent_Labor:
                        if (wwi.Panes.Count > 2)
                        {
                            percentLastRow = wwi.Panes[2].ScrollRow;
                        }
                        break;
                    case TableNameEnum.Percent_Non_Labor:
                        if (wwi.Panes.Count > 2)
                        {
                            percentNLLastRow = wwi.Panes[2].ScrollRow;
                        }
                        break;
                    case TableNameEnum.Cost_Labor:
                        if (wwi.Panes.Count > 2)
                        {
                            costLaborLastRow = wwi.Panes[2].ScrollRow;
                        }
                        break;
                    case TableNameEnum.Cost_Non_Labor:
                        if (wwi.Panes.Count > 2)
                        {
                            costNonLaborRow = wwi.Panes[2].ScrollRow;
                        }
                        break;
                    case TableNameEnum.Cost_Total:
                        if (wwi.Panes.Count > 2)
                        {
                            costTotalRow = wwi.Panes[2].ScrollRow;
                        }
                        break;
                    case TableNameEnum.Wbs_Totals:
                        if (wwi.Panes.Count > 2)
                        {
                            wbsTotalLastRow = wwi.Panes[2].ScrollRow;
                        }
                        break;
                    case TableNameEnum.Wbs_Fiscal_Year:
                        if (wwi.Panes.Count > 2)
                        {
                            wbsFiscalYearLastRow = wwi.Panes[2].ScrollRow;
                        }
                        break;
                    // Dev, Prod, OnS, Undefined and any unmatched name land here, so their scroll
                    // position is not stored.
                    default:
                        break;

                }
            }
        }

        /// <summary>
        /// Returns the largest colId in the map. It is 0 for an empty map or one whose columns are
        /// all 0 or negative, so the indent columns in SetWBWithDataTable can shrink to none.
        /// </summary>
        private int GetMaxIndent(SortedDictionary<int, DataFormatViewModel> data)
        {
            int maxIndent = 0;
            foreach (KeyValuePair<int, DataFormatViewModel> kvp in data)
            {
                if (kvp.Value.colId > maxIndent)
                {
                    maxIndent = kvp.Value.colId;
                }
            }

            return maxIndent;
        }

        /// <summary>
        /// Adds the view under its key or replaces the view stored there, so each internal name
        /// holds one view: the last one loaded or cleared.
        /// </summary>
        private void SetMemberRefToWorkbookView(string workbookName, WorkbookView wbv)
        {
            if (WorkbookViewList.Keys.Contains(workbookName))
            {
                WorkbookViewList[workbookName] = wbv;
            }
            else
            {
                WorkbookViewList.Add(workbookName, wbv);
            }
        }

        private System.Threading.AutoResetEvent _workerCompleted = new System.Threading.AutoResetEvent(false);
        // Registered with the messenger.
        public void LoadData()
        {
            // While grid updates are suspended, refresh requests from the messenger and from the
            // ShowZeroActs toggle are dropped, not queued. The grids keep their old content until
            // a later load runs with the flag cleared.
            if (myMainVM.SuspendGridUpdateFlag == false)
            {
                newMyLoad();
            }
        }
        // Registered with the messenger.
        public void WaitCursor()
        {
            // Sets the busy cursor on the window and its three main panels. It also sets
            // Mouse.OverrideCursor, which applies the cursor to the whole application until
            // ArrowCursor clears it.
            this.Cursor = Cursors.Wait;
            MappingWin.Cursor = Cursors.Wait;
            ProjectWin.Cursor = Cursors.Wait;
            ResultsWin.Cursor = Cursors.Wait;
            Mouse.OverrideCursor = Cursors.Wait;
        }
        // Registered with the messenger.
        public void ArrowCursor()
        {
            this.Cursor = Cursors.Arrow;
            MappingWin.Cursor = Cursors.Arrow;
            ProjectWin.Cursor = Cursors.Arrow;
            ResultsWin.Cursor = Cursors.Arrow;
            // Setting the override to null, not to Arrow, lets each element show its own cursor
            // again.
            Mouse.OverrideCursor = null;
        }
    }
}

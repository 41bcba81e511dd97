/*
 * Hosts the main WPF window. Ribbon handlers, most of them gated on a license check made at
 * startup, collect file or folder names through dialogs and pass the work to a MainViewModel that
 * shares a GuiEngine with this window. Construction builds the engine and view model, subscribes
 * to the engine's status and task-complete events, and keeps any exception text in errState, which
 * the Loaded handler shows before closing the window. Imports and findings builds lock the ribbon
 * with CanUseGui(false) and are unlocked when a task-complete event arrives. Each opened project
 * becomes a PbsTree placed in its own column of MainScrollGrid, and help is served from a local
 * file URL built from registry values.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using Microsoft.Win32;
using Microsoft.WindowsAPICodePack.Dialogs;
using TrueViewerViewModels.Interfaces;
using TrueViewerViewModels;
using System.Security.Principal;
namespace TrueViewerMain
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window, IMainWindow
    {
        /// <summary>
        /// Engine shared with the view model and with every PbsTree view model created by
        /// OpenProject; DisplayMsg throws while it is null.
        /// </summary>
        IGuiEngine myEng = null;
        /// <summary>
        /// Set once during construction from the view model. While it is false, most ribbon
        /// handlers do nothing, so a failed check leaves the window open but inert.
        /// </summary>
        bool isLicensed = false;
        /// <summary>
        /// Created lazily by GetMainVM, which also subscribes to the engine and view-model events;
        /// going through GetMainVM keeps those subscriptions to one set.
        /// </summary>
        MainViewModel myVM = null;
        /// <summary>
        /// Last value passed to EnableButtons. CanUseGui uses it so that unlocking the GUI restores
        /// BuildFindings and CreateGraph to this state rather than simply enabling them.
        /// </summary>
        bool curEnableButtons = false;

        /// <summary>
        /// Message of any exception thrown in ConstructionCode. A non-empty value blocks the
        /// startup project open and makes MainWin_Loaded show the message and close the window.
        /// </summary>
        string errState;
        public MainWindow()
        {
            InitializeComponent();
            ConstructionCode();
        }

        /// <summary>
        /// Opens the given project right after construction, but only when construction raised no
        /// exception; OpenProject ignores a null or empty name.
        /// </summary>
        public MainWindow(string fileName)
        {
            InitializeComponent();
            ConstructionCode();

            if (string.IsNullOrEmpty(errState))
            {
                OpenProject(fileName, new List<int>());
            }
        }

        /// <summary>
        /// The order matters: the engine must exist before GetMainVM subscribes to its events, and
        /// the view model must exist before CreateGraph is bound and the environment is configured.
        /// Any exception skips the remaining steps and is stored in errState instead of
        /// propagating, to be reported from MainWin_Loaded.
        /// </summary>
        private void ConstructionCode()
        {
            try
            {
                myEng = new GuiEngine(this);
                myVM = GetMainVM();
                // The findings and graph buttons start disabled, and curEnableButtons starts
                // false, until the view model raises its enable event.
                EnableButtons(false);

                CreateGraph.DataContext = myVM;

                myVM.ConfigureEnvironment();
                // Read only here, so later license changes are not seen by the click handlers.
                isLicensed = myVM.IsLicensed();
                myVM.SetupMainVM();
            }
            catch (Exception ex)
            {
                errState = ex.Message;
            }
        }



        /// <summary>
        /// A single help window, kept across clicks so that repeated Help clicks reuse it.
        /// </summary>
        HelpView _helpView = null;
        /// <summary>
        /// Sets CloseWindow before calling Close so the help view has the flag as the main window
        /// shuts; nothing happens when help was never opened.
        /// </summary>
        private void MainWin_Closing(object sender, CancelEventArgs e)
        {
            if (_helpView != null)
            {
                _helpView.CloseWindow = true;
                _helpView.Close();
            }
        }

        private void ApplicationMenuClose_Click(object sender, RoutedEventArgs e)
        {
            CloseApp();
        }

        private void RibbonApplicationMenuItem_Click(object sender, RoutedEventArgs e)
        {
            CloseApp();
        }

        /// <summary>
        /// This method opens up an file dialog that will let the user select a TruePlanning TPPRJ file
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Arguments</param>
        private void OpenProject_Click(object sender, RoutedEventArgs e)
        {
            // Each licensed action handler follows this pattern: without a license the click is
            // ignored with no message.
            if (isLicensed)
            {
                OpenProjectFromMenu();
            }
        }

        /// <summary>
        /// This method removes all PbsTree Controls from the main gui
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Arguments</param>
        private void CLoseProjects_CLick(object sender, RoutedEventArgs e)
        {
            if (isLicensed)
            {
                CloseAllProjects();
            }
        }

        /// <summary>
        /// This method re-docks the PbsTree Controls in the main gui
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Arguments</param>
        private void ReDock_Click(object sender, RoutedEventArgs e)
        {
            if (isLicensed)
            {
                ReDockWindows();
            }
        }
        /// <summary>
        /// Import a single file
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Arguments</param>
        private void RibbonButton_Click(object sender, RoutedEventArgs e)
        {
            if (isLicensed)
            {
                ImportSingleProject();
            }
        }

        /// <summary>
        /// Import all files from directory and subfolders
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Arguments</param>
        private void BulkImport(object sender, RoutedEventArgs e)
        {
            if (isLicensed)
            {
                BulkProjectImport();
            }
        }
        /// <summary>
        /// Search the database for the providing string
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Arguments</param>
        private void SearchEnter_Click(object sender, RoutedEventArgs e)
        {
            if (isLicensed)
            {
                SearchDB();
            }
        }
        private void FileDataBtn_Click_1(object sender, RoutedEventArgs e)
        {
            if (isLicensed)
            {
                FileDataDisplay();
            }
        }
        /// <summary>
        /// Enter runs the same search as the search button. For any key, an empty box disables the
        /// findings and graph buttons.
        /// </summary>
        private void searchBox_KeyDown(object sender, KeyEventArgs e)
        {
            if (isLicensed)
            {
                if (e.Key == Key.Return)
                {
                    SearchDB();
                }

                TextBox txtbox = sender as TextBox;
                if (txtbox != null)
                {
                    string txtStr = txtbox.Text;
                    if (string.IsNullOrEmpty(txtStr))
                    {
                        EnableButtons(false);
                    }
                }
            }
        }

        /// <summary>
        /// Remove the text and the list of results from the database
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Arguments</param>
        private void ClearSearch_Click(object sender, RoutedEventArgs e)
        {
            if (isLicensed)
            {
                ClearSearchResultsInternal();
            }
        }

        /// <summary>
        /// Build findings file for a selected PBS Elements
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Arguments</param>
        private void BuildFindingsFile_Click(object sender, RoutedEventArgs e)
        {
            if (isLicensed)
            {
                // A null IsChecked (indeterminate) counts as unchecked, so only an explicit tick
                // selects the template route.
                bool onlyCo = false;
                if (LimitColsToCO.IsChecked.HasValue)
                {
                    if (LimitColsToCO.IsChecked.Value)
                    {
                        onlyCo = true;
                    }
                }

                // A checked box builds from a template file the user chooses; otherwise a plain
                // findings file is built.
                if (onlyCo)
                {
                    BuildfindingsTemplateInternal();
                }
                else
                {
                    BuildFindingsFileInternal();
                }
            }
        }

        /// <summary>
        /// Clear the database that holds TruePlanning data
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Arguments</param>
        private void ClearDatabase_Click(object sender, RoutedEventArgs e)
        {
            if (isLicensed)
            {
                ClearDatabaseInternal();
            }
        }

        /// <summary>
        /// Export the data in the database to a selected file
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Arguments</param>
        private void ExportDatabaseData_Click(object sender, RoutedEventArgs e)
        {
            if (isLicensed)
            {
                DumpDatabaseInternal();
            }
        }

        /// <summary>
        /// Not gated by the license, so About works even when isLicensed is false; any exception is
        /// shown with its full ToString text.
        /// </summary>
        private void AboutBtn_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                AboutView theDialog = new AboutView();
                theDialog.ShowDialog();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: " + ex.ToString());
            }
        }

        private void HelpBtn_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // The URL is computed only on first use. Later clicks show the existing view, so
                // registry changes after that point are not picked up.
                if (_helpView == null)
                {
                    string component = "TrueExplorer";
                    // The fragment adds a fixed context id to the help page URL.
                    var url = GetHelpURL(System.Reflection.Assembly.GetExecutingAssembly()) + "#cshid=" + component;
                    _helpView = new HelpView(url);
                }
                // Show is called on every click, including when the view is already open.
                _helpView.Show();
            }
            catch (Exception exc)
            {
                MessageBox.Show("Error: " + exc.ToString());
            }
        }

        /// <summary>
        /// Reads the per-version key under HKEY_CURRENT_USER. A missing key throws, and
        /// HelpBtn_Click turns that into a message box.
        /// </summary>
        private string GetHelpURL(System.Reflection.Assembly assembly)
        {
            string keyPath = GetHKCUClientKeyPath(assembly);
            RegistryKey rk = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyPath, false);
            if (rk == null)
            {
                throw new Exception("Invalid help registry!");
            }

            string helpDir = (string)rk.GetValue("HelpDir", "");
            if (helpDir == "")
            {
                // When HelpDir is absent or empty, the folder is the assembly's folder plus the
                // country code plus Help; with the english code this ends in \1033\Help.
                helpDir = Path.GetDirectoryName(new Uri(assembly.CodeBase).LocalPath) + "\\" + GetCountryCode(assembly).ToString() + "\\Help";
            }

            string helpRoot = Path.GetPathRoot(helpDir);
            string helpRest = helpDir.Substring(helpRoot.Length);

            //convert to UNC Path
            string helpRootUNC = helpRoot.Replace(":", "$");
            return "file://127.0.0.1/" + helpRootUNC + helpRest + "\\TruePlanner\\TruePlanner.htm";

        }

        /// <summary>
        /// Starts from the english value. A missing key yields english, and a parsed code outside
        /// the three-entry set is replaced by english.
        /// </summary>
        private uint GetCountryCode(System.Reflection.Assembly assembly)
        {
            const uint english = 1033;
            HashSet<uint> helpLanguages = new HashSet<uint>() { english, 33801, 2052 };

            string keyPath = GetHKCUClientKeyPath(assembly);
            uint result = english;
            RegistryKey rk = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyPath, false);
            if (rk != null)
            {
                // GetValue returns an object, so it is turned into text before parsing; the
                // default used when the value is absent is the english code as text.
                if (uint.TryParse(rk.GetValue("CountryCode", english.ToString()).ToString(), out result))
                {
                    if (!helpLanguages.Contains(result))
                    {
                        result = english;
                    }
                }
            }
            return result;
        }

        private string GetHKCUClientKeyPath(System.Reflection.Assembly assembly)
        {
            // The registry key depends on the file version of the assembly. For example, file
            // version 16.2 reads "Software\TorsaNo\TruePlanning_16_2".
            var fileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(assembly.Location);
            string major = fileVersionInfo.FileMajorPart.ToString();
            string minor = fileVersionInfo.FileMinorPart.ToString();
            // Only the major and minor parts are used, so builds that share them read the same
            // settings key.
            return "Software\\TorsaNo\\TruePlanning_" + major + "_" + minor;
        }

        private void SearchResultsLB_Selected(object sender, RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Cleared by CanUseGui(false) so that clicks on search result entries are ignored while a
        /// task runs.
        /// </summary>
        bool CanOpenFile = true;
        /// <summary>
        /// A click on a result entry passes its text to the view model, the same call that
        /// SearchResultsLB_SelectionChanged makes for a selection.
        /// </summary>
        private void TextBlock_MouseUp(object sender, MouseButtonEventArgs e)
        {
            if (!CanOpenFile)
            {
                return;
            }

            var textBlock = sender as TextBlock;
            if (textBlock != null)
            {
                string tBlockSTr = textBlock.Text;
                if (tBlockSTr != null)
                {
                    GetMainVM().FileSelectedInListBox(tBlockSTr);
                }
            }
        }

        private void BuildFindingsTemplate_Click(object sender, RoutedEventArgs e)
        {
        }

        /// <summary>
        /// Like the findings flows, this loops until the user cancels or names a file that does not
        /// yet exist. Unlike imports, it unlocks the GUI itself after CreatePhaseChart returns
        /// instead of waiting for a task-complete event.
        /// </summary>
        private void CreateGraph_Click(object sender, RoutedEventArgs e)
        {
            if (isLicensed)
            {
                bool stayOpen = true;
                bool wantToContinue = false;
                string findingsFileName = string.Empty;
                while (stayOpen)
                {
                    findingsFileName = GetFindingsFileName("Provide file name for an Excel file to house Graphs");
                    if (string.IsNullOrEmpty(findingsFileName))
                    {
                        // user canceled, so just get out
                        stayOpen = false;
                    }
                    else if (!File.Exists(findingsFileName))
                    {
                        // we found a file name that doesn't exist, so that works, we can exit
                        stayOpen = false;
                        wantToContinue = true;
                    }
                    else
                    {
                        // For an existing file, a message is shown and the dialog opens again on
                        // the next pass.
                        DisplayMsg("A new file needs to be used, please provide a name for a file that does not exist");
                    }
                }

                if (wantToContinue)
                {
                    // Disables the controls and shows the wait cursor for the length of the chart
                    // build.
                    CanUseGui(false);

                    // now build the findings file
                    myVM.CreatePhaseChart(findingsFileName);
                    CanUseGui(true);

                }

            }
        }

        /// <summary>
        /// Construction errors are reported here: the message is shown through the engine, and the
        /// window then closes.
        /// </summary>
        private void MainWin_Loaded(object sender, RoutedEventArgs e)
        {
            if (!string.IsNullOrEmpty(errState))
            {
                DisplayMsg(errState);
                CloseApp();
            }
        }

        /// <summary>
        /// Close the app
        /// </summary>
        private void CloseApp()
        {
            Close();
        }

        /// <summary>
        /// Display the open project dialog and all for the selection of TPPRJ files
        /// </summary>
        private void OpenProjectFromMenu()
        {
            // A cancelled dialog returns an empty string, which OpenProject treats as nothing to
            // do.
            var prjFnam = GetProjectFileName();
            OpenProject(prjFnam, new List<int>());
        }

        #region PbsTreeGeneration
        /// <summary>
        /// Open the project and files it with PbsElements
        /// </summary>
        /// <param name="tpprjFileName"></param>
        private void OpenProject(string tpprjFileName, List<int> highlightRows)
        {
            // A fresh view model and PbsTree pair is built on each call, so opening the same file
            // twice adds two columns. highlightRows is passed through to the fill, and the menu
            // path sends an empty list.
            if (string.IsNullOrEmpty(tpprjFileName))
            {
                return;
            }

            try
            {
                this.Cursor = Cursors.Wait;


                var pbsVM = new PbsTreeViewModel();
                pbsVM.SetGuiEngine(myEng);
                PbsTree pbsT = new PbsTree(pbsVM, this);
                pbsT.HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch;
                pbsT.VerticalAlignment = System.Windows.VerticalAlignment.Stretch;
                // The view model is wired to the engine and to its tree before filling.
                pbsVM.SetPbsTreeInterface(pbsT);

                // now fill the PbsTreeViewModel with the PbsElement data from the database
                if (!pbsVM.FillFromProject(tpprjFileName, highlightRows))
                {
                    // When the fill fails, no tree is added and the finally block still restores
                    // the cursor.
                    return;
                }

                //After filling lets set the data context
                pbsT.DataContext = pbsVM;

                GridAddNewTree(pbsT, MainScrollGrid);

                // Scrolls to the new column, which GridAddNewTree always appends on the right.
                projectScroller.ScrollToRightEnd();
            }
            finally
            {
                this.Cursor = Cursors.Arrow;
            }
        }

        /// <summary>
        /// Close all open projects
        /// </summary>
        private void CloseAllProjects()
        {
            // Removes every tree along with the row and column definitions, so the next tree
            // starts again at column 0.
            GridClear(MainScrollGrid);
        }
        #endregion

        #region WindowDocking

        /// <summary>
        /// This body is empty, so the re-dock command has no effect beyond the license check.
        /// </summary>
        private void ReDockWindows()
        {
        }
        #endregion

        #region ImportEvents
        /// <summary>
        /// Import the selected tpprj file
        /// </summary>
        private void ImportSingleProject()
        {
            var fnam = GetProjectFileName();
            if (string.IsNullOrEmpty(fnam))
            {
                return;
            }
            // The GUI stays locked until a task-complete event arrives with TaskComplete true;
            // this method does not unlock it.
            CanUseGui(false);
            myVM.SingleImport(fnam);
        }

        /// <summary>
        /// Import the path and all TPPRJ files found in the path and including subdirectories
        /// </summary>
        private void BulkProjectImport()
        {
            var path = GetBulkImportPath();
            if (string.IsNullOrEmpty(path))
            {
                return;
            }
            // Follows the same locking rule as the single import; the view model receives only the
            // root folder.
            CanUseGui(false);
            myVM.BulkImport(path);
        }
        #endregion


        #region Search_Remove_File_Management
        /// <summary>
        /// Search for the provide criteriafrom the provided text event. That can be a path, field, string, etc
        /// </summary>
        private void SearchDB()
        {
            // The cursor is set before the try so that the finally block restores it, including on
            // the early return for empty text.
            this.Cursor = Cursors.Wait;
            try
            {
                var searchStr = searchBox.Text;
                if (string.IsNullOrEmpty(searchStr))
                {
                    return;
                }
                var result = GetMainVM().SearchForFiles(searchStr);
                // Old results are dropped before the null check, so a search that returns null
                // leaves the list empty instead of showing stale entries.
                SearchResultsLB.DataContext = null;

                if (result == null)
                {
                    return;
                }
                SearchResultsLB.DataContext = result;
            }
            finally
            {
                this.Cursor = Cursors.Arrow;
            }
        }
        /// <summary>
        /// Display TPPRJ TPPRT meta data
        /// </summary>
        private void FileDataDisplay()
        {
            // The wait cursor covers the synchronous FileDataDisplay call on the view model.
            this.Cursor = Cursors.Wait;
            var vm = GetMainVM();
            IGuiEngine ui = new GuiEngine(this);
            vm.FileDataDisplay();
            this.Cursor = Cursors.Arrow;
        }

        /// <summary>
        /// Clear the search from the DB and related fields such as search text
        /// </summary>
        private void ClearSearchResultsInternal()
        {
            // Also disables the findings and graph buttons, and EnableButtons records that in
            // curEnableButtons.
            searchBox.Text = string.Empty;
            SearchResultsLB.DataContext = null;
            EnableButtons(false);
        }

        /// <summary>
        /// Clear the entire database.
        /// </summary>
        private void ClearDatabaseInternal()
        {
            try
            {
                this.Cursor = Cursors.Wait;
                // Only an explicit Yes proceeds; No or closing the box returns through the finally
                // block, which restores the cursor.
                if (MessageBox.Show("Proceed with clearing database?", "Clear database", MessageBoxButton.YesNo)
                    != MessageBoxResult.Yes)
                {
                    return;
                }
                var vm = GetMainVM();
                vm.ClearDatabase();
                // Search results are cleared after the database so the list stops showing entries
                // from the cleared data.
                ClearSearchResultsInternal();
            }
            finally
            {
                this.Cursor = Cursors.Arrow;
            }
        }
        /// <summary>
        /// Dump the entire database to a file
        /// </summary>
        private void DumpDatabaseInternal()
        {
            try
            {
                // The dialog appears before the wait cursor is set; cancelling returns an empty
                // name and nothing is written.
                string dbDumpFileName = GetDBDumpFileName();
                if (string.IsNullOrEmpty(dbDumpFileName))
                {
                    return;
                }

                this.Cursor = Cursors.Wait;
                var vm = GetMainVM();
                vm.DumpDatabase(dbDumpFileName);
            }
            finally
            {
                this.Cursor = Cursors.Arrow;
            }
        }

        /// <summary>
        /// This will call methods to build the findings file  for the PBS Element selected in the listbox
        /// </summary>
        private void BuildFindingsFileInternal()
        {
            // get file name to save
            bool stayOpen = true;
            bool wantToContinue = false;
            string findingsFileName = string.Empty;
            // The save dialog reopens until the user cancels (empty name) or gives a path that
            // does not exist. With the dialog's overwrite prompt off, this loop is what keeps an
            // existing file from being chosen.
            while (stayOpen)
            {
                findingsFileName = GetFindingsFileName(string.Empty);
                if (string.IsNullOrEmpty(findingsFileName))
                {
                    // user canceled, so just get out
                    stayOpen = false;
                }
                else if (!File.Exists(findingsFileName))
                {
                    // we found a file name that doesn't exist, so that works, we can exit
                    stayOpen = false;
                    wantToContinue = true;
                }
                else
                {
                    DisplayMsg("A new file needs to be used, please provide a name for a file that does not exist");
                }
            }

            if (wantToContinue)
            {
                // Locks the GUI; unlocking is left to the task-complete event, as with imports.
                CanUseGui(false);

                // is the use search criteri checked ?
                bool limitPBSElementsbyTemplate = false;
                // An indeterminate checkbox counts as unchecked.
                if (UseSearchCriteraPBS.IsChecked.HasValue)
                {
                    if (UseSearchCriteraPBS.IsChecked.Value)
                    {
                        limitPBSElementsbyTemplate = true;
                    }
                }

                // now build the findings file
                myVM.BuildFindingsFile(findingsFileName, limitPBSElementsbyTemplate);
            }
        }

        /// <summary>
        /// This will call methods to build the findings file  for the PBS Element selected in the listbox
        /// </summary>
        private void BuildfindingsTemplateInternal()
        {
            // First get template file name
            var FindingsTemplateFileName = string.Empty;
            // The template is chosen first, and cancelling here returns before any save dialog
            // appears.
            FindingsTemplateFileName = GetFindingsTemplateFileName();

            if (string.IsNullOrEmpty(FindingsTemplateFileName))
            {
                return;
            }

            //Next get the name to save it to
            bool stayOpen = true;
            bool wantToContinue = false;
            string findingsFileName = string.Empty;
            while (stayOpen)
            {
                findingsFileName = GetFindingsFileName(string.Empty);
                if (string.IsNullOrEmpty(findingsFileName))
                {
                    // user canceled, so just get out
                    stayOpen = false;
                }
                else if (!File.Exists(findingsFileName))
                {
                    // we found a file name that doesn't exist, so that works, we can exit
                    stayOpen = false;
                    wantToContinue = true;
                }
                else
                {
                    DisplayMsg("A new file needs to be used, please provide a name for a file that does not exist");
                }
            }

            if (wantToContinue)
            {

                // Uses the same lock and checkbox handling as BuildFindingsFileInternal; the view
                // model receives the template path, the output path and the flag.
                CanUseGui(false);

                // is the use search criteri checked ?
                bool limitPBSElementsbyTemplate = false;
                if (UseSearchCriteraPBS.IsChecked.HasValue)
                {
                    if (UseSearchCriteraPBS.IsChecked.Value)
                    {
                        limitPBSElementsbyTemplate = true;
                    }
                }

                // now build the findings file
                myVM.BuildFindingsFileFromTemplate(FindingsTemplateFileName, findingsFileName, limitPBSElementsbyTemplate);
            }


        }

        #endregion

        /// <summary>
        /// IMainWindow entry point that lets the engine open a project with chosen rows
        /// highlighted.
        /// </summary>
        public void OpenProjectForEngine(string fileName, List<int> highlightRows)
        {
            OpenProject(fileName, highlightRows);
        }

        public void SetStatusBar(string msg)
        {
            // Also the target of the engine's status event, through HandleSetStatusMsg.
            statTB.Text = msg;
        }

        public void RemoveChildPbsControl(Guid id)
        {
            // Scans the MainScrollGrid children, each a Border wrapping a PbsTree, and removes the
            // first one whose tree Id matches; an unknown id removes nothing. Only the child
            // element is removed, and its column definition stays in the grid.
            int containerIndex = -1;
            int foundIndex = -1;
            foreach (var cont in MainScrollGrid.Children)
            {
                ++foundIndex;
                var bord = cont as Border;
                if (cont != null)
                {
                    var actPbsTree = bord.Child as PbsTree;
                    if (actPbsTree != null)
                    {
                        if (actPbsTree.Id == id)
                        {
                            containerIndex = foundIndex;
                            break;
                        }
                    }
                }
            }

            if (containerIndex >= 0)
            {
                // Removal happens after the loop because the children collection cannot change
                // while it is being enumerated.
                MainScrollGrid.Children.RemoveAt(containerIndex);
            }
        }
        #region FileNameDialogs


        // <summary>
        // This method will put up the load dialog and return the selected project to the caller
        // </summary>
        private string GetProjectFileName()
        {
            // One filter accepts both project extensions. RestoreDirectory false leaves the
            // process current directory wherever the dialog sets it.
            Microsoft.Win32.OpenFileDialog dlg = new Microsoft.Win32.OpenFileDialog();
            dlg.Filter = "TruePlanning (*.tpprj, *.tpprt)|*.tpprj; *.tpprt";
            dlg.FilterIndex = 1;
            dlg.RestoreDirectory = false;
            string openfileNamePath = string.Empty;

            if (dlg.ShowDialog().GetValueOrDefault())
            {
                openfileNamePath = dlg.FileName;
            }
            return openfileNamePath;
        }

        // <summary>
        // This method will put up a save dailog for the database dump file
        // </summary>
        // <returns>The file requested to save the data in</returns>
        string lastPath = string.Empty;
        /// <summary>
        /// lastPath is shared by the dialogs below: the file dialogs store the folder of the chosen
        /// file, the folder picker stores the chosen folder itself, and the file dialogs fall back
        /// to the desktop while it is empty. This one uses the Code Pack save dialog with csv as
        /// the default extension and no overwrite prompt, so an existing file can be picked without
        /// a warning.
        /// </summary>
        private string GetDBDumpFileName()
        {
            string outFile = string.Empty;
            if (string.IsNullOrEmpty(lastPath))
            {
                lastPath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
            }

            CommonSaveFileDialog dlg = new CommonSaveFileDialog();
            dlg.CreatePrompt = false;
            dlg.DefaultDirectory = lastPath;
            dlg.DefaultExtension = "csv";
            dlg.EnsurePathExists = true;

            dlg.OverwritePrompt = false;
            dlg.Title = "Select file for Data Export";
            if (dlg.ShowDialog() == CommonFileDialogResult.Ok)
            {
                outFile = dlg.FileName;
                lastPath = Path.GetDirectoryName(outFile);
            }
            return outFile;
        }

        // <summary>
        // This method will put up a save dailog for the findings file
        // </summary>
        // <returns>The file requested to save the data in</returns>
        private string GetFindingsFileName(string dlgTitle)
        {
            // A standard save dialog limited to xlsx. The title falls back to a default when
            // dlgTitle is empty, which is how the findings flows call it, while graph creation
            // passes its own title.
            string outFile = string.Empty;

            SaveFileDialog dlg = new Microsoft.Win32.SaveFileDialog();

            dlg.CheckPathExists = true;
            dlg.OverwritePrompt = false;


            dlg.Filter = "xlsx (*.xlsx)|*.xlsx";


            if (string.IsNullOrEmpty(lastPath))
            {
                lastPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
            }

            dlg.InitialDirectory = lastPath;

            if (string.IsNullOrEmpty(dlgTitle))
            {
                dlg.Title = "Provide name for Findings file";
            }
            else
            {
                dlg.Title = dlgTitle;
            }

            if (dlg.ShowDialog().GetValueOrDefault())
            {
                outFile = dlg.FileName;
                lastPath = Path.GetDirectoryName(outFile);
            }


            return outFile;
        }

        /// <summary>
        /// Sets InitialDirectory, to the desktop, only when lastPath is empty; otherwise the dialog
        /// picks its own starting folder. It never updates lastPath.
        /// </summary>
        private string GetFindingsTemplateFileName()
        {
            Microsoft.Win32.OpenFileDialog dlg = new Microsoft.Win32.OpenFileDialog();
            if (string.IsNullOrEmpty(lastPath))
            {
                dlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
            }
            dlg.Filter = "Excel (*.xlsx)|*.xlsx";
            dlg.FilterIndex = 1;
            dlg.RestoreDirectory = false;
            string openfileNamePath = string.Empty;

            if (dlg.ShowDialog().GetValueOrDefault())
            {
                openfileNamePath = dlg.FileName;
            }
            return openfileNamePath;
        }

        /// <summary>
        /// This method will put up a save dailog for an xlsx data file
        /// </summary>
        /// <returns>The file requested to save the data in</returns>
        private string GetFindingsFileNameBad()
        {
            string outFile = string.Empty;
            if (string.IsNullOrEmpty(lastPath))
            {
                lastPath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
            }

            CommonSaveFileDialog dlg = new CommonSaveFileDialog();
            dlg.CreatePrompt = false;
            dlg.DefaultDirectory = lastPath;
            dlg.DefaultExtension = "xlsx";
            dlg.EnsurePathExists = true;

            dlg.OverwritePrompt = false;
            dlg.Title = "Select file for Data ";
            if (dlg.ShowDialog() == CommonFileDialogResult.Ok)
            {
                outFile = dlg.FileName;
                lastPath = Path.GetDirectoryName(outFile);
            }
            return outFile;
        }
        /// <summary>
        /// This method will put up a dailog box that will allow the user with the path to import queries from
        /// </summary>
        /// <returns>The folder selected for the import</returns>
        private string GetBulkImportPath()
        {
            CommonOpenFileDialog dlg = new CommonOpenFileDialog();
            dlg.IsFolderPicker = true;
            dlg.DefaultDirectory = lastPath;

            CommonFileDialogResult result = dlg.ShowDialog();


            string outFile = string.Empty;
            if (result == CommonFileDialogResult.Ok)
            {
                outFile = dlg.FileName;
                lastPath = outFile;
            }
            return outFile;
        }
        #endregion


        #region GridOperations
        /// <summary>
        /// This method fills the main window with PbsTree controls with test data so we can 
        /// see what the UI will look like
        /// </summary>
        private void FillWithTestData()
        {
            for (int ii = 100; ii < 1000; ii += 100)
            {
                PbsTreeViewModel pbsVM = new PbsTreeViewModel();
                PbsTree pbsT = new PbsTree(pbsVM, this);
                pbsVM.SetPbsTreeInterface(pbsT);

                //fill it with junk
                pbsVM.FillWithTestData(ii, 100);

                pbsT.DataContext = pbsVM;

                GridAddNewTree(pbsT, MainScrollGrid);

            }

        }

        /// <summary>
        /// Routes the message through the engine and throws when the engine was never created.
        /// </summary>
        private void DisplayMsg(string inMsg)
        {
            if (myEng == null)
            {
                throw new Exception("Cannot display message because the GuiEngine object is not instantiated");
            }
            myEng.DisplayMsg(inMsg);
        }

        /// <summary>
        /// A selected string entry is forwarded to the view model; non-string items or a cleared
        /// selection do nothing.
        /// </summary>
        private void SearchResultsLB_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            string actString = SearchResultsLB.SelectedItem as string;

            if (actString != null)
            {
                GetMainVM().FileSelectedInListBox(actString);
            }
        }

        /// <summary>
        /// Delegates to the view model, which fills the caller's list.
        /// </summary>
        private void GetFilesFromDirectoriesRecursive(string path, ref List<string> filesFound)
        {
            myVM.GetFilesFromDirectoriesRecursive(path, ref filesFound);
        }

        /// <summary>
        /// Lazy creation: the first call subscribes to the engine's status and task-complete
        /// events, constructs the view model and subscribes to its button event, and later calls
        /// return the same instance. ConstructionCode makes the first call, so myEng must already
        /// be set.
        /// </summary>
        private MainViewModel GetMainVM()
        {
            if (myVM == null)
            {
                myEng.SetStatusEvent += HandleSetStatusMsg;
                myEng.TaskCompleteEvent += HandleTaskComplete;
                myVM = new MainViewModel(myEng);
                myVM.EnableFileGenButtonsEvent += HandleEnableButtonsEvent;
            }
            return myVM;
        }

        private void HandleSetStatusMsg(object sender, IGuiEngine_SetStatus e)
        {
            SetStatusBar(e.Msg);
        }

        /// <summary>
        /// TaskComplete true unlocks the GUI and false locks it; a non-empty TaskMsg is shown
        /// afterwards.
        /// </summary>
        private void HandleTaskComplete(object sender, IGuiEngine_SetTaskComplete e)
        {
            CanUseGui(e.TaskComplete);
            if (!string.IsNullOrEmpty(e.TaskMsg))
            {
                myEng.DisplayMsg(e.TaskMsg);
            }
        }

        /// <summary>
        /// Switches the cursor and every ribbon control together between the locked and unlocked
        /// states.
        /// </summary>
        private void CanUseGui(bool canUse)
        {
            if (canUse)
            {
                this.Cursor = Cursors.Arrow;
            }
            else
            {
                this.Cursor = Cursors.Wait;
            }

            searchBox.IsEnabled = canUse;
            ClearSeaerch.IsEnabled = canUse;
            SearchEnter.IsEnabled = canUse;

            OpenProjectBtn.IsEnabled = canUse;
            CloseAllProjectsBtn.IsEnabled = canUse;
            ImportFileBtn.IsEnabled = canUse;
            BulkImportBtn.IsEnabled = canUse;
            FileDataBtn.IsEnabled = canUse;
            ClearDatabase.IsEnabled = canUse;
            AboutBtn.IsEnabled = canUse;
            // When unlocking, the two result-dependent buttons return to curEnableButtons instead
            // of true: with curEnableButtons false, CanUseGui(true) still leaves them disabled.
            // When locking, both become false.
            BuildFindings.IsEnabled = canUse ? curEnableButtons : canUse;
            // Makes TextBlock_MouseUp ignore result clicks while the GUI is locked.
            CanOpenFile = canUse;
            LimitColsToCO.IsEnabled = canUse;
            UseSearchCriteraPBS.IsEnabled = canUse;
            CreateGraph.IsEnabled = canUse ? curEnableButtons : canUse;
        }

        /// <summary>
        /// Clears the definitions as well as the children, so GridAddNewTree restarts at row 0,
        /// column 0.
        /// </summary>
        private void GridClear(Grid inG)
        {
            inG.RowDefinitions.Clear();
            inG.ColumnDefinitions.Clear();
            inG.Children.Clear();

        }

        /// <summary>
        /// Each tree is wrapped in a rounded Border and placed in a new auto-width column of row 0,
        /// at an index equal to the number of column definitions before the add. For example, with
        /// two columns already defined, nColumns is 2, so the new border goes to column 2 and three
        /// definitions remain.
        /// </summary>
        private void GridAddNewTree(PbsTree inTree, Grid inG)
        {
            // see if we have a gor row object, add it if we don't
            if (inG.RowDefinitions.Count() == 0)
            {
                // The single row is created on the first add, and every tree shares it.
                RowDefinition noRow = new RowDefinition();
                inG.RowDefinitions.Add(noRow);
            }

            int nColumns = inG.ColumnDefinitions.Count();
            Border bord = new Border();
            bord.BorderBrush = Brushes.White;

            bord.BorderThickness = new Thickness(2.0, 2.0, 2.0, 2.0);
            bord.CornerRadius = new CornerRadius(8.0, 8.0, 3.0, 3.0);
            bord.Margin = new Thickness(5, 0, 5, 0);
            // Caps each tree at 400 device-independent pixels while the auto column sizes to its
            // content.
            bord.MaxWidth = 400.0;
            // Each two-character string is parsed in base 16 into the red, green and blue bytes of
            // the background.
            bord.Background = new SolidColorBrush(Color.FromRgb(Convert.ToByte("D3", 16), Convert.ToByte("E2", 16), Convert.ToByte("FB", 16)));

            bord.Child = inTree;

            // add in the new column
            var newCol = new ColumnDefinition();
            newCol.Width = new GridLength(50, GridUnitType.Auto);
            inG.ColumnDefinitions.Add(newCol);

            Grid.SetRow(bord, 0);
            Grid.SetColumn(bord, nColumns);
            inG.Children.Add(bord);
        }

        private void StackPanel_MouseUp(object sender, MouseButtonEventArgs e)
        {

        }

        #endregion

        #region EnableBtns
        /// <summary>
        /// Passes the view model's enable event on to EnableButtons.
        /// </summary>
        private void HandleEnableButtonsEvent(object sender, MainViewModelEnableButtonsEventArgs e)
        {
            EnableButtons(e.EnableButton);
        }

        /// <summary>
        /// Sets both buttons directly and records the state for CanUseGui; it does not check
        /// whether the GUI is currently locked.
        /// </summary>
        private void EnableButtons(bool enable)
        {
            curEnableButtons = enable;
            BuildFindings.IsEnabled = enable;
            CreateGraph.IsEnabled = enable;

        }
        #endregion

    }
}

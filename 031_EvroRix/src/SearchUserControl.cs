/*
 * Hosts two WPF tree views, a property tree (myTreeViewNYS) and a filter/category tree with
 * buttons, and runs searches against the shared ApplicationSpace.Workspace. Workspace, option and
 * message-box events either rebuild a tree's data source from the workspace or rerun the search.
 * DoSearch builds the filter conditions, queries EvroRixQueryDataTable through LinqQuery, and
 * writes the result tables back into workspace properties. Filter state is shared through
 * Workspace.TreeViewFilterConditions, which both the button handlers and the distribution-finder
 * handler change before they call DoSearch.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace EvroRix
{
    public partial class SearchUserControl : EvroRixBaseControl
    {
        /// <summary>
        /// InitializeComponent must run first because it creates the tree view fields that the
        /// event hooks and SetDefaultValues below use.
        /// </summary>
        public SearchUserControl()
        {
            this.InitializeComponent();

            // Hook events of workspace
            ApplicationSpace.Workspace.OnImportExcelFinished    += Workspace_OnImportExcelFinished;
            ApplicationSpace.Workspace.OnPushFindingToControls  += Workspace_OnPushFindingToControls;

            // Every handler is attached to shared ApplicationSpace objects, so each instance of
            // this control reacts to every workspace, option and message-box notification.
            ApplicationSpace.ApplicationOptions.OnDataGridSettingChanged += ApplicationOptions_OnDataGridSettingChanged;
            ApplicationSpace.EvroRixMessageBox.OnMessageBoxButtonClicked += EvroRixMessageBox_OnMessageBoxButtonClicked;
            ApplicationSpace.Workspace.OnOpenClicked += Workspace_OnOpenClicked;
            ApplicationSpace.Workspace.OnTreeViewFilterConditionsChanged += Workspace_OnTreeViewFilterConditionsChanged;
            ApplicationSpace.Workspace.OnTreeViewPropertyDataTableChanged += Workspace_OnTreeViewPropertyDataTableChanged;
            ApplicationSpace.Workspace.OnTreeViewCategoryDataTableChanged += Workspace_OnTreeViewCategoryDataTableChanged;
            ApplicationSpace.Workspace.OnDitributionFinderOptionsChanged += Workspace_OnDitributionFinderOptionsChanged;

            // Hook events of controls
            myTreeViewWithButtonFilter.MyWpfButtonClick += myTreeViewWithButtonFilter_MyWpfButtonClick;
            // The filter tree raises two button events: one runs a plain property search and the
            // other runs a category search (see the two handlers below).
            myTreeViewWithButtonFilter.MyWpfAddMoreButtonClick += myTreeViewWithButtonFilter_MyWpfAddMoreButtonClick;

            // Resets both trees only after all hooks are attached.
            SetDefaultValues();
        }

        /// <summary>
        /// Public so other code can return both trees to their initial state without rebuilding the
        /// control.
        /// </summary>
        public void SetDefaultValues()
        {
            myTreeViewNYS.SetDefaultValues();
            myTreeViewWithButtonFilter.SetDefaultValues();
        }

        /// <summary>
        /// Expose the hosted tree views so other parts of the application can read or drive them
        /// directly.
        /// </summary>
        public MyTreeView GetMyTreeViewControl() { return myTreeViewNYS; }
        public MyTreeViewWithButton GetMyTreeViewWithButtonControl() { return myTreeViewWithButtonFilter; }

        private void Search_Load(object sender, EventArgs e)
        {
            // PageTitle is inherited from EvroRixBaseControl and is set on Load rather than in the
            // constructor.
            PageTitle = "Search EvroRix Database";
        }

        private void Workspace_OnImportExcelFinished(object sender, EventArgs e)
        {
            // A finished Excel import reruns the full search so the trees and the grid reflect the
            // new data.
            DoSearch();
        }

        private void Workspace_OnPushFindingToControls(object sender, EventArgs e)
        {
            // Both trees are locked while a finding is being replaced or when the application is
            // unlicensed; in every other case both are enabled again.
            if (ApplicationSpace.OpenFindingsUserControl.ReplaceFinding || !ApplicationSpace.IsLicensed)
            {
                myTreeViewNYS.IsEnabled = false;
                myTreeViewWithButtonFilter.IsEnabled = false;
            }
            else
            {
                myTreeViewNYS.IsEnabled = true;
                myTreeViewWithButtonFilter.IsEnabled = true;
            }
        }

        private void ApplicationOptions_OnDataGridSettingChanged(object sender, EventArgs e)
        {
            DoSearch();
        }

        private void Workspace_OnOpenClicked(object sender, EventArgs e)
        {
            DoSearch();
        }

        private void Workspace_OnTreeViewFilterConditionsChanged(object sender, EventArgs e)
        {
            UpdateFilterConditionsContext();
        }

        private void Workspace_OnTreeViewPropertyDataTableChanged(object sender, EventArgs e)
        {
            UpdatePropertyDataContext();
        }

        private void Workspace_OnTreeViewCategoryDataTableChanged(object sender, EventArgs e)
        {
            UpdateCategoryDataContext();
        }

        private void Workspace_OnDitributionFinderOptionsChanged(object sender, EventArgs e)
        {
            // The distribution range must be merged into the conditions before DoSearch reads
            // them, otherwise the search would run with the old range.
            ChangeFilterCondtionsByDistributionFinderOptions();
            DoSearch();
        }

        private void EvroRixMessageBox_OnMessageBoxButtonClicked(object sender, EventArgs e)
        {
            // Guards against the shared message box having been released before this handler runs.
            if (ApplicationSpace.EvroRixMessageBox == null)
            {
                return;
            }

            switch (ApplicationSpace.EvroRixMessageBox.MessageBoxActionEnum)
            {
                case GlobalDefinitions.MessageBoxActionEnum.NA:
                case GlobalDefinitions.MessageBoxActionEnum.NC:
                case GlobalDefinitions.MessageBoxActionEnum.NAAndNC:
                case GlobalDefinitions.MessageBoxActionEnum.Both:
                {
                    // Only a Yes answer for one of these four actions re-enables the trees,
                    // undoing the lock that the push-finding handler may have applied.
                    if (ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.Yes)
                    {
                        // Keep user able to search again
                        myTreeViewNYS.IsEnabled = true;
                        myTreeViewWithButtonFilter.IsEnabled = true;
                    }
                    break;
                }

                default:
                    {
                        break;
                    }
            }
        }

        /// <summary>
        /// Merges the distribution finder's Min/Max for its selected column into the filter
        /// conditions. It returns without changes if there is no property table or that table has
        /// no Name column. ToTable(true, ...) keeps distinct Name/ValueType rows, and the primary
        /// key on Name lets Rows.Find look up a column's value type. Setting that key requires each
        /// Name to appear with only one ValueType.
        /// </summary>
        private void ChangeFilterCondtionsByDistributionFinderOptions()
        {
            Dictionary<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> conditions = ApplicationSpace.Workspace.TreeViewFilterConditions.Conditions;
            GlobalDefinitions.DistributionFinderOptions dfOptions = ApplicationSpace.Workspace.DistributionFinderOptions;

            if (ApplicationSpace.Workspace.TreeViewPropertyDataTable == null || ApplicationSpace.Workspace.TreeViewPropertyDataTable.Columns.IndexOf("Name") < 0)
            {
                return;
            }
            DataTable temp = ApplicationSpace.Workspace.TreeViewPropertyDataTable.DefaultView.ToTable(true, new string[] { "Name", "ValueType" });
            temp.PrimaryKey = new DataColumn[] { temp.Columns["Name"] };

            bool pIsNameExist = false;
            // Only the first condition whose key Name matches the selected column is updated in
            // place; its ChildItem is changed directly, not replaced.
            foreach (KeyValuePair<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> item in conditions)
            {
                if (item.Key.Name == dfOptions.SelectedColumnName)
                {
                    item.Value.Min = dfOptions.Minimum;
                    item.Value.Max = dfOptions.Maximum;

                    pIsNameExist = true;
                    break;
                }
            }

            if (!pIsNameExist)
            {
                GlobalDefinitions.ParentItem parentItem = new GlobalDefinitions.ParentItem();
                GlobalDefinitions.ChildItem childItem = new GlobalDefinitions.ChildItem();

                parentItem.Name = dfOptions.SelectedColumnName;

                // With no data grid table the method returns before adding anything and before the
                // notifying assignment at the end, so conditions stay unchanged.
                if (ApplicationSpace.Workspace.DataGridDataTable == null)
                {
                    return;
                }

                DataRow r = temp.Rows.Find(dfOptions.SelectedColumnName);
                if (r != null)
                {
                    // Example: if the distinct table holds Name "Age" with ValueType 2, the new
                    // ParentItem for "Age" gets ValueType 2.
                    parentItem.ValueType = Convert.ToInt16(r["ValueType"]);
                }
                else
                {
                    // A selected column that is not in the property table cannot be given a value
                    // type, so this throws out of the event handler.
                    throw new Exception("Non support value type!!!");
                }

                childItem.Min = dfOptions.Minimum;
                childItem.Max = dfOptions.Maximum;

                conditions.Add(parentItem, childItem);
            }

            ApplicationSpace.Workspace.TreeViewFilterConditions = ApplicationSpace.Workspace.TreeViewFilterConditions; // call set method to notify PropertyChanged of FilterConditions object
        }

        /// <summary>
        /// Pairs the current filter conditions with the property table and binds them to the
        /// property tree.
        /// </summary>
        private void UpdatePropertyDataContext()
        {
            MyDataStruct data    = new MyDataStruct();
            data.FilterConditions = ApplicationSpace.Workspace.TreeViewFilterConditions;
            data.DataSource      = ApplicationSpace.Workspace.TreeViewPropertyDataTable;
            myTreeViewNYS.DataSource = data;
        }

        /// <summary>
        /// Pairs the current filter conditions with the category table and binds them to the filter
        /// tree.
        /// </summary>
        private void UpdateCategoryDataContext()
        {
            MyDataStruct data    = new MyDataStruct();
            data.FilterConditions = ApplicationSpace.Workspace.TreeViewFilterConditions;
            data.DataSource      = ApplicationSpace.Workspace.TreeViewCategoryDataTable;
            myTreeViewWithButtonFilter.DataSource = data;
        }

        private void UpdateFilterConditionsContext()
        {
            MyDataStruct data    = new MyDataStruct();
            data.FilterConditions = ApplicationSpace.Workspace.TreeViewFilterConditions;
            // Only FilterConditions is set here, so the filter tree receives a struct whose
            // DataSource is left at its default.
            myTreeViewWithButtonFilter.DataSource = data;
        }

        /// <summary>
        /// The wait cursor covers the query, which runs synchronously on the calling UI thread.
        /// </summary>
        public void DoSearch()
        {
            Cursor.Current = Cursors.WaitCursor;
            DoSearchLogic();
            Cursor.Current = Cursors.Default;
        }

        private void myTreeViewWithButtonFilter_MyWpfButtonClick(object sender, EventArgs e)
        {
            // Clearing SelectedCategory makes DoSearchLogic treat this as a property search: it
            // rebuilds conditions from the trees and maps the result to the property and grid
            // tables.
            ApplicationSpace.Workspace.TreeViewFilterConditions.PropertiesFromDataGrid = false;
            ApplicationSpace.Workspace.TreeViewFilterConditions.SelectedCategory = "";
            ApplicationSpace.Workspace.TreeViewFilterConditions.CategoryValues = "";

            DoSearch();
        }

        private void myTreeViewWithButtonFilter_MyWpfAddMoreButtonClick(object sender, EventArgs e)
        {
            // A non-empty SelectedCategory switches DoSearchLogic into category mode, where the
            // result becomes the category table.
            ApplicationSpace.Workspace.TreeViewFilterConditions.PropertiesFromDataGrid = true;
            ApplicationSpace.Workspace.TreeViewFilterConditions.SelectedCategory = myTreeViewWithButtonFilter.CategoryString;
            List<string> selectedList = myTreeViewWithButtonFilter.GetTextItemList(ApplicationSpace.Workspace.TreeViewFilterConditions.SelectedCategory);
            ApplicationSpace.Workspace.TreeViewFilterConditions.CategoryValues = "";

            // CategoryValues becomes a comma-separated list with each item wrapped in doubled
            // single quotes. For example, ["A","B"] gives ''A'',''B''. An empty selection leaves
            // it as "".
            if (selectedList.Count > 0)
            {
                ApplicationSpace.Workspace.TreeViewFilterConditions.CategoryValues = ApplicationSpace.Workspace.TreeViewFilterConditions.CategoryValues + $"''{selectedList[0]}''";
                for (int i = 1; i < selectedList.Count; i++)
                {
                    ApplicationSpace.Workspace.TreeViewFilterConditions.CategoryValues = ApplicationSpace.Workspace.TreeViewFilterConditions.CategoryValues + $",''{selectedList[i]}''";
                }
            }

            DoSearch();
        }

        public List<string> GetTextItemList()
        {
            // Returns the selected text items of the filter tree for whichever category is
            // currently stored in the filter conditions.
            return myTreeViewWithButtonFilter.GetTextItemList(ApplicationSpace.Workspace.TreeViewFilterConditions.SelectedCategory);
        }

        /// <summary>
        /// Collects the search state from the controls into the shared filter conditions: the
        /// hide-empty-columns option, the keyword text, the filter tree's own conditions, then the
        /// property tree's changed items. Dictionary.Add throws on a key already present, so
        /// GetUpdatedItems must not return keys that remain in Conditions after
        /// UpdateFilterCondition.
        /// </summary>
        private void UpdateFilterConditions()
        {
            ApplicationSpace.Workspace.TreeViewFilterConditions.HideEmptyColumn = ApplicationSpace.ApplicationOptions.HideEmptyColumns;
            System.Windows.Controls.TextBox pTextBoxKW = this.myTreeViewNYS.GetKeywordTextBoxControl();
            if (pTextBoxKW != null)
            {
                ApplicationSpace.Workspace.TreeViewFilterConditions.AddSearchString(pTextBoxKW.Text);
            }

            myTreeViewWithButtonFilter.UpdateFilterCondition(ApplicationSpace.Workspace.TreeViewFilterConditions.Conditions);
            foreach (KeyValuePair<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> item in myTreeViewNYS.GetUpdatedItems(ApplicationSpace.Workspace.TreeViewFilterConditions.TypeGrouping))
            {
                ApplicationSpace.Workspace.TreeViewFilterConditions.Conditions.Add(item.Key, item.Value);
            }

            ApplicationSpace.Workspace.TreeViewFilterConditions = ApplicationSpace.Workspace.TreeViewFilterConditions; // call set method to notify PropertyChanged of FilterConditions object
        }

        /// <summary>
        /// Runs one search and distributes the result. The conditions are rebuilt from the controls
        /// only for a property search with no distribution column while the project action is
        /// Search. Otherwise the stored conditions are used as they are.
        /// </summary>
        private void DoSearchLogic()
        {
            if (ApplicationSpace.Workspace.TreeViewFilterConditions == null)
            {
                return;
            }

            // when we search from NYS, not from "Member of WOE categories"
            if (( ApplicationSpace.Workspace.TreeViewFilterConditions.SelectedCategory == string.Empty) &&
                (ApplicationSpace.Workspace.DistributionFinderOptions.SelectedColumnName.Length == 0) &&
                (ApplicationSpace.Workspace.Project.ProjectActionEnum == GlobalDefinitions.ProjectActionEnum.Search))
            {
                UpdateFilterConditions();
            }

            DataSet queryResultDataset = null;
            // The query runs over EvroRixQueryDataTable with whatever conditions are currently
            // stored, including category values or distribution ranges set elsewhere.
            LinqQuery myLinqQuery      = new LinqQuery(ApplicationSpace.Workspace.TreeViewFilterConditions, ApplicationSpace.Workspace.EvroRixQueryDataTable);
            queryResultDataset = myLinqQuery.GetFilterQueryResultAsDataSet();
            DataTable pPropertyDataTable = null;
            DataTable pDataGridTable     = null;
            DataTable pCategoryDataTable = null;
            /* 
                This is the schema of queryResultDataset:
                when GlobalDefinitions.FilterConditions.SelectedCategory == string.Empty
                    -DataTable ${0}: properties of query result( which be located query tab and NYS)
                    -DataTable ${1} (only when Tables.Count == 2): query result , which be located in data grid control

                when GlobalDefinitions.FilterConditions.SelectedCategory != string.Empty
                    -DataTable ${0}: category of properties of query result( which be located in "Member of WOE categories")
             */
            if (queryResultDataset != null && queryResultDataset.Tables.Count > 0)
            {
                if (ApplicationSpace.Workspace.TreeViewFilterConditions.SelectedCategory == string.Empty)
                {
                    // In property mode a single table means no grid rows. Any count other than 1
                    // or 2 leaves both tables null.
                    if (queryResultDataset.Tables.Count == 1)
                    {
                        pPropertyDataTable = queryResultDataset.Tables[0];
                        pDataGridTable     = null;
                    }
                    else if (queryResultDataset.Tables.Count == 2)
                    {
                        pPropertyDataTable = queryResultDataset.Tables[0];
                        pDataGridTable     = queryResultDataset.Tables[1];
                    }
                }
                else
                {
                    // In category mode only the first table is used, and the property and grid
                    // tables stay null.
                    pCategoryDataTable     = queryResultDataset.Tables[0];
                }

                // For Save, SaveAs and Export only EvroRixDBDataTable is written, and it receives
                // the grid table, which is null in category mode or when one table came back. The
                // trees and the grid are left untouched.
                if (ApplicationSpace.Workspace.Project.ProjectActionEnum == GlobalDefinitions.ProjectActionEnum.Save ||
                    ApplicationSpace.Workspace.Project.ProjectActionEnum == GlobalDefinitions.ProjectActionEnum.SaveAs ||
                    ApplicationSpace.Workspace.Project.ProjectActionEnum == GlobalDefinitions.ProjectActionEnum.Export)
                {
                    ApplicationSpace.Workspace.EvroRixDBDataTable = pDataGridTable;
                }
                else
                {
                    ApplicationSpace.Workspace.TreeViewPropertyDataTable = pPropertyDataTable; // data soruce of NYS
                    if (ApplicationSpace.Workspace.TreeViewFilterConditions.SelectedCategory == string.Empty)
                    {
                        // In category mode the grid keeps its previous table, because a category
                        // query returns no grid rows.
                        ApplicationSpace.Workspace.DataGridDataTable = pDataGridTable; // data source of data grid

                    }
                    ApplicationSpace.Workspace.TreeViewCategoryDataTable = pCategoryDataTable; // data source of category("Member of WOE categories")
                }
            }
            else
            {
                // clear all, no one matching the search conditions
                ApplicationSpace.Workspace.TreeViewPropertyDataTable = null;
                // An empty or null result clears all three display tables so no stale rows remain.
                ApplicationSpace.Workspace.DataGridDataTable         = null;
                ApplicationSpace.Workspace.TreeViewCategoryDataTable = null;
            }

            // The current finding is reset after a search unless the application is in a
            // transactional edit, which would lose the edited finding.
            if (ApplicationSpace.Workspace.FindingContent != null &&
                ApplicationSpace.ApplicationState != GlobalDefinitions.ApplicationState.TransactionalEdit)
            {
                ApplicationSpace.Workspace.FindingContent.SetDefault();
            }

            // Menu states are refreshed last so they see the tables assigned above.
            ApplicationSpace.Workspace.UpdateMenuStates();
        }
    }
}

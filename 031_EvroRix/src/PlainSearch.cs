using System.Data;

namespace EvroRix
{
    /// <summary>
    /// Where WPF is missing (Mono), the search page's two trees cannot be made. This runs the search that
    /// page runs, over the workspace's filter conditions as they stand, and fills the same tables.
    /// </summary>
    public class PlainSearch
    {
        /// <summary>Stands for the filter tree, whose only member used from outside is this flag.</summary>
        public bool FromNormalize { get; set; }

        public PlainSearch()
        {
            ApplicationSpace.Workspace.OnImportExcelFinished += (s, e) => DoSearch();
            ApplicationSpace.Workspace.OnOpenClicked += (s, e) => DoSearch();
            ApplicationSpace.ApplicationOptions.OnDataGridSettingChanged += (s, e) => DoSearch();
        }

        public PlainSearch GetMyTreeViewWithButtonControl()
        {
            return this;
        }

        public void DoSearch()
        {
            Workspace workspace = ApplicationSpace.Workspace;
            if (workspace.TreeViewFilterConditions == null)
            {
                return;
            }
            workspace.TreeViewFilterConditions.HideEmptyColumn = ApplicationSpace.ApplicationOptions.HideEmptyColumns;

            DataSet result = new LinqQuery(workspace.TreeViewFilterConditions, workspace.EvroRixQueryDataTable).GetFilterQueryResultAsDataSet();
            bool byCategory = workspace.TreeViewFilterConditions.SelectedCategory != string.Empty;
            if (result != null && result.Tables.Count > 0)
            {
                DataTable properties = byCategory ? null : result.Tables[0];
                DataTable grid = !byCategory && result.Tables.Count == 2 ? result.Tables[1] : null;
                GlobalDefinitions.ProjectActionEnum action = workspace.Project.ProjectActionEnum;
                if (action == GlobalDefinitions.ProjectActionEnum.Save || action == GlobalDefinitions.ProjectActionEnum.SaveAs || action == GlobalDefinitions.ProjectActionEnum.Export)
                {
                    workspace.EvroRixDBDataTable = grid;
                }
                else
                {
                    workspace.TreeViewPropertyDataTable = properties;
                    if (!byCategory)
                    {
                        workspace.DataGridDataTable = grid;
                    }
                    workspace.TreeViewCategoryDataTable = byCategory ? result.Tables[0] : null;
                }
            }
            else
            {
                workspace.TreeViewPropertyDataTable = null;
                workspace.DataGridDataTable = null;
                workspace.TreeViewCategoryDataTable = null;
            }

            if (workspace.FindingContent != null && ApplicationSpace.ApplicationState != GlobalDefinitions.ApplicationState.TransactionalEdit)
            {
                workspace.FindingContent.SetDefault();
            }
            workspace.UpdateMenuStates();
        }
    }
}

using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using ValdeTo.Engine;
using ValdeTo.Message;
using ValdeTo.Model;
using ValvoVex.Model;

namespace ValdeTo.Controls
{
    /// <summary>
    /// The search screen: data sets found by full text, the selected data set's categories as filters, its findings
    /// and the selected finding's contents. The selected finding goes to the client as JSON.
    /// </summary>
    public class SearchFindings : UserControl
    {
        private SeachFindingsEngine _seachFindingsEngine = new SeachFindingsEngine();

        public SearchFindings()
        {
            InitializeComponent();
        }

        public void SetDefaultValues(string findingDataSetDBFilePath, string findingDataSetSearchString)
        {
            _seachFindingsEngine.SetDefaultValues();
            _seachFindingsEngine.ConnectDataSet(findingDataSetDBFilePath, findingDataSetSearchString);
            textBoxSearch.Text = findingDataSetSearchString;
            SearchDataSets();
        }

        /// <summary>The client keeps the Enter key from the control and hands it on here: it starts the search.</summary>
        public void EnterKeyPressed()
        {
            SearchDataSets();
        }

        public void DisconnectAllDatabases()
        {
            _seachFindingsEngine.DisconnectAllDatabases();
        }

        private void SearchDataSets()
        {
            _seachFindingsEngine.UpdateDataSetViewDataSource(textBoxSearch.Text);
            SetDataSource(dataGridViewDataSets, _seachFindingsEngine.DataSetDataTable, _seachFindingsEngine.GetDataSetHiddenColumnNames());
            propertyGridFilters.SelectedObject = null;
            SetDataSource(dataGridViewFindings, null, null);
            SetDataSource(dataGridViewFindingContents, null, null);
        }

        private void SetDataSource(DataGridView dgv, DataTable dt, List<string> hiddenColumns)
        {
            _seachFindingsEngine.IsFromCode = true;
            dgv.DataSource = dt;
            _seachFindingsEngine.HideColumns(dgv, hiddenColumns);
            _seachFindingsEngine.ClearGridViewSelection(dgv);
            _seachFindingsEngine.IsFromCode = false;
        }

        private void dataGridViewDataSets_SelectionChanged(object sender, EventArgs e)
        {
            if (_seachFindingsEngine.IsFromCode || dataGridViewDataSets.SelectedRows.Count == 0) return;
            _seachFindingsEngine.SetDataSetId((Guid)dataGridViewDataSets.SelectedRows[0].Cells[Globals.DATATABLE_FIELD_DATASETID].Value);
            UpdateFiltersAndFindings();
        }

        /// <summary>
        /// Lists the categories' values left by the filters set so far, shows the values chosen, and the findings
        /// that meet them.
        /// </summary>
        private void UpdateFiltersAndFindings()
        {
            CustomProperties customProperties = _seachFindingsEngine.CreateCustomProperties();
            foreach (CustomProperty property in customProperties?.Where(p => p != null) ?? Enumerable.Empty<CustomProperty>())
            {
                foreach (QueryCondition condition in _seachFindingsEngine.QueryConditions)
                {
                    if (condition.Field == property.Name) property.Value = condition.Value;
                    else if (condition.Field == property.Name + "_Min") ((NumericItem)property.Value).Min = condition.Value.ToString();
                    else if (condition.Field == property.Name + "_Max") ((NumericItem)property.Value).Max = condition.Value.ToString();
                }
            }
            propertyGridFilters.SelectedObject = customProperties;

            _seachFindingsEngine.UpdateFindingsViewDataSource(customProperties == null);
            SetDataSource(dataGridViewFindings, _seachFindingsEngine.FindingsDataTable, _seachFindingsEngine.GetFindingsHiddenColumnNames());
            SetDataSource(dataGridViewFindingContents, null, null);
        }

        /// <summary>
        /// A category's filter changed: a list value keeps the findings of that value, a range those that lie in it.
        /// Each condition is ordered by its category's column, so that it narrows the categories after it.
        /// </summary>
        private void propertyGridFilters_PropertyValueChanged(object s, PropertyValueChangedEventArgs e)
        {
            GridItem item = e.ChangedItem;
            if (item.Parent?.Value is NumericItem) item = item.Parent;
            string name = item.PropertyDescriptor.Name;
            DataColumnCollection columns = _seachFindingsEngine.FindingToCategoryDataTable.Columns;
            _seachFindingsEngine.QueryConditions.RemoveAll(c => c.Field == name || c.Field == name + "_Min" || c.Field == name + "_Max");

            if (item.Value is NumericItem range)
            {
                int order = columns[name + "_Min"].Ordinal;
                AddCondition(name + "_Min", ">=", Convert.ToDouble(range.Min), order);
                AddCondition(name + "_Max", "<=", Convert.ToDouble(range.Max), order);
            }
            else if (!string.IsNullOrEmpty(item.Value as string))
            {
                AddCondition(name, "=", item.Value, columns[name].Ordinal);
            }
            UpdateFiltersAndFindings();
        }

        private void AddCondition(string field, string op, object value, int order)
        {
            _seachFindingsEngine.QueryConditions.Add(new QueryCondition
            {
                Field = field,
                Operator = op,
                Value = value,
                Logic = Globals.QUERYCONDITION_LOGIC_AND,
                Type = value.GetType(),
                Order = order
            });
        }

        private void dataGridViewFindings_SelectionChanged(object sender, EventArgs e)
        {
            if (_seachFindingsEngine.IsFromCode || dataGridViewFindings.SelectedRows.Count == 0) return;
            _seachFindingsEngine.UpdateSelectedFinding(dataGridViewFindings.SelectedRows[0].Index);
            _seachFindingsEngine.UpdateFindingContentsViewDataSource();
            SetDataSource(dataGridViewFindingContents, _seachFindingsEngine.FindingContentsDataTable, _seachFindingsEngine.GetFindingContentsHiddenColumnNames());
            DotNetMessage.SendMessageBack(TID.DOTNETMESSAGE_SELECTEDFINDING, _seachFindingsEngine.GetSelectedFindingJsonString());
        }

        private void textBoxSearch_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter) EnterKeyPressed();
        }

        //*****************************************************
        #region Component Designer generated code

        private TextBox textBoxSearch;
        private DataGridView dataGridViewDataSets;
        private PropertyGrid propertyGridFilters;
        private DataGridView dataGridViewFindings;
        private DataGridView dataGridViewFindingContents;

        private static DataGridView CreateGrid(string name, DockStyle dock)
        {
            // Rows are never sorted: a selected row's index is its index in the engine's table.
            return new DataGridView
            {
                Name = name,
                Dock = dock,
                Height = 180,
                ReadOnly = true,
                AllowUserToAddRows = false,
                AllowUserToDeleteRows = false,
                MultiSelect = false,
                SelectionMode = DataGridViewSelectionMode.FullRowSelect,
                AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells,
            };
        }

        private void InitializeComponent()
        {
            this.textBoxSearch = new TextBox { Name = "textBoxSearch", Dock = DockStyle.Top };
            this.dataGridViewDataSets = CreateGrid("dataGridViewDataSets", DockStyle.Top);
            this.propertyGridFilters = new PropertyGrid { Name = "propertyGridFilters", Dock = DockStyle.Fill, ToolbarVisible = false };
            this.dataGridViewFindings = CreateGrid("dataGridViewFindings", DockStyle.Fill);
            this.dataGridViewFindingContents = CreateGrid("dataGridViewFindingContents", DockStyle.Bottom);
            var splitContainer = new SplitContainer { Dock = DockStyle.Fill, SplitterDistance = 300 };
            this.SuspendLayout();

            this.textBoxSearch.KeyDown += new KeyEventHandler(this.textBoxSearch_KeyDown);
            this.dataGridViewDataSets.SelectionChanged += new EventHandler(this.dataGridViewDataSets_SelectionChanged);
            this.dataGridViewFindings.SelectionChanged += new EventHandler(this.dataGridViewFindings_SelectionChanged);
            this.propertyGridFilters.PropertyValueChanged += new PropertyValueChangedEventHandler(this.propertyGridFilters_PropertyValueChanged);
            this.dataGridViewFindings.DataBindingComplete += (s, e) =>
            {
                foreach (DataGridViewColumn column in dataGridViewFindings.Columns) column.SortMode = DataGridViewColumnSortMode.NotSortable;
            };

            splitContainer.Panel1.Controls.Add(this.propertyGridFilters);
            splitContainer.Panel2.Controls.Add(this.dataGridViewFindings);
            splitContainer.Panel2.Controls.Add(this.dataGridViewFindingContents);
            this.Controls.Add(splitContainer);
            this.Controls.Add(this.dataGridViewDataSets);
            this.Controls.Add(this.textBoxSearch);
            this.Name = "SearchFindings";
            this.Size = new System.Drawing.Size(762, 447);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}

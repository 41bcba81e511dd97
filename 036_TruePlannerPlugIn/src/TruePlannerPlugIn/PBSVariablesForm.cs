/*
 * Shows a dialog for choosing which variables to import, with a tree of PBS items on the left and
 * a grid of variables on the right. The tree is built from the COProperties table by indent level,
 * and its ticks are stored in that table's Include column. The tree selection, the hide box, the
 * filter text and the IOType list all refresh the grid through FillVariables, which filters the
 * first table of the shared DataSet and binds a reshaped copy. Grid ticks are written straight
 * back to that first table, so the caller sees every edit. If the form closes with DialogResult
 * Cancel, the IsSelected ticks are rebuilt from the settings list.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Melnoro.PlugIn;

namespace TruePlannerPlugIn
{
    public partial class PBSVariablesForm : Form
    {
        /// <summary>
        /// Settings whose LANVEMEXVarInfoList is used on cancel to restore the earlier ticks.
        /// </summary>
        LANVEMEXPlugInSettings _lanvemexPlugInSettings;
        /// <summary>
        /// Shared with the caller and changed in place; Tables[0] holds the variables and the
        /// COProperties table holds the PBS rows.
        /// </summary>
        DataSet _dataSet;
        IPHXHost _host;
        /// <summary>
        /// Maps each tree node to its row position in the COProperties table, so a tick on a node
        /// can be written back to Include.
        /// </summary>
        Dictionary<TreeNode, int> _treeNodeRowIndexDict;

        public LANVEMEXPlugInSettings LANVEMEXPlugInSettings
        {
            get { return _lanvemexPlugInSettings; }
            set { _lanvemexPlugInSettings = value; }
        }

        public DataSet DataSet
        {
            get { return _dataSet; }
            set { _dataSet = value; }
        }

        /// <summary>
        /// Setting SelectedIndex raises SelectedIndexChanged, but FillVariables returns early
        /// because no tree node exists yet. HideSelection is false so the chosen PBS node stays
        /// highlighted while the grid has focus.
        /// </summary>
        public PBSVariablesForm(IPHXHost host, LANVEMEXPlugInSettings lanvemexPlugInSettings, DataSet dataSet)
        {
            InitializeComponent();
            _host = host;
            _lanvemexPlugInSettings = lanvemexPlugInSettings;
            _dataSet = dataSet;
            comboBoxIOType.SelectedIndex = 0;
            treeViewProjectPBS.HideSelection = false;

            _treeNodeRowIndexDict = new Dictionary<TreeNode, int>();
        }

        /// <summary>
        /// FillPBS selects the root at its end, which raises AfterSelect and fills the grid too. A
        /// null DataSet leaves both panes empty.
        /// </summary>
        private void PBSVariablesForm_Shown(object sender, EventArgs e)
        {
            try
            {
                if (_dataSet == null)
                    return;

                UseWaitCursor = true;
                FillPBS();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "TruePlanner Plug-In");
            }
            finally
            {
                UseWaitCursor = false;
            }
        }

        /// <summary>
        /// Copies seven display columns, turns the stored IOType into display text, blanks Value
        /// for anything not input or attribute, and unescapes names and paths. The rowIndex
        /// parameter is not read.
        /// </summary>
        private DataTable GetAdjustedDataTable(DataTable srcDataTable, int rowIndex)
        {
            if (srcDataTable == null)
                return null;

            DataView dv = new DataView(srcDataTable);
            DataTable dt = dv.ToTable("VariableTable", false, Globals.DataItemViewColumns.IsSelected,
                Globals.DataItemViewColumns.Row, Globals.DataItemViewColumns.ItemName,
                Globals.DataItemViewColumns.IOType,
                 Globals.DataItemViewColumns.Value,
                Globals.DataItemViewColumns.Unit, Globals.DataItemViewColumns.FullPath);
            foreach (DataRow row in dt.Rows)
            {
                // Parsing ignores case and accepts either a member name or its number.
                Globals.IOType rowIOType = (Globals.IOType)Enum.Parse(typeof(Globals.IOType), row[Globals.DataItemViewColumns.IOType].ToString(), true);
                if (rowIOType == Globals.IOType.INPUT)
                    row[Globals.DataItemViewColumns.IOType] = "Input";
                else if (rowIOType == Globals.IOType.ATTRIBUTE)
                    row[Globals.DataItemViewColumns.IOType] = "Attribute";
                else
                {
                    row[Globals.DataItemViewColumns.IOType] = "Output";
                    row[Globals.DataItemViewColumns.Value] = "";
                }
                row[Globals.DataItemViewColumns.ItemName] = Globals.UnEscapeSpecialCharacters(row[Globals.DataItemViewColumns.ItemName].ToString());
                row[Globals.DataItemViewColumns.FullPath] = Globals.UnEscapeSpecialCharacters(row[Globals.DataItemViewColumns.FullPath].ToString());
            }

            // The column order becomes IsSelected, FullPath, Row, ItemName, IOType, Value, Unit.
            dt.Columns[Globals.DataItemViewColumns.FullPath].SetOrdinal(1);
            return dt;
        }

        /// <summary>
        /// Builds the tree from rows in table order; indentToNodeDict keeps the latest node seen at
        /// each indent. Rows at indent 0 are added under the root. For example, indents root 0, A
        /// 1, B 2, C 1 give root{A{B}, C}. A row at indent n &gt; 0 with no earlier row at n-1
        /// throws KeyNotFoundException.
        /// </summary>
        private void FillPBS()
        {
            DataTable dtCOProperties = Globals.GetDataTableByName(_dataSet, Globals.COPropertiesTableName);
            if (dtCOProperties == null || dtCOProperties.Rows.Count == 0)
                return;

            // Old nodes are thrown away, so their dictionary entries must go before new ones are
            // added.
            _treeNodeRowIndexDict.Clear();
            treeViewProjectPBS.SuspendLayout();
            treeViewProjectPBS.Nodes.Clear();

            //Add root node
            DataRow dr = dtCOProperties.Rows[0];
            string nodeText = dr[Globals.DataItemViewColumns.Name].ToString();
            int pbsIndent = Convert.ToInt32(dr[Globals.DataItemViewColumns.Indent]);
            int rowIndex = Convert.ToInt32(dr[Globals.DataItemViewColumns.Row]);
            bool isChecked = false;
            if (String.Compare(dr[Globals.DataItemViewColumns.Include].ToString(), "Yes", true) == 0)
                isChecked = true;

            var rootNode = new TreeNode(nodeText);
            // The Row value is later used as a row position in Tables[0] by GenerateRowFilter.
            rootNode.Tag = rowIndex; //To be used later to update the grid view data
            rootNode.Checked = isChecked;
            // The root maps to position 0, which is also the Row value that means "no PBS filter"
            // in GenerateRowFilter.
            _treeNodeRowIndexDict.Add(rootNode, 0);
            //end root node

            Dictionary<int, TreeNode> indentToNodeDict = new Dictionary<int, TreeNode>();
            indentToNodeDict.Add(pbsIndent, rootNode);
            for (int i = 1; i < dtCOProperties.Rows.Count; i++)
            {
                dr = dtCOProperties.Rows[i];
                nodeText = dr[Globals.DataItemViewColumns.Name].ToString();
                pbsIndent = Convert.ToInt32(dr[Globals.DataItemViewColumns.Indent]);
                rowIndex = Convert.ToInt32(dr[Globals.DataItemViewColumns.Row]);
                isChecked = false;
                if (String.Compare(dr[Globals.DataItemViewColumns.Include].ToString(), "Yes", true) == 0)
                    isChecked = true;
                var node = new TreeNode(nodeText);
                node.Tag = rowIndex;
                node.Checked = isChecked;
                _treeNodeRowIndexDict.Add(node, i); 

                if (indentToNodeDict.ContainsKey(pbsIndent))
                    indentToNodeDict[pbsIndent] = node;
                else
                    indentToNodeDict.Add(pbsIndent, node);

                // A node is grayed when its direct parent is unticked, and BeforeCheck then
                // refuses to tick it.
                if (pbsIndent > 0)
                {
                    TreeNode parentNode = indentToNodeDict[pbsIndent - 1];
                    if (parentNode.Checked)
                        node.ForeColor = System.Drawing.Color.Black;
                    else
                        node.ForeColor = System.Drawing.Color.Gray;
                    parentNode.Nodes.Add(node);
                }
                else
                    rootNode.Nodes.Add(node);
            }

            treeViewProjectPBS.Nodes.Add(rootNode);
            treeViewProjectPBS.ExpandAll();
            treeViewProjectPBS.ResumeLayout();
            // This raises AfterSelect, so after every rebuild (including one from a tick) the
            // selection and the grid return to the root.
            treeViewProjectPBS.SelectedNode = treeViewProjectPBS.Nodes[0];
        }

        private void FillVariables()
        {
            if (treeViewProjectPBS.SelectedNode == null)
                return;

            Cursor.Current = Cursors.WaitCursor;
            dataGridViewVariables.SuspendLayout();

            // Tag holds the node's Row value; the root's 0 shows every variable.
            int rowIndex = Convert.ToInt32(treeViewProjectPBS.SelectedNode.Tag);
            bool showSelectedOnly = hideCheckBox.Checked;
            string strFilter = filterTextBox.Text;
            string strIOType = comboBoxIOType.Text;
            // The grid holds a copy: an edit still open on it would be written back over the source.
            dataGridViewVariables.CancelEdit();
            dataGridViewVariables.DataSource = UpdateDataSource(rowIndex, showSelectedOnly, strFilter, strIOType);
            dataGridViewVariables.ResumeLayout();
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Filters the current rows of Tables[0], copies them and reshapes the copy for display.
        /// Any error, such as an invalid filter expression, is shown, and null is returned, which
        /// empties the grid.
        /// </summary>
        DataTable UpdateDataSource(int rowIndex, bool showSelectedOnly, string filterCondition, string ioType)
        {
            try
            {
                string filterScript = GenerateRowFilter(rowIndex, showSelectedOnly, filterCondition, ioType);

                DataView dv = new DataView(_dataSet.Tables[0], filterScript,
                    "", DataViewRowState.CurrentRows);
                DataTable tbl = dv.ToTable();
                return GetAdjustedDataTable(tbl, rowIndex);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Joins up to four clauses with And; when none apply, the result is empty and DataView or
        /// Select then keep all rows. For example, with path A's, the hide box on, filter x% and
        /// Output, the result is [Full Path] = 'A''s' And IsSelected = 1 And [Item Name]
        /// LIKE'%x[%]%' And [IOType] = '1'.
        /// </summary>
        string GenerateRowFilter(int rowIndex, bool showSelectedOnly, string filterCondition, string ioType)
        {
            string filterStr = "";

            DataTable dt = _dataSet.Tables[0];
            if (rowIndex != 0)
            {
                string pbsPath = dt.Rows[rowIndex][Globals.DataItemViewColumns.FullPath].ToString();
                // Single quotes are doubled so a path cannot end the string literal.
                pbsPath = pbsPath.Replace("'", "''");
                filterStr = "[Full Path] = '" + pbsPath + "'";
            }

            if (showSelectedOnly)
            {
                if (filterStr != "")
                    filterStr += " And ";
                filterStr += "IsSelected = 1";
            }

            if (!String.IsNullOrEmpty(filterCondition))
            {
                if (filterStr != "")
                    filterStr += " And ";
                filterStr += "[Item Name] LIKE" + "'%" + EscapeLikeValue(filterCondition) + "%'";
            }

            // Any text other than All, Input or Output is treated as Attribute, '2'.
            if (!String.IsNullOrEmpty(ioType) && ioType != "All")
            {
                if (filterStr != "")
                    filterStr += " And ";

                if (ioType == "Input")
                    filterStr += "[IOType] = '0'";
                else if (ioType == "Output")
                    filterStr += "[IOType] = '1'";
                else
                    filterStr += "[IOType] = '2'";
            }

            return filterStr;
        }

        /// <summary>
        /// Makes user text literal inside a LIKE pattern: wildcard and bracket characters are
        /// wrapped in brackets and quotes are doubled, so a*b becomes a[*]b and it's becomes it''s.
        /// </summary>
        static string EscapeLikeValue(string value)
        {
            StringBuilder sb = new StringBuilder(value.Length);
            foreach (char ch in value)
            {
                if (ch == '[' || ch == ']' || ch == '*' || ch == '%')
                    sb.Append('[').Append(ch).Append(']');
                else if (ch == '\'')
                    sb.Append("''");
                else
                    sb.Append(ch);
            }
            return sb.ToString();
        }

        /// <summary>
        /// Runs after each new data source, because rebinding regenerates the columns.
        /// </summary>
        private void AdjustDataGridView()
        {
            if (dataGridViewVariables.Columns.Count == 0)
                return;

            foreach (DataGridViewColumn dvc in dataGridViewVariables.Columns)
            {
                // Only the tick column stays editable.
                if (dvc.Name != Globals.DataItemViewColumns.IsSelected)
                    dvc.ReadOnly = true;
            }

            // Row is hidden but must stay in the grid, because CellValueChanged reads it to find
            // the source row.
            dataGridViewVariables.Columns[Globals.DataItemViewColumns.Row].Visible = false;
            dataGridViewVariables.Columns[Globals.DataItemViewColumns.FullPath].HeaderText = "PBS";
        }

        private void hideCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            FillVariables();
        }

        private void selectAllButton_Click(object sender, EventArgs e)
        {
            CheckUncheckRows(true);
        }

        private void unselectAllButton_Click(object sender, EventArgs e)
        {
            CheckUncheckRows(false);
        }

        /// <summary>
        /// Applies the same filter as the grid to the source table, so only the variables now
        /// listed change; the grid copy is then rebuilt to show them.
        /// </summary>
        private void CheckUncheckRows(bool check)
        {
            if (treeViewProjectPBS.SelectedNode == null)
                return;

            DataTable dt = _dataSet.Tables[0];
            int rowIndex = Convert.ToInt32(treeViewProjectPBS.SelectedNode.Tag);
            bool showSelectedOnly = hideCheckBox.Checked;
            string strFilter = filterTextBox.Text;
            string strIOType = comboBoxIOType.Text;
            string filterScript = GenerateRowFilter(rowIndex, showSelectedOnly, strFilter, strIOType);
            foreach (DataRow row in dt.Select(filterScript))
            {
                row.SetField(Globals.DataItemViewColumns.IsSelected, check);
            }

            FillVariables();
        }

        private void filterTextBox_TextChanged(object sender, EventArgs e)
        {
            FillVariables();
        }

        /// <summary>
        /// Only a Cancel result undoes grid ticks; OK keeps the edits already written to the shared
        /// DataSet. Include changes from the tree are left as they are in both cases.
        /// </summary>
        private void PBSVariablesForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (this.DialogResult == DialogResult.Cancel)
                ResetOriginalCheckState();
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            Close();
        }

        private void buttonCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void treeViewProjectPBS_AfterSelect(object sender, TreeViewEventArgs e)
        {
            FillVariables();
        }

        /// <summary>
        /// The grid shows a copy, so each tick is copied by hand to the source row that has the
        /// same Row value. Exactly one match is expected; none or several throw.
        /// </summary>
        private void dataGridViewVariables_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            //respond to the change in the IsSelected checkbox value
            //we must do this because the cell value will not be updated immediately to the grid's
            //data source.
            if (dataGridViewVariables.CurrentCell.GetType() == typeof(DataGridViewCheckBoxCell))
            {
                int rowIndex = dataGridViewVariables.CurrentCell.RowIndex;
                // The hidden Row column is the only link between the copy and Tables[0].
                int rowInOriginalDataTable = Convert.ToInt32(dataGridViewVariables.Rows[rowIndex].Cells[Globals.DataItemViewColumns.Row].Value.ToString());
                var rows = _dataSet.Tables[0].AsEnumerable().Where(r => r.Field<int>(Globals.DataItemViewColumns.Row) == rowInOriginalDataTable);
                if (rows == null || rows.Count() != 1)
                    throw new Exception("Can't find the row to update");

                bool isChecked = Convert.ToBoolean(dataGridViewVariables.CurrentCell.Value);
                rows.First().SetField(Globals.DataItemViewColumns.IsSelected, isChecked);
            }
        }

        private void ResetOriginalCheckState()
        {
            if (_dataSet == null)
                return;

            // Every tick is cleared first, so only the rows named in the settings end up ticked.
            DataTable dt = _dataSet.Tables[0];
            foreach (var row in dt.Rows)
            {
                ((DataRow)row)[Globals.DataItemViewColumns.IsSelected] = false;
            }

            // Ticks are rebuilt from the settings list after clearing them all, so
            // _lanvemexPlugInSettings must be set.
            Globals.UpdatePreviouslySelectedRows(dt, _lanvemexPlugInSettings.LANVEMEXVarInfoList);
        }

        private void dataGridViewVariables_DataSourceChanged(object sender, EventArgs e)
        {
            AdjustDataGridView();
        }

        /// <summary>
        /// A checkbox change is normally committed only when the cell loses focus; ending the edit
        /// on mouse-up makes CellValueChanged fire at once. Row -1 is the header, which is ignored.
        /// </summary>
        private void dataGridViewVariables_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            int selectedColumnIndex = dataGridViewVariables.Columns
                .Cast<DataGridViewColumn>()
                .ToList()
                .FindIndex(c => c.Name == Globals.DataItemViewColumns.IsSelected);
            if (selectedColumnIndex < 0)
                return;

            if (e.ColumnIndex == selectedColumnIndex && e.RowIndex != -1)
                dataGridViewVariables.EndEdit();
        }

        /// <summary>
        /// Guards against being called before the DataSet is set.
        /// </summary>
        private void comboBoxIOType_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (_dataSet == null)
                return;

            FillVariables();
        }

        /// <summary>
        /// Gray marks a node whose parent is unticked, so its tick is blocked.
        /// </summary>
        private void treeViewProjectPBS_BeforeCheck(object sender, TreeViewCancelEventArgs e)
        {
            //if a node's color is gray, that means it's disabled
            if (e.Node.ForeColor == System.Drawing.Color.Gray)
                e.Cancel = true;
        }

        /// <summary>
        /// Writes the node's new state to Include for the node and all its descendants. Children's
        /// Checked values are not set here; the rebuild reads them back from Include and also
        /// recolors them.
        /// </summary>
        private void treeViewProjectPBS_AfterCheck(object sender, TreeViewEventArgs e)
        {
            List<int> changedRowIndexes = new List<int>();
            CheckUnCheckChildNodes(e.Node, changedRowIndexes);

            DataTable dt = Globals.GetDataTableByName(_dataSet, Globals.COPropertiesTableName);
            if (dt == null)
                return;

            string strChecked = "No";
            if (e.Node.Checked)
                strChecked = "Yes";

            foreach(var index in changedRowIndexes)
            {
                dt.Rows[index][Globals.DataItemViewColumns.Include] = strChecked;
            }

            FillPBS();// in order to update the colors
        }

        /// <summary>
        /// Gathers the COProperties row positions of the node and its subtree, parent before
        /// children. It only gathers them and changes no node.
        /// </summary>
        void CheckUnCheckChildNodes(TreeNode node, List<int> changedRowIndexes)
        {
            if (node == null)
                return;

            changedRowIndexes.Add(_treeNodeRowIndexDict[node]);
            foreach (TreeNode childNode in node.Nodes)
            {
                CheckUnCheckChildNodes(childNode, changedRowIndexes);
            }
        }
    }
}

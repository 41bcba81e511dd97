/*
 * Runs a dialog where tree nodes for catalogs, cost objects, inputs, metrics, activities and
 * resources sit beside a grid bound to a DataTable. The form is a passive view. Each user event is
 * passed straight to the SelInputMetricsViewModel given to SetVM, and the view model pushes state
 * back through the public interface methods: grid data, column selection, tree contents and option
 * check boxes. SetVM must be called before the form raises any event, because every handler
 * dereferences myVM. Tree paths leave the form joined with "~!~" when a node is clicked and come
 * back through GetTreeData in the same form. Two flag fields decide whether column reorders reach
 * the view model, and a third decides whether a close counts as a cancel.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using TruePlanningXLAddin.LocalResources;
using TruePlanningXLDomain;
using TruePlanningXLVM.ViewModels;

namespace TruePlanningXLAddin.GUI
{
    public class SelInputsMetrics : Form, ISelInputsMetricsForm
    {
        #region "Member Variables"

        /// <summary>
        /// Every handler forwards to this view model, so it is null until SetVM runs.
        /// </summary>
        private SelInputMetricsViewModel myVM;

        /// <summary>
        /// A column reorder is reported only while both ignore flags are false. The form flag
        /// starts true and is cleared by the first mouse or key press; the view model flag is set
        /// through SetVMIgnoreColumnDisplayIndex.
        /// </summary>
        private bool FormIgnoreDisplayIndexChange, VMIgnoreDiplayIndexChange, ShowEmptyInpMetListMsg;
        /// <summary>
        /// Signature used with BeginInvoke to defer UpdateDataGridColumnIdexes until the current
        /// grid event has returned.
        /// </summary>
        private delegate void UpdateDataGridColumnIndexDelegate(int col);
        /// <summary>
        /// These flags keep the values last pushed by the view model through the matching setters;
        /// the form does not read them back.
        /// </summary>
        private bool GridDisabled, AllInputsIncluded, UpdateOutputsOnlyOnCalculate, UpdateOutputsOnlyOnOpen;
        /// <summary>
        /// Set by the view model through SetCloseInitiated. While true, a close does not report a
        /// cancel.
        /// </summary>
        private bool CloseInitiated;
        #endregion "Member Variables"

        #region "Constructors"

        /// <summary>
        /// InitializeComponent must run first, because SetLabels writes to controls that it
        /// creates.
        /// </summary>
        public SelInputsMetrics()
        {
            InitializeComponent();
            SetLabels();

            // Starting true keeps display index changes made in code before any user input from
            // reaching the view model, for example those from SetGridData.
            FormIgnoreDisplayIndexChange = true;
            VMIgnoreDiplayIndexChange = true;
            ShowEmptyInpMetListMsg = false;
            GridDisabled = false;
            AllInputsIncluded = false;
        }

        #endregion "Constructors"

        #region "Helper Methods (View logic)"

        public void SetVM(SelInputMetricsViewModel inVM)
        {
            myVM = inVM;
        }

        private void btn_NewCol_Click(object sender, EventArgs e)
        {
            myVM.AddColClicked();
        }

        private void btn_OK_Click(object sender, EventArgs e)
        {
            myVM.OKClicked();
        }

        private void btn_Cancel_Click(object sender, EventArgs e)
        {
            if (!CloseInitiated)
            {
                myVM.CancelClicked();
            }
        }

        /// <summary>
        /// ColumnIndex is the column's position in the DataTable, not its on-screen position after
        /// a reorder.
        /// </summary>
        private void dgv_Cols_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            myVM.SetCurrentColumn(e.ColumnIndex);
        }

        private void btn_RemCol_Click(object sender, EventArgs e)
        {
            myVM.RemoveColumn();
        }

        private void btn_ClearCol_Click(object sender, EventArgs e)
        {
            myVM.ClearColumn();
        }

        private void btn_PrevCol_Click(object sender, EventArgs e)
        {
            myVM.SelectPrevRow();
        }

        private void btn_NextCol_Click(object sender, EventArgs e)
        {
            myVM.SelectNextRow();
        }

        private void btn_UpdateSheet_Click(object sender, EventArgs e)
        {
            myVM.UpdateExcelSheeet();
        }

        /// <summary>
        /// FullPath joins node texts with the tree's PathSeparator "~!~", the same separator
        /// GetTreeData splits on.
        /// </summary>
        private void tv_CO_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            var senderTreeView = e.Node;

            if (senderTreeView != null)
            {
                myVM.SelectedTreeNode(senderTreeView.FullPath);
            }
        }

        /// <summary>
        /// Runs for every display index change, including those made in code. The early return
        /// drops changes made before user input and changes the view model has asked to ignore.
        /// </summary>
        private void dgv_Cols_ColumnDisplayIndexChanged(object sender, DataGridViewColumnEventArgs e)
        {
            if (VMIgnoreDiplayIndexChange || FormIgnoreDisplayIndexChange)
            {
                return;
            }

            // The first four columns are read-only. If a column whose table index is 4 or more is
            // dropped into display position 0 to 3, its new display position is reported instead;
            // for example, column 6 dragged to position 2 gives curCol 2.
            int curCol = e.Column.Index;

            if (curCol >= 4 && e.Column.DisplayIndex < 4)
            {
                curCol = e.Column.DisplayIndex;
            }

            // BeginInvoke runs the update after this handler returns, so display indexes are read
            // once the grid has finished the current move.
            dgv_Cols.BeginInvoke(new UpdateDataGridColumnIndexDelegate(UpdateDataGridColumnIdexes), new object[] { curCol });
        }

        /// <summary>
        /// This handler and the three below clear the form-side ignore flag on any mouse or key
        /// input, so reorders from then on count as user actions.
        /// </summary>
        private void SelInputsMetrics_MouseDown(object sender, MouseEventArgs e)
        {
            FormIgnoreDisplayIndexChange = false;
        }

        private void SelInputsMetrics_KeyDown(object sender, KeyEventArgs e)
        {
            FormIgnoreDisplayIndexChange = false;
        }

        private void dgv_Cols_MouseDown(object sender, MouseEventArgs e)
        {
            FormIgnoreDisplayIndexChange = false;
        }

        private void dgv_Cols_KeyDown(object sender, KeyEventArgs e)
        {
            FormIgnoreDisplayIndexChange = false;
        }

        /// <summary>
        /// Runs once the form is first shown. The prompt is sent only if
        /// SetEmptyImpMetListMsgFlag(true) was called earlier, and the last column is selected in
        /// both cases, after the prompt.
        /// </summary>
        private void SelInputsMetrics_Shown(object sender, EventArgs e)
        {
            if (ShowEmptyInpMetListMsg)
            {
                myVM.SendFormMsg(TpXlRes.Frm_IMSel_SelectInputsMetric);
                myVM.MakeLastColSelectedOnLoad();
            }
            else
            {
                myVM.MakeLastColSelectedOnLoad();
            }
        }

        /// <summary>
        /// Each check box handler below forwards the new state. Setting Checked in code raises
        /// CheckedChanged when the value changes, so the Set... methods further down also call back
        /// into the view model.
        /// </summary>
        private void cbx_IncAllInp_CheckedChanged(object sender, EventArgs e)
        {
            CheckBox src = sender as CheckBox;
            if (src != null)
            {
                myVM.IncludeAllInputsChanged(src.Checked);
            }
        }

        private void cbx_UpdateCalculate_CheckedChanged(object sender, EventArgs e)
        {
            CheckBox src = sender as CheckBox;
            if (src != null)
            {
                myVM.UpdateOutputsOnlyOnCalculate(src.Checked);
            }
        }

        private void cbx_UpdateOpen_CheckedChanged(object sender, EventArgs e)
        {
            CheckBox src = sender as CheckBox;
            if (src != null)
            {
                myVM.UpdateOutputsOnlyOnOpen(src.Checked);
            }
        }

        private void cbx_GenNamedRanges_CheckedChanged(object sender, EventArgs e)
        {
            CheckBox src = sender as CheckBox;
            if (src != null)
            {
                myVM.GenNamedRangesChanged(src.Checked);
            }
        }

        private void cbx_SortInputsAlpha_CheckedChanged(object sender, EventArgs e)
        {
            CheckBox src = sender as CheckBox;
            if (src != null)
            {
                myVM.SortInputAlphaChanged(src.Checked);
            }
        }

        /// <summary>
        /// Closing by any route, including the title-bar button, counts as a cancel unless the view
        /// model has already flagged the close with SetCloseInitiated.
        /// </summary>
        private void SelInputsMetrics_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (!CloseInitiated)
            {
                myVM.CancelClicked();
            }
        }

        /// <summary>
        /// Clears the current cell the grid picks after binding, so no cell starts out current
        /// until SelectGridColumn or the user chooses one.
        /// </summary>
        private void dgv_Cols_DataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e)
        {
            dgv_Cols.CurrentCell = null;
        }

        private void cbx_UnitWithMetricHeader_CheckedChanged(object sender, EventArgs e)
        {
            CheckBox src = sender as CheckBox;
            if (src != null)
            {
                myVM.UnitWithMetricHeaderChanged(src.Checked);
            }
        }

        private void cbx_UnitWithMetricValue_CheckedChanged(object sender, EventArgs e)
        {
            CheckBox src = sender as CheckBox;
            if (src != null)
            {
                myVM.UnitWithMetricValueChanged(src.Checked);
            }
        }

        private void cbx_AutoFormatColumns_CheckedChanged(object sender, EventArgs e)
        {
            CheckBox src = sender as CheckBox;
            if (src != null)
            {
                myVM.AutoFormatColumns(src.Checked);
            }
        }
        private void bt_AddUnit_Click(object sender, EventArgs e)
        {
            myVM.AddUnit();
        }

        private void btn_ImportPBS_Click(object sender, EventArgs e)
        {
            myVM.ImportFromPBS();
        }
        #endregion "Helper Methods (View logic)"

        #region "Methods (implementations of ISelInputMetricsForm)"

        /// <summary>
        /// Binding happens in CellSelect mode because ColumnHeaderSelect throws while any column
        /// still has Automatic sort mode, which newly generated columns have. The loop switches
        /// every column to Programmatic before the mode changes.
        /// </summary>
        public void SetGridData(DataTable dt)
        {
            dgv_Cols.SelectionMode = DataGridViewSelectionMode.CellSelect;
            dgv_Cols.DataSource = dt;

            for (int i = 0; i < dgv_Cols.Columns.Count; i++)
            {
                dgv_Cols.Columns[i].SortMode = DataGridViewColumnSortMode.Programmatic;
                dgv_Cols.Columns[i].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
                // Resets any earlier user reordering, so display order matches table order after
                // each rebind.
                dgv_Cols.Columns[i].DisplayIndex = i;
            }

            // The first four columns are locked and grey. The table therefore needs at least five
            // columns, since column 4 is selected below.
            for (int i = 0; i < 4; i++)
            {
                dgv_Cols.Columns[i].ReadOnly = true;
                dgv_Cols.Columns[i].DefaultCellStyle.BackColor = Color.LightGray;
            }

            dgv_Cols.SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect;
            dgv_Cols.Columns[4].Selected = true;
        }

        public void CloseDialog()
        {
            // Mono keeps the columns that a new DataSource replaced among the selected ones, and the
            // grid's Dispose throws on them while it is in column selection.
            dgv_Cols.SelectionMode = DataGridViewSelectionMode.CellSelect;
            Close();
        }

        /// <summary>
        /// Needs a grid with at least one row and a valid table index. It selects the whole column,
        /// makes its first cell current and scrolls so that the column is in view.
        /// </summary>
        public void SelectGridColumn(int col)
        {
            dgv_Cols.ClearSelection();
            dgv_Cols.Columns[col].Selected = true;

            dgv_Cols.CurrentCell = dgv_Cols.Rows[0].Cells[col];

            // The first displayed cell is kept five columns to the left where possible; col 8
            // gives 3, and col 3 clamps to 0.
            int expectedFDC = col - 5;
            if (expectedFDC < 0)
            {
                expectedFDC = 0;
            }
            dgv_Cols.FirstDisplayedCell = dgv_Cols.Rows[0].Cells[expectedFDC];

            // width ends as the sum of the widths of columns 0 to col-1. width2 ends as the width
            // of column col-2, and stays 0 when col is below 2.
            int width = 0, width2 = 0;

            for (int i = 0; i < col; i++)
            {
                width += dgv_Cols.Columns[i].Width;

                if (i > 0)
                {
                    width2 = dgv_Cols.Columns[i - 1].Width;
                }
            }

            // Example: widths 50, 60, 70 and col 3 give 180 - 60 = 120. col 1 gives the width of
            // column 0, and col 0 gives 0.
            width -= width2;

            if (width < 0)
            {
                width = 0;
            }

            dgv_Cols.HorizontalScrollingOffset = width;
        }

        /// <summary>
        /// Returns child node names as a one-column array. An empty or null path gives the
        /// top-level names; a path such as "CatA~!~CO1~!~Input" gives the names under that node.
        /// </summary>
        public object[,] GetTreeData(string path)
        {
            if (path != "" && path != null)
            {
                // "~!~" has no regex metacharacters, so this splits on the literal text, matching
                // the tree's PathSeparator.
                String[] arr = System.Text.RegularExpressions.Regex.Split(path, "~!~");

                //steps through the first depth for the treeview.
                foreach (TreeNode node in tv_CO.Nodes)
                {
                    // Only the first node with matching text is followed, so a duplicate name
                    // later in the list is never reached. If no top-level node matches, the method
                    // falls through to the empty 0 by 0 array.
                    if (node.Text == arr[0])
                    {
                        return GetTreeDataRecursion(arr.Skip(1).ToArray(), node);
                    }
                }
            }
            else
            {
                int rows = tv_CO.Nodes.Count;
                int cols = 1;

                object[,] res = new object[rows, cols];
                int r = 0;
                //steps through the first depth for the treeview.
                foreach (TreeNode node in tv_CO.Nodes)
                {
                    res[r++, 0] = node.Text;
                }

                return res;
            }

            return new object[,] { };
        }

        /// <summary>
        /// Consumes one path segment per call. With no segments left it lists parentNode's
        /// children; a segment that matches no child gives an empty 0 by 0 array.
        /// </summary>
        private object[,] GetTreeDataRecursion(string[] bits, TreeNode parentNode)
        {
            if (bits.Length == 0)
            {
                int rows = parentNode.Nodes.Count;
                int cols = 1;

                object[,] res = new object[rows, cols];
                int r = 0;

                foreach (TreeNode node in parentNode.Nodes)
                {
                    res[r++, 0] = node.Text;
                }

                return res;
            }
            else
            {
                //Steps through the rest of the depths.
                foreach (TreeNode node in parentNode.Nodes)
                {
                    if (node.Text == bits[0])
                    {
                        return GetTreeDataRecursion(bits.Skip(1).ToArray(), node);
                    }
                }

                return new object[,] { };
            }
        }

        /// <summary>
        /// Rebuilds the whole tree. BeginUpdate and EndUpdate hold off repainting until the build
        /// is done, and Clear drops the previous contents.
        /// </summary>
        public void SetTreeInfo(List<CatalogDef> data)
        {
            tv_CO.BeginUpdate();
            tv_CO.Nodes.Clear();

            int curCat = 0;
            foreach (CatalogDef cat in data)
            {
                tv_CO.Nodes.Add(new TreeNode(cat.Name));
                // The counters track the index of the node just added at each level, because later
                // lines reach children by position.
                int curCo = 0;
                foreach (CostObjectDef co in cat.myCOs)
                {
                    tv_CO.Nodes[curCat].Nodes.Add(new TreeNode(co.Name));
                    // Every cost object gets "Input" at index 0 and "Metric" at index 1. The code
                    // below relies on those positions.
                    tv_CO.Nodes[curCat].Nodes[curCo].Nodes.Add("Input");
                    tv_CO.Nodes[curCat].Nodes[curCo].Nodes.Add("Metric");

                    int curInp = 0;
                    foreach (InputDef inp in co.myInputs)
                    {
                        // Exclude temporal inputs from the list of input parameters
                        if (inp.IsTemporal != 1)
                        {
                            tv_CO.Nodes[curCat].Nodes[curCo].Nodes[0].Nodes.Add(new TreeNode(inp.Name));
                            curInp++;
                        }
                    }

                    foreach (MetricDef met in co.myMetrics)
                    {
                        tv_CO.Nodes[curCat].Nodes[curCo].Nodes[1].Nodes.Add(new TreeNode(met.Name));
                    }

                    // Add activity information
                    if (co.myActs.Count() > 0)
                    {
                        // "Activities" is added only when there are activities, and it is always
                        // at index 2 after Input and Metric.
                        tv_CO.Nodes[curCat].Nodes[curCo].Nodes.Add("Activities");

                        int curAct = 0;
                        foreach (TPActivity act in co.myActs)
                        {
                            tv_CO.Nodes[curCat].Nodes[curCo].Nodes[2].Nodes.Add(act.Name);
                            // Add the Activity member variables + labels
                            tv_CO.Nodes[curCat].Nodes[curCo].Nodes[2].Nodes[curAct].Nodes.Add("Estimated Cost");
                            tv_CO.Nodes[curCat].Nodes[curCo].Nodes[2].Nodes[curAct].Nodes.Add("Labor Requirement");
                            tv_CO.Nodes[curCat].Nodes[curCo].Nodes[2].Nodes[curAct].Nodes.Add("Start Date");
                            tv_CO.Nodes[curCat].Nodes[curCo].Nodes[2].Nodes[curAct].Nodes.Add("End Date");
                            tv_CO.Nodes[curCat].Nodes[curCo].Nodes[2].Nodes[curAct].Nodes.Add("Calculated Start Date");
                            tv_CO.Nodes[curCat].Nodes[curCo].Nodes[2].Nodes[curAct].Nodes.Add("Calculated End Date");
                            tv_CO.Nodes[curCat].Nodes[curCo].Nodes[2].Nodes[curAct].Nodes.Add("Phase");

                            // Add Resource data
                            if (act.ResList.Count() > 0)
                            {
                                tv_CO.Nodes[curCat].Nodes[curCo].Nodes[2].Nodes[curAct].Nodes.Add("Resources");

                                int curRes = 0;
                                foreach (TPResource res in act.ResList)
                                {
                                    // Resources is the child at index 7
                                    tv_CO.Nodes[curCat].Nodes[curCo].Nodes[2].Nodes[curAct].Nodes[7].Nodes.Add(res.Name);
                                    // Each resource gets three fixed label children.
                                    tv_CO.Nodes[curCat].Nodes[curCo].Nodes[2].Nodes[curAct].Nodes[7].Nodes[curRes].Nodes.Add("Estimated Cost");
                                    tv_CO.Nodes[curCat].Nodes[curCo].Nodes[2].Nodes[curAct].Nodes[7].Nodes[curRes].Nodes.Add("Labor Requirement");
                                    tv_CO.Nodes[curCat].Nodes[curCo].Nodes[2].Nodes[curAct].Nodes[7].Nodes[curRes].Nodes.Add("Resource Type");
                                    curRes++;
                                }
                            }
                            curAct++;
                        }
                    }
                    curCo++;
                }
                curCat++;
            }
            tv_CO.EndUpdate();
        }

        public void SetVMIgnoreColumnDisplayIndex(bool ignore)
        {
            VMIgnoreDiplayIndexChange = ignore;
        }

        public void SetEmptyImpMetListMsgFlag(bool show)
        {
            ShowEmptyInpMetListMsg = show;
        }

        /// <summary>
        /// The warning text goes out through the view model rather than a message box opened by the
        /// form.
        /// </summary>
        public void DisplayDupWarning()
        {
            var msg = TpXlRes.Frm_IMSel_DupWarning;
            myVM.SendFormMsg(msg);
        }

        public void DisableGrid(bool isDisabled)
        {
            GridDisabled = isDisabled;

            if (GridDisabled)
            {
                dgv_Cols.Enabled = false;
            }
            else
            {
                dgv_Cols.Enabled = true;
            }
        }

        /// <summary>
        /// Assigning Checked raises CheckedChanged when the value differs, which calls
        /// IncludeAllInputsChanged; the other option setters echo back in the same way.
        /// </summary>
        public void SetIncludeAllInputs(bool includeAllInputs)
        {
            AllInputsIncluded = includeAllInputs;

            cbx_IncAllInp.Checked = AllInputsIncluded;
        }

        public void SetUpdateOutputsOnlyOnCalculate(bool updateOutsOnly)
        {
            UpdateOutputsOnlyOnCalculate = updateOutsOnly;

            cbx_UpdateCalculate.Checked = UpdateOutputsOnlyOnCalculate;
        }

        public void SetUpdateOutputsOnlyOnOpen(bool updateOutsOnly)
        {
            UpdateOutputsOnlyOnOpen = updateOutsOnly;

            cbx_UpdateOpen.Checked = UpdateOutputsOnlyOnOpen;
        }

        public void SetGenNamedRanges(bool GenNamedRanges)
        {
            cbx_GenNamedRanges.Checked = GenNamedRanges;
        }

        public void SetSortAlpha(bool sortAlpha)
        {
            cbx_SortInputsAlpha.Checked = sortAlpha;
        }

        /// <summary>
        /// Set by the view model before it closes the form, so that FormClosing and the Cancel
        /// button do not report a second cancel.
        /// </summary>
        public void SetCloseInitiated(bool closeStarted)
        {
            CloseInitiated = closeStarted;
        }

        public void SetUnitWithMetricHeader(bool inUnitWithMetricHeader)
        {
            cbx_UnitWithMetricHeader.Checked = inUnitWithMetricHeader;
        }

        public void SetUnitWithMetricValue(bool inUnitWithMetricValue)
        {
            cbx_UnitWithMetricValue.Checked = inUnitWithMetricValue;
        }

        public void SetAutoFormatColumns(bool autoFormatColumns)
        {
            cbx_AutoFormatColumns.Checked = autoFormatColumns;
        }
        #endregion "Methods (implementations of ISelInputMetricsForm)"

        #region "Other Helper Methods"

        /// <summary>
        /// Replaces designer text with localized resource strings; controls not listed here keep
        /// their designer text.
        /// </summary>
        private void SetLabels()
        {
            Text = TpXlRes.Frm_IMSel_Title;
            gbx_Headers.Text = TpXlRes.Frm_IMSel_GroupBox;
            btn_Cancel.Text = TpXlRes.Frm_IMSel_CancelBtn;
            btn_NewCol.Text = TpXlRes.Frm_IMSel_AddColBtn;
            btn_RemCol.Text = TpXlRes.Frm_IMSel_RemoveColBtn;
            btn_ClearCol.Text = TpXlRes.Frm_IMSel_ClearColBtn;
            btn_OK.Text = TpXlRes.Frm_IMSel_OKBtn;
            btn_Cancel.Text = TpXlRes.Frm_IMSel_CancelBtn;
            btn_UpdateSheet.Text = TpXlRes.Frm_IMSel_UpdateSheetBtn;
            label4.Text = TpXlRes.Frm_IMSel_Label_AltDrag;
            cbx_IncAllInp.Text = TpXlRes.Frm_IMSel_IncAllInp;
            cbx_UpdateCalculate.Text = TpXlRes.Frm_IMSel_OnlyUpOutOnCalc;
            cbx_UpdateOpen.Text = TpXlRes.Frm_IMSel_OnlyUpOutOnOpen;
            cbx_GenNamedRanges.Text = TpXlRes.Frm_IMSel_GenNamedRanges;
            bt_AddUnit.Text = TpXlRes.Frm_Prefs_AddUnit;
            btn_ImportPBS.Text = TpXlRes.Frm_Prefs_ImportPBS;
        }

        /// <summary>
        /// Builds a list in table column order where each entry is that column's display position.
        /// For example, after column 5 of six is dragged to position 4, the list is [0,1,2,3,5,4].
        /// It is passed with the column worked out in the reorder handler.
        /// </summary>
        private void UpdateDataGridColumnIdexes(int col)
        {
            List<int> colIdexes = new List<int>();
            if (dgv_Cols != null)
            {
                for (int i = 0; i < dgv_Cols.Columns.Count; i++)
                {
                    colIdexes.Add(dgv_Cols.Columns[i].DisplayIndex);
                }
            }

            myVM.ColumnMoved(colIdexes, col);
        }

        /// <summary>
        /// Formats the column names and the values of rows 0 and 1 into a text block. It indexes
        /// Rows[1], so the table needs at least two rows.
        /// </summary>
        private void ExploreDataTable(DataTable dt, String msg)
        {
            int numCols = dt.Columns.Count;
            int numRows = dt.Rows.Count;

            var cols = new List<String>();

            for (int i = 0; i < numCols; i++)
            {
                cols.Add(dt.Columns[i].ColumnName);
            }

            var bits1 = new List<string>();
            var bits2 = new List<string>();
            for (int i = 0; i < numCols; i++)
            {
                // Both rows are read in the same loop, so each line of values lines up with the
                // column-name line.
                bits1.Add(dt.Rows[0][i].ToString());
                bits2.Add(dt.Rows[1][i].ToString());
            }

            StringBuilder sb = new StringBuilder();

            sb.AppendLine(msg);
            sb.AppendLine("DataTable");

            foreach (var bit in cols)
            {
                sb.AppendFormat("{0} : ", bit);
            }

            sb.AppendLine("");
            sb.AppendLine("-----------------------------");

            foreach (var bit in bits1)
            {
                sb.AppendFormat("{0} : ", bit);
            }
            sb.AppendLine("");
            sb.AppendLine("-----------------------------");

            foreach (var bit in bits2)
            {
                sb.AppendFormat("{0} : ", bit);
            }
        }

        /// <summary>
        /// Formats the header texts, then one line per grid row, with each value followed by " : ".
        /// </summary>
        private void ExploreDataGridView(DataGridView dgv, String msg)
        {
            int numCols = dgv.Columns.Count;
            int numRows = dgv.Rows.Count;

            var cols = new List<String>();

            for (int i = 0; i < numCols; i++)
            {
                cols.Add(dgv.Columns[i].HeaderText);
            }

            var bits = new List<List<string>>();
            for (int i = 0; i < numRows; i++)
            {
                bits.Add(new List<string>());
                for (int j = 0; j < numCols; j++)
                {
                    // Reads Value.ToString() for every cell, so each cell in the rows read needs a
                    // non-null value.
                    bits[i].Add(dgv_Cols.Rows[i].Cells[j].Value.ToString());
                }
            }

            StringBuilder sb = new StringBuilder();

            sb.AppendLine(msg);
            sb.AppendLine("DataGridView");

            foreach (var bit in cols)
            {
                sb.AppendFormat("{0} : ", bit);
            }

            sb.AppendLine("");
            sb.AppendLine("-----------------------------");

            foreach (var bigbit in bits)
            {
                foreach (var bit in bigbit)
                {
                    sb.AppendFormat("{0} : ", bit);
                }
                sb.AppendLine("");
            }
        }

        #endregion "Other Helper Methods"

        #region "Designer Code"

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox gbx_Headers;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.DataGridView dgv_Cols;
        private System.Windows.Forms.Button btn_NewCol;
        private System.Windows.Forms.Button btn_Cancel;
        private System.Windows.Forms.Button btn_OK;
        private System.Windows.Forms.Button btn_ClearCol;
        private System.Windows.Forms.Button btn_RemCol;
        private System.Windows.Forms.Button btn_PrevCol;
        private System.Windows.Forms.Button btn_NextCol;
        private System.Windows.Forms.Button btn_UpdateSheet;
        private System.Windows.Forms.TreeView tv_CO;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.CheckBox cbx_IncAllInp;
        private System.Windows.Forms.CheckBox cbx_UpdateCalculate;
        private System.Windows.Forms.CheckBox cbx_GenNamedRanges;
        private System.Windows.Forms.CheckBox cbx_UnitWithMetricHeader;
        private System.Windows.Forms.CheckBox cbx_UnitWithMetricValue;
        private System.Windows.Forms.GroupBox gbx_Options;
        private System.Windows.Forms.Button bt_AddUnit;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.CheckBox cbx_SortInputsAlpha;
        private System.Windows.Forms.CheckBox cbx_UpdateOpen;
        private System.Windows.Forms.CheckBox cbx_AutoFormatColumns;
        private System.Windows.Forms.Button btn_ImportPBS;

        /// <summary>
        /// Standard designer disposal: releases the components container, then lets the base form
        /// dispose its controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout. The grid allows column reordering but not typing or resizing, uses
        /// single selection and has no row headers. The tree's PathSeparator "~!~" is what
        /// GetTreeData splits on. Equal minimum and maximum sizes keep the dialog at a fixed size.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SelInputsMetrics));
            this.gbx_Headers = new System.Windows.Forms.GroupBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.dgv_Cols = new System.Windows.Forms.DataGridView();
            this.btn_NewCol = new System.Windows.Forms.Button();
            this.btn_Cancel = new System.Windows.Forms.Button();
            this.btn_OK = new System.Windows.Forms.Button();
            this.btn_ClearCol = new System.Windows.Forms.Button();
            this.btn_RemCol = new System.Windows.Forms.Button();
            this.btn_PrevCol = new System.Windows.Forms.Button();
            this.btn_NextCol = new System.Windows.Forms.Button();
            this.btn_UpdateSheet = new System.Windows.Forms.Button();
            this.tv_CO = new System.Windows.Forms.TreeView();
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.cbx_IncAllInp = new System.Windows.Forms.CheckBox();
            this.cbx_UpdateCalculate = new System.Windows.Forms.CheckBox();
            this.cbx_GenNamedRanges = new System.Windows.Forms.CheckBox();
            this.cbx_UnitWithMetricHeader = new System.Windows.Forms.CheckBox();
            this.cbx_UnitWithMetricValue = new System.Windows.Forms.CheckBox();
            this.gbx_Options = new System.Windows.Forms.GroupBox();
            this.cbx_AutoFormatColumns = new System.Windows.Forms.CheckBox();
            this.cbx_UpdateOpen = new System.Windows.Forms.CheckBox();
            this.bt_AddUnit = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.cbx_SortInputsAlpha = new System.Windows.Forms.CheckBox();
            this.btn_ImportPBS = new System.Windows.Forms.Button();
            this.gbx_Headers.SuspendLayout();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgv_Cols)).BeginInit();
            this.gbx_Options.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // gbx_Headers
            // 
            this.gbx_Headers.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gbx_Headers.Controls.Add(this.panel1);
            this.gbx_Headers.Location = new System.Drawing.Point(13, 12);
            this.gbx_Headers.Name = "gbx_Headers";
            this.gbx_Headers.Size = new System.Drawing.Size(1093, 116);
            this.gbx_Headers.TabIndex = 0;
            this.gbx_Headers.TabStop = false;
            this.gbx_Headers.Text = "Excel Headers - US";
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.dgv_Cols);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(3, 16);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(1087, 97);
            this.panel1.TabIndex = 0;
            // 
            // dgv_Cols
            // 
            this.dgv_Cols.AllowUserToAddRows = false;
            this.dgv_Cols.AllowUserToDeleteRows = false;
            this.dgv_Cols.AllowUserToOrderColumns = true;
            this.dgv_Cols.AllowUserToResizeColumns = false;
            this.dgv_Cols.AllowUserToResizeRows = false;
            this.dgv_Cols.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable;
            this.dgv_Cols.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgv_Cols.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgv_Cols.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
            this.dgv_Cols.Location = new System.Drawing.Point(0, 0);
            this.dgv_Cols.MultiSelect = false;
            this.dgv_Cols.Name = "dgv_Cols";
            this.dgv_Cols.RowHeadersVisible = false;
            this.dgv_Cols.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders;
            this.dgv_Cols.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dgv_Cols.ShowEditingIcon = false;
            this.dgv_Cols.Size = new System.Drawing.Size(1087, 97);
            this.dgv_Cols.TabIndex = 0;
            this.dgv_Cols.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgv_Cols_CellEnter);
            this.dgv_Cols.ColumnDisplayIndexChanged += new System.Windows.Forms.DataGridViewColumnEventHandler(this.dgv_Cols_ColumnDisplayIndexChanged);
            this.dgv_Cols.DataBindingComplete += new System.Windows.Forms.DataGridViewBindingCompleteEventHandler(this.dgv_Cols_DataBindingComplete);
            this.dgv_Cols.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dgv_Cols_KeyDown);
            this.dgv_Cols.MouseDown += new System.Windows.Forms.MouseEventHandler(this.dgv_Cols_MouseDown);
            // 
            // btn_NewCol
            // 
            this.btn_NewCol.Location = new System.Drawing.Point(20, 134);
            this.btn_NewCol.Name = "btn_NewCol";
            this.btn_NewCol.Size = new System.Drawing.Size(110, 23);
            this.btn_NewCol.TabIndex = 7;
            this.btn_NewCol.Text = "Add Column - US";
            this.btn_NewCol.UseVisualStyleBackColor = true;
            this.btn_NewCol.Click += new System.EventHandler(this.btn_NewCol_Click);
            // 
            // btn_Cancel
            // 
            this.btn_Cancel.Location = new System.Drawing.Point(1031, 581);
            this.btn_Cancel.Name = "btn_Cancel";
            this.btn_Cancel.Size = new System.Drawing.Size(75, 23);
            this.btn_Cancel.TabIndex = 8;
            this.btn_Cancel.Text = "Cancel";
            this.btn_Cancel.UseVisualStyleBackColor = true;
            this.btn_Cancel.Click += new System.EventHandler(this.btn_Cancel_Click);
            // 
            // btn_OK
            // 
            this.btn_OK.Location = new System.Drawing.Point(950, 581);
            this.btn_OK.Name = "btn_OK";
            this.btn_OK.Size = new System.Drawing.Size(75, 23);
            this.btn_OK.TabIndex = 9;
            this.btn_OK.Text = "OK";
            this.btn_OK.UseVisualStyleBackColor = true;
            this.btn_OK.Click += new System.EventHandler(this.btn_OK_Click);
            // 
            // btn_ClearCol
            // 
            this.btn_ClearCol.Location = new System.Drawing.Point(136, 134);
            this.btn_ClearCol.Name = "btn_ClearCol";
            this.btn_ClearCol.Size = new System.Drawing.Size(110, 23);
            this.btn_ClearCol.TabIndex = 10;
            this.btn_ClearCol.Text = "Clear Column";
            this.btn_ClearCol.UseVisualStyleBackColor = true;
            this.btn_ClearCol.Click += new System.EventHandler(this.btn_ClearCol_Click);
            // 
            // btn_RemCol
            // 
            this.btn_RemCol.Location = new System.Drawing.Point(252, 134);
            this.btn_RemCol.Name = "btn_RemCol";
            this.btn_RemCol.Size = new System.Drawing.Size(110, 23);
            this.btn_RemCol.TabIndex = 11;
            this.btn_RemCol.Text = "Remove Column";
            this.btn_RemCol.UseVisualStyleBackColor = true;
            this.btn_RemCol.Click += new System.EventHandler(this.btn_RemCol_Click);
            // 
            // btn_PrevCol
            // 
            this.btn_PrevCol.Location = new System.Drawing.Point(877, 135);
            this.btn_PrevCol.Name = "btn_PrevCol";
            this.btn_PrevCol.Size = new System.Drawing.Size(110, 23);
            this.btn_PrevCol.TabIndex = 12;
            this.btn_PrevCol.Text = "<<";
            this.btn_PrevCol.UseVisualStyleBackColor = true;
            this.btn_PrevCol.Click += new System.EventHandler(this.btn_PrevCol_Click);
            // 
            // btn_NextCol
            // 
            this.btn_NextCol.Location = new System.Drawing.Point(993, 135);
            this.btn_NextCol.Name = "btn_NextCol";
            this.btn_NextCol.Size = new System.Drawing.Size(110, 23);
            this.btn_NextCol.TabIndex = 13;
            this.btn_NextCol.Text = ">>";
            this.btn_NextCol.UseVisualStyleBackColor = true;
            this.btn_NextCol.Click += new System.EventHandler(this.btn_NextCol_Click);
            // 
            // btn_UpdateSheet
            // 
            this.btn_UpdateSheet.Location = new System.Drawing.Point(834, 581);
            this.btn_UpdateSheet.Name = "btn_UpdateSheet";
            this.btn_UpdateSheet.Size = new System.Drawing.Size(110, 23);
            this.btn_UpdateSheet.TabIndex = 14;
            this.btn_UpdateSheet.Text = "Update Sheet - US";
            this.btn_UpdateSheet.UseVisualStyleBackColor = true;
            this.btn_UpdateSheet.Visible = false;
            this.btn_UpdateSheet.Click += new System.EventHandler(this.btn_UpdateSheet_Click);
            // 
            // tv_CO
            // 
            this.tv_CO.Location = new System.Drawing.Point(20, 199);
            this.tv_CO.Name = "tv_CO";
            this.tv_CO.PathSeparator = "~!~";
            this.tv_CO.Size = new System.Drawing.Size(514, 405);
            this.tv_CO.TabIndex = 15;
            this.tv_CO.NodeMouseClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.tv_CO_NodeMouseClick);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(17, 173);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(127, 13);
            this.label1.TabIndex = 16;
            this.label1.Text = "Select Inputs and Metrics";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(907, 161);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(58, 13);
            this.label2.TabIndex = 17;
            this.label2.Text = "Select Left";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(1012, 161);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(65, 13);
            this.label3.TabIndex = 18;
            this.label3.Text = "Select Right";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(639, 131);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(157, 13);
            this.label4.TabIndex = 19;
            this.label4.Text = "Use the Alt key to drag columns";
            // 
            // cbx_IncAllInp
            // 
            this.cbx_IncAllInp.AutoSize = true;
            this.cbx_IncAllInp.Enabled = false;
            this.cbx_IncAllInp.Location = new System.Drawing.Point(848, 419);
            this.cbx_IncAllInp.Name = "cbx_IncAllInp";
            this.cbx_IncAllInp.Size = new System.Drawing.Size(128, 17);
            this.cbx_IncAllInp.TabIndex = 20;
            this.cbx_IncAllInp.Text = "Include All Inputs_US";
            this.cbx_IncAllInp.UseVisualStyleBackColor = true;
            this.cbx_IncAllInp.Visible = false;
            this.cbx_IncAllInp.CheckedChanged += new System.EventHandler(this.cbx_IncAllInp_CheckedChanged);
            // 
            // cbx_UpdateCalculate
            // 
            this.cbx_UpdateCalculate.AutoSize = true;
            this.cbx_UpdateCalculate.Location = new System.Drawing.Point(6, 19);
            this.cbx_UpdateCalculate.Name = "cbx_UpdateCalculate";
            this.cbx_UpdateCalculate.Size = new System.Drawing.Size(205, 17);
            this.cbx_UpdateCalculate.TabIndex = 21;
            this.cbx_UpdateCalculate.Text = "Only Update Outputs on Calculate-US";
            this.cbx_UpdateCalculate.UseVisualStyleBackColor = true;
            this.cbx_UpdateCalculate.CheckedChanged += new System.EventHandler(this.cbx_UpdateCalculate_CheckedChanged);
            // 
            // cbx_GenNamedRanges
            // 
            this.cbx_GenNamedRanges.AutoSize = true;
            this.cbx_GenNamedRanges.Location = new System.Drawing.Point(6, 64);
            this.cbx_GenNamedRanges.Margin = new System.Windows.Forms.Padding(2);
            this.cbx_GenNamedRanges.Name = "cbx_GenNamedRanges";
            this.cbx_GenNamedRanges.Size = new System.Drawing.Size(209, 17);
            this.cbx_GenNamedRanges.TabIndex = 22;
            this.cbx_GenNamedRanges.Text = "Generate Named Ranges on Open-US";
            this.cbx_GenNamedRanges.UseVisualStyleBackColor = true;
            this.cbx_GenNamedRanges.CheckedChanged += new System.EventHandler(this.cbx_GenNamedRanges_CheckedChanged);
            // 
            // cbx_UnitWithMetricHeader
            // 
            this.cbx_UnitWithMetricHeader.AutoSize = true;
            this.cbx_UnitWithMetricHeader.Location = new System.Drawing.Point(6, 86);
            this.cbx_UnitWithMetricHeader.Name = "cbx_UnitWithMetricHeader";
            this.cbx_UnitWithMetricHeader.Size = new System.Drawing.Size(180, 17);
            this.cbx_UnitWithMetricHeader.TabIndex = 24;
            this.cbx_UnitWithMetricHeader.Text = "Include Unit with Metric Headers";
            this.cbx_UnitWithMetricHeader.UseVisualStyleBackColor = true;
            this.cbx_UnitWithMetricHeader.CheckedChanged += new System.EventHandler(this.cbx_UnitWithMetricHeader_CheckedChanged);
            // 
            // cbx_UnitWithMetricValue
            // 
            this.cbx_UnitWithMetricValue.AutoSize = true;
            this.cbx_UnitWithMetricValue.Location = new System.Drawing.Point(6, 109);
            this.cbx_UnitWithMetricValue.Name = "cbx_UnitWithMetricValue";
            this.cbx_UnitWithMetricValue.Size = new System.Drawing.Size(172, 17);
            this.cbx_UnitWithMetricValue.TabIndex = 25;
            this.cbx_UnitWithMetricValue.Text = "Include Unit with Metric Values";
            this.cbx_UnitWithMetricValue.UseVisualStyleBackColor = true;
            this.cbx_UnitWithMetricValue.CheckedChanged += new System.EventHandler(this.cbx_UnitWithMetricValue_CheckedChanged);
            // 
            // gbx_Options
            // 
            this.gbx_Options.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.gbx_Options.Controls.Add(this.cbx_AutoFormatColumns);
            this.gbx_Options.Controls.Add(this.cbx_UpdateOpen);
            this.gbx_Options.Controls.Add(this.cbx_UnitWithMetricValue);
            this.gbx_Options.Controls.Add(this.cbx_UpdateCalculate);
            this.gbx_Options.Controls.Add(this.cbx_UnitWithMetricHeader);
            this.gbx_Options.Controls.Add(this.cbx_GenNamedRanges);
            this.gbx_Options.Location = new System.Drawing.Point(842, 264);
            this.gbx_Options.Name = "gbx_Options";
            this.gbx_Options.Size = new System.Drawing.Size(250, 181);
            this.gbx_Options.TabIndex = 26;
            this.gbx_Options.TabStop = false;
            this.gbx_Options.Text = "Affects the PBS sheet";
            // 
            // cbx_AutoFormatColumns
            // 
            this.cbx_AutoFormatColumns.AutoSize = true;
            this.cbx_AutoFormatColumns.Location = new System.Drawing.Point(6, 132);
            this.cbx_AutoFormatColumns.Name = "cbx_AutoFormatColumns";
            this.cbx_AutoFormatColumns.Size = new System.Drawing.Size(126, 17);
            this.cbx_AutoFormatColumns.TabIndex = 27;
            this.cbx_AutoFormatColumns.Text = "Auto Format Columns";
            this.cbx_AutoFormatColumns.UseVisualStyleBackColor = true;
            this.cbx_AutoFormatColumns.CheckedChanged += new System.EventHandler(this.cbx_AutoFormatColumns_CheckedChanged);
            // 
            // cbx_UpdateOpen
            // 
            this.cbx_UpdateOpen.AutoSize = true;
            this.cbx_UpdateOpen.Location = new System.Drawing.Point(6, 42);
            this.cbx_UpdateOpen.Name = "cbx_UpdateOpen";
            this.cbx_UpdateOpen.Size = new System.Drawing.Size(187, 17);
            this.cbx_UpdateOpen.TabIndex = 26;
            this.cbx_UpdateOpen.Text = "Only Update Outputs on Open-US";
            this.cbx_UpdateOpen.UseVisualStyleBackColor = true;
            this.cbx_UpdateOpen.CheckedChanged += new System.EventHandler(this.cbx_UpdateOpen_CheckedChanged);
            // 
            // bt_AddUnit
            // 
            this.bt_AddUnit.Location = new System.Drawing.Point(368, 134);
            this.bt_AddUnit.Name = "bt_AddUnit";
            this.bt_AddUnit.Size = new System.Drawing.Size(110, 23);
            this.bt_AddUnit.TabIndex = 27;
            this.bt_AddUnit.Text = "Add Unit";
            this.bt_AddUnit.UseVisualStyleBackColor = true;
            this.bt_AddUnit.Click += new System.EventHandler(this.bt_AddUnit_Click);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.cbx_SortInputsAlpha);
            this.groupBox1.Location = new System.Drawing.Point(563, 264);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(250, 75);
            this.groupBox1.TabIndex = 28;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Affects this dialog";
            // 
            // cbx_SortInputsAlpha
            // 
            this.cbx_SortInputsAlpha.AutoSize = true;
            this.cbx_SortInputsAlpha.Location = new System.Drawing.Point(6, 32);
            this.cbx_SortInputsAlpha.Name = "cbx_SortInputsAlpha";
            this.cbx_SortInputsAlpha.Size = new System.Drawing.Size(145, 17);
            this.cbx_SortInputsAlpha.TabIndex = 24;
            this.cbx_SortInputsAlpha.Text = "Sort Inputs Alphabetically";
            this.cbx_SortInputsAlpha.UseVisualStyleBackColor = true;
            this.cbx_SortInputsAlpha.CheckedChanged += new System.EventHandler(this.cbx_SortInputsAlpha_CheckedChanged);
            // 
            // btn_ImportPBS
            // 
            this.btn_ImportPBS.Location = new System.Drawing.Point(484, 134);
            this.btn_ImportPBS.Name = "btn_ImportPBS";
            this.btn_ImportPBS.Size = new System.Drawing.Size(110, 23);
            this.btn_ImportPBS.TabIndex = 29;
            this.btn_ImportPBS.Text = "Import from PBS";
            this.btn_ImportPBS.UseVisualStyleBackColor = true;
            this.btn_ImportPBS.Click += new System.EventHandler(this.btn_ImportPBS_Click);
            // 
            // SelInputsMetrics
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(1118, 622);
            this.Controls.Add(this.btn_ImportPBS);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.cbx_IncAllInp);
            this.Controls.Add(this.bt_AddUnit);
            this.Controls.Add(this.gbx_Options);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.tv_CO);
            this.Controls.Add(this.btn_UpdateSheet);
            this.Controls.Add(this.btn_NextCol);
            this.Controls.Add(this.btn_PrevCol);
            this.Controls.Add(this.btn_RemCol);
            this.Controls.Add(this.btn_ClearCol);
            this.Controls.Add(this.btn_OK);
            this.Controls.Add(this.btn_Cancel);
            this.Controls.Add(this.btn_NewCol);
            this.Controls.Add(this.gbx_Headers);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximumSize = new System.Drawing.Size(1134, 661);
            this.MinimumSize = new System.Drawing.Size(1134, 661);
            this.Name = "SelInputsMetrics";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "SelInputsMetrics";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.SelInputsMetrics_FormClosing);
            this.Shown += new System.EventHandler(this.SelInputsMetrics_Shown);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.SelInputsMetrics_KeyDown);
            this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.SelInputsMetrics_MouseDown);
            this.gbx_Headers.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgv_Cols)).EndInit();
            this.gbx_Options.ResumeLayout(false);
            this.gbx_Options.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}

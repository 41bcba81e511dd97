using System;
using System.Data;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using SpreadsheetGear;
using Color = System.Drawing.Color;
using Krypton;
using Krypton.Toolkit;
using TPDotNetDll.Statistics.Controls;

namespace EvroRix
{
    public class DependencyFinderUserControl : EvroRixBaseControl
    {
        /// <summary>
        /// The independent and dependent pair last picked in the statistics grid, with "" meaning
        /// none. CellMouseDown sets them, DataSourceChanged uses them to reselect the same pair
        /// after the grid is rebound, and ResetControls clears them.
        /// </summary>
        private string m_previouslySelectedDV = "";
        private string m_previouslySelectedIDV = "";
        /// <summary>
        /// Splitter distances saved when a header group is collapsed, so the expand branch of the
        /// matching toggle can restore the earlier size.
        /// </summary>
        private int _widthLRCorrelation;
        private int _widthChartGrid;
        /// <summary>
        /// The chart grid is created in code, not in the designer; SetDefaultValues places its
        /// TablePanel into the first panel of the chart/statistics split.
        /// </summary>
        private ChartGrid m_correlationChart = new ChartGrid();
        /// <summary>
        /// When true, each ItemCheck of the checked list rebuilds the chart and grid.
        /// UpdatelCheckedListBoxCorrelationControl sets it false during a batch of checks and back
        /// to true for the last one; its resting value is true.
        /// </summary>
        private bool m_singleIndenpendentVariableCheck = true;

        private IContainer components;
        private KryptonPanel kryptonPanelCorrelation;
        private MySplitContainer mySplitContainerCorrelation;
        private MySplitContainer mySplitContainerChartGridAndStatistics;
        private KryptonHeaderGroup kryptonHeaderGroupCorrelationVar;
        private ButtonSpecHeaderGroup buttonSpecCorrelationVarUp;
        private KryptonCheckedListBox checkedListBoxCorrelation;
        private KryptonHeaderGroup kryptonHeaderGroupStatistics;
        private ButtonSpecHeaderGroup buttonSpecHeaderGroupRanking;
        private KryptonDataGridView kryptonDataGridViewStatistics;
        private KryptonPanel kryptonPanel1;
        private KryptonLabel kryptonLabelDV;
        private KryptonComboBox kryptonComboBoxDV;
        private KryptonLabel kryptonLabelSIV;
        private TableLayoutPanel tableLayoutPanelLeft;

        public DependencyFinderUserControl()
        {
            // InitializeComponent must run first, because the handlers below reach into
            // ButtonSpecs[0], the single arrow button the designer gives each header group.
            InitializeComponent();

            kryptonHeaderGroupCorrelationVar.ButtonSpecs[0].Click += new EventHandler(OnGroupCorrelationVarLeftRight);
            kryptonHeaderGroupStatistics.ButtonSpecs[0].Click += new EventHandler(OnGroupStatisticsRightLeft);

            // Application-wide subscriptions: the control reacts to ribbon option changes, to
            // finding capture and restore, and to decimal-format changes.
            ApplicationSpace.Workspace.OnRibbonBarHomeTabOptionsChanged += new Workspace.RibbonBarHomeTabOptionsChangedEventHandler(Workspace_OnRibbonBarHomeTabOptionsChanged);
            ApplicationSpace.Workspace.OnAddFinding += new Workspace.AddFindingEventHandler(Workspace_OnAddFinding);
            ApplicationSpace.Workspace.OnPushFindingToControls += new Workspace.PushFindingToControlsEventHandler(Workspace_OnPushFindingToControls);
            ApplicationSpace.ApplicationOptions.OnDataFormatChanged += new AppOptions.DataFormatChangedEventHandler(ApplicationOptions_OnDataFormatChanged);

            m_correlationChart.OnChartClicked += new ChartGrid.ChartClickedEventHandler(m_correlationChart_OnChartClicked);
            m_correlationChart.OnChartDoubleClicked += new ChartGrid.ChartDoubleClickedEventHandler(m_correlationChart_OnChartDoubleClicked);
            m_correlationChart.OnDependentVariableTextBoxDoubleClicked += new ChartGrid.DependentVariableTextBoxDoubleClickedEventHandler(m_correlationChart_OnDependentVariableTextBoxDoubleClicked); 

            SetDefaultValues();
        }

        #region Properties
        #endregion
        #region Events
        #endregion

        #region Public Methods
        public void SetDefaultValues()
        {
            ResetControls();
            ShowHideControls();
            mySplitContainerChartGridAndStatistics.Panel1.Controls.Add(m_correlationChart.TablePanel); // NOTE: assign here to avoid designer complexity
            m_correlationChart.TablePanel.Size = new Size(mySplitContainerChartGridAndStatistics.Panel1.Size.Width - 10, mySplitContainerChartGridAndStatistics.Panel1.Size.Height - 10); // NOTE: 10 is a small margin
            mySplitContainerChartGridAndStatistics.BackColor = GlobalDefinitions.ControlDefaultBackColor;
        }

        /// <summary>
        /// These accessors return the internal controls themselves, so callers can read or change
        /// the combo box, grid, checked list and chart directly.
        /// </summary>
        public KryptonComboBox GetDependentVariableComboBoxControl()
        { 
            return kryptonComboBoxDV;
        }

        public KryptonDataGridView GetStatisticsDataGridView()
        {
            return kryptonDataGridViewStatistics; 
        }

        public KryptonCheckedListBox GetSIVCheckedListControl()
        {
            return checkedListBoxCorrelation; 
        }

        public ChartGrid GetChartGrid()
        { 
            return m_correlationChart;
        }
        #endregion

        #region Event Handler
        /// <summary>
        /// Any change to the ribbon home-tab options re-syncs the whole control.
        /// </summary>
        private void Workspace_OnRibbonBarHomeTabOptionsChanged(object sender, EventArgs e)
        {
            UpdateContext();
        }

        /// <summary>
        /// Runs when a finding is being recorded, and fills in only regression-equation findings.
        /// The names from GetIndependentVariableToCheckList replace the finding's list. When
        /// exactly one grid row is selected, its first two cells become the X and Y axis names;
        /// these are Independent Variable and Dependent Variable in the table
        /// GetStatisticsDataTable builds.
        /// </summary>
        private void Workspace_OnAddFinding(object sender, EventArgs e)
        {
            FindingContent findingContent = ApplicationSpace.Workspace.FindingContent;
            if (findingContent == null)
                return;

            if(findingContent.Method != GlobalDefinitions.FindingMethodDict[GlobalDefinitions.FindingMethodEnum.RegressionEquation])
                    return; 

            findingContent.Correlation.SelectedItemNames.Clear();
            findingContent.Correlation.SelectedItemNames.AddRange(GlobalDefinitions.GetIndependentVariableToCheckList("Dependency Finder"));

            if (kryptonDataGridViewStatistics.SelectedRows.Count == 1)
            {
                findingContent.Correlation.XAxisName = kryptonDataGridViewStatistics.SelectedRows[0].Cells[0].Value.ToString(); // X
                findingContent.Correlation.YAxisName = kryptonDataGridViewStatistics.SelectedRows[0].Cells[1].Value.ToString(); // Y
            } 
        }

        /// <summary>
        /// The reverse of Workspace_OnAddFinding: restores a regression-equation finding by
        /// re-checking its saved columns and reselecting its saved pair. Each check-state change
        /// made here fires checkedListBoxCorrelation_ItemCheck. With the flag at its resting true,
        /// that handler rebuilds the chart source and statistics grid, so the row search at the end
        /// runs against the freshly built table.
        /// </summary>
        private void Workspace_OnPushFindingToControls(object sender, EventArgs e)
        {
            FindingContent findingContent = ApplicationSpace.Workspace.FindingContent;
            if (findingContent == null) 
                return;

            if (findingContent.Method != GlobalDefinitions.FindingMethodDict[GlobalDefinitions.FindingMethodEnum.RegressionEquation])
                return;

            if (findingContent.Correlation.SelectedItemNames.Count == 0) // NOTE: nothing selected -> 0
                return;

            // NOTE: Clear all check
            for (int i = 0; i < checkedListBoxCorrelation.Items.Count; ++i)
                checkedListBoxCorrelation.SetItemChecked(i, false);

            // Both sides go through RemoveCarriageReturn, so a saved name and a list item that
            // differ only in carriage returns still match. Only the first matching item is
            // checked, and a saved name with no match is skipped.
            foreach (string columnName in ApplicationSpace.Workspace.FindingContent.Correlation.SelectedItemNames)
            {
                int index = 0;
                bool isFound = false;
                foreach (object o in checkedListBoxCorrelation.Items)
                {
                    if (GlobalDefinitions.RemoveCarriageReturn(columnName) == GlobalDefinitions.RemoveCarriageReturn(o.ToString()))
                    {
                        isFound = true;
                        break;
                    }
                    ++index;
                }

                if(isFound)
                    checkedListBoxCorrelation.SetItemChecked(index, true);
            }

            string xAxisColumnName = findingContent.Correlation.XAxisName;
            string yAxisColumnName = findingContent.Correlation.YAxisName;
            if (xAxisColumnName == "" || yAxisColumnName == "") // NOTE: Nothing selected
                return;

            // Rows are matched by column name. The first row whose pair equals the saved X/Y is
            // selected and highlighted in the chart, and the method ends there.
            foreach (DataGridViewRow row in kryptonDataGridViewStatistics.Rows)
            {
                if (row.Cells["Independent Variable"].Value.ToString() == xAxisColumnName && row.Cells["Dependent Variable"].Value.ToString() == yAxisColumnName)
                {
                    row.Selected = true;
                    m_correlationChart.HighlightChart(xAxisColumnName, yAxisColumnName);
                    return;
                }
            }
        }

        /// <summary>
        /// Decimal places come from the application options and are reapplied to the grid whenever
        /// that setting changes.
        /// </summary>
        private void ApplicationOptions_OnDataFormatChanged(object sender, EventArgs e)
        {
            GlobalDefinitions.ApplyDataFormat(kryptonDataGridViewStatistics, ApplicationSpace.ApplicationOptions.Decimal); 
        }

        /// <summary>
        /// A chart click selects the grid row whose first two cells equal the clicked pair, and
        /// clears the old selection even when no row matches. The remembered pair fields are not
        /// touched here, so DataSourceChanged still restores the last pair picked in the grid.
        /// </summary>
        private void m_correlationChart_OnChartClicked(object sender, MyEventArgs e)
        {
            kryptonDataGridViewStatistics.ClearSelection();
            foreach (DataGridViewRow row in kryptonDataGridViewStatistics.Rows)
            {
                if (row.Cells[0].Value.ToString() == e.MyDataStruct.XAxisName && row.Cells[1].Value.ToString() == e.MyDataStruct.YAxisName)
                {
                    row.Selected = true;
                    break;
                }
            } 
        }

        /// <summary>
        /// Both double-click handlers assign DependencyFinderOptions to itself. The value does not
        /// change; the assignment is made only for the setter's side effect.
        /// </summary>
        private void m_correlationChart_OnChartDoubleClicked(object sender, EventArgs e)
        {
            ApplicationSpace.Workspace.DependencyFinderOptions = ApplicationSpace.Workspace.DependencyFinderOptions; // NOTE: propertyChanged
        }

        private void m_correlationChart_OnDependentVariableTextBoxDoubleClicked(object sender, EventArgs e)
        { 
            ApplicationSpace.Workspace.DependencyFinderOptions = ApplicationSpace.Workspace.DependencyFinderOptions; // NOTE: propertyChanged
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Returns the control to its empty state: selection memory is cleared, the batch flag is
        /// set back to true, both lists are emptied, and the chart and grid are reset. Emptying the
        /// combo items is what lets UpdateContext refill it from scratch.
        /// </summary>
        private void ResetControls()
        {
            m_previouslySelectedDV = "";
            m_previouslySelectedIDV = "";
            m_singleIndenpendentVariableCheck = true;
            kryptonComboBoxDV.Items.Clear();
            checkedListBoxCorrelation.Items.Clear();
            ClearCorrelationTabControls();
        }

        /// <summary>
        /// The order matters. The combo box is refilled first, only when
        /// ApplicationSpace.RebuildDVComboBox asks for it. Then the checked list is rebuilt, which
        /// may rebuild the chart and grid. Finally the combo selection and visibility are aligned
        /// with the ribbon. With no data table the method stops right after the reset, leaving
        /// everything empty.
        /// </summary>
        private void UpdateContext()
        {
            if (ApplicationSpace.RebuildDVComboBox)
            {
                ResetControls();

                if (ApplicationSpace.Workspace.DataGridDataTable == null) // NOTE: Protection
                    return;

                FillDependentVariablesComboBoxControl();
            }

            UpdatelCheckedListBoxCorrelationControl();  
            // The combo is assigned only when it differs, so its SelectedIndexChanged handler does
            // not fire for a value it already shows. That handler writes back to the ribbon only
            // on a real change, which keeps the two from feeding each other.
            if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName != null)
            {
                if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName != kryptonComboBoxDV.SelectedItem?.ToString())
                    kryptonComboBoxDV.SelectedItem = ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName;
            } 

            ShowHideControls(); 
        }

        /// <summary>
        /// Makes two separate decisions. The first shows the list and grid only when a dependent
        /// column is chosen and GetIndependentVariableToCheckList returns at least one name. The
        /// second, based on the ribbon's grid-view option and the license, can then override the
        /// list's visibility and sets both enabled states. Example: option All, licensed, empty
        /// selection gives a hidden grid but a visible, enabled list. The grid's visibility comes
        /// from the first test alone.
        /// </summary>
        private void ShowHideControls()
        {
            if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName == "" || GlobalDefinitions.GetIndependentVariableToCheckList("Dependency Finder").Count == 0)
            {
                checkedListBoxCorrelation.Visible = false;
                kryptonDataGridViewStatistics.Visible = false;
            }
            else
            {
                checkedListBoxCorrelation.Visible = true;
                kryptonDataGridViewStatistics.Visible = true;
            }

            if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.DataGridViewOption == GlobalDefinitions.DataGridViewOption.All || ApplicationSpace.Workspace.RibbonBarHomeTabOptions.DataGridViewOption == GlobalDefinitions.DataGridViewOption.NonText)
            {
                if (ApplicationSpace.IsLicensed)
                {
                    kryptonComboBoxDV.Enabled = true;
                    checkedListBoxCorrelation.Enabled = true;
                    checkedListBoxCorrelation.Visible = true;
                }
                else
                {
                    kryptonComboBoxDV.Enabled = false;
                    checkedListBoxCorrelation.Enabled = false;
                    checkedListBoxCorrelation.Visible = false;
                }
            }
            else
            {
                kryptonComboBoxDV.Enabled = false;
                checkedListBoxCorrelation.Enabled = false;
                checkedListBoxCorrelation.Visible = false;
            }
        }

        /// <summary>
        /// Toggles the left variables panel between collapsed and expanded. Collapse fixes Panel1,
        /// saves the current splitter distance, shrinks the panel to the group's
        /// PreferredSize.Height, and moves the header to the right edge so it runs along the narrow
        /// strip. Panel1MinSize is lowered before SplitterDistance is set, so the small distance
        /// fits within the minimum. Expand restores a 100-pixel minimum and the saved distance, and
        /// puts the header back on top.
        /// </summary>
        private void OnGroupCorrelationVarLeftRight(object sender, EventArgs e)
        {
            mySplitContainerCorrelation.SuspendLayout();

            if (mySplitContainerCorrelation.FixedPanel == FixedPanel.None)
            {
                mySplitContainerCorrelation.FixedPanel = FixedPanel.Panel1;
                mySplitContainerCorrelation.IsSplitterFixed = true;
                _widthLRCorrelation = mySplitContainerCorrelation.SplitterDistance;
                int height = kryptonHeaderGroupCorrelationVar.PreferredSize.Height;
                mySplitContainerCorrelation.Panel1MinSize = height;
                mySplitContainerCorrelation.SplitterDistance = height;
                kryptonHeaderGroupCorrelationVar.HeaderPositionPrimary = VisualOrientation.Right;
                kryptonHeaderGroupCorrelationVar.ButtonSpecs[0].Edge = PaletteRelativeEdgeAlign.Inherit;
            }
            else
            {
                mySplitContainerCorrelation.FixedPanel = FixedPanel.None;
                mySplitContainerCorrelation.IsSplitterFixed = false;
                mySplitContainerCorrelation.Panel1MinSize = 100; // Restore original width
                mySplitContainerCorrelation.SplitterDistance = _widthLRCorrelation;
                kryptonHeaderGroupCorrelationVar.HeaderPositionPrimary = VisualOrientation.Top;
                kryptonHeaderGroupCorrelationVar.ButtonSpecs[0].Edge = PaletteRelativeEdgeAlign.Far;
            }

            mySplitContainerCorrelation.ResumeLayout();
        }

        /// <summary>
        /// The same collapse/expand toggle for the statistics panel, but with Panel2 fixed. Because
        /// Panel2 sits after the splitter, collapsing moves the splitter right rather than left.
        /// The saved distance is taken before it is changed.
        /// </summary>
        private void OnGroupStatisticsRightLeft(object sender, EventArgs e)
        {
            mySplitContainerChartGridAndStatistics.SuspendLayout();

            if (mySplitContainerChartGridAndStatistics.FixedPanel == FixedPanel.None)
            {
                mySplitContainerChartGridAndStatistics.FixedPanel = FixedPanel.Panel2;
                mySplitContainerChartGridAndStatistics.IsSplitterFixed = true;
                _widthChartGrid = mySplitContainerChartGridAndStatistics.SplitterDistance;
                int width = kryptonHeaderGroupStatistics.Width;
                int height = kryptonHeaderGroupStatistics.PreferredSize.Height;
                mySplitContainerChartGridAndStatistics.Panel2MinSize = height;
                // Example with the designer sizes: distance 361, group width 150 and a preferred
                // height of 25 give 361 + 150 - 25 = 486, leaving a strip about 25 pixels wide for
                // the rotated header.
                int newDistance = (mySplitContainerChartGridAndStatistics.SplitterDistance + width) - height;
                mySplitContainerChartGridAndStatistics.SplitterDistance = newDistance;
                kryptonHeaderGroupStatistics.HeaderPositionPrimary = VisualOrientation.Right;
                kryptonHeaderGroupStatistics.ButtonSpecs[0].Edge = PaletteRelativeEdgeAlign.Inherit;
            }
            else
            {
                mySplitContainerChartGridAndStatistics.FixedPanel = FixedPanel.None;
                mySplitContainerChartGridAndStatistics.IsSplitterFixed = false;
                mySplitContainerChartGridAndStatistics.Panel2MinSize = 100; // Restore original width
                mySplitContainerChartGridAndStatistics.SplitterDistance = _widthChartGrid;
                kryptonHeaderGroupStatistics.HeaderPositionPrimary = VisualOrientation.Top;
                kryptonHeaderGroupStatistics.ButtonSpecs[0].Edge = PaletteRelativeEdgeAlign.Far;
            }

            mySplitContainerChartGridAndStatistics.ResumeLayout();
        }

        /// <summary>
        /// Empties the checked list, resets the chart and unbinds the grid. Unbinding fires
        /// DataSourceChanged, which returns at once on a null source.
        /// </summary>
        private void ClearCorrelationTabControls()
        {
            checkedListBoxCorrelation.Items.Clear();
            m_correlationChart.SetDefaultValues(); 
            kryptonDataGridViewStatistics.DataSource = null;
        }

        #region checkedListBoxCorrelation
        /// <summary>
        /// Runs on every check-state change of the list, whether from the user or from code.
        /// ItemCheck fires before the item's state changes, so the new state is read from
        /// e.NewValue. The column name must already be a key in ColumnCheckedStateInFindersDict.
        /// During a batch, while the flag is false, only that entry is updated and the grid stays
        /// unbound until the last check of the batch rebuilds it.
        /// </summary>
        public void checkedListBoxCorrelation_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            kryptonDataGridViewStatistics.DataSource = null; // NOTE: clear grid table to avoid show wrong table

            string columnName = checkedListBoxCorrelation.Items[e.Index].ToString();
            if (e.NewValue == CheckState.Checked) // Newly checked
            {  
                ApplicationSpace.Workspace.ColumnCheckedStateInFindersDict[columnName].CheckedInDependencyFinder = true;
            }
            else if (e.NewValue == CheckState.Unchecked) // Newly unchecked
            {  
                ApplicationSpace.Workspace.ColumnCheckedStateInFindersDict[columnName].CheckedInDependencyFinder = false;
            }

            if (!m_singleIndenpendentVariableCheck) // NOTE: not single check, please skip
                return;

            UpdateCorrelationTabChartTabControls();
            ShowHideControls();
        }
        #endregion

        /// <summary>
        /// Builds the column list as the selected dependent column followed by the names from
        /// GetIndependentVariableToCheckList. Two consumers are fed from it: the chart gets a
        /// projection of those columns with "Name" in front, and the grid gets the ranked
        /// correlation table.
        /// </summary>
        private void UpdateCorrelationTabChartTabControls()
        {
            Cursor.Current = Cursors.WaitCursor;

            List<string> checkedItemList = new List<string>();
            checkedItemList.Add(ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName);
            checkedItemList.AddRange(GlobalDefinitions.GetIndependentVariableToCheckList("Dependency Finder"));

            List<string> checkedItemIncludeNameList = new List<string>();
            // The selected column is added unconditionally, so the count is at least one and
            // "Name" is always prepended. ToTable(false, ...) keeps every row, duplicates
            // included, and only the named columns, in this order; it fails if a name is not a
            // column of the table.
            if (checkedItemList.Count > 0)
            {
                checkedItemIncludeNameList.Add("Name");
                checkedItemIncludeNameList.AddRange(checkedItemList);
            }

            DataTable dt = new DataTable();
            if (checkedItemIncludeNameList.Count > 0)
                dt = ApplicationSpace.Workspace.DataGridDataTable.DefaultView.ToTable(false, checkedItemIncludeNameList.ToArray()); // NOTE: Just get checked columns list

            m_correlationChart.ChartSourceDataTable = dt;

            kryptonDataGridViewStatistics.DataSource = GetStatisticsDataTable(checkedItemList); 
        }

        /// <summary>
        /// Appends the project's CompletedNotAllSameNumericColumnList to the combo in its own
        /// order, so ResetControls must clear the items first, as UpdateContext does.
        /// </summary>
        private void FillDependentVariablesComboBoxControl()
        {
            foreach (string columnName in ApplicationSpace.Workspace.Project.CompletedNotAllSameNumericColumnList)
                kryptonComboBoxDV.Items.Add(columnName);
        }

        /// <summary>
        /// Runs only when a dependent column is selected, and rebuilds the list from the project's
        /// IndependentVariableToCheckList. Items that GetIndependentVariableToCheckList also
        /// contains are checked. Items.Add returns the new item's index; these are collected so the
        /// checks are applied only after the list is complete.
        /// </summary>
        private void UpdatelCheckedListBoxCorrelationControl()
        {
            if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName != "")
            {
                checkedListBoxCorrelation.Items.Clear();
                kryptonComboBoxDV.SelectedItem = ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName;

                List<string> findIndependentVariable = GlobalDefinitions.GetIndependentVariableToCheckList("Dependency Finder");

                var toCheckList = new List<int>();
                foreach (var columnName in ApplicationSpace.Workspace.Project.IndependentVariableToCheckList)
                {
                    int index = checkedListBoxCorrelation.Items.Add(columnName);
                    if (findIndependentVariable.Contains(columnName)) // NOTE: in FindInde
                        toCheckList.Add(index);
                }

                m_singleIndenpendentVariableCheck = false; // NOTE: MultiIndependentVariableCheck pleasd set False before checkedListBoxIndependentVariables.SetItemChecked(index, true);
                // Example: with indices 0, 2 and 5 to check, the checks at 0 and 2 only update
                // their dictionary entries, and the check at 5, with the flag back at true,
                // triggers the single rebuild. With nothing to check, no rebuild happens here and
                // the flag is simply restored below.
                for (int i = 0; i < toCheckList.Count; ++i)
                {
                    if (i == toCheckList.Count - 1)
                        m_singleIndenpendentVariableCheck = true; // NOTE: the last item set True
                    checkedListBoxCorrelation.SetItemChecked(toCheckList[i], true); // NOTE: UpdateCorrelationTabChartTabControls will call in checkedListBoxCorrelation_ItemCheck
                }
                m_singleIndenpendentVariableCheck = true;
            }
        }

        /// <summary>
        /// Produces the ranked pair table for the statistics grid; fewer than two names gives a
        /// table with no columns. Otherwise the named columns are taken from the workspace table,
        /// with empty or zero values removed when IgnoreAllowedZeroOnFindingData is on. A
        /// correlation matrix is computed over them, and every off-diagonal cell becomes one row,
        /// so each unordered pair appears twice.
        /// </summary>
        private DataTable GetStatisticsDataTable(List<string> checkedItemList)
        {
            var dt = new DataTable();

            if (checkedItemList.Count == 0 || checkedItemList.Count == 1)
                return dt;

            string[] checkedItemArray = checkedItemList.ToArray();

            DataTable tempTable = new DataTable();
            if (ApplicationSpace.ApplicationOptions.IgnoreAllowedZeroOnFindingData)
                tempTable = ApplicationSpace.Workspace.RemoveEmptyOrZeroValues(ApplicationSpace.Workspace.DataGridDataTable, checkedItemList.ToArray()); // NOTE: Just get checked columns list 
            else
                tempTable = ApplicationSpace.Workspace.DataGridDataTable.DefaultView.ToTable(false, checkedItemList.ToArray()); // NOTE: Just get checked columns list

            var desc = new PriceDescriptiveAnalysis(tempTable, checkedItemArray, GlobalDefinitions.CorrelationDataPrepocessType.Pair); // NOTE: Statistics numeric column.
            desc.Compute();
            var corMatrix = new CYVIZOArrayDataView(desc.CorrelationMatrix, checkedItemArray); // for Correlation item score view(Maybe -1 < correlation < 1)

            if (dt != null && corMatrix != null)
            {
                dt.Columns.Add("Independent Variable", typeof(string));
                dt.Columns.Add("Dependent Variable", typeof(string));
                dt.Columns.Add("|R Value|", typeof(double));
            }

            List<GlobalDefinitions.CorrelationXY> tableContent = new List<GlobalDefinitions.CorrelationXY>(); // NOTE: Using the abs value

            int rows = corMatrix.RowCount;
            int cols = corMatrix.ColumnCount;
            if(rows < 2)
                return dt;
            // Example: a 2×2 matrix with r = -0.8 off the diagonal gives two rows from cells (0,1)
            // and (1,0), each with |R Value| 0.8. Independent Variable takes the name at the
            // column index and Dependent Variable the name at the row index. Fewer than two matrix
            // rows returns the table with its columns but no rows.
            for (int r = 0; r < rows; r++)
            {
                for (int c = 0; c < cols; c++)
                {
                    if (r != c)
                    {
                        GlobalDefinitions.CorrelationXY item = new GlobalDefinitions.CorrelationXY();
                        item.X = corMatrix.GetColumnName(c);
                        item.Y = corMatrix.GetColumnName(r);
                        item.Value = Math.Abs(Convert.ToDouble(corMatrix.GetValue(r, c))); // NOTE: Make sure the value is (abs)
                        tableContent.Add(item);
                    }
                }
            }

            foreach (var item in tableContent)
            {
                dt.Rows.Add(item.X, item.Y, item.Value);
            }

            // Sorting through the DefaultView and copying with ToTable returns the rows ordered
            // from strongest to weakest |R|.
            DataView dv = dt.DefaultView;
            dv.Sort = "[|R Value|] desc";
            dt = dv.ToTable();

            return dt;
        }
        #endregion

        #region kryptonDataGridViewStatistics
        /// <summary>
        /// Every mouse-down first registers this grid as the last highlighted and applies grid
        /// styles, even on headers; only cell clicks go further. A left click highlights the chart
        /// only when the pair differs from the one remembered, and stores the new pair for
        /// DataSourceChanged. A right click clears the shared EvroRixMenuStrip, adds Copy and Copy
        /// With Header, and shows it only when the owner is EvroRix.
        /// </summary>
        private void kryptonDataGridViewStatistics_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            GlobalDefinitions.SetLastHighlightedDGV("Dependency Finder", kryptonDataGridViewStatistics);
            GlobalDefinitions.SetDataGridViewControlGridStylesInSingleControl(this, kryptonDataGridViewStatistics);

            if (e.RowIndex < 0 || e.ColumnIndex < 0)
                return;
            
            if (e.Button == MouseButtons.Left)
            {
                var x = kryptonDataGridViewStatistics.Rows[e.RowIndex].Cells["Independent Variable"].Value.ToString();
                var y = kryptonDataGridViewStatistics.Rows[e.RowIndex].Cells["Dependent Variable"].Value.ToString();
                if (m_previouslySelectedIDV != x || m_previouslySelectedDV != y)
                {
                    m_previouslySelectedIDV = x;
                    m_previouslySelectedDV = y;
                    m_correlationChart.HighlightChart(m_previouslySelectedIDV, m_previouslySelectedDV);
                }
            }
            else if (e.Button == MouseButtons.Right)
            {
                ApplicationSpace.EvroRixMenuStrip.Items.Clear();
                System.Windows.Forms.ToolStripMenuItem mnuCopy = new System.Windows.Forms.ToolStripMenuItem("Copy");
                mnuCopy.Click += new System.EventHandler(mnuCopy_Click);
                ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { mnuCopy });
                System.Windows.Forms.ToolStripMenuItem mnuCopyWithHeader = new System.Windows.Forms.ToolStripMenuItem("Copy With Header");
                mnuCopyWithHeader.Click += new System.EventHandler(mnuCopyWithHeader_Click);
                ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { mnuCopyWithHeader });

                if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
                {
                    // Cursor.Position is in screen coordinates; PointToClient converts it to
                    // coordinates relative to the grid, which is where Show places the menu.
                    System.Drawing.Point ptMouseInAllScr = System.Windows.Forms.Cursor.Position;
                    System.Drawing.Point ptMouseRelativeMLTileBoard = kryptonDataGridViewStatistics.PointToClient(ptMouseInAllScr);
                    ApplicationSpace.EvroRixMenuStrip.Show(kryptonDataGridViewStatistics, ptMouseRelativeMLTileBoard);
                }
            }
        }

        /// <summary>
        /// After each rebind, reselects the remembered pair's Independent Variable cell and
        /// highlights that pair in the chart, then applies the decimal format to the new columns. A
        /// null source, which is set while the list is being edited, ends the handler before
        /// anything is touched.
        /// </summary>
        private void kryptonDataGridViewStatistics_DataSourceChanged(object sender, EventArgs e)
        {
            DataGridView dgv = sender as DataGridView; 
            if (dgv.DataSource == null)
                return;

            dgv.ClearSelection(); 
            if (m_previouslySelectedDV != "" && m_previouslySelectedIDV != "")
            {
                for (int i = 0; i < dgv.Rows.Count; ++i)
                {
                    if (dgv.Rows[i].Cells["Independent Variable"].Value.ToString() == m_previouslySelectedIDV && dgv.Rows[i].Cells["Dependent Variable"].Value.ToString() == m_previouslySelectedDV)
                    {
                        dgv.Rows[i].Cells["Independent Variable"].Selected = true;
                        m_correlationChart.HighlightChart(m_previouslySelectedIDV, m_previouslySelectedDV);
                        break;
                    }
                }
            }

            GlobalDefinitions.ApplyDataFormat(dgv, ApplicationSpace.ApplicationOptions.Decimal);
        }

        /// <summary>
        /// The two copy items differ only in whether header text goes to the clipboard.
        /// </summary>
        private void mnuCopy_Click(object sender, EventArgs e)
        {
            GlobalDefinitions.CopyDataGridViewToClipboard(kryptonDataGridViewStatistics, DataGridViewClipboardCopyMode.EnableWithoutHeaderText);
        }

        private void mnuCopyWithHeader_Click(object sender, EventArgs e)
        {
            GlobalDefinitions.CopyDataGridViewToClipboard(kryptonDataGridViewStatistics, DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText);
        }

        /// <summary>
        /// Each key press on the grid is handed to CtrlCPressed.
        /// </summary>
        private void kryptonDataGridViewStatistics_KeyDown(object sender, KeyEventArgs e)
        {
            GlobalDefinitions.CtrlCPressed((KryptonDataGridView)sender); // NOTE: Control+C is pressed.
        }
        #endregion

        #region kryptonComboBoxDV
        /// <summary>
        /// Pushes a combo choice into the ribbon options. The comparison skips the write when code
        /// set the combo to the value the ribbon already holds, as UpdateContext does. SelectedItem
        /// must not be null when this runs.
        /// </summary>
        private void kryptonComboBoxDV_SelectedIndexChanged(object sender, EventArgs e)
        {
            string currentDV = kryptonComboBoxDV.SelectedItem.ToString();

            if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName != currentDV)
            {
                ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName = currentDV;
                ApplicationSpace.Workspace.RibbonBarHomeTabOptions = ApplicationSpace.Workspace.RibbonBarHomeTabOptions; // NOTE: PropertyChanged
            }
        }

        /// <summary>
        /// SelectionChangeCommitted fires only for a choice made by the user, not when code sets
        /// SelectedItem, so only user picks reset SelectedRowId to Guid.Empty.
        /// </summary>
        private void kryptonComboBoxDV_SelectionChangeCommitted(object sender, EventArgs e)
        {
            ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedRowId = Guid.Empty;
        }
        #endregion

        /// <summary>
        /// Reapplies the decimal format after each column-header click.
        /// </summary>
        private void kryptonDataGridViewStatistics_ColumnHeaderMouseClick(object sender, System.Windows.Forms.DataGridViewCellMouseEventArgs e)
        {
            GlobalDefinitions.ApplyDataFormat(kryptonDataGridViewStatistics, ApplicationSpace.ApplicationOptions.Decimal); 
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary>
        /// The designer layout is an outer split. On the left is the variables group: the
        /// dependent-variable combo above the checked list, in a two-column 40/60 table. On the
        /// right is a second split whose Panel2 holds the statistics grid and whose Panel1 receives
        /// the chart at runtime. The combo and list start disabled until ShowHideControls enables
        /// them, and the grid is read-only with no user row adds or deletes.
        /// </summary>
        private void InitializeComponent()
        {
            this.kryptonPanelCorrelation = new KryptonPanel();
            this.mySplitContainerCorrelation = new MySplitContainer();
            this.kryptonHeaderGroupCorrelationVar = new KryptonHeaderGroup();
            this.buttonSpecCorrelationVarUp = new ButtonSpecHeaderGroup();
            this.kryptonPanel1 = new KryptonPanel();
            this.tableLayoutPanelLeft = new TableLayoutPanel();
            this.kryptonLabelDV = new KryptonLabel();
            this.checkedListBoxCorrelation = new KryptonCheckedListBox();
            this.kryptonLabelSIV = new KryptonLabel();
            this.kryptonComboBoxDV = new KryptonComboBox();
            this.mySplitContainerChartGridAndStatistics = new MySplitContainer();
            this.kryptonHeaderGroupStatistics = new KryptonHeaderGroup();
            this.buttonSpecHeaderGroupRanking = new ButtonSpecHeaderGroup();
            this.kryptonDataGridViewStatistics = new KryptonDataGridView();
            ((ISupportInitialize)(this.kryptonPanelCorrelation)).BeginInit();
            this.kryptonPanelCorrelation.SuspendLayout();
            ((ISupportInitialize)(this.mySplitContainerCorrelation)).BeginInit();
            this.mySplitContainerCorrelation.Panel1.SuspendLayout();
            this.mySplitContainerCorrelation.Panel2.SuspendLayout();
            this.mySplitContainerCorrelation.SuspendLayout();
            ((ISupportInitialize)(this.kryptonHeaderGroupCorrelationVar)).BeginInit();
            ((ISupportInitialize)(this.kryptonHeaderGroupCorrelationVar.Panel)).BeginInit();
            this.kryptonHeaderGroupCorrelationVar.Panel.SuspendLayout();
            this.kryptonHeaderGroupCorrelationVar.SuspendLayout();
            ((ISupportInitialize)(this.kryptonPanel1)).BeginInit();
            this.kryptonPanel1.SuspendLayout();
            this.tableLayoutPanelLeft.SuspendLayout();
            ((ISupportInitialize)(this.kryptonComboBoxDV)).BeginInit();
            ((ISupportInitialize)(this.mySplitContainerChartGridAndStatistics)).BeginInit();
            this.mySplitContainerChartGridAndStatistics.Panel2.SuspendLayout();
            this.mySplitContainerChartGridAndStatistics.SuspendLayout();
            ((ISupportInitialize)(this.kryptonHeaderGroupStatistics)).BeginInit();
            ((ISupportInitialize)(this.kryptonHeaderGroupStatistics.Panel)).BeginInit();
            this.kryptonHeaderGroupStatistics.Panel.SuspendLayout();
            this.kryptonHeaderGroupStatistics.SuspendLayout();
            ((ISupportInitialize)(this.kryptonDataGridViewStatistics)).BeginInit();
            this.SuspendLayout();
            // 
            // kryptonPanelCorrelation
            // 
            this.kryptonPanelCorrelation.Controls.Add(this.mySplitContainerCorrelation);
            this.kryptonPanelCorrelation.Dock = DockStyle.Fill;
            this.kryptonPanelCorrelation.Location = new Point(0, 0);
            this.kryptonPanelCorrelation.Name = "kryptonPanelCorrelation";
            this.kryptonPanelCorrelation.Size = new Size(831, 472);
            this.kryptonPanelCorrelation.TabIndex = 0;
            // 
            // mySplitContainerCorrelation
            // 
            this.mySplitContainerCorrelation.Cursor = Cursors.Default;
            this.mySplitContainerCorrelation.Dock = DockStyle.Fill;
            this.mySplitContainerCorrelation.Location = new Point(0, 0);
            this.mySplitContainerCorrelation.Name = "mySplitContainerCorrelation";
            this.mySplitContainerCorrelation.Panel1.Controls.Add(this.kryptonHeaderGroupCorrelationVar);
            this.mySplitContainerCorrelation.Panel2.Controls.Add(this.mySplitContainerChartGridAndStatistics);
            this.mySplitContainerCorrelation.Size = new Size(831, 472);
            this.mySplitContainerCorrelation.SplitterDistance = 312;
            this.mySplitContainerCorrelation.TabIndex = 0;
            // 
            // kryptonHeaderGroupCorrelationVar
            // 
            this.kryptonHeaderGroupCorrelationVar.ButtonSpecs.AddRange(new ButtonSpecHeaderGroup[] { this.buttonSpecCorrelationVarUp });
            this.kryptonHeaderGroupCorrelationVar.Dock = DockStyle.Fill;
            this.kryptonHeaderGroupCorrelationVar.HeaderVisibleSecondary = false;
            this.kryptonHeaderGroupCorrelationVar.Location = new Point(0, 0);
            this.kryptonHeaderGroupCorrelationVar.Name = "kryptonHeaderGroupCorrelationVar";
            this.kryptonHeaderGroupCorrelationVar.Panel.Controls.Add(this.kryptonPanel1);
            this.kryptonHeaderGroupCorrelationVar.Size = new Size(312, 472);
            this.kryptonHeaderGroupCorrelationVar.StateCommon.HeaderPrimary.Content.ShortText.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.kryptonHeaderGroupCorrelationVar.TabIndex = 0;
            this.kryptonHeaderGroupCorrelationVar.ValuesPrimary.Heading = "Correlation Variables";
            this.kryptonHeaderGroupCorrelationVar.ValuesPrimary.Image = null;
            // 
            // buttonSpecCorrelationVarUp
            // 
            this.buttonSpecCorrelationVarUp.Type = PaletteButtonSpecStyle.ArrowLeft;
            this.buttonSpecCorrelationVarUp.UniqueName = "B91586348F4844488F89D3E88F7445A1";
            // 
            // kryptonPanel1
            // 
            this.kryptonPanel1.Controls.Add(this.tableLayoutPanelLeft);
            this.kryptonPanel1.Dock = DockStyle.Fill;
            this.kryptonPanel1.Location = new Point(0, 0);
            this.kryptonPanel1.Name = "kryptonPanel1";
            this.kryptonPanel1.Size = new Size(310, 450);
            this.kryptonPanel1.TabIndex = 1;
            // 
            // tableLayoutPanelLeft
            // 
            this.tableLayoutPanelLeft.BackColor = Color.Transparent;
            this.tableLayoutPanelLeft.ColumnCount = 2;
            this.tableLayoutPanelLeft.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 40F));
            this.tableLayoutPanelLeft.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 60F));
            this.tableLayoutPanelLeft.Controls.Add(this.kryptonLabelDV, 0, 0);
            this.tableLayoutPanelLeft.Controls.Add(this.checkedListBoxCorrelation, 0, 2);
            this.tableLayoutPanelLeft.Controls.Add(this.kryptonLabelSIV, 0, 1);
            this.tableLayoutPanelLeft.Controls.Add(this.kryptonComboBoxDV, 1, 0);
            this.tableLayoutPanelLeft.Dock = DockStyle.Fill;
            this.tableLayoutPanelLeft.Location = new Point(0, 0);
            this.tableLayoutPanelLeft.Name = "tableLayoutPanelLeft";
            this.tableLayoutPanelLeft.RowCount = 3;
            this.tableLayoutPanelLeft.RowStyles.Add(new RowStyle());
            this.tableLayoutPanelLeft.RowStyles.Add(new RowStyle());
            this.tableLayoutPanelLeft.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanelLeft.Size = new Size(310, 450);
            this.tableLayoutPanelLeft.TabIndex = 7;
            // 
            // kryptonLabelDV
            // 
            this.kryptonLabelDV.Dock = DockStyle.Fill;
            this.kryptonLabelDV.Location = new Point(0, 0);
            this.kryptonLabelDV.Margin = new Padding(0);
            this.kryptonLabelDV.Name = "kryptonLabelDV";
            this.kryptonLabelDV.Size = new Size(124, 21);
            this.kryptonLabelDV.StateCommon.ShortText.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.kryptonLabelDV.TabIndex = 4;
            this.kryptonLabelDV.Values.Text = "Dependent Variable:";
            // 
            // checkedListBoxCorrelation
            // 
            this.checkedListBoxCorrelation.CheckOnClick = true;
            this.tableLayoutPanelLeft.SetColumnSpan(this.checkedListBoxCorrelation, 2);
            this.checkedListBoxCorrelation.Dock = DockStyle.Fill;
            this.checkedListBoxCorrelation.Enabled = false;
            this.checkedListBoxCorrelation.Location = new Point(0, 37);
            this.checkedListBoxCorrelation.Margin = new Padding(0);
            this.checkedListBoxCorrelation.Name = "checkedListBoxCorrelation";
            this.checkedListBoxCorrelation.Size = new Size(310, 413);
            this.checkedListBoxCorrelation.TabIndex = 0;
            this.checkedListBoxCorrelation.ItemCheck += new ItemCheckEventHandler(this.checkedListBoxCorrelation_ItemCheck);
            // 
            // kryptonLabelSIV
            // 
            this.tableLayoutPanelLeft.SetColumnSpan(this.kryptonLabelSIV, 2);
            this.kryptonLabelSIV.Dock = DockStyle.Fill;
            this.kryptonLabelSIV.Location = new Point(0, 21);
            this.kryptonLabelSIV.Margin = new Padding(0);
            this.kryptonLabelSIV.Name = "kryptonLabelSIV";
            this.kryptonLabelSIV.Size = new Size(310, 16);
            this.kryptonLabelSIV.StateCommon.ShortText.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.kryptonLabelSIV.TabIndex = 6;
            this.kryptonLabelSIV.Values.Text = "Selected Independent Variables:";
            // 
            // kryptonComboBoxDV
            // 
            this.kryptonComboBoxDV.Dock = DockStyle.Fill;
            this.kryptonComboBoxDV.DropDownStyle = ComboBoxStyle.DropDownList;
            this.kryptonComboBoxDV.DropDownWidth = 163;
            this.kryptonComboBoxDV.Enabled = false;
            this.kryptonComboBoxDV.Location = new Point(124, 0);
            this.kryptonComboBoxDV.Margin = new Padding(0);
            this.kryptonComboBoxDV.Name = "kryptonComboBoxDV";
            this.kryptonComboBoxDV.Size = new Size(186, 21);
            this.kryptonComboBoxDV.TabIndex = 5;
            this.kryptonComboBoxDV.SelectedIndexChanged += new EventHandler(this.kryptonComboBoxDV_SelectedIndexChanged);
            this.kryptonComboBoxDV.SelectionChangeCommitted += new EventHandler(this.kryptonComboBoxDV_SelectionChangeCommitted);
            // 
            // mySplitContainerChartGridAndStatistics
            // 
            this.mySplitContainerChartGridAndStatistics.Cursor = Cursors.Default;
            this.mySplitContainerChartGridAndStatistics.Dock = DockStyle.Fill;
            this.mySplitContainerChartGridAndStatistics.Location = new Point(0, 0);
            this.mySplitContainerChartGridAndStatistics.Name = "mySplitContainerChartGridAndStatistics";
            this.mySplitContainerChartGridAndStatistics.Panel2.Controls.Add(this.kryptonHeaderGroupStatistics);
            this.mySplitContainerChartGridAndStatistics.Size = new Size(515, 472);
            this.mySplitContainerChartGridAndStatistics.SplitterDistance = 361;
            this.mySplitContainerChartGridAndStatistics.TabIndex = 0;
            // 
            // kryptonHeaderGroupStatistics
            // 
            this.kryptonHeaderGroupStatistics.ButtonSpecs.AddRange(new ButtonSpecHeaderGroup[] { this.buttonSpecHeaderGroupRanking });
            this.kryptonHeaderGroupStatistics.Dock = DockStyle.Fill;
            this.kryptonHeaderGroupStatistics.HeaderVisibleSecondary = false;
            this.kryptonHeaderGroupStatistics.Location = new Point(0, 0);
            this.kryptonHeaderGroupStatistics.Name = "kryptonHeaderGroupStatistics";
            this.kryptonHeaderGroupStatistics.Panel.Controls.Add(this.kryptonDataGridViewStatistics);
            this.kryptonHeaderGroupStatistics.Size = new Size(150, 472);
            this.kryptonHeaderGroupStatistics.StateCommon.HeaderPrimary.Content.ShortText.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.kryptonHeaderGroupStatistics.TabIndex = 0;
            this.kryptonHeaderGroupStatistics.ValuesPrimary.Heading = "Statistics";
            this.kryptonHeaderGroupStatistics.ValuesPrimary.Image = null;
            // 
            // buttonSpecHeaderGroupRanking
            // 
            this.buttonSpecHeaderGroupRanking.Type = PaletteButtonSpecStyle.ArrowRight;
            this.buttonSpecHeaderGroupRanking.UniqueName = "ABECCBE4E9974426A28BF8630D065E21";
            // 
            // kryptonDataGridViewStatistics
            // 
            this.kryptonDataGridViewStatistics.AllowUserToAddRows = false;
            this.kryptonDataGridViewStatistics.AllowUserToDeleteRows = false;
            this.kryptonDataGridViewStatistics.AllowUserToResizeRows = false;
            this.kryptonDataGridViewStatistics.ColumnHeadersHeight = 30;
            this.kryptonDataGridViewStatistics.Dock = DockStyle.Fill;
            this.kryptonDataGridViewStatistics.Location = new Point(0, 0);
            this.kryptonDataGridViewStatistics.Name = "kryptonDataGridViewStatistics";
            this.kryptonDataGridViewStatistics.ReadOnly = true;
            this.kryptonDataGridViewStatistics.RowHeadersVisible = false;
            this.kryptonDataGridViewStatistics.Size = new Size(148, 450);
            this.kryptonDataGridViewStatistics.TabIndex = 0;
            this.kryptonDataGridViewStatistics.DataSourceChanged += new EventHandler(this.kryptonDataGridViewStatistics_DataSourceChanged);
            this.kryptonDataGridViewStatistics.CellMouseDown += new DataGridViewCellMouseEventHandler(this.kryptonDataGridViewStatistics_CellMouseDown);
            this.kryptonDataGridViewStatistics.ColumnHeaderMouseClick += new DataGridViewCellMouseEventHandler(this.kryptonDataGridViewStatistics_ColumnHeaderMouseClick);
            this.kryptonDataGridViewStatistics.KeyDown += new KeyEventHandler(this.kryptonDataGridViewStatistics_KeyDown);
            // 
            // DependencyFinderUserControl
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.kryptonPanelCorrelation);
            this.Name = "DependencyFinderUserControl";
            this.Size = new Size(831, 472);
            ((ISupportInitialize)(this.kryptonPanelCorrelation)).EndInit();
            this.kryptonPanelCorrelation.ResumeLayout(false);
            this.mySplitContainerCorrelation.Panel1.ResumeLayout(false);
            this.mySplitContainerCorrelation.Panel2.ResumeLayout(false);
            ((ISupportInitialize)(this.mySplitContainerCorrelation)).EndInit();
            this.mySplitContainerCorrelation.ResumeLayout(false);
            ((ISupportInitialize)(this.kryptonHeaderGroupCorrelationVar.Panel)).EndInit();
            this.kryptonHeaderGroupCorrelationVar.Panel.ResumeLayout(false);
            ((ISupportInitialize)(this.kryptonHeaderGroupCorrelationVar)).EndInit();
            this.kryptonHeaderGroupCorrelationVar.ResumeLayout(false);
            ((ISupportInitialize)(this.kryptonPanel1)).EndInit();
            this.kryptonPanel1.ResumeLayout(false);
            this.tableLayoutPanelLeft.ResumeLayout(false);
            this.tableLayoutPanelLeft.PerformLayout();
            ((ISupportInitialize)(this.kryptonComboBoxDV)).EndInit();
            this.mySplitContainerChartGridAndStatistics.Panel2.ResumeLayout(false);
            ((ISupportInitialize)(this.mySplitContainerChartGridAndStatistics)).EndInit();
            this.mySplitContainerChartGridAndStatistics.ResumeLayout(false);
            ((ISupportInitialize)(this.kryptonHeaderGroupStatistics.Panel)).EndInit();
            this.kryptonHeaderGroupStatistics.Panel.ResumeLayout(false);
            ((ISupportInitialize)(this.kryptonHeaderGroupStatistics)).EndInit();
            this.kryptonHeaderGroupStatistics.ResumeLayout(false);
            ((ISupportInitialize)(this.kryptonDataGridViewStatistics)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
    }
}

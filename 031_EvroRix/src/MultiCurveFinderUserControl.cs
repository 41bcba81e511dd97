/*
 * Hosts a multi-variable curve-fit finder: the user picks one dependent column in a combo box and
 * any number of independent columns in a checked list. The fit is then computed through the
 * workspace's MultiCurveFitEngine, and the results are shown as regression, ANOVA and coefficient
 * grids plus a chart. Workspace events drive most of the flow. UpdateContext fills the combo from
 * the project's numeric columns, snapshots the source table, then re-checks the remembered
 * independent columns. Each check runs checkedListBoxRegressionIndependent_ItemCheck, which
 * records the choice in ColumnCheckedStateInFindersDict and recomputes. The shared MLRA result,
 * the dependent selection and the checked list decide which panels ShowHideControls reveals.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using Krypton.Toolkit;

namespace EvroRix
{
    public class MultiCurveFinderUserControl : EvroRixBaseControl
    {
        #region Private Member Variables

        /// <summary>
        /// Snapshot of the project's numeric columns that every regression runs against. It is
        /// filled by UpdateMemberVariables and set to null by ResetControls, so it is only
        /// populated after a context update with data loaded.
        /// </summary>
        private DataTable
            m_regressionSourceDataTable = new DataTable();

        /// <summary>
        /// Gate read by the ItemCheck handler. When false, a check only records the column state
        /// and skips the row-count test and the regression, which lets a batch of programmatic
        /// checks trigger a single recompute at the end.
        /// </summary>
        private bool
            m_singleIndenpendentVariableCheck = true;

        /// <summary>
        /// Splitter distances saved when a panel is collapsed to its header, so the next toggle can
        /// restore the user's previous layout.
        /// </summary>
        private int
            _widthLRCorrelation,
            _widthMultiCurveChart;

        #endregion

        #region Designer Member Variables

        private IContainer components;
        private KryptonPanel kryptonPanelMultiCuverFinder;
        private MySplitContainer mySplitContainerMultiCurveFinder;
        private KryptonHeaderGroup kryptonHeaderGroupRegression;
        private ButtonSpecHeaderGroup buttonSpecHeaderRegression;
        private KryptonPanel kryptonPanelRegression;
        private KryptonCheckedListBox checkedListBoxRegressionIndependent;
        private KryptonComboBox comboBoxRegressionDependent;
        private KryptonDataGridView kryptonDataGridViewRegressionTable;
        private KryptonDataGridView kryptonDataGridViewCoefficientsTable;
        private KryptonDataGridView kryptonaGridViewAnovaTable;
        private KryptonLabel kryptonLabelSelectedXValues;
        private KryptonLabel kryptonLabelYValue;
        private KryptonLabel kryptonLabelRegressionTable;
        private KryptonLabel kryptonLabelAnovaTable;
        private KryptonLabel kryptonLabelCoefficientsTable;
        private MySplitContainer mySplitContainerMultiCurveChartAndStatistics;
        private KryptonHeaderGroup kryptonHeaderGroupMultiCurveStatistics;
        private ButtonSpecHeaderGroup buttonSpecHeaderGroupMultiCurveStatistics;
        private MultiCurveChartUserControl multiCurveChartInMultiCurveFinder;
        private TableLayoutPanel tableLayoutPanelLeft;
        private TableLayoutPanel tableLayoutPanelRight;

        #endregion

        #region Constructor

        /// <summary>
        /// Builds the layout, hooks the collapse arrow buttons and subscribes to the
        /// application-wide events that keep this finder in step with the workspace, then starts
        /// from the empty default state.
        /// </summary>
        public MultiCurveFinderUserControl()
        {
            InitializeComponent();

            // ButtonSpecs[0] is the arrow button that InitializeComponent adds to each header
            // group, so this index depends on that designer order.
            kryptonHeaderGroupRegression.ButtonSpecs[0].Click += OnGroupRegressionLeftRight;
            kryptonHeaderGroupMultiCurveStatistics.ButtonSpecs[0].Click += OnGroupMultiCurveStatisticsLeftRight;

            ApplicationSpace.Workspace.OnRibbonBarHomeTabOptionsChanged += Workspace_OnRibbonBarHomeTabOptionsChanged;
            ApplicationSpace.Workspace.OnRibbonBarHomeTabFindingGroupOptionsChanged += Workspace_OnRibbonBarHomeTabFindingGroupOptionsChanged;
            ApplicationSpace.Workspace.OnDependencyFinderOptionsChanged += Workspace_OnDependencyFinderOptionsChanged;
            ApplicationSpace.Workspace.OnProjectChanged += Workspace_OnProjectChanged;
            ApplicationSpace.ApplicationOptions.OnDataFormatChanged += ApplicationOptions_OnDataFormatChanged;
            ApplicationSpace.Workspace.OnAddFinding += Workspace_OnAddFinding;
            ApplicationSpace.Workspace.OnPushFindingToControls += Workspace_OnPushFindingToControls;
            ApplicationSpace.Workspace.OnPostAddFindingEquation += Workspace_OnPostAddFindingEquation;
            ApplicationSpace.EvroRixMessageBox.OnMessageBoxButtonClicked += EvroRixMessageBox_OnMessageBoxButtonClicked;
            ApplicationSpace.SaveFindingForm.OnSaveFindingFormButtonClicked += SaveFindingForm_OnSaveFindingFormButtonClicked;

            SetDefaultValues();
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// The getters below hand the inner controls to other parts of the application; the
        /// returned instances are the live controls, so changes made through them show up here
        /// directly.
        /// </summary>
        public KryptonComboBox GetDependentVariableComboBoxControl()
        {
            return comboBoxRegressionDependent;
        }

        public KryptonCheckedListBox GetSIVCheckedListControl()
        {
            return checkedListBoxRegressionIndependent;
        }

        public MultiCurveChartUserControl GetMultiCurveChartUserControl()
        {
            return multiCurveChartInMultiCurveFinder;
        }

        public DataGridView GetRegressionDataGridView()
        {
            return kryptonDataGridViewRegressionTable;
        }

        public DataGridView GetAnovaDataGridView()
        {
            return kryptonaGridViewAnovaTable;
        }

        public DataGridView GetCoefficentsDataGridView()
        {
            return kryptonDataGridViewCoefficientsTable;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Any change to the ribbon home-tab options rebuilds this finder's context.
        /// </summary>
        private void Workspace_OnRibbonBarHomeTabOptionsChanged(object sender, EventArgs e)
        {
            UpdateContext();
        }

        private void Workspace_OnRibbonBarHomeTabFindingGroupOptionsChanged(object sender, EventArgs e)
        {
            multiCurveChartInMultiCurveFinder.RibbonBarHomeTabFindingGroupOptionsChanged();
        }

        /// <summary>
        /// Applies dependency-finder options to this control. It does nothing when the options
        /// carry no independent variables, so an empty list leaves the current selection untouched.
        /// </summary>
        private void Workspace_OnDependencyFinderOptionsChanged(object sender, EventArgs e)
        {
            if (ApplicationSpace.Workspace.DependencyFinderOptions.IndependentVariableList.Count == 0)
            {
                return;
            }

            // Selecting an item that is not in the combo leaves the selection as it was; no
            // exception is raised for an unknown name.
            comboBoxRegressionDependent.SelectedItem = ApplicationSpace.Workspace.DependencyFinderOptions.DependentVariable;

            // Each SetItemChecked call whose state actually changes raises ItemCheck, so clearing
            // here also updates the finder dictionary and can recompute through the ItemCheck
            // handler.
            for (int x = 0; x < checkedListBoxRegressionIndependent.Items.Count; x++)
            {
                checkedListBoxRegressionIndependent.SetItemChecked(x, false);
            }

            // Linear search by display text for each requested column. Names with no matching item
            // are skipped, and if two items share a name only the first is checked.
            foreach(string independentVariable in ApplicationSpace.Workspace.DependencyFinderOptions.IndependentVariableList)
            {
                int x = 0;
                bool found = false;

                foreach(object o in checkedListBoxRegressionIndependent.Items)
                {
                    if (independentVariable == o.ToString())
                    {
                        found = true;
                        break;
                    }

                    x++;
                }

                if(found == true)
                {
                    checkedListBoxRegressionIndependent.SetItemChecked(x, true);
                }
            }

            // With no selected row there is no cell to re-select, so only the chart's
            // independent-value columns are cleared.
            if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedRowId == Guid.Empty)
            {
                multiCurveChartInMultiCurveFinder.ClearIndpendentVariableValueColumns();
                return;
            }

            // simulate a click on the selected cell of the main data grid
            KryptonDataGridView mainDataGridView = ApplicationSpace.MainDataGridUserControl.GetDataGridView();
            // Rows.Find searches by the table's primary key, so the main grid's DataTable must be
            // keyed by the row Guid for this lookup to find the selected row.
            DataTable mainDataTable = (DataTable)mainDataGridView.DataSource;

            DataRow selectedRow = mainDataTable.Rows.Find(ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedRowId);

            int
                rowIndex = mainDataTable.Rows.IndexOf(selectedRow),
                columnIndex = mainDataGridView.Columns[ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName].Index;

            // A single left click at (0, 0) is enough for the main grid's CellMouseDown handler;
            // the cell itself comes from the column and row indexes below.
            MouseEventArgs mouseEventArgs = new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0);
            DataGridViewCellMouseEventArgs cellMouseEventArgs = new DataGridViewCellMouseEventArgs(columnIndex, rowIndex, 0, 0, mouseEventArgs);

            ApplicationSpace.MainDataGridUserControl.dataGridViewDataTabMainGrid_CellMouseDown(mainDataGridView, cellMouseEventArgs);
        }

        /// <summary>
        /// Only a project close resets the finder; opening a project is handled by later context
        /// updates.
        /// </summary>
        private void Workspace_OnProjectChanged(object sender, EventArgs e)
        {
            if (ApplicationSpace.Workspace.Project.IsOpen == false)
            {
                SetDefaultValues();
            }
        }

        /// <summary>
        /// Reformats the three statistics grids to the new decimal count. When a dependent variable
        /// is selected, it also rebuilds the chart's equation text with the new precision.
        /// </summary>
        private void ApplicationOptions_OnDataFormatChanged(object sender, EventArgs e)
        {
            GlobalDefinitions.ApplyDataFormat(kryptonDataGridViewRegressionTable, ApplicationSpace.ApplicationOptions.Decimal);
            GlobalDefinitions.ApplyDataFormat(kryptonaGridViewAnovaTable, ApplicationSpace.ApplicationOptions.Decimal);
            GlobalDefinitions.ApplyDataFormat(kryptonDataGridViewCoefficientsTable, ApplicationSpace.ApplicationOptions.Decimal);

            if (comboBoxRegressionDependent.SelectedItem == null)
            {
                return;
            }

            string dependentVariable = comboBoxRegressionDependent.SelectedItem.ToString();

            var
                independentVariableAllSelectedList = GlobalDefinitions.GetIndependentVariableToCheckList("MultiCurve Finder");

            multiCurveChartInMultiCurveFinder.SetEquationText(ApplicationSpace.Workspace.MultiCurveFitEngine.GetEquationString(dependentVariable, independentVariableAllSelectedList, ApplicationSpace.ApplicationOptions.Decimal));
            multiCurveChartInMultiCurveFinder.DecimalOptionChanged();
        }

        /// <summary>
        /// Reacts only to findings produced by the MultiCurveFit method. It writes the current
        /// dependent/independent selection into the finding's equation and then lets the chart add
        /// its part.
        /// </summary>
        private void Workspace_OnAddFinding(object sender, EventArgs e)
        {
            #region Add Finding

            // check finding type
            FindingContent findingContent = ApplicationSpace.Workspace.FindingContent;

            if (findingContent == null) return;

            if (findingContent.Method != GlobalDefinitions.FindingMethodDict[GlobalDefinitions.FindingMethodEnum.MultiCurveFit]) return;

            string dependentVariable = comboBoxRegressionDependent.SelectedItem.ToString();
            
            // independent variable list
            var independentVariableAllSelectedList = GlobalDefinitions.GetIndependentVariableToCheckList("MultiCurve Finder");

            ApplicationSpace.Workspace.MultiCurveFitEngine.UpdateEquation(findingContent, dependentVariable, independentVariableAllSelectedList);
            
            // finding Graph
            multiCurveChartInMultiCurveFinder.AddFinding();

            #endregion
        }

        /// <summary>
        /// Restores a saved multi-curve finding into the selectors: the finding's
        /// Correlation.XAxisName becomes the dependent variable and its SelectedItemNames become
        /// the checked independents. It returns early if the name is empty or nothing was selected.
        /// </summary>
        private void Workspace_OnPushFindingToControls(object sender, EventArgs e)
        {
            FindingContent findingContent = ApplicationSpace.Workspace.FindingContent;

            if (findingContent == null) return;

            if (findingContent.Method != GlobalDefinitions.FindingMethodDict[GlobalDefinitions.FindingMethodEnum.MultiCurveFit]) return;

            string dependentVariableName = findingContent.Correlation.XAxisName;

            if (dependentVariableName == "") return;

            if (findingContent.Correlation.SelectedItemNames.Count == 0) return;

            #region Dependent & Independent Variable Lists

            comboBoxRegressionDependent.SelectedItem = dependentVariableName;

            for (int x = 0; x < checkedListBoxRegressionIndependent.Items.Count; x++)
            {
                checkedListBoxRegressionIndependent.SetItemChecked(x, false);
            }

            foreach (string columnName in findingContent.Correlation.SelectedItemNames)
            {
                int x = 0;
                bool found = false;

                foreach (object o in checkedListBoxRegressionIndependent.Items)
                {
                    // Both sides are passed through RemoveCarriageReturn so a stored name and a
                    // list item that differ only in carriage returns still match.
                    if (GlobalDefinitions.RemoveCarriageReturn(columnName) == GlobalDefinitions.RemoveCarriageReturn(o.ToString()))
                    {
                        found = true;
                        break;
                    }

                    x++;
                }

                if (found == true)
                {
                    checkedListBoxRegressionIndependent.SetItemChecked(x, true);
                }
            }
            #endregion

            multiCurveChartInMultiCurveFinder.PushFindingToDataGridControls();
        }

        /// <summary>
        /// After a finding equation is added, every independent item is unchecked. Each uncheck
        /// goes through the ItemCheck handler before the chart is told to finish its own post-add
        /// work.
        /// </summary>
        private void Workspace_OnPostAddFindingEquation(object sender, MyEventArgs e)
        {
            for (int x = 0; x < checkedListBoxRegressionIndependent.Items.Count; x++)
            {
                checkedListBoxRegressionIndependent.SetItemChecked(x, false);
            }

            multiCurveChartInMultiCurveFinder.OnPostAddFindingEquation();
        }

        /// <summary>
        /// Message-box answers are forwarded to the chart control, which handles the outcome of
        /// prompts such as the replace confirmation below.
        /// </summary>
        private void EvroRixMessageBox_OnMessageBoxButtonClicked(object sender, EventArgs e)
        {
            multiCurveChartInMultiCurveFinder.MessageBoxButtonClicked(sender, e);
        }

        /// <summary>
        /// Acts only when the save-finding form closed with OK and was opened for this finder.
        /// Create stores the finding at once, whereas Replace first asks the user to confirm.
        /// </summary>
        private void SaveFindingForm_OnSaveFindingFormButtonClicked(object sender, EventArgs e)
        {
            if (ApplicationSpace.SaveFindingForm.DialogResult == DialogResult.OK
                && ApplicationSpace.SaveFindingForm.CurrentControl == GlobalDefinitions.ApplicationControls.MultiCurveFinder)
            {
                if (ApplicationSpace.SaveFindingForm.FindingActionEnum == GlobalDefinitions.FindingActionEnum.Create)
                {
                    // first add the data to the table
                    ApplicationSpace.Workspace.AddFindingContent(
                        ApplicationSpace.SaveFindingForm.Finding,
                        ApplicationSpace.SaveFindingForm.FindingContent);
                }
                else if (ApplicationSpace.SaveFindingForm.FindingActionEnum == GlobalDefinitions.FindingActionEnum.Replace)
                {
                    // The action enum is set before Show so that, when the answer arrives through
                    // EvroRixMessageBox_OnMessageBoxButtonClicked, the chart control can tell this
                    // is a multi-curve replace.
                    ApplicationSpace.EvroRixMessageBox.MessageBoxActionEnum = GlobalDefinitions.MessageBoxActionEnum.ReplaceMultiCurveFinding;
                    ApplicationSpace.EvroRixMessageBox.Show("Are you sure to replace the current finding?", "Replace Finding", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                }
            }
        }

        /// <summary>
        /// Refreshes the finder for the current workspace. Visibility is updated first; the combo
        /// and the source table are rebuilt only when ApplicationSpace.RebuildDVComboBox asks for
        /// it; then the independent list is re-populated and re-checked.
        /// </summary>
        private void UpdateContext()
        {
            ShowHideControls();

            if (ApplicationSpace.RebuildDVComboBox)
            {
                ResetControls();
                UpdateMemberVariables();
                FillComboBoxRegressionControl();
            }

            UpdateCheckedListBoxRegressionControl();
            multiCurveChartInMultiCurveFinder.IndependentVariableDataTable = multiCurveChartInMultiCurveFinder.IndependentVariableDataTable;
        }

        public void SetDefaultValues()
        {
            ResetControls();
        }

        /// <summary>
        /// Returns to the empty state. Clearing the combo and the checked list leaves no selection,
        /// so ShowHideControls (run inside ClearRegressionStatisticsControls) hides the tables and
        /// the chart.
        /// </summary>
        private void ResetControls()
        {
            m_regressionSourceDataTable = null;
            m_singleIndenpendentVariableCheck = true;

            mySplitContainerMultiCurveChartAndStatistics.BackColor = GlobalDefinitions.ControlDefaultBackColor;

            comboBoxRegressionDependent.Items.Clear();
            checkedListBoxRegressionIndependent.Items.Clear();
            ClearRegressionStatisticsControls();

            multiCurveChartInMultiCurveFinder.SetDefaultValues();
        }

        /// <summary>
        /// Builds m_regressionSourceDataTable from the workspace data table. If there is no data
        /// table, it returns and leaves the previous value, which is null after a reset.
        /// </summary>
        private void UpdateMemberVariables()
        {
            if (ApplicationSpace.Workspace.DataGridDataTable == null)
            {
                return;
            }

            #region Regression Data Table

            // When zeros are to be ignored, rows with empty or zero values are dropped by the
            // workspace helper. Otherwise ToTable(false, columns) copies every row of the default
            // view, keeping only the listed numeric columns without removing duplicates.
            if (ApplicationSpace.ApplicationOptions.IgnoreAllowedZeroOnFindingData)
            {
                m_regressionSourceDataTable = ApplicationSpace.Workspace.RemoveEmptyOrZeroValues(
                    ApplicationSpace.Workspace.DataGridDataTable,
                    ApplicationSpace.Workspace.Project.CompletedNotAllSameNumericColumnList.ToArray());
            }
            else
            {
                m_regressionSourceDataTable =
                   ApplicationSpace.Workspace.DataGridDataTable.DefaultView.ToTable(
                       false,
                       ApplicationSpace.Workspace.Project.CompletedNotAllSameNumericColumnList.ToArray());
            }

            #endregion
        }

        #region Left Right Split Container Regression
        /// <summary>
        /// Toggles the left Regression panel between its normal width and a collapsed strip showing
        /// only its header. The collapsed header is turned to the right side, and the arrow moves
        /// to the near edge.
        /// </summary>
        private void OnGroupRegressionLeftRight(object sender, EventArgs e)
        {
            mySplitContainerMultiCurveFinder.SuspendLayout();

            // FixedPanel.None means the panel is currently expanded, so this branch collapses it.
            if (mySplitContainerMultiCurveFinder.FixedPanel == FixedPanel.None)
            {
                // fixing it with panel 1
                mySplitContainerMultiCurveFinder.FixedPanel = FixedPanel.Panel1;
                mySplitContainerMultiCurveFinder.IsSplitterFixed = true;

                // record the distance before
                _widthLRCorrelation = mySplitContainerMultiCurveFinder.SplitterDistance;

                int
                    width = kryptonHeaderGroupRegression.Width,
                    minWidth = kryptonHeaderGroupRegression.PreferredSize.Height;

                // set the minimum size of panel 1
                mySplitContainerMultiCurveFinder.Panel1MinSize = minWidth;
                // Setting SplitterDistance to the minimum width makes Panel1 exactly that narrow.
                mySplitContainerMultiCurveFinder.SplitterDistance = minWidth;

                kryptonHeaderGroupRegression.HeaderPositionPrimary = Krypton.Toolkit.VisualOrientation.Right;
                kryptonHeaderGroupRegression.ButtonSpecs[0].Edge = Krypton.Toolkit.PaletteRelativeEdgeAlign.Near;
            }
            else
            {
                // Expanding puts back the 100-pixel minimum and restores the distance saved at
                // collapse time.
                mySplitContainerMultiCurveFinder.FixedPanel = FixedPanel.None;
                mySplitContainerMultiCurveFinder.IsSplitterFixed = false;
                mySplitContainerMultiCurveFinder.Panel1MinSize = 100;
                mySplitContainerMultiCurveFinder.SplitterDistance = _widthLRCorrelation;

                kryptonHeaderGroupRegression.HeaderPositionPrimary = Krypton.Toolkit.VisualOrientation.Top;
                kryptonHeaderGroupRegression.ButtonSpecs[0].Edge = Krypton.Toolkit.PaletteRelativeEdgeAlign.Far;
            }

            mySplitContainerMultiCurveFinder.ResumeLayout();
        }
        #endregion

        #region Left Right Split Container MultiCurveChartAndStatistics

        /// <summary>
        /// Same collapse toggle for the right Statistics panel, but Panel2 is the fixed side, so
        /// the splitter moves right instead of left.
        /// </summary>
        private void OnGroupMultiCurveStatisticsLeftRight(object sender, EventArgs e)
        {
            mySplitContainerMultiCurveChartAndStatistics.SuspendLayout();

            if (mySplitContainerMultiCurveChartAndStatistics.FixedPanel == FixedPanel.None)
            {
                // fixing it with panel 2
                mySplitContainerMultiCurveChartAndStatistics.FixedPanel = FixedPanel.Panel2;
                mySplitContainerMultiCurveChartAndStatistics.IsSplitterFixed = true;

                // record the distance before
                _widthMultiCurveChart = mySplitContainerMultiCurveChartAndStatistics.SplitterDistance;

                int
                    width = kryptonHeaderGroupMultiCurveStatistics.Width,
                    minWIdth = kryptonHeaderGroupMultiCurveStatistics.PreferredSize.Height;

                // set the minimum size of panel 2
                mySplitContainerMultiCurveChartAndStatistics.Panel2MinSize = minWIdth;

                // Moving the splitter right by (panel width − minimum) leaves Panel2 at its
                // minimum. With the designer sizes, 312 + 255 − 30 = 537 for a 30-pixel header.
                int
                    splitDistance = mySplitContainerMultiCurveChartAndStatistics.SplitterDistance + width - minWIdth;

                mySplitContainerMultiCurveChartAndStatistics.SplitterDistance = splitDistance;

                kryptonHeaderGroupMultiCurveStatistics.HeaderPositionPrimary = Krypton.Toolkit.VisualOrientation.Right;
                kryptonHeaderGroupMultiCurveStatistics.ButtonSpecs[0].Edge = Krypton.Toolkit.PaletteRelativeEdgeAlign.Near;
            }
            else
            {
                mySplitContainerMultiCurveChartAndStatistics.FixedPanel = FixedPanel.None;
                mySplitContainerMultiCurveChartAndStatistics.IsSplitterFixed = false;
                mySplitContainerMultiCurveChartAndStatistics.Panel2MinSize = 100;
                mySplitContainerMultiCurveChartAndStatistics.SplitterDistance = _widthMultiCurveChart;


                kryptonHeaderGroupMultiCurveStatistics.HeaderPositionPrimary = Krypton.Toolkit.VisualOrientation.Top;
                kryptonHeaderGroupMultiCurveStatistics.ButtonSpecs[0].Edge = Krypton.Toolkit.PaletteRelativeEdgeAlign.Far;
            }

            mySplitContainerMultiCurveChartAndStatistics.ResumeLayout();
        }

        #endregion

        /// <summary>
        /// SelectionChangeCommitted fires only for a user's choice in the combo, not for
        /// programmatic selection, so only a manual change of dependent variable clears the
        /// selected main-grid row.
        /// </summary>
        private void comboBoxRegressionDependent_SelectionChangeCommitted(object sender, EventArgs e)
        {
            ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedRowId = Guid.Empty;
        }

        /// <summary>
        /// Copies the new dependent column into the ribbon options. The property is assigned only
        /// when the name differs, so re-selecting the same column does not reassign it.
        /// </summary>
        private void comboBoxRegressionDependent_SelectedIndexChanged(object sender, EventArgs e)
        {
            string selectedDependentName = comboBoxRegressionDependent.SelectedItem.ToString();

            if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName != selectedDependentName)
            {
                ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName = selectedDependentName;
                ApplicationSpace.Workspace.RibbonBarHomeTabOptions = ApplicationSpace.Workspace.RibbonBarHomeTabOptions;
            }
        }

        /// <summary>
        /// Checked Independent Variables
        /// </summary>
        public void checkedListBoxRegressionIndependent_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            // ItemCheck fires before the list box applies e.NewValue. That is why the dictionary
            // is updated from e.NewValue here rather than read back from the control.
            string columnName = checkedListBoxRegressionIndependent.Items[e.Index].ToString();

            try
            {
                Cursor.Current = Cursors.WaitCursor;

                if (e.NewValue == CheckState.Checked)
                {
                    ApplicationSpace.Workspace.ColumnCheckedStateInFindersDict[columnName].CheckedInMultiCurveFinder = true;
                }
                else if (e.NewValue == CheckState.Unchecked)
                {
                    ApplicationSpace.Workspace.ColumnCheckedStateInFindersDict[columnName].CheckedInMultiCurveFinder = false;
                }

                // During batch re-checking in UpdateCheckedListBoxRegressionControl the gate is
                // false, so only the dictionary state is recorded.
                if (m_singleIndenpendentVariableCheck == false)
                {
                    return;
                }

                var
                        independentVariableAllSelectedList = GlobalDefinitions.GetIndependentVariableToCheckList("MultiCurve Finder");

                // A fit needs at least two more rows than independent variables. For example, 5
                // rows with 4 checked variables gives 1 < 2, so the check is refused.
                if (m_regressionSourceDataTable.Rows.Count - independentVariableAllSelectedList.Count < 2)
                {
                    // The warning is shown only for broadcast messages and not while a project is
                    // being opened, but the rejection below happens in every case.
                    if (ApplicationSpace.Workspace.Project.MessageEnum == GlobalDefinitions.MessageEnum.BroadCastMessage
                        && ApplicationSpace.Workspace.Project.ProjectActionEnum != GlobalDefinitions.ProjectActionEnum.Open)
                    {
                        string message = "The number of rows needs to be 2 greater than the number of independent variables being used for analysis.";

                        ApplicationSpace.EvroRixMessageBox.Show(message);
                    }

                    ApplicationSpace.Workspace.MultiCurveFitEngine.MLRA = null;
                    multiCurveChartInMultiCurveFinder.ClearControls();
                    ApplicationSpace.Workspace.ColumnCheckedStateInFindersDict[columnName].CheckedInMultiCurveFinder = false;
                    // Changing e.NewValue inside ItemCheck cancels the check, so the item stays
                    // unchecked in the list, matching the dictionary entry reset just above.
                    e.NewValue = CheckState.Unchecked;
                    ShowHideControls();
                    return;
                }

                UpdateRegressionStatisticsControls();
            }
            catch (Exception exc)
            {
                ApplicationSpace.EvroRixMessageBox.Show(exc.Message);
                ApplicationSpace.Workspace.MultiCurveFitEngine.MLRA = null;
                multiCurveChartInMultiCurveFinder.ClearControls();
                ApplicationSpace.Workspace.ColumnCheckedStateInFindersDict[columnName].CheckedInMultiCurveFinder = false;
                ShowHideControls();
            }
        }

        /// <summary>
        /// Sets every independent item to the same state; each change raises ItemCheck and goes
        /// through its checks.
        /// </summary>
        private void ToggleListItems(bool flag)
        {
            int
                    n = (int)(checkedListBoxRegressionIndependent.Items.Count);

            for (int i = 0; i < n; ++i)
            {
                checkedListBoxRegressionIndependent.SetItemChecked(i, flag);
            }
        }

        /// <summary>
        /// Recomputes everything for the current selection. The grids are cleared first, so a
        /// missing dependent or an empty independent list leaves them empty and hidden.
        /// </summary>
        private void UpdateRegressionStatisticsControls()
        {
            // clear regression statistics
            ClearRegressionStatisticsControls();

            var
                   independentVariableAllSelectedList = GlobalDefinitions.GetIndependentVariableToCheckList("MultiCurve Finder");

            if (comboBoxRegressionDependent.SelectedItem == null || independentVariableAllSelectedList.Count == 0)
            {
                return;
            }

            // populate regression statistics

            // get dependent (Y) variable
            string dependentColumnName = comboBoxRegressionDependent.SelectedItem.ToString();

            // Computes the fit and fills the three statistics grids; this also sets
            // MultiCurveFitEngine.MLRA, which the equation and chart below depend on.
            CYVIZORegression(m_regressionSourceDataTable, dependentColumnName, independentVariableAllSelectedList);

            // build the Chart
            var
              independentVariableAllCheckedList =
                                GlobalDefinitions.GetIndependentVariableToCheckList("MultiCurve Finder");

            // Built after CYVIZORegression so the equation uses the MLRA just calculated.
            string equationString = ApplicationSpace.Workspace.MultiCurveFitEngine.GetEquationString(dependentColumnName, independentVariableAllCheckedList, ApplicationSpace.ApplicationOptions.Decimal);

            multiCurveChartInMultiCurveFinder.MakeChart(equationString, dependentColumnName, independentVariableAllSelectedList, ApplicationSpace.Workspace.MultiCurveFitEngine.MLRA);
        }

        /// <summary>
        /// Runs the engine's Calculate on the given table and columns and then binds three grids
        /// from its MLRA result. The regression table is a two-column Statistics/Value table built
        /// here, while the ANOVA and coefficient tables come from the statistics library.
        /// </summary>
        private void CYVIZORegression(DataTable table, string dependentColumnName, System.Collections.Generic.List<string> checkedIndependentColumnNameList)
        {
            ApplicationSpace.Workspace.MultiCurveFitEngine.Calculate(table, dependentColumnName, checkedIndependentColumnNameList, true);

            #region Regression Data Table

            DataTable RegressionDataTable = new DataTable();

            System.Data.DataColumn RegColumn1 = new System.Data.DataColumn();
            RegColumn1.DataType = typeof(String);
            RegColumn1.ColumnName = "Statistics";
            RegressionDataTable.Columns.Add(RegColumn1);

            System.Data.DataColumn RegColumn2 = new System.Data.DataColumn();
            RegColumn2.DataType = typeof(Double);
            RegColumn2.ColumnName = "Value";
            RegressionDataTable.Columns.Add(RegColumn2);

            // Multiple R is the square root of R squared; for example, R² = 0.81 gives 0.9.
            RegressionDataTable.Rows.Add(new object[] { "Multiple R", Math.Pow(ApplicationSpace.Workspace.MultiCurveFitEngine.MLRA.RSquared, .5) });

            RegressionDataTable.Rows.Add(new object[] { "R Square", ApplicationSpace.Workspace.MultiCurveFitEngine.MLRA.RSquared });

            RegressionDataTable.Rows.Add(new object[] { "Adjusted R Square", ApplicationSpace.Workspace.MultiCurveFitEngine.MLRA.RSquareAdjusted });

            RegressionDataTable.Rows.Add(new object[] { "Standard Error", ApplicationSpace.Workspace.MultiCurveFitEngine.MLRA.StandardError });

            // Observations is stored in the Double Value column alongside the other statistics.
            RegressionDataTable.Rows.Add(new object[] { "Observations", ApplicationSpace.Workspace.MultiCurveFitEngine.MLRA.NumberOfSamples });

            kryptonDataGridViewRegressionTable.DataSource = RegressionDataTable;
            kryptonDataGridViewRegressionTable.ClearSelection();
            #endregion

            #region Anova Data Table

            kryptonaGridViewAnovaTable.DataSource = TPDotNetDll.Statistics.Testing.CYVIZOAnovaSourceCollection.GetAnovaTable(ApplicationSpace.Workspace.MultiCurveFitEngine.MLRA);
            kryptonaGridViewAnovaTable.ClearSelection();
            #endregion

            #region Coefficients Data Table
            // The independent names are passed in checked order so each coefficient row is
            // labelled with its own column.
            kryptonDataGridViewCoefficientsTable.DataSource = TPDotNetDll.Statistics.Analysis.CYVIZOMultipleLinearRegressionAnalysis.GetCoeffientDataTable(ApplicationSpace.Workspace.MultiCurveFitEngine.MLRA, checkedIndependentColumnNameList.ToArray());
            kryptonDataGridViewCoefficientsTable.ClearSelection();
            #endregion

            // Run last, because visibility depends on MLRA, which Calculate has just set.
            ShowHideControls();
        }

        /// <summary>
        /// Appends the project's numeric columns to the combo without clearing it; UpdateContext
        /// calls ResetControls first, which empties it.
        /// </summary>
        private void FillComboBoxRegressionControl()
        {
            var
                s = ApplicationSpace.Workspace.Project.CompletedNotAllSameNumericColumnList;

            foreach (string columnName in s)
            {
                comboBoxRegressionDependent.Items.Add(columnName);
            }
        }

        /// <summary>
        /// Rebuilds the independent list only when a dependent column is chosen in the ribbon
        /// options. Every candidate column is added, and those recorded as selected for this finder
        /// are re-checked.
        /// </summary>
        private void UpdateCheckedListBoxRegressionControl()
        {
            if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName != "")
            {

                checkedListBoxRegressionIndependent.Items.Clear();
                comboBoxRegressionDependent.SelectedItem = ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName;

                var
                    independentVariableAllSelectedList =
                                    GlobalDefinitions.GetIndependentVariableToCheckList("MultiCurve Finder");

                System.Collections.Generic.List<int>

                    indexOfCheckedListInToCheckList = new System.Collections.Generic.List<int>();

                foreach (string columnName in ApplicationSpace.Workspace.Project.IndependentVariableToCheckList)
                {
                    int
                        index = checkedListBoxRegressionIndependent.Items.Add(columnName);

                    if (independentVariableAllSelectedList.Contains(columnName))
                    {
                        indexOfCheckedListInToCheckList.Add(index);
                    }
                }

                // The gate stays false for all but the last re-check, so one regression runs with
                // the full set. For example, with three columns to check, items 0 and 1 only
                // record state and item 2 computes. For broadcast messages it is opened on the
                // first item and each later check computes too.
                m_singleIndenpendentVariableCheck = false;
                for (int i = 0; i < indexOfCheckedListInToCheckList.Count; i++)
                {
                    if (i == indexOfCheckedListInToCheckList.Count - 1
                        || ApplicationSpace.Workspace.Project.MessageEnum == GlobalDefinitions.MessageEnum.BroadCastMessage)
                    {
                        // prevent regression message appearing more than once
                        m_singleIndenpendentVariableCheck = true;
                    }

                    checkedListBoxRegressionIndependent.SetItemChecked(indexOfCheckedListInToCheckList[i], true);
                }
                // Reopened here because the gate is only set to true inside the loop when at least
                // one item was re-checked.
                m_singleIndenpendentVariableCheck = true;
            }
        }

        /// <summary>
        /// Unbinding the sources raises DataSourceChanged on each grid before visibility is
        /// refreshed.
        /// </summary>
        private void ClearRegressionStatisticsControls()
        {
            kryptonDataGridViewRegressionTable.DataSource = null;
            kryptonDataGridViewCoefficientsTable.DataSource = null;
            kryptonaGridViewAnovaTable.DataSource = null;
            ShowHideControls();
        }

        /// <summary>
        /// The result tables and the chart are shown only when a dependent variable is selected, at
        /// least one independent is checked and an MLRA result exists. Separately, the selectors
        /// are enabled only for the All or NonText grid options and a licensed application.
        /// </summary>
        private void ShowHideControls()
        {
            if (comboBoxRegressionDependent.SelectedIndex == -1
                || GlobalDefinitions.GetIndependentVariableToCheckList("MultiCurve Finder").Count == 0
                || ApplicationSpace.Workspace.MultiCurveFitEngine.MLRA == null)
            {
                kryptonLabelRegressionTable.Visible = false;
                kryptonDataGridViewRegressionTable.Visible = false;
                kryptonLabelAnovaTable.Visible = false;
                kryptonaGridViewAnovaTable.Visible = false;
                kryptonLabelCoefficientsTable.Visible = false;
                kryptonDataGridViewCoefficientsTable.Visible = false;

                multiCurveChartInMultiCurveFinder.Visible = false;

                mySplitContainerMultiCurveFinder.Panel2.AutoScroll = false;
            }
            else
            {
                kryptonLabelRegressionTable.Visible = true;
                kryptonDataGridViewRegressionTable.Visible = true;
                kryptonLabelAnovaTable.Visible = true;
                kryptonaGridViewAnovaTable.Visible = true;
                kryptonLabelCoefficientsTable.Visible = true;
                kryptonDataGridViewCoefficientsTable.Visible = true;

                multiCurveChartInMultiCurveFinder.Visible = true;

                mySplitContainerMultiCurveFinder.Panel2.AutoScroll = true;
            }

            if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.DataGridViewOption == GlobalDefinitions.DataGridViewOption.All
                || ApplicationSpace.Workspace.RibbonBarHomeTabOptions.DataGridViewOption == GlobalDefinitions.DataGridViewOption.NonText)
            {
                if (ApplicationSpace.IsLicensed == true)
                {
                    comboBoxRegressionDependent.Enabled = true;

                    checkedListBoxRegressionIndependent.Enabled = true;
                    checkedListBoxRegressionIndependent.Visible = true;
                }
                else
                {
                    comboBoxRegressionDependent.Enabled = false;

                    checkedListBoxRegressionIndependent.Enabled = false;
                    checkedListBoxRegressionIndependent.Visible = false;
                }
            }
            else
            {
                comboBoxRegressionDependent.Enabled = false;

                checkedListBoxRegressionIndependent.Enabled = false;
                checkedListBoxRegressionIndependent.Visible = false;
            }
        }

        /// <summary>
        /// Right-click rebuilds the shared application menu strip with the two copy commands for
        /// this grid. It shows the strip at the cursor, converted to grid coordinates, except for
        /// one owner type where nothing is shown. Other buttons mark this grid as the last
        /// highlighted one and restyle it.
        /// </summary>
        public void kryptonDataGridViewRegressionTable_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                // The menu strip is shared across the application, so its old items are removed
                // before this grid's commands are added.
                ApplicationSpace.EvroRixMenuStrip.Items.Clear();

                var
                    copyContextMenu = new ToolStripMenuItem("Copy");
                copyContextMenu.Click += new EventHandler(mnuRegressionTableCopy_Click);
                ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { copyContextMenu });

                var
                    copyWithHeaderContextMenu = new ToolStripMenuItem("Copy With Header");
                copyWithHeaderContextMenu.Click += new EventHandler(mnuRegressionTableCopyWithHeader_Click);
                ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { copyWithHeaderContextMenu });

                if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.PowerBI)
                {
                }
                else
                {
                    System.Drawing.Point p = kryptonDataGridViewRegressionTable.PointToClient(Cursor.Position);
                    ApplicationSpace.EvroRixMenuStrip.Show(kryptonDataGridViewRegressionTable, p);
                }
            }
            else
            {
                GlobalDefinitions.SetLastHighlightedDGV("MultiCurve Finder", kryptonDataGridViewRegressionTable);

                GlobalDefinitions.SetDataGridViewControlGridStylesInSingleControl(this, kryptonDataGridViewRegressionTable);
            }
        }

        private void mnuRegressionTableCopy_Click(object sender, EventArgs e)
        {
            GlobalDefinitions.CopyDataGridViewToClipboard(kryptonDataGridViewRegressionTable, DataGridViewClipboardCopyMode.EnableWithoutHeaderText);
        }

        private void mnuRegressionTableCopyWithHeader_Click(object sender, EventArgs e)
        {
            GlobalDefinitions.CopyDataGridViewToClipboard(kryptonDataGridViewRegressionTable, DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText);
        }

        /// <summary>
        /// ANOVA-grid counterpart of the right-click menu and highlight handling above.
        /// </summary>
        public void kryptonaGridViewAnovaTable_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                ApplicationSpace.EvroRixMenuStrip.Items.Clear();

                var
                    copyContextMenu = new ToolStripMenuItem("Copy");
                copyContextMenu.Click += new EventHandler(mnuAnovaTableCopy_Click);
                ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { copyContextMenu });

                var
                   copyWithHeaderContextMenu = new ToolStripMenuItem("Copy With Header");
                copyWithHeaderContextMenu.Click += new EventHandler(mnuAnovaTableCopyWithHeader_Click);
                ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { copyWithHeaderContextMenu });

                if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.PowerBI)
                {
                }
                else
                {
                    System.Drawing.Point
                        p = kryptonaGridViewAnovaTable.PointToClient(Cursor.Position);

                    ApplicationSpace.EvroRixMenuStrip.Show(kryptonaGridViewAnovaTable, p);
                }
            }
            else
            {
                GlobalDefinitions.SetLastHighlightedDGV("MultiCurve Finder", kryptonaGridViewAnovaTable);

                GlobalDefinitions.SetDataGridViewControlGridStylesInSingleControl(this, kryptonaGridViewAnovaTable);
            }
        }

        private void mnuAnovaTableCopy_Click(object sender, EventArgs e)
        {
            GlobalDefinitions.CopyDataGridViewToClipboard(kryptonaGridViewAnovaTable, DataGridViewClipboardCopyMode.EnableWithoutHeaderText);
        }

        private void mnuAnovaTableCopyWithHeader_Click(object sender, EventArgs e)
        {
            GlobalDefinitions.CopyDataGridViewToClipboard(kryptonaGridViewAnovaTable, DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText);
        }

        /// <summary>
        /// Coefficients-grid counterpart of the right-click menu and highlight handling above.
        /// </summary>
        public void kryptonDataGridViewCoefficientsTable_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                ApplicationSpace.EvroRixMenuStrip.Items.Clear();

                var
                    copyContextMenu = new ToolStripMenuItem("Copy");
                copyContextMenu.Click += new EventHandler(mnuCoefficientsTableCopy_Click);
                ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { copyContextMenu });

                var
                copyWithHeaderContextMenu = new ToolStripMenuItem("Copy With Header");
                copyWithHeaderContextMenu.Click += new EventHandler(mnuCoefficientsTableCopyWithHeader_Click);
                ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { copyWithHeaderContextMenu });

                if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.PowerBI)
                {
                }
                else
                {
                    System.Drawing.Point
                        p = kryptonDataGridViewCoefficientsTable.PointToClient(Cursor.Position);

                    ApplicationSpace.EvroRixMenuStrip.Show(kryptonDataGridViewCoefficientsTable, p);
                }

            }
            else
            {
                GlobalDefinitions.SetLastHighlightedDGV("MultiCurve Finder", kryptonDataGridViewCoefficientsTable);

                GlobalDefinitions.SetDataGridViewControlGridStylesInSingleControl(this, kryptonDataGridViewCoefficientsTable);
            }
        }

        private void mnuCoefficientsTableCopy_Click(object sender, EventArgs e)
        {
            GlobalDefinitions.CopyDataGridViewToClipboard(kryptonDataGridViewCoefficientsTable, DataGridViewClipboardCopyMode.EnableWithoutHeaderText);
        }

        private void mnuCoefficientsTableCopyWithHeader_Click(object sender, EventArgs e)
        {
            GlobalDefinitions.CopyDataGridViewToClipboard(kryptonDataGridViewCoefficientsTable, DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText);
        }

        private void kryptonDataGridViewRegressionTable_KeyDown(object sender, KeyEventArgs e)
        {
            GlobalDefinitions.CtrlCPressed((KryptonDataGridView)sender);
        }

        private void kryptonaGridViewAnovaTable_KeyDown(object sender, KeyEventArgs e)
        {
            GlobalDefinitions.CtrlCPressed((KryptonDataGridView)sender);
        }

        private void kryptonDataGridViewCoefficientsTable_KeyDown(object sender, KeyEventArgs e)
        {
            GlobalDefinitions.CtrlCPressed((KryptonDataGridView)sender);
        }

        /// <summary>
        /// Each newly bound table is reformatted to the current decimal setting, including the
        /// tables bound by CYVIZORegression.
        /// </summary>
        private void kryptonDataGridViewRegressionTable_DataSourceChanged(object sender, EventArgs e)
        {
            GlobalDefinitions.ApplyDataFormat(kryptonDataGridViewRegressionTable, ApplicationSpace.ApplicationOptions.Decimal);
        }

        private void kryptonaGridViewAnovaTable_DataSourceChanged(object sender, EventArgs e)
        {
            GlobalDefinitions.ApplyDataFormat(kryptonaGridViewAnovaTable, ApplicationSpace.ApplicationOptions.Decimal);
        }

        private void kryptonDataGridViewCoefficientsTable_DataSourceChanged(object sender, EventArgs e)
        {
            GlobalDefinitions.ApplyDataFormat(kryptonDataGridViewCoefficientsTable, ApplicationSpace.ApplicationOptions.Decimal);
        }

        /// <summary>
        /// The decimal format is reapplied after a header click on each grid.
        /// </summary>
        private void kryptonDataGridViewRegressionTable_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            GlobalDefinitions.ApplyDataFormat(kryptonDataGridViewRegressionTable, ApplicationSpace.ApplicationOptions.Decimal);
        }

        private void kryptonaGridViewAnovaTable_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            GlobalDefinitions.ApplyDataFormat(kryptonaGridViewAnovaTable, ApplicationSpace.ApplicationOptions.Decimal);
        }

        private void kryptonDataGridViewCoefficientsTable_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            GlobalDefinitions.ApplyDataFormat(kryptonDataGridViewCoefficientsTable, ApplicationSpace.ApplicationOptions.Decimal);
        }

        #endregion

        #region Dispose Code

        /// <summary>
        /// Disposes designer components only on explicit disposal, then lets the base control
        /// release the rest.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null) components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Component Designer generated code

        /// <summary>
        /// Lays out the left Regression panel (dependent combo over the independent checked list)
        /// and the right split of chart and Statistics tables, and wires the grid and selector
        /// events. Both selectors start disabled and the chart starts hidden, so nothing is usable
        /// until ShowHideControls enables it.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(MultiCurveFinderUserControl));
            this.kryptonPanelMultiCuverFinder = new KryptonPanel();
            this.mySplitContainerMultiCurveFinder = new MySplitContainer();
            this.kryptonHeaderGroupRegression = new KryptonHeaderGroup();
            this.buttonSpecHeaderRegression = new ButtonSpecHeaderGroup();
            this.kryptonPanelRegression = new KryptonPanel();
            this.tableLayoutPanelLeft = new TableLayoutPanel();
            this.kryptonLabelYValue = new KryptonLabel();
            this.checkedListBoxRegressionIndependent = new KryptonCheckedListBox();
            this.kryptonLabelSelectedXValues = new KryptonLabel();
            this.comboBoxRegressionDependent = new KryptonComboBox();
            this.mySplitContainerMultiCurveChartAndStatistics = new MySplitContainer();
            this.multiCurveChartInMultiCurveFinder = new MultiCurveChartUserControl();
            this.kryptonHeaderGroupMultiCurveStatistics = new KryptonHeaderGroup();
            this.buttonSpecHeaderGroupMultiCurveStatistics = new ButtonSpecHeaderGroup();
            this.tableLayoutPanelRight = new TableLayoutPanel();
            this.kryptonLabelRegressionTable = new KryptonLabel();
            this.kryptonDataGridViewRegressionTable = new KryptonDataGridView();
            this.kryptonLabelCoefficientsTable = new KryptonLabel();
            this.kryptonLabelAnovaTable = new KryptonLabel();
            this.kryptonaGridViewAnovaTable = new KryptonDataGridView();
            this.kryptonDataGridViewCoefficientsTable = new KryptonDataGridView();
            ((ISupportInitialize)(this.kryptonPanelMultiCuverFinder)).BeginInit();
            this.kryptonPanelMultiCuverFinder.SuspendLayout();
            ((ISupportInitialize)(this.mySplitContainerMultiCurveFinder)).BeginInit();
            this.mySplitContainerMultiCurveFinder.Panel1.SuspendLayout();
            this.mySplitContainerMultiCurveFinder.Panel2.SuspendLayout();
            this.mySplitContainerMultiCurveFinder.SuspendLayout();
            ((ISupportInitialize)(this.kryptonHeaderGroupRegression)).BeginInit();
            ((ISupportInitialize)(this.kryptonHeaderGroupRegression.Panel)).BeginInit();
            this.kryptonHeaderGroupRegression.Panel.SuspendLayout();
            this.kryptonHeaderGroupRegression.SuspendLayout();
            ((ISupportInitialize)(this.kryptonPanelRegression)).BeginInit();
            this.kryptonPanelRegression.SuspendLayout();
            this.tableLayoutPanelLeft.SuspendLayout();
            ((ISupportInitialize)(this.comboBoxRegressionDependent)).BeginInit();
            ((ISupportInitialize)(this.mySplitContainerMultiCurveChartAndStatistics)).BeginInit();
            this.mySplitContainerMultiCurveChartAndStatistics.Panel1.SuspendLayout();
            this.mySplitContainerMultiCurveChartAndStatistics.Panel2.SuspendLayout();
            this.mySplitContainerMultiCurveChartAndStatistics.SuspendLayout();
            ((ISupportInitialize)(this.kryptonHeaderGroupMultiCurveStatistics)).BeginInit();
            ((ISupportInitialize)(this.kryptonHeaderGroupMultiCurveStatistics.Panel)).BeginInit();
            this.kryptonHeaderGroupMultiCurveStatistics.Panel.SuspendLayout();
            this.kryptonHeaderGroupMultiCurveStatistics.SuspendLayout();
            this.tableLayoutPanelRight.SuspendLayout();
            ((ISupportInitialize)(this.kryptonDataGridViewRegressionTable)).BeginInit();
            ((ISupportInitialize)(this.kryptonaGridViewAnovaTable)).BeginInit();
            ((ISupportInitialize)(this.kryptonDataGridViewCoefficientsTable)).BeginInit();
            this.SuspendLayout();
            // 
            // kryptonPanelMultiCuverFinder
            // 
            this.kryptonPanelMultiCuverFinder.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.kryptonPanelMultiCuverFinder.Controls.Add(this.mySplitContainerMultiCurveFinder);
            this.kryptonPanelMultiCuverFinder.Location = new System.Drawing.Point(0, 0);
            this.kryptonPanelMultiCuverFinder.Name = "kryptonPanelMultiCuverFinder";
            this.kryptonPanelMultiCuverFinder.Size = new System.Drawing.Size(834, 557);
            this.kryptonPanelMultiCuverFinder.TabIndex = 0;
            // 
            // mySplitContainerMultiCurveFinder
            // 
            this.mySplitContainerMultiCurveFinder.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.mySplitContainerMultiCurveFinder.Cursor = Cursors.Default;
            this.mySplitContainerMultiCurveFinder.Location = new System.Drawing.Point(0, 0);
            this.mySplitContainerMultiCurveFinder.Name = "mySplitContainerMultiCurveFinder";
            this.mySplitContainerMultiCurveFinder.Panel1.Controls.Add(this.kryptonHeaderGroupRegression);
            this.mySplitContainerMultiCurveFinder.Panel2.AutoScroll = true;
            this.mySplitContainerMultiCurveFinder.Panel2.AutoScrollMargin = new System.Drawing.Size(3, 3);
            this.mySplitContainerMultiCurveFinder.Panel2.Controls.Add(this.mySplitContainerMultiCurveChartAndStatistics);
            this.mySplitContainerMultiCurveFinder.Size = new System.Drawing.Size(834, 557);
            this.mySplitContainerMultiCurveFinder.SplitterDistance = 259;
            this.mySplitContainerMultiCurveFinder.TabIndex = 0;
            // 
            // kryptonHeaderGroupRegression
            // 
            this.kryptonHeaderGroupRegression.ButtonSpecs.AddRange(new ButtonSpecHeaderGroup[] { this.buttonSpecHeaderRegression });
            this.kryptonHeaderGroupRegression.Dock = DockStyle.Fill;
            this.kryptonHeaderGroupRegression.HeaderVisibleSecondary = false;
            this.kryptonHeaderGroupRegression.Location = new System.Drawing.Point(0, 0);
            this.kryptonHeaderGroupRegression.Name = "kryptonHeaderGroupRegression";
            this.kryptonHeaderGroupRegression.Panel.Controls.Add(this.kryptonPanelRegression);
            this.kryptonHeaderGroupRegression.Size = new System.Drawing.Size(259, 557);
            this.kryptonHeaderGroupRegression.StateCommon.HeaderPrimary.Content.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.kryptonHeaderGroupRegression.TabIndex = 0;
            this.kryptonHeaderGroupRegression.ValuesPrimary.Heading = "Regression";
            this.kryptonHeaderGroupRegression.ValuesPrimary.Image = null;
            // 
            // buttonSpecHeaderRegression
            // 
            this.buttonSpecHeaderRegression.Type = PaletteButtonSpecStyle.ArrowLeft;
            this.buttonSpecHeaderRegression.UniqueName = "FC0031C0B2B74F822081CFD3A7978886";
            // 
            // kryptonPanelRegression
            // 
            this.kryptonPanelRegression.Controls.Add(this.tableLayoutPanelLeft);
            this.kryptonPanelRegression.Dock = DockStyle.Fill;
            this.kryptonPanelRegression.Location = new System.Drawing.Point(0, 0);
            this.kryptonPanelRegression.Name = "kryptonPanelRegression";
            this.kryptonPanelRegression.Size = new System.Drawing.Size(257, 535);
            this.kryptonPanelRegression.TabIndex = 0;
            // 
            // tableLayoutPanelLeft
            // 
            this.tableLayoutPanelLeft.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanelLeft.ColumnCount = 2;
            this.tableLayoutPanelLeft.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 40F));
            this.tableLayoutPanelLeft.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 60F));
            this.tableLayoutPanelLeft.Controls.Add(this.kryptonLabelYValue, 0, 0);
            this.tableLayoutPanelLeft.Controls.Add(this.checkedListBoxRegressionIndependent, 0, 2);
            this.tableLayoutPanelLeft.Controls.Add(this.kryptonLabelSelectedXValues, 0, 1);
            this.tableLayoutPanelLeft.Controls.Add(this.comboBoxRegressionDependent, 1, 0);
            this.tableLayoutPanelLeft.Dock = DockStyle.Fill;
            this.tableLayoutPanelLeft.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelLeft.Name = "tableLayoutPanelLeft";
            this.tableLayoutPanelLeft.RowCount = 3;
            this.tableLayoutPanelLeft.RowStyles.Add(new RowStyle());
            this.tableLayoutPanelLeft.RowStyles.Add(new RowStyle());
            this.tableLayoutPanelLeft.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanelLeft.Size = new System.Drawing.Size(257, 535);
            this.tableLayoutPanelLeft.TabIndex = 4;
            // 
            // kryptonLabelYValue
            // 
            this.kryptonLabelYValue.Dock = DockStyle.Fill;
            this.kryptonLabelYValue.Location = new System.Drawing.Point(0, 0);
            this.kryptonLabelYValue.Margin = new Padding(0);
            this.kryptonLabelYValue.Name = "kryptonLabelYValue";
            this.kryptonLabelYValue.Size = new System.Drawing.Size(102, 21);
            this.kryptonLabelYValue.StateCommon.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.kryptonLabelYValue.TabIndex = 2;
            this.kryptonLabelYValue.Values.Text = "Dependent Variable:";
            // 
            // checkedListBoxRegressionIndependent
            // 
            this.checkedListBoxRegressionIndependent.CheckOnClick = true;
            this.tableLayoutPanelLeft.SetColumnSpan(this.checkedListBoxRegressionIndependent, 2);
            this.checkedListBoxRegressionIndependent.Dock = DockStyle.Fill;
            this.checkedListBoxRegressionIndependent.Enabled = false;
            this.checkedListBoxRegressionIndependent.Location = new System.Drawing.Point(0, 37);
            this.checkedListBoxRegressionIndependent.Margin = new Padding(0);
            this.checkedListBoxRegressionIndependent.Name = "checkedListBoxRegressionIndependent";
            this.checkedListBoxRegressionIndependent.Size = new System.Drawing.Size(257, 498);
            this.checkedListBoxRegressionIndependent.TabIndex = 1;
            this.checkedListBoxRegressionIndependent.ItemCheck += new ItemCheckEventHandler(this.checkedListBoxRegressionIndependent_ItemCheck);
            // 
            // kryptonLabelSelectedXValues
            // 
            this.tableLayoutPanelLeft.SetColumnSpan(this.kryptonLabelSelectedXValues, 2);
            this.kryptonLabelSelectedXValues.Dock = DockStyle.Fill;
            this.kryptonLabelSelectedXValues.Location = new System.Drawing.Point(0, 21);
            this.kryptonLabelSelectedXValues.Margin = new Padding(0);
            this.kryptonLabelSelectedXValues.Name = "kryptonLabelSelectedXValues";
            this.kryptonLabelSelectedXValues.Size = new System.Drawing.Size(257, 16);
            this.kryptonLabelSelectedXValues.StateCommon.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.kryptonLabelSelectedXValues.TabIndex = 3;
            this.kryptonLabelSelectedXValues.Values.Text = "Selected Independent Variables:";
            // 
            // comboBoxRegressionDependent
            // 
            this.comboBoxRegressionDependent.Dock = DockStyle.Fill;
            this.comboBoxRegressionDependent.DropDownStyle = ComboBoxStyle.DropDownList;
            this.comboBoxRegressionDependent.DropDownWidth = 202;
            this.comboBoxRegressionDependent.Enabled = false;
            this.comboBoxRegressionDependent.Location = new System.Drawing.Point(102, 0);
            this.comboBoxRegressionDependent.Margin = new Padding(0);
            this.comboBoxRegressionDependent.Name = "comboBoxRegressionDependent";
            this.comboBoxRegressionDependent.Size = new System.Drawing.Size(155, 21);
            this.comboBoxRegressionDependent.TabIndex = 0;
            this.comboBoxRegressionDependent.SelectedIndexChanged += new EventHandler(this.comboBoxRegressionDependent_SelectedIndexChanged);
            this.comboBoxRegressionDependent.SelectionChangeCommitted += new EventHandler(this.comboBoxRegressionDependent_SelectionChangeCommitted);
            // 
            // mySplitContainerMultiCurveChartAndStatistics
            // 
            this.mySplitContainerMultiCurveChartAndStatistics.Cursor = Cursors.Default;
            this.mySplitContainerMultiCurveChartAndStatistics.Dock = DockStyle.Fill;
            this.mySplitContainerMultiCurveChartAndStatistics.Location = new System.Drawing.Point(0, 0);
            this.mySplitContainerMultiCurveChartAndStatistics.Name = "mySplitContainerMultiCurveChartAndStatistics";
            this.mySplitContainerMultiCurveChartAndStatistics.Panel1.Controls.Add(this.multiCurveChartInMultiCurveFinder);
            this.mySplitContainerMultiCurveChartAndStatistics.Panel2.Controls.Add(this.kryptonHeaderGroupMultiCurveStatistics);
            this.mySplitContainerMultiCurveChartAndStatistics.Size = new System.Drawing.Size(571, 557);
            this.mySplitContainerMultiCurveChartAndStatistics.SplitterDistance = 312;
            this.mySplitContainerMultiCurveChartAndStatistics.TabIndex = 10;
            // 
            // multiCurveChartInMultiCurveFinder
            // 
            this.multiCurveChartInMultiCurveFinder.Dock = DockStyle.Fill;
            this.multiCurveChartInMultiCurveFinder.Location = new System.Drawing.Point(0, 0);
            this.multiCurveChartInMultiCurveFinder.Name = "multiCurveChartInMultiCurveFinder";
            this.multiCurveChartInMultiCurveFinder.PageTitle = "";
            this.multiCurveChartInMultiCurveFinder.Size = new System.Drawing.Size(312, 557);
            this.multiCurveChartInMultiCurveFinder.TabIndex = 0;
            this.multiCurveChartInMultiCurveFinder.Visible = false;
            // 
            // kryptonHeaderGroupMultiCurveStatistics
            // 
            this.kryptonHeaderGroupMultiCurveStatistics.ButtonSpecs.AddRange(new ButtonSpecHeaderGroup[] { this.buttonSpecHeaderGroupMultiCurveStatistics });
            this.kryptonHeaderGroupMultiCurveStatistics.Dock = DockStyle.Fill;
            this.kryptonHeaderGroupMultiCurveStatistics.HeaderVisibleSecondary = false;
            this.kryptonHeaderGroupMultiCurveStatistics.Location = new System.Drawing.Point(0, 0);
            this.kryptonHeaderGroupMultiCurveStatistics.Name = "kryptonHeaderGroupMultiCurveStatistics";
            this.kryptonHeaderGroupMultiCurveStatistics.Panel.AutoScroll = true;
            this.kryptonHeaderGroupMultiCurveStatistics.Panel.Controls.Add(this.tableLayoutPanelRight);
            this.kryptonHeaderGroupMultiCurveStatistics.Size = new System.Drawing.Size(255, 557);
            this.kryptonHeaderGroupMultiCurveStatistics.StateCommon.HeaderPrimary.Content.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.kryptonHeaderGroupMultiCurveStatistics.TabIndex = 0;
            this.kryptonHeaderGroupMultiCurveStatistics.ValuesPrimary.Heading = "Statistics";
            this.kryptonHeaderGroupMultiCurveStatistics.ValuesPrimary.Image = null;
            // 
            // buttonSpecHeaderGroupMultiCurveStatistics
            // 
            this.buttonSpecHeaderGroupMultiCurveStatistics.Type = PaletteButtonSpecStyle.ArrowRight;
            this.buttonSpecHeaderGroupMultiCurveStatistics.UniqueName = "3AE063E7586D4F10ADA107F40AB1DFDD";
            // 
            // tableLayoutPanelRight
            // 
            this.tableLayoutPanelRight.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanelRight.ColumnCount = 1;
            this.tableLayoutPanelRight.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanelRight.Controls.Add(this.kryptonLabelRegressionTable, 0, 0);
            this.tableLayoutPanelRight.Controls.Add(this.kryptonDataGridViewRegressionTable, 0, 1);
            this.tableLayoutPanelRight.Controls.Add(this.kryptonLabelCoefficientsTable, 0, 4);
            this.tableLayoutPanelRight.Controls.Add(this.kryptonLabelAnovaTable, 0, 2);
            this.tableLayoutPanelRight.Controls.Add(this.kryptonaGridViewAnovaTable, 0, 3);
            this.tableLayoutPanelRight.Controls.Add(this.kryptonDataGridViewCoefficientsTable, 0, 5);
            this.tableLayoutPanelRight.Dock = DockStyle.Fill;
            this.tableLayoutPanelRight.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelRight.Name = "tableLayoutPanelRight";
            this.tableLayoutPanelRight.RowCount = 6;
            this.tableLayoutPanelRight.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
            this.tableLayoutPanelRight.RowStyles.Add(new RowStyle(SizeType.Percent, 47.05882F));
            this.tableLayoutPanelRight.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
            this.tableLayoutPanelRight.RowStyles.Add(new RowStyle(SizeType.Percent, 31.76471F));
            this.tableLayoutPanelRight.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
            this.tableLayoutPanelRight.RowStyles.Add(new RowStyle(SizeType.Percent, 21.17647F));
            this.tableLayoutPanelRight.Size = new System.Drawing.Size(253, 535);
            this.tableLayoutPanelRight.TabIndex = 9;
            // 
            // kryptonLabelRegressionTable
            // 
            this.kryptonLabelRegressionTable.AutoSize = false;
            this.kryptonLabelRegressionTable.Dock = DockStyle.Fill;
            this.kryptonLabelRegressionTable.LabelStyle = LabelStyle.BoldControl;
            this.kryptonLabelRegressionTable.Location = new System.Drawing.Point(3, 3);
            this.kryptonLabelRegressionTable.Name = "kryptonLabelRegressionTable";
            this.kryptonLabelRegressionTable.Size = new System.Drawing.Size(247, 24);
            this.kryptonLabelRegressionTable.StateNormal.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.kryptonLabelRegressionTable.TabIndex = 8;
            this.kryptonLabelRegressionTable.Values.Text = "Regression Table";
            // 
            // kryptonDataGridViewRegressionTable
            // 
            this.kryptonDataGridViewRegressionTable.AllowUserToAddRows = false;
            this.kryptonDataGridViewRegressionTable.AllowUserToDeleteRows = false;
            this.kryptonDataGridViewRegressionTable.AllowUserToResizeRows = false;
            this.kryptonDataGridViewRegressionTable.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            this.kryptonDataGridViewRegressionTable.ColumnHeadersHeight = 30;
            this.kryptonDataGridViewRegressionTable.Dock = DockStyle.Fill;
            this.kryptonDataGridViewRegressionTable.Location = new System.Drawing.Point(0, 30);
            this.kryptonDataGridViewRegressionTable.Margin = new Padding(0);
            this.kryptonDataGridViewRegressionTable.Name = "kryptonDataGridViewRegressionTable";
            this.kryptonDataGridViewRegressionTable.ReadOnly = true;
            this.kryptonDataGridViewRegressionTable.RowHeadersVisible = false;
            this.kryptonDataGridViewRegressionTable.Size = new System.Drawing.Size(253, 209);
            this.kryptonDataGridViewRegressionTable.TabIndex = 0;
            this.kryptonDataGridViewRegressionTable.TabStop = false;
            this.kryptonDataGridViewRegressionTable.DataSourceChanged += new EventHandler(this.kryptonDataGridViewRegressionTable_DataSourceChanged);
            this.kryptonDataGridViewRegressionTable.CellMouseDown += new DataGridViewCellMouseEventHandler(this.kryptonDataGridViewRegressionTable_CellMouseDown);
            this.kryptonDataGridViewRegressionTable.ColumnHeaderMouseClick += new DataGridViewCellMouseEventHandler(this.kryptonDataGridViewRegressionTable_ColumnHeaderMouseClick);
            this.kryptonDataGridViewRegressionTable.KeyDown += new KeyEventHandler(this.kryptonDataGridViewRegressionTable_KeyDown);
            // 
            // kryptonLabelCoefficientsTable
            // 
            this.kryptonLabelCoefficientsTable.AutoSize = false;
            this.kryptonLabelCoefficientsTable.Dock = DockStyle.Fill;
            this.kryptonLabelCoefficientsTable.LabelStyle = LabelStyle.BoldControl;
            this.kryptonLabelCoefficientsTable.Location = new System.Drawing.Point(3, 413);
            this.kryptonLabelCoefficientsTable.Name = "kryptonLabelCoefficientsTable";
            this.kryptonLabelCoefficientsTable.Size = new System.Drawing.Size(247, 24);
            this.kryptonLabelCoefficientsTable.StateNormal.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.kryptonLabelCoefficientsTable.TabIndex = 6;
            this.kryptonLabelCoefficientsTable.Values.Text = "Coefficients Table";
            // 
            // kryptonLabelAnovaTable
            // 
            this.kryptonLabelAnovaTable.AutoSize = false;
            this.kryptonLabelAnovaTable.Dock = DockStyle.Fill;
            this.kryptonLabelAnovaTable.LabelStyle = LabelStyle.BoldControl;
            this.kryptonLabelAnovaTable.Location = new System.Drawing.Point(3, 242);
            this.kryptonLabelAnovaTable.Name = "kryptonLabelAnovaTable";
            this.kryptonLabelAnovaTable.Size = new System.Drawing.Size(247, 24);
            this.kryptonLabelAnovaTable.StateNormal.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.kryptonLabelAnovaTable.TabIndex = 7;
            this.kryptonLabelAnovaTable.Values.Text = "Anova Table";
            // 
            // kryptonaGridViewAnovaTable
            // 
            this.kryptonaGridViewAnovaTable.AllowUserToAddRows = false;
            this.kryptonaGridViewAnovaTable.AllowUserToDeleteRows = false;
            this.kryptonaGridViewAnovaTable.AllowUserToResizeRows = false;
            this.kryptonaGridViewAnovaTable.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            this.kryptonaGridViewAnovaTable.ColumnHeadersHeight = 30;
            this.kryptonaGridViewAnovaTable.Dock = DockStyle.Fill;
            this.kryptonaGridViewAnovaTable.Location = new System.Drawing.Point(0, 269);
            this.kryptonaGridViewAnovaTable.Margin = new Padding(0);
            this.kryptonaGridViewAnovaTable.Name = "kryptonaGridViewAnovaTable";
            this.kryptonaGridViewAnovaTable.ReadOnly = true;
            this.kryptonaGridViewAnovaTable.RowHeadersVisible = false;
            this.kryptonaGridViewAnovaTable.Size = new System.Drawing.Size(253, 141);
            this.kryptonaGridViewAnovaTable.TabIndex = 1;
            this.kryptonaGridViewAnovaTable.TabStop = false;
            this.kryptonaGridViewAnovaTable.DataSourceChanged += new EventHandler(this.kryptonaGridViewAnovaTable_DataSourceChanged);
            this.kryptonaGridViewAnovaTable.CellMouseDown += new DataGridViewCellMouseEventHandler(this.kryptonaGridViewAnovaTable_CellMouseDown);
            this.kryptonaGridViewAnovaTable.ColumnHeaderMouseClick += new DataGridViewCellMouseEventHandler(this.kryptonaGridViewAnovaTable_ColumnHeaderMouseClick);
            this.kryptonaGridViewAnovaTable.KeyDown += new KeyEventHandler(this.kryptonaGridViewAnovaTable_KeyDown);
            // 
            // kryptonDataGridViewCoefficientsTable
            // 
            this.kryptonDataGridViewCoefficientsTable.AllowUserToAddRows = false;
            this.kryptonDataGridViewCoefficientsTable.AllowUserToDeleteRows = false;
            this.kryptonDataGridViewCoefficientsTable.AllowUserToResizeRows = false;
            this.kryptonDataGridViewCoefficientsTable.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            this.kryptonDataGridViewCoefficientsTable.ColumnHeadersHeight = 30;
            this.kryptonDataGridViewCoefficientsTable.Dock = DockStyle.Fill;
            this.kryptonDataGridViewCoefficientsTable.Location = new System.Drawing.Point(0, 440);
            this.kryptonDataGridViewCoefficientsTable.Margin = new Padding(0);
            this.kryptonDataGridViewCoefficientsTable.Name = "kryptonDataGridViewCoefficientsTable";
            this.kryptonDataGridViewCoefficientsTable.ReadOnly = true;
            this.kryptonDataGridViewCoefficientsTable.RowHeadersVisible = false;
            this.kryptonDataGridViewCoefficientsTable.Size = new System.Drawing.Size(253, 95);
            this.kryptonDataGridViewCoefficientsTable.TabIndex = 2;
            this.kryptonDataGridViewCoefficientsTable.TabStop = false;
            this.kryptonDataGridViewCoefficientsTable.DataSourceChanged += new EventHandler(this.kryptonDataGridViewCoefficientsTable_DataSourceChanged);
            this.kryptonDataGridViewCoefficientsTable.CellMouseDown += new DataGridViewCellMouseEventHandler(this.kryptonDataGridViewCoefficientsTable_CellMouseDown);
            this.kryptonDataGridViewCoefficientsTable.ColumnHeaderMouseClick += new DataGridViewCellMouseEventHandler(this.kryptonDataGridViewCoefficientsTable_ColumnHeaderMouseClick);
            this.kryptonDataGridViewCoefficientsTable.KeyDown += new KeyEventHandler(this.kryptonDataGridViewCoefficientsTable_KeyDown);
            // 
            // MultiCurveFinderUserControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.kryptonPanelMultiCuverFinder);
            this.Name = "MultiCurveFinderUserControl";
            this.Size = new System.Drawing.Size(834, 557);
            ((ISupportInitialize)(this.kryptonPanelMultiCuverFinder)).EndInit();
            this.kryptonPanelMultiCuverFinder.ResumeLayout(false);
            this.mySplitContainerMultiCurveFinder.Panel1.ResumeLayout(false);
            this.mySplitContainerMultiCurveFinder.Panel2.ResumeLayout(false);
            ((ISupportInitialize)(this.mySplitContainerMultiCurveFinder)).EndInit();
            this.mySplitContainerMultiCurveFinder.ResumeLayout(false);
            ((ISupportInitialize)(this.kryptonHeaderGroupRegression.Panel)).EndInit();
            this.kryptonHeaderGroupRegression.Panel.ResumeLayout(false);
            ((ISupportInitialize)(this.kryptonHeaderGroupRegression)).EndInit();
            this.kryptonHeaderGroupRegression.ResumeLayout(false);
            ((ISupportInitialize)(this.kryptonPanelRegression)).EndInit();
            this.kryptonPanelRegression.ResumeLayout(false);
            this.tableLayoutPanelLeft.ResumeLayout(false);
            this.tableLayoutPanelLeft.PerformLayout();
            ((ISupportInitialize)(this.comboBoxRegressionDependent)).EndInit();
            this.mySplitContainerMultiCurveChartAndStatistics.Panel1.ResumeLayout(false);
            this.mySplitContainerMultiCurveChartAndStatistics.Panel2.ResumeLayout(false);
            ((ISupportInitialize)(this.mySplitContainerMultiCurveChartAndStatistics)).EndInit();
            this.mySplitContainerMultiCurveChartAndStatistics.ResumeLayout(false);
            ((ISupportInitialize)(this.kryptonHeaderGroupMultiCurveStatistics.Panel)).EndInit();
            this.kryptonHeaderGroupMultiCurveStatistics.Panel.ResumeLayout(false);
            ((ISupportInitialize)(this.kryptonHeaderGroupMultiCurveStatistics)).EndInit();
            this.kryptonHeaderGroupMultiCurveStatistics.ResumeLayout(false);
            this.tableLayoutPanelRight.ResumeLayout(false);
            ((ISupportInitialize)(this.kryptonDataGridViewRegressionTable)).EndInit();
            ((ISupportInitialize)(this.kryptonaGridViewAnovaTable)).EndInit();
            ((ISupportInitialize)(this.kryptonDataGridViewCoefficientsTable)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
    }
}

/*
 * Shows the distribution of the selected numeric column as a box plot, histogram or CDF, next to a
 * grid of descriptive statistics, and lets the user turn one statistic into a finding. The
 * constructor subscribes to workspace, message box, save-finding form and option events. A ribbon
 * options change runs UpdateContext, which rebuilds the source matrix and sorted values, fills the
 * statistics table, refreshes both charts and syncs the bin box and check boxes. Create or replace
 * goes from the context menu or ribbon button to the SaveFindingForm dialog; replace then needs a
 * Yes in the shared message box, whose handler swaps in the content held in m_newFindingContent.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using Krypton.Toolkit;

using TPDotNetDll.Statistics.Analysis;
using TPDotNetDll.Statistics.MathCore;

using Trendline;

using static EvroRix.DistributionFinderUserControl;

namespace EvroRix
{
    /// <summary>
    /// All state here belongs to the instance except m_dataLogic, which is static and so is shared
    /// by every instance of this control.
    /// </summary>
    public class DistributionFinderUserControl : EvroRixBaseControl
    {
        /// <summary>
        /// The whisker index maps to a percentile through (3 - index) * 5, so index 0 gives 15,
        /// index 1 gives 10 and index 2 gives 5; the order here must match that formula.
        /// </summary>
        string[] m_whiskerOptions = { "15/85th Percentile", "10/90th Percentile", "5/95th Percentile" };
        /// <summary>
        /// kryptonComboDistributionChartType_SelectedIndexChanged compares these texts literally:
        /// "Histogram" and "CDF" show the histogram control, and any other text shows the box plot.
        /// </summary>
        string[] m_chartTypes = { "Box Plot", "Histogram", "CDF" };
        /// <summary>
        /// Index 0 ("Custom") is selected by SetHistogramBin after a typed bin count and is ignored
        /// by comboBinOptions_SelectedIndexChanged; every other index is passed to the histogram as
        /// its BinsOptions.
        /// </summary>
        string[] m_binOptions = { "Custom", "Square Root", "Sturges's Formula", "Rice Rule" };
        // Keep track of the selected options
        int m_whiskerSelectedIndex = -1;
        /// <summary>
        /// Filled by UpdateMemberVariables from the distribution engine; it stays null when there
        /// is no usable float column, and UpdateStatisticsDataGridView then clears the workspace
        /// statistics table.
        /// </summary>
        double[,] m_sourceMatrix;
        /// <summary>
        /// Sorted values of the selected column, read by GetValueByPercentage for the quartile rows
        /// and the outlier bounds; null or empty makes percentiles return 0 and makes the filter
        /// button do nothing.
        /// </summary>
        double[] m_sortedOneDimensionalArray = null;
        /// <summary>
        /// Static, so every instance shares it; UpdateContext resets and refills it before reading
        /// PointCount for the observations label.
        /// </summary>
        public static DistributionDataLogic m_dataLogic = new DistributionDataLogic();

        /// <summary>
        /// Last bin count in force, taken from the chart after a full refresh or from a valid typed
        /// value.
        /// </summary>
        int m_previousBin;
        /// <summary>
        /// Guard flag: while true, typed-text changes in the bin box are ignored and
        /// SetHistogramBin neither writes Bins back nor switches the bin option to Custom.
        /// </summary>
        bool m_binsOptionChanging;

        /// <summary>
        /// Content built by the replace menu item; it must live across the SaveFindingForm dialog
        /// and the confirmation box so the Yes handler can insert it.
        /// </summary>
        FindingContent m_newFindingContent;

        /// <summary>
        /// Splitter distance saved just before the left pane is collapsed, so the restore click can
        /// put it back; -1 until the first collapse.
        /// </summary>
        private int _widthLeftPaneSplitter = -1;
        /// <summary>
        /// Same as the left-pane value, for the right (statistics) pane.
        /// </summary>
        private int _widthRightPaneSplitter = -1;

        private System.ComponentModel.IContainer components = null;
        private MyBoxPlotUserControl myBoxPlotDataChart;
        private MySplitContainer mySplitContainerChartAndStatistics;
        private KryptonDataGridView kryptonDataGridViewDataTabStat;
        private KryptonComboBox kryptonComboDistributionChartType;
        private KryptonLabel kryptonLabelDistChartType;
        private MyHistogramChartUserControl myHistogramChart;
        private KryptonGroupBox distributionConfigGroup;
        private KryptonLabel kryptonLabelBins;
        private KryptonTextBox kryptonHistogramBin;
        private KryptonComboBox kryptonComboWPercentiles;
        private KryptonLabel kryptonLabelWPercentiles;
        private KryptonCheckBox checkLogNormal;
        private KryptonCheckBox checkNormal;
        private KryptonCheckBox checkTriangular;
        private KryptonButton kryptonButtonFilterOutliers;
        private MySplitContainer mySplitContainerDistributionFinderSettings;
        private KryptonComboBox comboBinOptions;
        private KryptonCheckBox checkSample;
        private KryptonLabel labelObservations;
        private MySplitContainer mySplitContainerDistributionFinder;
        private KryptonHeaderGroup kryptonHeaderGroupLeftPane;
        private ButtonSpecHeaderGroup buttonSpecHeaderGroupLeftPane;
        private KryptonPanel kryptonPanelLeftPane;
        private KryptonLabel kryptonLabelDV;
        private KryptonComboBox kryptonComboBoxDV;
        private KryptonHeaderGroup kryptonHeaderGroupRightPane;
        private ButtonSpecHeaderGroup buttonSpecHeaderGroupRightPane;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelLeft;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelRight;

        public DistributionFinderUserControl() : base()
        {
            // The controls must exist before the header buttons get their click handlers and the
            // combos get their items.
            this.InitializeComponent();
            // Left Pane
            kryptonHeaderGroupLeftPane.ButtonSpecs[0].Click += OnGroupLeftPaneLeftRight;
            // Right Pane
            kryptonHeaderGroupRightPane.ButtonSpecs[0].Click += OnGroupRightPaneLeftRight;

            // These workspace events drive the control: a new statistics table rebinds the grid,
            // ribbon option changes run UpdateContext, and finding events fill, push or clear what
            // this control shows.
            ApplicationSpace.Workspace.OnDistributionDataGridViewDataSourceChanged += new Workspace.DistributionDataGridViewDataSourceChangedEventHandler(Workspace_OnDistributionDataGridViewDataSourceChanged);
            ApplicationSpace.Workspace.OnRibbonBarHomeTabOptionsChanged += new Workspace.RibbonBarHomeTabOptionsChangedEventHandler(Workspace_OnRibbonBarHomeTabOptionsChanged);
            ApplicationSpace.Workspace.OnRibbonBarHomeTabFindingGroupOptionsChanged += new Workspace.OnRibbonBarHomeTabFindingGroupOptionsChangedEventHandler(Workspace_OnRibbonBarHomeTabFindingGroupOptionsChanged);
            ApplicationSpace.Workspace.OnAddFinding += new Workspace.AddFindingEventHandler(Workspace_OnAddFinding);
            ApplicationSpace.Workspace.OnPushFindingToControls += new Workspace.PushFindingToControlsEventHandler(Workspace_OnPushFindingToControls);
            ApplicationSpace.Workspace.OnPostAddFindingEquation += new Workspace.PostAddFindingEquationEventHandler(Workspace_OnPostAddFindingEquation);

            ApplicationSpace.EvroRixMessageBox.OnMessageBoxButtonClicked += new EvroRixMessageBox.MessageBoxButtonClickedEventHandler(EvroRixMessageBox_OnMessageBoxButtonClicked);
            ApplicationSpace.SaveFindingForm.OnSaveFindingFormButtonClicked += new SaveFindingForm.SaveFindingFormButtonClickedEventHandler(SaveFindingForm_OnSaveFindingFormButtonClicked);
            ApplicationSpace.ApplicationOptions.OnDataFormatChanged += new AppOptions.DataFormatChangedEventHandler(ApplicationOptions_OnDataFormatChanged);

            // Items must be present before SetDefaultValues, which sets a selection only when
            // items exist; the whisker combo is not filled here but on first refresh in
            // UpdateBoxPlotSettings.
            kryptonComboDistributionChartType.Items.AddRange(m_chartTypes);
            comboBinOptions.Items.AddRange(m_binOptions);

            // Selecting chart index 0 fires the chart-type handler and shows the box plot
            // controls; selecting bin option 1 fires the bin-option handler, which sets
            // BinsOptions and shows the chart's bin count under the guard flag.
            SetDefaultValues();
        }

        /// <summary>
        /// Puts selections, the observations label, check boxes, the license-gated filter button
        /// and the dependent-variable combo back to their start state.
        /// </summary>
        public void SetDefaultValues()
        {
            // Set default selection
            if (kryptonComboWPercentiles.Items.Count > 0)
            {
                kryptonComboWPercentiles.SelectedIndex = 0;  // "15/85th Percentile"
            }

            if (kryptonComboDistributionChartType.Items.Count > 0)
            {
                kryptonComboDistributionChartType.SelectedIndex = 0;  // "Box Plot"
            }

            // Count must exceed 1 because index 1 is the one selected.
            if (comboBinOptions.Items.Count > 1)
            {
                comboBinOptions.SelectedIndex = 1;  // "Square Root"
            }

            // Only the caption is shown here; UpdateContext appends the point count later.
            labelObservations.Text = "Observations:";
            mySplitContainerChartAndStatistics.BackColor = GlobalDefinitions.ControlDefaultBackColor;

            myHistogramChart.SetDefaultValues();
            HandleCheckBoxStates();

            // The outlier filter is usable only in a licensed session.
            if (ApplicationSpace.IsLicensed)
            {
                kryptonButtonFilterOutliers.Enabled = true;
            }
            else
            {
                kryptonButtonFilterOutliers.Enabled = false;
            }
            // The dependent-variable list is emptied, and ShowHideControls then sets grid
            // visibility and combo enabling from the current ribbon options.
            ResetComboBoxDVControls();
            ShowHideControls();
        }

        public KryptonComboBox GetDependentVariableComboBoxControl()
        {
            return kryptonComboBoxDV;
        }

        private void OnGroupLeftPaneLeftRight(Object sender, EventArgs e)
        {
            buttonSpecLeftRightClicked();
        }

        /// <summary>
        /// Toggles the left pane: FixedPanel.None means expanded. Collapse fixes Panel1, saves the
        /// distance and shrinks the pane to the header's preferred height, which serves as the
        /// width once the header is turned to run down the right edge; restore undoes each step.
        /// </summary>
        private void buttonSpecLeftRightClicked()
        {
            // Layout is suspended so the several property changes below are laid out once at
            // ResumeLayout.
            mySplitContainerDistributionFinder.SuspendLayout();
            if (mySplitContainerDistributionFinder.FixedPanel == FixedPanel.None)
            {
                mySplitContainerDistributionFinder.FixedPanel = FixedPanel.Panel1;
                mySplitContainerDistributionFinder.IsSplitterFixed = true;
                _widthLeftPaneSplitter = mySplitContainerDistributionFinder.SplitterDistance;
                // Crush Panel1
                int crush = kryptonHeaderGroupLeftPane.PreferredSize.Height;
                // The minimum size is lowered before the distance so that the small collapsed
                // distance is allowed.
                mySplitContainerDistributionFinder.Panel1MinSize = crush;
                mySplitContainerDistributionFinder.SplitterDistance = crush;
                kryptonHeaderGroupLeftPane.HeaderPositionPrimary = VisualOrientation.Right;
                kryptonHeaderGroupLeftPane.ButtonSpecs[0].Edge = PaletteRelativeEdgeAlign.Near;
            }
            else
            {
                mySplitContainerDistributionFinder.FixedPanel = FixedPanel.None;
                mySplitContainerDistributionFinder.IsSplitterFixed = false;
                // Restore puts the minimum back to 100 and returns the splitter to the distance
                // saved at collapse.
                mySplitContainerDistributionFinder.Panel1MinSize = 100;
                mySplitContainerDistributionFinder.SplitterDistance = _widthLeftPaneSplitter;
                kryptonHeaderGroupLeftPane.HeaderPositionPrimary = VisualOrientation.Top;
                kryptonHeaderGroupLeftPane.ButtonSpecs[0].Edge = PaletteRelativeEdgeAlign.Far;
            }
            mySplitContainerDistributionFinder.ResumeLayout();
        }

        /// <summary>
        /// Toggles the right pane the same way, but Panel2 is on the right, so collapse moves the
        /// splitter right by the pane width minus the crushed width: for distance 359, pane width
        /// 464 and crush 22 the new distance is 359 + 464 - 22 = 801.
        /// </summary>
        private void OnGroupRightPaneLeftRight(Object sender, EventArgs e)
        {
            mySplitContainerChartAndStatistics.SuspendLayout();
            if (mySplitContainerChartAndStatistics.FixedPanel == FixedPanel.None)
            {
                mySplitContainerChartAndStatistics.FixedPanel = FixedPanel.Panel2;
                mySplitContainerChartAndStatistics.IsSplitterFixed = true;
                // Saved before the distance changes so the restore branch can return to it.
                _widthRightPaneSplitter = mySplitContainerChartAndStatistics.SplitterDistance;
                // Crush Panel2
                int panel2Width = kryptonHeaderGroupRightPane.Width;
                int crush = kryptonHeaderGroupRightPane.PreferredSize.Height;
                mySplitContainerChartAndStatistics.Panel2MinSize = crush;
                int splitterDistance = mySplitContainerChartAndStatistics.SplitterDistance + panel2Width - crush;
                mySplitContainerChartAndStatistics.SplitterDistance = splitterDistance;
                kryptonHeaderGroupRightPane.HeaderPositionPrimary = VisualOrientation.Right;
                kryptonHeaderGroupRightPane.ButtonSpecs[0].Edge = PaletteRelativeEdgeAlign.Near;
            }
            else
            {
                mySplitContainerChartAndStatistics.FixedPanel = FixedPanel.None;
                mySplitContainerChartAndStatistics.IsSplitterFixed = false;
                mySplitContainerChartAndStatistics.Panel2MinSize = 100;
                // Restore sets the minimum back to 100 before moving the splitter to the saved
                // distance.
                mySplitContainerChartAndStatistics.SplitterDistance = _widthRightPaneSplitter;
                kryptonHeaderGroupRightPane.HeaderPositionPrimary = VisualOrientation.Top;
                kryptonHeaderGroupRightPane.ButtonSpecs[0].Edge = PaletteRelativeEdgeAlign.Far;
            }
            mySplitContainerChartAndStatistics.ResumeLayout();
        }

        #region GetControlPrivates
        /// <summary>
        /// These accessors hand the inner controls to code outside this class.
        /// </summary>
        public MyBoxPlotUserControl GetBoxPlotChartUserControl()
        {
            return myBoxPlotDataChart;
        }

        public MyHistogramChartUserControl GetHistorgramChartUserControl()
        {
            return myHistogramChart;
        }

        /// <summary>
        /// CDF is a mode of the histogram control, so this returns the same instance as the
        /// histogram accessor.
        /// </summary>
        public MyHistogramChartUserControl GetCDFChartUserControl()
        {
            return myHistogramChart;
        }

        public KryptonComboBox GetChartTypeComboBoxControl()
        {
            return kryptonComboDistributionChartType;
        }

        public KryptonLabel GetObservationsLabel()
        {
            return labelObservations;
        }

        public KryptonDataGridView GetStatisticsDataGridView()
        {
            return kryptonDataGridViewDataTabStat;
        }

        public KryptonComboBox GetWhiskersPercentitlesComboBoxControl()
        {
            return kryptonComboWPercentiles;
        }

        public KryptonButton GetFilterOutliersButton()
        {
            return kryptonButtonFilterOutliers;
        }

        public KryptonTextBox GetHistogramBinTextBox()
        {
            return kryptonHistogramBin;
        }

        public KryptonComboBox GetBinOptionComboBox()
        {
            return comboBinOptions;
        }

        public KryptonCheckBox GetSampleCheckBox()
        {
            return checkSample;
        }

        public KryptonCheckBox GetLogNormalCheckBox()
        {
            return checkLogNormal;
        }

        public KryptonCheckBox GetNormalCheckBox()
        {
            return checkNormal;
        }

        public KryptonCheckBox GetTriangularCheckBox()
        {
            return checkTriangular;
        }
        #endregion

        /// <summary>
        /// Keeps the statistics grid bound to the workspace's current DistributionDataTable, which
        /// this control writes in UpdateStatisticsDataGridView.
        /// </summary>
        private void Workspace_OnDistributionDataGridViewDataSourceChanged(Object sender, EventArgs e)
        {
            kryptonDataGridViewDataTabStat.DataSource = ApplicationSpace.Workspace.DistributionDataTable;
        }

        private void Workspace_OnRibbonBarHomeTabOptionsChanged(Object sender, EventArgs e)
        {
            UpdateContext();
        }

        /// <summary>
        /// The ribbon's create-finding button acts here only when the grid last highlighted on the
        /// active dockable page is this control's statistics grid; it then reuses the menu handler
        /// with null arguments.
        /// </summary>
        private void Workspace_OnRibbonBarHomeTabFindingGroupOptionsChanged(Object sender, EventArgs e)
        {
            if (ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions.CreateFindingButtonClicked == true)
            {
                String key = ApplicationSpace.MainForm.GetKryptonDockableWorkspace().ActivePage.UniqueName;
                if (ApplicationSpace.Workspace.LastHighlightedDGVInControlsDict[key].Name == kryptonDataGridViewDataTabStat.Name)
                {
                    mnuCreateDataFinding_Click(null, null);
                }
            }
        }

        /// <summary>
        /// Simulates a left click on a statistics cell: the row is found by its "Statistics" text,
        /// and the down and up handlers are called directly, so the grid is marked last
        /// highlighted, the cell is selected and the create-finding button is updated.
        /// </summary>
        public void SelectCell(String rowName, String columnName)
        {
            int rowIndexFromMouseUp = -1;
            foreach (DataGridViewRow dgvR in kryptonDataGridViewDataTabStat.Rows)
            {
                if (dgvR.Cells["Statistics"].Value.ToString() == rowName)
                {
                    rowIndexFromMouseUp = dgvR.Index;
                    break;
                }
            }

            // The index stays -1 when no row text equals rowName, so an unknown statistic name
            // raises this exception.
            if ((rowIndexFromMouseUp < 0) || (rowIndexFromMouseUp >= kryptonDataGridViewDataTabStat.Rows.Count))
            {
                throw new Exception("Invalid row number, either too big or too small");
            }

            int columnIndexFromMouseUp = kryptonDataGridViewDataTabStat.Columns[columnName].Index;
            // The coordinates are zero because the handlers read only the button, row index and
            // column index.
            MouseEventArgs mea = new MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, 0, 0, 0);
            DataGridViewCellMouseEventArgs dgvcmea = new DataGridViewCellMouseEventArgs(columnIndexFromMouseUp, rowIndexFromMouseUp, 0, 0, mea);
            kryptonDataGridViewDataTabStat_CellMouseDown(kryptonDataGridViewDataTabStat, dgvcmea);
            kryptonDataGridViewDataTabStat_CellMouseUp(kryptonDataGridViewDataTabStat, dgvcmea);
        }

        /// <summary>
        /// The workspace's finding content fills this grid for the added finding.
        /// </summary>
        private void Workspace_OnAddFinding(Object sender, EventArgs e)
        {
            ApplicationSpace.Workspace.FindingContent.FillDataGridViewControl(kryptonDataGridViewDataTabStat, null);
        }

        private void Workspace_OnPushFindingToControls(Object sender, EventArgs e)
        {
            PushFindingToDataGridControl();
        }

        /// <summary>
        /// Both charts are cleared once an equation finding has been added.
        /// </summary>
        private void Workspace_OnPostAddFindingEquation(Object sender, EventArgs e)
        {
            ClearControls();
        }

        private void ClearControls()
        {
            GlobalDefinitions.ClearChart(myBoxPlotDataChart.GetChart(), 0);
            GlobalDefinitions.ClearChart(myHistogramChart.GetChart(), 0);
        }

        #region Event Handlers

        /// <summary>
        /// The message box is shared, so this runs for every button click; it acts only on Yes for
        /// a distribution-finding replace started from this control. The new content takes the old
        /// content's Id, the old one is removed, and the new one is added at the index the removal
        /// returned.
        /// </summary>
        private void EvroRixMessageBox_OnMessageBoxButtonClicked(Object sender, EventArgs e)
        {
            if (ApplicationSpace.EvroRixMessageBox == null)
            {
                return;
            }

            if (ApplicationSpace.EvroRixMessageBox.MessageBoxActionEnum == GlobalDefinitions.MessageBoxActionEnum.ReplaceDistributionFinding &&
                ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.Yes)
            {
                if (ApplicationSpace.SaveFindingForm.CurrentControl == GlobalDefinitions.ApplicationControls.DistributionFinder)
                {
                    // Copy the Id from the Last Pushed Finding Content
                    // Then Remove it and Add a New One
                    m_newFindingContent.Id = ApplicationSpace.Workspace.LastPushedFindingContent.Id;
                    // The returned index lets the new content take the old one's place in the
                    // list.
                    Int32 selectedIndex = ApplicationSpace.Workspace.ProjectFindings.RemoveFindingContent(ApplicationSpace.Workspace.LastPushedFindingContent, false);
                    // Add it to its own dataGridView list
                    Finding finding = ApplicationSpace.Workspace.GetFinding(m_newFindingContent.FindingId);
                    ApplicationSpace.Workspace.AddFindingContent(finding, m_newFindingContent, selectedIndex);
                }
            }
        }

        /// <summary>
        /// This is the second step of create or replace. Create adds the content at once, while
        /// Replace asks for confirmation, and a Yes is handled in
        /// EvroRixMessageBox_OnMessageBoxButtonClicked.
        /// </summary>
        private void SaveFindingForm_OnSaveFindingFormButtonClicked(Object sender, EventArgs e)
        {
            if (ApplicationSpace.SaveFindingForm.DialogResult == DialogResult.OK)
            {
                if (ApplicationSpace.SaveFindingForm.CurrentControl == GlobalDefinitions.ApplicationControls.DistributionFinder)
                {
                    if (ApplicationSpace.SaveFindingForm.FindingActionEnum == GlobalDefinitions.FindingActionEnum.Create)
                    {
                        // A created content goes straight in, at index 0.
                        ApplicationSpace.Workspace.AddFindingContent(ApplicationSpace.SaveFindingForm.Finding,
                                                                     ApplicationSpace.SaveFindingForm.FindingContent,
                                                                     0);
                    }
                    else if (ApplicationSpace.SaveFindingForm.FindingActionEnum == GlobalDefinitions.FindingActionEnum.Replace)
                    {
                        // The action kind is set before Show so the button handler can tell this
                        // confirmation from others.
                        ApplicationSpace.EvroRixMessageBox.MessageBoxActionEnum = GlobalDefinitions.MessageBoxActionEnum.ReplaceDistributionFinding;
                        ApplicationSpace.EvroRixMessageBox.Show("Are you sure to replace the current finding?",
                                                                     "Replace Finding",
                                                                     MessageBoxButtons.YesNo,
                                                                     MessageBoxIcon.Question);
                    }
                }
            }
        }

        #endregion

        /// <summary>
        /// Reapplies the decimal setting to the grid and restyles the axis labels of both charts.
        /// </summary>
        private void ApplicationOptions_OnDataFormatChanged(Object sender, EventArgs e)
        {
            GlobalDefinitions.ApplyDataFormat(kryptonDataGridViewDataTabStat, ApplicationSpace.ApplicationOptions.Decimal);
            myBoxPlotDataChart.SetChartAxisLabelStyle();
            myHistogramChart.SetChartAxisLabelStyle();
        }

        #region Methods
        /// <summary>
        /// The selection is cleared first; kryptonComboBoxDV_SelectedIndexChanged returns on a null
        /// item, so this reset does not change the ribbon options.
        /// </summary>
        private void ResetComboBoxDVControls()
        {
            kryptonComboBoxDV.SelectedIndex = -1;
            kryptonComboBoxDV.Items.Clear();
        }

        /// <summary>
        /// Full refresh after ribbon options change. The shared data logic is reset before it is
        /// updated, the statistics table is built before the histogram, and the extra distribution
        /// columns and decimal format are applied last so they cover the new table.
        /// </summary>
        private void UpdateContext()
        {
            Cursor.Current = Cursors.WaitCursor;
            ResetComboBoxDVControls();
            m_dataLogic.ResetMemberVariables();
            m_dataLogic.UpdateMemberVariables();
            FillDependentVariablesComboBoxControl();
            if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName.Length > 0)
            {
                // Setting the item fires kryptonComboBoxDV_SelectedIndexChanged, but the name
                // already matches the ribbon options, so that handler changes nothing and no
                // second refresh starts.
                kryptonComboBoxDV.SelectedItem = ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName;
            }
            labelObservations.Text = "Observations: " + m_dataLogic.PointCount.ToString();

            UpdateBoxPlot();
            UpdateBoxPlotSettings();
            UpdateStatisticsDataGridView();
            UpdateHistogram();
            // The chart's bin count is read after it refreshes and is shown under the guard flag,
            // so the text change is not treated as a typed Custom value.
            m_previousBin = myHistogramChart.Bins;
            m_binsOptionChanging = true;
            SetHistogramBin(m_previousBin);
            m_binsOptionChanging = false;
            // Adds the LogNormal, Normal and Triangular columns to the table now bound to the grid
            // and lets the histogram fill them.
            AddDistributionGridData();
            GlobalDefinitions.ApplyDataFormat(kryptonDataGridViewDataTabStat, ApplicationSpace.ApplicationOptions.Decimal);
            HandleCheckBoxStates();
            ShowHideControls();
        }

        /// <summary>
        /// The grid is hidden when no column is selected; the dependent-variable combo is enabled
        /// only for the All or NonText grid option and only in a licensed session.
        /// </summary>
        private void ShowHideControls()
        {
            if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName == String.Empty)
            {
                kryptonDataGridViewDataTabStat.Visible = false;
            }
            else
            {
                kryptonDataGridViewDataTabStat.Visible = true;
            }

            if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.DataGridViewOption == GlobalDefinitions.DataGridViewOption.All ||
                ApplicationSpace.Workspace.RibbonBarHomeTabOptions.DataGridViewOption == GlobalDefinitions.DataGridViewOption.NonText)
            {
                if (ApplicationSpace.IsLicensed)
                {
                    this.kryptonComboBoxDV.Enabled = true;
                }
                else
                {
                    this.kryptonComboBoxDV.Enabled = false;
                }
            }
            else
            {
                kryptonComboBoxDV.Enabled = false;
            }
        }

        /// <summary>
        /// Lists only the column names the project gives through
        /// CompletedNotAllSameNumericColumnList.
        /// </summary>
        private void FillDependentVariablesComboBoxControl()
        {
            kryptonComboBoxDV.Items.Clear();
            foreach (String sDVColumnName in ApplicationSpace.Workspace.Project.CompletedNotAllSameNumericColumnList)
            {
                kryptonComboBoxDV.Items.Add(sDVColumnName);
            }
        }

        /// <summary>
        /// Copies check state and enabled state from the histogram: the sample box follows the
        /// CDFData series in CDF mode and the Histogram series otherwise, and the other boxes map
        /// one to one. Setting Checked fires the CheckedChanged handlers, which write the same
        /// value back to the chart.
        /// </summary>
        private void HandleCheckBoxStates()
        {
            if (myHistogramChart.CDFMode == true)
            {
                checkSample.Checked = myHistogramChart.GetCheckBoxChecked(MyHistogramChartUserControl.DistributionType.CDFData);
                checkSample.Enabled = myHistogramChart.GetCheckBoxEnabled(MyHistogramChartUserControl.DistributionType.CDFData);
            }
            else
            {
                checkSample.Checked = myHistogramChart.GetCheckBoxChecked(MyHistogramChartUserControl.DistributionType.Histogram);
                checkSample.Enabled = myHistogramChart.GetCheckBoxEnabled(MyHistogramChartUserControl.DistributionType.Histogram);
            }
            checkLogNormal.Checked = myHistogramChart.GetCheckBoxChecked(MyHistogramChartUserControl.DistributionType.LogNormal);
            checkLogNormal.Enabled = myHistogramChart.GetCheckBoxEnabled(MyHistogramChartUserControl.DistributionType.LogNormal);
            checkTriangular.Checked = myHistogramChart.GetCheckBoxChecked(MyHistogramChartUserControl.DistributionType.Triangular);
            checkTriangular.Enabled = myHistogramChart.GetCheckBoxEnabled(MyHistogramChartUserControl.DistributionType.Triangular);

            checkNormal.Checked = myHistogramChart.GetCheckBoxChecked(MyHistogramChartUserControl.DistributionType.Normal);
            checkNormal.Enabled = myHistogramChart.GetCheckBoxEnabled(MyHistogramChartUserControl.DistributionType.Normal);
        }

        private void UpdateBoxPlot()
        {
            myBoxPlotDataChart.UpdateContext();
        }

        /// <summary>
        /// The whisker list is filled only once, when it is empty; the kept index (0 if never set)
        /// is restored, which fires the whisker handler and redraws the box plot.
        /// </summary>
        private void UpdateBoxPlotSettings()
        {
            // Populate drop-down list
            if (kryptonComboWPercentiles.Items.Count == 0)
            {
                kryptonComboWPercentiles.Items.AddRange(m_whiskerOptions);

                if (m_whiskerSelectedIndex == -1)
                {
                    m_whiskerSelectedIndex = 0;
                }

                kryptonComboWPercentiles.SelectedIndex = m_whiskerSelectedIndex;
            }
        }

        private void UpdateHistogram()
        {
            // The chart is flagged as having new data before it is asked to refresh.
            myHistogramChart.DataChanged = true;
            myHistogramChart.UpdateContext();
        }

        /// <summary>
        /// Recomputes the column arrays, then either clears the workspace table (no usable column)
        /// or runs the descriptive analysis on the matrix and stores the resulting statistics
        /// table.
        /// </summary>
        private void UpdateStatisticsDataGridView()
        {
            ResetMemberVariables();
            UpdateMemberVariables();
            if (m_sourceMatrix == null)
            {
                ApplicationSpace.Workspace.DistributionDataTable = null;
                return;
            }

            TPDotNetDll.Statistics.Analysis.CYVIZODescriptiveAnalysis sda = new TPDotNetDll.Statistics.Analysis.CYVIZODescriptiveAnalysis();

            sda.Learn(m_sourceMatrix.ToJagged());
            ApplicationSpace.Workspace.DistributionDataTable = GenerateStatDataTable(sda);
            // When the grid shows no rows, the settings splitter is moved to 60% of its height,
            // e.g. 347 pixels high gives 208.
            if (kryptonDataGridViewDataTabStat.DisplayedRowCount(true) == 0)
            {
                mySplitContainerDistributionFinderSettings.SplitterDistance = (int)(mySplitContainerDistributionFinderSettings.Size.Height * 0.6);
            }
        }

        /// <summary>
        /// Each column is added only if missing, since DataTable throws on a duplicate column name
        /// and this runs on every refresh; the table is passed by ref for the histogram to fill.
        /// </summary>
        private void AddDistributionGridData()
        {
            DataTable curDataTable = (DataTable)kryptonDataGridViewDataTabStat.DataSource;
            if (curDataTable != null)
            {
                if (curDataTable.Columns.IndexOf("LogNormal") < 0)
                {
                    curDataTable.Columns.Add("LogNormal", typeof(double));
                }
                if (curDataTable.Columns.IndexOf("Normal") < 0)
                {
                    curDataTable.Columns.Add("Normal", typeof(double));
                }
                if (curDataTable.Columns.IndexOf("Triangular") < 0)
                {
                    curDataTable.Columns.Add("Triangular", typeof(double));
                }

                myHistogramChart.PopulateGridData(ref curDataTable);
            }
        }

        /// <summary>
        /// Restores the cell selection a finding saved for this grid, matched by grid name; it does
        /// nothing when the grid is unbound, has no entry, or the entry is null.
        /// </summary>
        private void PushFindingToDataGridControl()
        {
            var findingContent = ApplicationSpace.Workspace.FindingContent;
            if (kryptonDataGridViewDataTabStat.DataSource == null)
            {
                return;
            }

            if (!findingContent.DataGridViewControlDict.ContainsKey(kryptonDataGridViewDataTabStat.Name))
            {
                return;
            }

            DataGridViewControl drgViewControl = findingContent.DataGridViewControlDict[kryptonDataGridViewDataTabStat.Name];
            if (drgViewControl == null)
            {
                return;
            }

            kryptonDataGridViewDataTabStat.ClearSelection();
            foreach (DataGridViewControl.SelectedCellClass selectedClass in drgViewControl.SelectedCells)
            {
                DataGridViewCell dgvCell = null;

                // An entry with an index but no column name gets its name from the grid's column
                // at that index, and the name is written into the stored entry.
                if (selectedClass.ColumnName == String.Empty &&
                    selectedClass.ColumnIndex != -1 &&
                    kryptonDataGridViewDataTabStat.Columns.Count > selectedClass.ColumnIndex)
                {
                    selectedClass.ColumnName = kryptonDataGridViewDataTabStat.Columns[selectedClass.ColumnIndex].Name;
                }

                if (kryptonDataGridViewDataTabStat.Columns.Contains(selectedClass.ColumnName))
                {
                    // A row index out of range throws from the Rows indexer; it is caught so that
                    // cell is just skipped.
                    try
                    {
                        dgvCell = kryptonDataGridViewDataTabStat.Rows[selectedClass.RowIndex].Cells[selectedClass.ColumnName];
                    }
                    catch
                    {
                        // Do nothing
                    }

                    if (dgvCell != null)
                    {
                        dgvCell.Selected = true;
                    }
                }
            }
        }

        /// <summary>
        /// Leaves the arrays as they are and unbinds the grid when there is no data table or
        /// selected column, the column is missing, or its type is not a float type; otherwise the
        /// engine builds the matrix and its sorted values.
        /// </summary>
        private void UpdateMemberVariables()
        {
            // Update member variables
            DataTable sourceDataTable = ApplicationSpace.Workspace.DataGridDataTable;
            if (sourceDataTable == null || 
                ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName == String.Empty ||
                !sourceDataTable.Columns.Contains(ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName))
            {
                kryptonDataGridViewDataTabStat.DataSource = null;
                return;
            }

            Type type = sourceDataTable.Columns[ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName].DataType;
            if (GlobalDefinitions.IsFloatType(type) == false)
            {
                kryptonDataGridViewDataTabStat.DataSource = null;
                return;
            }

            m_sourceMatrix = ApplicationSpace.Workspace.DistributionEngine.GetSourceMatrix(sourceDataTable, ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName);
            m_sortedOneDimensionalArray = ApplicationSpace.Workspace.DistributionEngine.GetSortedOneDimensionalArray(m_sourceMatrix);
        }

        private void ResetMemberVariables()
        {
            m_sourceMatrix = null;
            m_sortedOneDimensionalArray = null;
        }

        /// <summary>
        /// Returns an empty table with no columns when the analysis has no measures. Otherwise rows
        /// get a "Statistics" name and a "Data" value; the "Standard Deviation" text and both
        /// column names are looked up by the finding handlers, SelectCell and CanCreateFinding.
        /// </summary>
        private DataTable GenerateStatDataTable(CYVIZODescriptiveAnalysis sda)
        {
            DataTable dataTable = new DataTable();

            if (sda.GetMeasuresCount() > 0)
            {
                // Create columns
                dataTable.Columns.Add("Statistics", typeof(string));
                dataTable.Columns.Add("Data", typeof(double));
                Dictionary<String, double> dictHour = new Dictionary<String, double>
                                                      {
                                                          { "Min", sda.Min },
                                                          { "Max", sda.Max },
                                                          { "25%", GetValueByPercentage(0.25) },
                                                          { "75%", GetValueByPercentage(0.75) },
                                                          { "Mean", sda.Mean },                                                          
                                                          { "Median", sda.Median },
                                                          { "Mode", sda.Mode  },
                                                          { "Standard Deviation", sda.StandardDeviation },
                                                          { "Coefficient of Variation", GlobalDefinitions.GetCoefficientOfVariation(sda.StandardDeviation, sda.Mean) }                                                          
                                                      };
                foreach (var item in dictHour)
                {
                    dataTable.Rows.Add(item.Key, item.Value);
                }
            }
            return dataTable;
        }

        /// <summary>
        /// Percentile by linear interpolation on a 1-based rank p*(n-1)+1. For [1,2,3,4] and p =
        /// 0.25: rank 1.75, intRank 1, fraction 0.75, giving 1 + 0.75*(2-1) = 1.75. For p below 1,
        /// intRank is at most n-1, so both indices read are in range.
        /// </summary>
        double GetValueByPercentage(double percentage)
        {
            if (m_sortedOneDimensionalArray == null)
            {
                return 0;
            }

            int n = m_sortedOneDimensionalArray.Length;
            
            if (n == 0)
            {
                return 0;
            }
            else if (n == 1)
            {
                return m_sortedOneDimensionalArray[0];
            }            

            // Calculate the rank for the percentile
            double rank = percentage * (n - 1) + 1;
            int intRank = (int)rank;
            double fractionalPart = rank - intRank;

            // Interpolate between the two closest ranks
            return m_sortedOneDimensionalArray[intRank - 1] + fractionalPart * (m_sortedOneDimensionalArray[intRank] - m_sortedOneDimensionalArray[intRank - 1]);
        }

        #endregion Methods

        #region Event Handlers

        /// <summary>
        /// Public so SelectCell can call it. Any cell click marks this grid as last highlighted and
        /// restyles it; header clicks (negative index) stop there. A right click rebuilds the
        /// shared context menu, a left click selects the cell.
        /// </summary>
        public void kryptonDataGridViewDataTabStat_CellMouseDown(Object sender, DataGridViewCellMouseEventArgs e)
        {
            if (sender == null)
            {
                return;
            }

            KryptonDataGridView kryptonDataGridView = sender as KryptonDataGridView;
            GlobalDefinitions.SetLastHighlightedDGV("Distribution Finder", kryptonDataGridView);
            GlobalDefinitions.SetDataGridViewControlGridStylesInSingleControl(this, kryptonDataGridView);
            if ((e.RowIndex < 0) || (e.ColumnIndex < 0))
            {
                return;
            }

            if (e.Button == System.Windows.Forms.MouseButtons.Right)
            {
                // The menu strip is shared, so it is cleared to drop items left by an earlier
                // right click.
                ApplicationSpace.EvroRixMenuStrip.Items.Clear();
                if (CanCreateFinding(kryptonDataGridView) == true)
                {
                    if (ApplicationSpace.Workspace.IsReplacingFinding() == true)
                    {
                        ToolStripMenuItem replaceDataFindingMenuItem = new ToolStripMenuItem("Replace Data Finding");
                        replaceDataFindingMenuItem.Click += new System.EventHandler(this.mnuReplaceDataFinding_Click);
                        ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { replaceDataFindingMenuItem });
                    }
                    else
                    {
                        ToolStripMenuItem createDataFindingMenuItem = new ToolStripMenuItem("Create Data Finding");
                        createDataFindingMenuItem.Click += new System.EventHandler(this.mnuCreateDataFinding_Click);
                        ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { createDataFindingMenuItem });
                    }
                }

                ToolStripMenuItem toolStripMenuItemCopy = new ToolStripMenuItem("Copy");
                toolStripMenuItemCopy.Click += new System.EventHandler(this.mnuCopy_Click);
                ToolStripMenuItem toolStripMenuItemHdrCopy = new ToolStripMenuItem("Copy With Header");
                toolStripMenuItemHdrCopy.Click += new System.EventHandler(this.mnuCopyWithHeader_Click);
                ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { toolStripMenuItemCopy, toolStripMenuItemHdrCopy });

                // The menu is shown only when the application owner is EvroRix; otherwise the
                // items are built but not shown.
                if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
                {
                    Point posToShowMenuStrip = kryptonDataGridView.PointToClient(Cursor.Position);
                    ApplicationSpace.EvroRixMenuStrip.Show(kryptonDataGridView, posToShowMenuStrip);
                }
            }
            else
            {
                GlobalDefinitions.SelectDataGridViewCell(kryptonDataGridView, e.RowIndex, e.ColumnIndex, false);
            }
        }

        /// <summary>
        /// Needs exactly one selected cell. Builds the replacement content with the current
        /// finding's FindingId and Id, the cell value as a double and the standard deviation from
        /// its row, keeps it in m_newFindingContent, and opens the save form in Replace mode with a
        /// copy of the finding.
        /// </summary>
        private void mnuReplaceDataFinding_Click(Object sender, EventArgs e)
        {
            if (kryptonDataGridViewDataTabStat.SelectedCells.Count != 1)
            {
                return;
            }

            DataGridViewCell dgvCell = kryptonDataGridViewDataTabStat.SelectedCells[0];
            m_newFindingContent = new FindingContent(ApplicationSpace.Workspace.FindingContent.FindingId);
            m_newFindingContent.Id = ApplicationSpace.Workspace.FindingContent.Id;
            m_newFindingContent.Name = "Distribution" + " - " + ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName;
            m_newFindingContent.ColumnName = ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName;
            // The cast expects a double, which holds for the "Data" column of the statistics
            // table.
            m_newFindingContent.Value = (double)dgvCell.Value;
            m_newFindingContent.Method = GlobalDefinitions.FindingMethodDict[GlobalDefinitions.FindingMethodEnum.Distribution];
            m_newFindingContent.Type = dgvCell.OwningRow.Cells["Statistics"].FormattedValue.ToString();
            m_newFindingContent.RSquare = null;
            DataGridViewRow row = GlobalDefinitions.GetRow(kryptonDataGridViewDataTabStat, "Statistics", "Standard Deviation");
            if (row == null)
            {
                throw new Exception("Missing Standard Deviation Row!!!");
            }

            m_newFindingContent.StdEOrStdD = (double)row.Cells["Data"].Value;

            ApplicationSpace.SaveFindingForm.Finding = ApplicationSpace.Workspace.GetFinding(m_newFindingContent.FindingId).Copy();
            ApplicationSpace.SaveFindingForm.FindingContent = m_newFindingContent;
            ApplicationSpace.SaveFindingForm.FindingActionEnum = GlobalDefinitions.FindingActionEnum.Replace;
            ApplicationSpace.SaveFindingForm.CurrentControl = GlobalDefinitions.ApplicationControls.DistributionFinder;
            ApplicationSpace.SaveFindingForm.ShowDialog();
        }

        /// <summary>
        /// Needs exactly one selected cell. Builds a new content for a new or existing finding,
        /// whose Id is replaced by the ribbon's FindingId when one is set, and opens the save form
        /// in Create mode; saving continues in SaveFindingForm_OnSaveFindingFormButtonClicked.
        /// </summary>
        private void mnuCreateDataFinding_Click(Object sender, EventArgs e)
        {
            if (kryptonDataGridViewDataTabStat.SelectedCells.Count != 1)
            {
                return;
            }

            DataGridViewCell dgvCell = kryptonDataGridViewDataTabStat.SelectedCells[0];
            Finding finding = ApplicationSpace.Workspace.GetNewOrExistingCostObjectFinding();
            if (ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions.FindingId != Guid.Empty)
            {
                finding.Id = ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions.FindingId;
            }

            FindingContent findingContent = new FindingContent(finding.Id);
            findingContent.Name = "Distribution" + " - " + ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName;
            findingContent.ColumnName = ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName;
            findingContent.Value = (double)dgvCell.Value;
            findingContent.Method = GlobalDefinitions.FindingMethodDict[GlobalDefinitions.FindingMethodEnum.Distribution];
            findingContent.Type = dgvCell.OwningRow.Cells["Statistics"].FormattedValue.ToString();
            findingContent.RSquare = null;
            DataGridViewRow row = GlobalDefinitions.GetRow(kryptonDataGridViewDataTabStat, "Statistics", "Standard Deviation");
            if (row == null)
            {
                throw new Exception("Missing Standard Deviation Row!!!");
            }

            findingContent.StdEOrStdD = (double)row.Cells["Data"].Value;
            ApplicationSpace.SaveFindingForm.Finding = finding;
            ApplicationSpace.SaveFindingForm.FindingContent = findingContent;
            ApplicationSpace.SaveFindingForm.FindingActionEnum = GlobalDefinitions.FindingActionEnum.Create;
            ApplicationSpace.SaveFindingForm.CurrentControl = GlobalDefinitions.ApplicationControls.DistributionFinder;
            ApplicationSpace.SaveFindingForm.ShowDialog();
        }

        private void mnuCopy_Click(Object sender, EventArgs e)
        {
            GlobalDefinitions.CopyDataGridViewToClipboard(kryptonDataGridViewDataTabStat, DataGridViewClipboardCopyMode.EnableWithoutHeaderText);
        }

        private void mnuCopyWithHeader_Click(Object sender, EventArgs e)
        {
            GlobalDefinitions.CopyDataGridViewToClipboard(kryptonDataGridViewDataTabStat, DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText);
        }

        /// <summary>
        /// Counts of zero or less are ignored. A typed count (no guard) goes to the chart and
        /// switches the bin option to Custom, whose handler returns at once; a guarded call only
        /// shows the text. OnBinsChanged runs in both cases.
        /// </summary>
        private void SetHistogramBin(int bins)
        {
            if (bins > 0)
            {
                kryptonHistogramBin.Text = bins.ToString();
                if (m_binsOptionChanging == false)
                {
                    myHistogramChart.Bins = bins;
                    comboBinOptions.SelectedIndex = 0;
                    myHistogramChart.BinsOptions = comboBinOptions.SelectedIndex;
                }

                myHistogramChart.OnBinsChanged();
            }
        }

        /// <summary>
        /// The bin controls are hidden in CDF mode. When shown, each fit box takes its state from
        /// the chart, and a box that is checked but disabled is enabled so the user can uncheck it.
        /// </summary>
        private void ToggleHistogramControls(bool flag, bool bCDF)
        {
            myHistogramChart.Visible = flag;
            kryptonLabelBins.Visible = (flag && !bCDF);
            kryptonHistogramBin.Visible = (flag && !bCDF);
            comboBinOptions.Visible = (flag && !bCDF);
            checkSample.Visible = flag;
            checkLogNormal.Visible = flag;
            checkNormal.Visible = flag;
            checkTriangular.Visible = flag;
            if (flag == true)
            {
                checkSample.Checked = ((bCDF == true) ? myHistogramChart.GetCheckBoxChecked(MyHistogramChartUserControl.DistributionType.CDFData) : myHistogramChart.GetCheckBoxChecked(MyHistogramChartUserControl.DistributionType.Histogram));
                checkLogNormal.Checked = myHistogramChart.GetCheckBoxChecked(MyHistogramChartUserControl.DistributionType.LogNormal);
                if ((checkLogNormal.Checked == true) && (checkLogNormal.Enabled == false))
                {
                    checkLogNormal.Enabled = true;
                }

                checkNormal.Checked = myHistogramChart.GetCheckBoxChecked(MyHistogramChartUserControl.DistributionType.Normal);
                if ((checkNormal.Checked == true) && (checkNormal.Enabled == false))
                {
                    checkNormal.Enabled = true;
                }

                checkTriangular.Checked = myHistogramChart.GetCheckBoxChecked(MyHistogramChartUserControl.DistributionType.Triangular);
                if ((checkTriangular.Checked == true) && (checkTriangular.Enabled == false))
                {
                    checkTriangular.Enabled = true;
                }
            }
        }

        private void ToggleBoxPlotControls(bool flag)
        {
            myBoxPlotDataChart.Visible = flag;
            kryptonLabelWPercentiles.Visible = flag;
            kryptonComboWPercentiles.Visible = flag;
            kryptonButtonFilterOutliers.Visible = flag;
        }

        /// <summary>
        /// CDFMode is set before the controls are toggled so the sample box reads the right series;
        /// its caption becomes "Data" for CDF and "Histogram" otherwise. HandleCheckBoxStates runs
        /// last to sync enabled states.
        /// </summary>
        private void kryptonComboDistributionChartType_SelectedIndexChanged(Object sender, EventArgs e)
        {
            String chartType = kryptonComboDistributionChartType.SelectedItem.ToString();
            String dataBin = "Histogram";
            bool bCDF = (chartType == "CDF");
            if (bCDF == true)
            {
                dataBin = "Data";
            }
            if ((chartType == "Histogram") || (bCDF == true))
            {
                myHistogramChart.CDFMode = bCDF;
                checkSample.Text = dataBin;
                ToggleHistogramControls(true, bCDF);
                ToggleBoxPlotControls(false);
            }
            else
            {
                ToggleBoxPlotControls(true);
                ToggleHistogramControls(false, false);
            }

            HandleCheckBoxStates();
        }

        /// <summary>
        /// A typed count is applied only when not guarded, not empty, an integer, and within
        /// 2..BinsMax: "1" is ignored, while "12" with BinsMax 20 is applied and kept as the
        /// previous bin.
        /// </summary>
        private void kryptonHistogramBin_TextChanged(Object sender, EventArgs e)
        {
            if (m_binsOptionChanging == true)
            {
                return;
            }

            if (kryptonHistogramBin.Text == String.Empty)
            {
                return;
            }

            int bins;
            if (!Int32.TryParse(kryptonHistogramBin.Text, out bins))
            {
                return;
            }

            if (bins < 2 || bins > myHistogramChart.BinsMax)
            {
                return;
            }

            SetHistogramBin(bins);
            m_previousBin = bins;
        }

        private void kryptonComboWPercentiles_SelectedIndexChanged(Object sender, EventArgs e)
        {
            m_whiskerSelectedIndex = kryptonComboWPercentiles.SelectedIndex;
            // Index 0 gives a whisker percentile of 15, index 1 gives 10, index 2 gives 5.
            myBoxPlotDataChart.WhiskerPercentile = (3 - kryptonComboWPercentiles.SelectedIndex) * 5;
            myBoxPlotDataChart.UpdateStatChart();
        }

        /// <summary>
        /// Sends outlier bounds to the workspace. Index 0 gives min 0.15 and max 0.85, and the
        /// values at those percentiles become Minimum and Maximum. The options are reset first, and
        /// with no selected column the column of the first selected main-grid cell is used.
        /// </summary>
        public void kryptonButtonFilterOutliers_Click(Object sender, EventArgs e)
        {
            if (m_sortedOneDimensionalArray == null || m_sortedOneDimensionalArray.Length == 0)
            {
                return;
            }

            double min = (3 - kryptonComboWPercentiles.SelectedIndex) * 5 / 100.0;
            double max = 1 - min;
            double minVal = GetValueByPercentage(min);
            double maxVal = GetValueByPercentage(max);

            ApplicationSpace.Workspace.DistributionFinderOptions.SetDefault();
            if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName == String.Empty)
            {
                int columnIndexFromMouseUp = ApplicationSpace.MainDataGridUserControl.GetDataGridView().SelectedCells[0].ColumnIndex;
                String columnName = ApplicationSpace.MainDataGridUserControl.GetDataGridView().Columns[columnIndexFromMouseUp].Name;
                ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName = columnName;
            }

            ApplicationSpace.Workspace.DistributionFinderOptions.SelectedColumnName = ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName;
            ApplicationSpace.Workspace.DistributionFinderOptions.Minimum = minVal;
            ApplicationSpace.Workspace.DistributionFinderOptions.Maximum = maxVal;
            // The options object is assigned back to itself so its property setter runs again with
            // the new values.
            ApplicationSpace.Workspace.DistributionFinderOptions = ApplicationSpace.Workspace.DistributionFinderOptions;
        }

        /// <summary>
        /// The sample box drives the CDFData series in CDF mode and the Histogram series otherwise.
        /// </summary>
        private void checkSample_CheckedChanged(Object sender, EventArgs e)
        {
            if (myHistogramChart.CDFMode == true)
            {
                myHistogramChart.SetCheckBoxChecked(MyHistogramChartUserControl.DistributionType.CDFData, checkSample.Checked);
            }
            else
            {
                myHistogramChart.SetCheckBoxChecked(MyHistogramChartUserControl.DistributionType.Histogram, checkSample.Checked);
            }
        }

        private void checkLogNormal_CheckedChanged(Object sender, EventArgs e)
        {
            myHistogramChart.SetCheckBoxChecked(MyHistogramChartUserControl.DistributionType.LogNormal, checkLogNormal.Checked);
        }

        private void checkNormal_CheckedChanged(Object sender, EventArgs e)
        {
            myHistogramChart.SetCheckBoxChecked(MyHistogramChartUserControl.DistributionType.Normal, checkNormal.Checked);
        }

        private void checkTriangular_CheckedChanged(Object sender, EventArgs e)
        {
            myHistogramChart.SetCheckBoxChecked(MyHistogramChartUserControl.DistributionType.Triangular, checkTriangular.Checked);
        }

        /// <summary>
        /// Custom (index 0) is ignored because SetHistogramBin selects it after a typed count.
        /// Other rules set BinsOptions, read the chart's Bins back and show it under the guard flag
        /// so it is not treated as Custom.
        /// </summary>
        private void comboBinOptions_SelectedIndexChanged(Object sender, EventArgs e)
        {
            if (comboBinOptions.SelectedIndex == 0)
            {
                return;
            }

            m_binsOptionChanging = true;
            myHistogramChart.BinsOptions = comboBinOptions.SelectedIndex;
            SetHistogramBin(myHistogramChart.Bins);
            m_binsOptionChanging = false;
        }

        private void kryptonDataGridViewDataTabStat_KeyDown(Object sender, KeyEventArgs e)
        {
            GlobalDefinitions.CtrlCPressed((KryptonDataGridView)sender);
        }

        /// <summary>
        /// Null items come from clearing the list and are ignored. Options are written only when
        /// the name differs, and the self-assignment runs the setter so the change spreads, as in
        /// the filter handler.
        /// </summary>
        private void kryptonComboBoxDV_SelectedIndexChanged(Object sender, EventArgs e)
        {
            if (kryptonComboBoxDV.SelectedItem == null)
            {
                return;
            }

            Cursor.Current = Cursors.WaitCursor;
            String currentColumnName = kryptonComboBoxDV.SelectedItem.ToString();
            if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName != currentColumnName)
            {
                ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName = currentColumnName;
                ApplicationSpace.Workspace.RibbonBarHomeTabOptions = ApplicationSpace.Workspace.RibbonBarHomeTabOptions;
            }
        }

        /// <summary>
        /// SelectionChangeCommitted fires only on a user choice, so the selected row id is cleared
        /// only then and not during refreshes.
        /// </summary>
        private void kryptonComboBoxDV_SelectionChangeCommitted(Object sender, EventArgs e)
        {
            ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedRowId = Guid.Empty;
        }

        /// <summary>
        /// Entering the grid re-evaluates whether the ribbon's create-finding button can be
        /// enabled.
        /// </summary>
        private void kryptonDataGridViewDataTabStat_Enter(Object sender, EventArgs e)
        {
            KryptonDataGridView kryptonDataGridView = sender as KryptonDataGridView;
            EnableCreateFindingIfPossible(kryptonDataGridView);
        }

        /// <summary>
        /// Leaving the grid disables the ribbon button and assigns the options back through the
        /// setter.
        /// </summary>
        private void kryptonDataGridViewDataTabStat_Leave(Object sender, EventArgs e)
        {
            if (ApplicationSpace.Workspace != null)
            {
                ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions.CreateFindingButtonEnabled = false;
                ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions = ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions;
            }
        }

        private void EnableCreateFindingIfPossible(KryptonDataGridView kdgv)
        {
            bool createFindingButtonEnabled = CanCreateFinding(kdgv);
            ApplicationSpace.Workspace.EnableDisableCreateFindingButton(createFindingButtonEnabled);
        }

        /// <summary>
        /// True only with a license, outside the transactional view, when the column allows
        /// findings, and with exactly one selected cell in "Data" that parses to a number that is
        /// not NaN. A Data cell holding 12.5 passes; a "Statistics" cell or two selected cells
        /// (empty name) fail.
        /// </summary>
        private bool CanCreateFinding(KryptonDataGridView kdgv)
        {
            if (kdgv == null || ApplicationSpace.IsLicensed == false || ApplicationSpace.ApplicationState == GlobalDefinitions.ApplicationState.TransactionalView)
            {
                return false;
            }

            if (GlobalDefinitions.CanCreateFindingOnDependentVariableColumn() == false)
            {
                return false;
            }

            int selectedCellsCount = kdgv.GetCellCount(DataGridViewElementStates.Selected);
            int colIndex = -1;
            String colName = String.Empty;
            String cellValue = String.Empty;
            if (selectedCellsCount == 1)
            {
                colIndex = kdgv.SelectedCells[0].ColumnIndex;
                colName = kdgv.Columns[colIndex].Name;
                if (kdgv.SelectedCells[0].Value != null)
                {
                    cellValue = kdgv.SelectedCells[0].Value.ToString();
                }
            }

            Double val;
            bool isNumeric = Double.TryParse(cellValue, out val);
            if (colName == "Data" && cellValue != String.Empty && isNumeric && !Double.IsNaN(val))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Mouse up re-evaluates the create-finding button after the selection has changed.
        /// </summary>
        public void kryptonDataGridViewDataTabStat_CellMouseUp(Object sender, DataGridViewCellMouseEventArgs e)
        {
            KryptonDataGridView kryptonDataGridView = sender as KryptonDataGridView;
            EnableCreateFindingIfPossible(kryptonDataGridView);
        }

        /// <summary>
        /// A column header click reapplies the decimal setting to the grid.
        /// </summary>
        private void kryptonDataGridViewDataTabStat_ColumnHeaderMouseClick(Object sender, DataGridViewCellMouseEventArgs e)
        {
            GlobalDefinitions.ApplyDataFormat(kryptonDataGridViewDataTabStat, ApplicationSpace.ApplicationOptions.Decimal);
        }

        #endregion Event Handlers

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Layout: an outer split with the dependent-variable pane on the left, an inner split with
        /// both charts docked in Panel1 (visibility picks one) and the statistics header group in
        /// Panel2, which is split again into the grid and the settings group.
        /// </summary>
        private void InitializeComponent()
        {
            this.mySplitContainerDistributionFinder = new EvroRix.MySplitContainer();
            this.kryptonHeaderGroupLeftPane = new Krypton.Toolkit.KryptonHeaderGroup();
            this.buttonSpecHeaderGroupLeftPane = new Krypton.Toolkit.ButtonSpecHeaderGroup();
            this.kryptonPanelLeftPane = new Krypton.Toolkit.KryptonPanel();
            this.tableLayoutPanelLeft = new System.Windows.Forms.TableLayoutPanel();
            this.kryptonLabelDV = new Krypton.Toolkit.KryptonLabel();
            this.kryptonComboBoxDV = new Krypton.Toolkit.KryptonComboBox();
            this.mySplitContainerChartAndStatistics = new EvroRix.MySplitContainer();
            this.myHistogramChart = new EvroRix.MyHistogramChartUserControl();
            this.myBoxPlotDataChart = new EvroRix.MyBoxPlotUserControl();
            this.kryptonHeaderGroupRightPane = new Krypton.Toolkit.KryptonHeaderGroup();
            this.buttonSpecHeaderGroupRightPane = new Krypton.Toolkit.ButtonSpecHeaderGroup();
            this.mySplitContainerDistributionFinderSettings = new EvroRix.MySplitContainer();
            this.tableLayoutPanelRight = new System.Windows.Forms.TableLayoutPanel();
            this.kryptonDataGridViewDataTabStat = new Krypton.Toolkit.KryptonDataGridView();
            this.labelObservations = new Krypton.Toolkit.KryptonLabel();
            this.kryptonLabelDistChartType = new Krypton.Toolkit.KryptonLabel();
            this.kryptonComboDistributionChartType = new Krypton.Toolkit.KryptonComboBox();
            this.distributionConfigGroup = new Krypton.Toolkit.KryptonGroupBox();
            this.checkSample = new Krypton.Toolkit.KryptonCheckBox();
            this.comboBinOptions = new Krypton.Toolkit.KryptonComboBox();
            this.kryptonButtonFilterOutliers = new Krypton.Toolkit.KryptonButton();
            this.checkTriangular = new Krypton.Toolkit.KryptonCheckBox();
            this.checkNormal = new Krypton.Toolkit.KryptonCheckBox();
            this.checkLogNormal = new Krypton.Toolkit.KryptonCheckBox();
            this.kryptonComboWPercentiles = new Krypton.Toolkit.KryptonComboBox();
            this.kryptonLabelWPercentiles = new Krypton.Toolkit.KryptonLabel();
            this.kryptonHistogramBin = new Krypton.Toolkit.KryptonTextBox();
            this.kryptonLabelBins = new Krypton.Toolkit.KryptonLabel();
            ((System.ComponentModel.ISupportInitialize)(this.mySplitContainerDistributionFinder)).BeginInit();
            this.mySplitContainerDistributionFinder.Panel1.SuspendLayout();
            this.mySplitContainerDistributionFinder.Panel2.SuspendLayout();
            this.mySplitContainerDistributionFinder.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupLeftPane)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupLeftPane.Panel)).BeginInit();
            this.kryptonHeaderGroupLeftPane.Panel.SuspendLayout();
            this.kryptonHeaderGroupLeftPane.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonPanelLeftPane)).BeginInit();
            this.kryptonPanelLeftPane.SuspendLayout();
            this.tableLayoutPanelLeft.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonComboBoxDV)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.mySplitContainerChartAndStatistics)).BeginInit();
            this.mySplitContainerChartAndStatistics.Panel1.SuspendLayout();
            this.mySplitContainerChartAndStatistics.Panel2.SuspendLayout();
            this.mySplitContainerChartAndStatistics.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupRightPane)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupRightPane.Panel)).BeginInit();
            this.kryptonHeaderGroupRightPane.Panel.SuspendLayout();
            this.kryptonHeaderGroupRightPane.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mySplitContainerDistributionFinderSettings)).BeginInit();
            this.mySplitContainerDistributionFinderSettings.Panel1.SuspendLayout();
            this.mySplitContainerDistributionFinderSettings.Panel2.SuspendLayout();
            this.mySplitContainerDistributionFinderSettings.SuspendLayout();
            this.tableLayoutPanelRight.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonDataGridViewDataTabStat)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonComboDistributionChartType)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.distributionConfigGroup)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.distributionConfigGroup.Panel)).BeginInit();
            this.distributionConfigGroup.Panel.SuspendLayout();
            this.distributionConfigGroup.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.comboBinOptions)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonComboWPercentiles)).BeginInit();
            this.SuspendLayout();
            // 
            // mySplitContainerDistributionFinder
            // 
            this.mySplitContainerDistributionFinder.Cursor = System.Windows.Forms.Cursors.Default;
            this.mySplitContainerDistributionFinder.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mySplitContainerDistributionFinder.Location = new System.Drawing.Point(0, 0);
            this.mySplitContainerDistributionFinder.Name = "mySplitContainerDistributionFinder";
            // 
            // mySplitContainerDistributionFinder.Panel1
            // 
            this.mySplitContainerDistributionFinder.Panel1.Controls.Add(this.kryptonHeaderGroupLeftPane);
            // 
            // mySplitContainerDistributionFinder.Panel2
            // 
            this.mySplitContainerDistributionFinder.Panel2.Controls.Add(this.mySplitContainerChartAndStatistics);
            this.mySplitContainerDistributionFinder.Size = new System.Drawing.Size(1107, 369);
            this.mySplitContainerDistributionFinder.SplitterDistance = 276;
            this.mySplitContainerDistributionFinder.TabIndex = 2;
            // 
            // kryptonHeaderGroupLeftPane
            // 
            this.kryptonHeaderGroupLeftPane.ButtonSpecs.AddRange(new Krypton.Toolkit.ButtonSpecHeaderGroup[] {
            this.buttonSpecHeaderGroupLeftPane});
            this.kryptonHeaderGroupLeftPane.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonHeaderGroupLeftPane.HeaderVisibleSecondary = false;
            this.kryptonHeaderGroupLeftPane.Location = new System.Drawing.Point(0, 0);
            this.kryptonHeaderGroupLeftPane.Name = "kryptonHeaderGroupLeftPane";
            // 
            // kryptonHeaderGroupLeftPane.Panel
            // 
            this.kryptonHeaderGroupLeftPane.Panel.Controls.Add(this.kryptonPanelLeftPane);
            this.kryptonHeaderGroupLeftPane.Size = new System.Drawing.Size(276, 369);
            this.kryptonHeaderGroupLeftPane.StateCommon.HeaderPrimary.Content.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.kryptonHeaderGroupLeftPane.TabIndex = 0;
            this.kryptonHeaderGroupLeftPane.ValuesPrimary.Heading = "Dependent Variables";
            this.kryptonHeaderGroupLeftPane.ValuesPrimary.Image = null;
            // 
            // buttonSpecHeaderGroupLeftPane
            // 
            this.buttonSpecHeaderGroupLeftPane.Type = Krypton.Toolkit.PaletteButtonSpecStyle.ArrowLeft;
            this.buttonSpecHeaderGroupLeftPane.UniqueName = "15ED6E0F51D04D70B1AB29150A8220BB";
            // 
            // kryptonPanelLeftPane
            // 
            this.kryptonPanelLeftPane.Controls.Add(this.tableLayoutPanelLeft);
            this.kryptonPanelLeftPane.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonPanelLeftPane.Location = new System.Drawing.Point(0, 0);
            this.kryptonPanelLeftPane.Name = "kryptonPanelLeftPane";
            this.kryptonPanelLeftPane.Size = new System.Drawing.Size(274, 347);
            this.kryptonPanelLeftPane.TabIndex = 0;
            // 
            // tableLayoutPanelLeft
            // 
            this.tableLayoutPanelLeft.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanelLeft.ColumnCount = 2;
            this.tableLayoutPanelLeft.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45F));
            this.tableLayoutPanelLeft.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55F));
            this.tableLayoutPanelLeft.Controls.Add(this.kryptonLabelDV, 0, 0);
            this.tableLayoutPanelLeft.Controls.Add(this.kryptonComboBoxDV, 1, 0);
            this.tableLayoutPanelLeft.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelLeft.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelLeft.Name = "tableLayoutPanelLeft";
            this.tableLayoutPanelLeft.RowCount = 1;
            this.tableLayoutPanelLeft.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelLeft.Size = new System.Drawing.Size(274, 347);
            this.tableLayoutPanelLeft.TabIndex = 6;
            // 
            // kryptonLabelDV
            // 
            this.kryptonLabelDV.Location = new System.Drawing.Point(0, 0);
            this.kryptonLabelDV.Margin = new System.Windows.Forms.Padding(0);
            this.kryptonLabelDV.Name = "kryptonLabelDV";
            this.kryptonLabelDV.Size = new System.Drawing.Size(113, 16);
            this.kryptonLabelDV.StateCommon.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.kryptonLabelDV.TabIndex = 4;
            this.kryptonLabelDV.Values.Text = "Dependent Variable:";
            // 
            // kryptonComboBoxDV
            // 
            this.kryptonComboBoxDV.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonComboBoxDV.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.kryptonComboBoxDV.DropDownWidth = 163;
            this.kryptonComboBoxDV.Enabled = false;
            this.kryptonComboBoxDV.Location = new System.Drawing.Point(123, 0);
            this.kryptonComboBoxDV.Margin = new System.Windows.Forms.Padding(0);
            this.kryptonComboBoxDV.Name = "kryptonComboBoxDV";
            this.kryptonComboBoxDV.Size = new System.Drawing.Size(151, 21);
            this.kryptonComboBoxDV.TabIndex = 5;
            this.kryptonComboBoxDV.SelectedIndexChanged += new System.EventHandler(this.kryptonComboBoxDV_SelectedIndexChanged);
            this.kryptonComboBoxDV.SelectionChangeCommitted += new System.EventHandler(this.kryptonComboBoxDV_SelectionChangeCommitted);
            // 
            // mySplitContainerChartAndStatistics
            // 
            this.mySplitContainerChartAndStatistics.Cursor = System.Windows.Forms.Cursors.Default;
            this.mySplitContainerChartAndStatistics.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mySplitContainerChartAndStatistics.Location = new System.Drawing.Point(0, 0);
            this.mySplitContainerChartAndStatistics.Name = "mySplitContainerChartAndStatistics";
            // 
            // mySplitContainerChartAndStatistics.Panel1
            // 
            this.mySplitContainerChartAndStatistics.Panel1.Controls.Add(this.myHistogramChart);
            this.mySplitContainerChartAndStatistics.Panel1.Controls.Add(this.myBoxPlotDataChart);
            // 
            // mySplitContainerChartAndStatistics.Panel2
            // 
            this.mySplitContainerChartAndStatistics.Panel2.Controls.Add(this.kryptonHeaderGroupRightPane);
            this.mySplitContainerChartAndStatistics.Size = new System.Drawing.Size(827, 369);
            this.mySplitContainerChartAndStatistics.SplitterDistance = 359;
            this.mySplitContainerChartAndStatistics.TabIndex = 1;
            // 
            // myHistogramChart
            // 
            this.myHistogramChart.BackColor = System.Drawing.Color.White;
            this.myHistogramChart.Bins = 0;
            this.myHistogramChart.CDFMode = false;
            this.myHistogramChart.Dock = System.Windows.Forms.DockStyle.Fill;
            this.myHistogramChart.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.myHistogramChart.Location = new System.Drawing.Point(0, 0);
            this.myHistogramChart.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.myHistogramChart.Name = "myHistogramChart";
            this.myHistogramChart.PageTitle = "";
            this.myHistogramChart.PostPaintCountOnChartElement = 0;
            this.myHistogramChart.Size = new System.Drawing.Size(359, 369);
            this.myHistogramChart.TabIndex = 1;
            // 
            // myBoxPlotDataChart
            // 
            this.myBoxPlotDataChart.BackColor = System.Drawing.Color.White;
            this.myBoxPlotDataChart.Dock = System.Windows.Forms.DockStyle.Fill;
            this.myBoxPlotDataChart.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.myBoxPlotDataChart.Location = new System.Drawing.Point(0, 0);
            this.myBoxPlotDataChart.Name = "myBoxPlotDataChart";
            this.myBoxPlotDataChart.PageTitle = "";
            this.myBoxPlotDataChart.PostPaintCountOnChartElement = 0;
            this.myBoxPlotDataChart.Size = new System.Drawing.Size(359, 369);
            this.myBoxPlotDataChart.TabIndex = 0;
            this.myBoxPlotDataChart.WhiskerPercentile = 0;
            // 
            // kryptonHeaderGroupRightPane
            // 
            this.kryptonHeaderGroupRightPane.ButtonSpecs.AddRange(new Krypton.Toolkit.ButtonSpecHeaderGroup[] {
            this.buttonSpecHeaderGroupRightPane});
            this.kryptonHeaderGroupRightPane.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonHeaderGroupRightPane.HeaderVisibleSecondary = false;
            this.kryptonHeaderGroupRightPane.Location = new System.Drawing.Point(0, 0);
            this.kryptonHeaderGroupRightPane.Name = "kryptonHeaderGroupRightPane";
            // 
            // kryptonHeaderGroupRightPane.Panel
            // 
            this.kryptonHeaderGroupRightPane.Panel.Controls.Add(this.mySplitContainerDistributionFinderSettings);
            this.kryptonHeaderGroupRightPane.Size = new System.Drawing.Size(464, 369);
            this.kryptonHeaderGroupRightPane.StateCommon.HeaderPrimary.Content.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.kryptonHeaderGroupRightPane.TabIndex = 4;
            this.kryptonHeaderGroupRightPane.ValuesPrimary.Heading = "Statistics";
            this.kryptonHeaderGroupRightPane.ValuesPrimary.Image = null;
            // 
            // buttonSpecHeaderGroupRightPane
            // 
            this.buttonSpecHeaderGroupRightPane.Type = Krypton.Toolkit.PaletteButtonSpecStyle.ArrowRight;
            this.buttonSpecHeaderGroupRightPane.UniqueName = "AF3E487EDD4D4FD3BEAFFB15BB8BB10B";
            // 
            // mySplitContainerDistributionFinderSettings
            // 
            this.mySplitContainerDistributionFinderSettings.Cursor = System.Windows.Forms.Cursors.Default;
            this.mySplitContainerDistributionFinderSettings.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mySplitContainerDistributionFinderSettings.Location = new System.Drawing.Point(0, 0);
            this.mySplitContainerDistributionFinderSettings.Name = "mySplitContainerDistributionFinderSettings";
            this.mySplitContainerDistributionFinderSettings.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // mySplitContainerDistributionFinderSettings.Panel1
            // 
            this.mySplitContainerDistributionFinderSettings.Panel1.Controls.Add(this.tableLayoutPanelRight);
            // 
            // mySplitContainerDistributionFinderSettings.Panel2
            // 
            this.mySplitContainerDistributionFinderSettings.Panel2.Controls.Add(this.distributionConfigGroup);
            this.mySplitContainerDistributionFinderSettings.Size = new System.Drawing.Size(462, 347);
            this.mySplitContainerDistributionFinderSettings.SplitterDistance = 210;
            this.mySplitContainerDistributionFinderSettings.TabIndex = 0;
            // 
            // tableLayoutPanelRight
            // 
            this.tableLayoutPanelRight.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanelRight.ColumnCount = 3;
            this.tableLayoutPanelRight.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tableLayoutPanelRight.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40F));
            this.tableLayoutPanelRight.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35F));
            this.tableLayoutPanelRight.Controls.Add(this.kryptonDataGridViewDataTabStat, 0, 1);
            this.tableLayoutPanelRight.Controls.Add(this.labelObservations, 2, 0);
            this.tableLayoutPanelRight.Controls.Add(this.kryptonLabelDistChartType, 0, 0);
            this.tableLayoutPanelRight.Controls.Add(this.kryptonComboDistributionChartType, 1, 0);
            this.tableLayoutPanelRight.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelRight.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelRight.Name = "tableLayoutPanelRight";
            this.tableLayoutPanelRight.RowCount = 2;
            this.tableLayoutPanelRight.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanelRight.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelRight.Size = new System.Drawing.Size(462, 210);
            this.tableLayoutPanelRight.TabIndex = 4;
            // 
            // kryptonDataGridViewDataTabStat
            // 
            this.kryptonDataGridViewDataTabStat.AllowUserToAddRows = false;
            this.kryptonDataGridViewDataTabStat.AllowUserToDeleteRows = false;
            this.kryptonDataGridViewDataTabStat.AllowUserToResizeRows = false;
            this.kryptonDataGridViewDataTabStat.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.kryptonDataGridViewDataTabStat.ColumnHeadersHeight = 30;
            this.tableLayoutPanelRight.SetColumnSpan(this.kryptonDataGridViewDataTabStat, 3);
            this.kryptonDataGridViewDataTabStat.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonDataGridViewDataTabStat.Location = new System.Drawing.Point(3, 33);
            this.kryptonDataGridViewDataTabStat.Name = "kryptonDataGridViewDataTabStat";
            this.kryptonDataGridViewDataTabStat.ReadOnly = true;
            this.kryptonDataGridViewDataTabStat.RowHeadersVisible = false;
            this.kryptonDataGridViewDataTabStat.Size = new System.Drawing.Size(456, 174);
            this.kryptonDataGridViewDataTabStat.TabIndex = 0;
            this.kryptonDataGridViewDataTabStat.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.kryptonDataGridViewDataTabStat_CellMouseDown);
            this.kryptonDataGridViewDataTabStat.CellMouseUp += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.kryptonDataGridViewDataTabStat_CellMouseUp);
            this.kryptonDataGridViewDataTabStat.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.kryptonDataGridViewDataTabStat_ColumnHeaderMouseClick);
            this.kryptonDataGridViewDataTabStat.Enter += new System.EventHandler(this.kryptonDataGridViewDataTabStat_Enter);
            this.kryptonDataGridViewDataTabStat.KeyDown += new System.Windows.Forms.KeyEventHandler(this.kryptonDataGridViewDataTabStat_KeyDown);
            this.kryptonDataGridViewDataTabStat.Leave += new System.EventHandler(this.kryptonDataGridViewDataTabStat_Leave);
            // 
            // labelObservations
            // 
            this.labelObservations.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.labelObservations.Location = new System.Drawing.Point(311, 5);
            this.labelObservations.Margin = new System.Windows.Forms.Padding(0);
            this.labelObservations.Name = "labelObservations";
            this.labelObservations.Size = new System.Drawing.Size(139, 20);
            this.labelObservations.TabIndex = 3;
            this.labelObservations.Values.Text = "Observations: __________";
            // 
            // kryptonLabelDistChartType
            // 
            this.kryptonLabelDistChartType.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.kryptonLabelDistChartType.Location = new System.Drawing.Point(21, 5);
            this.kryptonLabelDistChartType.Margin = new System.Windows.Forms.Padding(0);
            this.kryptonLabelDistChartType.Name = "kryptonLabelDistChartType";
            this.kryptonLabelDistChartType.Size = new System.Drawing.Size(72, 20);
            this.kryptonLabelDistChartType.TabIndex = 2;
            this.kryptonLabelDistChartType.Values.Text = "Chart Type:";
            // 
            // kryptonComboDistributionChartType
            // 
            this.kryptonComboDistributionChartType.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.kryptonComboDistributionChartType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.kryptonComboDistributionChartType.DropDownWidth = 140;
            this.kryptonComboDistributionChartType.Location = new System.Drawing.Point(115, 4);
            this.kryptonComboDistributionChartType.Margin = new System.Windows.Forms.Padding(0);
            this.kryptonComboDistributionChartType.Name = "kryptonComboDistributionChartType";
            this.kryptonComboDistributionChartType.Size = new System.Drawing.Size(184, 21);
            this.kryptonComboDistributionChartType.TabIndex = 1;
            this.kryptonComboDistributionChartType.SelectedIndexChanged += new System.EventHandler(this.kryptonComboDistributionChartType_SelectedIndexChanged);
            // 
            // distributionConfigGroup
            // 
            this.distributionConfigGroup.Dock = System.Windows.Forms.DockStyle.Fill;
            this.distributionConfigGroup.Location = new System.Drawing.Point(0, 0);
            this.distributionConfigGroup.Name = "distributionConfigGroup";
            // 
            // distributionConfigGroup.Panel
            // 
            this.distributionConfigGroup.Panel.Controls.Add(this.checkSample);
            this.distributionConfigGroup.Panel.Controls.Add(this.comboBinOptions);
            this.distributionConfigGroup.Panel.Controls.Add(this.kryptonButtonFilterOutliers);
            this.distributionConfigGroup.Panel.Controls.Add(this.checkTriangular);
            this.distributionConfigGroup.Panel.Controls.Add(this.checkNormal);
            this.distributionConfigGroup.Panel.Controls.Add(this.checkLogNormal);
            this.distributionConfigGroup.Panel.Controls.Add(this.kryptonComboWPercentiles);
            this.distributionConfigGroup.Panel.Controls.Add(this.kryptonLabelWPercentiles);
            this.distributionConfigGroup.Panel.Controls.Add(this.kryptonHistogramBin);
            this.distributionConfigGroup.Panel.Controls.Add(this.kryptonLabelBins);
            this.distributionConfigGroup.Size = new System.Drawing.Size(462, 133);
            this.distributionConfigGroup.TabIndex = 3;
            this.distributionConfigGroup.Values.Heading = "Settings";
            // 
            // checkSample
            // 
            this.checkSample.Location = new System.Drawing.Point(6, 45);
            this.checkSample.Name = "checkSample";
            this.checkSample.Size = new System.Drawing.Size(49, 20);
            this.checkSample.TabIndex = 9;
            this.checkSample.Values.Text = "Data";
            this.checkSample.CheckedChanged += new System.EventHandler(this.checkSample_CheckedChanged);
            // 
            // comboBinOptions
            // 
            this.comboBinOptions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBinOptions.DropDownWidth = 112;
            this.comboBinOptions.Location = new System.Drawing.Point(177, 4);
            this.comboBinOptions.Name = "comboBinOptions";
            this.comboBinOptions.Size = new System.Drawing.Size(124, 21);
            this.comboBinOptions.TabIndex = 8;
            this.comboBinOptions.SelectedIndexChanged += new System.EventHandler(this.comboBinOptions_SelectedIndexChanged);
            // 
            // kryptonButtonFilterOutliers
            // 
            this.kryptonButtonFilterOutliers.Enabled = false;
            this.kryptonButtonFilterOutliers.Location = new System.Drawing.Point(261, 4);
            this.kryptonButtonFilterOutliers.Name = "kryptonButtonFilterOutliers";
            this.kryptonButtonFilterOutliers.Size = new System.Drawing.Size(101, 25);
            this.kryptonButtonFilterOutliers.TabIndex = 7;
            this.kryptonButtonFilterOutliers.Values.Text = "Filter Outliers";
            this.kryptonButtonFilterOutliers.Click += new System.EventHandler(this.kryptonButtonFilterOutliers_Click);
            // 
            // checkTriangular
            // 
            this.checkTriangular.Location = new System.Drawing.Point(248, 45);
            this.checkTriangular.Name = "checkTriangular";
            this.checkTriangular.Size = new System.Drawing.Size(78, 20);
            this.checkTriangular.TabIndex = 6;
            this.checkTriangular.Values.Text = "Triangular";
            this.checkTriangular.CheckedChanged += new System.EventHandler(this.checkTriangular_CheckedChanged);
            // 
            // checkNormal
            // 
            this.checkNormal.Location = new System.Drawing.Point(177, 45);
            this.checkNormal.Name = "checkNormal";
            this.checkNormal.Size = new System.Drawing.Size(64, 20);
            this.checkNormal.TabIndex = 5;
            this.checkNormal.Values.Text = "Normal";
            this.checkNormal.CheckedChanged += new System.EventHandler(this.checkNormal_CheckedChanged);
            // 
            // checkLogNormal
            // 
            this.checkLogNormal.Location = new System.Drawing.Point(85, 45);
            this.checkLogNormal.Name = "checkLogNormal";
            this.checkLogNormal.Size = new System.Drawing.Size(85, 20);
            this.checkLogNormal.TabIndex = 4;
            this.checkLogNormal.Values.Text = "LogNormal";
            this.checkLogNormal.CheckedChanged += new System.EventHandler(this.checkLogNormal_CheckedChanged);
            // 
            // kryptonComboWPercentiles
            // 
            this.kryptonComboWPercentiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.kryptonComboWPercentiles.DropDownWidth = 121;
            this.kryptonComboWPercentiles.Location = new System.Drawing.Point(134, 4);
            this.kryptonComboWPercentiles.Name = "kryptonComboWPercentiles";
            this.kryptonComboWPercentiles.Size = new System.Drawing.Size(121, 21);
            this.kryptonComboWPercentiles.TabIndex = 3;
            this.kryptonComboWPercentiles.SelectedIndexChanged += new System.EventHandler(this.kryptonComboWPercentiles_SelectedIndexChanged);
            // 
            // kryptonLabelWPercentiles
            // 
            this.kryptonLabelWPercentiles.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.kryptonLabelWPercentiles.Location = new System.Drawing.Point(4, 6);
            this.kryptonLabelWPercentiles.Name = "kryptonLabelWPercentiles";
            this.kryptonLabelWPercentiles.Size = new System.Drawing.Size(124, 20);
            this.kryptonLabelWPercentiles.TabIndex = 2;
            this.kryptonLabelWPercentiles.Values.Text = "Whiskers Percentiles:";
            // 
            // kryptonHistogramBin
            // 
            this.kryptonHistogramBin.Location = new System.Drawing.Point(113, 6);
            this.kryptonHistogramBin.Name = "kryptonHistogramBin";
            this.kryptonHistogramBin.Size = new System.Drawing.Size(57, 23);
            this.kryptonHistogramBin.TabIndex = 1;
            this.kryptonHistogramBin.TextChanged += new System.EventHandler(this.kryptonHistogramBin_TextChanged);
            // 
            // kryptonLabelBins
            // 
            this.kryptonLabelBins.Location = new System.Drawing.Point(4, 4);
            this.kryptonLabelBins.Name = "kryptonLabelBins";
            this.kryptonLabelBins.Size = new System.Drawing.Size(84, 20);
            this.kryptonLabelBins.TabIndex = 0;
            this.kryptonLabelBins.Values.Text = "Bins Number:";
            // 
            // DistributionFinderUserControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.mySplitContainerDistributionFinder);
            this.Name = "DistributionFinderUserControl";
            this.Size = new System.Drawing.Size(1107, 369);
            this.mySplitContainerDistributionFinder.Panel1.ResumeLayout(false);
            this.mySplitContainerDistributionFinder.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.mySplitContainerDistributionFinder)).EndInit();
            this.mySplitContainerDistributionFinder.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupLeftPane.Panel)).EndInit();
            this.kryptonHeaderGroupLeftPane.Panel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupLeftPane)).EndInit();
            this.kryptonHeaderGroupLeftPane.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonPanelLeftPane)).EndInit();
            this.kryptonPanelLeftPane.ResumeLayout(false);
            this.tableLayoutPanelLeft.ResumeLayout(false);
            this.tableLayoutPanelLeft.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonComboBoxDV)).EndInit();
            this.mySplitContainerChartAndStatistics.Panel1.ResumeLayout(false);
            this.mySplitContainerChartAndStatistics.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.mySplitContainerChartAndStatistics)).EndInit();
            this.mySplitContainerChartAndStatistics.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupRightPane.Panel)).EndInit();
            this.kryptonHeaderGroupRightPane.Panel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupRightPane)).EndInit();
            this.kryptonHeaderGroupRightPane.ResumeLayout(false);
            this.mySplitContainerDistributionFinderSettings.Panel1.ResumeLayout(false);
            this.mySplitContainerDistributionFinderSettings.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.mySplitContainerDistributionFinderSettings)).EndInit();
            this.mySplitContainerDistributionFinderSettings.ResumeLayout(false);
            this.tableLayoutPanelRight.ResumeLayout(false);
            this.tableLayoutPanelRight.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonDataGridViewDataTabStat)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonComboDistributionChartType)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.distributionConfigGroup.Panel)).EndInit();
            this.distributionConfigGroup.Panel.ResumeLayout(false);
            this.distributionConfigGroup.Panel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.distributionConfigGroup)).EndInit();
            this.distributionConfigGroup.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.comboBinOptions)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonComboWPercentiles)).EndInit();
            this.ResumeLayout(false);

        }
    }
}

/*
 * Shows curve-fit results for one pair of independent and dependent variables. The chart holds a
 * scatter of the source points plus one line series per trendline type, and the grid lists each
 * type's equation, R², standard error and the dependent value solved at a user-entered x.
 * MakeChart rebuilds everything in a fixed order: clear, fetch the shared TrendLineClass for the
 * independent variable, build the table schema, set up axes, create series, then fill series and
 * table rows sorted by R². A single m_trendline object serves every type, so code sets its
 * TrendLineType before reading points, coefficients or statistics, and later readers see whichever
 * type was set last. With exactly one solved-value cell selected, the user can create or replace a
 * curve-fit finding through the shared save-finding dialog, and
 * PushFindingContentToDataGridControls restores a saved grid state.
 */
using Krypton.Toolkit;
using Krypton.Workspace;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using Trendline;
using ValvoVex;

namespace EvroRix
{
    /// <summary>
    /// Per-chart state lives in the m_ fields below. ClearMemberVariables resets the names, mouse
    /// positions and paint counter and empties the table's rows, but leaves m_trendline and
    /// m_newFindingContent as they were.
    /// </summary>
    public class CurveEquationUserControl : EvroRixBaseControl
    {
        /// <summary>
        /// Header group height saved by OnUpDown when collapsing, so expanding can restore the
        /// splitter to where it was.
        /// </summary>
        private int _heightUpDown;
        /// <summary>
        /// Shows the x-axis value under the pointer while it moves over the plotting area;
        /// RemoveToolTip empties it.
        /// </summary>
        private ToolTip m_xAxisValueToolTip = new ToolTip();
        /// <summary>
        /// Bound to the grid, with columns check box " ", Trendline, Solved [dependent], Equation,
        /// R^2 and Standard Error. SetAllTrendlineSeriesData replaces it with a sorted copy, so
        /// grid row order equals this table's row order.
        /// </summary>
        private DataTable m_regressionEquationDataTable;
        /// <summary>
        /// Empty after ClearMemberVariables, which makes the solved column name "Solved []" until
        /// UpdateMememberVariables sets it.
        /// </summary>
        private string m_dependentVariableName = "";
        private string m_independentVariableName = "";
        /// <summary>
        /// Pixel position at mouse-down. A left mouse-up counts as a click only at this exact
        /// position, so drag-zoom selections do not set x.
        /// </summary>
        private int m_previousXAxisPosition;
        private int m_previousYAxisPosision;
        /// <summary>
        /// Built by mnuReplaceDataFinding_Click and read back by MessageBoxButtonClicked once the
        /// user confirms the replacement.
        /// </summary>
        private FindingContent m_newFindingContent;
        /// <summary>
        /// Taken from CurveFinderUserControl.TrendlineStatisticsDict, so it is shared with that
        /// control. Setting its TrendLineType changes which fit every other member reads.
        /// </summary>
        private TrendLineClass m_trendline;
        /// <summary>
        /// Counts PostPaint events for the whole chart. It is reset only by ClearMemberVariables,
        /// so the cursor reset in chartCurveEquation_PostPaint happens once per clear.
        /// </summary>
        private int m_postPaintCountOnChartElement;

        /// <summary>
        /// Owned components, released in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Horizontal split: Panel1 holds the header group with the grid and x input, Panel2 holds
        /// the chart. OnUpDown collapses or restores Panel1.
        /// </summary>
        private MySplitContainer mySplitContainerCurveEquation;
        private Krypton.Toolkit.KryptonHeaderGroup kryptonHeaderGroupTop;
        private Krypton.Toolkit.ButtonSpecHeaderGroup buttonSpecHeaderGroupRegressionEquation;
        private Krypton.Toolkit.KryptonPanel kryptonPanelRegression;
        /// <summary>
        /// Text box for the x value. It is disabled when unlicensed, and its text drives
        /// FillSolvedY and GraphPoints.
        /// </summary>
        private Krypton.Toolkit.KryptonTextBox kryptonTextBoxDefineIndepentVariable;
        /// <summary>
        /// Read-only grid bound to m_regressionEquationDataTable. Its Name is the key used in the
        /// finding content's DataGridViewControlDict and in the highlighted-grid lookup.
        /// </summary>
        private Krypton.Toolkit.KryptonDataGridView kryptonDataGridViewCurveEquation;
        private Krypton.Toolkit.KryptonLabel kryptonLabelDefineIndepentVariable;
        /// <summary>
        /// Chart with a single area. SetChartAreaSettting renames it to "ChartArea", the name the
        /// mouse handlers index by.
        /// </summary>
        private System.Windows.Forms.DataVisualization.Charting.Chart chartCurveEquation;
        private Krypton.Toolkit.KryptonLabel kryptonLabelObservations;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelCurveEquation;


        #region Public Function         

        /// <summary>
        /// Leaves the control hidden and cleared until MakeChart finds a trendline for the chosen
        /// variable.
        /// </summary>
        public CurveEquationUserControl()
        {
            InitializeComponent();
            // ButtonSpecs[0] is the only button spec InitializeComponent adds to the header, the
            // arrow that toggles the top panel.
            this.kryptonHeaderGroupTop.ButtonSpecs[0].Click += new EventHandler(OnUpDown);

            SetDefaultValues();         
        }

        /// <summary>
        /// Only curve-fit content is handled. mnuCreateDataFinding_Click uses the grid's single
        /// selected cell, not the finding passed as sender. Unless exactly one cell is selected
        /// nothing is created, so the dialog's OK handler never runs on its earlier contents.
        /// </summary>
        public void AddFindingEquation(object sender, EventArgs e)
        {
            // Findings made by other methods belong to other controls, so they are ignored here.
            if (ApplicationSpace.Workspace.FindingContent.Method != GlobalDefinitions.FindingMethodDict[GlobalDefinitions.FindingMethodEnum.CurveFit])
            {
                return;
            }

            // The workspace's current finding must still exist in the project, and the grid must
            // have exactly one selected cell.
            Finding finding = ApplicationSpace.Workspace.ProjectFindings.GetFinding(ApplicationSpace.Workspace.FindingContent.FindingId);
            if (finding == null || this.kryptonDataGridViewCurveEquation.SelectedCells.Count != 1)
            {
                return;
            }

            mnuCreateDataFinding_Click(finding, null);
            // ShowDialog inside the create handler blocks until the dialog closes. After that, the
            // OK handler runs against the Finding and FindingContent the handler stored on the
            // form.
            ApplicationSpace.SaveFindingForm.kryptonButtonOK_Click(null, null);
        }        

        /// <summary>
        /// Clears data and hides the control, then sets input availability from the license.
        /// </summary>
        public void SetDefaultValues()
        {
            ClearControls();
            this.Visible = false;

            // Without a license, no x can be typed or clicked on the chart, and CanCreateFinding
            // also returns false.
            if (!ApplicationSpace.IsLicensed)
            {
                this.kryptonTextBoxDefineIndepentVariable.Enabled = false;
                this.chartCurveEquation.Enabled = false;
                return;
            }

            this.kryptonTextBoxDefineIndepentVariable.Enabled = true;
            this.chartCurveEquation.Enabled = true;
        }

        public KryptonLabel GetDefineIndepentVariableLabel()
        {
            return kryptonLabelDefineIndepentVariable;
        }

        public KryptonTextBox GetDefineIndepentVariableTextBox()
        {
            return kryptonTextBoxDefineIndepentVariable;
        }

        public KryptonLabel GetObservationsLabel()
        {
            return kryptonLabelObservations;
        }

        public KryptonDataGridView GetCurveEquationDataGridView()
        {
            return kryptonDataGridViewCurveEquation;
        }

        public Chart GetChart()
        {
            return chartCurveEquation;
        }

        /// <summary>
        /// InitializeComponent adds exactly one chart area, so index 0 is that area.
        /// </summary>
        public ChartArea GetChartArea()
        {
            return chartCurveEquation.ChartAreas[0];
        }

        /// <summary>
        /// Returns null when no "Data" series exists. That happens when CreateAllSeries was skipped
        /// because the trendline was missing or invalid.
        /// </summary>
        public Series GetDataSeriesData()
        {
            if (chartCurveEquation.Series.IndexOf("Data") < 0)
            {
                return null;
            }

            return chartCurveEquation.Series["Data"];
        }
        #endregion

        #region Public event
        /// <summary>
        /// Handler for the shared message box. It acts only on a Yes answer to a
        /// ReplaceCurveEquationFinding prompt raised while the save form belongs to the curve
        /// finder.
        /// </summary>
        public void MessageBoxButtonClicked(object sender, EventArgs e)
        {
            if (ApplicationSpace.EvroRixMessageBox == null)
            {
                return;
            }

            if (ApplicationSpace.EvroRixMessageBox.MessageBoxActionEnum == GlobalDefinitions.MessageBoxActionEnum.ReplaceCurveEquationFinding 
                && ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.Yes
                && ApplicationSpace.SaveFindingForm.CurrentControl == GlobalDefinitions.ApplicationControls.CurveFinder)
            {
                // The new content takes the id of the content it replaces. It is then inserted at
                // the sequence number that the removal returns, so it keeps the old content's
                // place.
                m_newFindingContent.Id = ApplicationSpace.Workspace.LastPushedFindingContent.Id;
                var sequenceNo = ApplicationSpace.Workspace.ProjectFindings.RemoveFindingContent(ApplicationSpace.Workspace.LastPushedFindingContent, false);

                var finding = ApplicationSpace.Workspace.GetFinding(m_newFindingContent.FindingId);
                ApplicationSpace.Workspace.AddFindingContent(finding, m_newFindingContent, sequenceNo);              
            }
        }
        #endregion

        #region Local Event
        /// <summary>
        /// Stays hidden on load; UpdateMememberVariables makes it visible once a trendline is
        /// found.
        /// </summary>
        private void CurveEquation_Load(object sender, EventArgs e)
        {
            this.Visible = false;
        }

        /// <summary>
        /// Reacts to the ribbon's Create Finding button only when the grid last highlighted on the
        /// active dockable page is this grid. The page's unique name must already be a key in
        /// LastHighlightedDGVInControlsDict, or the indexer throws.
        /// </summary>
        public void RibbonBarHomeTabFindingGroupOptionsChanged()
        {
            GlobalDefinitions.RibbonBarHomeTabFindingGroupOptions ribbonBarHomeTab = ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions;
            if (ribbonBarHomeTab.CreateFindingButtonClicked)
            {
                var pageName = ((KryptonWorkspace)ApplicationSpace.MainForm.GetKryptonDockableWorkspace()).ActivePage.UniqueName;
                if (ApplicationSpace.Workspace.LastHighlightedDGVInControlsDict[pageName].Name == this.kryptonDataGridViewCurveEquation.Name)
                {
                    mnuCreateDataFinding_Click(null, null);
                }
            }          
        }

        /// <summary>
        /// Copies this control's state into the workspace's current finding content: the grid
        /// state, DefineX from the text box, and the names of checked trendlines.
        /// </summary>
        public void AddFinding()
        {
            Dictionary<string, SortOrder> selectedNamesToSortOrder = null;
            // A null sort map is passed, so no column sort order is recorded.
            ApplicationSpace.Workspace.FindingContent.FillDataGridViewControl(kryptonDataGridViewCurveEquation, selectedNamesToSortOrder);

            if (kryptonTextBoxDefineIndepentVariable.Text.Length > 0)
            {
                ApplicationSpace.Workspace.FindingContent.RegressionEquation.DefineX = Convert.ToDouble(kryptonTextBoxDefineIndepentVariable.Text);
            }

            // The list is rebuilt from scratch, so unchecked types drop out.
            // m_regressionEquationDataTable must have been built by MakeChart before this loop
            // runs.
            ApplicationSpace.Workspace.FindingContent.RegressionEquation.SelectedItemNames.Clear();
            foreach (DataRow row in m_regressionEquationDataTable.Rows)
            {
                if (Convert.ToBoolean(row[" "]))
                {
                    ApplicationSpace.Workspace.FindingContent.RegressionEquation.SelectedItemNames.Add(row["Trendline"].ToString());
                }
            }            
        }

        /// <summary>
        /// Reverse of AddFinding: restores checked trendlines, DefineX and the cell selection from
        /// the current finding content. It stops early when there is no content, when the content
        /// is not curve fit, or when nothing was saved for this grid.
        /// </summary>
        public void PushFindingContentToDataGridControls()
        {
            var findingContent = ApplicationSpace.Workspace.FindingContent;
            if (findingContent == null)
            {
                return;
            }

            if (findingContent.Method != GlobalDefinitions.FindingMethodDict[GlobalDefinitions.FindingMethodEnum.CurveFit])
            {
                return;
            }

            if (!findingContent.DataGridViewControlDict.ContainsKey(this.kryptonDataGridViewCurveEquation.Name))
            {
                return;
            }

            var dgvControl = findingContent.DataGridViewControlDict[this.kryptonDataGridViewCurveEquation.Name];
            if (dgvControl == null)
            {
                return;
            }

            if (m_regressionEquationDataTable != null)
            {
                foreach (DataRow row in m_regressionEquationDataTable.Rows)
                {
                    // Table row index equals grid row index because the grid is bound to this very
                    // table, including its R² ordering.
                    int rowIndex = m_regressionEquationDataTable.Rows.IndexOf(row);

                    // CheckUnCheckTrendlines is called for every row, so each type is checked or
                    // unchecked and reported to the curve finder whether it changed or not.
                    if (findingContent.RegressionEquation.SelectedItemNames.Contains(row["Trendline"].ToString()))
                    {
                        CheckUnCheckTrendlines(rowIndex, true);
                    }
                    else
                    {
                        CheckUnCheckTrendlines(rowIndex, false);
                    }                                                                   
                }
            }            

            // Setting Text does not raise KeyDown, so the clear, solve and plot sequence has to be
            // started explicitly.
            if (findingContent.RegressionEquation.DefineX.HasValue)
            {
                this.kryptonTextBoxDefineIndepentVariable.Text = findingContent.RegressionEquation.DefineX.ToString();
                kryptonTextBoxDefineXValueChanged();
            }

            this.kryptonDataGridViewCurveEquation.ClearSelection();
            foreach (var cell in dgvControl.SelectedCells)
            {
                // A saved cell may carry only an index. Its name is filled from the current column
                // at that index so the name-based lookup below can find it.
                if (cell.ColumnName == string.Empty 
                    && cell.ColumnIndex != -1 
                    && this.kryptonDataGridViewCurveEquation.Columns.Count > cell.ColumnIndex)
                {
                    cell.ColumnName = this.kryptonDataGridViewCurveEquation.Columns[cell.ColumnIndex].Name;
                }

                if (this.kryptonDataGridViewCurveEquation.Columns.Contains(cell.ColumnName))
                {
                    DataGridViewCell dgvCell = null;
                    // An out-of-range saved row index throws here. The cell stays null and is
                    // skipped.
                    try
                    {
                        dgvCell = this.kryptonDataGridViewCurveEquation.Rows[cell.RowIndex].Cells[cell.ColumnName];
                    }
                    catch { }

                    if (dgvCell != null)
                    {
                        // Fakes a left single-click so restored cells go through the same
                        // highlight and selection path as a user click.
                        var mouseEvent = new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0);
                        var dgvEvent = new DataGridViewCellMouseEventArgs(dgvCell.ColumnIndex, dgvCell.RowIndex, 0, 0, mouseEvent);
                        kryptonDataGridViewCurveEquation_CellMouseDown(this.kryptonDataGridViewCurveEquation, dgvEvent);
                    }
                }
            }
        }

        /// <summary>
        /// Re-applies the decimal setting to the grid cells, the equation texts and both chart
        /// axes.
        /// </summary>
        public void DecimalOptionChanged()
        {
            GlobalDefinitions.ApplyDataFormat(this.kryptonDataGridViewCurveEquation, ApplicationSpace.ApplicationOptions.Decimal);
            UpdateEquationForDecimalChange();
            GlobalDefinitions.SetChartAxisDecimal(this.chartCurveEquation, ApplicationSpace.ApplicationOptions.Decimal, GlobalDefinitions.ChartAxisEnum.Both);
        }

        /// <summary>
        /// Rebuilds each row's Equation text with the current decimal setting. It sets m_trendline
        /// to each row's type, so afterwards m_trendline is left on the last row's type.
        /// </summary>
        private void UpdateEquationForDecimalChange()
        {
            foreach (DataGridViewRow dgvRow in kryptonDataGridViewCurveEquation.Rows)
            {
                var strTrendline = dgvRow.Cells["Trendline"].Value.ToString();
                // The Trendline cells hold TrendLineType.ToString() values written by
                // FillRegressionEquationDataGrid, so parsing them back gives the type.
                Trendline.TrendLineType trendlineType = (TrendLineType)Enum.Parse(typeof(TrendLineType), strTrendline);

                m_trendline.TrendLineType = trendlineType;

                string independentVariaableForm = "[" + m_independentVariableName + "]";
                // Rows for invalid fits keep their "Invalid" text.
                if (m_trendline.IsValid())
                    dgvRow.Cells["Equation"].Value = GenerateEquationForm(independentVariaableForm);
            }
        }

        /// <summary>
        /// When the trendline is missing or invalid, the label and observation texts stay as
        /// ClearControls left them.
        /// </summary>
        private void SetDefineIndexpentVariableLabel()
        {
            if (m_trendline == null || !m_trendline.IsValid())
            {
                return;
            }

            kryptonLabelDefineIndepentVariable.Text = GetDefinedIndependentVariableLabel();
            // With 25 Y values, for example, the label reads "Observations: 25".
            kryptonLabelObservations.Text = "Observations: " + m_trendline.SourceDataY.Count().ToString();
        }

        /// <summary>
        /// Builds only the schema; FillRegressionEquationDataGrid adds one row per type. It must
        /// run after UpdateMememberVariables, because the solved column's name comes from
        /// m_dependentVariableName.
        /// </summary>
        private void CreateRegressionDataTable()
        {
            if (m_trendline == null || !m_trendline.IsValid())
            {
                return;
            }

            // create a datatable
            m_regressionEquationDataTable = new DataTable();
            // The unnamed bool column is grid column 0. CellContentClick and
            // CheckUnCheckTrendlines reach it by index, and AddFinding reaches it by the " " name.
            m_regressionEquationDataTable.Columns.Add(" ", typeof(bool));
            m_regressionEquationDataTable.Columns.Add("Trendline", typeof(String));
            m_regressionEquationDataTable.Columns.Add(GetSolvedDependentVariableColumnName(), typeof(Double));
            m_regressionEquationDataTable.Columns.Add("Equation", typeof(String));
            m_regressionEquationDataTable.Columns.Add("R^2", typeof(Double));
            m_regressionEquationDataTable.Columns.Add("Standard Error", typeof(Double));
        }

        public void MakeChart(string independentVariablename, string dependentVariablename, string trendlineTypeName)
        {
            // clear all chart setting and series data
            ClearControls();

            // ClearControls empties both names, so they must be set again before the label and the
            // table schema read them.
            UpdateMememberVariables(independentVariablename, dependentVariablename, trendlineTypeName);   // independentVariableName variable change on Function(ClearControls())
            SetDefineIndexpentVariableLabel();
            CreateRegressionDataTable();

            SetChartSettings();

            // Series must exist before SetAllSeriesData, which looks them up by name.
            CreateAllSeries();
            SetAllSeriesData();
        }

        /// <summary>
        /// ClearMemberVariables runs first, so the label becomes "Define [] =".
        /// </summary>
        public void ClearControls()
        {
            ClearMemberVariables();

            kryptonLabelDefineIndepentVariable.Text = GetDefinedIndependentVariableLabel();
            kryptonTextBoxDefineIndepentVariable.Text = "";
            kryptonLabelObservations.Text = "";                   // Observations: nn

            kryptonDataGridViewCurveEquation.ClearSelection();
            // Unbinding raises DataSourceChanged, which re-formats and resizes the grid.
            kryptonDataGridViewCurveEquation.DataSource = null;

            GlobalDefinitions.ClearChart(chartCurveEquation, 0);
        }

        /// <summary>
        /// Rows are removed but the table object and its columns are kept.
        /// </summary>
        public void ClearMemberVariables()
        {
            if (m_regressionEquationDataTable != null)
            {
                m_regressionEquationDataTable.Clear();
            }

            m_previousXAxisPosition = 0;
            m_previousYAxisPosision = 0;
            m_dependentVariableName = "";
            m_independentVariableName = "";

            // Restarting the count lets the next full chart paint restore the default cursor.
            m_postPaintCountOnChartElement = 0;
        }

        /// <summary>
        /// Points m_trendline at the curve finder's statistics for this variable and selects the
        /// requested type. If the dictionary has no entry, the control is hidden and m_trendline is
        /// not changed.
        /// </summary>
        void UpdateMememberVariables(string independentVariablename, string dependentVariablename, string trendlineTypeName)
        {
            m_independentVariableName = independentVariablename;
            m_dependentVariableName = dependentVariablename;

            if (ApplicationSpace.CurveFinderUserControl.TrendlineStatisticsDict.ContainsKey(independentVariablename))
            {
                m_trendline = ApplicationSpace.CurveFinderUserControl.TrendlineStatisticsDict[independentVariablename];

                // Enum.Parse throws ArgumentException for a name that is not a TrendLineType
                // member.
                Trendline.TrendLineType trendlineType = (TrendLineType)Enum.Parse(typeof(TrendLineType), trendlineTypeName);
                m_trendline.TrendLineType = trendlineType;

                this.Visible = true;
            }
            else
            {
                this.Visible = false;
            }
        }

        /// <summary>
        /// Skipped for a missing or invalid trendline, which leaves the cleared chart as it is.
        /// </summary>
        private void SetChartSettings()
        {
            if (m_trendline == null || !m_trendline.IsValid())
            {
                return;
            }

            SetChartSetting();
            ChartArea chartArea = chartCurveEquation.ChartAreas[0];
            SetChartAreaSettting(chartArea);
            SetXAxis(chartArea);
            SetYAxis(chartArea);
            GlobalDefinitions.SetChartAxisDecimal(this.chartCurveEquation, ApplicationSpace.ApplicationOptions.Decimal, GlobalDefinitions.ChartAxisEnum.Both);
        }

        /// <summary>
        /// Renames the chart control. This file always reaches the chart through its field, never
        /// by this name.
        /// </summary>
        private void SetChartSetting()
        {
            chartCurveEquation.Name = "newChart";
            chartCurveEquation.Text = "newChart";
        }

        /// <summary>
        /// The mouse handlers and RemoveToolTip look the area up as "ChartArea", so this rename has
        /// to happen before they index it.
        /// </summary>
        private void SetChartAreaSettting(ChartArea chartArea)
        {

            chartArea.Name = "ChartArea";
            // User selection together with zoomable scale views gives drag-to-zoom. That is why
            // ChartMouseLeftClicked ignores mouse-ups that moved.
            chartArea.CursorX.IsUserSelectionEnabled = true;
            chartArea.CursorY.IsUserSelectionEnabled = true;
            chartArea.AxisX.ScaleView.Zoomable = true;
            chartArea.AxisY.ScaleView.Zoomable = true; ;
        }

        /// <summary>
        /// The x-axis title is the independent variable name.
        /// </summary>
        private void SetXAxis(ChartArea chartArea)
        {
            var xAxisName = m_independentVariableName;

            chartArea.AxisX.LabelStyle.Enabled = true;
            chartArea.AxisX.MajorGrid.LineWidth = 1;
            chartArea.AxisX.Title = xAxisName;
        }

        /// <summary>
        /// The y-axis title is the dependent variable name.
        /// </summary>
        private void SetYAxis(ChartArea chartArea)
        {
            var yAxisName = m_dependentVariableName;

            chartArea.AxisY.LabelStyle.Enabled = true;
            chartArea.AxisY.MajorGrid.LineWidth = 1;
            chartArea.AxisY.Title = yAxisName;
        }

        /// <summary>
        /// Creates the "Data" scatter series, then a line series and a graph-point series for each
        /// type in TrendLineList.
        /// </summary>
        private void CreateAllSeries()
        {
            if (m_trendline == null || !m_trendline.IsValid())
            {
                return;
            }
          
            CreateDataSeries();
            CreateAllTrendlineSeries();
        }

        /// <summary>
        /// Blue point markers for the raw observations.
        /// </summary>
        private void CreateDataSeries()
        {
            Series dataSeries = new Series();
            dataSeries.Name = "Data";
            dataSeries.ChartType = SeriesChartType.Point;
            dataSeries.MarkerSize = 4;
            dataSeries.Color = Color.Blue;
            dataSeries.IsVisibleInLegend = true;
            chartCurveEquation.Series.Add(dataSeries);
        }

        /// <summary>
        /// All line series are added before all graph-point series. The graph-point series are
        /// hidden from the legend, so the legend lists only Data and the lines.
        /// </summary>
        private void CreateAllTrendlineSeries()
        {
            // create a Line Series  plot for trendline
            foreach (TrendLineType trendlineType in m_trendline.TrendLineList)
            {
                Series trendlineSeries = new Series();
                trendlineSeries.Name = trendlineType.ToString();
                trendlineSeries.ChartType = SeriesChartType.Line;
                trendlineSeries.Enabled = true;
                trendlineSeries.BorderWidth = 3;
                trendlineSeries.IsVisibleInLegend = true;
                chartCurveEquation.Series.Add(trendlineSeries);
            }

            // create a graph point series for trendline graph point
            foreach (TrendLineType trendlineType in m_trendline.TrendLineList)
            {
                Series trendlineGraphPointSeries = new Series();
                string trendlineTypeName = trendlineType.ToString();
                // The name is the type name plus " GraphPoints". ShowHideTrendlines and the
                // graph-point methods use the same helper to find it.
                trendlineGraphPointSeries.Name = GetGraphPointSeriesName(trendlineTypeName);
                trendlineGraphPointSeries.ChartType = SeriesChartType.Point;
                trendlineGraphPointSeries.BorderWidth = 3;
                trendlineGraphPointSeries.MarkerStyle = MarkerStyle.Star5;
                trendlineGraphPointSeries.MarkerSize = 20;
                trendlineGraphPointSeries.IsVisibleInLegend = false;
                chartCurveEquation.Series.Add(trendlineGraphPointSeries);
            }
        }

        /// <summary>
        /// Fills the data series first, then each trendline series, which also adds that type's
        /// table row.
        /// </summary>
        private void SetAllSeriesData()
        {
            if (m_trendline == null || !m_trendline.IsValid())
            {
                return;
            }
           
            SetDataSeriesData();
            SetAllTrendlineSeriesData();           
        }

        private void SetDataSeriesData()
        {
            ChartArea chartArea = chartCurveEquation.ChartAreas[0];
            Series dataSeries = chartCurveEquation.Series["Data"];
            // Binds the source X and Y lists to the scatter series.
            dataSeries.Points.DataBindXY(m_trendline.SourceDataX, m_trendline.SourceDataY);

            if (m_trendline.SourceDataX.Count() > 0)
            {
                var sourceDataXDistinctValue = m_trendline.SourceDataX.Distinct();
                // When every X is 0, the points share a single x position. For X {0,0,0} and Y
                // {5,6,7}, distinct X is {0}, so a transparent point (1, 5) is added and the axis
                // is fixed at -1..1 to give the chart a visible range.
                if (sourceDataXDistinctValue.Count() == 1 && sourceDataXDistinctValue.ToList()[0] == 0)
                {
                    DataPoint dataPoint = new DataPoint(1, m_trendline.SourceDataY[0].ToString());
                    dataPoint.Color = Color.Transparent;
                    dataSeries.Points.Add(dataPoint);
                    chartArea.AxisX.Minimum = -1;
                    chartArea.AxisX.Maximum = 1;
                }
                else
                {
                    // NaN returns the axis to automatic scaling after an earlier fixed range.
                    chartArea.AxisX.Minimum = double.NaN;
                    chartArea.AxisX.Maximum = double.NaN;
                }
            }

            if (m_trendline.SourceDataY.Count() > 0)
            {
                var sourceDataYDistinctValue = m_trendline.SourceDataY.Distinct();
                // The same rule for Y. For Y {0,0}, the axis is fixed at -1..1.
                if (sourceDataYDistinctValue.Count() == 1 && sourceDataYDistinctValue.ToList()[0] == 0)
                {
                    chartArea.AxisY.Minimum = -1;
                    chartArea.AxisY.Maximum = 1;
                }
                else
                {
                    chartArea.AxisY.Minimum = double.NaN;
                    chartArea.AxisY.Maximum = double.NaN;
                }
            }            
        }

        /// <summary>
        /// Adds one line and one table row per type, then reorders rows by R² and binds the grid.
        /// </summary>
        private void SetAllTrendlineSeriesData()
        {
            foreach (TrendLineType trendlineType in m_trendline.TrendLineList)
            {
                SetTrendlineSeriesData(trendlineType);
            }

            // sort by R2
            var dt = m_regressionEquationDataTable.DefaultView;
            // ToTable copies the rows in view order into a new table that replaces the field. For
            // example, R² 0.91, 0.99 and 0.42 become rows in the order 0.99, 0.91, 0.42.
            dt.Sort = "R^2 desc";
            m_regressionEquationDataTable = dt.ToTable();

            // Binding raises DataSourceChanged, which applies decimal formatting and auto-sizes
            // the columns.
            this.kryptonDataGridViewCurveEquation.DataSource = m_regressionEquationDataTable;
            // Only the header glyph is set; the order itself comes from the sorted table.
            this.kryptonDataGridViewCurveEquation.Columns["R^2"].HeaderCell.SortGlyphDirection = SortOrder.Descending;
        }

        /// <summary>
        /// Switches m_trendline to this type. The row must be added before the next switch, because
        /// FillRegressionEquationDataGrid reads whichever type is current.
        /// </summary>
        private void SetTrendlineSeriesData(TrendLineType trendlineType)
        {
            m_trendline.TrendLineType = trendlineType;

            if (m_trendline.IsValid())
            {
                List<double> xdata = m_trendline.TrendLineX;
                List<double> ydata = m_trendline.TrendLineY;
                string trendlineSeriesName = m_trendline.TrendLineType.ToString();
                // An invalid fit leaves its line series empty.
                chartCurveEquation.Series[trendlineSeriesName].Points.DataBindXY(xdata, ydata);
            }

            // Visibility comes from the global TrendlineShowDict, which must contain every type.
            ShowHideTrendlines(trendlineType.ToString(), ApplicationSpace.ApplicationOptions.TrendlineShowDict[trendlineType]);
            // The methods process the data from trendline in regressionList
            FillRegressionEquationDataGrid();
        }

        /// <summary>
        /// Adds a row for m_trendline's current type. An invalid fit gets "Invalid" as its equation
        /// and null statistics.
        /// </summary>
        private void FillRegressionEquationDataGrid()
        {
            if(m_trendline == null)
            {
                return;
            }

            // Overwritten before use by the TrendlineShowDict value below.
            bool isShow = true;
            string trendlineType = m_trendline.TrendLineType.ToString();            
            string equationFormText = "Invalid";
            // Stays null. In the row array it fills the Solved slot, which starts empty and is
            // filled by FillSolvedY.
            double? standardError = null;
            double? rSquared = null;
            double? standardDeviation = null;

            string independentVariaableForm = "[" + m_independentVariableName + "]";
            if (m_trendline.IsValid())
            {
                equationFormText = GenerateEquationForm(independentVariaableForm);
                rSquared = m_trendline.R2;
                // Holds m_trendline.StandardError, which lands in the Standard Error column.
                standardDeviation = m_trendline.StandardError;
            }
            isShow = ApplicationSpace.ApplicationOptions.TrendlineShowDict[m_trendline.TrendLineType];
            // Values follow CreateRegressionDataTable's column order: check, Trendline, Solved,
            // Equation, R^2, Standard Error.
            m_regressionEquationDataTable.Rows.Add(new  object[] { isShow, trendlineType, standardError, equationFormText, rSquared, standardDeviation }) ;           
        }

        /// <summary>
        /// Substitutes the bracketed variable name for x and keeps only the right-hand side. If the
        /// full form were "y = 2x + 3" and the argument "[Size]", the result would be "2[Size] +
        /// 3". With no "=", the index is -1, so nothing is removed and the whole text is returned
        /// trimmed.
        /// </summary>
        private string GenerateEquationForm(string independentVariableName)
        {
            string equationFullForm = GlobalDefinitions.Equation.GetFullForm(m_trendline.EquationForm, m_trendline.Coefficients);
            equationFullForm = equationFullForm.Replace("x", independentVariableName);
            int index = equationFullForm.IndexOf("=");
            string formText = equationFullForm.Remove(0, index + 1).Trim();
            return formText;

        }

        #endregion

        #region Chart Event
        /// <summary>
        /// Toggles the top panel between collapsed to its header and freely resizable.
        /// </summary>
        private void OnUpDown(object sender, EventArgs e)
        {
            // Layout is suspended so the several splitter changes are applied together.
            this.mySplitContainerCurveEquation.SuspendLayout();
            if (this.mySplitContainerCurveEquation.FixedPanel == FixedPanel.None)
            {
                this.mySplitContainerCurveEquation.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
                this.mySplitContainerCurveEquation.IsSplitterFixed = true;
                // The current height is saved before shrinking, so the else branch can restore it.
                _heightUpDown = kryptonHeaderGroupTop.Height;
                // Panel1MinSize is lowered to the header's preferred height first, so that height
                // is a legal SplitterDistance.
                int h = this.kryptonHeaderGroupTop.PreferredSize.Height;
                this.mySplitContainerCurveEquation.Panel1MinSize = h;
                //SplitterDistance must be between Panel1MinSize and Height - Panel2MinSize - SplitterWidth
                this.mySplitContainerCurveEquation.SplitterDistance = h;
            }
            else
            {
                this.mySplitContainerCurveEquation.FixedPanel = System.Windows.Forms.FixedPanel.None;
                this.mySplitContainerCurveEquation.IsSplitterFixed = false;
                // Restores a 100-pixel minimum and the saved height. A saved 193 with a 4-pixel
                // splitter gives a distance of 197.
                this.mySplitContainerCurveEquation.Panel1MinSize = 100;
                //SplitterDistance must be between Panel1MinSize and Height - Panel2MinSize - SplitterWidth
                this.mySplitContainerCurveEquation.SplitterDistance = _heightUpDown + this.mySplitContainerCurveEquation.SplitterWidth;
            }
            this.mySplitContainerCurveEquation.ResumeLayout();
        }
        #endregion

        #region Chart Event

        /// <summary>
        /// While the pointer is on an axis or its tick marks, hit-tests the same pixel for a data
        /// point and shows that point's ToolTip text.
        /// </summary>
        private void chartDbClickChart_GetToolTipText(object sender, ToolTipEventArgs e)
        {
            if (e.HitTestResult.ChartElementType == ChartElementType.Axis || e.HitTestResult.ChartElementType == ChartElementType.TickMarks)
            {
                var hitTestResult = chartCurveEquation.HitTest(e.X, e.Y, ChartElementType.DataPoint);
                if (hitTestResult.ChartElementType == ChartElementType.DataPoint)
                {
                    e.Text = hitTestResult.Series.Points[hitTestResult.PointIndex].ToolTip.ToString();
                }
            }
        }

        /// <summary>
        /// Binds the trendline's graph points as star markers. Any star beyond the line's X range
        /// also gets a point added to the line series, so the line reaches it.
        /// </summary>
        private void TrendLineGraphPointButtonClick(TrendLineClass trendline)
        {
            string trendlineSeriesName = trendline.TrendLineType.ToString();
            Series trendlineSeries = chartCurveEquation.Series[trendlineSeriesName];
            string graphPointSeriesName = GetGraphPointSeriesName(trendlineSeriesName);
            Series trendlineGraphPointSeries = chartCurveEquation.Series[graphPointSeriesName];

            if (trendline.IsValid())
            {
                trendlineGraphPointSeries.Points.DataBindXY(trendline.GetXGraphPointList(), trendline.GetYGraphPointList());
                // The range comes from TrendLineX, not from the series, so points inserted here do
                // not widen it for later checks.
                var maxXValue = trendline.TrendLineX.Max();
                var minXValue = trendline.TrendLineX.Min();
                for (int i = 0; i < trendline.GetXGraphPointList().Count; i++)
                {
                    var x = trendline.GetXGraphPointList()[i];
                    var y = trendline.GetYGraphPointList()[i];
                    // For a line spanning x 1..10, a star at x 12 is appended at the end and one
                    // at x -3 is inserted at the front. This keeps the line's points in x order.
                    if (x > maxXValue || x < minXValue)
                    {
                        DataPoint dp = new DataPoint();
                        dp.XValue = x;
                        dp.YValues[0] = y;
                        if (x > maxXValue)
                        {
                            trendlineSeries.Points.Insert(trendlineSeries.Points.Count, dp);
                        }

                        if (x < minXValue)
                        {
                            trendlineSeries.Points.Insert(0, dp);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Undoes TrendLineGraphPointButtonClick: empties the star series and removes line points
        /// outside TrendLineX's range, which are the ones that method added.
        /// </summary>
        private void TrendLineClearPointsButtonClick(TrendLineClass trendline)
        {
            // A chart with no series has nothing to clear, and the name lookups below would fail.
            if (chartCurveEquation.Series.Count() == 0)
            {
                return;
            }

            string trendlineSeriesName = trendline.TrendLineType.ToString();
            Series trendlineSeries = chartCurveEquation.Series[trendlineSeriesName];
            string graphPointSeriesName = GetGraphPointSeriesName(trendlineSeriesName);
            chartCurveEquation.Series[graphPointSeriesName].Points.Clear();
            double maxXValue = trendline.TrendLineX.Max();
            double minXValue = trendline.TrendLineX.Min();

            // Points are collected first because removing from the collection while iterating it
            // throws.
            List<DataPoint> pointsToRemove = new List<DataPoint>();

            foreach (DataPoint dataPoint in trendlineSeries.Points)
            {
                double xValue = dataPoint.XValue;
                if (xValue > maxXValue || xValue < minXValue)
                {
                    pointsToRemove.Add(dataPoint);
                }
            }

            foreach (DataPoint dataPoint in pointsToRemove)
            {
                trendlineSeries.Points.Remove(dataPoint);
            }
        }

        /// <summary>
        /// Writes each type's y at the entered x into the Solved column. Empty text empties the
        /// whole column instead.
        /// </summary>
        private void FillSolvedY()
        {
            string solvedYColumnName = GetSolvedDependentVariableColumnName();
            double? solvedY = null;
            string defineXValue = kryptonTextBoxDefineIndepentVariable.Text;

            if (defineXValue.Length == 0)
            {
                foreach (DataRow row in m_regressionEquationDataTable.Rows)
                {
                    // DBNull shows an empty cell, which CanCreateFinding rejects.
                    row[solvedYColumnName] = DBNull.Value;
                }
                return;
            }

            if (m_trendline != null)
            {
                // Non-numeric text throws a FormatException here; the Enter-key handler catches it
                // and shows the message.
                var defineX = Convert.ToDouble(defineXValue);

                foreach (TrendLineType trendlineType in m_trendline.TrendLineList)
                {
                    m_trendline.TrendLineType = trendlineType;
                    try
                    {
                        // A type that cannot be solved at this x gets an empty cell, and the other
                        // types are still filled.
                        solvedY = m_trendline.SolveForYValue(defineX);
                    }
                    catch
                    {
                        solvedY = null;
                    }

                    foreach (DataRow row in m_regressionEquationDataTable.Rows)
                    {
                        // Matching is by type name. There is one row per type, so the search stops
                        // at the first match.
                        if (row["Trendline"].ToString() == m_trendline.TrendLineType.ToString())
                        {
                            if (solvedY == null)
                            {
                                row[solvedYColumnName] = DBNull.Value;
                            }
                            else
                            {
                                row[solvedYColumnName] = solvedY;
                            }
                            break;
                        }
                    }

                }
            }

            // Re-applied because the cell values just changed.
            GlobalDefinitions.ApplyDataFormat(this.kryptonDataGridViewCurveEquation, ApplicationSpace.ApplicationOptions.Decimal);
        }

        /// <summary>
        /// With an independent variable "Size", for example, this gives "Define [Size] =".
        /// </summary>
        private string GetDefinedIndependentVariableLabel()
        {
            return "Define [" + m_independentVariableName + "] =";
        }        
        
        /// <summary>
        /// Must produce the same name that CreateRegressionDataTable gave the column, since every
        /// lookup of that column goes through here.
        /// </summary>
        private string GetSolvedDependentVariableColumnName()
        {
            return "Solved [" + m_dependentVariableName + "]";
        }

        /// <summary>
        /// For each currently visible type, adds a star at (x, solved y) unless one already exists
        /// at that x, then rescales the axes. Any failure clears all stars and shows a message.
        /// </summary>
        private void GraphPoints()
        {
            try
            {
                // Empty text means no x, so existing stars are removed instead.
                if (kryptonTextBoxDefineIndepentVariable.Text.Length == 0)
                {
                    ClearGraphPoints();
                    return;
                }

                var xValue = Convert.ToDouble(kryptonTextBoxDefineIndepentVariable.Text);

                // Only types the global options mark visible get stars; hidden ones are left
                // alone.
                List<Trendline.TrendLineType> visibleTrenglineTypes = GlobalDefinitions.GetVisibleTrendlineTypes();

                if (m_trendline != null)
                {
                    foreach (Trendline.TrendLineType trendlineType in visibleTrenglineTypes)
                    {
                        m_trendline.TrendLineType = trendlineType;
                        // Prevents a duplicate star when the same x is applied again.
                        if (!m_trendline.IsGraphPointExist(xValue))
                        {
                            var yValue = Convert.ToDouble(m_trendline.SolveForYValue(xValue));
                            m_trendline.AddGraphPoints(xValue, yValue);
                            TrendLineGraphPointButtonClick(m_trendline);
                        }
                    }
                }
                // Rescaling lets the axes take in stars that fall outside the current range.
                chartCurveEquation.ChartAreas[0].RecalculateAxesScale();
            }
            catch
            {
                ClearGraphPoints();
                ApplicationSpace.EvroRixMessageBox.Show("The graph points value is too big or too small to show in the chart.");
            }
        }

        /// <summary>
        /// Removes the stored graph points and their chart stars for every visible, valid type.
        /// </summary>
        private void ClearGraphPoints()
        {
            var visibleTrendlineTypes = GlobalDefinitions.GetVisibleTrendlineTypes();

            foreach (var trendlineType in visibleTrendlineTypes)
            {
                if (m_trendline != null)
                {
                    m_trendline.TrendLineType = trendlineType;

                    if (m_trendline.IsValid())
                    {
                        m_trendline.ClearGraphPoints();
                        TrendLineClearPointsButtonClick(m_trendline);
                    }
                }
            }
            chartCurveEquation.ChartAreas[0].RecalculateAxesScale();
        }
        
        #endregion

        #region DBroilerplate Grid Event  

        /// <summary>
        /// A click on the check box column flips that row's stored value. Header clicks have
        /// RowIndex -1 and are ignored.
        /// </summary>
        private void kryptonDataGridViewCurveEquation_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.ColumnIndex == 0 && e.RowIndex != -1)
            {
                DataGridViewCell c = this.kryptonDataGridViewCurveEquation.Rows[e.RowIndex].Cells[0];
                bool isShow = !(bool)((DataGridViewCheckBoxCell)c).Value;
                CheckUnCheckTrendlines(e.RowIndex, isShow);
            }           
        }

        /// <summary>
        /// Sets the check box and reports the change to the curve finder with the variable and type
        /// names. This method does not change series visibility itself.
        /// </summary>
        public void CheckUnCheckTrendlines(int rowIndex, bool isShow)
        {
            DataGridViewCheckBoxCell c = (DataGridViewCheckBoxCell)this.kryptonDataGridViewCurveEquation.Rows[rowIndex].Cells[0];
            c.Value = isShow;

            var strTrendline = this.kryptonDataGridViewCurveEquation.Rows[rowIndex].Cells["Trendline"].Value.ToString();
            ApplicationSpace.CurveFinderUserControl.TrendlineShowChanged(m_independentVariableName, strTrendline, isShow);
        }

        /// <summary>
        /// Shows or hides a type's line and its star series together, then rescales the axes to the
        /// series that remain.
        /// </summary>
        public void ShowHideTrendlines(string seriesName, bool isShow)
        {
            Series trendlineSeries = chartCurveEquation.Series[seriesName];
            string graphPointSeriesName = GetGraphPointSeriesName(seriesName);
            Series trendlineGraphPointSeries = chartCurveEquation.Series[graphPointSeriesName];
            trendlineSeries.Enabled = isShow;
            trendlineGraphPointSeries.Enabled = isShow;
            chartCurveEquation.ChartAreas[0].RecalculateAxesScale();
        }

        /// <summary>
        /// Empty names are rejected before " GraphPoints" is appended.
        /// </summary>
        public string GetGraphPointSeriesName(string trendlineSeriesName)
        {
            if (string.IsNullOrEmpty(trendlineSeriesName))
            {
                throw new Exception("Series Name is null or empty!");
            }

            return trendlineSeriesName + " GraphPoints";
        }

        /// <summary>
        /// Enter applies the x value and then refreshes whether a finding can be created. Errors,
        /// such as non-numeric text, appear in the application's message box.
        /// </summary>
        public void kryptonTextBoxDefineIndepentVariable_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                try
                {
                    kryptonTextBoxDefineXValueChanged();
                    EnableCreateFindingIfPossible(this.kryptonDataGridViewCurveEquation);

                }
                catch (Exception ex)
                {
                    ApplicationSpace.EvroRixMessageBox.Show(ex.Message);
                }
            }
        }

        /// <summary>
        /// Old stars are cleared before the solved column is refilled and new stars are drawn, so
        /// stars from the previous x do not remain.
        /// </summary>
        private void kryptonTextBoxDefineXValueChanged()
        {
            ClearGraphPoints();
            FillSolvedY();        
            GraphPoints();
        }

        /// <summary>
        /// Runs for real clicks and for the synthesized ones from
        /// PushFindingContentToDataGridControls. It first records this grid as the last highlighted
        /// and applies grid styles, even for header clicks.
        /// </summary>
        public void kryptonDataGridViewCurveEquation_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (sender == null)
            {
                return;
            }

            KryptonDataGridView kdgv = sender as KryptonDataGridView;
            GlobalDefinitions.SetLastHighlightedDGV("Curve Finder", kdgv);
            GlobalDefinitions.SetDataGridViewControlGridStylesInSingleControl(ApplicationSpace.CurveFinderUserControl, kdgv);

            // Header row or header column clicks stop after the highlight.
            if (e.RowIndex < 0 || e.ColumnIndex < 0)
            {
                return;
            }

            // Right-click rebuilds the shared context menu. A Replace or Create item is added only
            // when CanCreateFinding allows it; the copy items are always added.
            if (e.Button == MouseButtons.Right)
            {
                ApplicationSpace.EvroRixMenuStrip.Items.Clear();
                if (CanCreateFinding(kdgv))
                {
                    // In replace mode, Replace Data Finding is offered instead of Create Data
                    // Finding.
                    if (ApplicationSpace.Workspace.IsReplacingFinding())
                    {
                        ToolStripMenuItem mnuReplaceFinding = new ToolStripMenuItem("Replace Data Finding");
                        mnuReplaceFinding.Click += new System.EventHandler(mnuReplaceDataFinding_Click);
                        ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { mnuReplaceFinding });
                    }
                    else
                    {
                        ToolStripMenuItem mnuCreateDataFinding = new ToolStripMenuItem("Create Data Finding");
                        mnuCreateDataFinding.Click += new System.EventHandler(mnuCreateDataFinding_Click);
                        ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { mnuCreateDataFinding });
                    }
                   
                }

                ToolStripMenuItem mnuCopy = new ToolStripMenuItem("Copy");
                mnuCopy.Click += new System.EventHandler(mnuCopy_Click);
                ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { mnuCopy });

                ToolStripMenuItem mnuCopyWithHeader = new ToolStripMenuItem("Copy With Header");
                mnuCopyWithHeader.Click += new System.EventHandler(mnuCopyWithHeader_Click);
                ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { mnuCopyWithHeader });

                // Show EvroRixMenuStrip
                if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
                {
                    // The screen cursor position is converted to grid coordinates for the menu.
                    System.Drawing.Point p = kdgv.PointToClient(System.Windows.Forms.Cursor.Position);
                    ApplicationSpace.EvroRixMenuStrip.Show(kdgv, p);
                }

            }
            else
            {
                // Any other button selects the cell through the shared helper.
                GlobalDefinitions.SelectDataGridViewCell(kdgv, e.RowIndex, e.ColumnIndex, false);
            }
        }

        /// <summary>
        /// Builds replacement content from the selected cell's row and opens the save dialog in
        /// Replace mode. The swap itself happens in MessageBoxButtonClicked after the user
        /// confirms.
        /// </summary>
        private void mnuReplaceDataFinding_Click(object sender, EventArgs e)
        {
            if (this.kryptonDataGridViewCurveEquation.SelectedCells.Count != 1)
            {
                return;
            }

            DataGridViewCell dgvCell = this.kryptonDataGridViewCurveEquation.SelectedCells[0];
            string solvedYColumnName = GetSolvedDependentVariableColumnName();

            m_newFindingContent = new FindingContent(ApplicationSpace.Workspace.FindingContent.FindingId);
            m_newFindingContent.Id = ApplicationSpace.Workspace.FindingContent.Id;
            m_newFindingContent.Name = m_independentVariableName + " --- " + m_dependentVariableName;
            // Unlike the create path, the column name comes from the ribbon's selected column, not
            // from the dependent variable.
            m_newFindingContent.ColumnName = ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName;
            // The cast needs a double in the row's Solved cell. CanCreateFinding checks this
            // before the menu item is offered.
            m_newFindingContent.Value = (double)dgvCell.OwningRow.Cells[solvedYColumnName].Value;
            m_newFindingContent.Method = GlobalDefinitions.FindingMethodDict[GlobalDefinitions.FindingMethodEnum.CurveFit];

            // Throws if the grid lacks a column that the statistics below are read from.
            if (!this.kryptonDataGridViewCurveEquation.Columns.Contains("Trendline"))
            {
                throw new Exception("Missing Trendline column!");
            }
            if (!this.kryptonDataGridViewCurveEquation.Columns.Contains("R^2"))
            {
                throw new Exception("Missing R^2 column!");
            }
            if (!this.kryptonDataGridViewCurveEquation.Columns.Contains("Standard Error"))
            {
                throw new Exception("Missing Standard Error column!");
            }

            m_newFindingContent.Type = dgvCell.OwningRow.Cells["Trendline"].FormattedValue.ToString();
            m_newFindingContent.RSquare = (double)dgvCell.OwningRow.Cells["R^2"].Value;
            m_newFindingContent.StdEOrStdD = (double)dgvCell.OwningRow.Cells["Standard Error"].Value;

            // The dialog gets a copy, so the stored finding is not edited through the form.
            ApplicationSpace.SaveFindingForm.Finding = ApplicationSpace.Workspace.GetFinding(m_newFindingContent.FindingId).Copy();

            ApplicationSpace.SaveFindingForm.FindingContent = m_newFindingContent;
            ApplicationSpace.SaveFindingForm.FindingActionEnum = GlobalDefinitions.FindingActionEnum.Replace;
            ApplicationSpace.SaveFindingForm.CurrentControl = GlobalDefinitions.ApplicationControls.CurveFinder;

            ApplicationSpace.SaveFindingForm.ShowDialog();
        }

        /// <summary>
        /// Builds new curve-fit content from the selected cell's row and opens the save dialog in
        /// Create mode.
        /// </summary>
        private void mnuCreateDataFinding_Click(object sender, EventArgs e)
        {
            if (this.kryptonDataGridViewCurveEquation.SelectedCells.Count != 1)
            {
                return;
            }

            DataGridViewCell dgvCell = this.kryptonDataGridViewCurveEquation.SelectedCells[0];
            string solvedYColumnName = GetSolvedDependentVariableColumnName();

            Finding finding = ApplicationSpace.Workspace.GetNewOrExistingCostObjectFinding();
            // A finding id already chosen on the ribbon replaces the id of the new or existing
            // cost-object finding.
            if (ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions.FindingId != Guid.Empty)
            {
                finding.Id = ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions.FindingId;
            }
            
            FindingContent findingContent = new FindingContent(finding.Id);
            findingContent.Name = m_independentVariableName + " --- " + m_dependentVariableName;
            // The content is attached to the dependent variable's column.
            findingContent.ColumnName = m_dependentVariableName;
            findingContent.Value = (double)dgvCell.OwningRow.Cells[solvedYColumnName].Value;
            findingContent.Method = GlobalDefinitions.FindingMethodDict[GlobalDefinitions.FindingMethodEnum.CurveFit];

            if (!this.kryptonDataGridViewCurveEquation.Columns.Contains("Trendline"))
            {
                throw new Exception("Missing Trendline column!");
            }
            if (!this.kryptonDataGridViewCurveEquation.Columns.Contains("R^2"))
            {
                throw new Exception("Missing R^2 column!");
            }
            if (!this.kryptonDataGridViewCurveEquation.Columns.Contains("Standard Error"))
            {
                throw new Exception("Missing Standard Error column!");
            }

            findingContent.Type = dgvCell.OwningRow.Cells["Trendline"].FormattedValue.ToString();
            findingContent.RSquare = (double)dgvCell.OwningRow.Cells["R^2"].Value;
            findingContent.StdEOrStdD = (double)dgvCell.OwningRow.Cells["Standard Error"].Value;

            ApplicationSpace.SaveFindingForm.Finding = finding;
            ApplicationSpace.SaveFindingForm.FindingContent = findingContent;
            ApplicationSpace.SaveFindingForm.FindingActionEnum = GlobalDefinitions.FindingActionEnum.Create;
            ApplicationSpace.SaveFindingForm.CurrentControl = GlobalDefinitions.ApplicationControls.CurveFinder;
            ApplicationSpace.SaveFindingForm.ShowDialog();
        }

        private void mnuCopy_Click(object sender, EventArgs e)
        {
            // Copies the grid without headers.
            GlobalDefinitions.CopyDataGridViewToClipboard(kryptonDataGridViewCurveEquation, DataGridViewClipboardCopyMode.EnableWithoutHeaderText);
        }

        private void mnuCopyWithHeader_Click(object sender, EventArgs e)
        {
            // Copies the grid with headers.
            GlobalDefinitions.CopyDataGridViewToClipboard(kryptonDataGridViewCurveEquation, DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText);
        }


        /// <summary>
        /// Moves the text box so it starts at the label's right edge whenever the label's size
        /// changes.
        /// </summary>
        private void kryptonLabelDefineIndepentVariable_Resize(object sender, EventArgs e)
        {
            int x = this.kryptonLabelDefineIndepentVariable.Left + this.kryptonLabelDefineIndepentVariable.Width;
            System.Drawing.Point p = new System.Drawing.Point(x, this.kryptonLabelDefineIndepentVariable.Location.Y);
            this.kryptonTextBoxDefineIndepentVariable.Location = p;
        }

        #endregion

        #region Chart Mouse Click Event

        /// <summary>
        /// Over the plotting area or gridlines, draws a red vertical cursor line at the pointer and
        /// shows its x value using the decimal setting. Anywhere else, both are removed.
        /// </summary>
        private void chartDbClickChart_MouseMove(object sender, MouseEventArgs e)
        {
            Chart chart = sender as Chart;
            HitTestResult hittestResult = chart.HitTest(e.X, e.Y);

            if (hittestResult.ChartElementType == ChartElementType.PlottingArea | hittestResult.ChartElementType == ChartElementType.Gridlines)
            {
                System.Drawing.Point point = new System.Drawing.Point(e.X, e.Y);

                chart.ChartAreas["ChartArea"].CursorX.LineColor = Color.Red;
                chart.ChartAreas["ChartArea"].CursorX.SetCursorPixelPosition(point, true);
                var xAxisValue = chart.ChartAreas["ChartArea"].AxisX.PixelPositionToValue(point.X);
                m_xAxisValueToolTip.SetToolTip(chart, xAxisValue.ToString(GlobalDefinitions.FormattedStyle(xAxisValue, ApplicationSpace.ApplicationOptions.Decimal)));
            }
            else
            {
                RemoveToolTip();
            }
        }

        /// <summary>
        /// Makes the cursor line transparent instead of removing it, so the next move only needs to
        /// colour it again.
        /// </summary>
        private void RemoveToolTip()
        {
            // delete cursor dahsline
            chartCurveEquation.ChartAreas["ChartArea"].CursorX.LineColor = Color.Transparent;
            m_xAxisValueToolTip.RemoveAll();
        }

        /// <summary>
        /// Recorded so ChartMouseLeftClicked can tell a click from a drag.
        /// </summary>
        private void chartDbClickChart_MouseDown(object sender, MouseEventArgs e)
        {
            m_previousXAxisPosition = e.X;
            m_previousYAxisPosision = e.Y;
        }

        /// <summary>
        /// Every rebind re-formats numbers and sizes columns to their content.
        /// </summary>
        private void kryptonDataGridViewCurveEquation_DataSourceChanged(object sender, EventArgs e)
        {
            GlobalDefinitions.ApplyDataFormat(sender as DataGridView, ApplicationSpace.ApplicationOptions.Decimal);
            this.kryptonDataGridViewCurveEquation.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);
        }

        /// <summary>
        /// Left button may set x. Every other button opens the chart menu. The tooltip and cursor
        /// line are removed in both cases.
        /// </summary>
        private void chartDbClickChart_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                ChartMouseLeftClicked(e.X, e.Y);
            }
            else
            {
                ChartMouseRightClicked();
            }
            RemoveToolTip();
        }

        /// <summary>
        /// A mouse-down at (120,80) followed by a mouse-up at (121,80) is a drag, for example a
        /// zoom, and is ignored.
        /// </summary>
        private void ChartMouseLeftClicked(int X, int Y)
        {
            if (X != m_previousXAxisPosition || Y != m_previousYAxisPosision)
            {
                return;
            }

            System.Drawing.Point point = new System.Drawing.Point(X, Y);
            HitTestResult hittestResult = chartCurveEquation.HitTest(X, Y);
            if (hittestResult.ChartElementType == ChartElementType.PlottingArea | hittestResult.ChartElementType == ChartElementType.Gridlines)
            {

                // The pixel is converted to an axis value, formatted, and then run through the
                // same path as pressing Enter in the text box.
                var xAxisValue = chartCurveEquation.ChartAreas["ChartArea"].AxisX.PixelPositionToValue(point.X);
                kryptonTextBoxDefineIndepentVariable.Text = xAxisValue.ToString(GlobalDefinitions.FormattedStyle(xAxisValue, ApplicationSpace.ApplicationOptions.Decimal));

                kryptonTextBoxDefineXValueChanged();
            }
        }

        /// <summary>
        /// Rebuilds the shared menu with reset, clear-points and copy items. It is shown only when
        /// the owner is EvroRix.
        /// </summary>
        private void ChartMouseRightClicked()
        {
            ApplicationSpace.EvroRixMenuStrip.Items.Clear();

            ToolStripMenuItem mnuResetChart = new ToolStripMenuItem("Reset Chart");
            mnuResetChart.Click += new System.EventHandler(mnuResetChart_Click);
            ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { mnuResetChart });

            ToolStripMenuItem mnuClearGraphPoints = new ToolStripMenuItem("Clear GraphPoints");
            mnuClearGraphPoints.Click += new System.EventHandler(mnuClearGraphPoints_Click);
            ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { mnuClearGraphPoints });

            ToolStripMenuItem mnuCopyChart = new ToolStripMenuItem("Copy");
            mnuCopyChart.Click += new System.EventHandler(mnuCopyChart_Click);
            ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { mnuCopyChart });

            // Show EvroRixMenuStrip
            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
            {
                System.Drawing.Point p = chartCurveEquation.PointToClient(System.Windows.Forms.Cursor.Position);
                ApplicationSpace.EvroRixMenuStrip.Show(chartCurveEquation, p);
            }
        }

        private void mnuResetChart_Click(object sender, EventArgs e)
        {
            GlobalDefinitions.ResetChart(chartCurveEquation);
        }

        /// <summary>
        /// Emptying the text makes FillSolvedY clear the solved column and GraphPoints remove the
        /// stars.
        /// </summary>
        private void mnuClearGraphPoints_Click(object sender, EventArgs e)
        {
            this.kryptonTextBoxDefineIndepentVariable.Text = "";
            kryptonTextBoxDefineXValueChanged();
        }

        private void mnuCopyChart_Click(object sender, EventArgs e)
        {
            GlobalDefinitions.CopyChartToClipboard(this.chartCurveEquation);
        }

        /// <summary>
        /// Restores the default cursor once the count of whole-chart paints reaches the number of
        /// chart areas, which is one. Because the count only resets on clear, this happens on the
        /// first full paint after each clear.
        /// </summary>
        private void chartCurveEquation_PostPaint(object sender, ChartPaintEventArgs e)
        {
            if (e.ChartElement is Chart)
            {
                m_postPaintCountOnChartElement += 1;
                if (m_postPaintCountOnChartElement == chartCurveEquation.ChartAreas.Count)
                {
                    System.Windows.Forms.Cursor.Current = Cursors.Default;
                }
            }
        }

        private void kryptonDataGridViewCurveEquation_KeyDown(object sender, KeyEventArgs e)
        {
            // Lets the shared helper handle Ctrl+C on this grid.
            GlobalDefinitions.CtrlCPressed((KryptonDataGridView)sender);
        }

        /// <summary>
        /// Entering the grid updates the ribbon's Create Finding button from the current selection.
        /// </summary>
        private void kryptonDataGridViewCurveEquation_Enter(object sender, EventArgs e)
        {
            KryptonDataGridView kdgv = sender as KryptonDataGridView;
            EnableCreateFindingIfPossible(kdgv);
        }

        /// <summary>
        /// Leaving the grid disables Create Finding. Assigning the options object back to its own
        /// property runs that property's setter again with the changed flag.
        /// </summary>
        private void kryptonDataGridViewCurveEquation_Leave(object sender, EventArgs e)
        {
            if (ApplicationSpace.Workspace != null)
            {
                ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions.CreateFindingButtonEnabled = false;
                ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions = ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions;
            }
        }

        /// <summary>
        /// A mouse-up can change the selection, so the ribbon button is re-evaluated.
        /// </summary>
        public void kryptonDataGridViewCurveEquation_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            KryptonDataGridView kdgv = sender as KryptonDataGridView;
            EnableCreateFindingIfPossible(kdgv);
        }

        private void EnableCreateFindingIfPossible(KryptonDataGridView kdgv)
        {
            bool canCreateFinding = CanCreateFinding(kdgv);
            // Passes the CanCreateFinding result to the workspace's Create Finding button.
            ApplicationSpace.Workspace.EnableDisableCreateFindingButton(canCreateFinding);
        }

        /// <summary>
        /// True only when licensed, outside transactional view, the dependent column allows
        /// findings, and exactly one selected cell sits in the Solved column with a number that is
        /// not NaN. A cell holding 12.5 gives true. An empty cell (DBNull turns into ""), a cell in
        /// another column, or two selected cells give false.
        /// </summary>
        private bool CanCreateFinding(KryptonDataGridView kdgv)
        {
            if(kdgv == null || !ApplicationSpace.IsLicensed || ApplicationSpace.ApplicationState == GlobalDefinitions.ApplicationState.TransactionalView)
            {
                return false;
            }

            if (!GlobalDefinitions.CanCreateFindingOnDependentVariableColumn())
            {
                return false;
            }

            string solvedYColumnName = GetSolvedDependentVariableColumnName();

            int selectCellCount = this.kryptonDataGridViewCurveEquation.GetCellCount(DataGridViewElementStates.Selected);

            int columnIndex = -1;
            string columnName = "";
            string cellValue = "";
            if (selectCellCount == 1)
            {
                columnIndex = this.kryptonDataGridViewCurveEquation.SelectedCells[0].ColumnIndex;
                columnName = this.kryptonDataGridViewCurveEquation.Columns[columnIndex].Name;
                // A selection outside the Solved column leaves cellValue empty, which fails the
                // test below.
                if (columnName == solvedYColumnName && this.kryptonDataGridViewCurveEquation.SelectedCells[0].OwningRow.Cells[columnName].Value != null)
                {
                    cellValue = this.kryptonDataGridViewCurveEquation.SelectedCells[0].OwningRow.Cells[columnName].Value.ToString();
                }
            }

            double cellDoubleValue = 0;
            // "NaN" parses successfully, so the IsNaN check is still needed.
            bool isCellValueDouble = Double.TryParse(cellValue, out cellDoubleValue);

            if (cellValue.Length == 0 || !isCellValueDouble || double.IsNaN(cellDoubleValue))
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        private void kryptonDataGridViewCurveEquation_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Re-applies decimal formatting after a header click.
            GlobalDefinitions.ApplyDataFormat(this.kryptonDataGridViewCurveEquation, ApplicationSpace.ApplicationOptions.Decimal);
        }
        #endregion

        /// <summary>
        /// Disposes owned components when disposing, then lets the base control clean up.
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
        /// Builds the layout. A horizontal split container holds the header group in Panel1 and the
        /// chart in Panel2. The header's table puts the x label, x text box and observations label
        /// on row 0 and the grid, spanning all three columns, on row 1. The chart starts with one
        /// area named "ChartArea1", one legend and one series, and the grid, text box, label and
        /// chart events are wired here.
        /// </summary>
        private void InitializeComponent()
        {
            System.Windows.Forms.DataVisualization.Charting.ChartArea chartArea1 = new System.Windows.Forms.DataVisualization.Charting.ChartArea();
            System.Windows.Forms.DataVisualization.Charting.Legend legend1 = new System.Windows.Forms.DataVisualization.Charting.Legend();
            System.Windows.Forms.DataVisualization.Charting.Series series1 = new System.Windows.Forms.DataVisualization.Charting.Series();
            this.mySplitContainerCurveEquation = new MySplitContainer();
            this.kryptonHeaderGroupTop = new Krypton.Toolkit.KryptonHeaderGroup();
            this.buttonSpecHeaderGroupRegressionEquation = new Krypton.Toolkit.ButtonSpecHeaderGroup();
            this.kryptonPanelRegression = new Krypton.Toolkit.KryptonPanel();
            this.tableLayoutPanelCurveEquation = new System.Windows.Forms.TableLayoutPanel();
            this.kryptonLabelDefineIndepentVariable = new Krypton.Toolkit.KryptonLabel();
            this.kryptonDataGridViewCurveEquation = new Krypton.Toolkit.KryptonDataGridView();
            this.kryptonLabelObservations = new Krypton.Toolkit.KryptonLabel();
            this.kryptonTextBoxDefineIndepentVariable = new Krypton.Toolkit.KryptonTextBox();
            this.chartCurveEquation = new System.Windows.Forms.DataVisualization.Charting.Chart();
            ((System.ComponentModel.ISupportInitialize)(this.mySplitContainerCurveEquation)).BeginInit();
            this.mySplitContainerCurveEquation.Panel1.SuspendLayout();
            this.mySplitContainerCurveEquation.Panel2.SuspendLayout();
            this.mySplitContainerCurveEquation.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupTop)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupTop.Panel)).BeginInit();
            this.kryptonHeaderGroupTop.Panel.SuspendLayout();
            this.kryptonHeaderGroupTop.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonPanelRegression)).BeginInit();
            this.kryptonPanelRegression.SuspendLayout();
            this.tableLayoutPanelCurveEquation.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonDataGridViewCurveEquation)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chartCurveEquation)).BeginInit();
            this.SuspendLayout();
            // 
            // mySplitContainerCurveEquation
            // 
            this.mySplitContainerCurveEquation.Cursor = System.Windows.Forms.Cursors.Default;
            this.mySplitContainerCurveEquation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mySplitContainerCurveEquation.Location = new System.Drawing.Point(0, 0);
            this.mySplitContainerCurveEquation.Name = "mySplitContainerCurveEquation";
            this.mySplitContainerCurveEquation.Orientation = System.Windows.Forms.Orientation.Horizontal;
            this.mySplitContainerCurveEquation.Panel1.Controls.Add(this.kryptonHeaderGroupTop);
            this.mySplitContainerCurveEquation.Panel2.Controls.Add(this.chartCurveEquation);
            this.mySplitContainerCurveEquation.Size = new System.Drawing.Size(744, 514);
            this.mySplitContainerCurveEquation.SplitterDistance = 193;
            this.mySplitContainerCurveEquation.TabIndex = 0;
            // 
            // kryptonHeaderGroupTop
            // 
            this.kryptonHeaderGroupTop.ButtonSpecs.AddRange(new Krypton.Toolkit.ButtonSpecHeaderGroup[] {
            this.buttonSpecHeaderGroupRegressionEquation});
            this.kryptonHeaderGroupTop.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonHeaderGroupTop.HeaderVisibleSecondary = false;
            this.kryptonHeaderGroupTop.Location = new System.Drawing.Point(0, 0);
            this.kryptonHeaderGroupTop.Name = "kryptonHeaderGroupTop";
            this.kryptonHeaderGroupTop.Panel.Controls.Add(this.kryptonPanelRegression);
            this.kryptonHeaderGroupTop.Size = new System.Drawing.Size(744, 193);
            this.kryptonHeaderGroupTop.StateCommon.HeaderPrimary.Content.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.kryptonHeaderGroupTop.TabIndex = 1;
            this.kryptonHeaderGroupTop.ValuesPrimary.Heading = "Curve Equation";
            this.kryptonHeaderGroupTop.ValuesPrimary.Image = null;
            // 
            // buttonSpecHeaderGroupRegressionEquation
            // 
            this.buttonSpecHeaderGroupRegressionEquation.Type = Krypton.Toolkit.PaletteButtonSpecStyle.ArrowUp;
            this.buttonSpecHeaderGroupRegressionEquation.UniqueName = "01B8839034EB4BEF3E9BDE89063FF413";
            // 
            // kryptonPanelRegression
            // 
            this.kryptonPanelRegression.Controls.Add(this.tableLayoutPanelCurveEquation);
            this.kryptonPanelRegression.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonPanelRegression.Location = new System.Drawing.Point(0, 0);
            this.kryptonPanelRegression.Name = "kryptonPanelRegression";
            this.kryptonPanelRegression.Size = new System.Drawing.Size(742, 171);
            this.kryptonPanelRegression.TabIndex = 2;
            // 
            // tableLayoutPanelCurveEquation
            // 
            this.tableLayoutPanelCurveEquation.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanelCurveEquation.ColumnCount = 3;
            this.tableLayoutPanelCurveEquation.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40F));
            this.tableLayoutPanelCurveEquation.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30F));
            this.tableLayoutPanelCurveEquation.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30F));
            this.tableLayoutPanelCurveEquation.Controls.Add(this.kryptonLabelDefineIndepentVariable, 0, 0);
            this.tableLayoutPanelCurveEquation.Controls.Add(this.kryptonDataGridViewCurveEquation, 0, 1);
            this.tableLayoutPanelCurveEquation.Controls.Add(this.kryptonLabelObservations, 2, 0);
            this.tableLayoutPanelCurveEquation.Controls.Add(this.kryptonTextBoxDefineIndepentVariable, 1, 0);
            this.tableLayoutPanelCurveEquation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelCurveEquation.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelCurveEquation.Name = "tableLayoutPanelCurveEquation";
            this.tableLayoutPanelCurveEquation.RowCount = 2;
            this.tableLayoutPanelCurveEquation.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanelCurveEquation.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelCurveEquation.Size = new System.Drawing.Size(742, 171);
            this.tableLayoutPanelCurveEquation.TabIndex = 6;
            // 
            // kryptonLabelDefineIndepentVariable
            // 
            this.kryptonLabelDefineIndepentVariable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonLabelDefineIndepentVariable.Location = new System.Drawing.Point(0, 0);
            this.kryptonLabelDefineIndepentVariable.Margin = new System.Windows.Forms.Padding(0);
            this.kryptonLabelDefineIndepentVariable.Name = "kryptonLabelDefineIndepentVariable";
            this.kryptonLabelDefineIndepentVariable.Size = new System.Drawing.Size(296, 30);
            this.kryptonLabelDefineIndepentVariable.TabIndex = 4;
            this.kryptonLabelDefineIndepentVariable.Values.Text = "Define [] =";
            this.kryptonLabelDefineIndepentVariable.Resize += new System.EventHandler(this.kryptonLabelDefineIndepentVariable_Resize);
            // 
            // kryptonDataGridViewCurveEquation
            // 
            this.kryptonDataGridViewCurveEquation.AllowUserToAddRows = false;
            this.kryptonDataGridViewCurveEquation.AllowUserToDeleteRows = false;
            this.kryptonDataGridViewCurveEquation.AllowUserToResizeRows = false;
            this.kryptonDataGridViewCurveEquation.ColumnHeadersHeight = 30;
            this.tableLayoutPanelCurveEquation.SetColumnSpan(this.kryptonDataGridViewCurveEquation, 3);
            this.kryptonDataGridViewCurveEquation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonDataGridViewCurveEquation.Location = new System.Drawing.Point(3, 33);
            this.kryptonDataGridViewCurveEquation.Name = "kryptonDataGridViewCurveEquation";
            this.kryptonDataGridViewCurveEquation.ReadOnly = true;
            this.kryptonDataGridViewCurveEquation.RowHeadersVisible = false;
            this.kryptonDataGridViewCurveEquation.Size = new System.Drawing.Size(736, 135);
            this.kryptonDataGridViewCurveEquation.TabIndex = 0;
            this.kryptonDataGridViewCurveEquation.DataSourceChanged += new System.EventHandler(this.kryptonDataGridViewCurveEquation_DataSourceChanged);
            this.kryptonDataGridViewCurveEquation.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.kryptonDataGridViewCurveEquation_CellContentClick);
            this.kryptonDataGridViewCurveEquation.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.kryptonDataGridViewCurveEquation_CellMouseDown);
            this.kryptonDataGridViewCurveEquation.CellMouseUp += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.kryptonDataGridViewCurveEquation_CellMouseUp);
            this.kryptonDataGridViewCurveEquation.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.kryptonDataGridViewCurveEquation_ColumnHeaderMouseClick);
            this.kryptonDataGridViewCurveEquation.Enter += new System.EventHandler(this.kryptonDataGridViewCurveEquation_Enter);
            this.kryptonDataGridViewCurveEquation.KeyDown += new System.Windows.Forms.KeyEventHandler(this.kryptonDataGridViewCurveEquation_KeyDown);
            this.kryptonDataGridViewCurveEquation.Leave += new System.EventHandler(this.kryptonDataGridViewCurveEquation_Leave);
            // 
            // kryptonLabelObservations
            // 
            this.kryptonLabelObservations.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.kryptonLabelObservations.Location = new System.Drawing.Point(603, 5);
            this.kryptonLabelObservations.Margin = new System.Windows.Forms.Padding(0);
            this.kryptonLabelObservations.Name = "kryptonLabelObservations";
            this.kryptonLabelObservations.Size = new System.Drawing.Size(139, 20);
            this.kryptonLabelObservations.TabIndex = 5;
            this.kryptonLabelObservations.Values.Text = "Observations: __________";
            // 
            // kryptonTextBoxDefineIndepentVariable
            // 
            this.kryptonTextBoxDefineIndepentVariable.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.kryptonTextBoxDefineIndepentVariable.Enabled = false;
            this.kryptonTextBoxDefineIndepentVariable.Location = new System.Drawing.Point(333, 3);
            this.kryptonTextBoxDefineIndepentVariable.Margin = new System.Windows.Forms.Padding(0);
            this.kryptonTextBoxDefineIndepentVariable.Name = "kryptonTextBoxDefineIndepentVariable";
            this.kryptonTextBoxDefineIndepentVariable.Size = new System.Drawing.Size(148, 23);
            this.kryptonTextBoxDefineIndepentVariable.TabIndex = 4;
            this.kryptonTextBoxDefineIndepentVariable.KeyDown += new System.Windows.Forms.KeyEventHandler(this.kryptonTextBoxDefineIndepentVariable_KeyDown);
            // 
            // chartCurveEquation
            // 
            chartArea1.Name = "ChartArea1";
            this.chartCurveEquation.ChartAreas.Add(chartArea1);
            this.chartCurveEquation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chartCurveEquation.Enabled = false;
            legend1.Name = "Legend1";
            this.chartCurveEquation.Legends.Add(legend1);
            this.chartCurveEquation.Location = new System.Drawing.Point(0, 0);
            this.chartCurveEquation.Name = "chartCurveEquation";
            series1.ChartArea = "ChartArea1";
            series1.Legend = "Legend1";
            series1.Name = "Series1";
            this.chartCurveEquation.Series.Add(series1);
            this.chartCurveEquation.Size = new System.Drawing.Size(744, 317);
            this.chartCurveEquation.TabIndex = 1;
            this.chartCurveEquation.GetToolTipText += new System.EventHandler<System.Windows.Forms.DataVisualization.Charting.ToolTipEventArgs>(this.chartDbClickChart_GetToolTipText);
            this.chartCurveEquation.PostPaint += new System.EventHandler<System.Windows.Forms.DataVisualization.Charting.ChartPaintEventArgs>(this.chartCurveEquation_PostPaint);
            this.chartCurveEquation.MouseDown += new System.Windows.Forms.MouseEventHandler(this.chartDbClickChart_MouseDown);
            this.chartCurveEquation.MouseMove += new System.Windows.Forms.MouseEventHandler(this.chartDbClickChart_MouseMove);
            this.chartCurveEquation.MouseUp += new System.Windows.Forms.MouseEventHandler(this.chartDbClickChart_MouseUp);
            // 
            // CurveEquationUserControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.mySplitContainerCurveEquation);
            this.Name = "CurveEquationUserControl";
            this.Size = new System.Drawing.Size(744, 514);
            this.mySplitContainerCurveEquation.Panel1.ResumeLayout(false);
            this.mySplitContainerCurveEquation.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.mySplitContainerCurveEquation)).EndInit();
            this.mySplitContainerCurveEquation.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupTop.Panel)).EndInit();
            this.kryptonHeaderGroupTop.Panel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonHeaderGroupTop)).EndInit();
            this.kryptonHeaderGroupTop.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonPanelRegression)).EndInit();
            this.kryptonPanelRegression.ResumeLayout(false);
            this.tableLayoutPanelCurveEquation.ResumeLayout(false);
            this.tableLayoutPanelCurveEquation.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonDataGridViewCurveEquation)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chartCurveEquation)).EndInit();
            this.ResumeLayout(false);
        }
    }
}

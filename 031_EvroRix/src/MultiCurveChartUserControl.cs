/*
 * Shows a fitted multiple linear regression in three parts: the equation text, two small
 * Name/Value grids, and a scatter chart of observed against calculated values with an ideal y = x
 * line. MakeChart is the entry point. It clears the old state, fills the two DataTables and the
 * parallel point lists from the workspace data table, then builds the chart settings, series,
 * point data and axes in that order. Editing an independent value flows through CellValueChanged,
 * UpdateDependDataGridView and UpdateDependentVariableValue, which asks the workspace fit engine
 * for the new dependent value. A single selected dependent value can become a finding through the
 * shared save form, ribbon button and menu strip held by ApplicationSpace. The control owns both
 * tables for its whole life and reuses them, clearing rows rather than replacing them.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using Krypton.Toolkit;
using TPDotNetDll.Statistics.Analysis;

namespace EvroRix
{
    public partial class MultiCurveChartUserControl : EvroRixBaseControl
    {
        /// <summary>
        /// Header group height recorded by OnUpDown when it collapses the top panel, and read back
        /// when it expands it again.
        /// </summary>
        private int _heightUpDown;
        /// <summary>
        /// Holds one row, the dependent variable, with both columns read-only. Code that writes
        /// Value unlocks the column, writes, then locks it again.
        /// </summary>
        private DataTable m_dependentVariableDataTable;
        /// <summary>
        /// One row per independent variable. Only Name is read-only, so values typed into the grid
        /// can be stored in Value.
        /// </summary>
        private DataTable m_independentVariableDataTable;
        /// <summary>
        /// Set by UpdateMememberVariables once every requested column name is found in the
        /// workspace table.
        /// </summary>
        private CYVIZOMultipleLinearRegressionAnalysis m_mlr;
        /// <summary>
        /// Built by mnuReplaceDataFinding_Click and read later by MessageBoxButtonClicked, so the
        /// replace menu action has to run before the confirmation handler.
        /// </summary>
        private FindingContent m_newFindingContent;
        /// <summary>
        /// Non-null only while the mouse is over the equation text box. It is created on enter and
        /// disposed on leave.
        /// </summary>
        private ToolTip m_equationToolTip;
        /// <summary>
        /// Counts PostPaint calls for the whole chart element. It returns to zero each time it
        /// reaches the number of chart areas.
        /// </summary>
        private int m_postPaintCountOnChartElement;

        /// <summary>
        /// Assigning the same table again rebinds the dependent grid, and other methods use this as
        /// a refresh.
        /// </summary>
        public DataTable DependentVariableDataTable
        {
            get { return m_dependentVariableDataTable; }
            set
            {
                m_dependentVariableDataTable = value;
                kryptonDataGridViewDependentVariable.DataSource = m_dependentVariableDataTable;
            }
        }

        /// <summary>
        /// Besides rebinding, the setter recomputes the dependent value. Every reassignment
        /// therefore refreshes both grids.
        /// </summary>
        public DataTable IndependentVariableDataTable
        {
            get { return m_independentVariableDataTable; }
            set
            {
                m_independentVariableDataTable = value;
                kryptonDataGridViewIndependentVariables.DataSource = m_independentVariableDataTable;
                UpdateDependDataGridView();
            }
        }

        /// <summary>
        /// Used both as axis titles and inside point tooltips. X holds the observed dependent value
        /// and Y the value the equation calculates.
        /// </summary>
        private string m_xAxisName = "Actual";
        private string m_yAxisName = "Calculated";
        /// <summary>
        /// Name of the line series. SetTrendlineSeriesData looks the series up by this name.
        /// </summary>
        private string m_trendlineSeriesName = "Ideal";

        /// <summary>
        /// Parallel to m_yList and to m_multiCurveIndependentVariableDataList: index i in each
        /// refers to the same source row. GenerateToolTip relies on this.
        /// </summary>
        private List<double> m_xList = new List<double>();
        private List<double> m_yList = new List<double>();

        /// <summary>
        /// Per-point source row name and independent values, used only to build point tooltips.
        /// </summary>
        private List<GlobalDefinitions.MultiCurveIndependentVariableData> m_multiCurveIndependentVariableDataList = new List<GlobalDefinitions.MultiCurveIndependentVariableData>();

        /// <summary>
        /// InitializeComponent must run first so the header button exists before its Click is
        /// wired. SetDefaultValues then creates the empty tables and hides the control until
        /// MakeChart succeeds.
        /// </summary>
        public MultiCurveChartUserControl()
        {
            InitializeComponent();

            buttonSpecHeaderGroupMultiCurveChart.Click += new EventHandler(OnUpDown);

            SetDefaultValues();
        }

        /// <summary>
        /// Acts only when the workspace's current finding content uses the MultiCurveFit method and
        /// its finding exists. It then runs the create path and presses the save form's OK itself.
        /// </summary>
        public void AddFindingEquation(object sender, EventArgs e)
        {
            if (ApplicationSpace.Workspace.FindingContent.Method != GlobalDefinitions.FindingMethodDict[GlobalDefinitions.FindingMethodEnum.MultiCurveFit])
            {
                return;
            } //if

            // Without exactly one selected cell nothing is created, so the dialog's OK handler
            // never runs on its earlier contents.
            Finding findingToAdd = ApplicationSpace.Workspace.ProjectFindings.GetFinding(ApplicationSpace.Workspace.FindingContent.FindingId);
            if (findingToAdd == null || kryptonDataGridViewDependentVariable.SelectedCells.Count != 1)
            {
                return;
            } //if

            // Passing the Finding as sender makes mnuCreateDataFinding_Click copy its Name onto
            // the new or existing finding.
            mnuCreateDataFinding_Click(findingToAdd, null);
            // Runs after mnuCreateDataFinding_Click returns from its ShowDialog call, with null
            // sender and arguments.
            ApplicationSpace.SaveFindingForm.kryptonButtonOK_Click(null, null);
        } //AddFindingEquation

        /// <summary>
        /// Clears the grids, chart, equation text, point lists and table rows once a finding has
        /// been added.
        /// </summary>
        public void OnPostAddFindingEquation()
        {
            ClearControls();
        }

        /// <summary>
        /// Performs a replacement only when all three hold: the message box was the
        /// replace-MultiCurve prompt, the answer was Yes, and the save form belongs to this finder.
        /// The new content takes the old content's position.
        /// </summary>
        public void MessageBoxButtonClicked(Object sender, EventArgs e)
        {
            if (ApplicationSpace.EvroRixMessageBox == null)
            {
                return;
            }

            if (ApplicationSpace.EvroRixMessageBox.MessageBoxActionEnum == GlobalDefinitions.MessageBoxActionEnum.ReplaceMultiCurveFinding &&
                ApplicationSpace.EvroRixMessageBox.DialogResult == DialogResult.Yes &&
                ApplicationSpace.SaveFindingForm.CurrentControl == GlobalDefinitions.ApplicationControls.MultiCurveFinder)
            {
                // Keeps the identity of the content being replaced.
                m_newFindingContent.Id = ApplicationSpace.Workspace.FindingContent.Id;
                // The index returned for the removed content is passed to AddFindingContent, so
                // the new content lands in the same slot in the finding's list.
                int contentIndex = ApplicationSpace.Workspace.ProjectFindings.RemoveFindingContent(ApplicationSpace.Workspace.LastPushedFindingContent, false);
                Finding finding = ApplicationSpace.Workspace.GetFinding(m_newFindingContent.FindingId);
                ApplicationSpace.Workspace.AddFindingContent(finding, m_newFindingContent, contentIndex);
            } //if
        } //MessageBoxButtonClicked

        /// <summary>
        /// Reformats the dependent grid and both chart axes with the current decimal option. The
        /// independent grid is not reformatted here.
        /// </summary>
        public void DecimalOptionChanged()
        {
            GlobalDefinitions.ApplyDataFormat(kryptonDataGridViewDependentVariable, ApplicationSpace.ApplicationOptions.Decimal);
            GlobalDefinitions.SetChartAxisDecimal(chartMultiCurve, ApplicationSpace.ApplicationOptions.Decimal, GlobalDefinitions.ChartAxisEnum.Both);
        }

        public void AddFinding()
        {
            FindingContent findingContent = ApplicationSpace.Workspace.FindingContent;

            // Cleared first so the lists hold only the rows present now, with no entries left from
            // an earlier call.
            findingContent.Correlation.SelectedItemNames.Clear();
            findingContent.Correlation.SelectedItemValues.Clear();

            foreach (DataRow dataRow in m_independentVariableDataTable.Rows)
            {
                findingContent.Correlation.SelectedItemNames.Add(dataRow["Name"].ToString());
                double value = Convert.ToDouble(dataRow["Value"]);
                findingContent.Correlation.SelectedItemValues.Add(value);
            } //foreach
            findingContent.Correlation.XAxisName = m_dependentVariableDataTable.Rows[0]["Name"].ToString();
        }

        /// <summary>
        /// Reverse of AddFinding: writes saved values back by position, not by name. If more values
        /// were saved than there are rows, nothing is written. Example: 3 rows and 2 saved values
        /// update rows 0 and 1, and row 2 keeps its value.
        /// </summary>
        public void PushFindingToDataGridControls()
        {
            FindingContent findingContent = ApplicationSpace.Workspace.FindingContent;

            if (m_independentVariableDataTable.Rows.Count < findingContent.Correlation.SelectedItemValues.Count)
            {
                return;
            }

            int i = 0;
            foreach (double value in findingContent.Correlation.SelectedItemValues)
            {
                m_independentVariableDataTable.Rows[i]["Value"] = value;
                i++;
            } //foreach
            // Rebinding through the setter also runs UpdateDependDataGridView.
            IndependentVariableDataTable = m_independentVariableDataTable;
            // Recomputes the dependent value only when every independent Value is filled.
            if (ValidateInputs())
            {
                UpdateDependentVariableValue();
            }
        }

        /// <summary>
        /// Sets every independent Value to DBNull and rebinds. With at least one row, validation
        /// then fails, so the dependent value is blanked too. Does nothing if the table is missing
        /// or has no Value column.
        /// </summary>
        public void ClearIndpendentVariableValueColumns()
        {
            if(m_independentVariableDataTable == null || m_independentVariableDataTable.Columns.IndexOf("Value") < 0)
            {
                return;
            }
            foreach (DataRow row in m_independentVariableDataTable.Rows)
            {
                row["Value"] = DBNull.Value;
            } //foreach
            IndependentVariableDataTable = m_independentVariableDataTable;
        }

        /// <summary>
        /// ClearControls runs first, so the old tables lose their rows and the grids are unbound
        /// before fresh tables replace them. The new tables are bound to the grids later, when
        /// UpdateMememberVariables assigns the properties.
        /// </summary>
        public void SetDefaultValues()
        {
            ClearControls();

            Visible = false;

            m_dependentVariableDataTable = new DataTable();
            m_dependentVariableDataTable.Columns.Add("Name", typeof(string));
            m_dependentVariableDataTable.Columns.Add("Value", typeof(double));
            m_dependentVariableDataTable.Columns["Name"].ReadOnly = true;
            m_dependentVariableDataTable.Columns["Value"].ReadOnly = true;

            m_independentVariableDataTable = new DataTable();
            m_independentVariableDataTable.Columns.Add("Name", typeof(string));
            m_independentVariableDataTable.Columns.Add("Value", typeof(double));
            m_independentVariableDataTable.Columns["Name"].ReadOnly = true;

            // Independent values can be edited only in licensed mode.
            if (ApplicationSpace.IsLicensed)
            {
                kryptonDataGridViewIndependentVariables.Enabled = true;
            }
            else
            {
                kryptonDataGridViewIndependentVariables.Enabled = false;
            }
        } //SetDefaultValues

        /// <summary>
        /// Toggles the top panel. From the free state it records the header height, shrinks the
        /// panel to the header group's preferred height and locks the splitter. From the locked
        /// state it unlocks and restores the recorded height. Example: with a recorded height of
        /// 186 and a splitter width of 4, SplitterDistance becomes 190.
        /// </summary>
        private void OnUpDown(object sender, EventArgs e)
        {
            mySplitContainerMultiCurveChart.SuspendLayout();
            if (mySplitContainerMultiCurveChart.FixedPanel == FixedPanel.None)
            {
                mySplitContainerMultiCurveChart.FixedPanel = FixedPanel.Panel1;
                mySplitContainerMultiCurveChart.IsSplitterFixed = true;
                _heightUpDown = kryptonHeaderGroupMultiCurveChart.Height;

                // The minimum size is set to the same value as the splitter distance, so the
                // collapsed panel cannot be made smaller than the preferred height.
                int preferredSize = kryptonHeaderGroupMultiCurveChart.PreferredSize.Height;
                mySplitContainerMultiCurveChart.Panel1MinSize = preferredSize;
                mySplitContainerMultiCurveChart.SplitterDistance = preferredSize;
            }
            else
            {
                mySplitContainerMultiCurveChart.FixedPanel = FixedPanel.None;
                mySplitContainerMultiCurveChart.IsSplitterFixed = false;
                // Restores a 100-pixel floor for the expanded panel.
                mySplitContainerMultiCurveChart.Panel1MinSize = 100;
                mySplitContainerMultiCurveChart.SplitterDistance = _heightUpDown + mySplitContainerMultiCurveChart.SplitterWidth;
            }
            mySplitContainerMultiCurveChart.ResumeLayout();
        }

        /// <summary>
        /// Sets the equation text directly, without rebuilding the chart.
        /// </summary>
        public void SetEquationText(string equationString)
        {
            textBoxRegressionEquation.Text = equationString;
        }

        /// <summary>
        /// The order of steps matters. UpdateMememberVariables fills the tables and lists.
        /// SetChartSettings reads the dependent row for the title. CreateAllSeries must come before
        /// SetAllSeriesData, which looks series up by name. SetAxis runs last and overrides the
        /// axis limits set earlier. Any exception is shown in the message box, and everything is
        /// cleared and hidden.
        /// </summary>
        public void MakeChart(
            string equationString,
            string dependentVariableName,
            List<string> independentColumnNames,
            CYVIZOMultipleLinearRegressionAnalysis mlr)
        {
            try
            {
                // Removes the previous chart content and grid bindings before anything new is
                // built.
                ClearControls();

                // A null analysis hides the control instead of drawing anything.
                if (mlr == null)
                {
                    Visible = false;
                    return;
                }

                textBoxRegressionEquation.Text = equationString;
                UpdateMememberVariables(dependentVariableName, independentColumnNames, mlr);

                SetChartSettings();
                CreateAllSeries();
                SetAllSeriesData();
                // If no source row qualified, the lists are empty and Min() throws
                // InvalidOperationException. The catch below then hides the control.
                SetAxis();

                Visible = true;
            } //try
            catch (Exception ex)
            {
                ApplicationSpace.EvroRixMessageBox.Show(ex.Message);
                ClearMemberVariables();
                ClearControls();
                Visible = false;
            } //catch
        } //MakeChart

        /// <summary>
        /// Gives both axes the same whole-number range so the ideal line runs corner to corner.
        /// Example: x values 2.3 to 7.8 and y values 1.9 to 8.4 set both axes to 1 through 9.
        /// </summary>
        private void SetAxis()
        {
            double axisMin = Math.Floor(Math.Min(m_xList.Min(), m_yList.Min()));
            double axisMax = Math.Ceiling(Math.Max(m_xList.Max(), m_yList.Max()));

            chartMultiCurve.ChartAreas[0].AxisY.Minimum = axisMin;
            chartMultiCurve.ChartAreas[0].AxisY.Maximum = axisMax;
            chartMultiCurve.ChartAreas[0].AxisX.Minimum = axisMin;
            chartMultiCurve.ChartAreas[0].AxisX.Maximum = axisMax;
        } //SetAxis

        /// <summary>
        /// Table schemas survive and only their rows are removed. The grids are unbound, the chart
        /// is cleared and the equation text is emptied.
        /// </summary>
        public void ClearControls()
        {
            ClearMemberVariables();

            kryptonDataGridViewDependentVariable.DataSource = null;
            kryptonDataGridViewIndependentVariables.DataSource = null;
            GlobalDefinitions.ClearChart(GetChart(), 0);
            textBoxRegressionEquation.Text = "";
        } //ClearControls

        /// <summary>
        /// DataTable.Clear removes rows but keeps the columns, so the tables stay ready for the
        /// next chart.
        /// </summary>
        private void ClearMemberVariables()
        {
            if (m_xList != null)
            {
                m_xList.Clear();
            }

            if (m_yList != null)
            {
                m_yList.Clear();
            }
            
            if (m_multiCurveIndependentVariableDataList != null)
            {
                m_multiCurveIndependentVariableDataList.Clear();
            }

            if (m_dependentVariableDataTable != null)
            {
                m_dependentVariableDataTable.Clear();
            }

            if(m_independentVariableDataTable != null)
            {
                m_independentVariableDataTable.Clear();
            }
        }

        /// <summary>
        /// Returns early, leaving the lists and tables empty, if the workspace table is missing or
        /// lacks the dependent column or any independent column. Otherwise it adds one table row
        /// per variable and builds one chart point per usable source row.
        /// </summary>
        private void UpdateMememberVariables(string dependentVariableName, List<string> independentColumnNames, CYVIZOMultipleLinearRegressionAnalysis mlr)
        {
            ClearMemberVariables();

            DataTable dataTable = ApplicationSpace.Workspace.DataGridDataTable;

            if(dataTable == null)
            {
                return;
            }

            if (dataTable.Columns.IndexOf(dependentVariableName) < 0)
            {
                return;
            }

            foreach (string columnName in independentColumnNames)
            {
                if (dataTable.Columns.IndexOf(columnName) < 0)
                {
                    return;
                }
            } //foreach
            m_mlr = mlr;

            // Value starts as DBNull and is filled only once every independent value is known.
            m_dependentVariableDataTable.Rows.Add(new object[] { dependentVariableName, DBNull.Value });
            foreach (string independendeVariableName in independentColumnNames)
            {
                m_independentVariableDataTable.Rows.Add(new object[] { independendeVariableName, DBNull.Value });
            } //foreach

            // Assigning the properties binds the grids. The independent setter then sees DBNull
            // values and blanks the dependent value.
            DependentVariableDataTable = m_dependentVariableDataTable;
            IndependentVariableDataTable = m_independentVariableDataTable;

            // A source row is used only if the dependent cell and every independent cell have
            // non-empty text (DBNull prints as empty). Example: a row with dependent 10 and
            // independents a=2 and b=3 adds x=10, y=the engine's value for {a:2, b:3}, and a
            // tooltip entry for that row's Name.
            foreach (DataRow row in dataTable.Rows)
            {
                if (row[dependentVariableName].ToString().Length > 0)
                {
                    bool isRemaining = true;
                    foreach (string independendeVariableName in independentColumnNames)
                    {
                        if (row[independendeVariableName].ToString().Length == 0)
                        {
                            isRemaining = false;
                            break;
                        }
                    } //foreach
                    if (isRemaining)
                    {
                        m_xList.Add(Convert.ToDouble(row[dependentVariableName]));
                        Dictionary<string, double> independentVariableValoeDict = new Dictionary<string, double>();
                        foreach (string independendeVariableName in independentColumnNames)
                        {
                            independentVariableValoeDict.Add(independendeVariableName, Convert.ToDouble(row[independendeVariableName]));
                        } //foreach

                        // The engine is also given the independent variable table along with this
                        // row's values.
                        m_yList.Add(ApplicationSpace.Workspace.MultiCurveFitEngine.GetEquationValue(independentVariableValoeDict, m_independentVariableDataTable));

                        GlobalDefinitions.MultiCurveIndependentVariableData multiCurveIndependentVariableData = new GlobalDefinitions.MultiCurveIndependentVariableData();
                        // Reads a "Name" column, so the workspace table must have one.
                        multiCurveIndependentVariableData.PropertyItemName = row["Name"].ToString();
                        foreach (string independendeVariableName in independentColumnNames)
                        {
                            multiCurveIndependentVariableData.IndependentVariableDict.Add(independendeVariableName, Convert.ToDouble(row[independendeVariableName]));
                        } //foreach
                        m_multiCurveIndependentVariableDataList.Add(multiCurveIndependentVariableData);
                    }
                }
            }

            // Fills the independent values from the ribbon's selected row, if there is one.
            UpdateIndependentVariableDataTable();
        }

        /// <summary>
        /// Runs only when a ribbon row is selected (non-empty Guid). It copies that row's values
        /// into the independent Value column, keeping DBNull as empty. Rows.Find needs a primary
        /// key on the workspace table. If the row is not found, the values are left unchanged.
        /// </summary>
        public void UpdateIndependentVariableDataTable()
        {
            if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedRowId != new Guid() && m_independentVariableDataTable != null)
            {
                foreach (DataRow independentVariableRow in m_independentVariableDataTable.Rows)
                {
                    string name = independentVariableRow["Name"].ToString();
                    DataRow row = ApplicationSpace
                        .Workspace
                        .DataGridDataTable
                        .Rows
                        .Find(ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedRowId);

                    if (row == null)
                    {
                        continue;
                    }

                    object objectValue = row[name];

                    if (objectValue == DBNull.Value)
                    {
                        independentVariableRow["Value"] = DBNull.Value;
                    }
                    else
                    {
                        independentVariableRow["Value"] = Convert.ToDouble(objectValue);
                    }
                } //foreach
                // Rebinding here also recomputes the dependent value from the copied inputs.
                IndependentVariableDataTable = m_independentVariableDataTable;
            }
        }

        /// <summary>
        /// Applies the chart, area and axis settings, then the current decimal format on both axes.
        /// </summary>
        private void SetChartSettings()
        {
            SetChartSetting();
            ChartArea chartArea = chartMultiCurve.ChartAreas[0];
            SetChartAreaSettting(chartArea);
            SetXAxis(chartArea);
            SetYAxis(chartArea);

            GlobalDefinitions.SetChartAxisDecimal(chartMultiCurve, ApplicationSpace.ApplicationOptions.Decimal, GlobalDefinitions.ChartAxisEnum.Both);
        } //SetChartSettings

        /// <summary>
        /// The title is the dependent variable name, and is added only when the dependent table has
        /// a row.
        /// </summary>
        private void SetChartSetting()
        {
            chartMultiCurve.Name = "multiCurveChart";
            chartMultiCurve.Text = "multiCurveChart";
            chartMultiCurve.Titles.Clear();

            if (m_dependentVariableDataTable != null &&
                m_dependentVariableDataTable.Rows.Count > 0)
            {
                Title chartTitle = new Title();
                chartTitle.Text = m_dependentVariableDataTable.Rows[0]["Name"].ToString();
                chartMultiCurve.Titles.Add(chartTitle);
            }
        } //SetChartSetting

        /// <summary>
        /// Turns on range selection and zoom on both axes.
        /// </summary>
        private void SetChartAreaSettting(ChartArea chartArea)
        {
            chartArea.Name = "ChartArea";
            chartArea.CursorX.IsUserSelectionEnabled = true;
            chartArea.CursorY.IsUserSelectionEnabled = true;
            chartArea.AxisX.ScaleView.Zoomable = true;
            chartArea.AxisY.ScaleView.Zoomable = true;
        } //SetChartAreaSettting

        private void SetXAxis(ChartArea chartArea)
        {
            string axisName = m_xAxisName;
            chartArea.AxisX.LabelStyle.Enabled = true;
            chartArea.AxisX.MajorGrid.LineWidth = 1;
            chartArea.AxisX.Title = axisName;
        } //SetXAxis

        private void SetYAxis(ChartArea chartArea)
        {
            string axisName = m_yAxisName;
            chartArea.AxisY.LabelStyle.Enabled = true;
            chartArea.AxisY.MajorGrid.LineWidth = 1;
            chartArea.AxisY.Title = axisName;
        } //SetYAxis

        private void CreateAllSeries()
        {
            CreateDataSeries();
            CreateAllTrendlineSeries();
        } //CreateAllSeries

        /// <summary>
        /// The series name "Data" is the key used by SetDataSeriesData and GetDataSeriesData.
        /// </summary>
        private void CreateDataSeries()
        {
            Series series = new Series();
            series.Name = "Data";
            series.ChartType = SeriesChartType.Point;
            series.MarkerSize = 4;
            series.Color = System.Drawing.Color.Blue;
            series.IsVisibleInLegend = true;
            chartMultiCurve.Series.Add(series);
        } //CreateDataSeries

        /// <summary>
        /// A thick line series that SetTrendlineSeriesData fills with two points.
        /// </summary>
        private void CreateAllTrendlineSeries()
        {
            Series series = new Series();
            series.Name = m_trendlineSeriesName;
            series.ChartType = SeriesChartType.Line;
            series.Enabled = true;
            series.BorderWidth = 3;
            series.IsVisibleInLegend = true;
            chartMultiCurve.Series.Add(series);
        } //CreateAllTrendlineSeries

        /// <summary>
        /// Data must come first: the line reads the axis range, which depends on the data points.
        /// </summary>
        private void SetAllSeriesData()
        {
            SetDataSeriesData();
            SetTrendlineSeriesData();
        } //SetAllSeriesData

        /// <summary>
        /// Binds the observed x and calculated y values. Tooltips are attached per point before
        /// sorting, so they move with their points when the series is sorted.
        /// </summary>
        private void SetDataSeriesData()
        {
            ChartArea chartArea = chartMultiCurve.ChartAreas[0];
            Series series = chartMultiCurve.Series["Data"];
            series.Points.DataBindXY(m_xList, m_yList);

            for (int index = 0; index < series.Points.Count; index++)
            {
                series.Points[index].ToolTip = GenerateToolTip(index);
            } //for

            if (m_xList.Count > 0)
            {
                // If every x is 0, an invisible point at x=1 is added and X is fixed to -1..1.
                // Otherwise the limits are set to NaN so the chart picks them. SetAxis later
                // replaces these limits.
                if (m_xList.Distinct().Count() == 1 &&
                    m_xList.Distinct().ToList()[0] == 0.0)
                {
                    // This DataPoint constructor takes its Y values as a string, so the first
                    // calculated value is passed as text.
                    DataPoint dataPoint = new DataPoint(1.0, m_yList[0].ToString());
                    dataPoint.Color = System.Drawing.Color.Transparent;
                    series.Points.Add(dataPoint);
                    chartArea.AxisX.Minimum = -1.0;
                    chartArea.AxisX.Maximum = 1.0;
                }
                else
                {
                    chartArea.AxisX.Minimum = double.NaN;
                    chartArea.AxisX.Maximum = double.NaN;
                }
            }

            if (m_yList.Count > 0)
            {
                // Same special case for Y: if every calculated value is 0, Y is fixed to -1..1.
                if (m_yList.Distinct().Count() == 1 &&
                    m_yList.Distinct().ToList()[0] == 0.0)
                {
                    chartArea.AxisY.Minimum = -1.0;
                    chartArea.AxisY.Maximum = 1.0;
                }
                else
                {
                    chartArea.AxisY.Minimum = double.NaN;
                    chartArea.AxisY.Maximum = double.NaN;
                }
            }

            // Sorting by X leaves the points in ascending order of observed value.
            series.Sort(PointSortOrder.Ascending, "X");
        } //SetDataSeriesData

        /// <summary>
        /// Recalculates the scale, then binds the same two numbers as X and Y, drawing y = x across
        /// the X range. Example: an X range of 0 to 10 gives the points (0,0) and (10,10).
        /// </summary>
        private void SetTrendlineSeriesData()
        {
            Series series = chartMultiCurve.Series[m_trendlineSeriesName];
            List<double> axisList = new List<double>();

            ChartArea chartArea = GetChartArea();
            chartArea.RecalculateAxesScale();

            axisList.Add(chartArea.AxisX.Minimum);
            axisList.Add(chartArea.AxisX.Maximum);

            series.Points.DataBindXY(axisList, axisList);
        } //SetTrendlineSeriesData

        /// <summary>
        /// Builds a tooltip from the three parallel lists at one index. An out-of-range index gives
        /// an empty string. Example: "[Actual]=10 [Calculated]=9.8 (Name=[P1] [a]=2 [b]=3".
        /// </summary>
        private string GenerateToolTip(int index)
        {
            string result = "";

            if (index < 0 || index >= m_multiCurveIndependentVariableDataList.Count)
            {
                return result;
            }

            GlobalDefinitions.MultiCurveIndependentVariableData multiCurveIndependentVariableData = m_multiCurveIndependentVariableDataList[index];

            result = "[" + m_xAxisName + "]=" + m_xList[index].ToString();
            result = result + " [" + m_yAxisName + "]=" + m_yList[index].ToString();
            result = result + " (Name=[" + multiCurveIndependentVariableData.PropertyItemName+ "]";
            foreach(KeyValuePair<string, object> keyValuePair in multiCurveIndependentVariableData.IndependentVariableDict)
            {
                string text = "[" + keyValuePair.Key + "]=" + keyValuePair.Value.ToString();
                result = result + " " + text;
            } //foreach
            return result;
        } //GenerateToolTip

        /// <summary>
        /// Stores the edited cell in the table, recomputes or blanks the dependent value, then
        /// clears the selection.
        /// </summary>
        private void kryptonDataGridViewIndependentVariables_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            UpdateIndependentVariablesFromCellInput(e.RowIndex, e.ColumnIndex);
            UpdateDependDataGridView();
            kryptonDataGridViewIndependentVariables.ClearSelection();
        }

        /// <summary>
        /// Computes the dependent value only when all inputs are filled. Otherwise it blanks row
        /// 0's Value, briefly unlocking the read-only column, and rebinds. The dependent table
        /// needs a row for this branch.
        /// </summary>
        private void UpdateDependDataGridView()
        {
            bool canCalculate = ValidateInputs();
            if (canCalculate)
            {
                UpdateDependentVariableValue();
            }
            else
            {
                if (m_dependentVariableDataTable != null)
                {
                    m_dependentVariableDataTable.Columns["Value"].ReadOnly = false;
                    m_dependentVariableDataTable.Rows[0]["Value"] = DBNull.Value;
                    m_dependentVariableDataTable.Columns["Value"].ReadOnly = true;
                }
                DependentVariableDataTable = m_dependentVariableDataTable;
            }
        } //UpdateDependDataGridView

        private void UpdateIndependentVariablesFromCellInput(int rowIndex, int columnIndex)
        {
            var object0 = kryptonDataGridViewIndependentVariables.Rows[rowIndex].Cells[columnIndex].Value;
            if(object0.ToString().Length == 0)
            {
                m_independentVariableDataTable.Rows[rowIndex][columnIndex] = DBNull.Value;
                return;
            }
            m_independentVariableDataTable.Rows[rowIndex][columnIndex] = Convert.ToDouble(object0);
        } //UpdateIndependentVariablesFromCellInput

        /// <summary>
        /// Returns false for a missing table or any blank or whitespace Value. An empty table
        /// returns true, because the loop never runs.
        /// </summary>
        private bool ValidateInputs()
        {
            bool result = true;

            if (m_independentVariableDataTable == null)
            {
                return false;
            }

            foreach (DataRow independentVariableRow in m_independentVariableDataTable.Rows)
            {
                if (independentVariableRow["Value"] == DBNull.Value ||
                    string.IsNullOrEmpty(independentVariableRow["Value"].ToString()) ||
                    string.IsNullOrWhiteSpace(independentVariableRow["Value"].ToString()))
                {
                    result = false;
                    break;
                }
            } //foreach

            return result;
        } //ValidateInputs

        /// <summary>
        /// Maps each independent name to its value, asks the engine for the equation result, writes
        /// it into row 0, rebinds, applies the decimal format and locks the column again. A name
        /// that appears twice makes Dictionary.Add throw ArgumentException.
        /// </summary>
        private void UpdateDependentVariableValue()
        {
            Dictionary<string, double> independentVariableValueDict = new Dictionary<string, double>();
            foreach (DataRow independentVariableRow in m_independentVariableDataTable.Rows)
            {
                independentVariableValueDict.Add(independentVariableRow["Name"].ToString(), Convert.ToDouble(independentVariableRow["Value"]));
            } //foreach

            if(m_independentVariableDataTable.Rows.Count == 0 || m_dependentVariableDataTable.Rows.Count == 0)
            {
                return;
            }

            // Unlocked only while the computed value is written, and locked again at the end.
            m_dependentVariableDataTable.Columns["Value"].ReadOnly = false;
            double value = ApplicationSpace.Workspace.MultiCurveFitEngine.GetEquationValue(independentVariableValueDict, m_independentVariableDataTable);
            m_dependentVariableDataTable.Rows[0]["Value"] = value;
            DependentVariableDataTable = m_dependentVariableDataTable;

            GlobalDefinitions.ApplyDataFormat(kryptonDataGridViewDependentVariable, ApplicationSpace.ApplicationOptions.Decimal);
            m_dependentVariableDataTable.Columns["Value"].ReadOnly = true;
        } //UpdateDependentVariableValue

        /// <summary>
        /// Records this grid as the last highlighted one, which
        /// RibbonBarHomeTabFindingGroupOptionsChanged reads later. A right click rebuilds the
        /// shared menu: Replace or Create when a finding can be made, then Copy always. The menu is
        /// shown only when the owner is EvroRix. Any other button selects the clicked cell.
        /// </summary>
        public void kryptonDataGridViewDependentVariable_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            KryptonDataGridView kdgv = sender as KryptonDataGridView;
            GlobalDefinitions.SetLastHighlightedDGV("MultiCurve Finder", kdgv);
            GlobalDefinitions.SetDataGridViewControlGridStylesInSingleControl(ApplicationSpace.MultiCurveFinderUserControl, kdgv);

            if (e.Button == MouseButtons.Right)
            {
                ApplicationSpace.EvroRixMenuStrip.Items.Clear();

                if (CanCreateFinding(kdgv))
                {
                    if (ApplicationSpace.Workspace.IsReplacingFinding())
                    {
                        // Replace Data Finding.
                        var menuItemReplace = new ToolStripMenuItem("Replace Data Finding");
                        menuItemReplace.Click += mnuReplaceDataFinding_Click;
                        ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { menuItemReplace });
                    }
                    else
                    {
                        // Create Data Point.
                        var menuItemAdd = new ToolStripMenuItem("Create Data Finding");
                        menuItemAdd.Click += mnuCreateDataFinding_Click;
                        ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { menuItemAdd });
                    }
                }

                // Context Menu - Copy
                var menuItemCopy = new ToolStripMenuItem("Copy");
                menuItemCopy.Click += new EventHandler(mnuDependentVariableCopy_Click);
                ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { menuItemCopy });

                // The context menu is shown only when the owner is EvroRix.
                if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
                {
                    Point position = kdgv.PointToClient(System.Windows.Forms.Cursor.Position);
                    ApplicationSpace.EvroRixMenuStrip.Show(kdgv, position);
                }

                // END
            }
            else
            {
                GlobalDefinitions.SelectDataGridViewCell(kdgv, e.RowIndex, e.ColumnIndex, false);
            }
        } //kryptonDataGridViewDependentVariable_CellMouseDown

        /// <summary>
        /// Refreshes the ribbon Create button after the selection changes.
        /// </summary>
        public void kryptonDataGridViewDependentVariable_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            KryptonDataGridView kDGV = sender as KryptonDataGridView;
            EnableCreateFindingIfPossible(kDGV);
        }

        /// <summary>
        /// Builds a replacement content that keeps the current finding id and content id. It needs
        /// exactly one selected cell and the R Square and Standard Error rows in the finder's
        /// regression grid, and throws if either row is missing. The dialog opens in Replace mode,
        /// and MessageBoxButtonClicked completes the swap.
        /// </summary>
        private void mnuReplaceDataFinding_Click(object sender, EventArgs e)
        {
            if (kryptonDataGridViewDependentVariable.SelectedCells.Count != 1)
            {
                return;
            }

            var cell = kryptonDataGridViewDependentVariable.SelectedCells[0];

            m_newFindingContent = new FindingContent(ApplicationSpace.Workspace.FindingContent.FindingId);
            m_newFindingContent.Id = ApplicationSpace.Workspace.FindingContent.Id;
            // Both Name and ColumnName come from the dependent variable name here. The create path
            // instead takes ColumnName from the ribbon's selected column.
            m_newFindingContent.Name = cell.OwningRow.Cells["Name"].Value.ToString();
            m_newFindingContent.ColumnName = cell.OwningRow.Cells["Name"].Value.ToString();
            // The cast unboxes, so the cell must hold a double.
            m_newFindingContent.Value = (double)cell.OwningRow.Cells["Value"].Value;
            m_newFindingContent.Method = GlobalDefinitions.FindingMethodDict[GlobalDefinitions.FindingMethodEnum.MultiCurveFit];
            m_newFindingContent.Type = "Linear Model";

            // Get R Square.
            DataGridViewRow dataGridViewRow = GlobalDefinitions.GetRow(ApplicationSpace.MultiCurveFinderUserControl.GetRegressionDataGridView(), "Statistics", "R Square");
            if (dataGridViewRow == null)
            {
                throw (new Exception("Missing R Square Row!!!"));
            } //if
            m_newFindingContent.RSquare = (double)dataGridViewRow.Cells["Value"].Value;

            // Get Standard Error.
            dataGridViewRow = GlobalDefinitions.GetRow(ApplicationSpace.MultiCurveFinderUserControl.GetRegressionDataGridView(), "Statistics", "Standard Error");
            if (dataGridViewRow == null)
            {
                throw (new Exception("Missing Standard Error Row!!!"));
            } //if
            m_newFindingContent.StdEOrStdD = (double)dataGridViewRow.Cells["Value"].Value;

            // The save form gets a copy of the workspace finding.
            ApplicationSpace.SaveFindingForm.Finding = ApplicationSpace.Workspace.GetFinding(m_newFindingContent.FindingId).Copy();
            ApplicationSpace.SaveFindingForm.FindingContent = m_newFindingContent;
            ApplicationSpace.SaveFindingForm.FindingActionEnum = GlobalDefinitions.FindingActionEnum.Replace;
            ApplicationSpace.SaveFindingForm.CurrentControl = GlobalDefinitions.ApplicationControls.MultiCurveFinder;
            ApplicationSpace.SaveFindingForm.ShowDialog();
        } //mnuReplaceDataFinding_Click

        /// <summary>
        /// Needs exactly one selected cell. The finding comes from
        /// GetNewOrExistingCostObjectFinding, takes the sender's name when the sender is a Finding,
        /// and takes the ribbon's finding id when that id is non-empty. The dialog opens in Create
        /// mode.
        /// </summary>
        private void mnuCreateDataFinding_Click(object sender, EventArgs e)
        {
            if (kryptonDataGridViewDependentVariable.SelectedCells.Count != 1)
            {
                return;
            }

            var cell = kryptonDataGridViewDependentVariable.SelectedCells[0];

            Finding finding = ApplicationSpace.Workspace.GetNewOrExistingCostObjectFinding();
            // The check matches the exact type, so an object of a derived type does not count as a
            // Finding here.
            if (sender != null && sender.GetType() == typeof(Finding))
            {
                finding.Name = ((Finding)sender).Name;
            }

            if (ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions.FindingId != new Guid())
            {
                finding.Id = ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions.FindingId;
            }

            FindingContent findingContent = new FindingContent(finding.Id);
            findingContent.Name = cell.OwningRow.Cells["Name"].Value.ToString();
            findingContent.ColumnName = ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName;
            findingContent.Value = (double)cell.OwningRow.Cells["Value"].Value;
            findingContent.Method = GlobalDefinitions.FindingMethodDict[GlobalDefinitions.FindingMethodEnum.MultiCurveFit];
            findingContent.Type = "Linear Model";

            // Get R Square.
            DataGridViewRow dataGridViewRow = GlobalDefinitions.GetRow(ApplicationSpace.MultiCurveFinderUserControl.GetRegressionDataGridView(), "Statistics", "R Square");
            if(dataGridViewRow == null)
            {
                throw (new Exception("Missing R Square Row!!!"));
            } //if
            findingContent.RSquare = (double)dataGridViewRow.Cells["Value"].Value;

            // Get Standard Error.
            dataGridViewRow = GlobalDefinitions.GetRow(ApplicationSpace.MultiCurveFinderUserControl.GetRegressionDataGridView(), "Statistics", "Standard Error");
            if (dataGridViewRow == null)
            {
                throw (new Exception("Missing Standard Error Row!!!"));
            } //if
            findingContent.StdEOrStdD = (double)dataGridViewRow.Cells["Value"].Value;

            ApplicationSpace.SaveFindingForm.Finding = finding;
            ApplicationSpace.SaveFindingForm.FindingContent = findingContent;
            ApplicationSpace.SaveFindingForm.FindingActionEnum = GlobalDefinitions.FindingActionEnum.Create;
            ApplicationSpace.SaveFindingForm.CurrentControl = GlobalDefinitions.ApplicationControls.MultiCurveFinder;
            ApplicationSpace.SaveFindingForm.ShowDialog();
        } //mnuCreateDataFinding_Click

        /// <summary>
        /// Copies the dependent grid without column header text.
        /// </summary>
        private void mnuDependentVariableCopy_Click(Object sender, EventArgs e)
        {
            GlobalDefinitions.CopyDataGridViewToClipboard(kryptonDataGridViewDependentVariable, DataGridViewClipboardCopyMode.EnableWithoutHeaderText);
        } //mnuDependentVariableCopy_Click

        /// <summary>
        /// After each binding the grid gets focus and its selection is cleared. Row 0's Value cell
        /// is selected only when it holds a number, so the Create button can enable right after a
        /// value is computed.
        /// </summary>
        private void kryptonDataGridViewDependentVariable_DataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e)
        {
            KryptonDataGridView kryptonDataGridView = sender as KryptonDataGridView;

            kryptonDataGridView.ClearSelection();
            kryptonDataGridView.Select();

            if (kryptonDataGridView.Rows.Count == 0)
            {
                return;
            }

            DataGridViewCell cell = kryptonDataGridView.Rows[0].Cells["Value"];
            if (cell.Value == DBNull.Value)
            {
                cell.Selected = false;
            }
            else
            {
                cell.Selected = true;
                EnableCreateFindingIfPossible(kryptonDataGridView);
            }
        } //kryptonDataGridViewDependentVariable_DataBindingComplete

        /// <summary>
        /// Leaves the independent grid with no selected cell after each binding.
        /// </summary>
        private void kryptonDataGridViewIndependentVariables_DataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e)
        {
            (sender as DataGridView).ClearSelection();
        }

        /// <summary>
        /// Shows a hand cursor over the Value column, the only editable one.
        /// </summary>
        private void kryptonDataGridViewIndependentVariables_CellMouseMove(object sender, DataGridViewCellMouseEventArgs e)
        {
            var dgv = sender as DataGridView;
            if (e.ColumnIndex == dgv.Columns["Value"].Index)
            {
                System.Windows.Forms.Cursor.Current = Cursors.Hand;
            }
            else
            {
                System.Windows.Forms.Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Any button other than left opens the chart menu when released.
        /// </summary>
        private void chartMultiCurve_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Left)
            {
                ChartMouseRightClicked();
            }
        } //chartMultiCurve_MouseUp

        /// <summary>
        /// Rebuilds the shared menu with Reset Chart and Copy, and shows it only when the owner is
        /// EvroRix.
        /// </summary>
        private void ChartMouseRightClicked()
        {
            ApplicationSpace.EvroRixMenuStrip.Items.Clear();

            // Reset Chart.
            var menuItemReset = new ToolStripMenuItem("Reset Chart");
            menuItemReset.Click += new EventHandler(mnuResetChart_Click);
            ApplicationSpace.EvroRixMenuStrip.Items.AddRange(
                new ToolStripItem[] { menuItemReset });

            // Copy Chart.
            var menuItemCopyChart = new ToolStripMenuItem("Copy");
            menuItemCopyChart.Click += new EventHandler(mnuCopyChart_Click);
            ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { menuItemCopyChart });

            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
            {
                Point position = chartMultiCurve.PointToClient(System.Windows.Forms.Cursor.Position);
                ApplicationSpace.EvroRixMenuStrip.Show(chartMultiCurve, position);
            }
        } //ChartMouseRightClicked

        private void mnuResetChart_Click(object sender, EventArgs e)
        {
            GlobalDefinitions.ResetChart(chartMultiCurve);
        } //mnuResetChart_Click

        private void mnuCopyChart_Click(object sender, EventArgs e)
        {
            GlobalDefinitions.CopyChartToClipboard(chartMultiCurve);
        } //mnuCopyChart_Click

        /// <summary>
        /// Shown once per mouse entry, with no delay, 30 pixels right of and above the text box,
        /// and containing the full equation text.
        /// </summary>
        private void textBoxRegressionEquation_MouseEnter(object sender, EventArgs e)
        {
            if (m_equationToolTip == null)
            {
                m_equationToolTip = new ToolTip();
                m_equationToolTip.InitialDelay = 0;
                m_equationToolTip.Show(textBoxRegressionEquation.Text, textBoxRegressionEquation, 30, -30);
            }
        } //textBoxRegressionEquation_MouseEnter

        /// <summary>
        /// Disposing and nulling lets the next mouse entry create a fresh tooltip.
        /// </summary>
        private void textBoxRegressionEquation_MouseLeave(object sender, EventArgs e)
        {
            if (m_equationToolTip != null)
            {
                m_equationToolTip.Dispose();
                m_equationToolTip = null;
            }
        } //textBoxRegressionEquation_MouseLeave

        /// <summary>
        /// Right click offers only Copy. Other buttons just mark this grid as last highlighted.
        /// </summary>
        public void kryptonDataGridViewIndependentVariables_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            GlobalDefinitions.SetLastHighlightedDGV("MultiCurve Finder", kryptonDataGridViewIndependentVariables);
            GlobalDefinitions.SetDataGridViewControlGridStylesInSingleControl(ApplicationSpace.MultiCurveFinderUserControl, kryptonDataGridViewIndependentVariables);

            if (e.Button == MouseButtons.Right)
            {
                ApplicationSpace.EvroRixMenuStrip.Items.Clear();

                // Context Menu - Copy
                var menuItemCopy = new ToolStripMenuItem("Copy");
                menuItemCopy.Click += new EventHandler(mnuIndependentVariablesCopy_Click);
                ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] { menuItemCopy });

                if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
                {
                    Point position = kryptonDataGridViewIndependentVariables.PointToClient(System.Windows.Forms.Cursor.Position);
                    ApplicationSpace.EvroRixMenuStrip.Show(kryptonDataGridViewIndependentVariables, position);
                }

                // END
            }
        } //kryptonDataGridViewIndependentVariables_CellMouseDown

        private void mnuIndependentVariablesCopy_Click(Object sender, EventArgs e)
        {
            GlobalDefinitions.CopyDataGridViewToClipboard(kryptonDataGridViewIndependentVariables, DataGridViewClipboardCopyMode.EnableWithoutHeaderText);
        } //mnuIndependentVariablesCopy_Click

        /// <summary>
        /// Counts whole-chart PostPaint calls and resets the cursor once per chart-area count. With
        /// the single area from the designer, every chart repaint resets the cursor to Default.
        /// </summary>
        private void chartMultiCurve_PostPaint(object sender, System.Windows.Forms.DataVisualization.Charting.ChartPaintEventArgs e)
        {
            if (e.ChartElement is Chart)
            {
                m_postPaintCountOnChartElement++;
                if (m_postPaintCountOnChartElement == chartMultiCurve.ChartAreas.Count)
                {
                    System.Windows.Forms.Cursor.Current = Cursors.Default;
                    m_postPaintCountOnChartElement = 0;
                }
            }
        }

        private void kryptonDataGridViewDependentVariable_KeyDown(object sender, KeyEventArgs e)
        {
            GlobalDefinitions.CtrlCPressed((KryptonDataGridView)sender);
        }

        private void kryptonDataGridViewIndependentVariables_KeyDown(object sender, KeyEventArgs e)
        {
            GlobalDefinitions.CtrlCPressed((KryptonDataGridView)sender);
        }

        /// <summary>
        /// Receiving focus re-evaluates whether a finding can be created from the current
        /// selection.
        /// </summary>
        public void kryptonDataGridViewDependentVariable_Enter(Object sender, EventArgs e)
        {
            KryptonDataGridView kdgv = sender as KryptonDataGridView;
            EnableCreateFindingIfPossible(kdgv);
        }

        /// <summary>
        /// Disables the ribbon Create button and assigns the options object back to its own
        /// property, so the setter runs with the new flag.
        /// </summary>
        public void kryptonDataGridViewDependentVariable_Leave(Object sender, EventArgs e)
        {
            if (ApplicationSpace.Workspace != null)
            {
                ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions.CreateFindingButtonEnabled = false;
                ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions = ApplicationSpace.Workspace
                                                                                 .RibbonBarHomeTabFindingGroupOptions;
            }
        } //kryptonDataGridViewDependentVariable_Leave

        /// <summary>
        /// Pushes the result of CanCreateFinding to the workspace Create button.
        /// </summary>
        public void EnableCreateFindingIfPossible(KryptonDataGridView kdgv)
        {
            bool canCreateFinding = CanCreateFinding(kdgv);
            ApplicationSpace.Workspace.EnableDisableCreateFindingButton(canCreateFinding);
        }

        /// <summary>
        /// False for a null grid, unlicensed mode, the transactional view state, or a failed global
        /// column check. Otherwise true only when exactly one cell is selected, it is in the
        /// "Value" column, and its text parses as a double. Example: a selected 12.5 gives true,
        /// and a selected Name cell gives false.
        /// </summary>
        private bool CanCreateFinding(KryptonDataGridView kdgv)
        {
            if (kdgv == null || ApplicationSpace.IsLicensed == false || ApplicationSpace.ApplicationState == GlobalDefinitions.ApplicationState.TransactionalView)
            {
                return false;
            }

            if (!GlobalDefinitions.CanCreateFindingOnDependentVariableColumn())
            {
                return false;
            }

            int count = kdgv.GetCellCount(DataGridViewElementStates.Selected);
            int selectedIndex = -1;
            string selectedText = "";

            if (count == 1)
            {
                selectedIndex = kdgv.SelectedCells[0].ColumnIndex;
                if (kdgv.Columns[selectedIndex].Name == "Value" && kdgv.SelectedCells[0].Value != null)
                {
                    selectedText = kdgv.SelectedCells[0].Value.ToString();
                    
                }
            }

            double result = 0.0;
            bool isDoubleParsable = Double.TryParse(selectedText, out result);
            if (selectedText != "" && isDoubleParsable && result != Double.NaN)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// When the ribbon Create button was clicked and the active page's last highlighted grid is
        /// this dependent grid, the create path runs with a null sender, so no name is copied. The
        /// active page's name must be a key in the dictionary.
        /// </summary>
        public void RibbonBarHomeTabFindingGroupOptionsChanged()
        {
            // Create finding from finding group if clicked.
            if (ApplicationSpace.Workspace.RibbonBarHomeTabFindingGroupOptions.CreateFindingButtonClicked == true)
            {
                string active = ApplicationSpace.MainForm.GetKryptonDockableWorkspace().ActivePage.UniqueName;
                if (ApplicationSpace.Workspace.LastHighlightedDGVInControlsDict[active].Name == kryptonDataGridViewDependentVariable.Name)
                {
                    mnuCreateDataFinding_Click(null, null);
                }
            } //if
        } //RibbonBarHomeTabFindingGroupOptionsChanged

        /// <summary>
        /// Returns the equation text box.
        /// </summary>
        public TextBox GetLinearModelControl()
        {
            return textBoxRegressionEquation;
        }

        public DataGridView GetDependentVariableDataGridView()
        {
            return kryptonDataGridViewDependentVariable;
        }

        public DataGridView GetIndependentVariableDataGridView()
        {
            return kryptonDataGridViewIndependentVariables;
        }

        public Chart GetChart()
        {
            return chartMultiCurve;
        }

        /// <summary>
        /// Assumes the chart has at least one area.
        /// </summary>
        public ChartArea GetChartArea()
        {
            return chartMultiCurve.ChartAreas[0];
        }

        /// <summary>
        /// Returns null when no "Data" series exists, for example after ClearControls has emptied
        /// the chart.
        /// </summary>
        public Series GetDataSeriesData()
        {
            if(chartMultiCurve.Series.IndexOf("Data") >= 0)
            {
                return chartMultiCurve.Series["Data"];
            }
            else
            {
                return null;
            }
        }
    } //MultiCurveChartUserControl
}

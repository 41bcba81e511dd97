/*
 * Hosts the Curve Finder screen. The user picks a dependent column in the combo box and checks
 * candidate independent columns. For each checked column a trendline is fitted against the
 * dependent column, the fits are ranked by R² in the statistics grid, and the chosen row is
 * charted in the embedded curve equation control. Workspace and option events drive every refresh.
 * The trendline dictionary feeds the statistics table, and UpdateCurveEquation and the finding
 * handlers read that table back by its column names. Two flags hold back recalculation and
 * automatic row selection while many changes are made in one batch, so only the last change does
 * the work.
 */
using Krypton.Docking;
using Krypton.Navigator;
using Krypton.Toolkit;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

namespace EvroRix
{
  public partial class CurveFinderUserControl : EvroRixBaseControl
  {
    /// <summary>
    /// Name of the independent variable last charted, or empty when none is. DataSourceChanged uses
    /// it to select the same variable again after the grid is rebuilt, and CellMouseDown uses it to
    /// skip redrawing when the same variable is clicked again.
    /// </summary>
    string m_previouslySelectedIDV = "";
    /// <summary>
    /// Splitter distance of the left panel saved when it is collapsed and put back when it is
    /// expanded. ClearControls sets it to 0.
    /// </summary>
    int _widthLRCorrelation;
    /// <summary>
    /// Splitter distance between chart and statistics saved when the statistics panel is collapsed
    /// and put back when it is expanded.
    /// </summary>
    int _widthChartGrid;

    /// <summary>
    /// When false, DataSourceChanged neither selects nor charts a row. TrendlineShowChanged clears
    /// it while it rebinds the grid so that it can choose the selected row itself.
    /// </summary>
    private bool m_singleTrendlineItemCheck = true;
    /// <summary>
    /// When false, ItemCheck only records the new check state and returns without recomputing.
    /// UpdateCheckedListBoxCorrelationControl clears it while it checks many items, so only the
    /// last check recomputes the statistics.
    /// </summary>
    private bool m_singleIndenpendentVariableCheck = true;

    /// <summary>
    /// Keyed by independent column name. FillTrendlineStatisticsDict fills it, and it holds only
    /// the columns for which a trendline could be calculated. The statistics table is built from
    /// it, and UpdateEquation reads coefficients from it.
    /// </summary>
    private Dictionary<string, Trendline.TrendLineClass> m_trendlineStatisticsDict = new Dictionary<string, Trendline.TrendLineClass>();
    public Dictionary<string, Trendline.TrendLineClass> TrendlineStatisticsDict { get => m_trendlineStatisticsDict; }

    private DataTable m_curveFinderStatisticsDataTable = null;
    /// <summary>
    /// Setting this property rebinds the grid, which raises DataSourceChanged. Setting null empties
    /// the grid and hides the chart control, and a non-null table shows the chart.
    /// </summary>
    public DataTable CurveFinderStatisticsDataTable
    {
      get
      {
        return m_curveFinderStatisticsDataTable;
      }
      set
      {
        m_curveFinderStatisticsDataTable = value;
        kryptonDataGridViewCurveFinderStatistics.ClearSelection();
        kryptonDataGridViewCurveFinderStatistics.DataSource = m_curveFinderStatisticsDataTable;
        // Visibility follows what the grid actually has bound after the assignment, not the field.
        if (kryptonDataGridViewCurveFinderStatistics.DataSource == null)
        {
          curveEquationInCurveFinder.Visible = false;
        }
        else
        {
          curveEquationInCurveFinder.Visible = true;
        }
      }
    }

    /// <summary>
    /// The designer gives each header group exactly one button spec. Index 0 is that
    /// collapse/expand arrow.
    /// </summary>
    public CurveFinderUserControl()
    {
      InitializeComponent();

      ((ButtonSpec)this.kryptonHeaderGroupCorrelationVar.ButtonSpecs[0]).Click += new EventHandler(this.OnGroupCorrelationVarLeftRight);
      ((ButtonSpec)this.kryptonHeaderGroupStatistics.ButtonSpecs[0]).Click += new EventHandler(this.OnGroupStatisticsRightLeft);

      // Subscribe to events
      ApplicationSpace.Workspace.OnRibbonBarHomeTabOptionsChanged += Workspace_OnRibbonBarHomeTabOptionsChanged;
      // These workspace handlers are subscribed once per instance. They are what keep the lists,
      // the grid and the chart in step with the ribbon, the project and saved findings.
      ApplicationSpace.Workspace.OnRibbonBarHomeTabFindingGroupOptionsChanged += Workspace_OnRibbonBarHomeTabFindingGroupOptionsChanged;
      ApplicationSpace.Workspace.OnDependencyFinderOptionsChanged += Workspace_OnDependencyFinderOptionsChanged;
      ApplicationSpace.Workspace.OnProjectChanged += Workspace_OnProjectChanged;
      ApplicationSpace.Workspace.OnAddFinding += Workspace_OnAddFinding;
      ApplicationSpace.Workspace.OnPushFindingToControls += Workspace_OnPushFindingToControls;
      ApplicationSpace.Workspace.OnPostAddFindingEquation += Workspace_OnPostAddFindingEquation;

      ApplicationSpace.ApplicationOptions.OnDataFormatChanged += new AppOptions.DataFormatChangedEventHandler(this.ApplicationOptions_OnDataFormatChanged);

      // Message box clicks are forwarded to the chart control, which handles the replace-finding
      // confirmation asked for further down.
      ApplicationSpace.EvroRixMessageBox.OnMessageBoxButtonClicked += EvroRixMessageBox_OnMessageBoxButtonClicked;
      ApplicationSpace.SaveFindingForm.OnSaveFindingFormButtonClicked += SaveFindingForm_OnSaveFindingFormButtonClicked;

      mySplitContainerCurveEquationAndStatistics.BackColor = GlobalDefinitions.ControlDefaultBackColor;
    }

    /// <summary>
    /// These accessors expose the inner controls so that other parts of the application can read or
    /// drive the dependent variable list, the checked list, the chart and the grid directly.
    /// </summary>
    public KryptonComboBox GetDependentVariableComboBoxControl()
    {
      return kryptonComboBoxDV;
    }

    public KryptonCheckedListBox GetSIVCheckedListControl()
    {
      return checkedListBoxCorrelation;
    }

    public CurveEquationUserControl GetCurveEquationCurveUserControl()
    {
      return curveEquationInCurveFinder;
    }

    public KryptonDataGridView GetStatisticsDataGridView()
    {
      return kryptonDataGridViewCurveFinderStatistics;
    }

    private void Workspace_OnRibbonBarHomeTabOptionsChanged(object sender, EventArgs e)
    {
      UpdateContext();
    }

    private void Workspace_OnRibbonBarHomeTabFindingGroupOptionsChanged(object sender, EventArgs e)
    {
      curveEquationInCurveFinder.RibbonBarHomeTabFindingGroupOptionsChanged();
    }

    /// <summary>
    /// Runs only when the dependency options carry no list of independent variables. It unchecks
    /// everything and then checks the single item whose name equals the options'
    /// IndependentVariable. Each SetItemChecked goes through checkedListBoxCorrelation_ItemCheck,
    /// so the statistics are recomputed from the new check states.
    /// </summary>
    private void Workspace_OnDependencyFinderOptionsChanged(object sender, EventArgs e)
    {
      if (ApplicationSpace.Workspace.DependencyFinderOptions.IndependentVariableList.Count == 0)
      {
        for (int index = 0; index < checkedListBoxCorrelation.Items.Count; index++)
        {
          checkedListBoxCorrelation.SetItemChecked(index, false);
        }

        // index2 counts up to the matching item's position. It is used only when a match was
        // found.
        int index2 = 0;
        bool isDependentVariableTracked = false;
        foreach (var item in checkedListBoxCorrelation.Items)
        {
          if (ApplicationSpace.Workspace.DependencyFinderOptions.IndependentVariable == item.ToString())
          {
            isDependentVariableTracked = true;
            break;
          }

          index2++;
        }

        if (isDependentVariableTracked)
        {
          checkedListBoxCorrelation.SetItemChecked(index2, true);
        }
        else
        {
          // If no item matches, nothing stays checked, so the table is cleared and the chart is
          // hidden.
          CurveFinderStatisticsDataTable = null;
        }
      }
    }

    private void Workspace_OnProjectChanged(object sender, EventArgs e)
    {
      // Closing a project resets every list, the dictionary, the table and the chart.
      if (!ApplicationSpace.Workspace.Project.IsOpen)
      {
        SetDefaultValues();
      }
    }

    private void EvroRixMessageBox_OnMessageBoxButtonClicked(object sender, EventArgs e)
    {
      curveEquationInCurveFinder.MessageBoxButtonClicked(sender, e);
    }

    /// <summary>
    /// Acts only on an OK result from the save dialog when it was opened for the Curve Finder.
    /// Create stores the finding at once. Replace first asks for confirmation.
    /// </summary>
    private void SaveFindingForm_OnSaveFindingFormButtonClicked(object sender, EventArgs e)
    {
      if (ApplicationSpace.SaveFindingForm.DialogResult == System.Windows.Forms.DialogResult.OK &&
        ApplicationSpace.SaveFindingForm.CurrentControl == GlobalDefinitions.ApplicationControls.CurveFinder)
      {
        if (ApplicationSpace.SaveFindingForm.FindingActionEnum == GlobalDefinitions.FindingActionEnum.Create)
        {
          ApplicationSpace.Workspace.AddFindingContent(ApplicationSpace.SaveFindingForm.Finding, ApplicationSpace.SaveFindingForm.FindingContent);
        }
        else if (ApplicationSpace.SaveFindingForm.FindingActionEnum == GlobalDefinitions.FindingActionEnum.Replace)
        {
          // The action is set before Show so that the button handler, reached through
          // EvroRixMessageBox_OnMessageBoxButtonClicked, knows which question was answered.
          ApplicationSpace.EvroRixMessageBox.MessageBoxActionEnum = GlobalDefinitions.MessageBoxActionEnum.ReplaceCurveEquationFinding;
          ApplicationSpace.EvroRixMessageBox.Show("Are you sure to replace the current finding?", "Replace Finding", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
        }
      }
    }

    /// <summary>
    /// Visibility is decided first by whether a dependent column is chosen and something is
    /// checked. The second block can override the checked list's visibility. For example, a
    /// licensed user with the All grid option and no selected column gets the list hidden by the
    /// first block and shown again by the second.
    /// </summary>
    private void ShowHideControls()
    {
      if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName == "" ||
          GlobalDefinitions.GetIndependentVariableToCheckList("Curve Finder").Count == 0)
      {
        checkedListBoxCorrelation.Visible =
         curveEquationInCurveFinder.Visible =
         kryptonDataGridViewCurveFinderStatistics.Visible = false;
      }
      else
      {
        checkedListBoxCorrelation.Visible =
         curveEquationInCurveFinder.Visible =
         kryptonDataGridViewCurveFinderStatistics.Visible = true;
      }

      if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.DataGridViewOption == GlobalDefinitions.DataGridViewOption.All ||
          ApplicationSpace.Workspace.RibbonBarHomeTabOptions.DataGridViewOption == GlobalDefinitions.DataGridViewOption.NonText)
      {
        // Without a licence both selectors are disabled and the list is hidden, even for numeric
        // grid options.
        if (ApplicationSpace.IsLicensed)
        {
          kryptonComboBoxDV.Enabled = checkedListBoxCorrelation.Enabled = true;
          checkedListBoxCorrelation.Visible = true;
        }
        else
        {
          kryptonComboBoxDV.Enabled = checkedListBoxCorrelation.Enabled = false;
          checkedListBoxCorrelation.Visible = false;
        }
      }
      else
      {
        kryptonComboBoxDV.Enabled = checkedListBoxCorrelation.Enabled = false;
        checkedListBoxCorrelation.Visible = false;
      }
    }

    /// <summary>
    /// Runs on every rebind, including the null bind done at the start of ItemCheck. The dependent
    /// column is hidden because every row holds the same selected column.
    /// </summary>
    private void kryptonDataGridViewCurveFinderStatistics_DataSourceChanged(object sender, EventArgs e)
    {
      DataGridView dataGridView = sender as DataGridView;
      // The column is hidden rather than left out of the table, because UpdateCurveEquation and
      // the push-finding handler read it by name.
      if (dataGridView.Columns.Contains("Dependent Variable"))
      {
        dataGridView.Columns["Dependent Variable"].Visible = false;
      }

      if (dataGridView.DataSource == null)
      {
        return;
      }

      dataGridView.ClearSelection();

      // With the flag set, the previously charted variable is selected again in its new sorted
      // position. If it is no longer in the table, rowIndex stays -1 and UpdateCurveEquation
      // leaves the chart unchanged.
      if (m_singleTrendlineItemCheck)
      {
        if (m_previouslySelectedIDV != "")
        {
          int rowIndex = -1;
          for (int i = 0; i < dataGridView.Rows.Count; i++)
          {
            if (dataGridView.Rows[i].Cells["Independent Variable"].Value.ToString() == m_previouslySelectedIDV)
            {
              dataGridView.Rows[i].Cells["Independent Variable"].Selected = true;
              rowIndex = i;
              break;
            }
          }
          UpdateCurveEquation(rowIndex);
        }
        else
        {
          // With no earlier selection, row 0 is charted. A bound table always has at least one
          // row, because GetCurveFinderStatisticsDataTable returns null rather than an empty
          // table, and row 0 is the best R² after its sort.
          UpdateCurveEquation(0);
          dataGridView.Rows[0].Cells["Independent Variable"].Selected = true;
        }
      }

      // Formatting is applied after selection so that the cells of the new table get the current
      // decimal setting.
      GlobalDefinitions.ApplyDataFormat(dataGridView, ApplicationSpace.ApplicationOptions.Decimal);
    }

    /// <summary>
    /// Reads the independent column, the dependent column and the trendline name from one
    /// statistics row and asks the chart control to draw it. An out-of-range index, such as the -1
    /// from a failed search, or an unbound grid leaves the chart as it is.
    /// </summary>
    private void UpdateCurveEquation(int rowIndexInStatisticsTable)
    {
      if (rowIndexInStatisticsTable < 0 || rowIndexInStatisticsTable >= kryptonDataGridViewCurveFinderStatistics.Rows.Count)
      {
        return;
      }

      if (kryptonDataGridViewCurveFinderStatistics.DataSource == null)
      {
        return;
      }

      string independentVariable = kryptonDataGridViewCurveFinderStatistics.Rows[rowIndexInStatisticsTable].Cells["Independent Variable"].Value.ToString();
      string dependentVariable = kryptonDataGridViewCurveFinderStatistics.Rows[rowIndexInStatisticsTable].Cells["Dependent Variable"].Value.ToString();
      // Trendline is an empty string for variables with no shown trendline type. That empty string
      // is passed on as it is.
      string trendline = kryptonDataGridViewCurveFinderStatistics.Rows[rowIndexInStatisticsTable].Cells["Trendline"].Value.ToString();

      curveEquationInCurveFinder.MakeChart(independentVariable, dependentVariable, trendline);
    }

    /// <summary>
    /// Handles only curve-fit findings. It copies the checked variables, the charted X axis title
    /// and the dependent combo value into the finding, then fills its equation. A dependent
    /// variable must be selected in the combo.
    /// </summary>
    private void Workspace_OnAddFinding(object sender, EventArgs e)
    {
      FindingContent findingContent = ApplicationSpace.Workspace.FindingContent;
      if (findingContent == null)
      {
        return;
      }

      if (findingContent.Method != GlobalDefinitions.FindingMethodDict[GlobalDefinitions.FindingMethodEnum.CurveFit])
      {
        return;
      }

      findingContent.Correlation.SelectedItemNames.Clear();
      findingContent.Correlation.SelectedItemNames.AddRange(GlobalDefinitions.GetIndependentVariableToCheckList("Curve Finder"));
      // The chart's X axis title holds the name of the charted independent variable. ItemCheck
      // also uses that title as a column key.
      findingContent.Correlation.XAxisName = curveEquationInCurveFinder.GetChart().ChartAreas[0].AxisX.Title;
      findingContent.Correlation.YAxisName = kryptonComboBoxDV.SelectedItem.ToString();

      UpdateEquation(findingContent);
      curveEquationInCurveFinder.AddFinding();
    }

    /// <summary>
    /// Rebuilds the finding's equation from the grid's first selected cell, so a cell must be
    /// selected. The equation type comes from the workspace finding and is set on the shared
    /// dictionary entry before its coefficients and form are read. Enum.Parse throws if the type is
    /// not a TrendLineType name.
    /// </summary>
    private void UpdateEquation(FindingContent findingContent)
    {
      findingContent.Equation.Clear();

      findingContent.Equation.Dependent = kryptonComboBoxDV.SelectedItem.ToString();
      string independentVariable = kryptonDataGridViewCurveFinderStatistics.Rows[kryptonDataGridViewCurveFinderStatistics.SelectedCells[0].RowIndex].Cells["Independent Variable"].Value.ToString();
      findingContent.Equation.IndependentList.Add(independentVariable);

      findingContent.Equation.Type = ApplicationSpace.Workspace.FindingContent.Type;

      Trendline.TrendLineClass trendline = ApplicationSpace.CurveFinderUserControl.TrendlineStatisticsDict[independentVariable];
      trendline.TrendLineType = (Trendline.TrendLineType)Enum.Parse(typeof(Trendline.TrendLineType), findingContent.Equation.Type);
      // The coefficients are copied into a new list, so the finding keeps its own list object.
      findingContent.Equation.Coefficients = new List<double>(trendline.Coefficients);
      findingContent.Equation.Form = ApplicationSpace.Workspace.FindingContent.Equation.GenerateEquationForm(trendline);
    }

    /// <summary>
    /// The reverse of OnAddFinding. For a curve-fit finding with saved variables, it unchecks
    /// everything, checks each saved name that is found in the list, then selects and charts the
    /// saved X/Y pair.
    /// </summary>
    private void Workspace_OnPushFindingToControls(object sender, EventArgs e)
    {
      FindingContent findingContent = ApplicationSpace.Workspace.FindingContent;
      if (findingContent == null)
      {
        return;
      }

      if (findingContent.Method != GlobalDefinitions.FindingMethodDict[GlobalDefinitions.FindingMethodEnum.CurveFit])
      {
        return;
      }

      if (findingContent.Correlation.SelectedItemNames.Count == 0)
      {
        return;
      }

      for (int index = 0; index < checkedListBoxCorrelation.Items.Count; index++)
      {
        checkedListBoxCorrelation.SetItemChecked(index, false);
      }

      foreach (var item in findingContent.Correlation.SelectedItemNames)
      {
        int index2 = 0;
        bool found = false;
        foreach (var selectedItem in checkedListBoxCorrelation.Items)
        {
          // Carriage returns are removed from both sides, so a saved name still matches a list
          // entry that differs from it only by those characters.
          if (GlobalDefinitions.RemoveCarriageReturn(item) == GlobalDefinitions.RemoveCarriageReturn(selectedItem.ToString()))
          {
            found = true;
            break;
          }

          index2++;
        }

        if (found)
        {
          // Each check goes through ItemCheck with recomputation on, so the table is rebuilt once
          // per saved name.
          checkedListBoxCorrelation.SetItemChecked(index2, true);
        }
      }

      string independentVariable = findingContent.Correlation.XAxisName;
      string dependentVariable = findingContent.Correlation.YAxisName;
      // The item checks above still apply when either axis name is empty. Only the row selection
      // and the push to the chart are skipped.
      if (independentVariable == "" || dependentVariable == "")
      {
        return;
      }

      kryptonDataGridViewCurveFinderStatistics.ClearSelection();
      foreach (DataGridViewRow row in kryptonDataGridViewCurveFinderStatistics.Rows)
      {
        DataGridViewCell iv = row.Cells["Independent Variable"];
        if (iv.Value.ToString() == independentVariable &&
            row.Cells["Dependent Variable"].Value.ToString() == dependentVariable)
        {
          // A synthetic left click sends the saved row through CellMouseDown, so selection,
          // charting and m_previouslySelectedIDV change exactly as they do for a real click.
          MouseEventArgs mouseEventArgs = new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0);
          DataGridViewCellMouseEventArgs dataGridViewCellMouseEventArgs = new DataGridViewCellMouseEventArgs(iv.ColumnIndex, iv.RowIndex, 0, 0, mouseEventArgs);

          kryptonDataGridViewCurveFinderStatistics_CellMouseDown(kryptonDataGridViewCurveFinderStatistics, dataGridViewCellMouseEventArgs);
          break;
        }
      }

      curveEquationInCurveFinder.PushFindingContentToDataGridControls();
    }

    /// <summary>
    /// Replaces the shared trendline visibility flags with the ones carried by the event, then
    /// clears the selections and results, keeping the dependent column list.
    /// </summary>
    private void Workspace_OnPostAddFindingEquation(object sender, MyEventArgs e)
    {
      ApplicationSpace.ApplicationOptions.TrendlineShowDict.Clear();
      foreach (var item in e.MyDataStruct.TrendlineShowDict)
      {
        ApplicationSpace.ApplicationOptions.TrendlineShowDict.Add(item.Key, item.Value);
      }

      ClearControls();
    }

    private void ApplicationOptions_OnDataFormatChanged(object sender, EventArgs e)
    {
      GlobalDefinitions.ApplyDataFormat(kryptonDataGridViewCurveFinderStatistics, ApplicationSpace.ApplicationOptions.Decimal);
      curveEquationInCurveFinder.DecimalOptionChanged();
    }

    /// <summary>
    /// The order matters. The combo is refilled only after ResetControls has emptied it. The
    /// checked list refresh recomputes the statistics. A synthetic click on cell (0,0) charts the
    /// top row if nothing is selected, and does nothing when the grid is empty because of the
    /// bounds check in CellMouseDown. ShowHideControls runs last, so its visibility rules override
    /// those set by the table setter.
    /// </summary>
    private void UpdateContext()
    {
      System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
      if (ApplicationSpace.RebuildDVComboBox)
      {
        ResetControls();
        FillDependentVariablesComboBoxControl();
      }
      UpdateCheckedListBoxCorrelationControl();

      if (kryptonDataGridViewCurveFinderStatistics.SelectedCells.Count == 0)
      {
        MouseEventArgs mouseEventArgs = new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0);
        DataGridViewCellMouseEventArgs dataGridViewCellMouseEventArgs = new DataGridViewCellMouseEventArgs(0, 0, 0, 0, mouseEventArgs);
        kryptonDataGridViewCurveFinderStatistics_CellMouseDown(kryptonDataGridViewCurveFinderStatistics, dataGridViewCellMouseEventArgs);
      }
      ShowHideControls();
    }

    public void SetDefaultValues()
    {
      ResetControls();
    }

    /// <summary>
    /// Full reset. It empties both selectors and the results and sets both batch flags back to
    /// true.
    /// </summary>
    private void ResetControls()
    {
      kryptonComboBoxDV.Items.Clear();
      checkedListBoxCorrelation.Items.Clear();
      m_trendlineStatisticsDict.Clear();
      CurveFinderStatisticsDataTable = null;
      m_previouslySelectedIDV = "";

      m_singleTrendlineItemCheck = true;
      m_singleIndenpendentVariableCheck = true;

      curveEquationInCurveFinder.SetDefaultValues();
      ShowHideControls();
    }

    /// <summary>
    /// Lighter than ResetControls. It keeps the dependent column items and the batch flags, blanks
    /// the combo text, and empties the checked list, the results and the chart.
    /// </summary>
    void ClearControls()
    {
      _widthLRCorrelation = 0;
      kryptonComboBoxDV.SelectedText = "";
      checkedListBoxCorrelation.Items.Clear();
      m_trendlineStatisticsDict.Clear();
      CurveFinderStatisticsDataTable = null;
      m_previouslySelectedIDV = "";

      curveEquationInCurveFinder.ClearControls();
    }

    /// <summary>
    /// True only when a data table exists, the selected column is one of its columns, and that
    /// column has a floating-point type.
    /// </summary>
    private bool IsValidInput()
    {
      if (ApplicationSpace.Workspace.DataGridDataTable == null)
      {
        return false;
      }
      int columnIndex = ApplicationSpace.Workspace.DataGridDataTable.Columns.IndexOf(ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName);
      if (columnIndex < 0)
      {
        return false;
      }

      if (!GlobalDefinitions.IsFloatType(ApplicationSpace.Workspace.DataGridDataTable.Columns[columnIndex].DataType))
      {
        return false;
      }

      return true;
    }

    /// <summary>
    /// Collapses or expands the left panel. Collapsing fixes Panel1, saves the current width,
    /// lowers the minimum size and moves the splitter to the header's preferred height, so that
    /// only a header strip turned onto the right side remains. Expanding restores a minimum of 100
    /// and the saved width.
    /// </summary>
    private void buttonSpecCorrelationVarRightClicked()
    {
      mySplitContainerCurveFinder.SuspendLayout();

      if (mySplitContainerCurveFinder.FixedPanel == FixedPanel.None)
      {
        mySplitContainerCurveFinder.FixedPanel = FixedPanel.Panel1;
        mySplitContainerCurveFinder.IsSplitterFixed = true;

        _widthLRCorrelation = mySplitContainerCurveFinder.SplitterDistance;

        int w = kryptonHeaderGroupCorrelationVar.Width;
        int h = kryptonHeaderGroupCorrelationVar.PreferredSize.Height;

        // The minimum is lowered to h before the splitter is moved to h.
        mySplitContainerCurveFinder.Panel1MinSize = h;

        mySplitContainerCurveFinder.SplitterDistance = h;

        kryptonHeaderGroupCorrelationVar.HeaderPositionPrimary = VisualOrientation.Right;
        kryptonHeaderGroupCorrelationVar.ButtonSpecs[0].Edge = PaletteRelativeEdgeAlign.Near;
      }
      else
      {
        mySplitContainerCurveFinder.FixedPanel = FixedPanel.None;
        mySplitContainerCurveFinder.IsSplitterFixed = false;
        mySplitContainerCurveFinder.Panel1MinSize = 100;

        mySplitContainerCurveFinder.SplitterDistance = _widthLRCorrelation;

        kryptonHeaderGroupCorrelationVar.HeaderPositionPrimary = VisualOrientation.Top;
        kryptonHeaderGroupCorrelationVar.ButtonSpecs[0].Edge = PaletteRelativeEdgeAlign.Far;
      }
      mySplitContainerCurveFinder.ResumeLayout();
    }

    private void OnGroupCorrelationVarLeftRight(object sender, EventArgs e)
    {
      buttonSpecCorrelationVarRightClicked();
    }

    /// <summary>
    /// Does the same for the statistics panel on the right. Because Panel2 is the fixed one, the
    /// splitter moves right by the header width minus its preferred height. With the designer sizes
    /// (distance 424, header width 248) and a header height of, say, 22, the new distance is 424 +
    /// 248 - 22 = 650. That leaves 676 - 650 - 4 = 22 pixels for the panel.
    /// </summary>
    private void OnGroupStatisticsRightLeft(object sender, EventArgs e)
    {
      mySplitContainerCurveEquationAndStatistics.SuspendLayout();

      if (mySplitContainerCurveEquationAndStatistics.FixedPanel == FixedPanel.None)
      {
        mySplitContainerCurveEquationAndStatistics.FixedPanel = FixedPanel.Panel2;
        mySplitContainerCurveEquationAndStatistics.IsSplitterFixed = true;

        _widthChartGrid = mySplitContainerCurveEquationAndStatistics.SplitterDistance;

        int w = kryptonHeaderGroupStatistics.Width;
        int h = kryptonHeaderGroupStatistics.PreferredSize.Height;

        mySplitContainerCurveEquationAndStatistics.Panel2MinSize = h;

        int newDistance = mySplitContainerCurveEquationAndStatistics.SplitterDistance + w - h;

        mySplitContainerCurveEquationAndStatistics.SplitterDistance = newDistance;

        kryptonHeaderGroupStatistics.HeaderPositionPrimary = VisualOrientation.Right;
        kryptonHeaderGroupStatistics.ButtonSpecs[0].Edge = PaletteRelativeEdgeAlign.Near;
      }
      else
      {
        mySplitContainerCurveEquationAndStatistics.FixedPanel = FixedPanel.None;
        mySplitContainerCurveEquationAndStatistics.IsSplitterFixed = false;
        mySplitContainerCurveEquationAndStatistics.Panel2MinSize = 100;

        mySplitContainerCurveEquationAndStatistics.SplitterDistance = _widthChartGrid;

        kryptonHeaderGroupStatistics.HeaderPositionPrimary = VisualOrientation.Top;
        kryptonHeaderGroupStatistics.ButtonSpecs[0].Edge = PaletteRelativeEdgeAlign.Far;
      }

      mySplitContainerCurveEquationAndStatistics.ResumeLayout();
    }

    /// <summary>
    /// ItemCheck is raised before the control changes its own check state, so the new state is
    /// written into the workspace dictionary first, where later reads see it. The grid is unbound
    /// first so that a stale table is never shown while the statistics are recomputed. An
    /// Indeterminate state leaves the dictionary unchanged.
    /// </summary>
    public void checkedListBoxCorrelation_ItemCheck(object sender, ItemCheckEventArgs e)
    {
      kryptonDataGridViewCurveFinderStatistics.DataSource = null;

      string columnName = checkedListBoxCorrelation.Items[e.Index].ToString();
      if (e.NewValue == CheckState.Checked)
      {
        ApplicationSpace.Workspace.ColumnCheckedStateInFindersDict[columnName].CheckedInCurveFinder = true;
      }
      else if (e.NewValue == CheckState.Unchecked)
      {
        ApplicationSpace.Workspace.ColumnCheckedStateInFindersDict[columnName].CheckedInCurveFinder = false;
      }

      // During a batch check this call only records the state. The last check of the batch does
      // the recomputation.
      if (!m_singleIndenpendentVariableCheck)
      {
        return;
      }
      FillTrendlineStatisticsDict(GlobalDefinitions.GetIndependentVariableToCheckList("Curve Finder"));

      CurveFinderStatisticsDataTable = GetCurveFinderStatisticsDataTable();
      // If the variable now on the chart has just been unchecked, a synthetic click on row 0 moves
      // the chart to the best-ranked remaining variable. The rebind above could not reselect it,
      // because it is no longer in the table.
      if (ApplicationSpace.Workspace.ColumnCheckedStateInFindersDict.ContainsKey(curveEquationInCurveFinder.GetChartArea().AxisX.Title))
      {
        if (!ApplicationSpace.Workspace.ColumnCheckedStateInFindersDict[curveEquationInCurveFinder.GetChartArea().AxisX.Title].CheckedInCurveFinder)
        {
          MouseEventArgs args = new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0);
          DataGridViewCellMouseEventArgs mouseEventArgs = new DataGridViewCellMouseEventArgs(0, 0, 0, 0, args);
          kryptonDataGridViewCurveFinderStatistics_CellMouseDown(kryptonDataGridViewCurveFinderStatistics, mouseEventArgs);
        }
      }
    }

    /// <summary>
    /// Appends the project's dependent variable candidates without clearing first. Callers clear
    /// the items beforehand.
    /// </summary>
    private void FillDependentVariablesComboBoxControl()
    {
      foreach (string col in ApplicationSpace.Workspace.Project.CompletedNotAllSameNumericColumnList)
      {
        kryptonComboBoxDV.Items.Add(col);
      }
    }

    /// <summary>
    /// Rebuilds the checked list from the project's candidate columns and checks those that are
    /// already marked. Setting SelectedItem raises SelectedIndexChanged, which writes nothing back
    /// because the name is unchanged.
    /// </summary>
    private void UpdateCheckedListBoxCorrelationControl()
    {
      if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName != "")
      {
        checkedListBoxCorrelation.Items.Clear();
        kryptonComboBoxDV.SelectedItem = ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName;
        List<string> checkedItemList = GlobalDefinitions.GetIndependentVariableToCheckList("Curve Finder");

        List<int> checkedItemIndexes = new List<int>();
        foreach (string independentVariable in ApplicationSpace.Workspace.Project.IndependentVariableToCheckList)
        {
          int index = checkedListBoxCorrelation.Items.Add(independentVariable);

          if (checkedItemList.Contains(independentVariable))
          {
            checkedItemIndexes.Add(index);
          }
        }

        // For checked indexes [0, 2, 5], the checks at 0 and 2 only record their state, and the
        // flag is set back to true just before 5, so the table is built once. The flag is set
        // again after the loop in case nothing was checked.
        m_singleIndenpendentVariableCheck = false;
        for (int i = 0; i < checkedItemIndexes.Count; i++)
        {
          if (i == checkedItemIndexes.Count - 1)
          {
            m_singleIndenpendentVariableCheck = true;
          }

          checkedListBoxCorrelation.SetItemChecked(checkedItemIndexes[i], true);
        }
        m_singleIndenpendentVariableCheck = true;
      }
    }

    /// <summary>
    /// Rebuilds the trendline dictionary. It is left empty when nothing is checked, no data table
    /// exists, the selected column is missing, or every dependent value is null.
    /// </summary>
    private void FillTrendlineStatisticsDict(List<string> checkedItemList)
    {
      m_trendlineStatisticsDict.Clear();
      if (checkedItemList.Count == 0 ||
          ApplicationSpace.Workspace.DataGridDataTable == null ||
          !ApplicationSpace.Workspace.DataGridDataTable.Columns.Contains(ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName))
      {
        return;
      }

      List<string> checkedItemListAddedWithInputText = new List<string>();
      // The dependent column is placed first, so column 0 of the projected table is the dependent
      // column and the loop below starts at 1 over the independent columns.
      checkedItemListAddedWithInputText.Add(ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName);
      checkedItemListAddedWithInputText.AddRange(checkedItemList);

      DataTable dataTable = new DataTable();
      // Optionally drops empty or zero rows across all of the chosen columns, so that every list
      // built below is aligned row by row.
      if (ApplicationSpace.ApplicationOptions.IgnoreAllowedZeroOnFindingData)
      {
        dataTable = ApplicationSpace.Workspace.RemoveEmptyOrZeroValues(ApplicationSpace.Workspace.DataGridDataTable, checkedItemListAddedWithInputText.ToArray());
      }
      else
      {
        dataTable = ApplicationSpace.Workspace.DataGridDataTable.DefaultView.ToTable(false, checkedItemListAddedWithInputText.ToArray());
      }

      Dictionary<string, List<double?>> data = new Dictionary<string, List<double?>>();
      foreach (DataColumn column in dataTable.Columns)
      {
        string columnName = column.ColumnName;

        // Each column becomes a list of nullable doubles, one entry per remaining row.
        var columnToAdd = dataTable.AsEnumerable()
                                   .Select(row => row.Field<double?>(columnName))
                                   .ToList();

        data.Add(columnName, columnToAdd);
      }

      List<double?> dependentVariables = data[ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName];
      bool hasValidDependentValue = false;
      foreach (var item in dependentVariables)
      {
        if (item != null)
        {
          hasValidDependentValue = true;
          break;
        }
      }
      if (!hasValidDependentValue)
      {
        return;
      }

      for (int i = 1; i < dataTable.Columns.Count; i++)
      {
        string independentVariableInDataTable = dataTable.Columns[i].ColumnName;
        Trendline.TrendLineClass t = Trendline.TrendlineEngine.CalculateTrendline(data[independentVariableInDataTable], dependentVariables, uint.MaxValue);
        // A null result means no trendline for that column. Such columns get no entry and so no
        // grid row.
        if (t != null)
        {
          m_trendlineStatisticsDict.Add(independentVariableInDataTable, t);
        }
      }
    }

    /// <summary>
    /// Builds the ranking table from the dictionary, or returns null when it is empty, which hides
    /// the chart. Each variable gets its best R² among the trendline types currently marked as
    /// shown.
    /// </summary>
    private DataTable GetCurveFinderStatisticsDataTable()
    {
      DataTable curveFinderStatisticsDataTable = null;
      if (m_trendlineStatisticsDict.Count == 0)
      {
        return curveFinderStatisticsDataTable;
      }

      curveFinderStatisticsDataTable = new DataTable();
      curveFinderStatisticsDataTable.Columns.Add("Independent Variable", typeof(string));
      curveFinderStatisticsDataTable.Columns.Add("Dependent Variable", typeof(string));
      curveFinderStatisticsDataTable.Columns.Add("R^2 Value", typeof(double));
      curveFinderStatisticsDataTable.Columns.Add("Trendline", typeof(string));

      foreach (var item in m_trendlineStatisticsDict)
      {
        string independentVariableInDataTable = item.Key;
        string dependentVariableInDataTable = ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName;
        Trendline.TrendLineClass trendLine = item.Value;
        string bestShownTrendlineType = trendLine.GetBestShownR2TrendlineTypeName(ApplicationSpace.ApplicationOptions.TrendlineShowDict);
        if (bestShownTrendlineType == "")
        {
          // No shown type gives a null R² and an empty trendline name. In the descending sort
          // below, DataView puts these DBNull rows last.
          curveFinderStatisticsDataTable.Rows.Add(independentVariableInDataTable, dependentVariableInDataTable, DBNull.Value, "");
        }
        else
        {
          // The chosen type is set on the shared dictionary entry before R2 is read, so the row
          // reports R² for that type.
          trendLine.TrendLineType = (Trendline.TrendLineType)Enum.Parse(typeof(Trendline.TrendLineType), bestShownTrendlineType);
          curveFinderStatisticsDataTable.Rows.Add(independentVariableInDataTable, dependentVariableInDataTable, trendLine.R2, trendLine.TrendLineType.ToString());
        }
      }

      DataView resultantView = curveFinderStatisticsDataTable.DefaultView;
      resultantView.Sort = "[R^2 Value] desc";
      // ToTable copies the rows in sorted order, so row 0 holds the highest R². The default
      // selection and the synthetic clicks rely on this.
      curveFinderStatisticsDataTable = resultantView.ToTable();

      return curveFinderStatisticsDataTable;
    }

    /// <summary>
    /// Records this grid as the last highlighted one and restyles it even for header or
    /// out-of-range clicks, then handles real cells. A left click charts the row only when its
    /// variable differs from the one already charted. A right click builds the shared context menu
    /// with two copy commands.
    /// </summary>
    public void kryptonDataGridViewCurveFinderStatistics_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
    {
      GlobalDefinitions.SetLastHighlightedDGV("Curve Finder", kryptonDataGridViewCurveFinderStatistics);
      GlobalDefinitions.SetDataGridViewControlGridStylesInSingleControl(this, kryptonDataGridViewCurveFinderStatistics);

      if (e.RowIndex < 0 || e.RowIndex >= kryptonDataGridViewCurveFinderStatistics.Rows.Count ||
          e.ColumnIndex < 0 || e.ColumnIndex >= kryptonDataGridViewCurveFinderStatistics.Columns.Count)
      {
        return;
      }

      // Unlicensed users get no row action while the project holds a broadcast message.
      if (!ApplicationSpace.IsLicensed && ApplicationSpace.Workspace.Project.MessageEnum == GlobalDefinitions.MessageEnum.BroadCastMessage)
      {
        return;
      }

      string independentVariable = kryptonDataGridViewCurveFinderStatistics.Rows[e.RowIndex].Cells["Independent Variable"].Value.ToString();

      System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

      if (e.Button == MouseButtons.Left)
      {
        if (m_previouslySelectedIDV != independentVariable)
        {
          GlobalDefinitions.SelectDataGridViewCell(kryptonDataGridViewCurveFinderStatistics, e.RowIndex, e.ColumnIndex);
          UpdateCurveEquation(e.RowIndex);

          m_previouslySelectedIDV = independentVariable;
        }
      }

      if (e.Button == MouseButtons.Right)
      {
        ApplicationSpace.EvroRixMenuStrip.Items.Clear();

        ToolStripMenuItem menuCopyItem = new ToolStripMenuItem("Copy");
        menuCopyItem.Click += new EventHandler(mnuCopy_Click);
        ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] {
        menuCopyItem});

        ToolStripMenuItem menuCopyWithHeaderItem = new ToolStripMenuItem("Copy With Header");
        menuCopyWithHeaderItem.Click += new EventHandler(mnuCopyWithHeader_Click);
        ApplicationSpace.EvroRixMenuStrip.Items.AddRange(new ToolStripItem[] {
        menuCopyWithHeaderItem});

        // When the owner is PowerBI, the menu items are still built but the menu is not shown.
        if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.PowerBI)
        {
          return;
        }

        var point = kryptonDataGridViewCurveFinderStatistics.PointToClient(System.Windows.Forms.Cursor.Position);
        ApplicationSpace.EvroRixMenuStrip.Show(kryptonDataGridViewCurveFinderStatistics, point);
      }
    }

    private void mnuCopy_Click(object sender, EventArgs e)
    {
      GlobalDefinitions.CopyDataGridViewToClipboard(kryptonDataGridViewCurveFinderStatistics, DataGridViewClipboardCopyMode.EnableWithoutHeaderText);
    }

    private void mnuCopyWithHeader_Click(object sender, EventArgs e)
    {
      GlobalDefinitions.CopyDataGridViewToClipboard(kryptonDataGridViewCurveFinderStatistics, DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText);
    }

    /// <summary>
    /// Called when a trendline type is shown or hidden for a variable. The best shown type, and
    /// with it R² and the ranking, can change, so the table is rebuilt. Unknown variables are
    /// ignored.
    /// </summary>
    public void TrendlineShowChanged(string independentVariableName, string trendlineName, bool isChecked)
    {
      if (!m_trendlineStatisticsDict.ContainsKey(independentVariableName))
      {
        return;
      }

      List<Trendline.TrendLineType> keys = new List<Trendline.TrendLineType>(ApplicationSpace.ApplicationOptions.TrendlineShowDict.Keys);
      foreach (var key in keys)
      {
        if (key.ToString() == trendlineName)
        {
          ApplicationSpace.ApplicationOptions.TrendlineShowDict[key] = isChecked;
          break;
        }
      }

      ApplicationSpace.ApplicationOptions.UpdateTrendlines();
      // Automatic reselection is turned off during the rebind, so the row for the variable being
      // edited is selected here by its formatted name instead. The flag is then set back.
      m_singleTrendlineItemCheck = false;
      CurveFinderStatisticsDataTable = GetCurveFinderStatisticsDataTable();
      foreach (DataGridViewRow row in kryptonDataGridViewCurveFinderStatistics.Rows)
      {
        if (row.Cells["Independent Variable"].FormattedValue.ToString() == independentVariableName)
        {
          kryptonDataGridViewCurveFinderStatistics.ClearSelection();
          row.Cells["Independent Variable"].Selected = true;
          break;
        }
      }
      m_singleTrendlineItemCheck = true;
      ApplicationSpace.CurveFinderUserControl.GetCurveEquationCurveUserControl().ShowHideTrendlines(trendlineName, isChecked);
    }

    private void kryptonComboBoxDV_SelectedIndexChanged(object sender, EventArgs e)
    {
      // SelectedItem is read directly, so this handler expects an item to be selected whenever the
      // index changes.
      String selectedText = kryptonComboBoxDV.SelectedItem.ToString();
      // The equality check stops a write-back when UpdateCheckedListBoxCorrelationControl sets
      // SelectedItem to the name already stored. Otherwise the options object is assigned back to
      // its own property so that it passes through that property's setter again.
      if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName != selectedText)
      {
        ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName = selectedText;
        ApplicationSpace.Workspace.RibbonBarHomeTabOptions = ApplicationSpace.Workspace.RibbonBarHomeTabOptions;
      }
    }

    private void kryptonComboBoxDV_SelectionChangeCommitted(object sender, EventArgs e)
    {
      // SelectionChangeCommitted fires only for a choice made by the user, so only a choice made
      // by the user clears the selected row id.
      ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedRowId = Guid.Empty;
    }

    private void kryptonDataGridViewCurveFinderStatistics_KeyDown(object sender, KeyEventArgs e)
    {
      // Passes every key press to the shared Ctrl+C copy helper.
      GlobalDefinitions.CtrlCPressed((KryptonDataGridView)sender);
    }

    private void kryptonDataGridViewCurveFinderStatistics_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
    {
      // Clicking a header sorts the grid, so the decimal format is applied again afterwards.
      GlobalDefinitions.ApplyDataFormat(kryptonDataGridViewCurveFinderStatistics, ApplicationSpace.ApplicationOptions.Decimal);
    }
  }
}

/*
 * Re-runs saved findings against the current imported data. Each finding's filter conditions are
 * applied to the workspace's main table, and the filtered rows are checked for having rows and
 * usable numeric columns. Each of the finding's contents is then checked by its method ("Data",
 * "Distribution", "Curve Fit" or "MultiCurve Fit"). When a content is valid, its values, equation,
 * statistics table and grid selection are recalculated. Per-finding state (filtered rows, usable
 * column list, matched row index and column name) lives in fields. UpdateExistingFindings resets
 * it before each finding, and ValidateFindingContent resets the row and column before each
 * content. Any content error is also reported on its parent finding.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Collections.ObjectModel;

using Trendline;

namespace EvroRix
{
    /// <summary>
    /// Validates a finding based on imported data, and if TRUE, updates values for Data, Distribution, and Curve/Multi-Curve Fit findings
    /// </summary>
    public class FindingValidationEngine
    {
        /// <summary>
        /// Index, within the filtered rows, of the row where a Data content's value was found; -1
        /// until found.
        /// </summary>
        private int _valueRowIndexInMainGrid;
        /// <summary>
        /// Column of the content being validated, reused later when building grid selections.
        /// </summary>
        private string _valueColNameInMainGrid;
        /// <summary>
        /// Result of GlobalDefinitions.RebuildCompletedNotAllSameNumericColumnList for the current
        /// filtered rows; the curve-fit checks require their columns to appear here.
        /// </summary>
        private List<string> _completedNotAllSameNumericColumnList = new List<string>();

        /// <summary>
        /// Rows of the main table that pass the current finding's filter conditions; null when the
        /// query throws.
        /// </summary>
        private DataTable _filteredResults = new DataTable();

        public FindingValidationEngine()
        {
            SetDefaultValues();
        }

        /// <summary>
        /// The field initializers are replaced by null here, so these fields hold usable values
        /// only after ValidateAndUpdateFinding assigns them for a finding.
        /// </summary>
        public void SetDefaultValues()
        {
            ResetRowColIndex();
            _completedNotAllSameNumericColumnList = null;
            _filteredResults = null;
        }

        public void ResetRowColIndex()
        {
            _valueRowIndexInMainGrid = -1;
            _valueColNameInMainGrid = String.Empty;
        }

        public void UpdateExistingFindings(Collection<Finding> findings, bool validateRange)
        {
            // Done once per call, before any finding is processed, not once per finding.
            ApplicationSpace.Workspace.RibbonBarHomeTabOptions.DataGridViewOption = GlobalDefinitions.DataGridViewOption.All;
            ApplicationSpace.Workspace.RibbonBarHomeTabOptions.HiddenColumnList.Clear();

            foreach (var finding in findings)
            {
                // Resets per finding so filtered rows or indexes left by the previous finding
                // cannot leak into this one.
                SetDefaultValues();

                ValidateAndUpdateFinding(finding, validateRange);
            }
        }

        private void ValidateAndUpdateFinding(Finding finding, bool validateRange)
        {
            if (finding == null)
                return;

            // Cleared first, so the finding's errors describe only this run.
            finding.UpdateValidation.Clear();

            // Any exception from building or running the query is treated as having no rows, so
            // the finding gets a NotEnoughRows error and the exception does not propagate.
            try
            {
                LinqQuery lq = new LinqQuery(finding.FilterConditions, ApplicationSpace.Workspace.EvroRixDBDataTable);
                _filteredResults = lq.GenerateDataGridDataTable();
            }
            catch
            {
                _filteredResults = null;
            }

            // Recording this error does not stop the method, so the column check below can still
            // add its own error.
            if (_filteredResults == null || _filteredResults.Rows.Count == 0)
            {
                finding.UpdateValidation.AddError(GlobalDefinitions.UpdateValidationErrorEnum.NotEnoughRows, "0 rows");
            }

            _completedNotAllSameNumericColumnList = GlobalDefinitions.RebuildCompletedNotAllSameNumericColumnList(_filteredResults);
            if (_completedNotAllSameNumericColumnList.Count == 0)
            {
                finding.UpdateValidation.AddError(GlobalDefinitions.UpdateValidationErrorEnum.NoFullNonSameNumericColumns, "");
            }

            // Contents are visited only when both finding-level checks passed. Otherwise their
            // validation is neither cleared nor rerun.
            if (finding.UpdateValidation.IsValid())
            {
                finding.DataGridDataTable = null;
                // A copy, so the finding's table stays independent of the engine's working table,
                // which is replaced for the next finding.
                finding.DataGridDataTable = _filteredResults.Copy();

                foreach (System.Collections.DictionaryEntry de in finding.FindingContents)
                {
                    FindingContent fc = (FindingContent)de.Value;
                    // Each content is validated and then updated only if it passed, so one invalid
                    // content does not stop the others from updating.
                    ValidateFindingContent(fc, validateRange);

                    if (fc.UpdateValidation.IsValid())
                    {
                        UpdateFindingContent(finding, fc);
                    }
                }
            }
        }

        private void ValidateFindingContent(FindingContent fc, bool validateRange)
        {
            // Resets the row and column so a row index found for an earlier Data content is not
            // reused for this one.
            ResetRowColIndex();

            fc.UpdateValidation.Clear();

            // The parent finding is looked up by id so that content errors can be copied to it.
            var fidng = ApplicationSpace.Workspace.ProjectFindings.GetFinding(fc.FindingId);

            // A missing column ends all checks for this content, including the range check.
            if (_filteredResults.Columns.IndexOf(fc.ColumnName) < 0)
            {
                fc.UpdateValidation.AddError(GlobalDefinitions.UpdateValidationErrorEnum.MissingSelectedColumn, fc.ColumnName);
                InvalidateFindingIfItsContentIsInValid(fidng, fc);
                return;
            }

            _valueColNameInMainGrid = fc.ColumnName;

            // Method names are compared exactly. An unrecognised method gets no method-specific
            // check but still goes through the range check and propagation.
            if (fc.Method == "Data")
            {
                ValidateDataFindingContent(fc);
            }
            else if (fc.Method == "Distribution")
            {
                ValidateDistributionFindingContent(fc);
            }
            else if (fc.Method == "Curve Fit")
            {
                ValidateCurveFitFindingContent(fc);
            }
            else if (fc.Method == "MultiCurve Fit")
            {
                ValidateMultiCurveFitFindingContent(fc);
            }

            if (validateRange)
            {
                ValidateTPRange(fc);
            }

            InvalidateFindingIfItsContentIsInValid(fidng, fc);
        }

        /// <summary>
        /// Acts only when the content is already marked TPRangeCheckEnum.Failed. The message
        /// carries the value and, when column info exists under the lower-cased column name, its
        /// bounds. For example, a value of 150 with bounds 0 and 100 yields a message ending in
        /// "[0, 100]".
        /// </summary>
        public void ValidateTPRange(FindingContent fc)
        {
            if (fc == null)
                return;

            if (fc.TPRangeCompliant == GlobalDefinitions.TPRangeCheckEnum.Failed)
            {
                string errorMsg = fc.Value.ToString() + " is out of TruePlanning range: ";
                if (ApplicationSpace.Workspace.Project.MangledColumnNameColInfos.ContainsKey(fc.ColumnName.ToLower()))
                {
                    ColumnInfo ci = ApplicationSpace.Workspace.Project.MangledColumnNameColInfos[fc.ColumnName.ToLower()];
                    errorMsg += "[" + ci.TPCompliantMin.ToString() + ", " + ci.TPCompliantMax.ToString() + "]";
                }
                fc.UpdateValidation.AddError(GlobalDefinitions.UpdateValidationErrorEnum.OutOfTruePlanningRange, errorMsg);
            }
        }

        /// <summary>
        /// The error is added only while the finding is still valid, so only the first failing
        /// content is named on the finding.
        /// </summary>
        public void InvalidateFindingIfItsContentIsInValid(Finding f, FindingContent fc)
        {
            if (f == null || fc == null)
                return;

            if (!fc.UpdateValidation.IsValid() && f != null && f.UpdateValidation.IsValid())
            {
                f.UpdateValidation.AddError(GlobalDefinitions.UpdateValidationErrorEnum.HasInvalidFindingContent, fc.Name);
            }
        }

        /// <summary>
        /// Scans the rows in order for the first cell in the column that exactly equals the stored
        /// value. A DBNull cell counts as 0, so a stored value of 0 matches the first empty cell.
        /// </summary>
        private void ValidateDataFindingContent(FindingContent fc)
        {
            double theValue = Convert.ToDouble(fc.Value.Value);

            for (int i = 0; i < _filteredResults.Rows.Count; i++)
            {
                DataRow dataRow = _filteredResults.Rows[i];
                double columnValue = 0;
                if (dataRow[_valueColNameInMainGrid] != DBNull.Value)
                {
                    columnValue = Convert.ToDouble(dataRow[_valueColNameInMainGrid]);
                }

                if (columnValue == theValue)
                {
                    _valueRowIndexInMainGrid = i;
                    break;
                }
            }

            // The index stays -1 when no row matched, and that is reported as MissingValue.
            if (_valueRowIndexInMainGrid < 0)
            {
                fc.UpdateValidation.AddError(GlobalDefinitions.UpdateValidationErrorEnum.MissingValue, theValue.ToString());
            }
        }

        private void ValidateDistributionFindingContent(FindingContent fc)
        {
        }

        private void ValidateCurveFitFindingContent(FindingContent fc)
        {
            // Each axis is checked separately for existing in the filtered rows and for being in
            // the usable list. A single bad axis can therefore add two errors.
            if (!_filteredResults.Columns.Contains(fc.Correlation.XAxisName))
            {
                fc.UpdateValidation.AddError(GlobalDefinitions.UpdateValidationErrorEnum.MissingIndependentVariables, fc.Correlation.XAxisName);
            }

            if (!_filteredResults.Columns.Contains(fc.Correlation.YAxisName))
            {
                fc.UpdateValidation.AddError(GlobalDefinitions.UpdateValidationErrorEnum.MissingDependentVariable, fc.Correlation.YAxisName);
            }

            if (!_completedNotAllSameNumericColumnList.Contains(fc.Correlation.XAxisName))
            {
                fc.UpdateValidation.AddError(GlobalDefinitions.UpdateValidationErrorEnum.NotAllFullNonSameNumericColumn, fc.Correlation.XAxisName);
            }
            if (!_completedNotAllSameNumericColumnList.Contains(fc.Correlation.YAxisName))
            {
                fc.UpdateValidation.AddError(GlobalDefinitions.UpdateValidationErrorEnum.NotAllFullNonSameNumericColumn, fc.Correlation.YAxisName);
            }
        }

        private void ValidateMultiCurveFitFindingContent(FindingContent fc)
        {
            if (!_completedNotAllSameNumericColumnList.Contains(fc.ColumnName))
            {
                fc.UpdateValidation.AddError(GlobalDefinitions.UpdateValidationErrorEnum.NotAllFullNonSameNumericColumn, fc.ColumnName);
            }

            // Each selected independent column must exist in the filtered rows and be in the
            // usable list.
            foreach (string columnName in fc.Correlation.SelectedItemNames)
            {
                if (!_filteredResults.Columns.Contains(columnName))
                {
                    fc.UpdateValidation.AddError(GlobalDefinitions.UpdateValidationErrorEnum.MissingIndependentVariables, fc.ColumnName);
                }

                if (!_completedNotAllSameNumericColumnList.Contains(columnName))
                {
                    fc.UpdateValidation.AddError(GlobalDefinitions.UpdateValidationErrorEnum.NotAllFullNonSameNumericColumn, fc.ColumnName);
                }
            }

            // Requires strictly more rows than the number of independents plus 2. For example, 3
            // independents need at least 6 rows, so 5 rows fail.
            if (_filteredResults.Rows.Count <= fc.Correlation.SelectedItemNames.Count + 2)
            {
                fc.UpdateValidation.AddError(GlobalDefinitions.UpdateValidationErrorEnum.NotEnoughRowsForMultiCurve, fc.ColumnName);
            }
        }

        /// <summary>
        /// Uses the same method names as ValidateFindingContent. Any other method is left
        /// unchanged.
        /// </summary>
        private void UpdateFindingContent(Finding finding, FindingContent fc)
        {
            if (fc == null)
                return;

            if (fc.Method == "Data")
            {
                UpdateDataFindingContent(finding, fc);
                return;
            }
            else if (fc.Method == "Distribution")
            {
                UpdateDistributionFindingContent(finding, fc);
                return;
            }
            else if (fc.Method == "Curve Fit")
            {
                UpdateCurveFitFindingContent(finding, fc);
                return;
            }
            else if (fc.Method == "MultiCurve Fit")
            {
                UpdateMultiCurveFitFindingContent(finding, fc);
                return;
            }
        }

        /// <summary>
        /// For Data, the value is not recalculated. Only the statistics table is rebuilt and the
        /// grid selection is pointed at the matched row.
        /// </summary>
        private void UpdateDataFindingContent(Finding finding, FindingContent fc)
        {
            if (finding == null || fc == null)
                return;

            //for Data, only distribution data table is being updated.
            fc.DistributionDataTable = ApplicationSpace.Workspace.DistributionEngine.GenerateDistributionStatisticsTable(finding.DataGridDataTable, fc.ColumnName);

            string mainDataGridViewName = ApplicationSpace.MainDataGridUserControl.GetDataGridView().Name;
            DataGridViewControl dgvControl = null;
            // Reuses the existing control for the main grid with its selection cleared, or creates
            // a new one.
            if (fc.DataGridViewControlDict.ContainsKey(mainDataGridViewName))
            {
                dgvControl = (DataGridViewControl)fc.DataGridViewControlDict[mainDataGridViewName];
                dgvControl.SelectedCells.Clear();
            }
            else
            {
                dgvControl = new DataGridViewControl();
                dgvControl.Name = ApplicationSpace.MainDataGridUserControl.Name;
            }

            DataGridViewControl.SelectedCellClass selectedCell = new DataGridViewControl.SelectedCellClass();
            // Set by ValidateDataFindingContent. A content reaches here only without a
            // MissingValue error, so the index was found.
            selectedCell.RowIndex = this._valueRowIndexInMainGrid;
            selectedCell.ColumnName = this._valueColNameInMainGrid;
            dgvControl.SelectedCells.Add(selectedCell);

            // A newly created control is stored under the main grid view's name.
            if (!fc.DataGridViewControlDict.ContainsKey(mainDataGridViewName))
            {
                fc.DataGridViewControlDict.Add(mainDataGridViewName, dgvControl);
            }
        }

        /// <summary>
        /// The value becomes the statistic whose name equals fc.Type, and StdEOrStdD becomes the
        /// "Standard Deviation" statistic. Either becomes null when that row is absent or its data
        /// is not numeric.
        /// </summary>
        private void UpdateDistributionFindingContent(Finding finding, FindingContent fc)
        {
            if (finding == null || fc == null)
                return;

            fc.DistributionDataTable = ApplicationSpace.Workspace.DistributionEngine.GenerateDistributionStatisticsTable(finding.DataGridDataTable, fc.ColumnName);
            fc.Value = GetStatisticValue(fc.DistributionDataTable, fc.Type);
            fc.StdEOrStdD = GetStatisticValue(fc.DistributionDataTable, "Standard Deviation");

            string mainDataGridViewName = ApplicationSpace.MainDataGridUserControl.GetDataGridView().Name;
            // Only an existing control is updated; none is created here.
            if (fc.DataGridViewControlDict.ContainsKey(mainDataGridViewName))
            {
                DataGridViewControl dgvControl = (DataGridViewControl)fc.DataGridViewControlDict[mainDataGridViewName];
                dgvControl.SelectedCells.Clear();

                DataGridViewControl.SelectedCellClass selectedCell = new DataGridViewControl.SelectedCellClass();
                selectedCell.RowIndex = 0;              //should be the first cell in the column
                selectedCell.ColumnName = this._valueColNameInMainGrid;
                dgvControl.SelectedCells.Add(selectedCell);
            }
        }

        /// <summary>
        /// X and Y are read from the finding's own copy of the rows as nullable doubles. After the
        /// trendline is computed, its type is set from fc.Type through Enum.Parse, which throws if
        /// fc.Type is not a TrendLineType name. The value is then solved at
        /// RegressionEquation.DefineX.
        /// </summary>
        private void UpdateCurveFitFindingContent(Finding finding, FindingContent fc)
        {
            if (finding == null || fc == null)
                return;

            var x = finding.DataGridDataTable.AsEnumerable().Select(row => row.Field<double?>(fc.Correlation.XAxisName)).ToList();
            var y = finding.DataGridDataTable.AsEnumerable().Select(row => row.Field<double?>(fc.Correlation.YAxisName)).ToList();
            var trendline = TrendlineEngine.CalculateTrendline(x, y, uint.MaxValue);
            trendline.TrendLineType = (TrendLineType)Enum.Parse(typeof(TrendLineType), fc.Type);
            fc.Value = trendline.SolveForYValue((double)fc.RegressionEquation.DefineX);
            fc.RSquare = trendline.R2;
            fc.StdEOrStdD = trendline.StandardError;

            fc.Equation.Coefficients.Clear();
            // Builds a new list so the equation does not share the trendline's coefficient list.
            fc.Equation.Coefficients = new List<double>(trendline.Coefficients);
            fc.Equation.Form = fc.Equation.GenerateEquationForm(trendline);

            fc.DistributionDataTable = ApplicationSpace.Workspace.DistributionEngine.GenerateDistributionStatisticsTable(finding.DataGridDataTable, fc.ColumnName);

            UpdateMainDataGridViewControl(finding, fc);
        }

        /// <summary>
        /// The shared engine keeps the fitted model in its MLRA property. Calculate must therefore
        /// run before the value, R-squared, standard error and equation are read from it.
        /// </summary>
        private void UpdateMultiCurveFitFindingContent(Finding finding, FindingContent fc)
        {
            if (finding == null || fc == null)
                return;

            string dependentName = fc.ColumnName;
            List<string> independentNames = fc.Correlation.SelectedItemNames;
            ApplicationSpace.Workspace.MultiCurveFitEngine.Calculate(finding.DataGridDataTable, dependentName, independentNames);
            Dictionary<string, double> pair = new Dictionary<string, double>();
            // Pairs each independent name with the value at the same index in SelectedItemValues.
            // Dictionary.Add throws if a name appears twice.
            for (int i = 0; i < independentNames.Count; i++)
            {
                pair.Add(independentNames[i], fc.Correlation.SelectedItemValues[i]);
            }

            DataTable dt;
            dt = new DataTable();
            dt.Columns.Add("Name", typeof(string));
            dt.Columns.Add("Value", typeof(double));
            // Builds one row per independent name with a DBNull value, in a Name/Value table
            // passed to GetEquationValue.
            foreach (string name in independentNames)
            {
                dt.Rows.Add(new object[] { name, DBNull.Value });
            }

            fc.Value = ApplicationSpace.Workspace.MultiCurveFitEngine.GetEquationValue(pair, dt);
            fc.RSquare = ApplicationSpace.Workspace.MultiCurveFitEngine.MLRA.RSquared;
            fc.StdEOrStdD = ApplicationSpace.Workspace.MultiCurveFitEngine.MLRA.StandardError;
            ApplicationSpace.Workspace.MultiCurveFitEngine.UpdateEquation(fc, dependentName, independentNames);
            fc.DistributionDataTable = ApplicationSpace.Workspace.DistributionEngine.GenerateDistributionStatisticsTable(finding.DataGridDataTable, dependentName);
            UpdateMainDataGridViewControl(finding, fc);
        }

        /// <summary>
        /// Returns the Data cell of the first row whose Statistics text equals the name, parsed as
        /// a double. Returns null if the table, either column or the row is missing, or if the cell
        /// is DBNull or not numeric. For example, a row ("Mean", "12.5") looked up with "Mean"
        /// returns 12.5.
        /// </summary>
        public static double? GetStatisticValue(DataTable dt, string statisticsName)
        {
            if (dt == null || String.IsNullOrEmpty(statisticsName))
                return null;

            if (!dt.Columns.Contains("Statistics") || !dt.Columns.Contains("Data"))
                return null;

            foreach (DataRow dr in dt.Rows)
            {
                if (dr["Statistics"].ToString() == statisticsName)
                {
                    if (dr["Data"] == DBNull.Value)
                        return null;

                    double retValue = 0;
                    if (Double.TryParse(dr["Data"].ToString(), out retValue))
                        return retValue;
                    else
                        return null;
                }
            }

            return null;
        }

        /// <summary>
        /// Selects every row of the finding's table in the content's column. This happens only when
        /// a control for the main grid already exists.
        /// </summary>
        private void UpdateMainDataGridViewControl(Finding finding, FindingContent fc)
        {
            string mainDataGridViewName = ApplicationSpace.MainDataGridUserControl.GetDataGridView().Name;
            if (fc.DataGridViewControlDict.ContainsKey(mainDataGridViewName))
            {
                DataGridViewControl dgvControl = (DataGridViewControl)fc.DataGridViewControlDict[mainDataGridViewName];
                dgvControl.SelectedCells.Clear();

                for (int i = 0; i < finding.DataGridDataTable.Rows.Count; i++)
                {
                    DataGridViewControl.SelectedCellClass selectedCell = new DataGridViewControl.SelectedCellClass();
                    selectedCell.RowIndex = i;
                    selectedCell.ColumnName = this._valueColNameInMainGrid;
                    dgvControl.SelectedCells.Add(selectedCell);
                }
            }
        }
    }
}

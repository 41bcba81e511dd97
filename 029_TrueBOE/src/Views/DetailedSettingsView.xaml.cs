/*
 * Shows one row per mapped cost object in a SpreadsheetGear workbook view so the user can pick the
 * input and the X and Y axis items of its CER, then writes those picks back into the user
 * configuration. The constructor first builds two hidden, protected reference sheets whose lookup
 * dictionaries feed the grid's list validations. It then fills, groups and outlines the visible
 * selection sheet. While the grid is live, RangeChanged rewrites the hidden validation sheet when
 * an input changes, so the axis lists follow it. OK_Click reads the grid back into the selection
 * objects; Cancel_Click only reports false to the main window.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using static TrueBOE.CommonUtilities;
using TrueBOE.Model;
using TrueBOE.Properties;
using SpreadsheetGear;
using SpreadsheetGear.Windows.Controls;

namespace TrueBOE.Views
{
    /// <summary>
    /// Interaction logic for DetailedSettingsView.xaml
    /// </summary>
    public partial class DetailedSettingsView : Window
    {
        private ReportEngine _reportEngine;
        private MainWindow _mainWindow;
        /// <summary>
        /// Positions of the named columns in the selection sheet. They stay -1 until
        /// FillGroupAndOutline finds the headers, and OK_Click relies on them afterwards.
        /// </summary>
        private int _mappingItemIdColIndex = -1;
        private int _costObjectIdColIndex = -1;
        private int _costObjectNameColIndex = -1;
        private int _inputNameColIndex = -1;
        private int _xAxisNameColIndex = -1;
        private int _yAxisNameColIndex = -1;

        /// <summary>
        /// Sources for the Input column's validation lists, built from the hidden CER info sheet.
        /// Keyed first by item group (only Inputs is read here), then by a key built from group and
        /// cost object id; null when there is no CER data.
        /// </summary>
        private Dictionary<string, Dictionary<string, string>> _cerInputDict = null;
        /// <summary>
        /// Same shape as _cerInputDict but built from the validation sheet; FillGroupAndOutline
        /// reads its XAxis and YAxis entries. Stays null if there is no CER data or no selection
        /// for the current mapping.
        /// </summary>
        private Dictionary<string, Dictionary<string, string>> _cerDict = null;
        /// <summary>
        /// Set only after the constructor has filled the grid, so RangeChanged ignores the cell
        /// writes made while filling.
        /// </summary>
        private bool _isDataFilled = false;
        /// <summary>
        /// True while RangeChanged writes cells itself, so the change events those writes raise are
        /// not handled again.
        /// </summary>
        private bool _updatingValues = false;

        /// <summary>
        /// The order of the calls below matters: both reference sheets must exist, and their
        /// dictionaries be set, before the fill attaches validations that read them.
        /// </summary>
        public DetailedSettingsView(ReportEngine reportEngine, MainWindow mainWindow)
        {
            InitializeComponent();
            _reportEngine = reportEngine;
            _mainWindow = mainWindow;
            // Removes the context menu and the edit commands of the workbook view; keystrokes are
            // blocked separately in WbViewDetailedSettings_PreviewKeyDown.
            wbViewDetailedSettings.ContextMenu = null;
            wbViewDetailedSettings.AllowEditCommands = false;

            _cerInputDict = null;
            _cerDict = null;

            AddCERInfoReferenceWorksheet(_reportEngine.ReportDataSource.CERDataSet);
            AddCERValidationWorksheet();
            FillCERSelectionForMappedCostObjects();
            // From here on RangeChanged reacts to cell edits.
            _isDataFilled = true;
        }

        /// <summary>
        /// Adds a hidden, content-protected sheet built from the unfiltered CER info table. Keeps
        /// the dictionary that Worksheet.AddCERInfoReference returns for the Input column
        /// validations.
        /// </summary>
        private void AddCERInfoReferenceWorksheet(DataSet cerDataSet)
        {
            // With no CER data nothing is added and _cerInputDict stays null.
            if (cerDataSet == null || cerDataSet.Tables.Count == 0)
            {
                return;
            }
            var cerInfoTable = cerDataSet.Tables[NameDefinition.CERInfoForCostObjectsTableName];
            wbViewDetailedSettings.GetLock();
            try
            {
                IWorksheet cerInfoRefWorksheet = wbViewDetailedSettings.ActiveWorkbook.Worksheets.Add();
                cerInfoRefWorksheet.Name = NameDefinition.WorksheetCERInfoRef;
                _cerInputDict = Worksheet.AddCERInfoReference(cerInfoRefWorksheet, cerInfoTable, NameDefinition.CostObjectID);
                cerInfoRefWorksheet.Visible = SheetVisibility.Hidden;
                cerInfoRefWorksheet.ProtectContents = true;
            }
            finally
            {
                wbViewDetailedSettings.ReleaseLock();
            }
        }

        /// <summary>
        /// Builds the second hidden sheet, used for the axis validation lists. Unlike the info
        /// sheet, its Inputs rows are cut down to the input each cost object has currently
        /// selected, while rows of every other group are kept.
        /// </summary>
        private void AddCERValidationWorksheet()
        {
            var cerDataSet = _reportEngine.ReportDataSource.CERDataSet;
            if (cerDataSet == null || cerDataSet.Tables.Count == 0)
            {
                return;
            }

            var cerInfoTable = _reportEngine.ReportDataSource.CERDataSet.Tables[NameDefinition.CERInfoForCostObjectsTableName];
            // Clone copies the columns only, so the wanted rows are imported one by one below.
            var cerDataTable = cerInfoTable.Clone();

            var cerSelectionList = GetCERSelectionForCostObjects(_reportEngine.ReportConfiguration.UserConfiguration);
            // Without selections for the current mapping the sheet is not created and _cerDict
            // stays null.
            if (cerSelectionList == null || cerSelectionList.Count == 0)
            {
                return;
            }

            foreach (DataRow row in cerInfoTable.Rows)
            {
                // Example: a cost object with inputs A and B whose selection names B contributes
                // only its B row here. All its non-input rows are imported unchanged.
                if (row[NameDefinition.ItemGroupShortName].ToString() == NameDefinition.Inputs)
                {
                    var coId = row[NameDefinition.CostObjectID].ToString();
                    var inputName = row[NameDefinition.ItemName].ToString();
                    var itemSelection = cerSelectionList.FirstOrDefault(x => x.CostObjectId == coId);
                    if (itemSelection == null)
                    {
                        // Every cost object that has input rows must have a selection; otherwise
                        // construction fails with this error.
                        throw new Exception(NameDefinition.ErrorCantFindCERSelection + ": " + coId);
                    }
                    if (inputName == itemSelection.InputName)
                    {
                        cerDataTable.ImportRow(row);
                    }
                }
                else
                {
                    cerDataTable.ImportRow(row);
                }
            }

            wbViewDetailedSettings.GetLock();
            try
            {
                IWorksheet cerDataRefWorksheet = wbViewDetailedSettings.ActiveWorkbook.Worksheets.Add();
                cerDataRefWorksheet.Name = NameDefinition.WorksheetCERValidationRef;
                // RangeChanged later reads and writes this sheet by fixed column positions: 0 cost
                // object id, 1 item name, 2 short name, 4 group short name, 5 full name.
                _cerDict = Worksheet.AddCERValidationReference(cerDataRefWorksheet, cerDataTable, NameDefinition.CostObjectID);
                cerDataRefWorksheet.Visible = SheetVisibility.Hidden;
                cerDataRefWorksheet.ProtectContents = true;
            }
            finally
            {
                wbViewDetailedSettings.ReleaseLock();
            }
        }

        /// <summary>
        /// Builds the table shown in the selection sheet. It has the columns of the mapping report
        /// plus five CER columns, with one parent row per mapping item followed by one child row
        /// per cost object selection under it.
        /// </summary>
        private void FillCERSelectionForMappedCostObjects()
        {
            // Only the schema of this table is cloned; its rows supply the mapping id, name, labor
            // and optional cost of each parent row.
            DataTable mappingReportTable = DataEngine.GetMappingReportTable(false, _reportEngine.ReportDataSource, _reportEngine.ReportConfiguration);
            DataTable cerSelectionTable = mappingReportTable.Clone();
            cerSelectionTable.Columns.Add(NameDefinition.CostObjectID, typeof(string));
            cerSelectionTable.Columns.Add(NameDefinition.CostObjectName, typeof(string));
            cerSelectionTable.Columns.Add(NameDefinition.InputName, typeof(string));
            cerSelectionTable.Columns.Add(NameDefinition.XAxisItemName, typeof(string));
            cerSelectionTable.Columns.Add(NameDefinition.YAxisItemName, typeof(string));

            // Column names of the labor and cost values as they appear in the mapping report:
            // labor with its hours unit, cost with the report's currency symbol.
            string laborItemWithUnit = NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours);
            string costItemWithUnit = NameDefinition.GetItemWithUnit(NameDefinition.Cost, _reportEngine.ReportConfiguration.CurrencySymbol);

            var cerSelectionList = GetCERSelectionForCostObjects(_reportEngine.ReportConfiguration.UserConfiguration);
            // A null list, meaning no selection entry for the current mapping, leaves the sheet
            // unfilled and ungrouped.
            if (cerSelectionList == null)
            {
                return;
            }

            foreach (DataRow mappingReportRow in mappingReportTable.Rows)
            {
                DataRow cerSelectionRow = cerSelectionTable.NewRow();

                cerSelectionRow[NameDefinition.MappingItemID] = mappingReportRow[NameDefinition.MappingItemID];
                cerSelectionRow[NameDefinition.MappingItemName] = mappingReportRow[NameDefinition.MappingItemName];
                cerSelectionRow[laborItemWithUnit] = mappingReportRow[laborItemWithUnit];
                // The cost column is copied only when the options show cost in the summary.
                if (_reportEngine.ReportConfiguration.UserConfiguration.Options.ShowCostInSummary)
                {
                    cerSelectionRow[costItemWithUnit] = mappingReportRow[costItemWithUnit];
                }

                cerSelectionTable.Rows.Add(cerSelectionRow);

                // Child rows of this mapping item, in the order they are stored in the selection
                // list.
                var cerSelectionWithMapping = cerSelectionList.Where(r => r.MappingItemId == mappingReportRow[NameDefinition.MappingItemID].ToString());
                if (cerSelectionWithMapping != null)
                {
                    // Child ids take the parent id plus a 1-based suffix: the selections of
                    // mapping item 3 become 3.1, 3.2 and so on. FillGroupAndOutline groups rows by
                    // that prefix.
                    var index = 1;
                    foreach (var cerSelection in cerSelectionWithMapping)
                    {
                        DataRow cerSelectionRow1 = cerSelectionTable.NewRow();

                        cerSelectionRow1[NameDefinition.MappingItemID] = cerSelection.MappingItemId + string.Format(".{0}", index);
                        // Child rows leave labor and cost empty and parent rows leave the CER
                        // columns empty; an empty cost object id is how later code tells the two
                        // apart.
                        cerSelectionRow1[NameDefinition.CostObjectID] = cerSelection.CostObjectId;
                        cerSelectionRow1[NameDefinition.CostObjectName] = cerSelection.CostObjectName;
                        cerSelectionRow1[NameDefinition.InputName] = cerSelection.InputName;
                        // Axes are shown as full names combining group and item; OK_Click splits
                        // them back with SplitItemFullName.
                        cerSelectionRow1[NameDefinition.XAxisItemName] =
                            CommonUtilities.GetItemFullName(cerSelection.XAxisItemGroupName, cerSelection.XAxisItemName);
                        cerSelectionRow1[NameDefinition.YAxisItemName] =
                            CommonUtilities.GetItemFullName(cerSelection.YAxisItemGroupName, cerSelection.YAxisItemName);

                        cerSelectionTable.Rows.Add(cerSelectionRow1);
                        index++;
                    }
                }
            }

            FillGroupAndOutline(cerSelectionTable);
        }

        /// <summary>
        /// Returns the selection list stored for the mapping currently chosen in the report
        /// configuration, or null if none is stored.
        /// </summary>
        private List<CERSelectionForCostObject> GetCERSelectionForCostObjects(UserConfiguration userConfiguration)
        {
            var wbsCERSelection = userConfiguration.WBSCERSelectionForCostObjects.FirstOrDefault(x => x.MappingName == _reportEngine.ReportConfiguration.SelectMappingName);
            if (wbsCERSelection == null)
            {
                return null;
            }
            return wbsCERSelection.CERSelectionForCostObjects;
        }

        /// <summary>
        /// Writes the table to the first worksheet under a header row and attaches list validations
        /// to the CER cells of child rows. It then groups each parent's children beneath it and
        /// blanks the child mapping ids. Any error is shown in a message box rather than thrown.
        /// </summary>
        private void FillGroupAndOutline(DataTable cerSelectionTable)
        {
            if (cerSelectionTable == null)
            {
                return;
            }

            wbViewDetailedSettings.GetLock();
            try
            {
                wbViewDetailedSettings.ActiveWorkbook.Worksheets[0].Select();

                var workSheet = wbViewDetailedSettings.ActiveWorksheet;
                workSheet.Name = NameDefinition.WorksheetCERSelection;

                var cells = workSheet.Cells;

                cells.ClearOutline();

                //Summary row above the grouped rows
                workSheet.Outline.SummaryRow = SummaryRow.Above;

                // Header row 0 carries the column names. The loop also records where each named
                // column landed, since the mapping report decides the column order.
                for (int col = 0; col < cerSelectionTable.Columns.Count; col++)
                {
                    cells[0, col].Value = cerSelectionTable.Columns[col].ColumnName;
                    cells[0, col].Font.Bold = true;

                    if (cerSelectionTable.Columns[col].ColumnName == NameDefinition.MappingItemID)
                    {
                        _mappingItemIdColIndex = col;
                    }
                    else if (cerSelectionTable.Columns[col].ColumnName == NameDefinition.CostObjectID)
                    {
                        _costObjectIdColIndex = col;
                    }
                    else if (cerSelectionTable.Columns[col].ColumnName == NameDefinition.CostObjectName)
                    {
                        _costObjectNameColIndex = col;
                    }
                    else if (cerSelectionTable.Columns[col].ColumnName == NameDefinition.InputName)
                    {
                        _inputNameColIndex = col;
                    }
                    else if (cerSelectionTable.Columns[col].ColumnName == NameDefinition.XAxisItemName)
                    {
                        _xAxisNameColIndex = col;
                    }
                    else if (cerSelectionTable.Columns[col].ColumnName == NameDefinition.YAxisItemName)
                    {
                        _yAxisNameColIndex = col;
                    }
                }
                // Applies Global.TextFormat to the first column's data rows before values are
                // written, so the mapping ids are formatted as text.
                Worksheet.SetRangeFormat(workSheet, 1, 0, cerSelectionTable.Rows.Count, 0, Global.TextFormat);

                // Data row n of the table goes to sheet row n + 1, below the header.
                for (int row = 0; row < cerSelectionTable.Rows.Count; row++)
                {
                    // Parent rows hold DBNull here, which gives an empty string, so only child
                    // rows get validations.
                    var costObjectId = cerSelectionTable.Rows[row][_costObjectIdColIndex].ToString();

                    for (int col = 0; col < cerSelectionTable.Columns.Count; col++)
                    {
                        var cell = cells[row + 1, col];
                        cell.Value = cerSelectionTable.Rows[row][col];

                        if (costObjectId.Length > 0)
                        {
                            if (col == _inputNameColIndex)
                            {
                                // Input choices come from the CER info sheet, built from the
                                // unfiltered table; no validation is added when the key is
                                // missing.
                                string key = CommonUtilities.GetNameKey(NameDefinition.Inputs, costObjectId);
                                if (_cerInputDict[NameDefinition.Inputs].ContainsKey(key))
                                {
                                    cell.Validation.Add(ValidationType.List, ValidationAlertStyle.Stop,
                                        ValidationOperator.Between, _cerInputDict[NameDefinition.Inputs][key], null);
                                }
                            }
                            else if (col == _xAxisNameColIndex)
                            {
                                // Axis choices come from the validation sheet, whose Inputs group
                                // holds only the selected input; RangeChanged keeps that row
                                // current.
                                string key = CommonUtilities.GetNameKey(NameDefinition.XAxis, costObjectId);
                                if (_cerDict[NameDefinition.XAxis].ContainsKey(key))
                                {
                                    cell.Validation.Add(ValidationType.List, ValidationAlertStyle.Stop,
                                        ValidationOperator.Between, _cerDict[NameDefinition.XAxis][key], null);
                                }
                            }
                            else if (col == _yAxisNameColIndex)
                            {
                                string key = CommonUtilities.GetNameKey(NameDefinition.YAxis, costObjectId);
                                if (_cerDict[NameDefinition.YAxis].ContainsKey(key))
                                {
                                    cell.Validation.Add(ValidationType.List, ValidationAlertStyle.Stop,
                                        ValidationOperator.Between, _cerDict[NameDefinition.YAxis][key], null);
                                }
                            }
                        }
                    }
                }
                Worksheet.FormatWorksheet(workSheet, false, true, false, true);

                // Groups rows by mapping id prefix: starting at each row, the following rows whose
                // id text starts with its id are collected. With 3, 3.1, 3.2, 4, the rows 3.1 and
                // 3.2 are grouped under 3, whose summary row sits above them.
                for (int row = 1; row < workSheet.UsedRange.RowCount; row++)
                {
                    string mappingId = cells[row, 0].Text;
                    int endRow = row;
                    for (int row1 = row + 1; row1 < workSheet.UsedRange.RowCount; row1++)
                    {
                        if (!cells[row1, 0].Text.StartsWith(mappingId))
                        {
                            break;
                        }
                        endRow = row1;
                    }
                    if (endRow > row)
                    {
                        // Groups whole rows, from the row after the parent to the last matching
                        // row.
                        cells[row + 1, 0, endRow, workSheet.UsedRange.ColumnCount - 1].EntireRow.Group();
                    }
                }

                // Runs after grouping, because grouping needs the child ids that this loop blanks.
                // Afterwards only parent rows show a mapping id, which OK_Click depends on.
                for (int row = 1; row < workSheet.UsedRange.RowCount; row++)
                {
                    if (cells[row, _costObjectIdColIndex].Value != null && cells[row, _costObjectIdColIndex].Value.ToString().Length > 0)
                    {
                        cells[row, _mappingItemIdColIndex].ClearContents();
                    }
                }
            }
            catch (Exception ex)
            {
                // An error stops the fill partway and is only reported to the user; the
                // constructor still completes.
                Global.TrueBOEMessageBox.Show(ex.Message);
            }
            finally
            {
                wbViewDetailedSettings.ReleaseLock();
            }
        }

        /// <summary>
        /// Copies each child row back into the matching selection object in the user configuration,
        /// then reports true and closes. Rows are read top to bottom, and each child is matched by
        /// its cost object id plus the mapping id of the last parent row above it.
        /// </summary>
        private void OK_Click(object sender, RoutedEventArgs e)
        {
            wbViewDetailedSettings.GetLock();
            try
            {
                var workSheet = wbViewDetailedSettings.ActiveWorksheet;
                var cerSelectionList = GetCERSelectionForCostObjects(_reportEngine.ReportConfiguration.UserConfiguration);
                // Returning here still releases the lock, but the window stays open and no result
                // is set.
                if (cerSelectionList == null)
                {
                    return;
                }
                // Mapping id of the latest parent row. It starts empty, so children before any
                // parent match only selections whose mapping id is empty.
                var preMappingItemId = "";
                for (int row = 1; row < workSheet.UsedRange.RowCount; row++)
                {
                    // Read for every row but used only on parent rows, whose mapping id survives
                    // the blanking done in FillGroupAndOutline.
                    var mappingItemId = workSheet.UsedRange.Cells[row, _mappingItemIdColIndex].Value;
                    var costObjectId = workSheet.UsedRange.Cells[row, _costObjectIdColIndex].Value;
                    // A non-empty cost object id marks a child row.
                    if (costObjectId != null && costObjectId.ToString() != String.Empty)
                    {
                        var csName = workSheet.UsedRange.Cells[row, _costObjectNameColIndex].Value.ToString();
                        var coId = workSheet.UsedRange.Cells[row, _costObjectIdColIndex].Value.ToString();
                        var inputName = workSheet.UsedRange.Cells[row, _inputNameColIndex].Value.ToString();
                        var xAxisItemFullName = workSheet.UsedRange.Cells[row, _xAxisNameColIndex].Value.ToString();
                        var yAxisItemFullName = workSheet.UsedRange.Cells[row, _yAxisNameColIndex].Value.ToString();

                        // Item1 is the group part of the full name and Item2 the item name.
                        var xAxisSplit = CommonUtilities.SplitItemFullName(xAxisItemFullName);
                        var yAxisSplit = CommonUtilities.SplitItemFullName(yAxisItemFullName);

                        var xItemGroup = xAxisSplit.Item1;
                        var xItemName = xAxisSplit.Item2;
                        var yItemGroup = yAxisSplit.Item1;
                        var yItemName = yAxisSplit.Item2;

                        var cerInfoTable = _reportEngine.ReportDataSource.CERDataSet.Tables[NameDefinition.CERInfoForCostObjectsTableName];
                        // The chosen axis item must match exactly one CER info row for this cost
                        // object. SingleOrDefault throws if it matches several, and no match
                        // throws below; either way the lock is released and the window stays open.
                        var xAxisRow = cerInfoTable.AsEnumerable().SingleOrDefault(r =>
                            r.Field<string>(NameDefinition.CostObjectID).ToString() == coId &&
                            r.Field<string>(NameDefinition.ItemFullName).ToString() == xAxisItemFullName);
                        if (xAxisRow == null)
                        {
                            throw new Exception(NameDefinition.ErrorCantFindCERItem + csName + ":" + xAxisItemFullName);
                        }
                        var yAxisRow = cerInfoTable.AsEnumerable().SingleOrDefault(r =>
                            r.Field<string>(NameDefinition.CostObjectID).ToString() == coId &&
                            r.Field<string>(NameDefinition.ItemFullName).ToString() == yAxisItemFullName);
                        if (yAxisRow == null)
                        {
                            throw new Exception(NameDefinition.ErrorCantFindCERItem + csName + ":" + yAxisItemFullName);
                        }
                        // Short names come from the CER info rows, since the grid shows full names
                        // only.
                        var xItemGroupShortName = xAxisRow[NameDefinition.ItemGroupShortName].ToString();
                        var xItemShortName = xAxisRow[NameDefinition.ItemShortName].ToString();
                        var yItemGroupShortName = yAxisRow[NameDefinition.ItemGroupShortName].ToString();
                        var yItemShortName = yAxisRow[NameDefinition.ItemShortName].ToString();

                        var selection = cerSelectionList.FirstOrDefault(x => x.MappingItemId == preMappingItemId && x.CostObjectId == coId);
                        if (selection != null)
                        {
                            // The shared selection object is updated in place, so if a later row
                            // throws, the rows before it are already written.
                            selection.InputName = inputName;
                            selection.XAxisItemName = xItemName;
                            selection.XAxisItemGroupName = xItemGroup;
                            selection.YAxisItemName = yItemName;
                            selection.YAxisItemGroupName = yItemGroup;
                            selection.XAxisItemShortName = xItemShortName;
                            selection.XAxisItemGroupShortName = xItemGroupShortName;
                            selection.YAxisItemShortName = yItemShortName;
                            selection.YAxisItemGroupShortName = yItemGroupShortName;
                        }
                        else
                        {
                            throw new Exception(NameDefinition.ErrorCantFindCERSelection);
                        }
                    }
                    else
                    {
                        // A parent row updates the mapping id only when the configuration has a
                        // mapping; otherwise the previous id is kept.
                        if (_reportEngine.ReportConfiguration.UserConfiguration.HasMapping())
                        {
                            preMappingItemId = mappingItemId.ToString();
                        }
                    }
                }
            }
            finally
            {
                wbViewDetailedSettings.ReleaseLock();
            }

            // Reached only when every row was written back without an exception.
            _mainWindow.DetailedSettingsViewResult = true;
            Close();
        }

        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            // Grid edits are discarded, since only OK_Click writes them to the selections.
            _mainWindow.DetailedSettingsViewResult = false;
            Close();
        }

        private void WbViewDetailedSettings_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            WorkbookView wbView = (WorkbookView)sender;
            wbView.GetLock();
            try
            {
                // Marks every key press handled in the tunnelling phase, so no keystroke reaches
                // the workbook view.
                e.Handled = true;
            }
            finally
            {
                wbView.ReleaseLock();
            }
        }

        private void Window_Closing(object sender, CancelEventArgs e)
        {
            // Persists application settings whichever button closed the window.
            Properties.Settings.Default.Save();
        }

        private void WbViewDetailedSettings_RangeChanged(object sender, RangeChangedEventArgs e)
        {
            RangeChanged(e.Range);
        }

        /// <summary>
        /// Reacts when the Input cell of a child row changes. It writes the new input into that
        /// cost object's Inputs row of the hidden validation sheet, so the axis lists offer it. If
        /// the X axis currently shows an input, it switches it to the new one. Columns are
        /// addressed by fixed letters: E cost object id, G input, H X axis.
        /// </summary>
        public void RangeChanged(IRange range)
        {
            wbViewDetailedSettings.GetLock();
            try
            {
                var workSheet = wbViewDetailedSettings.ActiveWorksheet;
                // Skips changes made while the grid is being filled, changes made by this method
                // itself, and changes on other sheets.
                if (_isDataFilled && !_updatingValues && workSheet.Name == NameDefinition.WorksheetCERSelection)
                {
                    var colName = Worksheet.GetColumnNameFromAddress(range.Address);
                    // Only column G is handled, and only if its header really is the input column.
                    if (colName != "G")
                    {
                        return;
                    }
                    var inputName = range.Text;
                    var headerAddress = "$" + colName + "$1";
                    var headerValue = workSheet.Cells[headerAddress].Value;
                    if (headerValue != null && headerValue.ToString() == NameDefinition.InputName)
                    {
                        var rowName = Worksheet.GetRowNameFromAddress(range.Address);
                        // The row's cost object id is read from column E; parent rows have none
                        // and are ignored.
                        var csId = workSheet.Cells["$E$" + rowName].Value;
                        var inputValue = range.Value;
                        if (csId != null && inputValue != null)
                        {
                            var costObjectId = csId.ToString();
                            var currentInputName = inputValue.ToString();
                            // Looks up the new input among the CER info rows of this cost object;
                            // an unknown name changes nothing.
                            var cerRow = _reportEngine.ReportDataSource.CERDataSet.Tables[NameDefinition.CERInfoForCostObjectsTableName].AsEnumerable().
                                FirstOrDefault(r => r[NameDefinition.CostObjectID].ToString() == costObjectId &&
                                                    r[NameDefinition.ItemGroupShortName].ToString() == NameDefinition.Inputs &&
                                                    r[NameDefinition.ItemName].ToString() == currentInputName);
                            if (cerRow != null)
                            {
                                // The validation sheet is unprotected only for this write and
                                // protected again after the scan.
                                IWorksheet cerDataRefWorksheet = wbViewDetailedSettings.ActiveWorkbook.Worksheets[NameDefinition.WorksheetCERValidationRef];
                                cerDataRefWorksheet.ProtectContents = false;
                                // Scans the validation sheet for this cost object's Inputs row. An
                                // empty id cell, or an empty group cell in a matching row, ends
                                // the scan; the first Inputs row found is rewritten and the scan
                                // stops.
                                for (int row = 0; row < cerDataRefWorksheet.UsedRange.RowCount; row++)
                                {
                                    var csIdValue = cerDataRefWorksheet.UsedRange.Cells[row, 0].Value;
                                    if (csIdValue != null)
                                    {
                                        if (csIdValue.ToString() == costObjectId)
                                        {
                                            // Column 4 holds the group short name; columns 1, 2
                                            // and 5 take the new item name, short name and full
                                            // name.
                                            var itemGroupShortNameValue = cerDataRefWorksheet.UsedRange.Cells[row, 4].Value;
                                            if (itemGroupShortNameValue != null)
                                            {
                                                if (itemGroupShortNameValue.ToString() == NameDefinition.Inputs)
                                                {
                                                    _updatingValues = true;
                                                    cerDataRefWorksheet.UsedRange.Cells[row, 1].Value = cerRow[NameDefinition.ItemName].ToString();
                                                    cerDataRefWorksheet.UsedRange.Cells[row, 2].Value = cerRow[NameDefinition.ItemShortName].ToString();
                                                    cerDataRefWorksheet.UsedRange.Cells[row, 5].Value = cerRow[NameDefinition.ItemFullName].ToString();
                                                    // If the X axis full name in column H starts with
                                                    // the Inputs group, it pointed at the old input and
                                                    // is reset to the new input's full name.
                                                    var xAxisItemFullNameValue = workSheet.Cells["$H$" + rowName].Value;
                                                    if (xAxisItemFullNameValue != null && xAxisItemFullNameValue.ToString().StartsWith(NameDefinition.Inputs))
                                                    {
                                                        workSheet.Cells["$H$" + rowName].Value =
                                                            CommonUtilities.GetItemFullName(NameDefinition.Inputs, inputName);
                                                    }
                                                    _updatingValues = false;
                                                    break;
                                                }
                                            }
                                            else
                                            {
                                                break;
                                            }
                                        }
                                    }
                                    else
                                    {
                                        break;
                                    }
                                }
                                cerDataRefWorksheet.ProtectContents = true;
                            }
                        }
                    }
                }
            }
            finally
            {
                wbViewDetailedSettings.ReleaseLock();
            }
        }
    }
}

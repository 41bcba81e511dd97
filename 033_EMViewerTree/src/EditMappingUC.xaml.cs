/*
 * Hosts a SpreadsheetGear workbook view where a mapping table and a mapping attribute table from
 * the MainWindowViewModel are edited as two worksheets, then checked and pushed back to the view
 * model. Update fills both sheets from the view model, builds per-sheet column dictionaries
 * (header to index, type and width) and records column widths; Clear empties the active sheet and
 * the dictionaries so the next Update rebuilds them. Toolbar buttons and key, edit and selection
 * events act on the view under its lock and limit which cells may change. After changes they call
 * SyncChanges, which clears old warning marks and validates both sheets. A pass converts the
 * workbook to a DataSet for the view model; a failure marks the failing rows, columns or cells red
 * with an input message. Validation results live in one shared ValidationResults object that the
 * validators fill and UpdateWarning reads.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using EMViewerViewModel.ViewModel;
using SpreadsheetGear;
using SpreadsheetGear.Commands;
using SpreadsheetGear.Data;
using SpreadsheetGear.Windows.Controls;

namespace EMViewerTree
{
	public partial class EditMappingUC : UserControl
	{
		/// <summary>
		/// Per-worksheet column dictionaries, keyed by worksheet name and then by header text; each
		/// Column holds its position in the view model's column list, its data type and a width.
		/// Empty means not built yet: CreateColumnDicts builds only when this is empty, so Refresh
		/// and Clear empty it first.
		/// </summary>
		private Dictionary<string, Dictionary<string, Column>> _colDicts = new Dictionary<string, Dictionary<string, Column>>();
		private MainWindowViewModel _mvm;
		/// <summary>
		/// Number of data rows in the attribute table as filled; with headers at row 0, data
		/// occupies rows 1 to this count, which IsRowWithinRange relies on.
		/// </summary>
		private int _mappingAttributesTableRows;
		/// <summary>
		/// Shared between the validators and UpdateWarning: validators record failing row, column
		/// and cell indexes plus one message, and UpdateWarning paints or unpaints those same
		/// indexes.
		/// </summary>
		private ValidationResults _validationResults = new ValidationResults();

		// the worksheet tab name
		private string MappingTableName = "Mapping";

		// mapping table column names
		private string M_COL_WBS = "WBS";
		private string M_COL_CostObject = "Cost Object";
		private string M_COL_Activity = "Activity";
		private string M_COL_Resource = "Resource";

		// the actual worksheet name
		private string WBSTableName = "";

		// mapping attribute table column names
		private string MA_COL_TaskId = "Task Id";
		private string MA_COL_TaskOrRes = "Task/Resource";
		private string MA_COL_Type = "Type";
		private string MA_Value_Task = "Task";
		private string MA_Value_Resource = "Resource";
		private string MA_Value_Labor = "Labor";
		private string MA_Value_Material = "Material";
		private string MA_Value_OtherCost = "Other Cost";

		/// <summary>
		/// Set false by Refresh just before data goes to the view model, so the next Update call
		/// does not refill the sheets from the model; Update sets it back to true whether or not it
		/// skipped.
		/// </summary>
		private bool _shouldUpdateWorksheet = true;

		public EditMappingUC()
		{
			InitializeComponent();
			// Turns off the view's context menu and workbook explorer, leaving the toolbar buttons
			// and key handlers as the editing commands.
			WBEditMapping.ContextMenu = null;
			WBEditMapping.AllowWorkbookExplorer = false;
		}

		/// <summary>
		/// Must run before Update or any handler, since nearly every path dereferences _mvm.
		/// </summary>
		public void Initialize(MainWindowViewModel mvm)
		{
			_mvm = mvm;
		}

		public void Update()
		{
			if (_shouldUpdateWorksheet)
			{
				// The order matters: FillWorkbookView creates the attribute sheet and sets
				// WBSTableName, CreateColumnDicts keys its dictionaries by the resulting sheet
				// names, StoreDefaultColumnWidth writes into those dictionaries, and
				// EnableDisableControls compares the active sheet with WBSTableName.
				FillWorkbookView(WBEditMapping);
				CreateColumnDicts(WBEditMapping);
				StoreDefaultColumnWidth(WBEditMapping);
				EnableDisableControls(WBEditMapping);
			}
			
			// Reset here so that only one Update following a Refresh is skipped.
			_shouldUpdateWorksheet = true;
		}

		public void Clear()
		{
			// ClearInternals also sets the update flag, so the next Update rebuilds both sheets
			// from the view model.
			ClearInternals(WBEditMapping);
		}

		#region Event Handlers
		private void AddBtn_Click(object sender, RoutedEventArgs e)
		{
			AddBtnClicked(WBEditMapping);
		}

		private void DeleteBtn_Click(object sender, RoutedEventArgs e)
		{
			DeleteBtnClicked(WBEditMapping);
		}

		private void CutBtn_Click(object sender, RoutedEventArgs e)
		{
			CutBtnClicked(WBEditMapping);
		}

		private void CopyBtn_Click(object sender, RoutedEventArgs e)
		{
			CopyBtnClicked(WBEditMapping);
		}

		private void PasteBtn_Click(object sender, RoutedEventArgs e)
		{
			PasteBtnClicked(WBEditMapping);
		}

		private void AutofitColBtn_Click(object sender, RoutedEventArgs e)
		{
			AutofitColBtnClicked(WBEditMapping);
		}

		private void ResetColBtn_Click(object sender, RoutedEventArgs e)
		{
			ResetColBtnClicked(WBEditMapping);
		}

		private void RemoveAllFiltersBtn_Click(object sender, RoutedEventArgs e)
		{
			RemoveAllFiltersBtnClicked(WBEditMapping);
		}

		private void UndoBtn_Click(object sender, RoutedEventArgs e)
		{
			UndoBtnClicked(WBEditMapping);
		}

		private void RedoBtn_Click(object sender, RoutedEventArgs e)
		{
			RedoBtnClicked(WBEditMapping);
		}

		private void WBEditMapping_PreviewKeyDown(object sender, KeyEventArgs e)
		{
			// Swallowing the key stops typing, Delete and key shortcuts on any cell IsEditableCell
			// rejects, such as the mapping header row.
			if (!IsEditableCell(WBEditMapping))
			{
				e.Handled = true;
			}
		}

		private void WBEditMapping_KeyUp(object sender, KeyEventArgs e)
		{
			KeyUpped(WBEditMapping, e.Key);
		}

		private void WBEditMapping_CellEndEdit(object sender, CellEndEditEventArgs e)
		{
			// The returned text replaces what the user typed; an empty string leaves the cell
			// blank.
			e.Entry = CellEditEnded(WBEditMapping, e.Entry);
		}

		private void WBEditMapping_RangeSelectionChanged(object sender, RangeSelectionChangedEventArgs e)
		{
			RangeSelectionChanged(WBEditMapping);
		}

		private void WBEditMapping_RangeChanged(object sender, RangeChangedEventArgs e)
		{
			RangeChanged(e.Range);
		}

		private void WBEditMapping_ActiveTabChanged(object sender, ActiveTabChangedEventArgs e)
		{
			EnableDisableControls(WBEditMapping);
			// Warnings are first cleared using the previous result indexes, then the sheets are
			// revalidated and marks are reapplied only on failure.
			UpdateWarning(WBEditMapping, false);
			if (!ValidateWorksheets(WBEditMapping))
			{
				UpdateWarning(WBEditMapping, true);
			}
		}
		#endregion

		#region WorkbookView event utility methods
		/// <summary>
		/// Inserts entire rows through the active command manager, which keeps the insert on the
		/// undo and redo stacks used by the Undo and Redo buttons. A selection of whole rows is
		/// inserted as is; otherwise one row is inserted at the active cell's row.
		/// </summary>
		private void AddBtnClicked(WorkbookView wbv)
		{
			wbv.GetLock();
			try
			{
				IRange rngSel = wbv.RangeSelection;

				if (!wbv.RangeSelection.IsEntireRows)
				{
					int row = wbv.ActiveCell.Row;

					// Row 0 is the header, so an insert there moves to row 1:
					// GetCellRowReference(1) gives "2:2", putting the blank row directly under the
					// header.
					if(wbv.ActiveCell.Row == 0)
					{
						row = 1;
					}

					string refRow = GetCellRowReference(row);
					rngSel = wbv.ActiveWorksheet.Cells[refRow];
				}

				SpreadsheetGear.Commands.CommandManager cmdMgr = wbv.ActiveCommandManager;
				Command cmd = cmdMgr.CreateCommandInsert(rngSel);
				cmdMgr.Execute(cmd);

				EnableDisableControls(wbv);
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		/// <summary>
		/// Deletes whole rows through the command manager, undoable like inserts. Nothing happens
		/// when the active cell is on the header row, and a partial selection deletes only the
		/// active cell's row. SyncChanges then revalidates and, if valid, pushes the tables into
		/// the view model.
		/// </summary>
		private void DeleteBtnClicked(WorkbookView wbv)
		{
			wbv.GetLock();
			try
			{
				if (wbv.ActiveCell.Row == 0) return;

				IRange rngSel = wbv.RangeSelection;

				if (!wbv.RangeSelection.IsEntireRows)
				{
					string refRow = GetCellRowReference(wbv.ActiveCell.Row);
					rngSel = wbv.ActiveWorksheet.Cells[refRow];
				}

				SpreadsheetGear.Commands.CommandManager cmdMgr = wbv.ActiveCommandManager;
				Command cmd = cmdMgr.CreateCommandDelete(rngSel);
				cmdMgr.Execute(cmd);

				EnableDisableControls(wbv);
				SyncChanges(wbv);
			}
			finally
			{ 
				wbv.ReleaseLock();
			}
		}

		private void CutBtnClicked(WorkbookView wbv)
		{
			wbv.GetLock();
			try
			{
				// Cut is blocked only when the active cell is on the header row of the mapping
				// sheet; header cells of the attribute sheet can be cut.
				if (wbv.ActiveCell.Row == 0 && wbv.ActiveWorksheet.Name == MappingTableName) return;

				wbv.Cut();
				SyncChanges(wbv);
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		private void CopyBtnClicked(WorkbookView wbv)
		{
			wbv.GetLock();
			try
			{
				// Copy and paste are refused whenever the active cell is on row 0, on either
				// sheet.
				if (wbv.ActiveCell.Row == 0) return;

				wbv.Copy();
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		private void PasteBtnClicked(WorkbookView wbv)
		{
			wbv.GetLock();
			try
			{
				if (wbv.ActiveCell.Row == 0) return;

				wbv.Paste();

				// Pasted cells are checked before syncing: ValidateRange blanks values outside the
				// editable columns or rows and values their column cannot hold.
				ValidateRange(wbv);
				SyncChanges(wbv);
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		private void AutofitColBtnClicked(WorkbookView wbv)
		{
			wbv.GetLock();
			try
			{
				wbv.ActiveWorksheet.UsedRange.Columns.AutoFit();
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		private void ResetColBtnClicked(WorkbookView wbv)
		{
			wbv.GetLock();
			try
			{
				// Restores each known column to the width stored in its Column entry; these widths
				// start as the widths read just after filling and are overwritten by RangeChanged.
				// A sheet with no dictionary is left alone.
				Dictionary<string, Column> colDict = GetColDict(wbv.ActiveWorksheet.Name);

				if (colDict == null) return;

				foreach (var x in colDict)
				{
					wbv.ActiveWorksheet.UsedRange[0, x.Value.Index].ColumnWidth = x.Value.Width;
				}
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		private void RemoveAllFiltersBtnClicked(WorkbookView wbv)
		{
			wbv.GetLock();
			try
			{
				wbv.ActiveWorksheet.AutoFilter.ShowAllData();
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		private void UndoBtnClicked(WorkbookView wbv)
		{
			wbv.GetLock();
			try
			{
				// After an undo, the buttons are refreshed and the sheets revalidated as after any
				// other edit; an empty undo stack does nothing.
				if (wbv.ActiveCommandManager.CanUndo)
				{
					wbv.ActiveCommandManager.Undo();
					EnableDisableControls(wbv);
					SyncChanges(wbv);
				}
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		private void RedoBtnClicked(WorkbookView wbv)
		{
			wbv.GetLock();
			try
			{
				if (wbv.ActiveCommandManager.CanRedo)
				{
					wbv.ActiveCommandManager.Redo();
					EnableDisableControls(wbv);
					SyncChanges(wbv);
				}
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		/// <summary>
		/// Only entries on the mapping sheet are filtered. In a column typed double, an entry is
		/// kept when it is empty or parses to a number above zero: "2.5" stays, while "0", "-3" and
		/// "abc" come back as an empty string. In the WBS column the entry is swapped for the view
		/// model's full WBS name. Any other entry is returned unchanged.
		/// </summary>
		private string CellEditEnded(WorkbookView wbv, string entry)
		{
			wbv.GetLock();
			try
			{
				if(wbv.ActiveWorksheet.Name == MappingTableName)
				{
					string colName = GetColumnName(wbv.ActiveWorksheet, wbv.ActiveCell);

					if (IsNumericType(wbv.ActiveWorksheet.Name, colName))
					{
						if (IsPositiveNumericValue(entry))
						{
							return entry;
						}
						else
						{
							return string.Empty;
						}
					}
					else if(IsExpectedColumn(wbv.ActiveWorksheet, wbv.ActiveCell, M_COL_WBS))
					{
						return _mvm.GetWBSItemFullName(entry);
					}
				}

				return entry;
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		/// <summary>
		/// Runs after every key release. Delete pushes the workbook to the view model through
		/// Refresh without a validation pass; Ctrl+V runs the same range check the Paste button
		/// uses, but without SyncChanges.
		/// </summary>
		private void KeyUpped(WorkbookView wbv, Key key)
		{
			wbv.GetLock();
			try
			{
				EnableDisableControls(wbv);

				if (key == Key.Delete)
				{
					Refresh(wbv);
				}
				else if (IsCtrlXPressed(key, Key.V))
				{
					CtrlVPressed(WBEditMapping);
				}
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		/// <summary>
		/// Every selection change revalidates both sheets and, when valid, pushes them to the view
		/// model, so typed edits reach the model once the selection moves.
		/// </summary>
		private void RangeSelectionChanged(WorkbookView wbv)
		{
			wbv.GetLock();
			try
			{
				SyncChanges(wbv);
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}
		#endregion

		#region WorkbookView non-event utility methods
		/// <summary>
		/// Clearing runs first while _validationResults still holds the indexes of the previous
		/// failure, so those marks are removed before the validators overwrite the results. A
		/// passing check refreshes the view model; a failing one paints the new indexes.
		/// </summary>
		private void SyncChanges(WorkbookView wbv)
		{
			UpdateWarning(wbv, false);
			if (ValidateWorksheets(wbv))
			{
				Refresh(wbv);
			}
			else
			{
				UpdateWarning(wbv, true);
			}
		}

		/// <summary>
		/// Returns with no change when the DataSet is null. The column dictionaries are then
		/// rebuilt, since CreateColumnDicts does nothing while any dictionary exists.
		/// </summary>
		private void Refresh(WorkbookView wbv)
		{
			DataSet ds = WorkbookToDataSet(wbv.ActiveWorkbook);
			if (ds == null) return;

			_shouldUpdateWorksheet = false;
			_mvm.FromMappingDataSet(ds);

			_colDicts.Clear();
			CreateColumnDicts(wbv);
		}

		/// <summary>
		/// Paints or clears marks for the indexes currently in _validationResults, then reports
		/// success or failure to the shared command control and refreshes the menus. On the mapping
		/// sheet each listed row is marked across all dictionary columns: RowIndexes [3, 7] with
		/// four columns touches eight cells. The input-only validation carries no rule and only
		/// shows ErrorMessage when a cell is selected.
		/// </summary>
		private void UpdateWarning(WorkbookView wbv, bool showWarning)
		{
			foreach (IWorksheet worksheet in wbv.ActiveWorkbook.Worksheets)
			{
				if (worksheet.Name == MappingTableName)
				{
					Dictionary<string, Column> colDict = GetColDict(worksheet.Name);
					// Returning here skips the attribute sheet and the command state update as
					// well.
					if (colDict == null) return;

					foreach (var y in _validationResults.RowIndexes)
					{
						for (int x = 0; x < colDict.Count; x++)
						{
							IRange cell = worksheet.Cells[y, x];
							IValidation validation = cell.Validation;
							validation.Delete();

							if (showWarning)
							{
								cell.Font.Color = Colors.Red;
								validation.Add(ValidationType.InputOnly, ValidationAlertStyle.Information, ValidationOperator.Between, null, null);
								validation.InputMessage = _validationResults.ErrorMessage;
							}
							else
							{
								cell.Font.Color = Colors.Black;
							}
						}
					}
				}
				else if (worksheet.Name == WBSTableName)
				{
					// Found by header text; -1 when the sheet has no Type column, in which case no
					// cell index matches it.
					int indexOfTypeColumn = GetWorksheetColumnIndex(worksheet, MA_COL_Type);

					foreach (var x in _validationResults.ColIndexes)
					{
						IRange headerCell = worksheet.Cells[0, x];
						IValidation validation = headerCell.Validation;
						validation.Delete();
						if (showWarning)
						{
							// Flagged header cells get a thick red border, and clearing restores a
							// thin black one.
							headerCell.Borders.Color = Colors.Red;
							headerCell.Borders.Weight = BorderWeight.Thick;
							validation.Add(ValidationType.InputOnly, ValidationAlertStyle.Information, ValidationOperator.Between, null, null);
							validation.InputMessage = _validationResults.ErrorMessage;

						}
						else
						{
							headerCell.Borders.Color = Colors.Black;
							headerCell.Borders.Weight = BorderWeight.Thin;
						}
					}
					
					foreach (var x in _validationResults.CellIndexes)
					{
						IRange cell = worksheet.Cells[x.Item1, x.Item2];
						IValidation validation = cell.Validation;
						// Cells in the Type column keep their validation because it holds the
						// Labor, Material, Other Cost dropdown added by ValidateResourceType; only
						// its input message is changed.
						if (x.Item2 != indexOfTypeColumn)
						{
							validation.Delete();
						}

						if (showWarning)
						{
							cell.Font.Color = Colors.Red;
							if (x.Item2 != indexOfTypeColumn)
							{
								validation.Add(ValidationType.InputOnly, ValidationAlertStyle.Information, ValidationOperator.Between, null, null);
							}
							validation.InputMessage = _validationResults.ErrorMessage;
						}
						else
						{
							cell.Font.Color = Colors.Black;
						}
					}
				}
			}
			
			if (showWarning)
			{
				_mvm.CommonCommandControl.UpdateCommandState(CommandControl.Commands.MappingValidationFailed);
			}
			else
			{
				_mvm.CommonCommandControl.UpdateCommandState(CommandControl.Commands.MappingValidationSucceed);
			}

			_mvm.UpdateMenus();
		}

		/// <summary>
		/// Works only when the selection is the single active cell. Reads columns 0 to 3 of that
		/// row as WBS, cost object, activity and resource, and passes levels only up to the clicked
		/// column: column 0 sends WBS and resource, column 1 adds the cost object, and any later
		/// column sends all four.
		/// </summary>
		private void LocateMeInTree(WorkbookView wbv)
		{
			if (wbv.RangeSelection.Address != wbv.ActiveCell.Address) return;

			IRange selectedCell = wbv.ActiveCell;
			if (selectedCell == null) return;

			string wbs = wbv.ActiveWorksheet.Cells[selectedCell.Row, 0].Text;
			string costObject = wbv.ActiveWorksheet.Cells[selectedCell.Row, 1].Text;
			string activity = wbv.ActiveWorksheet.Cells[selectedCell.Row, 2].Text;
			string resource = wbv.ActiveWorksheet.Cells[selectedCell.Row, 3].Text;

			if (selectedCell.Column == 0)
			{
				_mvm.LocateMeInTree(wbs, string.Empty, string.Empty, resource);
			}
			else if (selectedCell.Column == 1)
			{
				_mvm.LocateMeInTree(wbs, costObject, string.Empty, resource);
			}
			else
			{
				_mvm.LocateMeInTree(wbs, costObject, activity, resource);
			}
		}

		/// <summary>
		/// Reacts only to single-cell changes in a data row and a dictionary column. That column's
		/// header selects the Column entry whose Width is overwritten with the cell's current
		/// column width, which ResetColBtnClicked later applies. On the attribute sheet the
		/// AutoFilter is reapplied so it covers the current used range.
		/// </summary>
		private void RangeChanged(IRange range)
		{
			if (range.RowCount > 1 || range.ColumnCount > 1)	return;

			if (IsTopRow(range) || !IsColumnWithinRange(range)) return;

			object value = range.Worksheet.Cells[0, range.Column].Value;
			if (value == null) return;
			string colName = value.ToString();


			Dictionary<string, Column> colDict = GetColDict(range.Worksheet.Name);
			if(colDict != null && colDict.ContainsKey(colName))
			{
				// The header text is looked up in the dictionary; a header not present there is
				// skipped.
				colDict[colName].Width = range.ColumnWidth;
			}

			if(range.Worksheet.Name == WBSTableName)
			{
				range.Worksheet.UsedRange.AutoFilter();
			}
		}

		/// <summary>
		/// Converts the sheets into DataTables with no flags. Only when there are exactly two
		/// tables, columns of the second whose names contain "Column" followed by digits are
		/// dropped; the match ignores case and is not anchored, so "Column12", "column3" and
		/// "MyColumn1" are all removed. A null result is passed through.
		/// </summary>
		private DataSet WorkbookToDataSet(IWorkbook workbook)
		{
			DataSet dataset = workbook.GetDataSet(GetDataFlags.None);
			if (dataset != null && dataset.Tables.Count == 2)
			{
				System.Data.DataTable dataTable = dataset.Tables[1];
				Regex regex = new Regex("Column[\\d]+", RegexOptions.IgnoreCase);

				List<string> deleteCol = new List<string>();
				foreach (DataColumn col in dataTable.Columns)
				{
					Match match = regex.Match(col.ColumnName);
					if(match.Success)
					{
						deleteCol.Add(col.ColumnName);
					}
				}
				foreach (var col in deleteCol)
				{
					dataTable.Columns.Remove(col);
				}
			}

			return dataset;
		}

		/// <summary>
		/// Builds one dictionary per sheet from the view model's ordered column list for that sheet
		/// name; a sheet for which the view model returns no columns gets no entry, so GetColDict
		/// returns null for it.
		/// </summary>
		private void CreateColumnDicts(WorkbookView wbv)
		{
			if (wbv == null || _colDicts.Count > 0) return;

			wbv.GetLock();
			try
			{
				foreach (IWorksheet worksheet in wbv.ActiveWorkbook.Worksheets)
				{
					AddColDict(worksheet.Name, _mvm.GetMappingColumnAndTypes(worksheet.Name));
				}
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		/// <summary>
		/// Rebuilds the workbook from the view model: every sheet except the active one is deleted,
		/// the active sheet receives the mapping table, and a newly added sheet receives the
		/// attribute table. The first sheet is set as the active one at the end.
		/// </summary>
		private void FillWorkbookView(WorkbookView wbv)
		{
			if (wbv == null) return;

			wbv.GetLock();
			try
			{
				WorksheetMethods.DeleteNonActiveWorksheets(wbv.ActiveWorkbook);

				// fill mapping table
				DataTable mappingTable = _mvm.ToMappingTable();
				WorksheetMethods.FillWorksheet(wbv.ActiveWorksheet, mappingTable);

				// fill mapping attribute table
				IWorksheet wbsTableWorksheet = wbv.ActiveWorkbook.Worksheets.Add();
				DataTable mappingAttributeTable = _mvm.ToMappingAttributeTable();
				WorksheetMethods.FillWorksheet(wbsTableWorksheet, mappingAttributeTable);

				// The name the workbook gave the new sheet is kept here, and every later check
				// uses it to recognise the attribute sheet.
				WBSTableName = wbsTableWorksheet.Name;
				_mappingAttributesTableRows = mappingAttributeTable.Rows.Count;

				wbv.ActiveWorksheet = wbv.ActiveWorkbook.Worksheets[0];
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		/// <summary>
		/// Copies each dictionary column's width, as laid out after filling, into its Column entry,
		/// replacing the placeholder 10 from AddColDict; these are the widths Reset Columns
		/// restores.
		/// </summary>
		private void StoreDefaultColumnWidth(WorkbookView wbv)
		{
			wbv.GetLock();
			try
			{
				foreach (IWorksheet worksheet in wbv.ActiveWorkbook.Worksheets)
				{
					Dictionary<string, Column> colDict = GetColDict(worksheet.Name);
					if (colDict != null)
					{
						foreach (var x in colDict)
						{
							Column col = x.Value;
							col.Width = worksheet.UsedRange.Columns[0, col.Index].ColumnWidth;
						}
					}
				}
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		/// <summary>
		/// Only the active sheet's cells are cleared; the attribute sheet stays until
		/// FillWorkbookView deletes it on the next Update.
		/// </summary>
		private void ClearInternals(WorkbookView wbv)
		{
			_colDicts.Clear();
			_shouldUpdateWorksheet = true;

			wbv.GetLock();
			try
			{
				wbv.ActiveWorksheet.Cells.Clear();
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		private DataTable GetDataTable(DataSet ds, string tableName)
		{
			if (ds == null || string.IsNullOrEmpty(tableName)) return null;

			for (int i = 0; i < ds.Tables.Count; ++i)
			{
				DataTable dt = ds.Tables[i];
				if (dt.TableName == tableName) return dt;
			}

			return null;
		}

		private void CtrlVPressed(WorkbookView wbv)
		{
			wbv.GetLock();
			try
			{
				ValidateRange(wbv);
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		/// <summary>
		/// Add, Delete and Remove All Filters are off on the attribute sheet and on for any other
		/// sheet, so attribute rows cannot be inserted or deleted from the toolbar.
		/// </summary>
		private void EnableDisableControls(WorkbookView wbv)
		{
			wbv.GetLock();
			try
			{
				if (wbv.ActiveWorksheet.Name == WBSTableName)
				{
					AddBtn.IsEnabled = false;
					DeleteBtn.IsEnabled = false;
					RemoveAllFiltersBtn.IsEnabled = false;
				}
				else
				{
					AddBtn.IsEnabled = true;
					DeleteBtn.IsEnabled = true;
					RemoveAllFiltersBtn.IsEnabled = true;
				}
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		/// <summary>
		/// Applied to the current selection after a paste; sheets other than the two known ones are
		/// left as they are.
		/// </summary>
		private void ValidateRange(WorkbookView wbv)
		{
			if (wbv.ActiveWorksheet.Name == MappingTableName)
			{
				ValidateMappingWorksheetRange(wbv, wbv.ActiveWorksheet);
			}
			else if (wbv.ActiveWorksheet.Name == WBSTableName)
			{
				ValidateMappingAttributesWorksheetRange(wbv, wbv.ActiveWorksheet);
			}
		}

		/// <summary>
		/// Blanks bad values rather than rejecting the paste. Header cells are skipped, and cells
		/// right of the dictionary columns are set to null. WBS cells whose text is not a valid
		/// full WBS name are cleared, as are cells in double columns whose text does not parse.
		/// Unlike CellEditEnded, zero and negative numbers pass here.
		/// </summary>
		private void ValidateMappingWorksheetRange(WorkbookView wbv, IWorksheet worksheet)
		{
			foreach (IRange range in wbv.RangeSelection)
			{
				if (IsTopRow(range)) continue;

				if (!IsColumnWithinRange(range))
				{
					range.Value = null;
				}

				if (IsExpectedColumn(worksheet, range, M_COL_WBS))
				{
					if (!_mvm.IsValidWBSFullName(range.Text))
					{
						range.Value = null;
					}
				}
				else
				{
					string colName = GetColumnName(worksheet, range);
					if (IsNumericType(worksheet.Name, colName))
					{
						if (range.Value != null)
						{
							double num = 0;
							if(!double.TryParse(range.Text, out num))
							{
								range.Value = null;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Cells pasted below the last data row are cleared; any column within the data rows is
		/// accepted.
		/// </summary>
		private void ValidateMappingAttributesWorksheetRange(WorkbookView wbv, IWorksheet worksheet)
		{
			foreach (IRange range in wbv.RangeSelection)
			{
				if (!IsRowWithinRange(range))
				{
					range.Value = null;
				}
			}
		}

		/// <summary>
		/// Decides per sheet. On the mapping sheet only data rows in dictionary columns are
		/// editable: with four columns, cell (5, 3) is editable and (5, 4) is not. On the attribute
		/// sheet, a column whose header the view model reports as reserved is locked, except for
		/// ProvidedCost data cells. Other columns are editable from row 0 down to row
		/// _mappingAttributesTableRows. Any other sheet is read-only.
		/// </summary>
		private bool IsEditableCell(WorkbookView wbv)
		{
			wbv.GetLock();
			try
			{
				IRange cell = wbv.ActiveCell;

				//block top row editing of mapping table
				if (wbv.ActiveWorksheet.Name == MappingTableName)
				{
					if (IsTopRow(cell)) return false;
					if (IsColumnWithinRange(cell)) return true;

					return false;
				}
				else if (wbv.ActiveWorksheet.Name == WBSTableName)
				{
					// block editing of other non related columns
					string header = cell.Worksheet.Cells[0, cell.Column].Text;
					if (_mvm.IsReservedColumn(header))
					{
						// allow editing of ProvidedCost column cell
						if (header == "ProvidedCost"
							&& !IsTopRow(cell))
						{
							return true;
						}

						return false;
					}

					// block if row is not within range						
					if (!IsRowWithinRange(cell)) return false;
					return true;
				}

				return false;
			}
			finally
			{
				wbv.ReleaseLock();
			}
		}

		private bool IsTopRow(IRange cell)
		{
			return cell.Row == 0;
		}

		private bool IsColumnWithinRange(IRange cell)
		{
			Dictionary<string, Column> colDict = GetColDict(cell.Worksheet.Name);
			if (colDict == null) return false;

			// Columns are numbered from 0, so a dictionary of four columns allows columns 0 to 3;
			// a sheet without a dictionary allows none.
			return cell.Column <= colDict.Count - 1;
		}

		private bool IsRowWithinRange(IRange cell)
		{
			// Row 0 also passes, so with 12 data rows, rows 0 to 12 pass.
			return cell.Row <= _mappingAttributesTableRows;
		}

		/// <summary>
		/// An empty entry counts as valid so a cell can be cleared; non-numeric text and numbers of
		/// zero or less fail.
		/// </summary>
		private bool IsPositiveNumericValue(string value)
		{
			if (string.IsNullOrEmpty(value)) return true;

			double num = 0;
			if (double.TryParse(value, out num))
			{
				if (num <= 0) return false;
				else return true;
			}

			return false;
		}

		/// <summary>
		/// True only when the sheet has a dictionary containing the header and that column's Type
		/// is double.
		/// </summary>
		private bool IsNumericType(string worksheetName, string colName)
		{
			if (string.IsNullOrEmpty(worksheetName) || string.IsNullOrEmpty(colName)) return false;
			Dictionary<string, Column> dict = GetColDict(worksheetName);
			if (dict == null) return false;

			if (dict.ContainsKey(colName))
			{
				if (dict[colName].Type == typeof(double))
				{
					return true;
				}
				return false;
			}

			return false;
		}

		/// <summary>
		/// Turns a 0-based row index into a 1-based whole-row reference: 4 gives "5:5".
		/// </summary>
		private string GetCellRowReference(int row)
		{
			string sRow = (row + 1).ToString();
			return sRow + ":" + sRow;
		}

		private bool IsExpectedColumn(IWorksheet worksheet, IRange cell, string expectedColName)
		{
			string colName = GetColumnName(worksheet, cell);
			if (colName == expectedColName) return true;

			return false;
		}

		/// <summary>
		/// The header text in row 0 of the cell's column serves as its column name; callers compare
		/// it exactly, without trimming.
		/// </summary>
		private string GetColumnName(IWorksheet worksheet, IRange cell)
		{
			return worksheet.Cells[0, cell.Column].Text;
		}

		/// <summary>
		/// Handles both release orders: releasing the letter while Control is the only modifier, or
		/// releasing either Ctrl key while the letter is still down. Pressing Ctrl+Shift+V and
		/// releasing V first does not count.
		/// </summary>
		private bool IsCtrlXPressed(Key key, Key x)
		{
			bool result = false;

			if (key == x && Keyboard.Modifiers == ModifierKeys.Control)
			{
				result = true;
			}
			else if (key == Key.LeftCtrl || key == Key.RightCtrl)
			{
				if (Keyboard.IsKeyDown(x))
				{
					result = true;
				}
			}

			return result;
		}

		/// <summary>
		/// Any sheet without a dictionary fails the whole check at once. Because of the
		/// short-circuit &amp;&amp;, once one sheet fails, the validators for later sheets are
		/// skipped, leaving the failing sheet's results in _validationResults.
		/// </summary>
		private bool ValidateWorksheets(WorkbookView wbv)
		{
			bool result = true;

			foreach (IWorksheet worksheet in wbv.ActiveWorkbook.Worksheets)
			{
				Dictionary<string, Column> colDict = GetColDict(worksheet.Name);
				if (colDict == null) return false;

				if (worksheet.Name == MappingTableName)
				{
					result = result && ValidateMappingWorksheet(worksheet, colDict);
				}
				else if (worksheet.Name == WBSTableName)
				{
					result = result && ValidateMappingAttributesWorksheet(worksheet, colDict);
				}
			}

			return result;
		}
		#endregion

		#region Mapping Worksheet Validations
		/// <summary>
		/// Duplicate rows are checked before resource types, and the first failure ends the check
		/// with its indexes left in _validationResults.
		/// </summary>
		public bool ValidateMappingWorksheet(IWorksheet worksheet, Dictionary<string, Column> colDict)
		{
			if (!ValidateDuplicatedRows(worksheet, colDict))
			{
				return false;
			}

			if (!ValidateResourceType(worksheet))
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// Groups data rows by cost object, activity, resource and WBS, reading empty cells as
		/// empty strings; rows with all four empty are ignored. Only one group with more than one
		/// row is reported: if rows 3 and 7 match, RowIndexes gets [3, 7] and the message says 2
		/// times. Column positions come from the dictionary, so all four mapping headers must be in
		/// it.
		/// </summary>
		private bool ValidateDuplicatedRows(IWorksheet worksheet, Dictionary<string, Column> colDict)
		{
			Dictionary<Tuple<string, string, string, string>, List<int>> keyDict = new Dictionary<Tuple<string, string, string, string>, List<int>>();

			IRange usedRange = worksheet.UsedRange;
			for (int row = 1; row < usedRange.RowCount; row++)
			{
				object costObjectVal = usedRange[row, colDict[M_COL_CostObject].Index].Value; 
				object activityVal = usedRange[row, colDict[M_COL_Activity].Index].Value;
				object resourceVal = usedRange[row, colDict[M_COL_Resource].Index].Value;
				object wbsVal = usedRange[row, colDict[M_COL_WBS].Index].Value;

				if (costObjectVal == null && activityVal == null && resourceVal == null && wbsVal == null) continue;

				string costObj = costObjectVal == null ? string.Empty : costObjectVal.ToString();
				string activity = activityVal == null ? string.Empty : activityVal.ToString();
				string resource = resourceVal == null ? string.Empty : resourceVal.ToString();
				string wbs = wbsVal == null ? string.Empty : wbsVal.ToString();

				Tuple<string, string, string, string> key = new Tuple<string, string, string, string>(costObj, activity, resource, wbs);

				if (keyDict.ContainsKey(key))
				{
					keyDict[key].Add(row);
				}
				else
				{
					List<int> value = new List<int>();
					value.Add(row);
					keyDict.Add(key, value);
				}
			}

			var duplicates = keyDict.FirstOrDefault(x => x.Value.Count > 1);
			if (duplicates.Value != null)
			{
				_validationResults.ClearMappingRelated();
				_validationResults.RowIndexes.AddRange(duplicates.Value);
				_validationResults.ErrorMessage = string.Format("Duplicated rows are found! The same resource is mapped to the same mapping item {0} times.", _validationResults.RowIndexes.Count);
				return false;
			}

			return true;
		}
		#endregion Mapping Worksheet Validations
		

		#region Mapping Attributes Worksheet Validations
		/// <summary>
		/// Runs the attribute checks in order and stops at the first failure: blank headers,
		/// duplicate headers, task ids, numeric ProvidedCost values, then resource types.
		/// </summary>
		public bool ValidateMappingAttributesWorksheet(IWorksheet worksheet, Dictionary<string, Column> colDict)
		{
			// reset colindex and cellindex
			_validationResults.ClearAttributesRelated();

			if (!ValidateEmptyColumnName(worksheet))
			{
				return false;
			}

			if (!ValidateDuplicatedColumnNames(worksheet))
			{
				return false;
			}

			if (!ValidateTasks(worksheet))
			{
				return false;
			}

			if (!ValidateCellDataType(worksheet, "ProvidedCost", typeof(double)))
			{
				return false;
			}

			if (!ValidateResourceType(worksheet))
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// A column with a blank or whitespace-only header is an error only if some cell in it has
		/// text; a fully blank column inside the used range passes. Every offending column is
		/// collected, all under one message.
		/// </summary>
		private bool ValidateEmptyColumnName(IWorksheet worksheet)
		{
			for (int column = 0; column < worksheet.UsedRange.ColumnCount; column++)
			{
				// find the column that contains empty header
				if (string.IsNullOrEmpty(worksheet.UsedRange.Cells[0, column].Text.Trim()))
				{
					// if all the cells in the column is empty, then don't consider this as an error
					bool shouldSkip = true;

					for (int row = 0; row < worksheet.UsedRange.RowCount; row++)
					{
						if (worksheet.UsedRange.Cells[row, column].Text.Trim() != string.Empty)
						{
							shouldSkip = false;
							break;
						}
					}

					if (!shouldSkip)
					{
						_validationResults.ColIndexes.Add(column);
						_validationResults.ErrorMessage = "Missing Column Header";
					}
				}
			}

			if (_validationResults.ColIndexes.Count > 0)
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// Headers are trimmed and compared case-sensitively, and blank ones are ignored. Only one
		/// duplicated name is reported: "Cost" in columns 2 and 5 gives ColIndexes [2, 5].
		/// </summary>
		private bool ValidateDuplicatedColumnNames(IWorksheet worksheet)
		{
			// Key:Column Name, Value:the Column Numbers found
			Dictionary<string, List<int>> dict = new Dictionary<string, List<int>>();

			for (int column = 0; column < worksheet.UsedRange.ColumnCount; column++)
			{
				string text = worksheet.UsedRange.Cells[0, column].Text.Trim();

				if (!string.IsNullOrEmpty(text))
				{
					if (dict.ContainsKey(text))
					{
						dict[text].Add(column);
					}
					else
					{
						List<int> newColIndexList = new List<int>();
						newColIndexList.Add(column);
						dict.Add(text, newColIndexList);
					}
				}
			}

			//get duplicated column header
			var duplicatedColumnHeader = dict.Where(x => x.Value.Count > 1);
			if(duplicatedColumnHeader.Any())
			{
				var dupKeyValuePair = duplicatedColumnHeader.First();
				foreach (var col in dupKeyValuePair.Value)
				{
					_validationResults.ColIndexes.Add(col);
				}

				_validationResults.ErrorMessage = "Duplicated columns found.";
				return false;
			}

			return true;
		}

		/// <summary>
		/// Needs both the Task Id and Task/Resource headers, or neither; if only one is present,
		/// its column header is flagged. With both, each data row's Task/Resource cell gets a
		/// stop-style dropdown limited to Task and Resource. Task ids must be unique among Task
		/// rows, and every Resource row must carry an id some Task row has: "T1" on a Task row and
		/// "T2" on a Resource row flag the Resource row's Task Id cell.
		/// </summary>
		private bool ValidateTasks(IWorksheet worksheet)
		{
			int indexOfTaskIdCol = GetWorksheetColumnIndex(worksheet, MA_COL_TaskId);
			int indexOfTaskResourceCol = GetWorksheetColumnIndex(worksheet, MA_COL_TaskOrRes);

			if (indexOfTaskIdCol >= 0 && indexOfTaskResourceCol >= 0)
			{
				// dictionary that stores all the task ids
				// key: task id, value: row index
				Dictionary<string, List<int>> taskIdDict = new Dictionary<string, List<int>>();

				for (int rowIndex = 1; rowIndex < worksheet.UsedRange.RowCount; rowIndex++)
				{
					IRange taskIdCell = worksheet.Cells[rowIndex, indexOfTaskIdCol];
					IRange taskResourceCell = worksheet.Cells[rowIndex, indexOfTaskResourceCol];
					taskResourceCell.Validation.Delete();
					taskResourceCell.Validation.Add(ValidationType.List, ValidationAlertStyle.Stop, ValidationOperator.Between, MA_Value_Task + "," + MA_Value_Resource, null);

					string taskId = taskIdCell.Text;
					if (taskResourceCell.Text == MA_Value_Task)
					{
						// add to task dictionary
						if (taskIdDict.ContainsKey(taskId))
						{
							taskIdDict[taskId].Add(rowIndex);
						}
						else
						{
							//add to task id dictionary
							List<int> rowIndexList = new List<int>();
							rowIndexList.Add(rowIndex);
							taskIdDict.Add(taskId, rowIndexList);
						}
					}
				}

				// check for duplicates
				var duplicatedTaskId = taskIdDict.Where(x => x.Value.Count > 1);
				if (duplicatedTaskId.Any())
				{
					var dupKeyValuePair = duplicatedTaskId.First();
					foreach (var row in dupKeyValuePair.Value)
					{
						_validationResults.CellIndexes.Add(new Tuple<int, int>(row, indexOfTaskIdCol));
					}

					_validationResults.ErrorMessage = "Duplicated task ids found.";
					return false;
				}

				List<int> foundRes = new List<int>();
				for (int rowIndex = 1; rowIndex < worksheet.UsedRange.RowCount; rowIndex++)
				{
					string taskId = worksheet.Cells[rowIndex, indexOfTaskIdCol].Text;
					if (worksheet.Cells[rowIndex, indexOfTaskResourceCol].Text == MA_Value_Resource)
					{
						if (!taskIdDict.ContainsKey(taskId))
						{
							foundRes.Add(rowIndex); 
						}
					}
				}

				// check if a resource exists that doesn't have a corresponding task
				if (foundRes.Count > 0)
				{
					foreach (var row in foundRes)
					{
						_validationResults.CellIndexes.Add(new Tuple<int, int>(row, indexOfTaskIdCol));
					}

					_validationResults.ErrorMessage = "This is no task having this task id.";
					return false;
				}
			}
			else if (indexOfTaskIdCol < 0 && indexOfTaskResourceCol < 0)
			{
				// skip if both "Task ID" and "Task/Resource" are not in the worksheet header
				return true;
			}
			else
			{
				//either one column is in the worksheet and the other is not
				int index = -1;
				if (indexOfTaskIdCol >= 0)
				{
					index = indexOfTaskIdCol;
				}
				else if (indexOfTaskResourceCol >= 0)
				{
					index = indexOfTaskResourceCol;
				}

				_validationResults.ColIndexes.Add(index);
				_validationResults.ErrorMessage = "Missing '" + MA_COL_TaskId + "' or '" + MA_COL_TaskOrRes + "' column";
				return false;
			}

			return true;
		}

		/// <summary>
		/// Looks up both sheets in the view's workbook rather than using the argument, which only
		/// picks the wording of the message. Before checking, the Type dropdowns are rebuilt: a
		/// Labor, Material, Other Cost list goes on Resource rows, or on every row if there is no
		/// Task/Resource column. The whole workbook is then converted and checked by the view
		/// model.
		/// </summary>
		private bool ValidateResourceType(IWorksheet worksheet)
		{
			IWorksheet mappingWorksheet = GetWorksheet(WBEditMapping.ActiveWorkbook.Worksheets, MappingTableName);
			IWorksheet wbsWorksheet = GetWorksheet(WBEditMapping.ActiveWorkbook.Worksheets, WBSTableName);
			if (mappingWorksheet == null || wbsWorksheet == null) return true;

			// add dropdown validations for "Type" column (column from Attributes table)
			int colIndex = GetWorksheetColumnIndex(wbsWorksheet, MA_COL_Type);
			if (colIndex < 0) return true;

			for (int i = 1; i < wbsWorksheet.UsedRange.RowCount; i++) // start from 1 to skip header
			{
				IRange cell = wbsWorksheet.Cells[i, colIndex];
				cell.Validation.Delete();

				if (ShouldAddTypeList(wbsWorksheet, i))
				{
					cell.Validation.Add(ValidationType.List, ValidationAlertStyle.Stop, ValidationOperator.Between, MA_Value_Labor + "," + MA_Value_Material + "," + MA_Value_OtherCost, null);
				}
			}

			// Get and validate against data in the Mapping Model
			DataSet ds = WorkbookToDataSet(WBEditMapping.ActiveWorkbook);

			// check
			List<int> rowIndexes = new List<int>();
			int resourceRowIndex = -1;
			// The view model reports 0-based data row indexes, which are shifted by one to sheet
			// rows because row 0 holds the headers: data row 4 is marked as sheet row 5. The
			// single resource row is shifted the same way and marked in the Type column.
			if (!_mvm.ValidateResourceType(ds, rowIndexes, ref resourceRowIndex))
			{
				_validationResults.ClearMappingRelated();
				foreach (var row in rowIndexes)
				{
					_validationResults.RowIndexes.Add(row + 1);
				}

				_validationResults.ClearAttributesRelated();
				Tuple<int, int> cell = new Tuple<int,int>(resourceRowIndex + 1, colIndex);
				_validationResults.CellIndexes.Add(cell);

				if (worksheet.Name == MappingTableName)
				{
					_validationResults.ErrorMessage = "The mapped item has different resource type as this one. Please switch to " + WBSTableName + " tab to see the details";
				}
				else if (worksheet.Name == WBSTableName)
				{
					_validationResults.ErrorMessage = "There are inconsistant types of PBS resources are mapped this type of resource. Please switch to " + MappingTableName + " tab to see the details";
				}

				return false;
			}

			return true;
		}

		/// <summary>
		/// Checks data cells under every header exactly equal to columnName, and empty cells pass.
		/// For double, each cell whose text does not parse is recorded as a cell index, and its
		/// column index is added once per bad cell, so two bad cells list the column twice. Other
		/// types accept any text.
		/// </summary>
		private bool ValidateCellDataType(IWorksheet worksheet, string columnName, Type columnType)
		{
			// reset colindex and cellindex
			_validationResults.ClearAttributesRelated();

			for (int column = 0; column < worksheet.UsedRange.ColumnCount; column++)
			{
				if (worksheet.UsedRange.Cells[0, column].Text != columnName) continue;

				for (int row = 1; row < worksheet.UsedRange.RowCount; row++)
				{
					string cell = worksheet.UsedRange.Cells[row, column].Text;
					if (cell == string.Empty) continue;

					bool valid = true;
					if (columnType == typeof(double))
					{
						double result = 0;
						if (!double.TryParse(cell, out result))
						{
							valid = false;
						}
					}

					if (!valid)
					{
						_validationResults.ColIndexes.Add(column);
						_validationResults.CellIndexes.Add(new Tuple<int, int>(row, column));
						_validationResults.ErrorMessage = "Wrong type of value: the value is not type of " + columnType.Name + ".";
					}
				}
			}

			if (_validationResults.ColIndexes.Count > 0)
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// A row gets the type dropdown when its Task/Resource cell reads Resource, or always when
		/// the sheet has no Task/Resource column.
		/// </summary>
		private bool ShouldAddTypeList(IWorksheet worksheet, int i)
		{
			int indexOfTaskResourceCol = GetWorksheetColumnIndex(worksheet, MA_COL_TaskOrRes);
			if (indexOfTaskResourceCol < 0) return true;

			if (worksheet.Cells[i, indexOfTaskResourceCol].Text == MA_Value_Resource)
			{
				return true;
			}

			return false;
		}

		/// <summary>
		/// Returns the first sheet whose name matches exactly, or null when none does or the
		/// collection is null.
		/// </summary>
		private IWorksheet GetWorksheet(IWorksheets worksheets, string worksheetName)
		{
			if (worksheets == null) return null;

			IWorksheet targetWorksheet = null;
			foreach (IWorksheet worksheet in worksheets)
			{
				if(worksheet.Name == worksheetName)
				{
					targetWorksheet = worksheet;
					break;
				}
			}

			return targetWorksheet;
		}

		private int GetWorksheetColumnIndex(IWorksheet worksheet, string columnHeaderName)
		{
			if (worksheet == null || string.IsNullOrEmpty(columnHeaderName)) return -1;

			// Searches only the header row of the used range for a cell whose whole value equals
			// the name, with case matching off, and returns that cell's sheet column or -1.
			IRange headerCell = worksheet.UsedRange[0, 0, 0, worksheet.UsedRange.ColumnCount - 1].Find(columnHeaderName, null, FindLookIn.Values, LookAt.Whole, SearchOrder.ByColumns, SearchDirection.Next, false);
			
			if (headerCell == null) return -1;

			return headerCell.Column;
		}
		#endregion

		#region Binding Methods
		/// <summary>
		/// Null when no dictionary was built for the sheet; callers treat null as a sheet with no
		/// known columns.
		/// </summary>
		private Dictionary<string, Column> GetColDict(string worksheetName)
		{
			if (!_colDicts.ContainsKey(worksheetName)) return null;
			else return _colDicts[worksheetName];
		}

		/// <summary>
		/// Numbers columns 0, 1, 2 in the order the OrderedDictionary yields them, which must match
		/// the sheet's column order for the Index lookups to hit the right cells. Each value must
		/// be a Type, and Width starts at 10 until StoreDefaultColumnWidth sets the real value. An
		/// empty list adds nothing, and a sheet name already present makes Add throw.
		/// </summary>
		private void AddColDict(string worksheetName, OrderedDictionary mappingDict)
		{
			Dictionary<string, Column> newColDict = new Dictionary<string, Column>();

			IDictionaryEnumerator enumerator = mappingDict.GetEnumerator();
			int count = 0;
			while (enumerator.MoveNext())
			{
				string colName = enumerator.Key.ToString();
				Column col = new Column();
				col.Index = count;
				col.Type = (Type)enumerator.Value;
				col.Width = 10;
				newColDict.Add(colName, col);
				count++;
			}

			if (newColDict.Count > 0)
			{
				_colDicts.Add(worksheetName, newColDict);
			}
		}
		#endregion

	}
}

/*
 * Shows a spreadsheet where, for each cost object definition in the currently selected mapping,
 * the user picks an input and X and Y axis items for the CER selections. The constructor first
 * builds two hidden, protected reference sheets from the CER info table and keeps dictionaries of
 * list sources from them. It then fills the first sheet with one row per saved selection and
 * attaches dropdown validation to it. Editing an input cell rewrites the matching row on the
 * validation sheet. OK asks a Yes/No question through the shared Global.TrueBOEMessageBox, and a
 * Yes answer comes back through the button-clicked handler to ApplyGlobalSettings. That method
 * reads the sheet back, replaces the saved selections, updates the report engine and closes the
 * window.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using TrueBOE.Model;
using SpreadsheetGear.Windows.Controls;
using SWC = SpreadsheetGear.Windows.Controls;
using SpreadsheetGear;


namespace TrueBOE.Views
{
	/// <summary>
	/// Interaction logic for GlobalSettingsView.xaml
	/// </summary>
	public partial class GlobalSettingsView : Window
    {
        #region Private Fields

        private ReportEngine _reportEngine;
        private MainWindow _mainWindow;
        /// <summary>
        /// List-validation sources, indexed first by NameDefinition.XAxis or YAxis and then by a
        /// key from CommonUtilities.GetNameKey. It stays null when there is no CER data or no
        /// selections for the mapping.
        /// </summary>
        private Dictionary<string, Dictionary<string, string>> _cerDict;
		/// <summary>
		/// Same shape as _cerDict, but indexed by NameDefinition.Inputs. It is built from the
		/// unfiltered CER info table.
		/// </summary>
		private Dictionary<string, Dictionary<string, string>> _cerInputDict;
		/// <summary>
		/// These column positions stay -1 until FillCERSelectionForCostObjectTypes sets them.
		/// ApplyGlobalSettings reads cells at these positions.
		/// </summary>
		private int _coDefinitionNameColIndex = -1;
		private int _inputNameColIndex = -1;
		private int _xAxisNameColIndex = -1;
		private int _yAxisNameColIndex = -1;
        /// <summary>
        /// Becomes true only after the constructor has filled the sheet, so RangeChanged ignores
        /// the change events raised while the sheet is being populated.
        /// </summary>
        private bool _isDataFilled = false;
        /// <summary>
        /// Set while RangeChanged writes cells itself, so the change events those writes raise are
        /// not handled again.
        /// </summary>
        private bool _updatingValues = false;
        private MessageBoxResult _applyGlobalSettigsMessgeBoxResult = MessageBoxResult.No;

        #endregion

        #region Constructors

        public GlobalSettingsView(ReportEngine reportEngine, MainWindow mainWindow)
        {
            InitializeComponent();

            this._reportEngine = reportEngine;
            this._mainWindow = mainWindow;

            // With the context menu and edit commands disabled, and the key handler below, cell
            // contents cannot be changed through menus or the keyboard.
            this.wbViewGlobalSettings.ContextMenu = null;
            this.wbViewGlobalSettings.AllowEditCommands = false;

            this._cerDict = null;
            this._cerInputDict = null;

            // Order matters here. The fill step returns early unless both reference dictionaries
            // were already created by the two calls before it.
            AddCERInfoReferenceWorksheet();
            AddCERValidationWorksheet();
            FillCERSelectionForCostObjectTypes();
            this._isDataFilled = true;
            // The message box is shared across the application, so the handler checks the action
            // type before acting. It is unsubscribed in Window_Closing.
            Global.TrueBOEMessageBox.OnMessageBoxButtonClicked += new TrueBOEMessageBox.MessageBoxButtonClickedEventHandler(TrueBOEMessageBox_OnGlobalSettingsMessageBoxButtonClicked);
        }

        #endregion

        public MessageBoxResult ApplyGlobalSettingsMessgeBoxResult
        {
            get { return _applyGlobalSettigsMessgeBoxResult; }
            // Applies the settings only for Yes. The shared message box is reset for any answer.
            set
            {
                _applyGlobalSettigsMessgeBoxResult = value;
                if (_applyGlobalSettigsMessgeBoxResult == MessageBoxResult.Yes)
                {
                    ApplyGlobalSettings();
                }

                Global.TrueBOEMessageBox.Reset();
            }
        }

        private void TrueBOEMessageBox_OnGlobalSettingsMessageBoxButtonClicked(object sender, EventArgs e)
        {

            // Ignores button clicks that belong to prompts raised by other windows.
            if (Global.TrueBOEMessageBox.MessageBoxActionEnum == Model.Global.MessageBoxActionEnum.ApplyGlobalSettings)
            {
                ApplyGlobalSettingsMessgeBoxResult = Global.TrueBOEMessageBox.MessageBoxResult;
            }

        }

        /// <summary>
        /// Adds a hidden, protected sheet built from the full CER info table. It returns early and
        /// leaves _cerInputDict null when there is no data set or it has no tables.
        /// </summary>
        private void AddCERInfoReferenceWorksheet()
        {
            DataSet cerDataSet = this._reportEngine.ReportDataSource.CERDataSet;
            if ((cerDataSet == null) || (cerDataSet.Tables.Count == 0))
            {
                return;
            }

            DataTable inputCERInfoTbl = this._reportEngine.ReportDataSource.CERDataSet.Tables[NameDefinition.CERInfoForCostObjectTypesTableName];
            // The view lock surrounds the workbook edits and is released in finally, even if
            // building the reference throws.
            this.wbViewGlobalSettings.GetLock();
            try
            {
                IWorksheet worksheet = wbViewGlobalSettings.ActiveWorkbook.Worksheets.Add();

                worksheet.Name = NameDefinition.WorksheetCERInfoRef;
                this._cerInputDict = CommonUtilities.Worksheet.AddCERInfoReference(worksheet, inputCERInfoTbl, NameDefinition.CostObjectDefinitionName);
                worksheet.Visible = SheetVisibility.Hidden;
                worksheet.ProtectContents = true;

            }
            finally
            {
                this.wbViewGlobalSettings.ReleaseLock();
            }
        }
        /// <summary>
        /// Builds the hidden validation sheet from a filtered copy of the CER info table. Rows
        /// outside the Inputs group are all kept. For Inputs rows, only the one whose item name
        /// equals the input saved for that cost object definition is kept. For example, if a
        /// definition offers inputs P and Q and the saved selection is Q, only Q's row survives.
        /// </summary>
        private void AddCERValidationWorksheet()
        {
            DataSet cerDataSet = this._reportEngine.ReportDataSource.CERDataSet;
            if ((cerDataSet == null) || (cerDataSet.Tables.Count == 0))
            {
                return;
            }

            CERSelectionsForCostObjectType cerUserSelections = this._reportEngine.ReportConfiguration.UserConfiguration.CERSelectionsForCostObjectTypes.FirstOrDefault(x => x.MappingName == this._reportEngine.ReportConfiguration.UserConfiguration.SelectMappingName);
            if (cerUserSelections == null)
            {
                return;
            }

			DataTable inputCERInfoTbl = this._reportEngine.ReportDataSource.CERDataSet.Tables[NameDefinition.CERInfoForCostObjectTypesTableName];

			// Clone copies only the schema, giving an empty table with matching columns that
			// ImportRow can receive rows into.
			DataTable outputCERInfoTbl = inputCERInfoTbl.Clone();
			// Filter that table based on the CER User Selections.

			foreach (DataRow dr in inputCERInfoTbl.Rows)
			{
				if (dr[NameDefinition.ItemGroupShortName].ToString() == NameDefinition.Inputs)
				{

					// Only add the row if it matches what the user has selected
					string coDefName = dr[NameDefinition.CostObjectDefinitionName].ToString();
					string inputSrouceName = dr[NameDefinition.ItemName].ToString();

					var cerUSerSelection = cerUserSelections.CERSelectionForCostObjectTypes.FirstOrDefault(x => x.CostObjectDefinitionName == coDefName);
					if (cerUSerSelection == null)
					{
						// An Inputs row whose definition has no saved selection stops the whole
						// build, and _cerDict is not set.
						throw new Exception(NameDefinition.ErrorCantFindCERSelection + ": " + coDefName);
					}

					if (inputSrouceName == cerUSerSelection.InputName)
					{
						outputCERInfoTbl.ImportRow(dr);
					}

				}
				else
				{
					outputCERInfoTbl.ImportRow(dr);
				}
			}


			wbViewGlobalSettings.GetLock();
            try
            {
                IWorksheet worksheet = wbViewGlobalSettings.ActiveWorkbook.Worksheets.Add();

                worksheet.Name = NameDefinition.WorksheetCERValidationRef;
                this._cerDict = CommonUtilities.Worksheet.AddCERValidationReference(worksheet, outputCERInfoTbl, NameDefinition.CostObjectDefinitionName);
                worksheet.Visible = SheetVisibility.Hidden;
                worksheet.ProtectContents = true;

            }
            finally
            {
                this.wbViewGlobalSettings.ReleaseLock();
            }

        }
        
		/// <summary>
		/// Builds an in-memory table from the saved selections and writes it to the first sheet,
		/// with a bold header in row 0 and data from row 1. Input and axis cells get dropdown
		/// validation from the reference dictionaries.
		/// </summary>
		private void FillCERSelectionForCostObjectTypes()
		{
            DataSet cerDataSet = this._reportEngine.ReportDataSource.CERDataSet;
            if ((cerDataSet == null) || (cerDataSet.Tables.Count == 0) || (this._cerDict == null) || (this._cerInputDict == null))
            {
                return;
            }

            CERSelectionsForCostObjectType cerUserSelections = this._reportEngine.ReportConfiguration.UserConfiguration.CERSelectionsForCostObjectTypes.FirstOrDefault(x => x.MappingName == this._reportEngine.ReportConfiguration.UserConfiguration.SelectMappingName);
            if (cerUserSelections == null)
            {
                return;
            }

            DataTable cerSelectionCoDefTable = new DataTable();

            // Create Column Headings
            foreach (var kvp in this._reportEngine.ReportConfiguration.CERColumnToDataTypeDict)
            {
                // Columns and their order come from the configuration. Only the four named columns
                // below are filled, and any others stay DBNull.
                cerSelectionCoDefTable.Columns.Add(kvp.Key, kvp.Value);
            }

            // Link up the user selection to the display rows
            foreach (CERSelectionForCostObjectType cerUserSelection in cerUserSelections.CERSelectionForCostObjectTypes)
            {

                DataRow newRow = cerSelectionCoDefTable.NewRow();

                // To easily handle formatting, we are going to use a
                // hard-coded list & hard-coded column names.
                foreach (DataColumn dc in cerSelectionCoDefTable.Columns)
                {
                    if (dc.ColumnName == NameDefinition.CostObjectDefinitionName)
                    {
                        newRow[NameDefinition.CostObjectDefinitionName] = cerUserSelection.CostObjectDefinitionName;
                    }
                    else if (dc.ColumnName == NameDefinition.InputName)
                    {
                        newRow[NameDefinition.InputName] = cerUserSelection.InputName;
                    }
                    else if (dc.ColumnName == NameDefinition.XAxisName)
                    {
                        // Axis cells show the combined group and item name. ApplyGlobalSettings
                        // splits it back with SplitItemFullName.
                        newRow[NameDefinition.XAxisName] = CommonUtilities.GetItemFullName(cerUserSelection.XAxisItemGroupName, cerUserSelection.XAxisItemName);
                    }
                    else if (dc.ColumnName == NameDefinition.YAxisName)
                    {
                        newRow[NameDefinition.YAxisName] = CommonUtilities.GetItemFullName(cerUserSelection.YAxisItemGroupName, cerUserSelection.YAxisItemName);
                    }

                }
                cerSelectionCoDefTable.Rows.Add(newRow);
            }

            // Use this to identify the start index for the list validation, below
            this._coDefinitionNameColIndex = cerSelectionCoDefTable.Columns.IndexOf(NameDefinition.CostObjectDefinitionName);
            this._inputNameColIndex = cerSelectionCoDefTable.Columns.IndexOf(NameDefinition.InputName);
            this._xAxisNameColIndex = cerSelectionCoDefTable.Columns.IndexOf(NameDefinition.XAxisName);
            this._yAxisNameColIndex = cerSelectionCoDefTable.Columns.IndexOf(NameDefinition.YAxisName);

            // Fill in the worksheet
            this.wbViewGlobalSettings.GetLock();
			try
			{
				// Worksheet 0 is selected so that ActiveWorksheet, which ApplyGlobalSettings and
				// RangeChanged rely on, is this selection sheet.
				this.wbViewGlobalSettings.ActiveWorkbook.Worksheets[0].Select();
				IWorksheet worksheet = wbViewGlobalSettings.ActiveWorksheet;

				worksheet.Name = NameDefinition.WorksheetCERSelection;
                IRange cerRange = worksheet.Cells;

                int currIdx = 0;
                foreach (DataColumn col in cerSelectionCoDefTable.Columns)
                {
                    string colName = col.ColumnName;
                    cerRange[0, currIdx].Value = colName;
                    cerRange[0, currIdx].Font.Bold = true;
                    currIdx++;
                }

                for (int rowIdx = 0; rowIdx < cerSelectionCoDefTable.Rows.Count; rowIdx++)
                {
                    string coDefName = cerSelectionCoDefTable.Rows[rowIdx][NameDefinition.CostObjectDefinitionName].ToString();
					for (int colIdx = 0; colIdx < cerSelectionCoDefTable.Columns.Count; colIdx++)
					{
						IRange r2 = cerRange[rowIdx + 1, colIdx];
						r2.Value = cerSelectionCoDefTable.Rows[rowIdx][colIdx];

						if (colIdx == this._inputNameColIndex)
						{
							// A cell gets a dropdown only when the dictionary has a list for this
							// definition's key. Otherwise it is left without validation.
							string nameKey = CommonUtilities.GetNameKey(NameDefinition.Inputs, coDefName);
							if (this._cerInputDict[NameDefinition.Inputs].ContainsKey(nameKey))
							{
								r2.Validation.Add(ValidationType.List, ValidationAlertStyle.Stop, ValidationOperator.None,
									this._cerInputDict[NameDefinition.Inputs][nameKey],
									null);
							}
						}
						else if (colIdx == this._xAxisNameColIndex)
						{
							string nameKey = CommonUtilities.GetNameKey(NameDefinition.XAxis, coDefName);
							if (this._cerDict[NameDefinition.XAxis].ContainsKey(nameKey))
							{
								r2.Validation.Add(ValidationType.List, ValidationAlertStyle.Stop, ValidationOperator.None,
									this._cerDict[NameDefinition.XAxis][nameKey],
									null);
							}
						}
						else if (colIdx == this._yAxisNameColIndex)
						{
							string nameKey = CommonUtilities.GetNameKey(NameDefinition.YAxis, coDefName);
							if (this._cerDict[NameDefinition.YAxis].ContainsKey(nameKey))
							{
								r2.Validation.Add(ValidationType.List, ValidationAlertStyle.Stop, ValidationOperator.None,
									this._cerDict[NameDefinition.YAxis][nameKey],
									null);
							}
						}
					}
                }

				// Format and autofit
				CommonUtilities.Worksheet.FormatWorksheet(worksheet, false, true, false, true);

            }
			catch (Exception ex)
			{
                // Errors while filling are shown to the user instead of thrown, so the window
                // still opens. The lock is released in finally.
                Global.TrueBOEMessageBox.Show(ex.Message);
			}
			finally
			{
				this.wbViewGlobalSettings.ReleaseLock();
			}
		}
		
		/// <summary>
		/// Turns each data row of the active sheet back into a selection. It resolves the short
		/// names of the X and Y items from the CER info table, swaps the result into the current
		/// mapping's selections, and tells the engine and main window.
		/// </summary>
		private void ApplyGlobalSettings()
        {
            CERSelectionsForCostObjectType cerUserSelections = this._reportEngine.ReportConfiguration.UserConfiguration.CERSelectionsForCostObjectTypes.FirstOrDefault(x => x.MappingName == this._reportEngine.ReportConfiguration.UserConfiguration.SelectMappingName);
            if (cerUserSelections == null)
            {
                return;
            }

            // The sheet is read into a separate list first. The old selections are replaced only
            // after every row has been read.
            List<CERSelectionForCostObjectType> newSelections = new List<CERSelectionForCostObjectType>();
            this.wbViewGlobalSettings.GetLock();

            try
            {
                IWorksheet worksheet = wbViewGlobalSettings.ActiveWorksheet;

				// Use UsedRange.RowCount because it takes into account any rows inserted/deleted by the user.
				for (int rowIdx = 1; rowIdx < worksheet.UsedRange.RowCount; rowIdx++)
                {
                    string xAxisItemFullName = worksheet.Cells[rowIdx, this._xAxisNameColIndex].Value.ToString();
                    string yAxisItemFullName = worksheet.Cells[rowIdx, this._yAxisNameColIndex].Value.ToString();
                    // Splits the displayed full name back into group and item names.
                    Tuple<string, string> xAxisSplit = CommonUtilities.SplitItemFullName(xAxisItemFullName);
                    Tuple<string, string> yAxisSplit = CommonUtilities.SplitItemFullName(yAxisItemFullName);

                    CERSelectionForCostObjectType cerSelectionForCostObjectType = new CERSelectionForCostObjectType();
                    cerSelectionForCostObjectType.CostObjectDefinitionName = worksheet.Cells[rowIdx, 0].Value.ToString();
                    cerSelectionForCostObjectType.InputName = worksheet.Cells[rowIdx, this._inputNameColIndex].Value.ToString();
                    cerSelectionForCostObjectType.XAxisItemGroupName = xAxisSplit.Item1;
					cerSelectionForCostObjectType.XAxisItemName = xAxisSplit.Item2;
                    cerSelectionForCostObjectType.YAxisItemGroupName = yAxisSplit.Item1;
					cerSelectionForCostObjectType.YAxisItemName = yAxisSplit.Item2;

					// Get the Short Names!
					var coDefName = worksheet.Cells[rowIdx, this._coDefinitionNameColIndex].Value.ToString();
					DataTable cerInfoTbl = this._reportEngine.ReportDataSource.CERDataSet.Tables[NameDefinition.CERInfoForCostObjectTypesTableName];
					// SingleOrDefault returns null when no row matches this definition and full
					// name, and throws if more than one row matches.
					DataRow currFullNameDataRow = cerInfoTbl.AsEnumerable()
						.SingleOrDefault(r => r.Field<string>(NameDefinition.CostObjectDefinitionName).ToString() == coDefName
						&& r.Field<string>(NameDefinition.ItemFullName).ToString() == xAxisItemFullName);

                    if (currFullNameDataRow == null)
                    {
                        // Throwing here leaves the window open with the saved selections
                        // unchanged. The finally block still releases the lock.
                        throw new Exception(NameDefinition.ErrorCantFindCERItem + coDefName + ":" + xAxisItemFullName);
                    }

					DataRow selectFullNameDataRow = cerInfoTbl.AsEnumerable()
						.SingleOrDefault(r => r.Field<string>(NameDefinition.CostObjectDefinitionName).ToString() == coDefName
						&& r.Field<string>(NameDefinition.ItemFullName).ToString() == yAxisItemFullName);

					if (selectFullNameDataRow == null)
					{
						throw new Exception(NameDefinition.ErrorCantFindCERItem + coDefName + ":" + yAxisItemFullName);
					}

					cerSelectionForCostObjectType.XAxisItemGroupShortName = currFullNameDataRow[NameDefinition.ItemGroupShortName].ToString();
					cerSelectionForCostObjectType.XAxisItemShortName = currFullNameDataRow[NameDefinition.ItemShortName].ToString();
					cerSelectionForCostObjectType.YAxisItemGroupShortName = selectFullNameDataRow[NameDefinition.ItemGroupShortName].ToString();
					cerSelectionForCostObjectType.YAxisItemShortName = selectFullNameDataRow[NameDefinition.ItemShortName].ToString();

					newSelections.Add(cerSelectionForCostObjectType);
                }

                // Clears and refills the existing collection in place instead of assigning a new
                // list.
                cerUserSelections.CERSelectionForCostObjectTypes.Clear();
                foreach (CERSelectionForCostObjectType newSelection in newSelections)
                {
                    cerUserSelections.CERSelectionForCostObjectTypes.Add(newSelection);
                }

				// Update Item Mapping with User Selection.
				this._reportEngine.UpdateCERSelectionForCostObjects();

                // Marks the dialog as accepted for the main window before closing.
                this._mainWindow.GlobalSettingsViewResult = true;

                this.Close();
            }
            finally
            {
                this.wbViewGlobalSettings.ReleaseLock();
            }
		}

        /// <summary>
        /// Reacts only after the initial fill, outside its own writes, on the selection sheet, and
        /// for column B when its header is the input name column. It looks up the CER info row for
        /// the chosen input of the row's definition in column A. It copies that row's item name,
        /// short name and full name into columns 1, 2 and 5 of the first validation-sheet row for
        /// that definition whose column 4 is Inputs. For example, picking P in B5 for definition D
        /// updates D's Inputs row and, if C5 starts with Inputs, rewrites C5 to the full name built
        /// from Inputs and P.
        /// </summary>
        public void RangeChanged(IRange range)
        {
			this.wbViewGlobalSettings.GetLock();
			try
			{
				IWorksheet worksheet = wbViewGlobalSettings.ActiveWorksheet;

				if (this._isDataFilled && !this._updatingValues &&
					(worksheet.Name == NameDefinition.WorksheetCERSelection))
				{
					// Make sure we are modifying the Input Name
					string columnName = CommonUtilities.Worksheet.GetColumnNameFromAddress(range.Address);
					if (columnName != "B")
                    {
						return;
                    }

					string inputName = range.Text;
					// Builds the header cell address for the edited column, for example "$B$1".
					string checkColAddress = "$" + columnName + "$1";
					object headerRowName = worksheet.Cells[checkColAddress].Value;
					if (headerRowName != null && headerRowName.ToString() == NameDefinition.InputName)
					{
						string rowIndex = CommonUtilities.Worksheet.GetRowNameFromAddress(range.Address);
						object coDefinitionNameDexObj = worksheet.Cells["$A$" + rowIndex].Value;
						object selectedValueDexObj = range.Value;
						if ((coDefinitionNameDexObj != null) && (selectedValueDexObj != null))
						{
							string coDefName = coDefinitionNameDexObj.ToString();

							string selectedInput = selectedValueDexObj.ToString();

							// Find the corresponding XAxis.
							DataRow selectInfoDataRow = this._reportEngine.ReportDataSource.CERDataSet.Tables[NameDefinition.CERInfoForCostObjectTypesTableName].AsEnumerable()
								.FirstOrDefault(r => r[NameDefinition.CostObjectDefinitionName].ToString() == coDefName
								&& r[NameDefinition.ItemGroupShortName].ToString() == NameDefinition.Inputs
								&& r[NameDefinition.ItemName].ToString() == selectedInput);

							if (selectInfoDataRow != null)
							{

								IWorksheet validationWorksheet = this.wbViewGlobalSettings.ActiveWorkbook.Worksheets[NameDefinition.WorksheetCERValidationRef];
								// The sheet is unprotected only for the writes below, then
								// protected again.
								validationWorksheet.ProtectContents = false;

								// Scans from the top. An empty column-A cell ends the scan, and so
								// does an empty column-4 cell on a row for this definition.
								for (int rowIdx = 0; rowIdx < validationWorksheet.UsedRange.RowCount; rowIdx++)
								{
									// Get the CoDefinition Short Name.
									object currCOCostObjCellValue = validationWorksheet.UsedRange.Cells[rowIdx, 0].Value;

									if (currCOCostObjCellValue != null)
									{
										if (currCOCostObjCellValue.ToString() == coDefName)
										{
											object currItemSNDx = validationWorksheet.UsedRange.Cells[rowIdx, 4].Value;
											if (currItemSNDx == null)
											{
												break;
											}
											if (currItemSNDx.ToString() == NameDefinition.Inputs)
											{
												// Set before writing, because the write to column C
												// on the selection sheet raises RangeChanged again.
												this._updatingValues = true;

												// Based on user selection, we get item names.
												// get the row index.
												validationWorksheet.UsedRange.Cells[rowIdx, 1].Value = selectInfoDataRow[NameDefinition.ItemName].ToString();
                                                validationWorksheet.UsedRange.Cells[rowIdx, 2].Value = selectInfoDataRow[NameDefinition.ItemShortName].ToString();
                                                validationWorksheet.UsedRange.Cells[rowIdx, 5].Value = selectInfoDataRow[NameDefinition.ItemFullName].ToString();

                                                object currInputCellValue = worksheet.Cells["$C$" + rowIndex].Value;
                                                if (currInputCellValue != null && currInputCellValue.ToString().StartsWith(NameDefinition.Inputs))
                                                {
                                                    // Uses the displayed text of the edited cell, while
                                                    // the lookup above used its value.
                                                    worksheet.Cells["$C$" + rowIndex].Value = CommonUtilities.GetItemFullName((NameDefinition.Inputs), inputName);
												}

												this._updatingValues = false;
                                                break;
                                            }
                                        }
                                    }
                                    else
                                    {
										break;
                                    }
								}

								validationWorksheet.ProtectContents = true;

							}

						}
					}
				}
			}
			finally
			{
				this.wbViewGlobalSettings.ReleaseLock();
			}
		}

        #region Form Events
        /// <summary>
        /// Every range change in the workbook view is forwarded here, and RangeChanged applies its
        /// own filtering.
        /// </summary>
        private void WbViewGlobalSettings_RangeChanged(object sender, RangeChangedEventArgs e)
        {
            RangeChanged(e.Range);
        }

        private void OK_Click(object sender, RoutedEventArgs e)
        {
            // The action type is set before Show so the button-clicked handler recognizes this
            // prompt. No is the default, and only Yes applies the settings.
            Global.TrueBOEMessageBox.MessageBoxActionEnum = Global.MessageBoxActionEnum.ApplyGlobalSettings;
            Global.TrueBOEMessageBox.Show(NameDefinition.PromptApplyCERSelection, NameDefinition.MessageBoxTitleApplyDefaultCER, MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No);
        }

        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
			// Reports to the main window that nothing was applied.
			this._mainWindow.GlobalSettingsViewResult = false;
            this.Close();
        }

        private void wbViewGlobalSettings_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            WorkbookView tp = (WorkbookView)sender;

            tp.GetLock();
            try
            {
                // We don't want anyone to be able to change formulas,
                // so all key strokes are suppressed.
                e.Handled = true;

            }
            finally
            {
                tp.ReleaseLock();
            }
        }

        private void Window_Closing(object sender, CancelEventArgs e)
        {
            // Detaches from the shared message box so its later clicks no longer call into this
            // closed window.
            Global.TrueBOEMessageBox.OnMessageBoxButtonClicked -= new TrueBOEMessageBox.MessageBoxButtonClickedEventHandler(TrueBOEMessageBox_OnGlobalSettingsMessageBoxButtonClicked);
        }

        #endregion


    }

}

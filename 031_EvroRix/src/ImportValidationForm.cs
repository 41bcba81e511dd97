/*
 * Loads either an imported workbook file or an in-memory DataTable into the WorkbookView, puts the
 * "Cost Objects" sheet in front with an Id column, and validates its header row and data cells.
 * Problems go into three issue tables (header, data, normalization) that share one schema, and
 * ValidationAction decides which of them the grid shows and what the action button does. Setting
 * ImportFileName or ImportDataTable calls RunValidate, which loads the sheet and then calls
 * ValidateAll. ValidateAll checks definitions and duplicates, edited kinds and data types,
 * massages and merges columns for file imports, compares units with the project, and finally
 * checks headers and then cells. Cell edits, the action button and the Normalize button all rerun
 * ValidateAll. On close, a valid result with OK clicked is published as ImportSourceDataSet; any
 * other close clears the project's temp containers.
 */
using Krypton.Toolkit;
using Krypton.Navigator;
using SpreadsheetGear;
using SpreadsheetGear.Data;
using Serilog;
using SpreadsheetGear.Windows.Forms;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data;
using System.IO;
using System.Windows.Forms;
using static EvroRix.GlobalDefinitions;

namespace EvroRix
{
    public partial class ImportValidationForm : KryptonForm
    {
        #region Private Members

        // If TRUE, file validation has passed; no issues found.
        private bool m_isValid;

        // Contains the extended property information used for the costobjects table.
        private System.Data.DataTable m_propertyTable;

        // Contains the header row information table used for the view.
        private System.Data.DataTable m_headerTable;

        // Contains the entire costobjects table information used for the view.
        private System.Data.DataTable m_dataTable;

        // Count the number of unit conversions in the table for the view.
        private System.Data.DataTable m_normalizationTable;

        #region Error Correction Definitions
        // Stores the default cell color (i.e. normal columns).
        private readonly Color m_deafultCellColor = Colors.Transparent;
        // Identifies invalid column headers.
        private readonly Color m_invalidColumnHeaderColor = Colors.Orange;
        // Identifies invalid column cells.
        private readonly Color m_invalidCellColor = Colors.Red;

        // Error correction actions depending on the error.
        private ValidationAction m_validationAction;

        // Stores neccessary column Values; stored in a list format.
        private readonly Dictionary<string, bool> m_requiredColumnsDict = new Dictionary<string, bool>()
        {
            { "Name", false }
        };

        // Contains the skipped column names.
        private readonly List<string> m_skippedColumnNameList = new List<string>();

        // Contains the name of columns to delete after all merges are done.
        private readonly List<string> m_columnNameToDeleteList = new List<string>();
        #endregion

        // Second worksheet containing all cost objects.
        private SpreadsheetGear.IWorksheet m_costObjectsWS;

        // Name of the imported excel file.
        private string m_importFileName = string.Empty;

        // Contains the costobjects table.
        private System.Data.DataTable m_importDataTable;

        // Dictionary of <ID, row index> pairs
        private readonly Dictionary<string, int> m_IdToRowIndexDict = new Dictionary<string, int>();

        // Dictionary of <MangledName, UnMangledName> pairs
        private readonly Dictionary<string, string> m_mangledNameToOriginalNameDict = new Dictionary<string, string>();

        // Stores the dialog result once form closed
        private DialogResult m_dr;

        // Dictionary of <Name, ColumnInfo> pairs
        private readonly Dictionary<string, ColumnInfo> m_propertyNameToColInfoDict = new Dictionary<string, ColumnInfo>();

        // Save temporary information of current selected cell before changed
        private CellEndEditEventArgs m_e;

        // If clicked the OK button, set this variable to true, otherwise variable = false
        private bool m_OKButtonClicked;

        #endregion

	    #region Public Members

        // Custom delegate for an imort validation form
        public delegate void ImportValidationFormClosedEventHandler(object sender, EventArgs e);

        // Event when changed validation form
        public event ImportValidationFormClosedEventHandler OnImportValidationFormClosed;

        /// <summary>
        /// Get private member m_isValid
        /// </summary>
        public bool IsValid
        {
            // True only after a ValidateAll pass in which no check cleared it; CloseLogic forces
            // it back to false at the end of every close.
            get { return m_isValid; }
        }

        /// <summary>
        /// Get the workbook view
        /// </summary>
        /// <returns>SpreadsheetGear.WorkbookView</returns>
        public WorkbookView GetWorkbookView()
        {
            // Returns the live control itself, so any change a caller makes through it shows in
            // this form.
            return workbookViewDataGrid;
        }

        /// <summary>
        /// Get the validation datagridview
        /// </summary>
        /// <returns>Krypton.Toolkit.KryptonDataGridView</returns>
        public KryptonDataGridView GetValidationDataGridView()
        {
            return kryptonDataGridViewValidation;
        }

        /// <summary>
        /// Get the action button
        /// </summary>
        /// <returns>Krypton.Toolkit.KryptonButton</returns>
        public KryptonButton GetActionButton()
        {
            return kryptonButtonAction;
        }

        /// <summary>
        /// Get the cancel button
        /// </summary>
        /// <returns>Krypton.Toolkit.KryptonButton</returns>
        public KryptonButton GetCancelButton()
        {
            return kryptonButtonCancel;
        }

        /// <summary>
        /// Get or set the validation action
        /// </summary>
        public ValidationAction ValidationAction
        {
            get 
            { return m_validationAction; }
            set 
            {
                m_validationAction = value;
                kryptonLabelValidationErrorCorrection.Text = GlobalDefinitions.ValidationActionString[m_validationAction];
                // Only OK and Normalize show the action button. In the other states the user
                // corrects the sheet directly, although ButtonActionClicked still handles them
                // when it is called from code.
                if (m_validationAction == ValidationAction.OK || m_validationAction == ValidationAction.Normalize)
                {
                    kryptonButtonAction.Text = GlobalDefinitions.ValidationActionString[m_validationAction];
                    kryptonButtonAction.Visible = true;
                }
                else
                {
                    kryptonButtonAction.Visible = false;
                }
            }
        }

        /// <summary>
        /// Show the dialog
        /// </summary>
        public void ShowDialog()
        {
            // Declared without override or new, so this hides Form.ShowDialog and a caller holding
            // a plain Form reference skips this owner check. With owner ApplicationOwner.EvroRix
            // the form is modal; otherwise it only becomes visible and the caller keeps running.
            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
            {
                base.ShowDialog();
            }
            else
            {
                this.Visible = true;
            }
        }

        /// <summary>
        /// Get or set import file name
        /// </summary>
        public string ImportFileName
        {
            get { return m_importFileName; }
            set 
            { 
                // The two sources exclude each other: each setter blanks the other, and
                // RunValidate decides the branch by whether the file name is empty.
                m_importFileName = value;
                m_importDataTable = null;
                // Validation runs inside the setter, so assigning the same name again reloads the
                // workbook and validates it again.
                RunValidate();
            }
        }

        /// <summary>
        /// Get or set a data table
        /// </summary>
        public System.Data.DataTable ImportDataTable
        {
            get { return m_importDataTable; }
            set
            {
                m_importDataTable = value;
                // An empty file name sends RunValidate to the DataTable overload.
                // BuildIdToRowIndexDict also looks up the Id column in the table whenever
                // m_importDataTable is not null.
                m_importFileName = string.Empty;
                RunValidate();  
            }
        }

        /// <summary>
        /// Get or set dialog result
        /// </summary>
        public DialogResult DialogResult
        {
            // Hides Form.DialogResult: the value lives only in m_dr, so setting it does not close
            // the form as the base property does for a modal form. GenerateImportSource,
            // CloseLogic and ResetAllVariables write it.
            get { return m_dr; }
            set { m_dr = value; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Constructor for the Import Validation Form.
        /// </summary>
        public ImportValidationForm()
        {
            // The icon is set before InitializeComponent and again afterwards, so the one from
            // ApplicationResource is the one that stays.
            this.Icon = Properties.Resources.MainIcon;
            InitializeComponent();
            // Must follow InitializeComponent, because the ValidationAction setter writes to the
            // label and the action button.
            SetDefaultValues();
            this.Icon = (System.Drawing.Icon)ApplicationSpace.ApplicationResource.GetObject("MainIcon");
        }

        #endregion

        #region Private Logic

        #region Initialize and Clear Values

        // Set all fields to their default values
        private void SetDefaultValues()
        {
            // Goes through the property rather than the field, so the label text is set and the
            // action button hidden as well.
            ValidationAction = ValidationAction.None;
            // The tables must exist before the grid is bound below and before any validation adds
            // rows.
            CreateDataTables();
            EnableDisableControls();
            // Binds the empty header table; DataBindingComplete then hides its Coordinates and
            // CellInfo columns.
            kryptonDataGridViewValidation.DataSource = m_headerTable;
            m_skippedColumnNameList.Clear();
            m_columnNameToDeleteList.Clear();
        }

        // Create Data Table Containers
        private void CreateDataTables()
        {
            CreateValidationDataTables();
            CreatePropertyTable();
        }

        // Structure the data tables
        private void CreateValidationDataTables()
        {
            m_headerTable = new System.Data.DataTable();
            m_dataTable = new System.Data.DataTable();
            m_normalizationTable = new System.Data.DataTable();

            // All three issue tables use this schema. Coordinates holds the cell address that
            // JumpToColumn, FixHeaders and Normalize use, and CellInfo holds the
            // SpreadSheetGearCellInfo behind the row.
            m_headerTable.Columns.Add("Coordinates", typeof(string));
            m_headerTable.Columns.Add("Value", typeof(string));
            m_headerTable.Columns.Add("Error Detail", typeof(string));
            m_headerTable.Columns.Add("Suggested Fix", typeof(string));
            m_headerTable.Columns.Add("CellInfo", typeof(SpreadSheetGearCellInfo));
            // With Coordinates as the primary key, a second row with the same address in one table
            // throws ConstraintException. Rows with an empty address, such as a missing required
            // column or a caught exception, all count as the same key.
            m_headerTable.PrimaryKey = new DataColumn[] { m_headerTable.Columns["Coordinates"] };

            // Clone copies the schema and the primary key but no rows, so the data and
            // normalization tables match the header table exactly.
            m_dataTable = m_headerTable.Clone();
            m_normalizationTable = m_headerTable.Clone();
        }

        // Create the extended property table
        private void CreatePropertyTable()
        {
            m_propertyTable = new System.Data.DataTable();
            // With CaseSensitive on, the Name key treats "Cost" and "cost" as two different
            // properties.
            m_propertyTable.CaseSensitive = true;
            m_propertyTable.TableName = "Properties";
            m_propertyTable.Columns.Add("Name", typeof(string));
            m_propertyTable.Columns.Add("Group Name", typeof(string));
            m_propertyTable.Columns.Add("Group Number", typeof(int));
            m_propertyTable.Columns.Add("Input Name Reference", typeof(string));
            m_propertyTable.Columns.Add("Output Name Reference", typeof(string));
            m_propertyTable.Columns.Add("ValueType", typeof(string));
            m_propertyTable.Columns.Add("DataUnit", typeof(string));
            // Name is the primary key, so two headers in one pass that parse to the same property
            // name make ValidateColumnHeaders throw ConstraintException when it adds rows.
            m_propertyTable.PrimaryKey = new DataColumn[] { m_propertyTable.Columns["Name"] };
        }

        // Remove all data table records
        private void ClearDataTables()
        {
            // Removes rows only; schemas stay, and the grid stays bound to whichever table it
            // already showed until UpdateDataSource rebinds it.
            m_headerTable.Clear();
            m_dataTable.Clear();
            m_normalizationTable.Clear();
            m_propertyTable.Clear();
        }

        // Enable/Disable Controls
        private void EnableDisableControls()
        {
            // Toggles only the issue grid and the title label; the ValidationAction setter
            // controls the action button.
            if (m_isValid)
            {
                kryptonDataGridViewValidation.Visible = false;
                kryptonLabelValidationErrorCorrection.Visible = false;
            }
            else
            {
                kryptonDataGridViewValidation.Visible = true;
                kryptonLabelValidationErrorCorrection.Visible = true;
            }
        }
        #endregion

        #region Data Parsing
        /// <summary>
        /// Run validation
        /// </summary>
        private void RunValidate()
        {
            // Nothing to load into if the view has not been created.
            if (workbookViewDataGrid == null)
            {
                return;
            }

            // Neither source is set, e.g. after ImportFileName was assigned an empty string (its
            // setter also nulls the table), so nothing is loaded.
            if (string.IsNullOrEmpty(m_importFileName) && m_importDataTable == null)
            {
                return;
            }

            try
            {
                // Tests the name rather than the table; because the setters clear each other, only
                // one source can be present here.
                if (m_importFileName != string.Empty)   // import
                {
                    SetActiveWorkbookAndRequiredWorksheets(m_importFileName);
                }
                else   // used to refresh the spreadsheet when properties changed or unsaved changes reverted
                {
                    SetActiveWorkbookAndRequiredWorksheets(m_importDataTable);
                }

                // Rows at this point come from the loader, which reports a missing Cost Objects
                // sheet or a bad header region and locks the sheet. ValidateAll is skipped so the
                // user sees that error on a read-only sheet.
                if (m_headerTable.Rows.Count > 0)
                {
                    ValidationAction = ValidationAction.FixHeaders;
                    m_isValid = false;
                    UpdateDataSource();
                    EnableDisableControls();
                }
                else
                {
                    // firstTime=true keeps ValidateDefinition from reporting InvalidEBY headers;
                    // validations triggered later by edits and fixes pass false.
                    ValidateAll(true);
                }
            }
            catch (Exception ex)
            {
                // Any exception from loading or validating, such as a file that cannot be opened
                // or "Missing Id Column!" from BuildIdToRowIndexDict, becomes one header row with
                // an empty address.
                m_isValid = false;
                m_headerTable.Rows.Add(string.Empty, string.Empty, ex.Message, "Please follow the instruction to fix your file first, then reimport it.", null);
                // This path calls neither UpdateDataSource nor EnableDisableControls, so the grid
                // keeps its current data source and visibility.
                ValidationAction = ValidationAction.FixHeaders;
            }
        }

        // Refresh the selected workbook and reset the ActiveWorksheet
        private void SetActiveWorkbookAndRequiredWorksheets(string excelFileName)
        {
            // GetLock/ReleaseLock surround all workbook access here, and the finally releases the
            // lock even on the early returns below.
            workbookViewDataGrid.GetLock();
            try
            {
                // Cleared first so that a workbook without a Cost Objects sheet does not leave
                // this pointing into the previous workbook.
                m_costObjectsWS = null;
                // Opens the file with the current culture, so its text and numbers are read under
                // that culture's settings.
                var wb = Factory.GetWorkbook(excelFileName, System.Globalization.CultureInfo.CurrentCulture);
                workbookViewDataGrid.ActiveWorkbook = wb;

                // On a match, AdjustWorksheets sets m_costObjectsWS and hides every other sheet.
                if (CheckCostObjectsWorksheetExists())
                {
                    AdjustWorksheets();
                }
                else    // without cost object worksheet
                {
                    m_headerTable.Rows.Add(new object[] { workbookViewDataGrid.ActiveWorksheet.Cells[0, 0].Address, 
                        workbookViewDataGrid.ActiveWorksheet.Name, "Missing 'Cost Objects' Worksheet", 
                        "The validation form is locked. Please add a 'Cost Objects' worksheet to this file and then reimport it.", null });
                    // The sheet becomes read-only: LockWholeSheet locks every used cell and turns
                    // protection on, so CellBeginEdit turns down every edit.
                    LockWholeSheet(workbookViewDataGrid.ActiveWorksheet);
                    return;
                }

                if (!CheckCurrentRegion())    // when costobject worksheet is new created, or the current region is not started at 'A1'
                {
                    m_headerTable.Rows.Add(new object[] { workbookViewDataGrid.ActiveWorksheet.Cells[0, 0].Address, string.Empty,
                        "The header row must be the first row containing contiguous non-empty cells, starting from the leftmost!", 
                        "The validation form is locked. Please fix the file and reimport it.", null });
                    LockWholeSheet(workbookViewDataGrid.ActiveWorksheet);
                    return;
                }

                // Must run before BuildIdToRowIndexDict, which throws when there is no Id header.
                // A file without one gets a new Id column at A with one Guid per data row.
                CreateIdColumnIfNeeded(m_costObjectsWS.Cells.CurrentRegion);
                BuildIdToRowIndexDict();
                // AutoFitColumns also hides the Id column, so widths are fitted before the column
                // is hidden.
                AutoFitColumns();
                HideIdColumn();
                // startFromHeader=true recolors the header row: reserved names stay locked and
                // gray, the others are unlocked and black, and every data row is locked.
                LockCellsInSheet(m_costObjectsWS, true);
                workbookViewDataGrid.ActiveWorksheet = m_costObjectsWS;
            }
            finally
            {
                workbookViewDataGrid.ReleaseLock();
            }
        }

        // Build up the new work sheet based on the data table
        private void SetActiveWorkbookAndRequiredWorksheets(System.Data.DataTable dataTable)
        {
            workbookViewDataGrid.GetLock();
            try
            {
                m_costObjectsWS = null;
                // Creates a fresh workbook and takes its default first sheet by the name "Sheet1".
                var wb = Factory.GetWorkbook(System.Globalization.CultureInfo.CurrentCulture);
                m_costObjectsWS = wb.Worksheets["Sheet1"];

                // The sheet takes the table's name, so the Cost Objects check below passes only if
                // TableName, trimmed, equals "Cost Objects" ignoring case.
                m_costObjectsWS.Name = dataTable.TableName;
                // SetDataFlags.None writes the column names into row 0 and the table rows below
                // them, starting at A1.
                m_costObjectsWS.Cells["A1"].CopyFromDataTable(dataTable, SetDataFlags.None);

                workbookViewDataGrid.ActiveWorkbook = wb;

                if (CheckCostObjectsWorksheetExists())
                {
                    AdjustWorksheets();
                }
                else    // without cost object worksheet
                {
                    // Same report as for a file import, but for the rebuilt sheet and without the
                    // wording about a locked form.
                    m_headerTable.Rows.Add(m_costObjectsWS.Cells[0,0].Address, m_costObjectsWS.Name,
                        "Missing 'Cost Objects' Worksheet", "Please add a 'Cost Objects' worksheet to this file and then reimport it.", null);
                    LockWholeSheet(m_costObjectsWS);
                    return;
                }

                // Neither CreateIdColumnIfNeeded nor CheckCurrentRegion runs here: the table must
                // bring its own "Id" column, which BuildIdToRowIndexDict finds by DataTable column
                // index.
                BuildIdToRowIndexDict();
                AutoFitColumns();
                HideIdColumn();
                LockCellsInSheet(m_costObjectsWS, true);
                workbookViewDataGrid.ActiveWorksheet = m_costObjectsWS;
            }
            finally
            {
                workbookViewDataGrid.ReleaseLock();
            }
        }

        // Adjust the current region columns to have proper widths for data viewing.
        private void AutoFitColumns()
        {
            // Wrapping is turned off before AutoFit so that widths follow the single-line text.
            m_costObjectsWS.Cells.CurrentRegion.WrapText = false;
            m_costObjectsWS.Cells.CurrentRegion.EntireColumn.AutoFit();
            HideIdColumn();
        }

        // Ensures there is nothing to the right of the header row.
        private bool CheckCurrentRegion()
        {
            // The region is what the code treats as the table, and the used range is everything on
            // the sheet that holds content; the checks below compare the two.
            var currentRegion = m_costObjectsWS.Cells.CurrentRegion;
            var usedRange = m_costObjectsWS.UsedRange;

            // header must be placed in first row
            if(currentRegion.Row != 0 || currentRegion.Column != 0)
            {
                return false;
            }

            // header must be placed in first row
            if (usedRange.Row != 0 || usedRange.Column != 0)
            {
                return false;
            }

            // there must be no data existing outside current region
            if (usedRange.ColumnCount > currentRegion.ColumnCount)
            {
                // Only the header row to the right of the region is scanned. Example: region
                // A1:D10 and used range A1:F10 scan E1:F1, and any non-empty cell there fails the
                // check; values further down in E or F do not.
                foreach (IRange c in m_costObjectsWS.Cells[0, currentRegion.ColumnCount, 0, usedRange.ColumnCount-1].Cells)
                {
                    if (c.Value != null && c.Value.ToString() != string.Empty)
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        // Checks if Cost Objects Worksheet Exists
        private bool CheckCostObjectsWorksheetExists()
        {
            // Match ignores case and surrounding spaces, so " cost objects " counts;
            // AdjustWorksheets then renames the sheet to the exact "Cost Objects".
            bool costObjectsExists = false;
            foreach (IWorksheet sheet in workbookViewDataGrid.ActiveWorkbook.Worksheets)
            {
                if (string.Compare(sheet.Name.Trim(), "Cost Objects", true) == 0)
                {
                    costObjectsExists = true;
                    break;
                }
            }
            return costObjectsExists;
        }

        // Adjust worksheets, cost objects worksheet moved to the front, and no other worksheets hidden.
        private void AdjustWorksheets()
        {
            // Every matching sheet reassigns m_costObjectsWS, so when several match the last one
            // wins; every non-matching sheet is hidden.
            foreach (IWorksheet sheet in workbookViewDataGrid.ActiveWorkbook.Worksheets)
            {
                if (string.Compare(sheet.Name.Trim(), "Cost Objects", true) == 0)
                {
                    // The exact name matters because GenerateImportSource passes "Cost Objects" by
                    // name to GetDataTableFromSpreadSheetGear.
                    sheet.Name = "Cost Objects";
                    sheet.Visible = SheetVisibility.Visible;
                    m_costObjectsWS = sheet;
                    m_costObjectsWS.Cells.Columns.AutoFit();
                }
                else
                {
                    sheet.Visible = SheetVisibility.Hidden;
                }
            }
        }

        /// <summary>
        /// Lock cells if related column name is reserved and update project model if needed
        /// </summary>
        private void LockCellsInSheet(IWorksheet worksheet, bool startFromHeader)
        {
            workbookViewDataGrid.GetLock();
            try
            {
                // An already protected sheet is left exactly as it is. Callers that need the
                // header recolored unprotect it first, which MassageData, Normalize and
                // UpdateDataGrid do through UnlockCellsInSheet.
                if (worksheet.ProtectContents)
                {
                    return;
                }

                var rowCount = worksheet.Cells.CurrentRegion.RowCount;
                var columnCount = worksheet.Cells.CurrentRegion.ColumnCount;

                // set locked/gray-colored cells for reserved properties
                var startRow = 0;
                // false leaves the header row's locks and colors untouched; the normalization
                // paths use it after the header state has already been set.
                if (startFromHeader == false)
                {
                    startRow = 1;
                }
                // skip header row or not. If from header, can change gray or black color cells
                if (startRow == 0)
                {
                    for (int columnIndex = 0; columnIndex < columnCount; columnIndex++)
                    {
                        var cell = worksheet.Cells[startRow, columnIndex];
                        // ImportEngine decides which names are reserved. Those headers stay locked
                        // and gray-italic; any other header is unlocked and black so the user can
                        // correct it.
                        if (ApplicationSpace.ImportEngine.IsReservedColumnName(cell.Text))
                        {
                            cell.Locked = true;
                            cell.Font.Color = Colors.Gray;
                            cell.Font.Italic = true;
                        }
                        else
                        {
                            // not all cells should be locked if successfully unlocked
                            cell.Locked = false;
                            cell.Font.Color = Colors.Black;
                            cell.Font.Italic = false;
                        }
                    }
                }

                // all data rows gray
                var range = worksheet.Cells.Range[1, 0, rowCount-1, columnCount];
                // Row 0 is the header, so rows 1 to rowCount-1 are the data rows; e.g. a 10-row
                // region grays rows 1 to 9.
                range.Font.Color = Colors.Gray;
                range.Font.Italic = true;

                // entire sheet locked
                range.Locked = true;

                // Lock flags only take effect under protection; CellBeginEdit also checks Locked
                // on its own.
                worksheet.ProtectContents = true;
            }
            finally
            {
                workbookViewDataGrid.ReleaseLock();
            }
        }

        /// <summary>
        /// Unlocks all the cells in a given worksheet.
        /// </summary>
        /// <param name="worksheet">IWorksheet object to unlock</param>
        private void UnlockCellsInSheet(IWorksheet worksheet)
        {
            workbookViewDataGrid.GetLock();
            try
            {
                var rowCount = worksheet.Cells.CurrentRegion.RowCount;
                var columnCount = worksheet.Cells.CurrentRegion.ColumnCount;

                // Protection goes off before the lock flags change, and only the data rows are
                // unlocked; the header row keeps its flags.
                worksheet.ProtectContents = false;
                // Example: a region of 10 rows and 4 columns unlocks rows 1 to 9 in columns 0 to
                // 3.
                worksheet.Cells[1, 0, rowCount - 1, columnCount-1].Locked = false;
            }
            finally
            {
                workbookViewDataGrid.ReleaseLock();
            }
        }

        /// <summary>
        /// Move UNC info to column header if needed
        /// </summary>
        private bool ChangeColumnUNCSameAsExistingProject(IRange range)
        {
            // For each header, compares its parsed ColumnInfo with the project's column of the
            // same name. Same kind: a numeric-to-numeric type change updates the temp containers;
            // any other type mismatch records an error and returns false. Otherwise a difference
            // in currency country, year or language, software-size language, or plain unit queues
            // every non-null data value into TempNormalizeDict, and the unlocked header is
            // relabeled with the project's units and locked. Different kind or no project column:
            // only a missing currency base year is filled in.
            for (int i = 0; i < range.ColumnCount; i++)
            {
                var cell = range.Cells[0, i];
                var originalColumnName = cell.Text;
                ColumnInfo columnInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(originalColumnName);
                // The lower-cased name is the TempNormalizeDict key, matching the lookups in
                // Normalize, UpdateDataGrid and UpdateDataGridColumn.
                var columnName = columnInfo.Name.ToLower();

                ColumnInfo existingColInfo = ApplicationSpace.Workspace.Project.GetColumnInfoByColumnName(columnInfo.Name);
                // merge needed
                if (existingColInfo != null)
                {
                    if (existingColInfo.UnitConversion.Kind == columnInfo.UnitConversion.Kind)
                    {
                        bool updateNeeded = false;
                        if (existingColInfo.UnitConversion.ValueTypeShortName != columnInfo.UnitConversion.ValueTypeShortName)
                        {
                            if (ApplicationSpace.Workspace.DataTypes.IsNumericType(existingColInfo.UnitConversion.ValueTypeShortName)
                                && ApplicationSpace.Workspace.DataTypes.IsNumericType(columnInfo.UnitConversion.ValueTypeShortName))
                            {
                                // Numeric types can be converted into each other, so the project's
                                // ColumnInfo is pushed into the temp containers; updateNeeded
                                // stays false and no values are queued.
                                UpdateTempContainersAndModel(columnInfo.Name, existingColInfo);
                            }
                            else    // can't update incompatible data type
                            {
                                var errorMsg = $"Same column \"{columnInfo.Name}\" exists in both this import and existing project, but have inconvertible data type. " +
                                    $"This Import: \"{columnInfo.UnitConversion.ValueTypeShortName}\" " +
                                    $"Existing Project: \"{existingColInfo.UnitConversion.ValueTypeShortName}\" " +
                                    "The validation form is locked.";
                                m_headerTable.Rows.Add(cell.Address, originalColumnName, errorMsg, "Please fix your file to have the same data type as the one used in the project, then reimport it.", null);
                                ValidationAction = ValidationAction.FixHeaders;
                                m_isValid = false;
                                // Stops at the first incompatible column; ValidateAll then calls
                                // NeedUserManuallyFixFile, which locks the whole sheet.
                                return false;   // merge failed
                            }
                        }
                        else if (ApplicationSpace.Workspace.DataTypes.IsCurrency(columnInfo.UnitConversion.ValueTypeShortName))
                        {
                            // A currency header without a base year takes the current one before
                            // comparing, so it matches a project column whose base year falls in
                            // the current year.
                            if (columnInfo.UnitConversion.EconomicBaseYear == DateTime.MinValue)
                            {
                                columnInfo.UnitConversion.EconomicBaseYear = DateTime.Now;    // use current year if no EBY
                            }

                            // Only the Year parts of the base-year dates are compared, so two
                            // dates in the same calendar year count as equal.
                            if (columnInfo.UnitConversion.CountryCode != existingColInfo.UnitConversion.CountryCode
                                || columnInfo.UnitConversion.EconomicBaseYear.Year != existingColInfo.UnitConversion.EconomicBaseYear.Year
                                || columnInfo.UnitConversion.SoftwareLanguageId != existingColInfo.UnitConversion.SoftwareLanguageId)
                            {
                                updateNeeded = true;
                            }
                        }
                        else if (ApplicationSpace.Workspace.DataTypes.IsSoftwareSize(columnInfo.UnitConversion.ValueTypeShortName))
                        {
                            if (columnInfo.UnitConversion.SoftwareLanguageId != existingColInfo.UnitConversion.SoftwareLanguageId)
                            {
                                updateNeeded = true;
                            }
                        }
                        else if (columnInfo.UnitConversion.Unit != existingColInfo.UnitConversion.Unit)
                        {
                            // Any other type compares units only; e.g. a length column in ft
                            // against a project column in m queues conversions for every non-null
                            // value.
                            updateNeeded = true;
                        }

                        if (updateNeeded)
                        {
                            // update values
                            for (int rowIndex = 1; rowIndex < m_costObjectsWS.Cells.CurrentRegion.RowCount; rowIndex++)
                            {
                                // Row 0 is the header; each data row with a value gets an entry
                                // keyed by the Guid in column 0 of that row.
                                var cellValue = m_costObjectsWS.Cells[rowIndex, i].Value;
                                if (cellValue != null)
                                {
                                    // Each row gets its own UnitConversion holding the imported
                                    // column's unit info and the raw cell value; Normalize later
                                    // converts from it.
                                    UnitConversion newUNC = new UnitConversion();
                                    newUNC.ValueTypeShortName = columnInfo.UnitConversion.ValueTypeShortName;
                                    newUNC.FullUnit = columnInfo.UnitConversion.FullUnit;
                                    newUNC.Unit = columnInfo.UnitConversion.Unit;
                                    newUNC.CountryCode = columnInfo.UnitConversion.CountryCode;
                                    newUNC.EconomicBaseYear = columnInfo.UnitConversion.EconomicBaseYear;
                                    newUNC.SoftwareLanguageId = columnInfo.UnitConversion.SoftwareLanguageId;
                                    newUNC.Kind = columnInfo.UnitConversion.Kind;
                                    newUNC.Value = cellValue;

                                    // Column 0 is taken to hold the Id Guid string; any other text
                                    // there makes the Guid constructor throw FormatException.
                                    Guid id = new Guid(m_costObjectsWS.Cells[rowIndex, 0].Value.ToString());
                                    // An existing entry for the same object is kept, so a value
                                    // queued earlier in the pass, such as one from MergeColumns,
                                    // takes precedence.
                                    if (ApplicationSpace.Workspace.Project.TempNormalizeDict.ContainsKey(columnName))
                                    {
                                        if (!ApplicationSpace.Workspace.Project.TempNormalizeDict[columnName].ContainsKey(id))
                                        {
                                            ApplicationSpace.Workspace.Project.TempNormalizeDict[columnName].Add(id, newUNC);
                                        }
                                    }
                                    else
                                    {
                                        Dictionary<Guid, UnitConversion> normalizedDict = new Dictionary<Guid, UnitConversion>();
                                        normalizedDict.Add(id, newUNC);
                                        ApplicationSpace.Workspace.Project.TempNormalizeDict.Add(columnName, normalizedDict);
                                    }
                                }
                            }
                        }

                        // Only unlocked headers are relabeled and locked; a header locked in an
                        // earlier pass keeps its text, so later passes leave it alone.
                        if (!cell.Locked)
                        {
                            // The header now shows the project's units while the queued entries
                            // keep the file's units, which is the direction Normalize converts in:
                            // from the queued unit to the header's unit.
                            cell.Value = ApplicationSpace.Workspace.ContructColumnNameWithUNCInfo(
                                columnInfo.Name, existingColInfo.UnitConversion);
                            cell.Locked = true;
                            ChangeCellColor(cell);
                        }
                    }
                    else    // different kind
                    {
                        // A different kind means no merge with the project column; only the base
                        // year is filled in and the header locked.
                        CreateEBYIfMissing(cell, columnInfo);
                        if (!cell.Locked)
                        {
                            cell.Locked = true;
                            ChangeCellColor(cell);
                        }
                    }
                }
                else  // no merge
                {
                    CreateEBYIfMissing(cell, columnInfo);
                }
            }
            return true;    // merge succeeded
        }

        /// <summary>
        /// Create year of current date if missing EBY
        /// </summary>
        private void CreateEBYIfMissing(IRange cell, ColumnInfo columnInfo)
        {
            // Acts only on currency columns whose base year is unset, that is, equal to
            // DateTime.MinValue.
            if (ApplicationSpace.Workspace.DataTypes.IsCurrency(columnInfo.UnitConversion.ValueTypeShortName) &&
                columnInfo.UnitConversion.EconomicBaseYear == DateTime.MinValue)
            {
                // The header text is rebuilt with the current year so that the sheet and later
                // parses of it agree on the base year.
                columnInfo.UnitConversion.EconomicBaseYear = DateTime.Now;    // use current year if no EBY
                columnInfo.FullName = ApplicationSpace.Workspace.ContructColumnNameWithUNCInfo(columnInfo.Name, columnInfo.UnitConversion);
                cell.Value = columnInfo.FullName;

                // The long-name dictionaries are keyed by the lower-cased unmangled name;
                // TempMangledColumnNameColInfos, below, uses the lower-cased mangled name.
                string unMangledName = ApplicationSpace.Workspace.Project.GetUnMangledColumnName(columnInfo.Name, true).ToLower();
                if (unMangledName == null)
                {
                    throw new Exception("Invalid column Name!!!");
                }
                // Kind picks the dictionary: Undefined goes to inputs, Metric to outputs, and
                // every other kind to attributes. Entries that already exist are replaced, and no
                // new entry is added.
                if (columnInfo.UnitConversion.Kind == Kind.Undefined)
                {
                    if (ApplicationSpace.Workspace.Project.TempInputLongNameLowerCaseColInfos.ContainsKey(unMangledName))
                    {
                        ApplicationSpace.Workspace.Project.TempInputLongNameLowerCaseColInfos[unMangledName] = columnInfo.Copy();
                    }
                }
                else if (columnInfo.UnitConversion.Kind == Kind.Metric)
                {
                    if (ApplicationSpace.Workspace.Project.TempOutputLongNameLowerCaseColInfos.ContainsKey(unMangledName))
                    {
                        ApplicationSpace.Workspace.Project.TempOutputLongNameLowerCaseColInfos[unMangledName] = columnInfo.Copy();
                    }
                }
                else
                {
                    if (ApplicationSpace.Workspace.Project.TempAttributeLongNameLowerCaseColInfos.ContainsKey(unMangledName))
                    {
                        ApplicationSpace.Workspace.Project.TempAttributeLongNameLowerCaseColInfos[unMangledName] = columnInfo.Copy();
                    }
                }

                if (ApplicationSpace.Workspace.Project.TempMangledColumnNameColInfos.ContainsKey(columnInfo.Name.ToLower()))
                {
                    ApplicationSpace.Workspace.Project.TempMangledColumnNameColInfos[columnInfo.Name.ToLower()] = columnInfo.Copy();
                }
            }
        }

        /// <summary>
        /// Update model dictionaries
        /// </summary>
        private void UpdateTempContainersAndModel(string mangledPropertyName, ColumnInfo destColumnInfo)     // colName could be the originnal column name or merged column name
        {
            // 1. update the temp long name column info dictionaries
            string unMangledName = ApplicationSpace.Workspace.Project.GetUnMangledColumnName(mangledPropertyName, true);
            // Long-name dictionaries are keyed by the lower-cased unmangled name, while the
            // mangled-name and normalization dictionaries use the lower-cased mangledPropertyName.
            string unMangledNameLower = unMangledName.ToLower();
            string mangledNameLower = mangledPropertyName.ToLower();

            // Undefined and CalibratedInput both count as inputs. Only existing keys are replaced,
            // so a name the temp containers do not know is skipped in steps 1 and 2.
            if (destColumnInfo.UnitConversion.Kind == Kind.Undefined ||
                destColumnInfo.UnitConversion.Kind == Kind.CalibratedInput)
            {
                if (ApplicationSpace.Workspace.Project.TempInputLongNameLowerCaseColInfos.ContainsKey(unMangledNameLower))
                {
                    ApplicationSpace.Workspace.Project.TempInputLongNameLowerCaseColInfos[unMangledNameLower] = destColumnInfo.Copy();
                }
            }
            else if (destColumnInfo.UnitConversion.Kind == Kind.Metric)
            {
                if (ApplicationSpace.Workspace.Project.TempOutputLongNameLowerCaseColInfos.ContainsKey(unMangledNameLower))
                {
                    ApplicationSpace.Workspace.Project.TempOutputLongNameLowerCaseColInfos[unMangledNameLower] = destColumnInfo.Copy();
                }
            }
            else
            {
                if (ApplicationSpace.Workspace.Project.TempAttributeLongNameLowerCaseColInfos.ContainsKey(unMangledNameLower))
                {
                    ApplicationSpace.Workspace.Project.TempAttributeLongNameLowerCaseColInfos[unMangledNameLower] = destColumnInfo.Copy();
                }
            }

            // 2. update TempMangledColumnNameColInfos
            if (ApplicationSpace.Workspace.Project.TempMangledColumnNameColInfos.ContainsKey(mangledNameLower))
            {
                ApplicationSpace.Workspace.Project.TempMangledColumnNameColInfos[mangledNameLower] = destColumnInfo.Copy();
            }

            // 3. update cost objects
            ApplicationSpace.Workspace.UpdateDataTypeInCostObjects(ApplicationSpace.Workspace.Project.TempCostObjects,
                unMangledName, destColumnInfo);

            // 4. update TempNormalizeDict
            if (ApplicationSpace.Workspace.Project.TempNormalizeDict.ContainsKey(mangledNameLower))
            {
                // Every queued object of this column gets a copy of the destination UnitConversion
                // in place of its entry.
                Dictionary<Guid, UnitConversion> normalizedDict = ApplicationSpace.Workspace.Project.TempNormalizeDict[mangledNameLower];
                // The keys are copied into a list first, so the loop does not enumerate the
                // dictionary it writes to.
                List<Guid> objIdList = new List<Guid>(normalizedDict.Keys);
                foreach (Guid objId in objIdList)
                {
                    normalizedDict[objId] = destColumnInfo.UnitConversion.Copy();
                }
            }
        }

        /// <summary>
        /// Process cells when changed dependency kind
        /// </summary>
        private void KindChanged(IRange columnHeader, ColumnInfo existingColInfo, ColumnInfo destColInfo)
        {
            // Runs only when an edited header's kind differs from the kind captured in
            // CellBeginEdit; destColumnNameLower keys the long-name dictionaries.
            var destColumnName = ApplicationSpace.Workspace.Project.GetUnMangledColumnName(destColInfo.Name, true);
            var destColumnNameLower = destColumnName.ToLower();

            if (existingColInfo != null)
            {
                if (destColInfo.UnitConversion.Kind != existingColInfo.UnitConversion.Kind)
                {
                    // check if destColumn exists already
                    bool destColumnExists = false;
                    // The target kind already has a column of this name, e.g. changing a column to
                    // Metric while a Metric column with the same name exists. Moving it would
                    // create a duplicate, so only an error row is added.
                    if (destColInfo.UnitConversion.Kind == Kind.Undefined &&
                        ApplicationSpace.Workspace.Project.TempInputLongNameLowerCaseColInfos.ContainsKey(destColumnNameLower))
                    {
                        destColumnExists = true;
                    }
                    else if (destColInfo.UnitConversion.Kind == Kind.Metric &&
                        ApplicationSpace.Workspace.Project.TempOutputLongNameLowerCaseColInfos.ContainsKey(destColumnNameLower))
                    {
                        destColumnExists = true;
                    }
                    else if (destColInfo.UnitConversion.Kind == Kind.Attribute &&
                        ApplicationSpace.Workspace.Project.TempAttributeLongNameLowerCaseColInfos.ContainsKey(destColumnNameLower))
                    {
                        destColumnExists = true;
                    }

                    if (destColumnExists)
                    {
                        var errorMsg = $"Same columns \"{destColumnName}\" " +
                            "with the same kind definition exist in this import.";
                        string suggestedFix = "Please change the kind definition.";
                        m_headerTable.Rows.Add(columnHeader.Address, columnHeader.Text, errorMsg, suggestedFix, null);
                        return;
                    }

                    // remove from cost objects
                    RemoveFromCostObjects(ApplicationSpace.Workspace.Project.TempCostObjects, existingColInfo);
                    
                    // update dictionary depending on the kind
                    if (existingColInfo.UnitConversion.Kind == Kind.Undefined || existingColInfo.UnitConversion.Kind == Kind.CalibratedInput)
                    {
                        // By this point RemoveFromCostObjects has stripped the column from every
                        // cost object; now the old kind's dictionary drops the entry so it can be
                        // added under the new kind.
                        ApplicationSpace.Workspace.Project.TempInputLongNameLowerCaseColInfos.Remove(destColumnNameLower);
                    }
                    else if (existingColInfo.UnitConversion.Kind == Kind.Metric)
                    {
                        ApplicationSpace.Workspace.Project.TempOutputLongNameLowerCaseColInfos.Remove(destColumnNameLower);
                    }
                    else
                    {
                        ApplicationSpace.Workspace.Project.TempAttributeLongNameLowerCaseColInfos.Remove(destColumnNameLower);
                    }

                    // updata dictionaries with new kind
                    if (destColInfo.UnitConversion.Kind == Kind.Undefined || destColInfo.UnitConversion.Kind == Kind.CalibratedInput)
                    {
                        // Dictionary.Add throws ArgumentException if the key is already present in
                        // the target dictionary.
                        ApplicationSpace.Workspace.Project.TempInputLongNameLowerCaseColInfos.Add(destColumnNameLower, destColInfo.Copy());
                    }
                    else if (destColInfo.UnitConversion.Kind == Kind.Metric)
                    {
                        ApplicationSpace.Workspace.Project.TempOutputLongNameLowerCaseColInfos.Add(destColumnNameLower, destColInfo.Copy());
                    }
                    else
                    {
                        ApplicationSpace.Workspace.Project.TempAttributeLongNameLowerCaseColInfos.Add(destColumnNameLower, destColInfo.Copy());
                    }

                    // update UNC kind so later we can add this property to proper property container accordingly
                    existingColInfo.UnitConversion.Kind = destColInfo.UnitConversion.Kind;
                    existingColInfo.FullName = destColInfo.FullName;

                    // update UNC kind in normalization dictionary
                    if (ApplicationSpace.Workspace.Project.TempNormalizeDict.ContainsKey(existingColInfo.Name.ToLower()))
                    {
                        foreach (KeyValuePair<Guid, UnitConversion> item in ApplicationSpace.Workspace.Project.TempNormalizeDict[existingColInfo.Name.ToLower()])
                        {
                            item.Value.Kind = destColInfo.UnitConversion.Kind;
                        }
                    }
                }
            }
        }

        // Removed from cost objects
        private void RemoveFromCostObjects(OrderedDictionary costObjects, ColumnInfo existingColInfo)
        {
            // Walks every cost object and removes at most one matching entry from the collection
            // the old kind selects; each inner loop stops right after Remove, so its enumerator
            // does not move on over the changed collection.
            var it = costObjects.GetEnumerator();

            bool isCurrency = ApplicationSpace.Workspace.DataTypes.IsCurrency(existingColInfo.UnitConversion.ValueTypeShortName);

            while (it.MoveNext())
            {
                CostObject co = (CostObject)it.Value;
                if (existingColInfo.UnitConversion.Kind == Kind.Undefined || existingColInfo.UnitConversion.Kind == Kind.CalibratedInput)   // with input/calibratedInput kind
                {
                    var inputIt = co.Inputs.GetEnumerator();
                    while (inputIt.MoveNext())
                    {
                        CostObjectInput input = (CostObjectInput)inputIt.Value;
                        // Inputs and outputs are matched on Name but removed under their ShortName
                        // key.
                        if (input.Name == existingColInfo.Name)
                        {
                            co.Inputs.Remove(input.ShortName);
                            break;
                        }
                    }
                }
                else if (existingColInfo.UnitConversion.Kind == Kind.Metric)   // with metric kind
                {
                    var outputIt = co.Outputs.GetEnumerator();
                    while (outputIt.MoveNext())
                    {
                        CostObjectOutput output = (CostObjectOutput)outputIt.Value;
                        if (output.Name == existingColInfo.Name)
                        {
                            co.Outputs.Remove(output.ShortName);
                            break;
                        }
                    }
                }
                else    // with attribute kind
                {
                    var attrIt = co.Attributes.GetEnumerator();
                    while (attrIt.MoveNext())
                    {
                        CostObjectAttribute attr = (CostObjectAttribute)attrIt.Value;
                        // Attributes hold only an internal name; the display name comes from the
                        // project's AttributeDefinitions entry for it.
                        if (((AttributeDefinition)ApplicationSpace.Workspace.Project.AttributeDefinitions[attr.InternalName]).Name == existingColInfo.Name)
                        {
                            co.Attributes.Remove(attr.InternalName);
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Change cell text color to gray if locked; to black if unlocked
        /// </summary>
        private void ChangeCellColor(IRange cell)
        {
            // A locked cell is formatted with protection briefly off and the previous protection
            // flag restored afterwards; an unlocked cell is formatted directly.
            if (cell.Locked)
            {
                // temporarily unlock the worksheet
                bool protect = cell.Worksheet.ProtectContents;
                if (protect)
                {
                    cell.Worksheet.ProtectContents = false;
                }
                cell.Font.Color = Colors.Gray;
                cell.Font.Italic = true;
                // Restores whatever protection state was there before, off or on.
                cell.Worksheet.ProtectContents = protect;
            }
            else
            {
                cell.Font.Color = Colors.Black;
                cell.Font.Italic = false;
            }
        }

        /// <summary>
        /// Create Id column if needed
        /// </summary>
        private void CreateIdColumnIfNeeded(IRange range)
        {
            // empty table
            if (range.ColumnCount == 0)
            {
                // An empty region has no header row to search.
                return;
            }
            
            // Id column already exists
            if (range[0, 0, 0, range.ColumnCount - 1].Find("Id",  null,  FindLookIn.Values, LookAt.Whole, SearchOrder.ByRows, SearchDirection.Next, false) != null)
            {
                // Whole-cell match with matchCase false, so a header "id" or "ID" also counts as
                // an existing Id column wherever it sits.
                return;
            }

            // insert Id column
            range.Cells["A:A"].Insert();
            // Inserting at column A shifts every column one place to the right, so the new Id
            // lands in column 0, where ChangeColumnUNCSameAsExistingProject and MergeColumns read
            // Guids.
            range.Cells[0, 0].Value = "Id";

            // Example: a 5-row region gets 4 new Guid strings in rows 1 to 4; the header row is
            // skipped.
            for (int i = 1; i < range.RowCount; i++)
            {
                Guid costObjectId = Guid.NewGuid();
                range.Cells[i, 0].Value = costObjectId.ToString();
            }
        }

        /// <summary>
        /// Rename columns, e.g. add unit and/or currency symbol with/without Software language and/or EEY
        /// </summary>
        private void MangleColumnName(IRange range)
        {
            // handle name confliction
            for (int i = 0; i < range.ColumnCount; i++)
            {
                // Every header is registered with the project temp dictionaries before any is
                // renamed, so GetMangledTuple in the second pass sees the whole set.
                var text = range.Cells[0, i].Text;
                ApplicationSpace.Workspace.UpdateProjectTempDictionaries(text);     // result saved in temp containers
            }

            // mangle names
            for (int i = 0; i < range.ColumnCount; i++)
            {
                var cell = range.Cells[0, i];
                var text = cell.Text;

                Tuple<string, string, string> tuple = ApplicationSpace.Workspace.GetMangledTuple(text);
                // A null tuple marks a reserved column. Otherwise Item1 is kept as the original
                // name, Item2 as the mangled key, and Item3 is the new header text.
                if (tuple != null)     // not reserved columns
                {
                    var uncName = tuple.Item1;
                    var mangledName = tuple.Item2;
                    var mangledColumnName = tuple.Item3;
                    // The first mapping wins. GenerateImportSource later looks names up here and
                    // throws KeyNotFoundException for a mangled name that was never recorded.
                    if (!m_mangledNameToOriginalNameDict.ContainsKey(mangledName))
                    {
                        m_mangledNameToOriginalNameDict.Add(mangledName, uncName);
                    }
                    // rename if not locked
                    if (!m_costObjectsWS.ProtectContents || !cell.Locked)
                    {
                        // Renames only when protection is off or the cell is unlocked. MassageData
                        // unprotects the sheet before calling this, so every non-reserved header
                        // is renamed.
                        cell.Value = mangledColumnName;
                    }
                }
            }
        }

        /// <summary>
        /// Massage value data so it matches type parameters in the column name
        /// </summary>
        private bool MassageData(IRange range)
        {
            // Unprotects the sheet, mangles names, gives untyped headers a type inferred from
            // their values, merges columns with the same name and kind, deletes the merged-away
            // columns and autofits. Returns false on an overlapping merge, or when any step
            // throws, after showing the exception message.
            try
            {
                UnlockCellsInSheet(m_costObjectsWS);
                MangleColumnName(range);

                // 1. Add type if NONE
                for (int i = 0; i < range.ColumnCount; i++)
                {
                    var cell = range.Cells[0, i];
                    var text = cell.Text;
                    if (!ApplicationSpace.ImportEngine.IsReservedColumnName(text))
                    {
                        ColumnInfo columnInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(text);
                        bool shouldAddType = true;
                        // if it does not have known valueType
                        if (columnInfo.UnitConversion.ValueTypeShortName == "")
                        {
                            // Each non-empty entry is classified; the first type seen becomes the
                            // column type and any different type cancels typing. Example: 12, 3.5
                            // and "abc" mix double and string, so no type is added; 12 and 3.5
                            // give Number; a column with no entries at all keeps dataType null and
                            // ends up as Text.
                            Type dataType = null;
                            for (int row = 1; row < range.Cells.RowCount; row++)
                            {
                                Type vt = null;
                                string entry = range.Cells[row, i].Entry;
                                double value = 0;
                                DateTime date = DateTime.MinValue;
                                if (entry != string.Empty)
                                {
                                    // Order matters: a numeric string counts as double before
                                    // DateTime.TryParse can claim it, and temporal strings count
                                    // as numbers too.
                                    if (double.TryParse(entry, out value))
                                    {
                                        vt = typeof(double);
                                    }
                                    else if (GlobalDefinitions.IsTemporalDataString(entry))
                                    {
                                        vt = typeof(double);
                                    }
                                    else if (DateTime.TryParse(entry, out date))
                                    {
                                        vt = typeof(DateTime);
                                    }
                                    else
                                    {
                                        vt = typeof(string);
                                    }

                                    if (dataType == null)
                                    {
                                        dataType = vt;
                                    }
                                    else if (dataType != vt)
                                    {
                                        shouldAddType = false; // mixed data type, can't add type
                                        break;
                                    }
                                }
                            }

                            if (shouldAddType)  // add type if NONE
                            {
                                UnitConversion unitConversion = new UnitConversion();
                                if (dataType == typeof(DateTime))
                                {
                                    unitConversion.ValueTypeShortName = "Date";
                                }
                                else if (dataType == typeof(System.Double))
                                {
                                    unitConversion.ValueTypeShortName = "Number";
                                }
                                else    // string as default data type
                                {
                                    unitConversion.ValueTypeShortName = "Text";
                                }
                                unitConversion.Unit = columnInfo.UnitConversion.Unit;
                                unitConversion.FullUnit = columnInfo.UnitConversion.FullUnit;
                                unitConversion.Kind = columnInfo.UnitConversion.Kind;

                                // The header is rewritten with the inferred type, keeping the
                                // parsed unit, full unit and kind.
                                cell.Value = ApplicationSpace.Workspace.ContructColumnNameWithUNCInfo(columnInfo.Name, unitConversion);
                            }
                        }
                    }
                }

                // 2. merge columns
                Dictionary<ColumnAndKindKey, Dictionary<string, ExcelColumnAndUNC>> namedColumnListDict =
                    new Dictionary<ColumnAndKindKey, Dictionary<string, ExcelColumnAndUNC>>();
                // Columns are grouped by lower-cased name plus kind and keyed inside each group by
                // exact header text; two identical header texts make the inner Add throw, which
                // the catch turns into a message and false.
                for (int i = 0; i < range.ColumnCount; i++)
                {
                    var text = range.Cells[0, i].Text;
                    if (!ApplicationSpace.ImportEngine.IsReservedColumnName(text))
                    {
                        ColumnInfo columnInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(text);

                        ColumnAndKindKey key = new ColumnAndKindKey();
                        key.Name = columnInfo.Name.ToLower();
                        key.Kind = columnInfo.UnitConversion.Kind;

                        if (namedColumnListDict.ContainsKey(key))
                        {
                            ExcelColumnAndUNC colAndUnc = new ExcelColumnAndUNC();
                            colAndUnc.ColumnIndex = i;
                            colAndUnc.ColumnName = text;
                            colAndUnc.UNC = columnInfo.UnitConversion.Copy();
                            namedColumnListDict[key].Add(text, colAndUnc);
                        }
                        else
                        {
                            Dictionary<string, ExcelColumnAndUNC> columnAndUncList = new Dictionary<string, ExcelColumnAndUNC>();
                            ExcelColumnAndUNC colAndUnc = new ExcelColumnAndUNC();
                            colAndUnc.ColumnIndex = i;
                            colAndUnc.ColumnName = text;
                            colAndUnc.UNC = columnInfo.UnitConversion.Copy();
                            columnAndUncList.Add(text, colAndUnc);
                            namedColumnListDict.Add(key, columnAndUncList);
                        }
                    }
                }

                foreach (KeyValuePair<ColumnAndKindKey, Dictionary<string, ExcelColumnAndUNC>> pair in namedColumnListDict)
                {
                    Dictionary<string, ExcelColumnAndUNC> existingcolumnToUNCDict = pair.Value;
                    // A group of one needs no merge. One overlapping group stops massaging
                    // entirely, so later groups and deletions are not processed.
                    if (existingcolumnToUNCDict.Count > 1)   // need merge
                    {
                        if (CanMerge(existingcolumnToUNCDict))
                        {
                            MergeColumns(existingcolumnToUNCDict);
                        }
                        else
                        {
                            return false;
                        }
                    }
                }

                // delete column name in list
                foreach (string colName in m_columnNameToDeleteList)
                {
                    // Deletion waits until all merges are done because MergeColumns uses column
                    // indexes captured before any delete, and each delete shifts later columns
                    // left.
                    for (int colIndex = 0; colIndex < m_costObjectsWS.Cells.CurrentRegion.ColumnCount; colIndex++)
                    {
                        // Matches exact header text and deletes only the first matching column for
                        // each listed name.
                        if (m_costObjectsWS.Cells[0, colIndex].Value.ToString() == colName)
                        {
                            m_costObjectsWS.Cells[0, colIndex].EntireColumn.Delete(DeleteShiftDirection.Left);
                            break;
                        }
                    }
                }

                AutoFitColumns();
            }
            catch (Exception ex)
            {
                ApplicationSpace.EvroRixMessageBox.SetDefaultValues();
                ApplicationSpace.EvroRixMessageBox.Show(ex.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Check if these columns can be merged, i.e. no overlap data
        /// </summary>
        /// <param name="existingcolumnToUNCDict">Dict of <curColumnName, UnitConversion> with same mangled column Name</param>
        private bool CanMerge(Dictionary<string, ExcelColumnAndUNC> existingcolumnToUNCDict)
        {
            // Record columns with value used
            var rowCount = m_costObjectsWS.Cells.CurrentRegion.RowCount - 1;
            // One bit per data row (region rows minus the header) records which rows already hold
            // a value from an earlier column of the group. Example: columns B and E both have a
            // value in sheet row 3, so bit 2 is already set when E is scanned and the merge is
            // refused.
            System.Collections.BitArray receptor = new System.Collections.BitArray(rowCount, false);

            List<string> sameNamedColumns = new List<string>();
            foreach (KeyValuePair<string, ExcelColumnAndUNC> pair in existingcolumnToUNCDict)
            {
                sameNamedColumns.Add(pair.Value.ColumnName);
                int columnIndex = pair.Value.ColumnIndex;
                // Reads data rows 1 to rowCount of the column as a two-dimensional array; index i
                // corresponds to sheet row i+1.
                object[,] valueList = (object[,])m_costObjectsWS.Cells[1, columnIndex, rowCount, columnIndex].Value;

                for (int i = 0; i < valueList.GetLength(0); i++)
                {
                    if (valueList[i, 0] != null)
                    {
                        int rowIdx = i + 1;
                        if (receptor[i])
                        {
                            var cellAddress = m_costObjectsWS.Cells[rowIdx, columnIndex].Address;
                            // Lists the columns scanned so far, including the current one, in the
                            // order they appear in the dictionary.
                            var columnNameString = string.Join(",", sameNamedColumns.ToArray());
                            
                            var errorMsg = $"Can't merge columns({columnNameString}) with overlapped values";
                            m_headerTable.Rows.Add(cellAddress, pair.Key, errorMsg, "Please fix your file first, then reimport it.", null);
                            ValidationAction = ValidationAction.FixHeaders;
                            return false;
                        }
                        receptor[i] = true;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Copies and Pastes column data from the old columns to fill the new output column.
        /// </summary>
        /// <param name="existingcolumnToUNCDict">Column and unit conversion dictionary.</param>
        private void MergeColumns(Dictionary<string, ExcelColumnAndUNC> existingcolumnToUNCDict)
        {
            // The first column of the group becomes the anchor. Values from every column, the
            // anchor included, are pasted onto it and queued in a new TempNormalizeDict entry, and
            // each non-anchor column is listed for deletion. Add throws if that lower-cased name
            // already has a queue.
            int anchorColumn = -1;    // used to merge to this column
            foreach (KeyValuePair<string, ExcelColumnAndUNC> pair in existingcolumnToUNCDict)
            {
                ColumnInfo sudoColumnInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(pair.Key);
                string lower = sudoColumnInfo.Name.ToLower();

                int columnIndex = pair.Value.ColumnIndex;
                if (anchorColumn == -1)
                {
                    anchorColumn = columnIndex;
                    

                    // Build the normalization dictionary that is tied to our merged column
                    // e.g. [O&M][lbs], [O&M][$ in US for $2002][$ in GR], time, CountryCode, with anchorColumn being an encapsulation of all three
                    Dictionary<Guid, UnitConversion> normalizedDict = new Dictionary<Guid, UnitConversion>();
                    ApplicationSpace.Workspace.Project.TempNormalizeDict.Add(lower, normalizedDict);
                }
                else
                {
                    m_columnNameToDeleteList.Add(pair.Value.ColumnName);
                }

                // handle data, append data
                int lastRowIndex = m_costObjectsWS.Cells.CurrentRegion.RowCount - 1;
                IRange destRange = m_costObjectsWS.Cells[1, anchorColumn, lastRowIndex, anchorColumn];
                IRange sourceRange = m_costObjectsWS.Cells[1, columnIndex, lastRowIndex, columnIndex];
                // Read before the paste, so the array still holds this source column's own values.
                var valueList = (object[,]) sourceRange.Value;
                // The fourth argument, skipBlanks=true, keeps anchor values where the source is
                // empty; CanMerge has already ruled out rows where both sides hold values.
                sourceRange.Copy(destRange, PasteType.Values, PasteOperation.None, true, false);
                // Fill out the normalization dictionary accordingly
                for (int i = 0; i < valueList.GetLength(0); i++)
                {
                    if (valueList[i, 0] != null)
                    {
                        // Each queued entry carries its source column's unit info with that row's
                        // value, so the later conversion starts from the unit the value was
                        // entered in.
                        UnitConversion newUnc = pair.Value.UNC.Copy();
                        newUnc.Value = valueList[i, 0];
                        Guid id = new Guid(m_costObjectsWS.Cells[i + 1, 0].Value.ToString());
                        ApplicationSpace.Workspace.Project.TempNormalizeDict[lower].Add(id, newUnc);
                    }
                }
            }
        }

        /// <summary>
        /// Build up the dictionary <ID, row index> used to update normalization
        /// </summary>
        private void BuildIdToRowIndexDict()
        {
            // Find the column index of ID field
            int columnIndex = -1;
            // This only confirms that an Id column exists. For a table import the DataTable index
            // is used, which matches the sheet column because CopyFromDataTable starts at A1.
            if (m_importDataTable != null)  // import from data table
            {
                columnIndex = m_importDataTable.Columns.IndexOf("Id");
            }
            else   // import from spreadsheet 
            {
                // Same header search as CreateIdColumnIfNeeded: a whole-cell match that ignores
                // case.
                IRange idColumn = m_costObjectsWS.Cells.CurrentRegion[0, 0, 0, m_costObjectsWS.Cells.CurrentRegion.ColumnCount-1].Find("Id",  null,  FindLookIn.Values, LookAt.Whole, SearchOrder.ByRows, SearchDirection.Next, false);
                if (idColumn != null)
                {
                    columnIndex = idColumn.Column;
                }
            }
            if (columnIndex < 0)
            {
                throw new Exception("Missing Id Column!");
            }

            var range = m_costObjectsWS.Cells.CurrentRegion;
            // A header-only region has no rows to map.
            if (range.Rows.RowCount <= 1)
            {
                return;
            }

            for (int row = 1; row < range.Rows.RowCount; row++)
            {
                // Maps each data row's Id string to its sheet row, which UpdateDataGrid, Normalize
                // and UpdateDataGridColumn use to find an object's cell. Add throws
                // ArgumentException on a repeated Id, and only ResetAllVariables empties the
                // dictionary.
                var id = range[row, columnIndex].Value.ToString();
                m_IdToRowIndexDict.Add(id, row);
            }
        }

        /// <summary>
        /// Hide the Id column
        /// </summary>
        private void HideIdColumn()
        {
            // Hides the first header cell whose value is exactly "Id" (case-sensitive); the column
            // stays in the sheet so the Guids are still there to read.
            var range = m_costObjectsWS.Cells.CurrentRegion;
            for (int i = 0; i < range.Columns.ColumnCount; i ++)
            {
                if (range.Cells[0, i].Value != null && range.Cells[0, i].Value.ToString() == "Id")
                {
                    range.Cells[0, i].Columns.Hidden = true;
                    break;
                }
            }
        }

        /// <summary>
        /// Trim header names
        /// </summary>
        private void TrimHeader()
        {
            // A region with no rows has no headers to trim.
            if (m_costObjectsWS.Cells.CurrentRegion.RowCount == 0)
            {
                return;
            }

            for (int i = 0; i < m_costObjectsWS.Cells.CurrentRegion.ColumnCount; i++)
            {
                // Trims every header when the sheet is unprotected, and only unlocked ones when it
                // is protected, so reserved locked headers keep their text.
                if(!m_costObjectsWS.ProtectContents || (m_costObjectsWS.ProtectContents && !m_costObjectsWS.Cells[0, i].Locked))
                {
                    if (m_costObjectsWS.Cells[0, i].Value != null)
                    {
                        m_costObjectsWS.Cells[0, i].Value = m_costObjectsWS.Cells[0, i].Value.ToString().Trim();
                    }
                }
            }
        }
        #endregion

        #region File Validation and Error Correction
        /// <summary>
        /// Reset variables used for validation
        /// </summary>
        private void ResetVariablesBeforeValidation()
        {
            // Each pass starts out valid with empty issue tables, and any stage that records a
            // problem sets m_isValid back to false. Unlike ResetAllVariables, this keeps the Id
            // map, the skipped names and the columns captured at edit start.
            m_isValid = true;
            ClearDataTables();
            ValidationAction = ValidationAction.None;
            m_columnNameToDeleteList.Clear();
            m_mangledNameToOriginalNameDict.Clear();
        }

        /// <summary>
        /// Reset all variables used for validation form
        /// </summary>
        private void ResetAllVariables()
        {
            // logic variables
            m_isValid = true;
            // Used on close: beyond the per-pass reset it also clears the skipped names, m_dr, the
            // Id map and the property info captured in CellBeginEdit.
            ClearDataTables();
            ValidationAction = ValidationAction.None;
            m_skippedColumnNameList.Clear();
            m_columnNameToDeleteList.Clear();

            m_dr = DialogResult.None;

            m_IdToRowIndexDict.Clear();
            m_mangledNameToOriginalNameDict.Clear();

            m_propertyNameToColInfoDict.Clear();
        }

        /// <summary>
        /// Check there is any change about dependency kinds
        /// </summary>
        private void CheckKindChanges(List<IRange> columnHeaderList)
        {
            // Compares each non-reserved header with the ColumnInfo that CellBeginEdit captured
            // under the same property name; only headers edited during this session have an entry.
            foreach (IRange columnHeader in columnHeaderList)
            {
                var originalColumnName = columnHeader.Text;
                if (!ApplicationSpace.ImportEngine.IsReservedColumnName(originalColumnName))
                {
                    ColumnInfo newColumnInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(originalColumnName);
                    if (m_propertyNameToColInfoDict.ContainsKey(newColumnInfo.Name))
                    {
                        ColumnInfo existingColumnInfo = m_propertyNameToColInfoDict[newColumnInfo.Name];
                        if (existingColumnInfo.UnitConversion.Kind != newColumnInfo.UnitConversion.Kind)
                        {
                            KindChanged(columnHeader, existingColumnInfo, newColumnInfo);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Check there is any change about dependency datatypes
        /// </summary>
        /// <param name="columnHeaderList">list of sheetGear column headers</param>
        private void CheckDataTypeChanges(List<IRange> columnHeaderList)
        {
            foreach (IRange columnHeader in columnHeaderList)
            {
                var originalColumnName = columnHeader.Text;
                
                if (!ApplicationSpace.ImportEngine.IsReservedColumnName(originalColumnName))
                {
                    ColumnInfo newColumnInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(originalColumnName);
                    if (m_propertyNameToColInfoDict.ContainsKey(newColumnInfo.Name))
                    {
                        var existingUnc = m_propertyNameToColInfoDict[newColumnInfo.Name].UnitConversion;
                        if (existingUnc.ValueTypeShortName != newColumnInfo.UnitConversion.ValueTypeShortName)
                        {
                            // Only changes among numeric types and Text, in either direction, are
                            // applied here, e.g. Number to Text; other type changes are not
                            // handled in this method.
                            if (ApplicationSpace.Workspace.DataTypes.IsNumericType(existingUnc.ValueTypeShortName) 
                                || existingUnc.ValueTypeShortName == "Text")
                            {
                                if (ApplicationSpace.Workspace.DataTypes.IsNumericType(newColumnInfo.UnitConversion.ValueTypeShortName) 
                                    || newColumnInfo.UnitConversion.ValueTypeShortName == "Text")  // compatible data type
                                {
                                    // The temp model takes the new type, the column's queued cells
                                    // lose any parenthesised suffix, and the captured entry is
                                    // removed so the change is not applied a second time.
                                    UpdateTempContainersAndModel(newColumnInfo.Name, newColumnInfo);

                                    // 6. update datagridview column
                                    this.UpdateDataGridColumn(columnHeader.Column, newColumnInfo.Name);

                                    // 7. update temp container
                                    m_propertyNameToColInfoDict.Remove(newColumnInfo.Name);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Update data grid column values after merge
        /// </summary>
        private void UpdateDataGridColumn(int columnIndex, string propertyName)
        {
            // Touches only objects queued in TempNormalizeDict under the lower-cased name. Each
            // cell is cut at its first "(" and trimmed, e.g. "12 (kg)" becomes "12"; a "(" at
            // index 0 is left in place.
            if (!ApplicationSpace.Workspace.Project.TempNormalizeDict.ContainsKey(propertyName.ToLower()))
            {
                return;
            }
            foreach (KeyValuePair<Guid, UnitConversion> pair in ApplicationSpace.Workspace.Project.TempNormalizeDict[propertyName.ToLower()])
            {
                var id = pair.Key.ToString();
                var destUnc = pair.Value;
                int rowIndex = m_IdToRowIndexDict[id];
                string text = m_costObjectsWS.Cells[rowIndex, columnIndex].Value.ToString();
                int idx = text.IndexOf("(");
                if (idx > 0)
                {
                    text = text.Substring(0, idx).Trim();
                }

                // Protection is dropped for the write and then switched on again, even when the
                // sheet was unprotected on entry.
                if (m_costObjectsWS.ProtectContents)
                {
                    m_costObjectsWS.ProtectContents = false;
                }
                m_costObjectsWS.Cells[rowIndex, columnIndex].Value = text;
                m_costObjectsWS.ProtectContents = true;
            }
        }

        // Validate the Excel File Imported
        private void ValidateAll(bool firstTime)
        {
            // Order of stages: definition errors and duplicates, edited kinds, edited data types,
            // massaging (file imports only) with project unit checks, header validation, and cell
            // validation only if the headers raised no action. Each failing stage binds the issue
            // grid and returns, so later stages never see earlier errors.
            workbookViewDataGrid.GetLock();
            try
            {
                ResetVariablesBeforeValidation();
                // Trimming first stops stray spaces from making otherwise equal headers look
                // different in the checks below.
                TrimHeader();

                // A header-only sheet skips every check and, with m_isValid still true from the
                // reset, ends as OK with an empty grid.
                if (m_costObjectsWS.Cells.CurrentRegion.RowCount > 1)
                {
                    List<IRange> columnHeaderList = new List<IRange>();

                    for (int columnIndex = 0; columnIndex < m_costObjectsWS.Cells.CurrentRegion.ColumnCount; columnIndex++)
                    {
                        var columnHeader = m_costObjectsWS.Cells[0, columnIndex];
                        columnHeaderList.Add(columnHeader);
                    }

                    // definition only validation and column grouping
                    Dictionary<Tuple<string, string, string, Kind>, List<string>> nameCellCoordinatorDict = ValidateDefinition(columnHeaderList, firstTime);
                    bool validationFailure = false;
                    // The key is name, value type, full unit and kind. Example: two headers that
                    // both parse to Weight, Number, kg and the same kind share one key with
                    // addresses B1 and F1, giving two error rows.
                    foreach (KeyValuePair<Tuple<string, string, string, Kind>, List<string>> kvp in nameCellCoordinatorDict)
                    {
                        if (kvp.Value.Count > 1)
                        {
                            // duplicate column
                            validationFailure = true;
                            foreach (string idx in kvp.Value)
                            {
                                m_headerTable.Rows.Add(new object[] { idx, kvp.Key.Item1, "Columns with duplicate name exist.", 
                                    "Please fix your file to have unique column name first, then reimport it.", null });
                            }
                        }
                    }
                    if (validationFailure)  // there are some duplicate columns, fix first
                    {
                        ValidationAction = ValidationAction.FixHeaders;
                        // Duplicates lock the whole sheet; the user has to fix the file and import
                        // it again.
                        LockWholeSheet(m_costObjectsWS);
                        m_isValid = false;
                        UpdateDataSource();
                        EnableDisableControls();
                        return;
                    }

                    // Other definition errors leave the header row editable, so the header can be
                    // corrected in place.
                    if (m_headerTable.Rows.Count > 0)
                    {
                        ValidationAction = ValidationAction.FixHeaders;
                        m_isValid = false;
                        UpdateDataSource();
                        EnableDisableControls();
                        return;
                    }

                    // check if dependency kinds changed
                    this.CheckKindChanges(columnHeaderList);
                    if (m_headerTable.Rows.Count > 0)
                    {
                        ValidationAction = ValidationAction.FixHeaders;
                        m_isValid = false;
                        UpdateDataSource();
                        EnableDisableControls();
                        return;
                    }

                    this.CheckDataTypeChanges(columnHeaderList);

                    // Only file imports are mangled, typed and merged; a DataTable source goes
                    // straight to the project unit checks.
                    if (m_importDataTable == null)   // test import excel file, currently used, Index().Massage().SetTempContainer().Update().
                    {
                        if (MassageData(m_costObjectsWS.Cells.CurrentRegion))
                        {
                            // MassageData left the sheet unprotected; this protects it again and
                            // recolors the renamed headers.
                            LockCellsInSheet(m_costObjectsWS, true);
                            if (!this.ChangeColumnUNCSameAsExistingProject(m_costObjectsWS.Cells.CurrentRegion))
                            {
                                NeedUserManuallyFixFile();
                                return;
                            }
                        }
                        else
                        {
                            NeedUserManuallyFixFile();
                            return;
                        }
                    }
                    else     // test import memory table, reverting changes OR Import Source pipe for ImportPropertyForm(default template), Index().SetTempContainer().Update().
                    {
                        LockCellsInSheet(m_costObjectsWS, true);
                        if (!this.ChangeColumnUNCSameAsExistingProject(m_costObjectsWS.Cells.CurrentRegion))
                        {
                            NeedUserManuallyFixFile();
                            return;
                        }
                    }

                    // Headers are collected again because massaging renamed headers and deleted
                    // merged columns, which shifts positions.
                    columnHeaderList.Clear();
                    for (int columnIndex = 0; columnIndex < m_costObjectsWS.Cells.CurrentRegion.ColumnCount; columnIndex++)
                    {
                        var columnHeader = m_costObjectsWS.Cells[0, columnIndex];
                        columnHeaderList.Add(columnHeader);
                    }

                    // Also fills m_propertyTable with one row per validated column, which
                    // GenerateImportSource publishes later.
                    Dictionary<IRange, SpreadSheetGearCellInfo> columnHeaderCellInfoValidation = ValidateColumnHeaders(columnHeaderList);
                    // Cell checks need a valid value type for every column, so they run only when
                    // no header set an action.
                    if (ValidationAction == ValidationAction.None)
                    {
                        // this call has to come after TempDictionaries are filled otherwise there will be an error
                        // this will slow down validation but it speeds up the actual import
                        // we need to do this since the project in the DB may not have all the columns in tempproject
                        ValidateCells(m_costObjectsWS.Cells.CurrentRegion, columnHeaderCellInfoValidation);
                    }
                }
                UpdateDataSource();
                if (m_isValid)
                {
                    // OK only when no stage cleared m_isValid; otherwise the action chosen during
                    // validation stays.
                    ValidationAction = ValidationAction.OK;
                }
                
                EnableDisableControls();
            }
            finally
            {
                workbookViewDataGrid.ReleaseLock();
            }
        }

        /// <summary>
        /// Shared exit when massaging or the project unit checks fail: locks everything, marks the
        /// file invalid and shows whatever issue table the current action selects.
        /// </summary>
        private void NeedUserManuallyFixFile()
        {
            LockWholeSheet(m_costObjectsWS);
            m_isValid = false;
            UpdateDataSource();
            EnableDisableControls();
        }

        /// <summary>
        /// Walks the used range's row and column counts from A1, locking and graying each cell with
        /// protection off, then turns protection on.
        /// </summary>
        private void LockWholeSheet(IWorksheet worksheet)
        {
            worksheet.ProtectContents = false;
            for (int row = 0; row < worksheet.UsedRange.RowCount; row ++)
            {
                for (int column = 0; column < worksheet.UsedRange.ColumnCount; column++)
                {
                    worksheet.Cells[row, column].Locked = true;
                    ChangeCellColor(worksheet.Cells[row, column]);
                }
            }
            worksheet.ProtectContents = true;
        }

        /// <summary>
        /// Renames each column to its bare parsed name, dropping type and unit text; if two columns
        /// parse to the same name, DataTable throws DuplicateNameException.
        /// </summary>
        private void RemoveUNCInfo(System.Data.DataTable costObjectsTable)
        {
            if (costObjectsTable == null)
            {
                return;
            }

            foreach (DataColumn column in costObjectsTable.Columns)
            {
                ColumnInfo ci = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(column.ColumnName);
                column.ColumnName = ci.Name;
            }
        }

        // Updates the current data source, determined by which validation action is being performed
        private void UpdateDataSource()
        {
            // The action decides both the table shown and whether the Normalize button column is
            // there. Normalize also rewrites the sheet through UpdateDataGrid and jumps to the
            // first row's cell, so it needs at least one normalization row.
            switch (m_validationAction)
            {
                case ValidationAction.FixHeaders:
                    AddOrRemoveNormalizeUnitsColumn(false);
                    kryptonDataGridViewValidation.DataSource = m_headerTable;
                    break;
                case ValidationAction.FixData:
                    AddOrRemoveNormalizeUnitsColumn(false);
                    kryptonDataGridViewValidation.DataSource = m_dataTable;
                    break;
                case ValidationAction.Normalize:
                    AddOrRemoveNormalizeUnitsColumn(true);
                    kryptonDataGridViewValidation.DataSource = m_normalizationTable;
                    UpdateDataGrid();
                    JumpToColumn(m_normalizationTable.Rows[0]["Coordinates"].ToString());
                    break;
                default:
                    AddOrRemoveNormalizeUnitsColumn(false);
                    kryptonDataGridViewValidation.DataSource = null;
                    break;
            }

            // Clearing the selection keeps the first row from looking picked after a rebind.
            kryptonDataGridViewValidation.ClearSelection();
        }

        private void AddOrRemoveNormalizeUnitsColumn(bool isAdd)
        {
            // The button column is placed first (DisplayIndex 0); CellMouseUp checks for its name
            // to normalize the header in that row.
            if (isAdd)
            {
                if (!kryptonDataGridViewValidation.Columns.Contains("Normalize Units"))
                {
                    DataGridViewButtonColumn normalizeColumn = new DataGridViewButtonColumn();
                    normalizeColumn.UseColumnTextForButtonValue = true;
                    normalizeColumn.Text = "Normalize";
                    normalizeColumn.Name = "Normalize Units";
                    kryptonDataGridViewValidation.Columns.Add(normalizeColumn);
                    kryptonDataGridViewValidation.Columns["Normalize Units"].DisplayIndex = 0;
                }
            }
            else
            {
                if (kryptonDataGridViewValidation.Columns.Contains("Normalize Units"))
                {
                    kryptonDataGridViewValidation.Columns.Remove("Normalize Units");
                }
            }
        }

        // Update the Excel Data
        private void UpdateDataGrid()
        {
            // For each header awaiting normalization, each queued object's cell either gets a new
            // unit label or has its queued value written back. The sheet is unlocked first and
            // relocked at the end without touching the header.
            UnlockCellsInSheet(m_costObjectsWS);
            foreach (DataRow row in m_normalizationTable.Rows)
            {
                var coordinates = row["Coordinates"].ToString();

                IRange cell = m_costObjectsWS.Cells[coordinates];
                var text = cell.Text;
                int columnIndex = cell.Column;

                ColumnInfo columnInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(text);
                if (ApplicationSpace.Workspace.Project.TempNormalizeDict.ContainsKey(columnInfo.Name.ToLower()))
                {
                    foreach (KeyValuePair<Guid, UnitConversion> kvp in ApplicationSpace.Workspace.Project.TempNormalizeDict[columnInfo.Name.ToLower()])
                    {
                        // locate row
                        string id = kvp.Key.ToString();
                        UnitConversion destUnc = kvp.Value;

                        int rowIndex = m_IdToRowIndexDict[id];
                        if (ApplicationSpace.Workspace.NeedUpdateValueWithUnits(columnInfo, destUnc))
                        {
                            // The label is built from the destination units. Example: unit "$",
                            // country "US" and a set base year Y give "$,US in Y"; a software-size
                            // currency adds the language display name before the year, separated
                            // by ", ".
                            string newUnit = destUnc.Unit;
                            if (ApplicationSpace.Workspace.DataTypes.IsCurrency(destUnc.ValueTypeShortName))
                            {
                                // add country info to get proper currency symbol
                                newUnit = newUnit + "," + destUnc.CountryCode;
                                string suffix = string.Empty;
                                if (ApplicationSpace.Workspace.DataTypes.IsSoftwareSize(destUnc.ValueTypeShortName))
                                {
                                    // append software language info
                                    SoftwareLanguage sl = ApplicationSpace.Workspace.SoftwareLanguages.GetById(destUnc.SoftwareLanguageId);
                                    if (sl == null)
                                    {
                                        throw new Exception("Can't find the software Language");
                                    }
                                    if (destUnc.SoftwareLanguageId != GlobalDefinitions.INVALID_SOFTWARELANGUAGE_ID)
                                    {
                                        suffix = suffix + sl.DisplayName;
                                    }
                                }
                                if (destUnc.EconomicBaseYear != DateTime.MinValue)
                                {
                                    if (suffix != string.Empty)
                                    {
                                        suffix += ", ";
                                    }
                                    // append EBY info
                                    suffix = suffix + destUnc.EconomicBaseYear.Year.ToString();
                                }
                                if (suffix != string.Empty)
                                {
                                    newUnit = $"{newUnit} in {suffix}";
                                }
                            }
                            else if (ApplicationSpace.Workspace.DataTypes.IsSoftwareSize(destUnc.ValueTypeShortName))
                            {
                                // append software language info
                                SoftwareLanguage sl = ApplicationSpace.Workspace.SoftwareLanguages.GetById(destUnc.SoftwareLanguageId);
                                if (sl == null)
                                {
                                    throw new Exception("Can't find the software Language");
                                }
                                if (destUnc.SoftwareLanguageId != GlobalDefinitions.INVALID_SOFTWARELANGUAGE_ID)
                                {
                                    newUnit = $"{newUnit} in {sl.DisplayName}";
                                }
                            }

                            // retrieve first portion, 'header (' header is left, including one space
                            string partialText = m_costObjectsWS.Cells[rowIndex, columnIndex].Value.ToString();
                            // Keeps the text before the first "(" and appends the new label in
                            // parentheses, e.g. "12 (kg)" with unit "lb" gives "12 (lb)"; an empty
                            // unit leaves just "12".
                            int idx = partialText.IndexOf("(");
                            if (idx > 0)
                            {
                                partialText = partialText.Substring(0, idx).Trim();
                            }

                            string parentheses = "";
                            if (newUnit != "")
                            {
                                parentheses = " (" + newUnit + ")";
                            }
                            m_costObjectsWS.Cells[rowIndex, columnIndex].Value = partialText + parentheses;
                        }
                        else // only value change
                        {
                            // When no unit change is needed, the queued value itself is written
                            // back as text.
                            m_costObjectsWS.Cells[rowIndex, columnIndex].Value = kvp.Value.Value.ToString();
                        }
                    }
                }
            }

            // false leaves the header row's locks and colors as they are.
            LockCellsInSheet(m_costObjectsWS, false);
        }

        // Generate the Group Name based on the Cell Information
        private string GenerateGroupName(SpreadSheetGearCellInfo cellInfo)
        {
            // An unknown value type gives an empty group. String types go to "Priority" if the
            // name is in PriorityNameList, otherwise to "Characteristics"; dates go to "Date";
            // every other type goes to "Performance".
            string groupName = "";

            if (!ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict.ContainsKey(cellInfo.ColumnInfo.UnitConversion.ValueTypeShortName))
            {
                return groupName;
            }
            var valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict[cellInfo.ColumnInfo.UnitConversion.ValueTypeShortName];
            IntrinsicTypeEnum intrinsicType = ApplicationSpace.Workspace.DataTypes.ValueTypeToIntrinsicTypeDict[valueType];


            if (intrinsicType == IntrinsicTypeEnum.String)
            {
                if (GlobalDefinitions.PriorityNameList.Contains(cellInfo.ColumnInfo.Name))
                {
                    groupName = "Priority";
                }
                else
                {
                    groupName = "Characteristics";
                }
            }
            else if (intrinsicType == IntrinsicTypeEnum.Date)
            {
                groupName = "Date";
            }
            else
            {
                groupName = "Performance";
            }

            return groupName;
        }

        // Gets the Column Names of the Validated Columns
        private Dictionary<string, string> GetDuplicatedColumnNameDict(IRange range)
        {
            Dictionary<string, string> duplicatedHeaderDict = new Dictionary<string, string>();
            Dictionary<string, string> headerDict = new Dictionary<string, string>();

            for (int columnIndex = 0; columnIndex < m_costObjectsWS.Cells.CurrentRegion.ColumnCount; columnIndex++)
            {
                var columnHeader = m_costObjectsWS.Cells[0, columnIndex];
                var columnName = columnHeader.Text.Trim();
                if (headerDict.ContainsKey(columnName) && !duplicatedHeaderDict.ContainsKey(columnName))
                {
                    duplicatedHeaderDict.Add(columnName, headerDict[columnName]);
                }
                else
                {
                    headerDict.Add(columnName, columnHeader.Address);
                }
            }
            return duplicatedHeaderDict;
        }

        // Validate the Header Information for Accuracy
        private Dictionary<IRange, SpreadSheetGearCellInfo> ValidateColumnHeaders(List<IRange> columnHeaderList)
        {
            // Validates each header, adds a property-table row for every column not skipped, and
            // routes errors: header errors and unit errors other than conversion go to the header
            // table (FixHeaders), UnitNeedConversion goes to the normalization table. Returns each
            // header mapped to its cell info, or to null for skipped columns.
            Dictionary<IRange, SpreadSheetGearCellInfo> columnHeaderCellInfoValidation = new Dictionary<IRange, SpreadSheetGearCellInfo>();

            // Cleared so ValidateColumnHeader skips each special name once per pass; a second
            // "Name" or "Id" header is then parsed as an ordinary property.
            m_skippedColumnNameList.Clear();

            // Required flags start false and turn true when a "Name" header is seen; looping over
            // a copy of the keys allows assigning the values.
            foreach (string name in new List<string>(m_requiredColumnsDict.Keys))
            {
                m_requiredColumnsDict[name] = false;
            }

            foreach (IRange columnHeader in columnHeaderList)
            {
                SpreadSheetGearCellInfo spreadSheetGearCellInfo = ValidateColumnHeader(columnHeader);  // parse column name, and exam one by one property
                columnHeaderCellInfoValidation.Add(columnHeader, spreadSheetGearCellInfo);

                if (spreadSheetGearCellInfo != null)
                {
                    string groupName = GenerateGroupName(spreadSheetGearCellInfo);
                    // Priority columns get group number 0 and every other group gets 1.
                    int grouopNumber = 0;
                    if (groupName != "Priority")
                    {
                        grouopNumber = 1;
                    }

                    string inputReference = "";
                    string outputReference = "";

                    m_propertyTable.Rows.Add(new object[]
                    {
                        spreadSheetGearCellInfo.ColumnInfo.Name,
                        groupName,
                        grouopNumber,
                        inputReference,
                        outputReference,
                        spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ValueTypeShortName,
                        spreadSheetGearCellInfo.ColumnInfo.UnitConversion.FullUnit
                    });

                    if (spreadSheetGearCellInfo.ErrorCode != ValidationErrorCode.Undefined)
                    {
                        m_headerTable.Rows.Add(new object[]
                        {
                            columnHeader.Address,
                            columnHeader.Text,
                            spreadSheetGearCellInfo.ErrorMessage,
                            spreadSheetGearCellInfo.SuggestedFix,
                            spreadSheetGearCellInfo
                        });
                        ValidationAction = ValidationAction.FixHeaders;
                        m_isValid = false;
                    }
                    else if (spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ErrorCode != DataTypeValidationErrorCode.Undefined)
                    {
                        if (spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ErrorCode == DataTypeValidationErrorCode.UnitNeedConversion)
                        {
                            m_normalizationTable.Rows.Add(new object[]
                            { 
                                columnHeader.Address, 
                                columnHeader.Text, 
                                spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ErrorMessage, 
                                spreadSheetGearCellInfo.SuggestedFix, 
                                spreadSheetGearCellInfo 
                            });

                            // Normalize never overrides a FixHeaders set earlier, but a later
                            // header error does switch the action to FixHeaders; the normalization
                            // rows stay in their table either way.
                            if (ValidationAction == ValidationAction.None)
                            {
                                ValidationAction = ValidationAction.Normalize;
                            }
                        }
                        else
                        {
                            m_headerTable.Rows.Add(new object[]
                            { 
                                columnHeader.Address, 
                                columnHeader.Text, 
                                spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ErrorMessage, 
                                spreadSheetGearCellInfo.SuggestedFix, 
                                spreadSheetGearCellInfo 
                            });
                            ValidationAction = ValidationAction.FixHeaders;
                        }
                        m_isValid = false;
                    }
                }
            }

            // check required columns
            foreach (KeyValuePair<string, bool> pair in m_requiredColumnsDict)
            {
                string columnName = pair.Key;
                if (!pair.Value)
                {
                    var errorMessage = "Missing Required Column";
                    var suggestedFix = "Add a " + columnName + " Column";

                    // The row goes in at index 0 so that a missing required column is listed
                    // first, with no address to jump to.
                    var dataRow = m_headerTable.NewRow();
                    dataRow["Coordinates"] = string.Empty;
                    dataRow["Value"] = string.Empty;
                    dataRow["Error Detail"] = errorMessage;
                    dataRow["Suggested Fix"] = suggestedFix;
                    dataRow["CellInfo"] = null;

                    m_headerTable.Rows.InsertAt(dataRow, 0);

                    ValidationAction = ValidationAction.FixHeaders;
                    m_isValid = false;
                }
            }

            return columnHeaderCellInfoValidation;
        }

        // Validate the Column Header based on a Couple of Categories
        private SpreadSheetGearCellInfo ValidateColumnHeader(IRange columnHeader)
        {
            // Returns null for the first occurrence in this pass of each special column (Id, Name,
            // Definition Name, Level, Worksheet Set, RowTempId) and marks Name as present. Any
            // other header, a repeated special name included, is parsed and checked by
            // ValidateCellInfo.
            SpreadSheetGearCellInfo cellInfo = null;

            // The trimmed text is compared, so " Name " also counts as the Name column.
            var columnName = columnHeader.Text.Trim();

            // These properties are automatically handled by the data editor or are unsupported.
            if (columnName == "Id")
            {
                if (m_skippedColumnNameList.Contains(columnName) == false)
                {
                    m_skippedColumnNameList.Add(columnName);
                    return cellInfo;
                }
            }

            if (columnName == "Name")
            {
                if (m_skippedColumnNameList.Contains(columnName) == false)
                {
                    m_skippedColumnNameList.Add(columnName);
                    m_requiredColumnsDict["Name"] = true;
                    return cellInfo;
                }
            }

            if (columnName == "Definition Name")
            {
                if (m_skippedColumnNameList.Contains(columnName) == false)
                {
                    m_skippedColumnNameList.Add(columnName);
                    return cellInfo;
                }
            }

            if (columnName == "Level")
            {
                if (m_skippedColumnNameList.Contains(columnName) == false)
                {
                    m_skippedColumnNameList.Add(columnName);
                    return cellInfo;
                }
            }

            if (columnName == "Worksheet Set")
            {
                if (m_skippedColumnNameList.Contains(columnName) == false)
                {
                    m_skippedColumnNameList.Add(columnName);
                    return cellInfo;
                }
            }

            if (columnName == "RowTempId")
            {
                if (m_skippedColumnNameList.Contains(columnName) == false)
                {
                    m_skippedColumnNameList.Add(columnName);
                    return cellInfo;
                }
            }

            cellInfo = new SpreadSheetGearCellInfo();
            cellInfo.ColumnInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(columnName);

            this.ValidateCellInfo(cellInfo);
            return cellInfo;

        }

        // Validate Cell for Accuracy
        private void ValidateCells(
            IRange cells, 
            Dictionary<IRange, SpreadSheetGearCellInfo> columnHeaderCellInfoDict)
        {
            // Needs at least one data row. Skipped special columns are passed over, except
            // required ones, which are still checked for empty values.
            if (cells == null || cells.RowCount < 2)
            {
                return;
            }

            for (int columnIndex = 0; columnIndex < cells.ColumnCount; columnIndex++)
            {
                var columnHeader = m_costObjectsWS.Cells[0, columnIndex];

                if (m_skippedColumnNameList.Contains(columnHeader.Text.Trim()) && !m_requiredColumnsDict.ContainsKey(columnHeader.Text.Trim()))
                {
                    continue;
                }

                // Every other column must have cell info from ValidateColumnHeaders in this pass;
                // if one is missing, validation stops with an exception.
                if (!columnHeaderCellInfoDict.ContainsKey(columnHeader))
                {
                    throw new Exception($"Cell info not found: {columnHeader.Text}");
                }

                SpreadSheetGearCellInfo columnHeaderCellInfo = columnHeaderCellInfoDict[columnHeader];

                for (int rowIndex = 1; rowIndex < cells.RowCount; rowIndex++)
                {
                    var cell = cells[rowIndex, columnIndex];

                    SpreadSheetGearCellInfo cellInfo = ValidateCell(cell, columnHeader, columnHeaderCellInfo);

                    // Unit errors other than FixColumnHeaderFirst become data-table rows;
                    // FixColumnHeaderFirst only marks the file invalid, since the header error is
                    // already listed.
                    if (cellInfo.ColumnInfo.UnitConversion.ErrorCode != DataTypeValidationErrorCode.Undefined)
                    {
                        if (cellInfo.ColumnInfo.UnitConversion.ErrorCode != DataTypeValidationErrorCode.FixColumnHeaderFirst)
                        {
                            m_dataTable.Rows.Add(new object[]
                            {
                                cell.Address,
                                cell.Text,
                                cellInfo.ColumnInfo.UnitConversion.ErrorMessage,
                                cellInfo.SuggestedFix,
                                cellInfo
                            });

                            // FixHeaders always takes precedence over FixData.
                            if (ValidationAction != ValidationAction.FixHeaders)
                            {
                                ValidationAction = ValidationAction.FixData;
                            }
                        }

                        m_isValid = false;
                    }

                    // General cell errors, such as an empty required value, add their own
                    // data-table row.
                    if (cellInfo.ErrorCode != ValidationErrorCode.Undefined)
                    {
                        m_dataTable.Rows.Add(new object[]
                        {
                            cell.Address,
                            cell.Text,
                            cellInfo.ErrorMessage,
                            cellInfo.SuggestedFix,
                            cellInfo
                        });

                        if (ValidationAction != ValidationAction.FixHeaders)
                        {
                            ValidationAction = ValidationAction.FixData;
                        }
                        m_isValid = false;
                    }
                }
            }
        }

        // Validate the Cell
        private SpreadSheetGearCellInfo ValidateCell(
            IRange cell,
            IRange columnHeader, 
            SpreadSheetGearCellInfo columnHeaderCellInfo)
        {
            // Required columns: an empty value is MissingRequiredValue, and a filled value in a
            // skipped required column such as Name needs no type check. Other columns: an empty
            // cell passes. Otherwise the value is checked against the header's data type.
            SpreadSheetGearCellInfo cellInfo = new SpreadSheetGearCellInfo();

            if (m_requiredColumnsDict.ContainsKey(columnHeader.Text.Trim()))
            {
                if (cell == null || cell.Value == null || cell.Value.ToString().Trim().Length == 0)
                {
                    cellInfo.ErrorCode = ValidationErrorCode.MissingRequiredValue;
                    
                    cellInfo.GenerateSuggestedFix();

                    return cellInfo;
                }
                if (m_skippedColumnNameList.Contains(columnHeader.Text.Trim()))
                {
                    return cellInfo;
                }
            }
             // Don't worry about empty cells.
            else if (cell == null || cell.Value == null || cell.Value.ToString().Trim().Length == 0)
            {
                return cellInfo;
            }

            if (columnHeaderCellInfo == null)
            {
                throw new Exception("Column Header is null!");
            }
            // A header with a unit error marks every non-empty cell FixColumnHeaderFirst, so its
            // cells are not reported against a broken header.
            if (columnHeaderCellInfo.ColumnInfo.UnitConversion.ErrorCode != DataTypeValidationErrorCode.Undefined)
            {
                cellInfo.ColumnInfo.UnitConversion.ErrorCode = DataTypeValidationErrorCode.FixColumnHeaderFirst;
            }
            else
            {
                // An Undefined code on the header means ValidateCellInfo found its value type
                // supported, so these lookups expect to find it.
                var valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict[columnHeaderCellInfo.ColumnInfo.UnitConversion.ValueTypeShortName];
                Type dataType = ApplicationSpace.Workspace.DataTypes.ValueTypeToDataTypeDict[valueType];

                try
                {
                    cellInfo.ColumnInfo.UnitConversion.ValueTypeShortName = columnHeaderCellInfo.ColumnInfo.UnitConversion.ValueTypeShortName;
                    cellInfo.ColumnInfo.UnitConversion.Unit = columnHeaderCellInfo.ColumnInfo.UnitConversion.Unit;
                    if (dataType == typeof(DateTime))
                    {
                        // Dates are checked against the raw entry text, since the cell's value may
                        // already be a stored number rather than the text that was typed.
                        cellInfo.ColumnInfo.UnitConversion.Value = cell.Entry;
                        System.Convert.ChangeType(cell.Entry, dataType);
                    }
                    else if (dataType == typeof(System.Double))
                    {
                        cellInfo.ColumnInfo.UnitConversion.Value = cell.Value;
                        double result = 0;
                        // Example: "12.5" parses; a string accepted by IsTemporalDataString also
                        // passes; "abc" fails both and is flagged.
                        if (!System.Double.TryParse(cell.Value.ToString(), out result))  // can't parse double
                        {
                            if (!GlobalDefinitions.IsTemporalDataString(cell.Value.ToString())) // can't parse temporal data string
                            {
                                cellInfo.ColumnInfo.UnitConversion.ErrorCode = DataTypeValidationErrorCode.ValueNotMatchTypeDefinition;
                            }
                        }
                    }
                    else    // all other types default to string
                    {
                        cellInfo.ColumnInfo.UnitConversion.Value = cell.Value;
                        System.Convert.ChangeType(cell.Value, dataType);
                    }
                }
                catch
                {
                    cellInfo.ColumnInfo.UnitConversion.ErrorCode = DataTypeValidationErrorCode.ValueNotMatchTypeDefinition;

                }
            }

            cellInfo.GenerateSuggestedFix();

            return cellInfo;
        }

        // Checks the Worksheet for Accuracy
        private void ValidateCellInfo(SpreadSheetGearCellInfo cellInfo)
        {
            // Order of checks: an empty name is reported first; supported types get a full unit
            // check; a blank type marks a new property without a type; any other type is invalid.
            // GenerateSuggestedFix runs last, so the fix matches the code that was chosen.
            if (cellInfo.ColumnInfo.Name.Length == 0)
            {
                cellInfo.ColumnInfo.UnitConversion.ErrorCode = DataTypeValidationErrorCode.MissingPropertyNameOrParenthese;
            }
            else if (ApplicationSpace.Workspace.DataTypes.IsSupportedValueType(cellInfo.ColumnInfo.UnitConversion.ValueTypeShortName))
            {
                cellInfo.ColumnInfo.UnitConversion.ErrorCode = ApplicationSpace.Workspace.DataUnitConversions.ValidateUnitConversion(cellInfo.ColumnInfo);
            }
            else if (String.IsNullOrEmpty(cellInfo.ColumnInfo.UnitConversion.ValueTypeShortName))
            {
                cellInfo.ColumnInfo.UnitConversion.ErrorCode = DataTypeValidationErrorCode.NewPropertyMissingValueType;
            }
            else
            {
                cellInfo.ColumnInfo.UnitConversion.ErrorCode = DataTypeValidationErrorCode.InvalidValueType;
            }

            cellInfo.GenerateSuggestedFix();
        }

        #endregion

        #region SpreadSheetGear Event Handling

        /// <summary>
        /// Check if the cell is allowed to edit or not
        /// </summary>
        public bool CellBeginEdit(IRange cell)
        {
            // Locked cells cannot be edited. Otherwise the cell text is parsed and stored under
            // its property name the first time, so CheckKindChanges and CheckDataTypeChanges can
            // compare before and after. Data cells are parsed too, since no row check is made.
            if (cell.Locked)
            {
                return false;
            }

            ColumnInfo columnInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(cell.Text);
            if (m_propertyNameToColInfoDict.ContainsKey(columnInfo.Name) == false)
            {
                m_propertyNameToColInfoDict.Add(columnInfo.Name, columnInfo);
            }
            return true;
        }

        private void workbookViewDataGrid_CellBeginEdit(object sender, SpreadsheetGear.Windows.Forms.CellBeginEditEventArgs e)
        {
            // Takes the view's active cell rather than anything from the event arguments.
            IRange cell = ((SpreadsheetGear.Windows.Forms.WorkbookView)sender).ActiveCell;
            if (!CellBeginEdit(cell))
            {
                e.Cancel = true;
            }
        }


        private void workbookViewDataGrid_CellEndEdit(object sender, SpreadsheetGear.Windows.Forms.CellEndEditEventArgs e)
        {
            // Kept so CorrectDefinition can rewrite the entry the view is about to commit.
            m_e = e;
            CellValueChanged(e.ActiveCell, e.Entry);
        }

        /// <summary>
        /// Fix headers/normalize/data data tables accordingly when cell values changed
        /// </summary>
        /// <param name="cell">changed cell</param>
        public void CellValueChanged(IRange cell, string entry)
        {
            // The entry is written first so every check sees it; then headers are trimmed, issue
            // tables cleared, the currency symbol or stray unit corrected, and the full validation
            // run again with firstTime false.
            cell.Value = entry;
            TrimHeader();
            ResetVariablesBeforeValidation();
            CorrectDefinition(cell); // update cell value if necessary
            ValidateAll(false);
        }

        #endregion

        // Generate a Dictionary Containing the Column Name and Cell Coordinates
        private Dictionary<Tuple<string, string, string, Kind>, List<string>> ValidateDefinition(List<IRange> columnHeaderList, bool firstTime)
        {
            // Parses every header. Empty-name headers and a fixed set of unit errors go straight
            // to the header table, and so does InvalidEBY except on the first pass. Headers
            // without type or unit and of Attribute or Undefined kind are deferred; the rest are
            // grouped under a name/type/unit/kind key with their addresses for duplicate
            // detection.
            Dictionary<Tuple<string, string, string, Kind>, List<string>> nameToCellCoordinatesDict
                = new Dictionary<Tuple<string, string, string, Kind>, List<string>>();

            List<IRange> deferColumnHeaderList = new List<IRange>();

            foreach (IRange columnHeader in columnHeaderList)
            {
                SpreadSheetGearCellInfo spreadSheetGearCellInfo = ValidateColumnHeader(columnHeader);
                if (spreadSheetGearCellInfo != null)
                {
                    if (spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ErrorCode == DataTypeValidationErrorCode.MissingPropertyNameOrParenthese)
                    {
                        m_headerTable.Rows.Add(new object[] { columnHeader.Address, columnHeader.Text, spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ErrorMessage, spreadSheetGearCellInfo.SuggestedFix, null });
                    }
                    else if (spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ValueTypeShortName == "" && spreadSheetGearCellInfo.ColumnInfo.UnitConversion.Unit == "" &&
                        (spreadSheetGearCellInfo.ColumnInfo.UnitConversion.Kind == Kind.Attribute || spreadSheetGearCellInfo.ColumnInfo.UnitConversion.Kind == Kind.Undefined))  // attribute without valuetype and unit, e.g. Fire Alarm (Attribute), can appear multiple times in the worksheet
                    {
                        deferColumnHeaderList.Add(columnHeader);
                    }
                    else
                    {
                        Tuple<string, string, string, Kind> nct = new Tuple<string, string, string, Kind>(spreadSheetGearCellInfo.ColumnInfo.Name, spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ValueTypeShortName, 
                            spreadSheetGearCellInfo.ColumnInfo.UnitConversion.FullUnit, spreadSheetGearCellInfo.ColumnInfo.UnitConversion.Kind);
                        if (!nameToCellCoordinatesDict.ContainsKey(nct))
                        {
                            List<string> tempList = new List<string>();
                            nameToCellCoordinatesDict.Add(nct, tempList);
                        }

                        nameToCellCoordinatesDict[nct].Add(columnHeader.Address);
                        if (spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ErrorCode == DataTypeValidationErrorCode.InvalidValueType ||
                            spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ErrorCode == DataTypeValidationErrorCode.InvalidKind ||
                            spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ErrorCode == DataTypeValidationErrorCode.InvalidCountry ||
                            spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ErrorCode == DataTypeValidationErrorCode.UnitNotSupport ||
                            spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ErrorCode == DataTypeValidationErrorCode.InvalidSoftwareLanguage)
                        {
                            m_headerTable.Rows.Add(new object[] { columnHeader.Address, columnHeader.Text, spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ErrorMessage, spreadSheetGearCellInfo.SuggestedFix, null });
                        }
                        else if (spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ErrorCode == DataTypeValidationErrorCode.InvalidEBY && !firstTime)
                        {
                            m_headerTable.Rows.Add(new object[] { columnHeader.Address, columnHeader.Text, spreadSheetGearCellInfo.ColumnInfo.UnitConversion.ErrorMessage, spreadSheetGearCellInfo.SuggestedFix, null });
                        }
                    }
                }
            }

            foreach (IRange columnHeader in deferColumnHeaderList)
            {
                SpreadSheetGearCellInfo spreadSheetGearCellInfo = ValidateColumnHeader(columnHeader);
                // find key
                foreach (Tuple<string, string, string, Kind> nct in nameToCellCoordinatesDict.Keys)
                {
                    // A deferred header joins every key whose name matches ignoring case, so a
                    // bare "Fire Alarm (Attribute)" next to a typed Fire Alarm column makes both
                    // count as duplicates. Bare headers with no typed counterpart are never
                    // reported.
                    if (String.Compare(nct.Item1, spreadSheetGearCellInfo.ColumnInfo.Name, true) == 0)
                    {
                        nameToCellCoordinatesDict[nct].Add(columnHeader.Address);
                    }
                }
            }

            return nameToCellCoordinatesDict;
        }

        // Correct Incorrect Values in the Cells in a Given Column
        private void CorrectDefinition(IRange cell)
        {
            // For currency types the unit is replaced by the country's currency symbol, and a rate
            // keeps its denominator. For other known types that have no supported units, the full
            // unit is removed. m_e.Entry is updated as well so that the view commits the corrected
            // text.
            var text = cell.Text;
            ColumnInfo columnInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(text);

            // correct currency symbol if needed
            Country country = null;
            if (ApplicationSpace.Workspace.DataTypes.IsCurrency(columnInfo.UnitConversion.ValueTypeShortName))
            {
                country = ApplicationSpace.Workspace.Countries.GetCountry(columnInfo.UnitConversion.CountryCode);
                if (country == null)
                {
                    return;
                }

                string newSymbol = country.CurrencySymbol;
                string oldSymbol = columnInfo.UnitConversion.Unit;
                // For rates only the numerator of the unit is compared; the replacement keeps
                // GetDenominator's part after the "/".
                if (ApplicationSpace.Workspace.DataTypes.IsRate(columnInfo.UnitConversion.ValueTypeShortName))
                {
                    oldSymbol = GlobalDefinitions.GetNumerator(oldSymbol);
                }

                if (oldSymbol != newSymbol)
                {
                    string newUnit = ApplicationSpace.Workspace.DataTypes.IsRate(columnInfo.UnitConversion.ValueTypeShortName)
                        ? newSymbol + "/" + GlobalDefinitions.GetDenominator(columnInfo.UnitConversion.Unit)
                        : newSymbol;
                    // String.Replace swaps every occurrence of the old unit text in the header,
                    // not only the part inside the unit.
                    cell.Value = cell.Text.Replace(columnInfo.UnitConversion.Unit, newUnit);
                    if (m_e != null)
                    {
                        m_e.Entry = cell.Text;
                    }
                }
            }
            // remove unit for non-geometric data
            else if (ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict.ContainsKey(columnInfo.UnitConversion.ValueTypeShortName))
            {
                var valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict[columnInfo.UnitConversion.ValueTypeShortName];
                var soList = ApplicationSpace.Workspace.DataUnitConversions.GetSupportedUnitList(valueType, country, GlobalDefinitions.DEFAULT_SOFTWARELANGUAGE_ID);
                if(soList.Count == 0 && columnInfo.UnitConversion.FullUnit != string.Empty)
                {
                    cell.Value = cell.Text.Replace(columnInfo.UnitConversion.FullUnit, "");
                    if (m_e != null)
                    {
                        m_e.Entry = cell.Text;
                    }
                }
            }
        }

        /// <summary>
        /// Update CELL_INFO column
        /// </summary>
        private void kryptonDataGridViewValidation_DataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e)
        {
            // Runs after each rebind; the hidden columns stay in the bound tables for CellMouseUp
            // and the fix methods to read.
            kryptonDataGridViewValidation.Columns["Coordinates"].Visible = false;
            kryptonDataGridViewValidation.Columns["CellInfo"].Visible = false;
            kryptonDataGridViewValidation.ClearSelection();
            kryptonDataGridViewValidation.AutoResizeColumns();
        }

        public void kryptonDataGridViewValidation_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Header clicks arrive as row -1 and are ignored. The grid row index is then used
            // directly as the row index of the table the current action shows.
            if (e.RowIndex < 0)
            {
                return;
            }

            workbookViewDataGrid.GetLock();
            try
            {
                DataRow row = null;
                switch (m_validationAction)
                {
                    case ValidationAction.FixHeaders:
                        row = m_headerTable.Rows[e.RowIndex];
                        break;
                    case ValidationAction.FixData:
                        row = m_dataTable.Rows[e.RowIndex];
                        break;
                    case ValidationAction.Normalize:
                        row = m_normalizationTable.Rows[e.RowIndex];
                        break;
                }

                if (row == null)
                {
                    return;
                }

                // The selected issue moves the sheet's active cell to its address.
                JumpToColumn(row["Coordinates"].ToString());

                if (m_validationAction == ValidationAction.Normalize)
                {
                    // Only a click in the button column normalizes that one header, followed by a
                    // full validation.
                    if (kryptonDataGridViewValidation.Columns[e.ColumnIndex].Name == "Normalize Units")      // user clicked normalize all button
                    {
                        Normalize(row["Coordinates"].ToString(), true);
                    }
                }
            }
            finally
            {
                workbookViewDataGrid.ReleaseLock();
            }
        }

        private void JumpToColumn(string coordinates)
        {
            if (m_costObjectsWS == null)
            {
                return;
            }

            // Addresses come in absolute form, e.g. "$C$1", and the dollar signs are removed; an
            // empty address, as on a missing-column row, is ignored.
            var localCoordinates = coordinates.Replace("$", "");
            if (!string.IsNullOrEmpty(localCoordinates))
            {
                m_costObjectsWS.Cells[localCoordinates].Activate();
            }
        }

        public void kryptonButtonAction_Click(object sender, EventArgs e)
        {
            ButtonActionClicked();
        }

        public void ButtonActionClicked()
        {
            // Public so callers can run the current action without the button. OK only sets the
            // flag CloseLogic needs before it builds the import source, then closes.
            switch (m_validationAction)
            {
                case ValidationAction.FixHeaders:
                    FixHeaders();
                    break;
                case ValidationAction.FixData:
                    FixData();
                    break;
                case ValidationAction.Normalize:
                    NormalizeAll();
                    break;
                case ValidationAction.Save:
                    Save();
                    break;
                case ValidationAction.OK:
                    m_OKButtonClicked = true;
                    Close();
                    return;
                default:
                    break;
            }
        }

        #region Error Correction
        private void FixHeaders()
        {
            workbookViewDataGrid.GetLock();
            try
            {
                // Headers whose error is a missing value type on an existing property, or a
                // missing unit, are replaced by their SuggestedFix; the revalidation after the
                // lock is released picks up the new text.
                foreach (DataRow row in m_headerTable.Rows)
                {
                    var cellInfo = (SpreadSheetGearCellInfo)row["CellInfo"];
                    var coordinates = row["Coordinates"].ToString().Replace("$", "");
                    IRange cell = m_costObjectsWS.Cells[coordinates];

                    switch (cellInfo.ColumnInfo.UnitConversion.ErrorCode)
                    {
                        case DataTypeValidationErrorCode.ExistingPropertyMissingValueType:
                            cell.Value = cellInfo.SuggestedFix;
                            break;
                        case DataTypeValidationErrorCode.MissingUnit:
                            cell.Value = cellInfo.SuggestedFix;
                            break;
                        case DataTypeValidationErrorCode.ObjectIsNull:
                            break;
                        case DataTypeValidationErrorCode.NewPropertyMissingValueType:
                            break;
                        case DataTypeValidationErrorCode.UnitNotSupport:
                            break;
                        default:
                            break;
                    }
                }
            }
            finally
            {
                workbookViewDataGrid.ReleaseLock();
            }

            ValidateAll(false);
        }

        private void FixData()
        {
            workbookViewDataGrid.GetLock();
            try
            {
                foreach (DataRow row in m_dataTable.Rows)
                {
                    var cellInfo = (SpreadSheetGearCellInfo)row["CellInfo"];
                    var coordinates = row["Coordinates"].ToString().Replace("$", "");
                    IRange cell = m_costObjectsWS.Cells[coordinates];

                    switch (cellInfo.ColumnInfo.UnitConversion.ErrorCode)
                    {
                        case DataTypeValidationErrorCode.ObjectIsNull:
                            break;
                        default:
                            break;
                    }
                }
            }
            finally
            {
                workbookViewDataGrid.ReleaseLock();
            }

            ValidateAll(false);
        }

        /// <summary>
        /// Normalize all cells when clicked 'Normalize' button
        /// </summary>
        public void NormalizeAll()
        {
            // Normalizes every listed header without validating in between, then validates once at
            // the end.
            if (m_normalizationTable == null)
            {
                return;
            }

            List<string> coordinateList = new List<string>();
            foreach(DataRow row in m_normalizationTable.Rows)
            {
                var coordinates = row["Coordinates"].ToString();
                coordinateList.Add(coordinates);
            }

            foreach (string coordinate in coordinateList)
            {
                Normalize(coordinate, false);
            }
            ValidateAll(false);
        }

        /// <summary>
        /// Normalize a designated cell
        /// </summary>
        private void Normalize(string coordinates, bool doValidation)
        {
            // For the header at the given address, converts each queued object's value from its
            // queued UnitConversion to the unit parsed from the header, then relocks the data
            // rows.
            workbookViewDataGrid.GetLock();
            try
            {
                UnlockCellsInSheet(m_costObjectsWS);
                IRange cell = m_costObjectsWS.Cells[coordinates];
                var text = cell.Text;
                int columnIndex = cell.Column;

                // verify cell value against UNC info
                ColumnInfo columnInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(text);
                if (ApplicationSpace.Workspace.Project.TempNormalizeDict.ContainsKey(columnInfo.Name.ToLower()))
                {
                    foreach (KeyValuePair<Guid, UnitConversion> kvp in ApplicationSpace.Workspace.Project.TempNormalizeDict[columnInfo.Name.ToLower()])
                    {
                        // locate row
                        string id = kvp.Key.ToString();
                        UnitConversion newUnc = kvp.Value;
                        UnitConversion oldUnc = columnInfo.UnitConversion;
                        int rowIndex = m_IdToRowIndexDict[id];
                        IRange cellRange = m_costObjectsWS.Cells[rowIndex, columnIndex];

                        // retrieve first portion, e.g. 'header (' header is left, including a space
                        var originalValueString = cellRange.Value.ToString();
                        int idx = originalValueString.IndexOf("(");
                        // Keeps the text before the first "(", e.g. "12 (kg)" gives "12".
                        if (idx >= 0)
                        {
                            originalValueString = originalValueString.Substring(0, idx).Trim();
                        }

                        // Temporal strings are reduced by ParseTemporalDataString to one number
                        // before conversion; plain values convert only when
                        // NeedUpdateValueWithUnits reports a unit difference.
                        if (GlobalDefinitions.IsTemporalDataString(originalValueString))
                        {
                            // break composite numerical into individual data fields
                            List<double> valueList = new List<double>();
                            string unit = string.Empty;
                            string tempStr = string.Copy(originalValueString);
                            double value = 0d;
                            GlobalDefinitions.ParseTemporalDataString(tempStr, ref unit, ref value, ref valueList);
                            originalValueString = value.ToString();
                            ConvertCellValue(cellRange, newUnc, originalValueString, oldUnc);
                        }
                        else if (ApplicationSpace.Workspace.NeedUpdateValueWithUnits(columnInfo, newUnc))
                        {
                            ConvertCellValue(cellRange, newUnc, originalValueString, oldUnc);
                        }
                    }
                }

                LockCellsInSheet(m_costObjectsWS, false);
            }
            finally
            {
                workbookViewDataGrid.ReleaseLock();
            }
            if (doValidation)
            {
                ValidateAll(false);
            }
        }

        // convert single cell value
        private void ConvertCellValue(IRange cellRange, UnitConversion srcUNC, string originalValueString, UnitConversion dstnUNC)
        {
            // srcUNC is the queued per-object info and dstnUNC the header's info, and the value
            // must parse as a double. Afterwards srcUNC takes the destination's units, so the
            // queued entry now describes the converted value.
            double originalValue = System.Convert.ToDouble(originalValueString);

            srcUNC.Value = originalValue;

            // The converted result is read back from dstnUNC.Value on the next line.
            ApplicationSpace.DataUnitConversionEngine.ConvertUnits(srcUNC, dstnUNC);

            // clean up the Values after normalization
            cellRange.Value = dstnUNC.Value;
            // General format, then a rewrite with round-trip "R" formatting when the shown text
            // parses, so the cell holds the full-precision number as text.
            cellRange.NumberFormat = "General";
            double temp = 0;
            if (Double.TryParse(cellRange.Text, out temp))
            {
                cellRange.Value = temp.ToString("R");
            }

            srcUNC.Value = dstnUNC.Value;
            srcUNC.FullUnit = dstnUNC.FullUnit;
            srcUNC.Unit = dstnUNC.Unit;
            srcUNC.EconomicBaseYear = dstnUNC.EconomicBaseYear;
            srcUNC.CountryCode = dstnUNC.CountryCode;
            srcUNC.SoftwareLanguageId = dstnUNC.SoftwareLanguageId;
        }

        private void Save()     // this save is invoked when do import on an active project, instead of invoking handleFileSave()
        {
            workbookViewDataGrid.GetLock();
            try
            {
            }
            finally
            {
                workbookViewDataGrid.ReleaseLock();
            }
        }
        #endregion

        // on form exit
        private void GenerateImportSource()
        {
            // Runs on close after a valid result with OK clicked. Reads the Cost Objects sheet
            // into a DataTable, records the mangled column info, renames file-import columns to
            // their original names with units for UpdateProject, then restores the names, strips
            // units and publishes the tables. Any exception sets m_dr to Cancel and shows the
            // message.
            workbookViewDataGrid.GetLock();
            try
            {
                if (m_costObjectsWS.Cells.CurrentRegion == null)
                {
                    return;
                }

                var costObjectsTable = GlobalDefinitions.GetDataTableFromSpreadSheetGear(workbookViewDataGrid, "Cost Objects", false, false, false);

                //Check for any properties in the spreadsheet were never populated with user data and adding corresponding properties to the temp list. This stopped filter properties from showing.
                bool addPropertyColumns = false;
               
                // Property columns are added to the project only for file imports.
                if (m_importDataTable == null)
                {
                    addPropertyColumns = true;
                }

                //list of excel column names before the changes made in MangleColumnName
                List<string> originalColumnNamesList = new List<string>();
                
                // Initialize originalColumnNameList to be columnsNames before processing columns
                for(int i=0; i<costObjectsTable.Columns.Count; i++)
                {
                    // Snapshot of the sheet's header texts before any renaming below, restored
                    // after UpdateProject.
                    originalColumnNamesList.Add(costObjectsTable.Columns[i].ColumnName);
                }

                foreach (DataColumn column in costObjectsTable.Columns)
                {
                    var columnName = column.ColumnName;
                    if (!ApplicationSpace.ImportEngine.IsReservedColumnName(columnName))
                    {
                        ColumnInfo columnInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(columnName);
                        var colMangledName = ApplicationSpace.Workspace.Project.GetMangledColumnName(columnInfo.Name, 
                            columnInfo.UnitConversion.Kind, 
                            ApplicationSpace.Workspace.Project.TempInputLongNameLowerCaseColInfos,
                            ApplicationSpace.Workspace.Project.TempOutputLongNameLowerCaseColInfos,
                            ApplicationSpace.Workspace.Project.TempAttributeLongNameLowerCaseColInfos,
                            ApplicationSpace.Workspace.Project.InputLongNameLowerCaseColInfos,
                            ApplicationSpace.Workspace.Project.OutputLongNameLowerCaseColInfos,
                            ApplicationSpace.Workspace.Project.AttributeLongNameLowerCaseColInfos);

                        // change to mangle column name, this change will based on the export needs, current needs to stay mangled, for behind the scenes feel
                        if (colMangledName != columnInfo.Name)
                        {
                            // When the parsed name mangles to a different name, that name is
                            // swapped into the saved header text, and the restored column names
                            // then carry it.
                            originalColumnNamesList[column.Ordinal] = originalColumnNamesList[column.Ordinal].Replace(columnInfo.Name, colMangledName);
                        }
                        // Add throws ArgumentException if two columns map to the same lower-cased
                        // mangled name, or if the key is already in the temp container.
                        ApplicationSpace.Workspace.Project.TempMangledColumnNameColInfos.Add(colMangledName.ToLower(), columnInfo.Copy());

                        // change to original name only, this change will based on the export needs, current needs to stay mangled, for behind the scenes feel
                        if (m_importDataTable == null)  // import doesn't use header, but data table, i.e. during validationform resetting
                        {
                            // Throws KeyNotFoundException if MangleColumnName did not record this
                            // mangled name.
                            var unMangledName = m_mangledNameToOriginalNameDict[colMangledName];
                            column.ColumnName = ApplicationSpace.Workspace.ContructColumnNameWithUNCInfo(unMangledName, columnInfo.UnitConversion);
                        }
                    }
                }

                // UpdateProject sees original names with units for file imports and the sheet's
                // own names for table imports.
                ApplicationSpace.Workspace.UpdateProject(costObjectsTable, addPropertyColumns);

                // change back to original column name
                if (m_importDataTable == null)  // import doesn't use header, but data table, i.e. during validationform resetting
                {
                    for (int i = 0; i < costObjectsTable.Columns.Count; i++)
                    {
                        costObjectsTable.Columns[i].ColumnName = originalColumnNamesList[i];
                    }
                }
                // After the names are restored the unit text is stripped, so the published table
                // carries bare property names.
                RemoveUNCInfo(costObjectsTable);

                // set up import pipe into ImportPropertyForm
                ApplicationSpace.Workspace.ImportSourceDataSet = new DataSet();
                // Properties go in first and the cost objects second; the property table is a
                // copy, so later ClearDataTables calls do not empty it.
                ApplicationSpace.Workspace.ImportSourceDataSet.Tables.Add(m_propertyTable.Copy());
                ApplicationSpace.Workspace.ImportSourceDataSet.Tables.Add(costObjectsTable);
                m_dr = DialogResult.OK;
            }
            catch (Exception ex)
            {
                m_dr = DialogResult.Cancel;
                ApplicationSpace.EvroRixMessageBox.Show(ex.Message);
            }
            finally
            {
                workbookViewDataGrid.ReleaseLock();
            }
        }

        // Logic for closing the validation form
        private void ImportValidation_FormClosing(object sender, FormClosingEventArgs e)
        {
            // A user close is cancelled and the form hidden, so the same instance is reused for the
            // next import. CloseLogic runs on every path.
            CloseLogic();
            // Other close reasons, such as application shutdown, let the form close for real after
            // CloseLogic.
            if (e.CloseReason == CloseReason.UserClosing)
            {
                this.Hide();      // don't destroy form, to avoid of re-create memory cost
                e.Cancel = true;  // don't terminate form
            }
        }

        public void Close()
        {
            // Hides Form.Close without override, so a Form-typed caller reaches FormClosing
            // instead. This version runs CloseLogic and only hides the form, which does not raise
            // FormClosing.
            CloseLogic();
            this.Hide();      // don't destroy form, to avoid of re-create memory cost
        }

        public void CloseLogic()
        {
            // Publishes the import and raises OnImportValidationFormClosed only if validation
            // passed and OK was clicked; otherwise the project's temp containers are discarded.
            // Both paths reset everything, so a repeated call takes the discard branch.
            if (m_isValid && m_OKButtonClicked)
            {
                GenerateImportSource();
                m_propertyNameToColInfoDict.Clear();
                if (OnImportValidationFormClosed != null)
                {
                    OnImportValidationFormClosed.Invoke(this, EventArgs.Empty);
                }
            }
            else
            {
                ApplicationSpace.Workspace.Project.ClearTempContainers();
                m_dr = DialogResult.Cancel;
            }

            ResetAllVariables();

            // ResetAllVariables sets m_isValid to true, so it is forced back to false here.
            m_isValid = false;
            m_OKButtonClicked = false;
        }

        public void kryptonButtonCancel_Click(object sender, EventArgs e)
        {
            // Cleared before Close so CloseLogic takes the discard branch even when the sheet was
            // valid.
            m_isValid = false;
            Close();
        }

        #endregion
    }
}

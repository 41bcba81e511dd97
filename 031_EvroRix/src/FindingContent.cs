/*
 * Holds one result of a finding: its identifying fields, its numbers (value, R squared, standard
 * error, optimistic and pessimistic bounds), its equation, correlation, regression and
 * distribution data, and the grid selections and sort state captured from the DataGridViews that
 * produced it. The state moves through three routes: an Excel worksheet whose blocks are found
 * again through workbook defined names (ToExcelWorksheet and FromExcelWorksheet), a compact JSON
 * string for the database (ControlsInfoToDatabaseJsonString and
 * ControlsInfoFromDatabaseJsonString), and an XML node plus side files in a finding folder
 * (FromXML). The Excel and XML loaders also fill parts of the owning Finding, but only while the
 * Finding's own copies are still empty, so the first content loaded for a finding supplies them.
 * An Id of Guid.Empty is what marks an unset instance, and SetDefault puts every field back to
 * that state.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using static EvroRix.GlobalDefinitions;
using SpreadsheetGear;
using SpreadsheetGear.Data;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using SortOrder = System.Windows.Forms.SortOrder;

namespace EvroRix
{
    /// <summary>
    /// One result of a finding, identified by its own Id and linked to its Finding through
    /// FindingId.
    /// </summary>
    public class FindingContent
    {
        /// <summary>
        /// Guid.Empty here is the only thing IsDefault checks; the constructor, Copy,
        /// ParseDefinition and FromXML give it a real value.
        /// </summary>
        private Guid m_id = Guid.Empty;
        /// <summary>
        /// Id of the owning Finding; ToExcelWorksheet uses it to look that Finding up in the
        /// workspace when it resolves column indexes.
        /// </summary>
        private Guid m_findingId = Guid.Empty;
        private string m_name = String.Empty;
        private string m_columnName = String.Empty;
        private Kind m_kind = Kind.Undefined;
        private double? m_value = null;
        private string m_method = String.Empty;
        /// <summary>
        /// Raw MethodData attribute text from XML; FromXML also parses the same text into grid
        /// controls through ControlsFromXMLString.
        /// </summary>
        private string m_methodData = String.Empty;
        private string m_groupName = String.Empty;
        private string m_type = String.Empty;
        private double? m_rSquare = null;
        /// <summary>
        /// Written and read under the name StandardError, both in the Excel definition block and in
        /// the XML attributes.
        /// </summary>
        private double? m_stdEOrStdD = null;
        private Guid m_transactionId = Guid.Empty;
        private double? m_optimistic = null;
        private double? m_pessimistic = null;
        private Equation m_equation = null;
        /// <summary>
        /// SetDefault makes this a new empty table, but it can be null after JSON loading without a
        /// distribution key, or when a file read returns null.
        /// </summary>
        private DataTable m_distributionDataTable = null;
        private DataTable m_costObjectDataTable = null;
        /// <summary>
        /// Correlation and RegressionEquation exist from construction and are reset in place by
        /// SetDefault, while JSON loading replaces them with new instances.
        /// </summary>
        private Correlation m_correlation = new Correlation();
        private RegressionEquation m_regressionEquation = new RegressionEquation();

        /// <summary>
        /// Saved grid state keyed by each DataGridView's Name; every insert uses Dictionary.Add, so
        /// a name that is already present throws ArgumentException.
        /// </summary>
        private Dictionary<string, DataGridViewControl> m_dataGridViewControlDict = new Dictionary<string, DataGridViewControl>();

        /// <summary>
        /// Reset by SetDefault and carried into copies through UpdateValidation.Copy.
        /// </summary>
        private UpdateValidation m_updateValidation = new UpdateValidation();
        private TPRangeCheckEnum m_tpRangeCompliant = TPRangeCheckEnum.Unknown;

        /// <summary>
        /// SetDefault runs first because it sets Id and FindingId back to Guid.Empty; the fresh
        /// Guid assigned afterwards means a constructed instance never reports IsDefault.
        /// </summary>
        public FindingContent(Guid findingId)
        {
            SetDefault();
            m_id = Guid.NewGuid();
            m_findingId = findingId;
        }

        /// <summary>
        /// Both DataTables and the Equation become new objects, while Correlation,
        /// RegressionEquation, the control dictionary and UpdateValidation are reset in place, so
        /// any code holding those objects sees the reset.
        /// </summary>
        public void SetDefault()
        {
            m_id = Guid.Empty;
            m_findingId = Guid.Empty;
            m_name = "";
            m_columnName = "";
            m_kind = Kind.Undefined;
            m_value = null;
            m_method = "";
            m_methodData = "";
            m_groupName = "";
            m_type = "";
            m_rSquare = null;
            m_stdEOrStdD = null;
            m_transactionId = Guid.Empty;
            m_optimistic = null;
            m_pessimistic = null;
            m_distributionDataTable = new DataTable();
            m_costObjectDataTable = new DataTable();
            m_dataGridViewControlDict.Clear();
            m_correlation.SetDefault();
            m_regressionEquation.SetDefault();
            m_equation = new Equation();
            m_updateValidation.Clear();
            m_tpRangeCompliant = TPRangeCheckEnum.Unknown;
        }

        /// <summary>
        /// Only the Id decides: an instance with other fields filled but an empty Id still counts
        /// as default, and one with a non-empty Id does not, even if nothing else is set.
        /// </summary>
        public bool IsDefault()
        {
            if ( m_id == Guid.Empty)
            {
                return true;
            }
            return false;
        }

        #region PROPERTIES
        public Guid Id
        {
            get { return m_id; }
            set { m_id = value; }
        }
        public Guid FindingId
        {
            get { return m_findingId; }
            set { m_findingId = value; }
        }
        public Guid TransactionId
        {
            get { return m_transactionId; }
            set { m_transactionId = value; }
        }
        public string Name
        {
            get { return m_name; }
            set { m_name = value; }
        }
        public string ColumnName
        {
            get { return m_columnName; }
            set { m_columnName = value; }
        }
        public Kind Kind
        {
            get { return m_kind; }
            set { m_kind = value; }
        }
        public double? Value
        {
            get { return m_value; }
            set { m_value = value; }
        }
        public string Method
        {
            get { return m_method; }
            set { m_method = value;  }
        }
        public string MethodData
        {
            get { return m_methodData; }
            set { m_methodData = value; }
        }
        public string GroupName
        {
            get { return m_groupName; }
            set { m_groupName = value; }
        }
        public string Type
        {
            get { return m_type; }
            set { m_type = value; }
        }
        public double? RSquare
        {
            get { return m_rSquare; }
            set { m_rSquare = value; }
        }

        public double? StdEOrStdD
        {
            get { return m_stdEOrStdD; }
            set { m_stdEOrStdD = value; }
        }

        public double? Optimistic
        {
            get { return m_optimistic; }
            set { m_optimistic = value; }
        }

        public double? Pessimistic
        {
            get { return m_pessimistic; }
            set { m_pessimistic = value; }
        }

        public Equation Equation
        {
            get { return m_equation; }
            set { m_equation = value; }
        }
        public DataTable DistributionDataTable
        {
            get { return m_distributionDataTable; }
            set { m_distributionDataTable = value; }
        }
        /// <summary>
        /// The setter renames any non-null table to Cost Objects; code that assigns
        /// m_costObjectDataTable directly, as FromXML does, skips this renaming.
        /// </summary>
        public DataTable CostObjectDataTable
        {
            get { return m_costObjectDataTable; }
            set 
            { 
                m_costObjectDataTable = value;
                if ( m_costObjectDataTable != null)
                {
                    m_costObjectDataTable.TableName = "Cost Objects";
                }
            }
        }

        /// <summary>
        /// The setter swaps in a whole dictionary, and ControlsInfoFromDatabaseJsonString also
        /// replaces it, so a reference taken earlier from this property can end up pointing to a
        /// dictionary this instance no longer uses.
        /// </summary>
        public Dictionary<string, DataGridViewControl> DataGridViewControlDict
        {
            get { return m_dataGridViewControlDict; }
            set { m_dataGridViewControlDict = value; }
        }
        public Correlation Correlation
        {
            get { return m_correlation; }
            set { m_correlation = value; }
        }
        public RegressionEquation RegressionEquation
        {
            get { return m_regressionEquation; }
            set { m_regressionEquation = value; }
        }
        public UpdateValidation UpdateValidation
        {
            get { return m_updateValidation; }
            set { m_updateValidation = value; }
        }
        public TPRangeCheckEnum TPRangeCompliant
        {
            get { return m_tpRangeCompliant; }
            set { m_tpRangeCompliant = value; }
        }
        #endregion

        #region Copy
        /// <summary>
        /// Builds a copy whose tables, correlation, regression, equation, validation and control
        /// entries are new objects, so later edits to those parts of the copy do not reach this
        /// instance.
        /// </summary>
        public FindingContent Copy()
        {
            // The constructor hands the copy a new Guid, but the Id assignment below overwrites
            // it, so the copy keeps the original's Id.
            FindingContent newFindingContent = new FindingContent(m_findingId);
            newFindingContent.TransactionId = this.m_transactionId;
            newFindingContent.Id = this.m_id;
            newFindingContent.Name = this.m_name;
            newFindingContent.ColumnName = this.m_columnName;
            newFindingContent.Kind = this.m_kind;
            newFindingContent.Value = this.m_value;
            newFindingContent.Method = this.m_method;
            newFindingContent.MethodData = this.m_methodData;
            newFindingContent.GroupName = this.m_groupName;
            newFindingContent.Type = this.m_type;
            newFindingContent.RSquare = this.m_rSquare;
            newFindingContent.StdEOrStdD = this.m_stdEOrStdD;
            newFindingContent.Optimistic = this.m_optimistic;
            newFindingContent.Pessimistic = this.m_pessimistic;
            newFindingContent.TransactionId = this.m_transactionId;
            // DataTable.Copy duplicates both schema and rows, and a null table stays null; going
            // through the CostObjectDataTable setter also renames the copied cost-object table to
            // Cost Objects.
            newFindingContent.DistributionDataTable = m_distributionDataTable == null ? null : m_distributionDataTable.Copy();
            newFindingContent.CostObjectDataTable = m_costObjectDataTable == null ? null : m_costObjectDataTable.Copy();
            newFindingContent.Correlation = this.m_correlation.Copy();
            newFindingContent.RegressionEquation = this.m_regressionEquation.Copy();


            // Each control is rebuilt field by field instead of being shared; AddRange fills a new
            // list, though the SelectedCellClass entries in it are the same objects as in the
            // source.
            foreach ( KeyValuePair<string, DataGridViewControl> itemDataGridView in m_dataGridViewControlDict)
            {
                string KeyName = itemDataGridView.Key;
                DataGridViewControl newItemDataGridView = new DataGridViewControl();
                newItemDataGridView.Name = itemDataGridView.Value.Name;
                newItemDataGridView.SortedColumnName = itemDataGridView.Value.SortedColumnName;
                newItemDataGridView.SortedColumnIndex = itemDataGridView.Value.SortedColumnIndex;
                newItemDataGridView.SortOrder = itemDataGridView.Value.SortOrder;
                newItemDataGridView.Type = itemDataGridView.Value.Type;
                newItemDataGridView.SelectedCells.AddRange(itemDataGridView.Value.SelectedCells);
                newFindingContent.DataGridViewControlDict.Add(KeyName, newItemDataGridView);
            }
            newFindingContent.Equation = this.m_equation.Copy();
            // Copy is called on the new instance's existing validation with this instance's as the
            // argument, so the data flows into the copy.
            newFindingContent.UpdateValidation.Copy(m_updateValidation);
            newFindingContent.TPRangeCompliant = this.m_tpRangeCompliant;
            return newFindingContent;
        }
        #endregion

        #region FillDataGridViewControl
        /// <summary>
        /// Records the current selection and sort of one grid under its Name. When every selected
        /// cell lies in one column, the selected count equals dgv.Rows.Count, and that column's
        /// name is a key in sortColumns, no cells are stored. Example: a 20-row grid with all 20
        /// cells of column Cost selected and sortColumns holding Cost sets allSelected and stores
        /// an empty SelectedCells list; selecting 19 of those cells stores all 19.
        /// </summary>
        public void FillDataGridViewControl(DataGridView dgv, Dictionary<string, SortOrder> sortColumns)
        {
            DataGridViewControl dataGridViewControl = new DataGridViewControl();
            dataGridViewControl.Name = dgv.Name;

            bool allSelected = false;
            List<int> allIndexs = new List<int>();
            foreach ( DataGridViewCell dataGridViewCell in dgv.SelectedCells)
            {
                allIndexs.Add(dataGridViewCell.ColumnIndex);
            }
            // Distinct indexes show whether the selection spans a single column, and allIndexs
            // keeps the full count to compare with the row count.
            List<int> distincIndexs = allIndexs.Distinct().ToList();
            if ( distincIndexs.Count == 1 && allIndexs.Count == dgv.Rows.Count)
            {
                int columnIndex = allIndexs[0];
                string columnName = dgv.Columns[columnIndex].Name;

                if (sortColumns != null && sortColumns.ContainsKey(columnName))
                {
                    allSelected = true; 
                }
            }

            if (allSelected == false)
            {
                // Each stored cell holds its row index and column name only; its ColumnIndex is
                // resolved later, in ToExcelWorksheet.
                foreach (DataGridViewCell dataGridViewCell in dgv.SelectedCells)
                {
                    DataGridViewControl.SelectedCellClass selectedCellClass = new DataGridViewControl.SelectedCellClass();
                    selectedCellClass.RowIndex = dataGridViewCell.RowIndex;
                    selectedCellClass.ColumnName = dgv.Columns[dataGridViewCell.ColumnIndex].Name;
                    dataGridViewControl.SelectedCells.Add(selectedCellClass);
                }
            }

         
            // Sort state is recorded only when exactly one column is sorted; with none or several,
            // SortedColumnName and SortOrder keep DataGridViewControl's defaults. The key is a
            // column name, used here to index dgv.Columns by name.
            if (sortColumns != null && sortColumns.Count == 1)
            {
                dataGridViewControl.SortedColumnName = dgv.Columns[sortColumns.Keys.First()].Name;
                dataGridViewControl.SortOrder = (SortOrder)sortColumns[sortColumns.Keys.First()];
            }

            // Add throws if a control with this grid's name is already stored, so the dictionary
            // must not hold that name before the call.
            m_dataGridViewControlDict.Add(dataGridViewControl.Name, dataGridViewControl);
        }
        #endregion

        #region EXCEL
        /// <summary>
        /// Writes each part as a bold heading followed by its data block and registers a workbook
        /// defined name for that block. FromExcelWorksheet finds the blocks through those names and
        /// not through their positions.
        /// </summary>
        public void ToExcelWorksheet(IWorksheet worksheet, int findingNumber)
        {
            // The sheet name carries findingNumber, so finding 7 gives FindingContent_7.
            worksheet.Name = "FindingContent_" + findingNumber;

            INames names = worksheet.Workbook.Names;

            worksheet.Cells["A1"].Value = "Definition";
            worksheet.Cells["A1"].Font.Bold = true;
            IRange range = worksheet.Cells["A2"];
            // The definition block is the Name/Value table from CreateDefinitionDataTable written
            // without a header row, so ParseDefinition reads column 0 as the name and column 1 as
            // the value from the first row on.
            range.CopyFromDataTable(CreateDefinitionDataTable(), SetDataFlags.NoColumnHeaders);
            names.Add(GlobalDefinitions.GetDefinedName(worksheet, "Definition"), GlobalDefinitions.GetDefineNameString(range));


            string cellStr = string.Empty;
            if ( m_equation != null)
            {
                // Each later section asks GetNextACellString for a column A cell for its heading
                // (offset 2) and again for its data start (offset 1); the Equation, Correlation
                // and RegressionEquation objects write their own contents from that cell.
                cellStr = GlobalDefinitions.GetNextACellString(worksheet, 2);
                worksheet.Cells[cellStr].Value = "Equation";
                worksheet.Cells[cellStr].Font.Bold = true;
                cellStr = GlobalDefinitions.GetNextACellString(worksheet, 1);
                range = worksheet.Cells[cellStr];
                m_equation.ToExcelWorksheet(range);
                names.Add(GlobalDefinitions.GetDefinedName(worksheet, "Equation"), GlobalDefinitions.GetDefineNameString(range));
            }
            if (m_correlation != null)
            {
                cellStr = GlobalDefinitions.GetNextACellString(worksheet, 2);
                worksheet.Cells[cellStr].Value = "Correlation";
                worksheet.Cells[cellStr].Font.Bold = true;
                cellStr = GlobalDefinitions.GetNextACellString(worksheet, 1);
                range = worksheet.Cells[cellStr];
                m_correlation.ToExcelWorksheet(range);
                names.Add(GlobalDefinitions.GetDefinedName(worksheet, "Correlation"), GlobalDefinitions.GetDefineNameString(range));
            }

            if (m_regressionEquation != null)
            {
                cellStr = GlobalDefinitions.GetNextACellString(worksheet, 2);
                worksheet.Cells[cellStr].Value = "RegressionEquation";
                worksheet.Cells[cellStr].Font.Bold = true;
                cellStr = GlobalDefinitions.GetNextACellString(worksheet, 1);
                range = worksheet.Cells[cellStr];
                m_regressionEquation.ToExcelWorksheet(range);
                names.Add(GlobalDefinitions.GetDefinedName(worksheet, "RegressionEquation"), GlobalDefinitions.GetDefineNameString(range));
            }

            // Unlike the parts above, the Distribution heading and defined name are written even
            // when the table is null, leaving a named block with no data under it.
            cellStr = GlobalDefinitions.GetNextACellString(worksheet, 2);
            worksheet.Cells[cellStr].Value = "Distribution";
            worksheet.Cells[cellStr].Font.Bold = true;
            cellStr = GlobalDefinitions.GetNextACellString(worksheet, 1);
            range = worksheet.Cells[cellStr];
            if (m_distributionDataTable != null)
            {
                // Headers are kept here, unlike the definition block.
                range.CopyFromDataTable(m_distributionDataTable, SetDataFlags.None);
            }
            names.Add(GlobalDefinitions.GetDefinedName(worksheet, "Distribution"), GlobalDefinitions.GetDefineNameString(range));

            if (m_dataGridViewControlDict != null)
            {
                cellStr = GlobalDefinitions.GetNextACellString(worksheet, 2);
                worksheet.Cells[cellStr].Value = "Controls";
                worksheet.Cells[cellStr].Font.Bold = true;
                cellStr = GlobalDefinitions.GetNextACellString(worksheet, 1);
                range = worksheet.Cells[cellStr];
                // Controls are flattened into Name/Value rows. Each control gets Control.Name,
                // Control.Type, a SelectedCell.RowIndex and SelectedCell.ColumnIndex pair per
                // cell, then SortedColumnIndex and SortOrder. ParseControls reads columns named
                // Name and Value and needs each RowIndex row to come before its ColumnIndex row.
                DataTable dataTable = GlobalDefinitions.CreateNameValueDataTable();
                Finding finding = ApplicationSpace.Workspace.ProjectFindings.GetFinding(this.m_findingId);

                foreach (KeyValuePair<string, DataGridViewControl> item in m_dataGridViewControlDict)
                {
                    DataGridViewControl control = item.Value;
                    dataTable.Rows.Add("Control.Name", control.Name);
                    dataTable.Rows.Add("Control.Type", "DataGridView");
                    foreach (DataGridViewControl.SelectedCellClass cell in control.SelectedCells)
                    {
                        dataTable.Rows.Add("SelectedCell.RowIndex", cell.RowIndex.ToString(CultureInfo.InvariantCulture));    
                        // A cell whose ColumnIndex is still -1 but whose column name exists in the
                        // finding's DataGridDataTable gets its index looked up and written back
                        // into the stored cell, so this export also changes the in-memory control;
                        // otherwise the current index, possibly -1, is written.
                        if (cell.ColumnIndex == -1 && finding != null && finding.DataGridDataTable.Columns.Contains(cell.ColumnName))
                        {
                            cell.ColumnIndex = finding.DataGridDataTable.Columns.IndexOf(cell.ColumnName);
                        }
                        dataTable.Rows.Add("SelectedCell.ColumnIndex", cell.ColumnIndex.ToString(CultureInfo.InvariantCulture));
                    }

                    // The sorted column is resolved the same way from SortedColumnName; with
                    // columns A, B and C and a sort on C, a SortedColumnIndex of -1 becomes 2.
                    if ( control.SortedColumnIndex == -1 && finding != null && finding.DataGridDataTable.Columns.Contains(control.SortedColumnName))
                    {
                        control.SortedColumnIndex = finding.DataGridDataTable.Columns.IndexOf(control.SortedColumnName);
                    }
                    dataTable.Rows.Add("SortedColumnIndex", control.SortedColumnIndex.ToString(CultureInfo.InvariantCulture));
                    // SortOrder is written by its enum name, which ParseControls turns back into a
                    // value with Enum.TryParse.
                    dataTable.Rows.Add("SortOrder", control.SortOrder.ToString());
                }
                range.CopyFromDataTable(dataTable, SetDataFlags.None);
                names.Add(GlobalDefinitions.GetDefinedName(worksheet, "Controls"), GlobalDefinitions.GetDefineNameString(range));
            }
        }

        /// <summary>
        /// Scans every workbook defined name and sends each one equal to an expected section name
        /// for this worksheet to its parser; names equal to none of them are ignored.
        /// </summary>
        public void FromExcelWorksheet(IWorksheet worksheet, Finding finding)
        {
            INames names = worksheet.Workbook.Names;
            foreach (IName name in names)
            {
                if (name.Name == GlobalDefinitions.GetDefinedName(worksheet, "Definition"))
                {
                    ParseDefinition(name.RefersToRange);
                }
                else if (name.Name == GlobalDefinitions.GetDefinedName(worksheet, "FilterConditions"))
                {
                    // Filter conditions, the property table and the data grid belong to the
                    // Finding and are filled only while the Finding's copy is empty, so when
                    // several contents of one finding are loaded, the first one that carries them
                    // wins.
                    if(finding.FilterConditions.IsEmptyCondition())
                    {
                        finding.FilterConditions.FromExcelWorksheet(name.RefersToRange);
                    }
                }
                else if (name.Name == GlobalDefinitions.GetDefinedName(worksheet, "Equation"))
                {
                    m_equation.FromExcelWorksheet(name.RefersToRange);
                }
                else if (name.Name == GlobalDefinitions.GetDefinedName(worksheet, "Correlation"))
                {
                    m_correlation.FromExcelWorksheet(name.RefersToRange);
                }
                else if (name.Name == GlobalDefinitions.GetDefinedName(worksheet, "RegressionEquation"))
                {
                    m_regressionEquation.FromExcelWorksheet(name.RefersToRange);
                }
                else if (name.Name == GlobalDefinitions.GetDefinedName(worksheet, "Property"))
                {
                    if (finding.IsDataTableEmpty(finding.PropertyDataTable))
                    {
                        Finding.ParsePropertyTable(name.RefersToRange, finding);
                    }
                }
                else if (name.Name == GlobalDefinitions.GetDefinedName(worksheet, "DataGrid"))
                {
                    if (finding.IsDataTableEmpty(finding.DataGridDataTable))
                    {
                        Finding.ParseDataGridTable(name.RefersToRange, finding);
                        // Observations follows the row count of the grid just loaded.
                        finding.Observations = finding.DataGridDataTable.Rows.Count;
                    }
                }
                else if (name.Name == GlobalDefinitions.GetDefinedName(worksheet, "Distribution"))
                {
                    ParseDistributionTable(name.RefersToRange);
                }
                else if (name.Name == GlobalDefinitions.GetDefinedName(worksheet, "Controls"))
                {
                    ParseControls(name.RefersToRange);
                }
            }

            // Content saved without grid state gets default selections rebuilt here, but only for
            // Distribution results or an empty method; other methods are left with no controls.
            if (m_dataGridViewControlDict.Count == 0)
            {
                if (m_method == string.Empty || m_method == "Distribution")
                {
                    // A copy of the grid is used, so renaming headers does not touch the Finding's
                    // table. Each header is replaced by its parsed ColumnInfo name unless a column
                    // with that name already exists, so the statistics table below is built over
                    // plain column names that can match m_columnName.
                    DataTable dataTable = finding.DataGridDataTable.Copy();
                    foreach (DataColumn column in dataTable.Columns)
                    {
                        ColumnInfo columnInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(column.ColumnName);
                        if (!dataTable.Columns.Contains(columnInfo.Name))
                        {
                            column.ColumnName = columnInfo.Name;
                        }
                    }

                    string controlName = ApplicationSpace.MainDataGridUserControl.GetDataGridView().Name;
                    DataGridViewControl dataGridViewControl = new DataGridViewControl();
                    dataGridViewControl.Name = controlName;
                    DataGridViewControl.SelectedCellClass selectedCell = new DataGridViewControl.SelectedCellClass();
                    // The main grid default selects row 0 of the result's column, stored by name
                    // only.
                    selectedCell.RowIndex = 0;
                    selectedCell.ColumnName = m_columnName;
                    dataGridViewControl.SelectedCells.Add(selectedCell);
                    m_dataGridViewControlDict.Add(controlName, dataGridViewControl);

                    controlName = ApplicationSpace.DistributionFinderUserControl.GetStatisticsDataGridView().Name;
                    DataGridViewControl statisticsDataGridViewControl = new DataGridViewControl();
                    statisticsDataGridViewControl.Name = controlName;
                    // The statistics grid gets a selection only when exactly one row has a
                    // Statistics value equal to m_type; that row's index in the generated table
                    // and the Data column are stored. With no match or several matches, that grid
                    // gets no entry at all.
                    DataTable statisticsDataTable = ApplicationSpace.Workspace.DistributionEngine.GenerateDistributionStatisticsTable(dataTable, m_columnName);
                    DataRow[] selectedRows = statisticsDataTable.Select("[Statistics] = '" + m_type + "'");
                    if (selectedRows.Length == 1)
                    {
                        DataGridViewControl.SelectedCellClass selectedCellClass = new DataGridViewControl.SelectedCellClass();
                        selectedCellClass.RowIndex = statisticsDataTable.Rows.IndexOf(selectedRows[0]);
                        selectedCellClass.ColumnName = "Data";
                        statisticsDataGridViewControl.SelectedCells.Add(selectedCellClass);
                        m_dataGridViewControlDict.Add(controlName, statisticsDataGridViewControl);
                    }
                }
            }
        }
        #endregion

        #region DATABASE JSON
        /// <summary>
        /// Serializes only the parts that carry data, each under its own key, into one JSON object
        /// without indentation; when every part is empty the result is {}. Scalar fields such as
        /// Name and Value are not included.
        /// </summary>
        public String ControlsInfoToDatabaseJsonString()
        {
            string returnValue = String.Empty;

            JObject jObject = new JObject();
            if (!m_equation.IsEmpty())
            {
                jObject.Add("equation", JToken.FromObject(m_equation));
            }
            if (m_distributionDataTable != null && m_distributionDataTable.Rows.Count > 0)
            {
                jObject.Add("distributionDataTable", JToken.FromObject(m_distributionDataTable));
            }
            if (!m_correlation.IsEmpty())
            {
                jObject.Add("correlation", JToken.FromObject(m_correlation));
            }
            if (!m_regressionEquation.IsEmpty())
            {
                jObject.Add("regressionEquation", JToken.FromObject(m_regressionEquation));
            }
            if (m_dataGridViewControlDict != null && m_dataGridViewControlDict.Count > 0)
            {
                jObject.Add("dataGridViewControlDict", JToken.FromObject(m_dataGridViewControlDict));
            }

            returnValue = jObject.ToString(Newtonsoft.Json.Formatting.None);
            return returnValue;
        }

        /// <summary>
        /// Resets the five parts first, so a key absent from the JSON leaves that part empty
        /// instead of holding old data; the distribution table becomes null rather than an empty
        /// table.
        /// </summary>
        public void ControlsInfoFromDatabaseJsonString(string dbJsonString)
        {
            m_equation.Clear();
            m_distributionDataTable = null;
            m_correlation.SetDefault();
            m_regressionEquation.SetDefault();
            m_dataGridViewControlDict.Clear();

            // Null, empty or whitespace input stops after the reset, leaving all five parts
            // cleared.
            if (string.IsNullOrWhiteSpace(dbJsonString) )
                return;

            // JObject.Parse throws JsonReaderException on malformed text, and the reset above has
            // already happened by then.
            JObject jObject = JObject.Parse(dbJsonString);

            if (jObject.ContainsKey("equation"))
            {
                // Each key that is present replaces the field with a newly deserialized object
                // instead of filling the existing one.
                m_equation = JsonConvert.DeserializeObject<Equation>(jObject["equation"].ToString());
            }

            if (jObject.ContainsKey("distributionDataTable"))
            {
                m_distributionDataTable = JsonConvert.DeserializeObject<DataTable>(jObject["distributionDataTable"].ToString());
            }

            if (jObject.ContainsKey("correlation"))
            {
                m_correlation = JsonConvert.DeserializeObject<Correlation>(jObject["correlation"].ToString());
            }
            if (jObject.ContainsKey("regressionEquation"))
            {
                m_regressionEquation = JsonConvert.DeserializeObject<RegressionEquation>(jObject["regressionEquation"].ToString());
            }
            if (jObject.ContainsKey("dataGridViewControlDict"))
            {
                m_dataGridViewControlDict = JsonConvert.DeserializeObject<Dictionary<string, DataGridViewControl>>(jObject["dataGridViewControlDict"].ToString());
            }
        }


        #endregion

        #region PRIVATE METHODS
        /// <summary>
        /// Reads the Name/Value block written by CreateDefinitionDataTable, with the field name in
        /// column 0 and the value in column 1. Unlisted names are ignored, and GroupName and
        /// MethodData are not part of this block.
        /// </summary>
        private void ParseDefinition(IRange range)
        {
            if (range == null)
            {
                return;
            }

            for (int rowIndex = 0; rowIndex < range.RowCount; rowIndex++)
            {
                string name = range[rowIndex, 0].Text;
                string value = range[rowIndex, 1].Text;
                // Text is used for string fields and the raw Value for numbers; a row whose value
                // cell is empty is skipped, so that field keeps its current value, and a null
                // RSquare stays null.
                object objectValue = range[rowIndex, 1].Value;
                if (objectValue == null || objectValue.ToString().Length == 0)
                {
                    continue;
                }
                if (name == "Id")
                {
                    // The stored Id is kept only in the three transactional states; in any other
                    // state a new Guid is made, so loading the same sheet twice outside those
                    // states gives two different Ids. Guid.Parse throws FormatException on text
                    // that is not a Guid.
                    if (ApplicationSpace.ApplicationState == ApplicationState.TransactionalEdit || ApplicationSpace.ApplicationState == ApplicationState.TransactionalFullEdit ||
                            ApplicationSpace.ApplicationState == ApplicationState.TransactionalView)
                    {
                        Id = Guid.Parse(value);
                    }
                    else { Id = Guid.NewGuid(); }
                }
                else if (name == "Name")
                {
                    Name = value;
                }
                else if (name == "ColumnName")
                {
                    ColumnName = value;
                }
                else if (name == "Kind")
                {
                    Kind kind = Kind.Undefined;
                    // Parsing ignores case, so kind and KIND match the same member; text that
                    // names no Kind gives Undefined.
                    if (Enum.TryParse(value, true, out kind))
                    {
                        Kind = kind;
                    }
                    else
                    {
                        Kind = Kind.Undefined;
                    }
                }
                else if (name == "Value")
                {
                    Value = Convert.ToDouble(objectValue);
                }
                else if (name == "Method")
                {
                    Method = value;
                }
                else if (name == "Type")
                {
                    Type = value;
                }
                else if (name == "RSquare")
                {
                    RSquare = Convert.ToDouble(objectValue);
                }
                else if (name == "StandardError")
                {
                    // The StandardError row maps to StdEOrStdD, matching the name
                    // CreateDefinitionDataTable writes.
                    StdEOrStdD = Convert.ToDouble(objectValue);
                }
                else if (name == "Optimistic")
                {
                    Optimistic = Convert.ToDouble(objectValue);
                }
                else if (name == "Pessimistic")
                {
                    Pessimistic = Convert.ToDouble(objectValue);
                }
            }
        }
        /// <summary>
        /// Replaces the distribution table with the first table of the range's data set, read as
        /// formatted text, so each value arrives as the text shown in its cell. A null range or an
        /// empty data set leaves the current table as it is.
        /// </summary>
        private void ParseDistributionTable(IRange range)
        {
            if (range == null)
            {
                return;
            }

            DataSet dataSet = range.GetDataSet(GetDataFlags.FormattedText);
            if (dataSet == null || dataSet.Tables.Count == 0)
            {
                return;
            }

            // Clearing empties the old table's rows for any code still holding it through
            // DistributionDataTable before the field moves to the new copy.
            m_distributionDataTable?.Clear();
            m_distributionDataTable = dataSet.Tables[0].Copy();
        }
        /// <summary>
        /// Rebuilds the control dictionary from the Name/Value rows written by ToExcelWorksheet as
        /// a small state machine: Control.Name starts a new control and stores the previous one, a
        /// RowIndex row starts a pending cell, and the next ColumnIndex row completes it. Example:
        /// the rows Control.Name g1, RowIndex 3, ColumnIndex 2, SortOrder Ascending, Control.Name
        /// g2 store g1 with one cell at row 3, column 2 once g2 begins; the last control is stored
        /// after the loop.
        /// </summary>
        private void ParseControls(IRange range)
        {
            if (range == null)
            {
                return;
            }

            DataSet dataSet = range.GetDataSet(GetDataFlags.FormattedText);
            if (dataSet == null || dataSet.Tables.Count == 0)
            {
                return;
            }

            // The dictionary is cleared only after a data set is found, so a Controls block with
            // no data keeps the existing entries.
            m_dataGridViewControlDict.Clear();
            DataTable dataTable = dataSet.Tables[0];

            DataGridViewControl dataGridViewControl = null;
            DataGridViewControl.SelectedCellClass selectedCell = null;
            foreach (DataRow dataRow in dataTable.Rows)
            {
                string name = dataRow["Name"].ToString();
                object value = dataRow["Value"];
                // Rows with empty values are skipped, and Control.Type rows match no branch and
                // are ignored.
                if (value == null || value.ToString().Length == 0)
                {
                    continue;
                }
                if (name == "Control.Name")
                {
                    if (dataGridViewControl != null)
                    {
                        m_dataGridViewControlDict.Add(dataGridViewControl.Name, dataGridViewControl);
                    }
                    dataGridViewControl = new DataGridViewControl();
                    dataGridViewControl.Name = value.ToString();
                }
                else if (name == "SelectedCell.RowIndex")
                {
                    selectedCell = new DataGridViewControl.SelectedCellClass();
                    selectedCell.RowIndex = Convert.ToInt32(value);
                }
                else if (name == "SelectedCell.ColumnIndex")
                {
                    selectedCell.ColumnIndex = Convert.ToInt32(value);
                    // Only cells that pass IsValid are kept; an invalid cell is dropped, and the
                    // next RowIndex row starts a fresh one.
                    if (selectedCell.IsValid())
                    {
                        dataGridViewControl.SelectedCells.Add(selectedCell);
                    }
                }
                else if (name == "SortedColumnIndex")
                {
                    dataGridViewControl.SortedColumnIndex = Convert.ToInt32(value);
                }
                else if (name == "SortOrder")
                {
                    SortOrder sortOrder = SortOrder.None;
                    // This Enum.TryParse overload is case-sensitive; text that fails to parse
                    // leaves the control's sort order as it was.
                    if (Enum.TryParse(value.ToString(), out sortOrder))
                    {
                        dataGridViewControl.SortOrder = sortOrder;
                    }
                }
            }
            // The last control has no following Control.Name row to trigger its storing, so it is
            // stored here.
            if (dataGridViewControl != null)
            {
                m_dataGridViewControlDict.Add(dataGridViewControl.Name, dataGridViewControl);
            }
        }

        /// <summary>
        /// Follows the same Name/Value steps as ParseControls, including clearing the dictionary
        /// once a data set is found and storing each control when the next Control.Name row or the
        /// end of the rows is reached.
        /// </summary>
        private void ParseCalibrations(IRange range)
        {
            if (range == null)
            {
                return;
            }

            DataSet dataSet = range.GetDataSet(GetDataFlags.FormattedText);
            if (dataSet == null || dataSet.Tables.Count == 0)
            {
                return;
            }

            m_dataGridViewControlDict.Clear();
            DataTable dataTable = dataSet.Tables[0];

            DataGridViewControl dataGridViewControl = null;
            DataGridViewControl.SelectedCellClass selectedCell = null;
            foreach (DataRow dataRow in dataTable.Rows)
            {
                string name = dataRow["Name"].ToString();
                object value = dataRow["Value"];
                if (value == null || value.ToString().Length == 0)
                {
                    continue;
                }
                if (name == "Control.Name")
                {
                    if (dataGridViewControl != null)
                    {
                        m_dataGridViewControlDict.Add(dataGridViewControl.Name, dataGridViewControl);
                    }
                    dataGridViewControl = new DataGridViewControl();
                    dataGridViewControl.Name = value.ToString();
                }
                else if (name == "SelectedCell.RowIndex")
                {
                    selectedCell = new DataGridViewControl.SelectedCellClass();
                    selectedCell.RowIndex = Convert.ToInt32(value);
                }
                else if (name == "SelectedCell.ColumnIndex")
                {
                    selectedCell.ColumnIndex = Convert.ToInt32(value);
                    if (selectedCell.IsValid())
                    {
                        dataGridViewControl.SelectedCells.Add(selectedCell);
                    }
                }
                else if (name == "SortedColumnIndex")
                {
                    dataGridViewControl.SortedColumnIndex = Convert.ToInt32(value);
                }
                else if (name == "SortOrder")
                {
                    SortOrder sortOrder = SortOrder.None;
                    if (Enum.TryParse(value.ToString(), out sortOrder))
                    {
                        dataGridViewControl.SortOrder = sortOrder;
                    }
                }
            }
            if (dataGridViewControl != null)
            {
                m_dataGridViewControlDict.Add(dataGridViewControl.Name, dataGridViewControl);
            }
        }
        /// <summary>
        /// Builds the eleven-row Name/Value table that ParseDefinition reads back; numbers use the
        /// round-trip format R with the invariant culture, so their text does not depend on the
        /// user's regional settings.
        /// </summary>
        private DataTable CreateDefinitionDataTable()
        {
            DataTable dataTable = new DataTable();
            dataTable.Columns.Add("Name", typeof(String));
            dataTable.Columns.Add("Value", typeof(String));
            dataTable.Rows.Add("Id", m_id.ToString());
            dataTable.Rows.Add("Name", m_name);
            dataTable.Rows.Add("ColumnName", m_columnName);
            dataTable.Rows.Add("Kind", m_kind.ToString());
            dataTable.Rows.Add("Value", GlobalDefinitions.ConvertNullableDoubleToString(m_value, "R", CultureInfo.InvariantCulture));
            dataTable.Rows.Add("Method", m_method);
            dataTable.Rows.Add("Type", m_type);
            dataTable.Rows.Add("RSquare", GlobalDefinitions.ConvertNullableDoubleToString(m_rSquare, "R", CultureInfo.InvariantCulture));
            dataTable.Rows.Add("StandardError", GlobalDefinitions.ConvertNullableDoubleToString(m_stdEOrStdD, "R", CultureInfo.InvariantCulture));
            dataTable.Rows.Add("Optimistic", GlobalDefinitions.ConvertNullableDoubleToString(m_optimistic, "R", CultureInfo.InvariantCulture));
            dataTable.Rows.Add("Pessimistic", GlobalDefinitions.ConvertNullableDoubleToString(m_pessimistic, "R", CultureInfo.InvariantCulture));

            return dataTable;
        }
        #endregion
        #region FINDING OBJECT METHODS
        /// <summary>
        /// Parses grid state stored as escaped XML text, turning only &amp;lt; and &amp;gt; back
        /// into angle brackets before loading. Errors are shown in a message box and not rethrown,
        /// so the caller continues with whatever controls were read before the failure.
        /// </summary>
        public void ControlsFromXMLString(String xmlString)
        {
            if (String.IsNullOrEmpty(xmlString))
            {
                return;
            }
            string xmlFileName = "";
            try
            {
                xmlString = xmlString.Replace("&lt;", "<").Replace("&gt;", ">");
                xmlFileName = GlobalDefinitions.GetTempPath() + "tempControls.xml";

                XmlDocument xmlDocument = new XmlDocument();
                // The document is saved to a temporary file and loaded again before reading; the
                // finally block deletes that file whether or not reading succeeded.
                xmlDocument.LoadXml(xmlString);
                xmlDocument.Save(xmlFileName);
                xmlDocument.Load(xmlFileName);
                // This path matches only a root element named Controls; any other root gives null,
                // and ReadControls then returns without adding anything.
                XmlNode controlsNode = xmlDocument.SelectSingleNode("Controls");
                ReadControls(controlsNode);
            }
            catch (Exception exception)
            {
                ApplicationSpace.EvroRixMessageBox.Show(exception.Message,
                        "FilterConditions From String Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally 
            { 
                if(System.IO.File.Exists(xmlFileName))
                {
                    System.IO.File.Delete(xmlFileName);
                }
            }
        }


        /// <summary>
        /// Loads this content from one XML node plus side files in findingFolderPath, after
        /// resetting every field with SetDefault. Absent attributes leave the defaults in place.
        /// The Finding's own parts (description, filter conditions, property and data-grid tables)
        /// are filled only while its copy is empty.
        /// </summary>
        public void FromXML(XmlNode findingNode, string findingFolderPath, Finding finding)
        {
            SetDefault();

            // With a null node the instance stays default, with Id Guid.Empty, so IsDefault
            // returns true.
            if (findingNode == null)
            {
                return;
            }

            // The GroupName attribute serves two purposes: text that parses as a Guid becomes the
            // Id and no group name is set; otherwise a new Guid is made and the text is kept as
            // the group name. A Guid string therefore yields that Id, while Labour yields a fresh
            // Id and the group name Labour.
            string text = GlobalDefinitions.GetAttributeValue(findingNode, "GroupName");
            if (Guid.TryParse(text, out m_id))
            {
                m_id = Guid.Parse(text);
            }
            else
            {
                m_id = Guid.NewGuid();
                text = GlobalDefinitions.GetAttributeValue(findingNode, "GroupName");
                if (text != null)
                {
                    m_groupName = text;
                }
            }

            text = GlobalDefinitions.GetAttributeValue(findingNode, "Name");
            if (text != null)
            {
                m_name = text;
            }

            text = GlobalDefinitions.GetAttributeValue(findingNode, "ColumnName");
            if (text != null)
            {
                m_columnName = text;
            }
            if (finding.Description == string.Empty)
            {
                text = GlobalDefinitions.GetAttributeValue(findingNode, "Description");
                if (text != null)
                {
                    finding.Description = text;
                }
            }
            text = GlobalDefinitions.GetAttributeValue(findingNode, "Value");
            if (text != null)
            {
                // Numbers in attributes are read with the invariant culture, so 1.5 means one and
                // a half on any machine.
                m_value = GlobalDefinitions.ConvertStringToNullableDouble(text, CultureInfo.InvariantCulture);
            }

            text = GlobalDefinitions.GetAttributeValue(findingNode, "Method");
            if (text != null)
            {
                m_method = text;
            }
            text = GlobalDefinitions.GetAttributeValue(findingNode, "Type");
            if (text != null)
            {
                m_type = text;
            }
            text = GlobalDefinitions.GetAttributeValue(findingNode, "RSquare");
            if (text != null)
            {
                m_rSquare = GlobalDefinitions.ConvertStringToNullableDouble(text, CultureInfo.InvariantCulture);
            }
            text = GlobalDefinitions.GetAttributeValue(findingNode, "StandardError");
            if (text != null)
            {
                m_stdEOrStdD = GlobalDefinitions.ConvertStringToNullableDouble(text, CultureInfo.InvariantCulture);
            }

            text = GlobalDefinitions.GetAttributeValue(findingNode, "MethodData");
            if (text != null)
            {
                // MethodData is kept as raw text and also parsed into the control dictionary,
                // which is empty at this point because SetDefault cleared it.
                m_methodData = text;
                String value = text;
                ControlsFromXMLString(value);
            }


            text = GlobalDefinitions.GetAttributeValue(findingNode, "FilterConditions");
            if (text != null)
            {
                String value = text.ToString();
                if (finding.FilterConditions.IsEmptyCondition())
                {
                    finding.FilterConditions.FromXMLString(value);
                }
            }

            text = GlobalDefinitions.GetAttributeValue(findingNode, "Equation");
            if (text != null)
            {
                String value = text.ToString();
                m_equation.FromXMLString(value);
            }


            // Side-file paths are built by joining strings directly, so findingFolderPath needs
            // its trailing separator; without one, the folder and file names run together into a
            // single name.
            String xmlFileTag;
            xmlFileTag = GlobalDefinitions.GetKBControlFileName(GlobalDefinitions.KBFileTagEnum.Correlation);
            string XAxisCorrelationFilePath = findingFolderPath + xmlFileTag;
            xmlFileTag = GlobalDefinitions.GetKBControlFileName(GlobalDefinitions.KBFileTagEnum.RegressionEquation);
            string XAxisScatterFilePath = findingFolderPath + xmlFileTag;

            xmlFileTag = GlobalDefinitions.GetKBControlFileName(GlobalDefinitions.KBFileTagEnum.PropertyDataCSV);
            string propertyDataPathCSV = findingFolderPath + xmlFileTag;

            xmlFileTag = GlobalDefinitions.GetKBControlFileName(GlobalDefinitions.KBFileTagEnum.DataGridDataCSV);
            string dataGridDataPathCSV = findingFolderPath + xmlFileTag;

            xmlFileTag = GlobalDefinitions.GetKBControlFileName(GlobalDefinitions.KBFileTagEnum.DistributionDataCSV);
            string distributionPathCSV = findingFolderPath + xmlFileTag;

            xmlFileTag = GlobalDefinitions.GetKBControlFileName(GlobalDefinitions.KBFileTagEnum.CostObjectData);
            string costObjectFullPath = findingFolderPath + xmlFileTag;


            // Correlation and regression come from their own XML files in the folder rather than
            // from attributes.
            m_correlation.FromXMLFile(XAxisCorrelationFilePath);
            m_regressionEquation.FromXMLFile(XAxisScatterFilePath);
            // The property and data-grid tables are read from CSV first and from the Excel file
            // only when the CSV gives an empty table, and only while the Finding's table is still
            // empty.
            if (finding.IsDataTableEmpty(finding.PropertyDataTable))
            {
                finding.PropertyDataTable = ApplicationSpace.Workspace.TempEvroRixFile.CSVFileToDataTable(propertyDataPathCSV);
                if (finding.IsDataTableEmpty(finding.PropertyDataTable))
                {
                    string propertyDataPathEXCEl = findingFolderPath + GlobalDefinitions.GetKBControlFileName(GlobalDefinitions.KBFileTagEnum.PropertyDataEXCEL);
                    finding.PropertyDataTable = ApplicationSpace.Workspace.TempEvroRixFile.ExcelFileToDataTable(propertyDataPathEXCEl);
                }
            }
            if (finding.IsDataTableEmpty(finding.DataGridDataTable))
            {
                finding.DataGridDataTable = ApplicationSpace.Workspace.TempEvroRixFile.CSVFileToDataTable(dataGridDataPathCSV);
                if (finding.IsDataTableEmpty(finding.DataGridDataTable))
                {
                    string dataGridDataPathEXCEL = findingFolderPath + GlobalDefinitions.GetKBControlFileName(GlobalDefinitions.KBFileTagEnum.DataGridDataEXCEL);
                    finding.DataGridDataTable = ApplicationSpace.Workspace.TempEvroRixFile.ExcelFileToDataTable(dataGridDataPathEXCEL);
                }
                finding.Observations = finding.DataGridDataTable.Rows.Count;
            }
            // Unlike the two tables above, the distribution table falls back to Excel only when
            // the CSV read returns null, not when it returns an empty table.
            m_distributionDataTable = ApplicationSpace.Workspace.TempEvroRixFile.CSVFileToDataTable(distributionPathCSV);
            if (m_distributionDataTable == null)
            {
                string distributionPathEXCEL = findingFolderPath + GlobalDefinitions.GetKBControlFileName(GlobalDefinitions.KBFileTagEnum.DistributionDataEXCEL);
                m_distributionDataTable = ApplicationSpace.Workspace.TempEvroRixFile.ExcelFileToDataTable(distributionPathEXCEL);
            }
            // The field is set directly, so the property setter does not rename the result to Cost
            // Objects; the name passed in is that of the fresh table SetDefault created.
            m_costObjectDataTable = GlobalDefinitions.DataTableFromExcelFile(costObjectFullPath, m_costObjectDataTable.TableName);

            // When no column name was stored, one is derived: Curve Fit takes the correlation's Y
            // axis, MultiCurve Fit its X axis, and any other method the first selected cell of the
            // main grid, whose index is checked against the data-grid columns before its header is
            // parsed. Example: ColumnIndex 2 in a 5-column grid uses the parsed name of column 2,
            // while -1 or 5 leaves the name empty.
            if (m_columnName == String.Empty)
            {
                if (m_method == "Curve Fit")
                {
                    m_columnName = m_correlation.YAxisName;
                }
                else if (m_method == "MultiCurve Fit")
                {
                    m_columnName = m_correlation.XAxisName;
                }
                    else
                {
                    if (m_dataGridViewControlDict.ContainsKey("dataGridViewDataTabMainGrid"))
                    {
                        if (m_dataGridViewControlDict["dataGridViewDataTabMainGrid"].SelectedCells.Count > 0)
                        {
                            int columnIndex = m_dataGridViewControlDict["dataGridViewDataTabMainGrid"].SelectedCells[0].ColumnIndex;
                            if (columnIndex >= 0 && columnIndex < finding.DataGridDataTable.Columns.Count)
                            {
                                DataColumn DataColumn = finding.DataGridDataTable.Columns[columnIndex];
                                ColumnInfo columnInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(DataColumn.ColumnName);
                                m_columnName = columnInfo.Name;
                            }
                        }
                    }
                }
            }
        }
        #endregion
        #region PRIVATE METHODS
        /// <summary>
        /// Reads every Control child element and passes only those whose Type attribute is
        /// DataGridView to ReadDataGridViewControl; other types are ignored.
        /// </summary>
        private void ReadControls(XmlNode controlsNode)
        {
            if (controlsNode == null) { return; }

            XmlNodeList childNodes = controlsNode.SelectNodes("./Control");
            foreach (XmlNode childNode in childNodes)
            {
                if (childNode.Attributes["Type"].Value == "DataGridView")
                {
                    ReadDataGridViewControl(childNode);
                }
            }
        }
        /// <summary>
        /// Builds one grid control from XML. A control with no SelectedCells element is not stored
        /// at all, sort state included. Cells get only indexes here and no column names, so their
        /// ColumnIndex is what ToExcelWorksheet later writes.
        /// </summary>
        private void ReadDataGridViewControl(XmlNode controlNode)
        {
            DataGridViewControl dataGridViewControl = new DataGridViewControl();
            dataGridViewControl.Name = controlNode.Attributes["Name"].Value;
            XmlNode XmlNode = controlNode.SelectSingleNode("./SelectedCells");
            if (XmlNode == null) { return; }

            String tempInt32;
            XmlNodeList selectedCellNodeList = XmlNode.SelectNodes("./SelectedCell");
            foreach (XmlNode selectedCellNode in selectedCellNodeList)
            {
                DataGridViewControl.SelectedCellClass selectedCell = new DataGridViewControl.SelectedCellClass();
                selectedCell.RowIndex = GlobalDefinitions.GetNodeIntValueFromPath(selectedCellNode, "./RowIndex");
                selectedCell.ColumnIndex = GlobalDefinitions.GetNodeIntValueFromPath(selectedCellNode, "./ColumnIndex");
                dataGridViewControl.SelectedCells.Add(selectedCell);
            }

            dataGridViewControl.SortedColumnIndex = GlobalDefinitions.GetNodeIntValueFromPath(controlNode, "./SortedColumn");

            // Only the exact texts Ascending and Descending set the order; anything else keeps
            // DataGridViewControl's default.
            tempInt32 = GlobalDefinitions.GetNodeTextValueFromPath(controlNode, "./SortOrder");
            if (tempInt32 == "Ascending")
            {
                dataGridViewControl.SortOrder = SortOrder.Ascending;
            }
            else if (tempInt32 == "Descending")
            {
                dataGridViewControl.SortOrder = SortOrder.Descending;
            }


            // Add throws if an earlier Control element had the same Name.
            m_dataGridViewControlDict.Add(dataGridViewControl.Name, dataGridViewControl);


        }
        #endregion
        /// <summary>
        /// Returns mean plus one standard deviation, or null when either of those inputs is null;
        /// mean 100 and stdDev 15 give 115.
        /// </summary>
        public double? CalculatePessimistic(double? mean, double? stdDev, double? max)
        {
            if (!mean.HasValue || !stdDev.HasValue)
            {
                return null;
            }

            return mean.Value + stdDev.Value;
        }
        /// <summary>
        /// Returns mean minus one standard deviation, floored at zero, or null when either of those
        /// inputs is null. Example: mean 100 and stdDev 15 give 85, and mean 10 with stdDev 15
        /// gives -5, which becomes 0.0.
        /// </summary>
        public double? CalculateOptimistic(double? mean, double? stdDev, double? min)
        {
            if (!mean.HasValue || !stdDev.HasValue)
            {
                return null;
            }

            double calcValue = mean.Value - stdDev.Value;
            if (calcValue > 0)
            {
                return calcValue;
            }
            else
            {
                return 0.0;
            }
        }
    }
}

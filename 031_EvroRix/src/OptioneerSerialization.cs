/*
 * Models a finding and saves it to or loads it from an Excel workbook through SpreadsheetGear: one
 * Definition sheet plus one sheet per content. ToExcelFile writes name/value rows and then
 * optional FilterConditions, Property and DataGrid blocks to the Definition sheet, registering
 * each block as a workbook defined name, and has each FindingContent write its own sheet.
 * FromExcelFile reads Definition through its rows and defined names and builds a FindingContent
 * from every other sheet. DataGridViewControl and SelectedCellClass hold a grid's name, sort and
 * selected cells for Json.NET serialization, which leaves the column indexes out.
 */
using System;
using System.Linq;
using System.Data;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows.Forms;
using SpreadsheetGear;
using SpreadsheetGear.Data;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using ApplicationSpace = EvroRix.ApplicationSpace;

namespace EvroRix
{
    public class DataGridViewControl
    {
        public class SelectedCellClass
        {
            public SelectedCellClass()
            {
                m_columnName = string.Empty;
                m_columnIndex = -1;
                m_rowIndex = -1;
            }

            string m_columnName;
            int m_columnIndex;
            int m_rowIndex;

            public string ColumnName { get => m_columnName; set => m_columnName = value; }
            public int ColumnIndex { get => m_columnIndex; set => m_columnIndex = value; }
            public int RowIndex { get => m_rowIndex; set => m_rowIndex = value; }
            

            /// <summary>
            /// A cell counts as located when it has a row and either a column name or a column
            /// index. A freshly built instance is invalid.
            /// </summary>
            public bool IsValid()
            {
                if (m_columnName != string.Empty || m_columnIndex != -1)
                    if (m_rowIndex != -1)
                        return true;
                return false;
            }

            /// <summary>
            /// Json.NET calls ShouldSerialize methods by naming convention. Returning false keeps
            /// ColumnIndex out of the JSON, so a cell is stored by column name and row only.
            /// </summary>
            public bool ShouldSerializeColumnIndex()
            {
                return false;
            }
        }

        string m_name = "";
        string m_sortedColumnName = string.Empty;
        int m_sortedColumnIndex = -1;
        private GlobalDefinitions.KBControlTypeEnum m_type;
        private SortOrder m_sortOrder;
        private List<SelectedCellClass> m_selectedCells = new List<SelectedCellClass>();
        
        [JsonConverter(typeof(Newtonsoft.Json.Converters.StringEnumConverter))]
        public GlobalDefinitions.KBControlTypeEnum Type { get => m_type; set => m_type = value; }
        public string Name { get => m_name; set => m_name = value; }
        public string SortedColumnName { get => m_sortedColumnName; set => m_sortedColumnName = value; }
        public int SortedColumnIndex { get => m_sortedColumnIndex; set => m_sortedColumnIndex = value; }

        [JsonConverter(typeof(Newtonsoft.Json.Converters.StringEnumConverter))]
        public SortOrder SortOrder { get => m_sortOrder; set => m_sortOrder = value; }
        public List<SelectedCellClass> SelectedCells { get => m_selectedCells; set => m_selectedCells = value; }

        /// <summary>
        /// The same convention keeps the sorted column's index out of the JSON; only its name and
        /// the sort order are written.
        /// </summary>
        public bool ShouldSerializeSortedColumnIndex()
        {
            return false;
        }
    }

    public class Finding
    {
        public Guid Id { get; set; }
        public GlobalDefinitions.FindingType Type { get; set; }
        public string Name { get; set; }
        public string Version { get; set; }
        public GlobalDefinitions.FilterConditions FilterConditions { get; set; }

        public DataTable PropertyDataTable { get; set; }
        public DataTable DataGridDataTable { get; set; }
        public long Observations { get; set; }
        public string Description { get; set; }
        public UpdateValidation UpdateValidation { get; set; }
        /// <summary>
        /// Keyed by each content's Name, as FromExcelFile adds them. Index access elsewhere relies
        /// on insertion order.
        /// </summary>
        public OrderedDictionary FindingContents { get; set; }

        FindingContent _selectedFindingContent;
        public FindingContent SelectedFindingContent
        {
            get
            {
                // For an input finding with exactly one content and nothing selected, the getter
                // selects that content on first read and keeps it.
                if (_selectedFindingContent == null && Type == GlobalDefinitions.FindingType.InputFinding && FindingContents.Count == 1)
                    _selectedFindingContent = (FindingContent)FindingContents[0];
                    
                return _selectedFindingContent;
            }
            set
            {
                _selectedFindingContent = value;
            }
        }
        public Finding()
        {
            Id = Guid.NewGuid();
            Type = GlobalDefinitions.FindingType.InputFinding;
            Version = ApplicationSpace.ApplicationInfo.GetVersion();
            FilterConditions = new GlobalDefinitions.FilterConditions();
            FindingContents = new OrderedDictionary();
            PropertyDataTable = new DataTable();
            DataGridDataTable = new DataTable();
            SelectedFindingContent = null;
            Observations = 0;
            Description = string.Empty;
            UpdateValidation = new UpdateValidation();
        }

        /// <summary>
        /// Builds a new Finding with the same Id, name, type and version, so the result stands for
        /// the same finding. Tables go through DataTable.Copy, while filter conditions, update
        /// validation and each content go through their own Copy methods.
        /// </summary>
        public Finding Copy()
        {
            Finding finding = new Finding();
            finding.Id = Id;
            finding.Name = Name;
            finding.Type = Type;
            finding.Version = Version;
            finding.FilterConditions = FilterConditions.Copy();
            finding.PropertyDataTable = PropertyDataTable.Copy();
            finding.DataGridDataTable = DataGridDataTable.Copy();
            finding.Observations = Observations;
            finding.Description = Description;
            finding.UpdateValidation.Copy(this.UpdateValidation);

            foreach (DictionaryEntry pair in FindingContents)
                finding.FindingContents.Add(pair.Key, ((FindingContent)pair.Value).Copy());

            // The selection is looked up by name in the copy's dictionary, so it points at the
            // copied content and not the original. Reading SelectedFindingContent here can also
            // auto-select on this instance.
            if (SelectedFindingContent != null)
                finding.SelectedFindingContent = (FindingContent)finding.FindingContents[SelectedFindingContent.Name];
            return finding;
        }

        /// <summary>
        /// Null and zero-row tables are treated alike, so WriteDefinition skips their block.
        /// </summary>
        public bool IsDataTableEmpty(DataTable dt)
        {
            if (dt == null || dt.Rows.Count == 0)
                return true;
            return false;
        }

        /// <summary>
        /// Writes six name/value rows from A1. Each optional non-empty block gets a bold title at
        /// the cell GetNextACellString returns for offset 2 and its data at the cell for offset 1.
        /// The data range is registered under the per-sheet defined name that ReadDefinition later
        /// looks up.
        /// </summary>
        private void WriteDefinition(IWorksheet worksheet, bool forCalibrationRun)
        {
            if (worksheet == null)
                return;

            worksheet.Name = "Definition";

            IRange range = worksheet.Cells["A1"];
            
            DataTable dataTable = GlobalDefinitions.CreateNameValueDataTable();
            dataTable.Rows.Add(new object[] { "Id", Id.ToString() });
            dataTable.Rows.Add(new object[] { "Name", Name });
            dataTable.Rows.Add(new object[] { "Type", Type.ToString() });
            dataTable.Rows.Add(new object[] { "Observations", Observations });
            dataTable.Rows.Add(new object[] { "Description", Description });
            dataTable.Rows.Add(new object[] { "Version", Version });
            // NoColumnHeaders keeps these rows headerless, which is the shape ReadDefinition
            // scans: parameter in the first column, value in the second.
            range.CopyFromDataTable(dataTable, SetDataFlags.NoColumnHeaders);

            INames names = worksheet.Workbook.Names;

            if (!FilterConditions.IsEmptyCondition())
            {
                string cellString = GlobalDefinitions.GetNextACellString(worksheet, 2);
                worksheet.Cells[cellString].Value = "FilterConditions";
                worksheet.Cells[cellString].Font.Bold = true;
                cellString = GlobalDefinitions.GetNextACellString(worksheet, 1);

                range = worksheet.Cells[cellString];
                FilterConditions.ToExcelWorksheet(range);
                names.Add(GlobalDefinitions.GetDefinedName(worksheet, "FilterConditions"), GlobalDefinitions.GetDefineNameString(range));
            }

            if (!IsDataTableEmpty(PropertyDataTable))
            {
                string cellString = GlobalDefinitions.GetNextACellString(worksheet, 2);
                worksheet.Cells[cellString].Value = "Property";
                worksheet.Cells[cellString].Font.Bold = true;
                cellString = GlobalDefinitions.GetNextACellString(worksheet, 1);

                range = worksheet.Cells[cellString];
                range.CopyFromDataTable(PropertyDataTable, SetDataFlags.None);
                names.Add(GlobalDefinitions.GetDefinedName(worksheet, "Property"), GlobalDefinitions.GetDefineNameString(range));
            }

            if (!IsDataTableEmpty(DataGridDataTable))
            {
                string cellString = GlobalDefinitions.GetNextACellString(worksheet, 2);
                worksheet.Cells[cellString].Value = "DataGrid";
                worksheet.Cells[cellString].Font.Bold = true;
                cellString = GlobalDefinitions.GetNextACellString(worksheet, 1);

                range = worksheet.Cells[cellString];
                // Clone copies only the schema, so the Id column's type can be switched to string
                // before any row is imported. A column's DataType cannot be changed once it holds
                // data.
                DataTable dtData = DataGridDataTable.Clone();
                dtData.Columns["Id"].DataType = typeof(string);
                foreach (DataRow row in DataGridDataTable.Rows)
                    dtData.ImportRow(row);

                foreach (DataColumn column in dtData.Columns)
                {
                    // Each header is renamed through the workspace helper. For a calibration run,
                    // columns whose original name ends in _metric also lose that suffix.
                    string newName = ApplicationSpace.Workspace.GetAdjustedColumnNameWithUNCInfo(column.ColumnName, true);
                    if(forCalibrationRun && column.ColumnName.EndsWith("_metric"))
                        newName = newName.Replace("_metric", string.Empty);

                    dtData.Columns[column.ColumnName].ColumnName = newName;
                }

                range.CopyFromDataTable(dtData, SetDataFlags.None);
                names.Add(GlobalDefinitions.GetDefinedName(worksheet, "DataGrid"), GlobalDefinitions.GetDefineNameString(range));
            }
        }

        /// <summary>
        /// Reads name/value rows from the top of the used range until the first empty parameter
        /// cell. It then restores the optional blocks by matching the workbook names
        /// WriteDefinition registered, so unknown parameters are ignored.
        /// </summary>
        private void ReadDefinition(IWorksheet worksheet)
        {
            if (worksheet == null)
                return;

            IRange usedRange = worksheet.UsedRange;
            for (int row = 0; row < usedRange.RowCount; row++)
            {
                string parameter = usedRange[row, 0].Text;
                string value = usedRange[row, 1].Text;
                object valueObject = usedRange[row, 1].Value;

                if (string.IsNullOrEmpty(parameter))
                {
                    break;
                }
                else if (parameter == "Id")
                {
                    // The stored Id is kept only in the three transactional states. Any other
                    // state gives the loaded finding a fresh Id, so the same file opened twice
                    // yields two distinct findings.
                    if (ApplicationSpace.ApplicationState == GlobalDefinitions.ApplicationState.TransactionalEdit ||
                        ApplicationSpace.ApplicationState == GlobalDefinitions.ApplicationState.TransactionalFullEdit ||
                        ApplicationSpace.ApplicationState == GlobalDefinitions.ApplicationState.TransactionalView)
                        Id = Guid.Parse(value);
                    else
                        Id = Guid.NewGuid();
                }
                else if (parameter == "Name")
                {
                    Name = value;
                }
                else if (parameter == "Type")
                {
                    // When the option forces cost object findings, the stored type is ignored.
                    // Otherwise, text that does not parse as a FindingType falls back to
                    // InputFinding.
                    if (ApplicationSpace.ApplicationOptions.CreateCostObjectFindingOnly)
                    {
                        Type = GlobalDefinitions.FindingType.CostObjectFinding;
                    }
                    else
                    {
                        GlobalDefinitions.FindingType type = GlobalDefinitions.FindingType.InputFinding;
                        if (Enum.TryParse<GlobalDefinitions.FindingType>(valueObject.ToString(), out type))
                            Type = type;
                        else
                            Type = GlobalDefinitions.FindingType.InputFinding;
                    }
                }
                else if (parameter == "Observations")
                {
                    // Uses the raw cell value rather than its displayed text, so a numeric cell
                    // converts directly.
                    Observations = System.Convert.ToInt64(valueObject);
                }
                else if (parameter == "Description")
                {
                    Description = value;
                }
            }

            // Every workbook name is checked against all three per-sheet names, so the order in
            // which the blocks were written does not matter.
            foreach (IName name in worksheet.Workbook.Names)
            {
                if (name.Name == GlobalDefinitions.GetDefinedName(worksheet, "FilterConditions"))
                    FilterConditions.FromExcelWorksheet(name.RefersToRange);

                if (name.Name == GlobalDefinitions.GetDefinedName(worksheet, "Property"))
                    ParsePropertyTable(name.RefersToRange, this);

                if (name.Name == GlobalDefinitions.GetDefinedName(worksheet, "DataGrid"))
                    ParseDataGridTable(name.RefersToRange, this);
            }
        }   

        public static void ParsePropertyTable(IRange range, Finding finding)
        {
            if (range == null)
                return;
            // FormattedText reads cells as their displayed text, and only the first table of the
            // resulting set is used.
            DataSet dataSetKB = range.GetDataSet(GetDataFlags.FormattedText);

            if (dataSetKB == null || dataSetKB.Tables.Count == 0)
                return;

            // Replaces the property table with a copy of the first table read. Nothing changes
            // when the range is null or yields no table.
            finding.PropertyDataTable.Clear();
            finding.PropertyDataTable = dataSetKB.Tables[0].Copy();
        }

        public static void ParseDataGridTable(IRange range, Finding finding)
        {
            if (range == null)
                return;

            DataSet dataSetKB = range.GetDataSet(GetDataFlags.FormattedText);

            if (dataSetKB == null || dataSetKB.Tables.Count == 0)
                return;

            finding.DataGridDataTable.Clear();
            DataTable originalDataTable = dataSetKB.Tables[0];

            // The table read from the sheet goes through GlobalDefinitions.GetAdjustedDataTable
            // before it replaces the grid table.
            finding.DataGridDataTable = GlobalDefinitions.GetAdjustedDataTable(originalDataTable);
        }

        /// <summary>
        /// Writes Definition onto the new workbook's Sheet1, then adds one sheet per content,
        /// numbered from 1 in dictionary order. It saves as an Open XML workbook and closes the
        /// workbook.
        /// </summary>
        public void ToExcelFile(string findingFileName, bool forCalibrationRun)
        {
            IWorkbook workbook = Factory.GetWorkbook();
            IWorksheet worksheet = workbook.Worksheets["Sheet1"];

            WriteDefinition(worksheet, forCalibrationRun);

            int count = 1;
            foreach (DictionaryEntry pair in FindingContents)
            {
                worksheet = workbook.Worksheets.Add();         
                ((FindingContent)pair.Value).ToExcelWorksheet(worksheet, count++);
            }

            workbook.SaveAs(findingFileName, FileFormat.OpenXMLWorkbook);
            workbook.Close();
        }

        /// <summary>
        /// Every sheet not named Definition becomes a FindingContent built with the Id the finding
        /// has at that moment. Sheets read before Definition therefore get an Id that
        /// ReadDefinition may later replace. A content whose Name is already a key makes Add throw.
        /// </summary>
        public void FromExcelFile(string findingFileName)
        {
            IWorkbook workbook = Factory.GetWorkbook(findingFileName);
            foreach (IWorksheet worksheet in workbook.Worksheets)
            {
                if (worksheet.Name == "Definition")
                {
                    ReadDefinition(worksheet);
                }
                else
                {
                    FindingContent findingContent = new FindingContent(Id);
                    findingContent.FromExcelWorksheet(worksheet, this);
                    FindingContents.Add(findingContent.Name, findingContent);
                }
            }
            workbook.Close();
        }

        /// <summary>
        /// Linear search by content Id, returning null when nothing matches.
        /// </summary>
        public FindingContent GetFindingContent(Guid findingContentId)
        {
            foreach (DictionaryEntry pair in FindingContents)
            {
                FindingContent findingContent = (FindingContent)pair.Value;
                if (findingContent.Id == findingContentId)
                {
                    return findingContent;
                }
            }
            return null;
        }

        /// <summary>
        /// Also returns the content's position in insertion order, which matches index access on
        /// FindingContents.
        /// </summary>
        public Tuple<int, FindingContent> GetFindingContentTuple(Guid findingContentId)
        {
            for(int i=0;i<FindingContents.Count;i++)
            {
                FindingContent findingContent = (FindingContent)FindingContents[i];
                if (findingContent.Id == findingContentId)
                {
                    return new Tuple<int, FindingContent>(i, findingContent);
                }
            }
            return null;
        }

        /// <summary>
        /// Looks up by dictionary key, which equals Name for contents added by FromExcelFile.
        /// GetFindingContentTuple(string) compares each content's Name instead.
        /// </summary>
        public FindingContent GetFindingContent(string findingContentName)
        {
            if (FindingContents.Contains(findingContentName))
            {
                return (FindingContent)FindingContents[findingContentName];
            }
            return null;
        }

        public Tuple<int, FindingContent> GetFindingContentTuple(string findingContentName)
        {
            for (int i = 0; i < FindingContents.Count; i++)
            {
                FindingContent findingContent = (FindingContent)FindingContents[i];
                if (findingContent.Name == findingContentName)
                {
                    return new Tuple<int, FindingContent>(i, findingContent);
                }
            }
            return null;
        }
  }
}

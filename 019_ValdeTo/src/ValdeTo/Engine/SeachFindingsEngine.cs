/*
 * Backs a findings browser over SQLite data. It opens a catalog database of data sets and fills a
 * data-set table from a full-text search of it. Once a data set is chosen, it connects that set's
 * own database and loads its finding-to-category table, its findings and a finding's contents. The
 * category table is turned into editable properties: string columns become pick lists, and paired
 * _Min/_Max double columns become numeric ranges. Query conditions filter both the category
 * choices and the findings. Each step reads a table or selection the previous step set, so the
 * catalog search must run before SetDataSetId, and UpdateSelectedFinding before
 * UpdateFindingContentsViewDataSource.
 */
using Newtonsoft.Json;
using ValdeTo.Model;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using ValvoVex.Engine.SQLite;
using ValvoVex.Model;

namespace ValdeTo.Engine
{
    public class SeachFindingsEngine
    {
        /// <summary>
        /// Holds the open connections, keyed by data-set id; it is created once and kept when
        /// SetDefaultValues resets the rest.
        /// </summary>
        private SQLiteDBEngine _sqliteDBEngine;

        /// <summary>
        /// Records the chosen data set and finding; GetSelectedFindingJsonString serializes it.
        /// </summary>
        private SelectedFinding _selectedFinding;
        public SelectedFinding SelectedFinding
        {
            get => _selectedFinding;
            set => _selectedFinding = value;
        }

        /// <summary>
        /// Rows from the catalog search, with DataSetId typed as Guid and sorted by Name;
        /// SetDataSetId looks the chosen id up here.
        /// </summary>
        private DataTable _dataSetDataTable;
        public DataTable DataSetDataTable
        {
            get => _dataSetDataTable;
            set => _dataSetDataTable = value;   
        }

        private DataTable _findingsDataTable;
        public DataTable FindingsDataTable
        {
            get => _findingsDataTable;
            set => _findingsDataTable = value;
        }

        private DataTable _findingContentsDataTable;
        public DataTable FindingContentsDataTable
        {
            get => _findingContentsDataTable;
            set => _findingContentsDataTable = value;

        }

        private bool _isFromCode;
        public bool IsFromCode
        {
            get => _isFromCode;
            set => _isFromCode = value;

        }

        /// <summary>
        /// Each condition's Order is compared with a column index in CreateCustomProperties, so it
        /// decides which category columns the condition narrows.
        /// </summary>
        private List<QueryCondition> _queryConditions;
        public List<QueryCondition> QueryConditions
        {
            get => _queryConditions;
            set => _queryConditions = value;
        }

        /// <summary>
        /// Built unfiltered in SetDataSetId; its columns define which properties
        /// CreateCustomProperties produces.
        /// </summary>
        private DataTable _findingToCategoryDataTable;
        public DataTable FindingToCategoryDataTable
        {
            get => _findingToCategoryDataTable;
            set => _findingToCategoryDataTable = value;
        }

        public SeachFindingsEngine()
        {
            SetDefaultValues();
        }

        /// <summary>
        /// The selected finding is cleared in place rather than replaced, so any reference to it
        /// handed out earlier sees the reset.
        /// </summary>
        public void SetDefaultValues()
        {
            if (_sqliteDBEngine == null)
            {
                _sqliteDBEngine = new SQLiteDBEngine();
            }

            if (_selectedFinding == null)
            {
                _selectedFinding = new SelectedFinding();
            }
            else
            {
                _selectedFinding.Clear();
            }

            _dataSetDataTable = null;
            _findingsDataTable = null;
            _findingContentsDataTable = null;
            _findingToCategoryDataTable = null;
            _isFromCode = false;
            _queryConditions = new List<QueryCondition>();
        }

        public void ConnectDataSet(string findingDataSetDBFilePath, string findingDataSetSearchString)
        {
            // DATASETS_DEFAULT_PATH is derived by replacing every "DataSetCache" in the path with
            // "DataSets"; for example, C:\X\DataSetCache\ becomes C:\X\DataSets\.
            Globals.DATASETCACHE_DEFAULT_PATH = findingDataSetDBFilePath;
            Globals.DATASETS_DEFAULT_PATH = Globals.DATASETCACHE_DEFAULT_PATH.Replace("DataSetCache", "DataSets");

            //START MAIN DATABASE CONNECTIONS
            //START DATASET DB
            Globals.DATABASE_CONNECTIONSTRING_DATASET = $"DataSource = " + Globals.DATASETCACHE_DEFAULT_PATH + $"DataSet";
            // The connection string appends "DataSet" directly to the path, so the path must end
            // with a separator; for example, C:\X\DataSetCache\ gives "DataSource =
            // C:\X\DataSetCache\DataSet". The catalog is registered under MAIN_DATASETID.
            _sqliteDBEngine.ConnectDatabase(Globals.MAIN_DATASETID, Globals.DATABASE_CONNECTIONSTRING_DATASET);
            //END DATASET DB
            //END MAIN DATABASE CONNECTIONS
        }

        public void DisconnectAllDatabases()
        {
            // Does nothing if the engine was never created.
            _sqliteDBEngine?.DisconnectAllDatabases();
        }

        public void SetDataSetId(Guid dataSetId)
        {
            // Requires UpdateDataSetViewDataSource to have filled the table first, since
            // Field<Guid> only works after that method retypes DataSetId to Guid.
            DataRow row = _dataSetDataTable.AsEnumerable().FirstOrDefault(r => r.Field<Guid>("DataSetId") == dataSetId);
            if (row == null)
            {
                // An unknown id leaves the selection and the connections unchanged.
                return;
            }

            _selectedFinding.FindingDataSet.Id = new Guid(row["DataSetId"].ToString());
            _selectedFinding.FindingDataSet.Name = row["Name"].ToString();
            _selectedFinding.FindingDataSet.Description = row["Description"].ToString();
            _selectedFinding.FindingDataSet.Tags = row["Tags"].ToString();
            _selectedFinding.FindingDataSet.DatabaseType = row["DatabaseType"].ToString();
            _selectedFinding.FindingDataSet.ConnectionString = row["ConnectionString"].ToString();
            _selectedFinding.FindingDataSet.TimeStamp = row["TimeStamp"].ToString();

            // Registers the data set's own database under its id; later queries reach it through
            // _selectedFinding.FindingDataSet.Id.
            _sqliteDBEngine.ConnectDatabase(dataSetId, _selectedFinding.FindingDataSet.ConnectionString);

            // Conditions from the previous data set are dropped before the category table is
            // reloaded without a filter.
            _queryConditions.Clear();
            _findingToCategoryDataTable = CreateFindingToCategoryTable(null);
        }

        public CustomProperty CreateListProperty(string category, string name, string description, string value, List<string> values)
        {
            CustomProperty customProperty = new CustomProperty();
            customProperty.Category = category;
            customProperty.Name = name;
            customProperty.Description = description;
            customProperty.Value = value;
            // ProType records the converter's type, while the converter instance carries the
            // allowed values.
            customProperty.ProType = typeof(ListTypeConverter);
            customProperty.Converter = new ListTypeConverter(values);
            return customProperty;
        }

        public CustomProperty CreateNumericProperty(string category, string name, string description, NumericItem value)
        {
            CustomProperty customProperty = new CustomProperty();
            customProperty.Category = category;
            customProperty.Name = name;
            customProperty.Description = description;
            customProperty.Value = value;
            customProperty.ProType = typeof(ExpandableObjectConverter);
            customProperty.Converter = new ExpandableObjectConverter();
            return customProperty;
        }

        public DataTable GetDataForThisCondition(string query, string queryTableName, List<QueryCondition> queryConditions)
        {
            // No conditions, whether null or empty, yields a null list; otherwise all conditions
            // go under the single given table name.
            List<Tuple<string, List<QueryCondition>>> conditions = ConstructConditionList(queryTableName, queryConditions);
            return _sqliteDBEngine.GetTableData(_selectedFinding.FindingDataSet.Id, queryTableName, query, conditions, int.MinValue);
        }

        public DataTable CreateFindingToCategoryTable(List<QueryCondition> queryConditions)
        {
            string query = $"SELECT * FROM {Globals.DATATABLE_NAME_FINDINGTOCATEGORY}";
            return GetDataForThisCondition(query, Globals.DATATABLE_NAME_FINDINGTOCATEGORY, queryConditions);
        }

        public CustomProperties CreateCustomProperties()
        {
            // Returns null when no data set is loaded or it has no category rows.
            if (_findingToCategoryDataTable == null || _findingToCategoryDataTable.Rows.Count == 0)
            {
                return null;
            }

            CustomProperties customProperties = new CustomProperties();

            for (int i=0; i <_findingToCategoryDataTable.Columns.Count; i++)
            {
                DataColumn column = _findingToCategoryDataTable.Columns[i];
                if (column.ColumnName == "FindingId")
                {
                    continue;
                }

                // Cascading filter: only conditions whose Order is below this column's index
                // apply. For example, the column at index 3 is narrowed by conditions with Order 0
                // to 2, never by its own or by later ones.
                List<QueryCondition> filterConditions = _queryConditions.Where(c => c.Order < i).ToList();
                DataTable dt = CreateFindingToCategoryTable(filterConditions);

                string columnName = column.ColumnName;
                // Numeric columns come in X_Min/X_Max pairs and are shown as one property under
                // the base name; for example, "Age_Min" becomes "Age".
                if (column.ColumnName.EndsWith("_Min"))
                {
                    columnName = columnName.Substring(0, columnName.LastIndexOf("_Min"));
                }
                // CreateCustomProperty may return null, and that null is added as it is.
                customProperties.Add(CreateCustomProperty(dt, columnName));

                // Skip _Max
                if(column.DataType == typeof(double))
                {
                    // A double column is taken to be a _Min column whose _Max partner comes
                    // directly after it; this extra increment plus the loop's own skips that
                    // partner.
                    i++;
                }
            }

            return customProperties;
        }

        /// <summary>
        /// When several columns match, later checks overwrite the type, so a _Max column's type
        /// wins over _Min and over the bare name.
        /// </summary>
        public CustomProperty CreateCustomProperty(DataTable dt, string columnName)
        {
            if (dt == null || dt.Rows.Count == 0)
            {
                return null;
            }

            // SET TYPE
            Type type = null;
            if (dt.Columns.Contains(columnName))
            {
                type = dt.Columns[columnName].DataType;
            }
            if (dt.Columns.Contains(columnName + "_Min"))
            {
                type = dt.Columns[columnName + "_Min"].DataType;
            }
            if (dt.Columns.Contains(columnName + "_Max"))
            {
                type = dt.Columns[columnName + "_Max"].DataType;
            }
            if (type == null)
            {
                return null;
            }

            CustomProperty customProperty = new CustomProperty();
            customProperty.Category = _selectedFinding.FindingDataSet.Name;

            // IF STRING - LIST TYPE PROPERTIES
            if (type == typeof(System.String))
            {
                List<string> values = new List<string>();
                // The blank entry comes first so the list offers a "no filter" choice; Distinct
                // keeps first occurrences, so it stays first while duplicate values collapse.
                values.Add(String.Empty);
                foreach (DataRow row in dt.Rows)
                {
                    if (row[columnName] != System.DBNull.Value)
                    {
                        string str = row[columnName].ToString();
                        if (!String.IsNullOrWhiteSpace(str))
                        {
                            values.Add(str);
                        }
                    }
                }
                List<string> distinctValues = values.Distinct().ToList();
                customProperty.Name = columnName;
                customProperty.ProType = typeof(ListTypeConverter);
                customProperty.Converter = new ListTypeConverter(distinctValues);
            }
            // IF INT OR DOUBLE - NUMERIC TYPE PROPERTIES
            else if (type == typeof(double))
            {
                // The range spans the smallest _Min to the largest _Max across all rows. For
                // example, rows (2,5) and (1,4) give Min "1" and Max "5". Each column needs at
                // least one non-null value, because Min and Max of an empty list throw.
                NumericItem numericItem = new NumericItem();

                DataColumn minColumn = dt.Columns[columnName + "_Min"];
                List<double> minValues = new List<double>();
                foreach (DataRow row in dt.Rows)
                {
                    if (row[minColumn] != System.DBNull.Value)
                    {
                        minValues.Add(Convert.ToDouble(row[minColumn]));
                    }
                }

                DataColumn maxColumn = dt.Columns[columnName + "_Max"];
                List<double> maxValues = new List<double>();
                foreach (DataRow row in dt.Rows)
                {
                    if (row[maxColumn] != System.DBNull.Value)
                    {
                        maxValues.Add(Convert.ToDouble(row[maxColumn]));
                    }
                }

                numericItem.Min = minValues.Min().ToString();
                numericItem.Max = maxValues.Max().ToString();

                customProperty.Name = columnName;
                customProperty.Value = numericItem;
                customProperty.ProType = typeof(ExpandableObjectConverter);
                customProperty.Converter = new ExpandableObjectConverter();
            }

            // For types other than string and double, only Category is set on the returned
            // property.
            return customProperty;
        }

        public void UpdateDataSetViewDataSource(string searchString)
        {
            // Cleared first, so a null search result leaves no stale table.
            _dataSetDataTable = null;
            // START MAIN DATABASE CONNECTIONS
            // REITERATE DATASET DB
            _sqliteDBEngine.ConnectDatabase(Globals.MAIN_DATASETID, Globals.DATABASE_CONNECTIONSTRING_DATASET);
            // END MAIN DATABASE CONNECTIONS
            DataTable dt = _sqliteDBEngine.ExecuteFullTextSearch(Globals.MAIN_DATASETID, Globals.VIRTUAL_DATATABLE_NAME_VDATASET, searchString, int.MinValue);
            
            if (dt == null)
            {
                return;
            }

            // SET DATASETID COLUMN TYPE TO GUID
            List<string> dataSetIds = dt.AsEnumerable().Select(r => r.Field<string>("DataSetId")).ToList();
            // The ids are captured by row position before the text column is dropped; they are
            // then written back by the same index into a new Guid column placed at ordinal 0.
            // Guid.Parse throws on malformed text.
            dt.Columns.Remove("DataSetId");
            dt.Columns.Add("DataSetId", typeof(Guid));
            dt.Columns["DataSetId"].SetOrdinal(0);
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                dt.Rows[i]["DataSetId"] = Guid.Parse(dataSetIds[i]);
            }

            // SET TAGS
            foreach (DataRow row in dt.Rows)
            {
                // The Tags column holds JSON and is replaced by its keywords joined with ";"; for
                // example, keywords a and b become "a;b". Text that deserializes to null is left
                // as it is.
                Tags tags = JsonConvert.DeserializeObject<Tags>(row["Tags"].ToString());
                if (tags != null)
                {
                    row["Tags"] = String.Join(";", tags.Keywords);
                }
            }

            // SET TIMESTAMP TO LOCAL TIME
            foreach (DataRow row in dt.Rows)
            {
                // Timestamps that parse are rewritten as local-time strings in the current
                // culture; any that do not parse keep their original text.
                if(DateTime.TryParse(row["TimeStamp"].ToString(), out DateTime timeStamp))
                {
                    row["TimeStamp"] = timeStamp.ToLocalTime().ToString();
                }
            }

            DataView dv = dt.DefaultView;
            dv.Sort = $"[Name] ASC";
            // ToTable copies rows in sorted order, so row indices used later follow the Name
            // order.
            _dataSetDataTable = dv.ToTable();
        }

        public void UpdateFindingsViewDataSource(bool isCategoryGridNull)
        {
            string query = string.Empty;
            string tableName = string.Empty;
            // Without a category grid, plain Findings are queried. Otherwise Findings is joined to
            // FindingToCategory and the conditions target that table, so category filters restrict
            // which findings appear.
            if (isCategoryGridNull)
            {
                query = $"SELECT* FROM Findings";
                tableName = "Findings";
            }
            else
            {
                query = "SELECT Findings.* FROM Findings JOIN FindingToCategory on Findings.FindingId = FindingToCategory.FindingId";
                tableName = "FindingToCategory";
            }

            _findingsDataTable = GetDataForThisCondition(query, tableName, _queryConditions);
        }

        public void UpdateFindingContentsViewDataSource()
        {
            _findingContentsDataTable = null;

            // The id is quoted into SQL with single quotes doubled; a null Id produces an empty
            // literal.
            string query = $"SELECT * FROM FindingContents WHERE FindingId = '{_selectedFinding.Finding.Id?.Replace("'", "''")}'";
            DataTable dt = GetDataForThisCondition(query, Globals.DATATABLE_NAME_FINDINGCONTENTS, null);
            if (dt == null)
            {
                return;
            }

            // The ColumnName column is shown as "Column", moved first, and the rows are ordered by
            // display order.
            dt.Columns["ColumnName"].ColumnName = "Column";
            dt.Columns["Column"].SetOrdinal(0);

            DataView dv = dt.DefaultView;
            dv.Sort = $"[{Globals.DATATABLE_FIELD_DISPLAYORDER}] ASC";
            _findingContentsDataTable = dv.ToTable();
        }

        /// <summary>
        /// These name lists are passed to HideColumns and matched against grid column names.
        /// </summary>
        public List<string> GetDataSetHiddenColumnNames()
        {
            List<string> hiddenColumns = new List<string>()
            { 
                Globals.DATATABLE_FIELD_DATASETID,
                Globals.DATATABLE_FIELD_DATABASETYPE,
                Globals.DATATABLE_FIELD_CONNECTIONSTRING
            };
            return hiddenColumns;
        }

        public List<string> GetFindingsHiddenColumnNames()
        {
            List<string> hiddenColumns = new List<string>()
            {
                Globals.DATATABLE_FIELD_DATASETID,
                Globals.DATATABLE_FIELD_FINDINGID,
                Globals.DATATABLE_FIELD_DATASOURCEID,
                Globals.DATATABLE_FIELD_FILTERCONDITIONS
            };
            return hiddenColumns;
        }

        public List<string> GetFindingContentsHiddenColumnNames()
        {
            List<string> hiddenColumns = new List<string>()
            {
                Globals.DATATABLE_FIELD_FINDINGCONTENTID,
                Globals.DATATABLE_FIELD_FINDINGID,
                Globals.DATATABLE_FIELD_NAME,
                Globals.DATATABLE_FIELD_DISPLAYORDER
            };
            return hiddenColumns;
        }

        public void HideColumns(DataGridView dgv, List<string> hiddenColumns)
        {
            if (dgv == null || hiddenColumns == null)
            {
                return;
            }

            // Each column's visibility is set both ways, so a column hidden for an earlier table
            // shows again unless it is listed.
            foreach (DataGridViewColumn column in dgv.Columns)
            {
                if (hiddenColumns.Contains(column.Name))
                {
                    column.Visible = false;
                }
                else
                {
                    column.Visible = true;
                }
            }
        }

        public void ClearGridViewSelection(DataGridView dgv)
        {
            if (dgv == null)
            {
                return;
            }
            dgv.ClearSelection();
        }

        public string GetSelectedFindingJsonString()
        {
            // Returns an empty string when there is no selection; otherwise returns indented JSON.
            if (_selectedFinding == null)
            {
                return string.Empty;
            }

            string json = JsonConvert.SerializeObject(_selectedFinding, Newtonsoft.Json.Formatting.Indented);
            return json;
        }

        public void UpdateSelectedFinding(int rowIndex)
        {
            // rowIndex indexes the findings table, not the grid, so it only matches while the grid
            // shows that table in the same order.
            string findingId = _findingsDataTable.Rows[rowIndex]["FindingId"].ToString();

            // Re-finds the row by id, so with duplicate ids the first matching row supplies the
            // fields.
            DataRow row = _findingsDataTable.AsEnumerable().FirstOrDefault(r => r.Field<string>("FindingId") == findingId);
            if (row != null)
            {
                _selectedFinding.Finding.Id = row["FindingId"].ToString();
                _selectedFinding.Finding.DataSourceId = row["DataSourceId"].ToString();
                _selectedFinding.Finding.Name = row["Name"].ToString();
                _selectedFinding.Finding.Observations = Convert.ToInt64(row["Observations"]);
                _selectedFinding.Finding.Description = row["Description"].ToString();
                _selectedFinding.Finding.FilterConditions = row["FilterConditions"].ToString();
            }
        }

        private List<Tuple<string, List<QueryCondition>>> ConstructConditionList(string queryTableName, List<QueryCondition> queryConditions)
        {
            // Returns null rather than an empty list when there is nothing to filter.
            List<Tuple<string, List<QueryCondition>>> conditions = null;
            if (queryConditions != null && queryConditions.Count > 0)
            {
                conditions = new List<Tuple<string, List<QueryCondition>>>();
                Tuple<string, List<QueryCondition>> condition = new Tuple<string, List<QueryCondition>>(queryTableName, queryConditions);
                conditions.Add(condition);
            }
            return conditions;
        }
    }
}

/*
 * Saves a dataset to its own SQLite file and loads it back. The saved data is the dataset's source
 * rows, its categories, its findings and each finding's contents. All database work goes through
 * one SQLiteDBEngine, whose connections are keyed by a Guid, so a connect, the queries that follow
 * and the disconnect must all use the same key. Saving builds every table in memory as a DataTable
 * first, then creates the database, writes each table and disconnects. Loading connects under
 * Guid.Empty and reads DataSetInfo, Findings, DataSource and FindingContents to rebuild Finding
 * objects. It renames the source columns through the workspace's mangled-name tuples, first before
 * and then after the findings are built, and disconnects at the end. Private helpers map between
 * in-memory and stored names, such as Id and DataSourceId, and between finding objects and rows.
 */
using static EvroRix.ApplicationSpace;
using Serilog;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using ValvoVex;
using ValvoVex.Engine.SQLite;
using ValvoVex.Model;
using Newtonsoft.Json.Linq;

namespace EvroRix
{
    public class DatabaseEngine
    {
        /// <summary>
        /// One engine holds every connection this class opens. Each call names its database by a
        /// Guid key rather than by a path.
        /// </summary>
        private SQLiteDBEngine _sqliteEngine = null;

        public DatabaseEngine()
        {
            _sqliteEngine = new SQLiteDBEngine();
        }

        /// <summary>
        /// Removes a dataset in two steps. First it deletes the dataset's row from the shared
        /// dataset cache database, but only if that database still has a DataSet table. Then it
        /// deletes the dataset's own database file, and a file that is already gone is simply
        /// skipped.
        /// </summary>
        public void DeleteDatabase(Guid dataSetId, string databaseFilePath)
        {
            // The shared cache database lives in the dataset cache folder and is connected under
            // Globals.MAIN_DATASETID, a key separate from any per-dataset connection.
            var dataSetDBFilePath = Path.Combine(GlobalDefinitions.GetEvroRixDataSetCachePath(), Globals.DATABASE_NAME_DATASET);
            var dataSetDBConnectionString = CreateConnectionString(dataSetDBFilePath);
            ConnectDatabase(Globals.MAIN_DATASETID, dataSetDBConnectionString);

            if (_sqliteEngine.TableExists(Globals.MAIN_DATASETID, "DataSet"))  // check if it is old database structure
            {
                // The id is matched in its lowercase text form, the same form Guid.ToString()
                // gives for the ids written by this class.
                var deleteCommand = "DELETE FROM DataSet WHERE DataSetId = '" + dataSetId.ToString().ToLower() + "'";
                _sqliteEngine.ExecuteNonQuery(Globals.MAIN_DATASETID, deleteCommand);
            }

            DisconnectDatabase(dataSetId);

            if (File.Exists(databaseFilePath))
            {
                File.Delete(databaseFilePath);
            }
        }

        /// <summary>
        /// Writes a whole dataset into a new SQLite database at dataSetDBInfo.FullPath. Nothing is
        /// written when categories or the info object is null or when the path is empty. All six
        /// tables are built in memory before CreateDatabase runs, so an exception while building
        /// them happens before any file is created.
        /// </summary>
        public void SaveDataSetToDatabase(DataSetDBInfo dataSetDBInfo, DataTable dt, Findings findings, Categories categories)
        {
            if (categories == null || 
                dataSetDBInfo == null || string.IsNullOrEmpty(dataSetDBInfo.FullPath)) { return; }

            var dataSetInfoTable = CreateDataSetInfoTable(dataSetDBInfo);
            var dataSourceTable = CreateDataSourceTable(dt);
            var categoryTable = CreateCategoryTable(categories);

            // Findings and FindingContents start from their shared structures and are filled in
            // one pass, because each content row needs its finding's id.
            var findingsTable = Globals.CreateFindingTableStructure();
            var findingContentsTable = Globals.CreateFindingContentsTableStructure();
            this.CreateFindingsAndFindingContentsTable(findings, ref findingsTable, ref findingContentsTable);
            // This table gets its columns from the categories and its rows from each finding's
            // filter conditions, so it needs both inputs.
            var findingToCategoryTable = CreateFindingToCategoryTable(findings, categories);

            // The dataset id is the connection key here; every table write below and the final
            // disconnect use the same key.
            _sqliteEngine.CreateDatabase(dataSetDBInfo.DataSetId, dataSetDBInfo.FullPath);
            _sqliteEngine.CreateTable(dataSetDBInfo.DataSetId, dataSetInfoTable, Globals.CreateDataSetInfoDBTableColDefs(), false);
            _sqliteEngine.CreateTable(dataSetDBInfo.DataSetId, dataSourceTable, Globals.CreateDataSourceDBTableColDefs(), false);
            _sqliteEngine.CreateTable(dataSetDBInfo.DataSetId, categoryTable, Globals.CreateCategoryDBTableColDefs(), false);
            _sqliteEngine.CreateTable(dataSetDBInfo.DataSetId, findingsTable, Globals.CreateFindingsDBTableColDefs(), true);
            _sqliteEngine.CreateTable(dataSetDBInfo.DataSetId, findingContentsTable, Globals.CreateFindingContentsDBTableColDefs(), true);
            // The column definitions for this table are derived from the table that was just
            // built, because its columns vary with the categories.
            _sqliteEngine.CreateTable(dataSetDBInfo.DataSetId, findingToCategoryTable, Globals.CreateFindingToCategoryDBTableColDefs(findingToCategoryTable), false);

            // Closes the connection held under the dataset id once every table is written.
            _sqliteEngine.DisconnectDatabase(dataSetDBInfo.DataSetId);
        }

        /// <summary>
        /// Loads a dataset file into the ref arguments. With an empty findingId, the whole dataset
        /// and all its findings are loaded. Otherwise only that one finding is loaded, and the
        /// DataSource rows are filtered by its conditions. Findings are added to the caller's
        /// collection, and calibrations and filterConditions are filled in place, so all three must
        /// be non-null objects.
        /// </summary>
        public void OpenDataSetFromDatabase(string databaseFileName, Guid findingId, ref DataTable data, ref DataTable propertyTable, ref Findings findings, ref GlobalDefinitions.FilterConditions filterConditions, ref Calibrations calibrations)
        {
            // A missing file returns at once and leaves every ref argument untouched.
            if (!File.Exists(databaseFileName)) { return; }

            // Guid.Empty is the connection key for this whole load; every query below and the
            // final disconnect use it.
            var dataSetId = Guid.Empty;

            List<Tuple<string, List<QueryCondition>>> queryConditionsList = null;
            ConnectDatabase(dataSetId, CreateConnectionString(databaseFileName));
            DataTable findingsTable = null;

            var commandString = "SELECT * FROM DataSetInfo";
            var dataSetInfoTable = GetTableData(dataSetId, "DataSetInfo", commandString, null);
            // DataSetInfo is saved with exactly one row, so any other row count leaves
            // calibrations unchanged.
            if (dataSetInfoTable != null && dataSetInfoTable.Rows.Count == 1)
            {
                var calibrationsString = dataSetInfoTable.Rows[0]["Calibrations"].ToString();
                calibrations.FromDatabaseString(calibrationsString);
            }

            // When a whole dataset is opened, the filter comes from DataSetInfo; when one finding
            // is opened, it comes from that finding's own row.
            if (findingId == Guid.Empty) // Open dataset
            {
                if (dataSetInfoTable != null && dataSetInfoTable.Rows.Count == 1)
                {
                    var filterConditionsString = dataSetInfoTable.Rows[0]["FilterConditions"].ToString();
                    filterConditions.FromDatabaseString(filterConditionsString);
                }

                commandString = "SELECT * FROM Findings";
                findingsTable = GetTableData(dataSetId, "Findings", commandString, null);
            }
            else // Open a finding
            {
                var findingTableCommandString = "SELECT * FROM Findings WHERE FindingId = '" + findingId.ToString().ToLower() + "'";
                findingsTable = GetTableData(dataSetId, "Findings", findingTableCommandString, null);
                // Exactly one match is expected. If the id is absent, no query conditions are
                // built, so all DataSource rows load, and no finding is created because
                // findingsTable has no rows.
                if (findingsTable != null && findingsTable.Rows.Count == 1)
                {
                    var filterConditionsString = findingsTable.Rows[0]["FilterConditions"].ToString();
                    // The same JSON string is used twice: it becomes SQL query conditions on
                    // DataSource, and it is also parsed into filterConditions.
                    queryConditionsList = FromFilterConditionString("DataSource", filterConditionsString);
                    filterConditions.FromDatabaseString(filterConditionsString);
                }
            }

            commandString = "SELECT * FROM DataSource";
            data = GetTableData(dataSetId, "DataSource", commandString, queryConditionsList);
            // Reverses the save-time rename of Id to DataSourceId.
            data.Columns["DataSourceId"].ColumnName = "Id";

            // The stored column names are kept in column order so that the last loop can pair each
            // column with its original name after the renames below.
            var colNameList = new List<string>();
            foreach (DataColumn dc in data.Columns)
            {
                colNameList.Add(dc.ColumnName);
                // Every column is passed to UpdateProjectTempDictionaries before the next loop
                // begins any GetMangledTuple lookup.
                ApplicationSpace.Workspace.UpdateProjectTempDictionaries(dc.ColumnName);
            }

            foreach (DataColumn dc in data.Columns)
            {
                var mangledTuple = ApplicationSpace.Workspace.GetMangledTuple(dc.ColumnName);
                if (mangledTuple != null)
                {
                    // Each column that has a tuple takes the tuple's second name. The property
                    // table, the finding queries and the grid tables below all see these names.
                    dc.ColumnName = mangledTuple.Item2;
                }
            }

            propertyTable = LinqQuery.GeneratePropertyDataTable(data, filterConditions);

            if (findingsTable != null)
            {
                foreach (DataRow dr in findingsTable.Rows)
                {
                    var finding = new Finding();
                    finding.Id = Guid.Parse(dr["FindingId"].ToString());
                    finding.Name = dr["Name"].ToString();
                    finding.Observations = Convert.ToInt32(dr["Observations"]);
                    finding.Description = dr["Description"].ToString();
                    finding.FilterConditions.FromDatabaseString(dr["FilterConditions"].ToString());
                    // The type is not read from the row: every loaded finding is set to
                    // CostObjectFinding.
                    finding.Type = GlobalDefinitions.FindingType.CostObjectFinding;

                    var query = new LinqQuery(finding.FilterConditions, data);
                    // The grid table is built from the loaded rows while the columns still carry
                    // the tuples' second names.
                    finding.DataGridDataTable = query.GenerateDataGridDataTable();

                    // ORDER BY DisplayOrder restores the content order, because DisplayOrder holds
                    // each content's list index at save time.
                    var findingContentCommand = "SELECT * FROM FindingContents WHERE FindingId = '" + finding.Id.ToString().ToLower() + "' ORDER BY DisplayOrder";
                    var findingContentsTable = GetTableData(dataSetId, "FindingContents", findingContentCommand, null);
                    if (findingContentsTable != null)
                    {
                        foreach (DataRow iDR in findingContentsTable.Rows)
                        {
                            var findingContent = new FindingContent(finding.Id);
                            findingContent.Id = Guid.Parse(iDR["FindingContentId"].ToString());
                            findingContent.Name = iDR["Name"].ToString();
                            findingContent.ColumnName = iDR["ColumnName"].ToString();

                            GlobalDefinitions.Kind kind = GlobalDefinitions.Kind.Undefined;
                            // Enum.TryParse accepts either the member name or its numeric text; if
                            // parsing fails, Kind is left as the FindingContent constructor set
                            // it.
                            if (Enum.TryParse(iDR["Kind"].ToString(), out kind))
                            {
                                findingContent.Kind = kind;
                            }

                            // Optional numeric columns are copied only when they are not DBNull,
                            // so a value absent at save time leaves the property at its default.
                            if (iDR["Value"] != DBNull.Value && iDR["Value"] != null)
                            {
                                findingContent.Value = Convert.ToDouble(iDR["Value"]);
                            }

                            findingContent.Method = iDR["Method"].ToString();
                            findingContent.Type = iDR["Type"].ToString();

                            if (iDR["RSquare"] != DBNull.Value && iDR["RSquare"] != null)
                            {
                                findingContent.RSquare = Convert.ToDouble(iDR["RSquare"]);
                            }
                            // StdEOrStdD is read from StandardError, the column saving writes it to.
                            if (iDR["StandardError"] != DBNull.Value && iDR["StandardError"] != null)
                            {
                                findingContent.StdEOrStdD = Convert.ToDouble(iDR["StandardError"]);
                            }

                            if (iDR["Optimistic"] != DBNull.Value && iDR["Optimistic"] != null)
                            {
                                findingContent.Optimistic = Convert.ToDouble(iDR["Optimistic"]);
                            }
                            if (iDR["Pessimistic"] != DBNull.Value && iDR["Pessimistic"] != null)
                            {
                                findingContent.Pessimistic = Convert.ToDouble(iDR["Pessimistic"]);
                            }

                            findingContent.ControlsInfoFromDatabaseJsonString(iDR["ControlsInfo"].ToString());

                            // Contents are added under their Name as the key.
                            finding.FindingContents.Add(findingContent.Name, findingContent);
                        }
                    }

                    findings.Add(finding);
                }
            }

            // Columns were never reordered, so index i still pairs data.Columns[i] with
            // colNameList[i]. Each column that has a tuple takes the tuple's third name before the
            // table goes back to the caller.
            for (var i = 0; i < data.Columns.Count; i++)
            {
                var mangledTuple = ApplicationSpace.Workspace.GetMangledTuple(colNameList[i]);
                if (mangledTuple != null)
                {
                    data.Columns[i].ColumnName = mangledTuple.Item3;
                }
            }

            // Closes the Guid.Empty connection opened at the start; an exception thrown earlier
            // skips this call.
            DisconnectDatabase(dataSetId);
        }

        /// <summary>
        /// Forwards the call directly to the engine; topRows defaults to int.MinValue and is passed
        /// on unchanged.
        /// </summary>
        public DataTable GetTableData(Guid dataSetId, string tableName, string queryString, List<Tuple<string, List<QueryCondition>>> queryConditionsList, int topRows = int.MinValue)
        {
            return _sqliteEngine.GetTableData(dataSetId, tableName, queryString, queryConditionsList, topRows);
        }

        public List<T> GetColumnValues<T>(Guid dataSetId, string dataTableName, string columnName, List<Tuple<string, List<QueryCondition>>> queryConditionsList, int topRows = int.MinValue)
        {
            // A missing table yields an empty list, and the engine's column query is not called.
            if (!_sqliteEngine.TableExists(dataSetId, dataTableName)) { return new List<T>(); }
            else { return _sqliteEngine.GetColumnValues<T>(dataSetId, dataTableName, columnName, queryConditionsList, topRows); }
        }

        /// <summary>
        /// Returns default(T) when the table is missing or when the query yields anything other
        /// than exactly one value. For example, two matching rows give default, not the first
        /// value.
        /// </summary>
        public T GetCellValue<T>(Guid dataSetId, string dataTableName, string columnName, List<Tuple<string, List<QueryCondition>>> queryConditionsList)
        {
            if (!_sqliteEngine.TableExists(dataSetId, dataTableName)) { return default; }

            var valueList = GetColumnValues<T>(dataSetId, dataTableName, columnName, queryConditionsList);
            return valueList.Count == 1 ? valueList[0] : default;
        }

        public string CreateConnectionString(string dataSetFilePath)
        {
            // The path is inserted as is: the path db\x.db gives "DataSource = db\x.db".
            return "DataSource = " + dataSetFilePath;
        }

        public string GetFilePath(string connectionString)
        {
            return _sqliteEngine.GetFilePath(connectionString);
        }

        public void ConnectDatabase(Guid dataSetId, string connectionString)
        {
            _sqliteEngine.ConnectDatabase(dataSetId, connectionString);
        }

        public void DisconnectDatabase(Guid dataSetId)
        {
            _sqliteEngine.DisconnectDatabase(dataSetId);
        }

        /// <summary>
        /// Turns a saved filter-conditions JSON string into query conditions on one table. The JSON
        /// needs a conditions array whose items carry name, operator, logic, type and value. Blank
        /// input returns null, which GetTableData receives as no filtering.
        /// </summary>
        private List<Tuple<string, List<QueryCondition>>> FromFilterConditionString(string queryTableName, string filterConditionsString)
        {
            if (string.IsNullOrWhiteSpace(filterConditionsString)) { return null; }

            var jsonObj = JObject.Parse(filterConditionsString);
            var queryConditions = new List<QueryCondition>(); // Only 1 query table for Finding 

            foreach (var item in jsonObj["conditions"])
            {
                var queryCondition = new QueryCondition();
                queryCondition.Field = item["name"].ToString();
                queryCondition.Operator = item["operator"].ToString();
                queryCondition.Logic = item["logic"].ToString();

                var conditionType = item["type"].ToString();
                // The type is compared ignoring case. Number gives a double value, Date gives a
                // DateTime value, and any other type keeps the value as text.
                if (string.Compare(conditionType, "Number", ignoreCase: true) == 0)
                {
                    queryCondition.Type = typeof(double);
                    queryCondition.Value = Convert.ToDouble(item["value"]);
                }
                else if (string.Compare(conditionType, "Date", ignoreCase: true) == 0)
                {
                    queryCondition.Type = typeof(DateTime);
                    queryCondition.Value = Convert.ToDateTime(item["value"]);
                }
                else
                {
                    queryCondition.Type = typeof(string);
                    queryCondition.Value = item["value"].ToString();
                }

                queryConditions.Add(queryCondition);
            }

            // All conditions go into one tuple for the named table, so the result is a list with a
            // single item.
            var tuple = new Tuple<string, List<QueryCondition>>(queryTableName, queryConditions);
            return new List<Tuple<string, List<QueryCondition>>> { tuple };
        }

        /// <summary>
        /// Produces the DataSetInfo table with a single row; the loader reads calibrations and
        /// filters only when it finds exactly one row.
        /// </summary>
        private DataTable CreateDataSetInfoTable(DataSetDBInfo dataSetDBInfo)
        {
            if (dataSetDBInfo == null) { return null; }

            var dt = Globals.CreateDataSetInfoTableStructure();

            var dr = dt.NewRow();
            dr["Name"] = dataSetDBInfo.Name;
            dr["Description"] = dataSetDBInfo.Description;
            dr["Tags"] = dataSetDBInfo.Tags;
            dr["TimeStamp"] = GetTimeStampString(dataSetDBInfo.TimeStamp);
            dr["Version"] = dataSetDBInfo.Version;
            dr["FilterConditions"] = dataSetDBInfo.FilterConditions;
            dr["Calibrations"] = dataSetDBInfo.Calibrations;
            dt.Rows.Add(dr);

            return dt;
        }

        /// <summary>
        /// Prepares a copy of the source data for saving, so the caller's table keeps its names,
        /// key and column order.
        /// </summary>
        private DataTable CreateDataSourceTable(DataTable srcTable)
        {
            if (srcTable == null) { return null; }

            var dt = srcTable.Copy();
            dt.PrimaryKey = null;
            foreach (DataColumn c in dt.Columns)
            {
                // Column names are rewritten through the workspace, with false as the second
                // argument, before the Id check below.
                c.ColumnName = ApplicationSpace.Workspace.GetAdjustedColumnNameWithUNCInfo(c.ColumnName, false);
            }

            // The stored table needs a DataSourceId column. An existing one is kept; otherwise Id
            // is renamed to it; a table with neither throws.
            if (!dt.Columns.Contains("DataSourceId"))
            {
                if (dt.Columns.Contains("Id"))
                {
                    dt.Columns["Id"].ColumnName = "DataSourceId";
                }
                else { throw new Exception("Can't find the 'Id' column!"); }
            }

            // DataSourceId moves to the first position, and the table is named DataSource, the
            // name the loader queries.
            dt.Columns["DataSourceId"].SetOrdinal(0);
            dt.TableName = "DataSource";

            return dt;
        }

        /// <summary>
        /// Writes one row per category: its column, its order, and its .NET type mapped to an
        /// SQLite type name.
        /// </summary>
        private DataTable CreateCategoryTable(Categories categories)
        {
            var dt = Globals.CreateCategoryTableStructure();
            foreach (Category category in categories)
            {
                var dr = dt.NewRow();
                dr["Column"] = category.Column;
                dr["Order"] = category.Order;
                dr["Type"] = Globals.ConvertDotNetTypeToSQLiteTYPE(category.Type);
                dt.Rows.Add(dr);
            }

            return dt;
        }

        /// <summary>
        /// Builds one row per finding that holds the category-related parts of its filter
        /// conditions. A double category gives two columns: category Cost gives Cost_Min and
        /// Cost_Max. A category of any other type gives one column with the category's name.
        /// </summary>
        private DataTable CreateFindingToCategoryTable(Findings findings, Categories categories)
        {
            var dt = new DataTable();
            dt.TableName = Globals.DATATABLE_NAME_FINDINGTOCATEGORY;
            dt.Columns.Add("FindingId", typeof(string));

            foreach (Category category in categories)
            {
                if (category.Type == typeof(double))
                {
                    dt.Columns.Add(category.Column + "_Min", category.Type);
                    dt.Columns.Add(category.Column + "_Max", category.Type);
                }
                else
                {
                    dt.Columns.Add(category.Column, category.Type);
                }
            }

            foreach (Finding finding in findings)
            {
                var dr = dt.NewRow();
                dr["FindingId"] = finding.Id.ToString();

                foreach (var kvp in finding.FilterConditions.Conditions)
                {
                    // Conditions on columns that match no category column are skipped.
                    if (dt.Columns.Contains(kvp.Key.Name) || 
                        dt.Columns.Contains(kvp.Key.Name + "_Min") || 
                        dt.Columns.Contains(kvp.Key.Name + "_Max"))
                    {
                        if (kvp.Value.NameList.Count > 0)
                        {
                            // Selected names are joined with semicolons: names A and B are stored
                            // as "A;B".
                            var checkedItemsString = string.Join(";", kvp.Value.NameList);
                            dr[kvp.Key.Name] = checkedItemsString;
                        }

                        // Min and Max are written to the _Min and _Max columns only when they have
                        // a value; otherwise those cells stay DBNull.
                        if (kvp.Value.Min.HasValue)
                        {
                            dr[kvp.Key.Name + "_Min"] = kvp.Value.Min;
                        }

                        if (kvp.Value.Max.HasValue)
                        {
                            dr[kvp.Key.Name + "_Max"] = kvp.Value.Max;
                        }
                    }
                }
                dt.Rows.Add(dr);
            }

            return dt;
        }

        /// <summary>
        /// Fills both tables passed in: one row per finding, and one row per content that points
        /// back to its finding through FindingId.
        /// </summary>
        private void CreateFindingsAndFindingContentsTable(Findings findings, ref DataTable findingsTable, ref DataTable findingContentsTable)
        {
            foreach (Finding finding in findings)
            {
                var findingRow = findingsTable.NewRow();
                var findingId = finding.Id.ToString();
                findingRow["FindingId"] = findingId;
                findingRow["Name"] = finding.Name;
                findingRow["Observations"] = finding.Observations;
                findingRow["Description"] = finding.Description;
                findingRow["FilterConditions"] = finding.FilterConditions.ToDatabaseString();
                findingsTable.Rows.Add(findingRow);

                for (var i = 0; i < finding.FindingContents.Count; i++)
                {
                    var findingContent = (FindingContent)finding.FindingContents[i];
                    var findingContentRow = findingContentsTable.NewRow();
                    findingContentRow["FindingContentId"] = findingContent.Id.ToString();
                    findingContentRow["FindingId"] = findingId;
                    findingContentRow["Name"] = findingContent.Name;
                    // The loop index is stored as DisplayOrder so that loading can sort the
                    // contents back into this order.
                    findingContentRow["DisplayOrder"] = i;
                    
                    findingContentRow["Method"] = findingContent.Method;
                    findingContentRow["Type"] = findingContent.Type;
                    findingContentRow["ColumnName"] = findingContent.ColumnName;

                    findingContentRow["Kind"] = findingContent.Kind;
                    findingContentRow["Value"] = findingContent.Value;

                    // Each statistic is looked up by its row label in the content's distribution
                    // table. A label that is not found leaves its column unset.
                    SetStatisticValue(findingContent.DistributionDataTable, "Min", findingContentRow, "Min");
                    SetStatisticValue(findingContent.DistributionDataTable, "Max", findingContentRow, "Max");
                    // A quartile is looked for under the label 25% first and, if that is absent,
                    // under 0.25; the 75% quartile works the same way. DistributionEngine writes
                    // the percent labels.
                    if (!SetStatisticValue(findingContent.DistributionDataTable, "25%", findingContentRow, "25Percent"))
                    {
                        SetStatisticValue(findingContent.DistributionDataTable, "0.25", findingContentRow, "25Percent");
                    }
                    if (!SetStatisticValue(findingContent.DistributionDataTable, "75%", findingContentRow, "75Percent"))
                    {
                        SetStatisticValue(findingContent.DistributionDataTable, "0.75", findingContentRow, "75Percent");
                    }
                    SetStatisticValue(findingContent.DistributionDataTable, "Mean", findingContentRow, "Mean");
                    SetStatisticValue(findingContent.DistributionDataTable, "Median", findingContentRow, "Median");
                    SetStatisticValue(findingContent.DistributionDataTable, "Mode", findingContentRow, "Mode");
                    SetStatisticValue(findingContent.DistributionDataTable, "Standard Deviation", findingContentRow, "StandardDev");
                    SetStatisticValue(findingContent.DistributionDataTable, "Coefficient of Variation", findingContentRow, "CV");

                    // The equation is stored as its full text form, built from its form and
                    // coefficients.
                    findingContentRow["Equation"] = GlobalDefinitions.Equation.GetFullForm(findingContent.Equation.Form, findingContent.Equation.Coefficients);
                    // Nullable values are written only when present, so absent ones stay DBNull,
                    // which the loader checks for.
                    if (findingContent.RSquare.HasValue)
                    {
                        findingContentRow["RSquare"] = findingContent.RSquare.Value;
                    }
                    if (findingContent.StdEOrStdD.HasValue)
                    {
                        findingContentRow["StandardError"] = findingContent.StdEOrStdD.Value;
                    }
                    if (findingContent.Optimistic.HasValue)
                    {
                        findingContentRow["Optimistic"] = findingContent.Optimistic.Value;
                    }
                    if (findingContent.Pessimistic.HasValue)
                    {
                        findingContentRow["Pessimistic"] = findingContent.Pessimistic.Value;
                    }

                    findingContentRow["ControlsInfo"] = findingContent.ControlsInfoToDatabaseJsonString();

                    findingContentsTable.Rows.Add(findingContentRow);
                }
            }
        }

        /// <summary>
        /// Copies one statistic into destRow and returns whether it was found, which lets the
        /// caller try another label.
        /// </summary>
        private bool SetStatisticValue(DataTable src, string srcColName, DataRow destRow, string destColName)
        {
            var value = FindingValidationEngine.GetStatisticValue(src, srcColName);
            if (value.HasValue)
            {
                destRow[destColName] = value;
                return true;
            }
            else { return false; }
        }

        private string GetTimeStampString(DateTime timestamp)
        {
            // Formats the date and time as zero-padded fields with a 24-hour hour, a literal T
            // between date and time, and a literal Z at the end.
            return timestamp.ToString("yyyy-MM-dd'T'HH:mm:ss'Z'");
        }
    }   // class DatabaseEngine
}

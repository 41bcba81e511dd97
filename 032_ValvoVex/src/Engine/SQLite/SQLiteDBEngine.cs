/*
 * Keeps one open SQLiteConnection per dataset id in a dictionary, and every operation first looks
 * up that connection. When the id is missing, an operation returns early, returns null or throws.
 * CreateTable builds the schema from a DataTable and can add an fts4 virtual table kept in step by
 * triggers; it then inserts all rows in one transaction. GetTableData appends a WHERE clause built
 * from the condition lists, plus an optional LIMIT, using named parameters. GetColumnValues,
 * TableExists and IsTableEmpty build on it or on the shared SQLiteRecordset. Connections are
 * closed by the Disconnect methods or disposed in the finalizer.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using ValvoVex.Engine.Base;
using ValvoVex.Model;

namespace ValvoVex.Engine.SQLite
{
    public class SQLiteDBEngine : DBEngineBase
    {
        /// <summary>
        /// Entries are added only by ConnectDatabase and removed only by DisconnectDatabase, so
        /// holding a key means that id has a connection object.
        /// </summary>
        private Dictionary<Guid, SQLiteConnection> _dataSetConnectionPool;
        private SQLiteRecordset _recordSet;

        public SQLiteDBEngine()
        {
            _dataSetConnectionPool = new Dictionary<Guid, SQLiteConnection>();
            _recordSet = new SQLiteRecordset();
        }

        public override void CreateDatabase(Guid dataSetId, string path)
        {
            // An existing file is reused as it is, so calling this again neither recreates nor
            // clears the database.
            if (!File.Exists(path))
            {
                SQLiteConnection.CreateFile(path);
            }
            string connectionString = "DataSource = " + path;
            // If the id is already pooled, ConnectDatabase returns early and this new path is not
            // used.
            ConnectDatabase(dataSetId, connectionString);
        }

        public override void CreateTable(Guid dataSetId, DataTable dt, List<DatabaseColumnDefinition> colDefs, bool fullTextSearch)
        {
            // Returns silently when there are no columns or the id is not connected.
            if (dt == null || dt.Columns.Count == 0) { return; }
            if (!_dataSetConnectionPool.ContainsKey(dataSetId)) { return; }

            // Get connection
            SQLiteConnection connection = _dataSetConnectionPool[dataSetId];

            // Extract columns part of query
            string[] colParts = new string[dt.Columns.Count];
            string[] colNames = new string[dt.Columns.Count];
            string[] pNames = new string[dt.Columns.Count];
            for (int i = 0; i < dt.Columns.Count; i++)
            {
                DataColumn col = dt.Columns[i];
                // colDef is null when no definition has this column's name.
                DatabaseColumnDefinition colDef = colDefs.FirstOrDefault(x => x.Name == col.ColumnName);

                colParts[i] = Globals.GenerateQueryForTableColDefinition(col, colDef);
                colNames[i] = $"[{col.ColumnName}]";
                // Parameters are named by column position, so three columns give "$0, $1, $2".
                // Parameter j therefore always matches dt.Columns[j] and row[j] in the insert loop
                // below.
                pNames[i] = $"${i}";
            }

            // Create the table
            string colPart = string.Join(", ", colParts);
            string query = $"CREATE TABLE {dt.TableName} ( {colPart} )";
            _recordSet.ExecuteNonQuery(connection, query);

            string allColNamesPart = string.Join(", ", colNames);
            string paramNamesPart = string.Join(", ", pNames);
            if (fullTextSearch)
            {
                // The first column definition marked as primary key is used. The base table
                // already exists at this point, so the exception leaves it in place with no
                // virtual table, triggers or rows.
                DatabaseColumnDefinition pkColDef = colDefs.FirstOrDefault(x => x.IsPK);
                string pkColName = string.Empty;
                if (pkColDef != null)
                {
                    pkColName = pkColDef.Name;
                }
                else
                {
                    throw new Exception("Can't create full text search on a table without primary key!");
                }

                // For a table "Items" this gives "vItems", which is the name ExecuteFullTextSearch
                // expects.
                string virtualTableName = "v" + dt.TableName;

                // Create virtual table
                string createVirTableQuery = $"CREATE VIRTUAL TABLE {virtualTableName} USING fts4( {allColNamesPart} )";
                _recordSet.ExecuteNonQuery(connection, createVirTableQuery);

                // Build new-row column references
                string[] colNewNames = new string[colNames.Count()];
                for (int i = 0; i < colNames.Count(); i++)
                {
                    // For example, "[Name]" becomes "new.[Name]", which refers to the row's new
                    // values inside the trigger.
                    colNewNames[i] = $"new." + colNames[i];
                }
                string colNewNamesStr = string.Join(", ", colNewNames);

                // Create insert, delete and update triggers
                string insertTriggerQuery = $"CREATE TRIGGER {dt.TableName}_insertTrigger AFTER INSERT ON {dt.TableName} BEGIN INSERT INTO {virtualTableName}( {allColNamesPart} ) VALUES( {colNewNamesStr} ); END;";
                _recordSet.ExecuteNonQuery(connection, insertTriggerQuery);

                // Every column is copied into the virtual table, including the key, so the
                // matching full-text row can be found by the old key value.
                string deleteTriggerQuery = $"CREATE TRIGGER {dt.TableName}_deleteTrigger AFTER DELETE ON {dt.TableName} BEGIN DELETE FROM {virtualTableName} WHERE [{pkColName}] = old.[{pkColName}]; END;";
                _recordSet.ExecuteNonQuery(connection, deleteTriggerQuery);

                // An update is mirrored as a delete by the old key followed by an insert of the
                // new values, so a changed key is also handled.
                string updateTriggerQuery = $"CREATE TRIGGER {dt.TableName}_updateTrigger AFTER UPDATE ON {dt.TableName} BEGIN DELETE FROM {virtualTableName} WHERE [{pkColName}] = old.[{pkColName}]; INSERT INTO {virtualTableName}( {allColNamesPart} ) VALUES( {colNewNamesStr} ); END;";
                _recordSet.ExecuteNonQuery(connection, updateTriggerQuery);
            }

            // Insert the data
            string insertQuery = $"INSERT INTO {dt.TableName}( {allColNamesPart} ) VALUES( {paramNamesPart} );";
            // The triggers exist before this insert, so each row inserted here also fills the
            // virtual table. All rows share one transaction, and if an exception leaves it
            // uncommitted, disposing it rolls the rows back.
            using (SQLiteTransaction tran = connection.BeginTransaction())
            {
                using (SQLiteCommand command = connection.CreateCommand())
                {
                    command.CommandText = insertQuery;

                    // Parameters are created once and reused; only their values change from row to
                    // row.
                    for (int i = 0; i < pNames.Count(); i++)
                    {
                        SQLiteParameter p = command.CreateParameter();
                        p.ParameterName = pNames[i];
                        command.Parameters.Add(p);
                    }

                    for (int i = 0; i < dt.Rows.Count; i++)
                    {
                        DataRow row = dt.Rows[i];

                        for (int j = 0; j < pNames.Count(); j++)
                        {
                            // Guid values are stored as lowercase text, and DBNull stays DBNull.
                            if (dt.Columns[j].DataType == typeof(Guid))
                            {
                                command.Parameters[j].Value = row[j] == DBNull.Value ? DBNull.Value : (object)row[j].ToString().ToLower();
                            }
                            else
                            {
                                command.Parameters[j].Value = row[j] ?? DBNull.Value;
                            }
                        }

                        command.ExecuteNonQuery();
                    }

                    tran.Commit();
                }
            }
        }

        /// <summary>
        /// For an id already in the pool, the connection is reopened if it is Closed and the new
        /// connectionString is ignored.
        /// </summary>
        public override void ConnectDatabase(Guid dataSetId, string connectionString)
        {
            if (_dataSetConnectionPool.ContainsKey(dataSetId))
            {
                SQLiteConnection existingConnection = _dataSetConnectionPool[dataSetId];
                if (existingConnection.State == ConnectionState.Closed)
                {
                    existingConnection.Open();
                }
                return;
            }

            // Check if it's Unc path
            string path = GetFilePath(connectionString);
            Uri uri;
            // A UNC path such as "\\host\share\a.db" becomes "//host/share/a.db". The connection
            // string is then rebuilt from the path alone, so any other settings in it are dropped.
            if (Uri.TryCreate(path, UriKind.Absolute, out uri) && uri.IsUnc)
            {
                path = path.Replace("\\", "/");
                connectionString = "DataSource = " + path;
            }

            SQLiteConnection connection = new SQLiteConnection(connectionString);
            connection.Open();
            // Allows SQLite extensions to be loaded on this connection.
            connection.EnableExtensions(true);

            _dataSetConnectionPool.Add(dataSetId, connection);
        }

        public override void DisconnectDatabase(Guid dataSetId)
        {
            // An unknown id is ignored.
            if (!_dataSetConnectionPool.ContainsKey(dataSetId)) { return; }
            _dataSetConnectionPool[dataSetId].Close();
            _dataSetConnectionPool.Remove(dataSetId);
        }

        public override void DisconnectAllDatabases()
        {
            // The keys are copied first because DisconnectDatabase removes entries, and changing a
            // Dictionary while enumerating it throws InvalidOperationException.
            List<Guid> dataSetIds = new List<Guid>();
            foreach (var kvp in _dataSetConnectionPool)
            {
                dataSetIds.Add(kvp.Key);
            }

            foreach (var dsId in dataSetIds)
            {
                DisconnectDatabase(dsId);
            }
        }

        /// <summary>
        /// queryString is the caller's SELECT, to which a WHERE and a LIMIT may be appended. It
        /// returns null when the id is not connected, or when a non-blank tableName names no table;
        /// a blank tableName skips that check.
        /// </summary>
        public override DataTable GetTableData(Guid dataSetId, string tableName, string queryString,
            List<Tuple<string, List<QueryCondition>>> queryConditionsList, int topRows = int.MinValue)
        {
            if (!_dataSetConnectionPool.ContainsKey(dataSetId)) { return null; }
            SQLiteConnection connection = _dataSetConnectionPool[dataSetId];

            // Check if table exists
            if (!string.IsNullOrWhiteSpace(tableName) && !this.TableExists(dataSetId, tableName)) { return null; }

            // Prepare parameters
            Dictionary<string, object> sqlParams = new Dictionary<string, object>();

            // Prepare select query
            if (queryConditionsList != null)
            {
                // Condition string lists
                List<string> listAnd = new List<string>();
                List<string> listOr = new List<string>();

                // The index carries across all tuples, so parameter names stay unique for the
                // whole query. It advances only for conditions that pass the two filters.
                int paramIndex = 0;
                // Iterate over Key-Value pairs
                foreach (Tuple<string, List<QueryCondition>> queryConditions in queryConditionsList)
                {
                    string tableAlias = queryConditions.Item1;
                    List<QueryCondition> queryConditionsValue = queryConditions.Item2;
                    if (queryConditionsValue.Count > 0)
                    {
                        foreach (var conditionObj in queryConditionsValue)
                        {
                            if (conditionObj.Value == null) { continue; }
                            // NOTE: Only string and double columns are handled
                            if (conditionObj.Type != typeof(string) && conditionObj.Type != typeof(double)) { continue; }
                            string paramName = $"@param{paramIndex++}";
                            // A condition whose Logic is neither constant still takes a parameter
                            // name and value but adds no clause.
                            if (conditionObj.Logic == Globals.QUERYCONDITION_LOGIC_AND)
                            {
                                // For alias "t", field "Name" and operator "=", this gives
                                // "t.[Name] = @param0".
                                listAnd.Add(tableAlias + ".[" + conditionObj.Field + "] " + conditionObj.Operator + " " + paramName);
                            }
                            else if (conditionObj.Logic == Globals.QUERYCONDITION_LOGIC_OR)
                            {
                                listOr.Add(tableAlias + ".[" + conditionObj.Field + "] " + conditionObj.Operator + " " + paramName);
                            }

                            // Set parameter value
                            sqlParams[paramName] = conditionObj.Value;
                        }
                    }
                }

                // For AND conditions A and B and OR conditions C and D, this gives "WHERE A AND B
                // OR C OR D". Because SQL binds AND tighter, that reads as (A AND B) OR C OR D.
                if (listAnd.Any())
                {
                    queryString += " WHERE " + string.Join(" AND ", listAnd);
                    if (listOr.Any())
                    {
                        queryString += " OR " + string.Join(" OR ", listOr);
                    }
                }
                else if (listOr.Any())
                {
                    queryString += " WHERE " + string.Join(" OR ", listOr);
                }
            }

            // Zero, negative values and the int.MinValue default add no limit.
            if (topRows > 0)
            {
                queryString += " LIMIT @TopRows";
                sqlParams["@TopRows"] = topRows;
            }

            return _recordSet.ReadDataTable(connection, queryString, sqlParams);
        }

        public override List<T> GetColumnValues<T>(Guid dataSetId, string tableName, string columnName,
            List<Tuple<string, List<QueryCondition>>> queryConditionsList, int topRows = int.MinValue)
        {

            // The column is bracketed, and the table name is inserted as given.
            string queryString = $"SELECT [{columnName}] FROM {tableName}";
            // A null result, when the id is not connected or the table is missing, makes the
            // Columns access below throw NullReferenceException.
            DataTable topRowsDt = this.GetTableData(dataSetId, tableName, queryString, queryConditionsList, topRows);
            List<T> list = new List<T>();
            Type columnDataType = topRowsDt.Columns[columnName].DataType;
            foreach (DataRow row in topRowsDt.Rows)
            {
                if (row[columnName] == DBNull.Value)
                {
                    // A database NULL becomes default(T), for example 0 for int and null for
                    // string.
                    list.Add(default(T));
                }
                else
                {
                    // Convert.ChangeType throws when the stored value cannot be converted to T.
                    list.Add((T)Convert.ChangeType(row[columnName], typeof(T)));
                }
            }

            return list;
        }

        public override bool IsTableEmpty(Guid dataSetId, string tableName)
        {
            // Unlike GetTableData, this throws when the id is not connected.
            if (!_dataSetConnectionPool.ContainsKey(dataSetId)) { throw new Exception("Database is not connected"); }

            // Check if rows exist
            string queryString = $"SELECT EXISTS(SELECT 1 FROM {tableName}) AS {Globals.DATATABLE_FIELD_ALIASES_COUNT}";
            RecordReaderBase rs = _recordSet.ExecuteReader(_dataSetConnectionPool[dataSetId], queryString);
            long count = 0;
            while (rs.Read())
            {
                count += rs.ReadLong(Globals.DATATABLE_FIELD_ALIASES_COUNT);
            }
            rs.Close();

            // If not rows Exist, it's empty
            if (count == 0) { return true; }

            return false;
        }

        public override void ExecuteNonQuery(Guid dataSetId, string query)
        {
            if (!_dataSetConnectionPool.ContainsKey(dataSetId)) { return; }
            _recordSet.ExecuteNonQuery(_dataSetConnectionPool[dataSetId], query);
        }

        public override bool TableExists(Guid dataSetId, string tableName)
        {
            // Unlike GetTableData, this throws when the id is not connected.
            if (!_dataSetConnectionPool.ContainsKey(dataSetId)) { throw new Exception("Database is not connected"); }

            // Check if table exists
            string queryString = $"SELECT COUNT(*) AS {Globals.DATATABLE_FIELD_ALIASES_COUNT} FROM sqlite_master " +
                $"WHERE type='table' and name='{tableName?.Replace("'", "''")}'";
            RecordReaderBase rs = _recordSet.ExecuteReader(_dataSetConnectionPool[dataSetId], queryString);
            long count = 0;
            while (rs.Read())
            {
                count += rs.ReadLong(Globals.DATATABLE_FIELD_ALIASES_COUNT);
            }
            rs.Close();

            // If a matching table was found, it exists
            if (count > 0) { return true; }

            return false;
        }

        public override DataTable ExecuteFullTextSearch(Guid dataSetId, string virtualTableName, string searchString, int topRows = int.MinValue)
        {
            if (!_dataSetConnectionPool.ContainsKey(dataSetId)) { return null; }

            Dictionary<string, object> sqlParams = new Dictionary<string, object>();
            // The trailing "*" makes a prefix query, so "valv" matches any token starting with
            // "valv".
            sqlParams["MatchValue"] = searchString + "*";

            SQLiteConnection connection = _dataSetConnectionPool[dataSetId];
            string queryString = $"SELECT * FROM {virtualTableName}";
            if (!String.IsNullOrEmpty(searchString))
            {
                // Putting the table name on the left of MATCH searches every column of the fts
                // table. A null or empty searchString skips this and returns all rows.
                queryString += $" WHERE {virtualTableName} MATCH @MatchValue";
            }
            if (topRows > 0)
            {
                queryString += " LIMIT @TopRows";
                sqlParams["@TopRows"] = topRows;
            }
            return _recordSet.ReadDataTable(connection, queryString, sqlParams);
        }

        /// <summary>
        /// Returns the trimmed text after the first "=", so "DataSource = C:\a.db" gives "C:\a.db".
        /// With no "=", IndexOf returns -1 and the whole string is returned trimmed.
        /// </summary>
        public string GetFilePath(string connectionString)
        {
            if (string.IsNullOrWhiteSpace(connectionString)) { return string.Empty; }
            int idx = connectionString.IndexOf("=");
            return connectionString.Substring(idx + 1).Trim();
        }

        /// <summary>
        /// Disposes the connections still in the pool when the engine is finalized; disconnected
        /// ones were already closed and removed.
        /// </summary>
        ~SQLiteDBEngine()
        {
            foreach (var kvp in _dataSetConnectionPool)
            {
                kvp.Value.Dispose();
            }
        }
    }
}

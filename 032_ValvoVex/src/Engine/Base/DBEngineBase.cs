/*
 * Defines the abstract contract for a database engine that keeps one connection per dataset id,
 * given as a Guid. Callers create or connect a database for an id first; the table creation,
 * query, full-text search and existence calls then act on that id's connection. The SQLite engine
 * is the shown implementation.
 */
using System;
using System.Collections.Generic;
using System.Data;
using ValvoVex.Model;

namespace ValvoVex.Engine.Base
{
    public abstract class DBEngineBase
    {
        public abstract void CreateDatabase(Guid dataSetId, string path);
        public abstract void CreateTable(Guid dataSetId, DataTable dt, List<DatabaseColumnDefinition> colDefs, bool fullTextSearch);

        public abstract void ConnectDatabase(Guid dataSetId, string connectionString);
        public abstract void DisconnectDatabase(Guid dataSetId);
        public abstract void DisconnectAllDatabases();

        /// <summary>
        /// Each tuple pairs a table alias with its conditions. The SQLite engine adds a LIMIT only
        /// when topRows is above zero, so the int.MinValue default means no limit.
        /// </summary>
        public abstract DataTable GetTableData(Guid dataSetId, string tableName, string queryString,
            List<Tuple<string, List<QueryCondition>>> queryConditionsList, int topRows=int.MinValue);

        public abstract List<T> GetColumnValues<T>(Guid dataSetId, string tableName, string columnName,
            List<Tuple<string, List<QueryCondition>>> queryConditionsList, int topRows = int.MinValue);

        public abstract DataTable ExecuteFullTextSearch(Guid dataSetId, string virtualTableName, string searchString, int topRows = int.MinValue);
        public abstract bool IsTableEmpty(Guid dataSetId, string tableName);
        public abstract bool TableExists(Guid dataSetId, string tableName);
        public abstract void ExecuteNonQuery(Guid dataSetId, string query);
    }
}

/*
 * Declares low-level SQL execution against a connection passed as object. Implementations cast it
 * to their own connection type, and the engine above calls them for every query.
 */
using System.Collections.Generic;
using System.Data;

namespace ValvoVex.Engine.Base
{
    public abstract class RecordsetBase
    {
        public abstract DataTable ReadDataTable(object connection, string sqlQuery, Dictionary<string, object> parameters);
        public abstract DataSet ReadDataSet(object connection, string sqlQuery);
        public abstract void ExecuteNonQuery(object connection, string sqlQuery);
        public abstract RecordReaderBase ExecuteReader(object connection, string sqlQuery);
    }
}

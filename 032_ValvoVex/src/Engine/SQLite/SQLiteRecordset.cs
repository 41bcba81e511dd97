/*
 * Runs SQL on a connection passed as object and cast to SQLiteConnection. Queries are filled into
 * a DataTable or DataSet, statements run inside their own transaction, and reads come back wrapped
 * as a SQLiteRecordReader.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using ValvoVex.Engine.Base;

namespace ValvoVex.Engine.SQLite
{
    public class SQLiteRecordset : RecordsetBase
    {
        public override DataTable ReadDataTable(object connection, string sqlQuery, Dictionary<string, object> parameters)
        {
            DataTable dataTable = new DataTable();
            using (SQLiteCommand command = new SQLiteCommand(sqlQuery, (SQLiteConnection)connection))
            {
                if (parameters != null)
                {
                    foreach (var param in parameters)
                    {
                        // Keys are the parameter names used in the SQL, such as "@param0" or
                        // "@TopRows", and each value is bound as given.
                        command.Parameters.AddWithValue(param.Key, param.Value);
                    }
                }

                using (SQLiteDataAdapter adapter = new SQLiteDataAdapter(command))
                {
                    // The adapter opens and closes the connection itself only if it is closed, and
                    // the pooled connections are kept open.
                    adapter.Fill(dataTable);
                    return dataTable;
                }
            }
        }

        public override DataSet ReadDataSet(object connection, string sqlQuery)
        {
            DataSet dataSet = new DataSet();
            using (SQLiteCommand command = new SQLiteCommand(sqlQuery, (SQLiteConnection)connection))
            {
                using (SQLiteDataAdapter adapter = new SQLiteDataAdapter(command))
                {
                    adapter.Fill(dataSet);
                    return dataSet;
                }
            }
        }

        public override void ExecuteNonQuery(object connection, string sqlQuery)
        {
            using (SQLiteCommand command = new SQLiteCommand(sqlQuery, (SQLiteConnection)connection))
            {
                // Each statement gets its own transaction, so a CREATE TABLE or trigger stays
                // committed even if a later step of CreateTable throws.
                using (SQLiteTransaction tran = ((SQLiteConnection)connection).BeginTransaction())
                {
                    command.ExecuteNonQuery();
                    tran.Commit();
                }
            }
        }

        public override RecordReaderBase ExecuteReader(object connection, string sqlQuery)
        {
            using (SQLiteCommand command = new SQLiteCommand(sqlQuery, (SQLiteConnection)connection))
            {
                // Callers read rows and then Close the returned reader, as TableExists and
                // IsTableEmpty do after their loops.
                return new SQLiteRecordReader(command.ExecuteReader());
            }
        }
    }
}

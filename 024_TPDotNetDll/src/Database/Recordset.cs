/*
 * Runs SQL text against either a SQLite or a SQL Server connection passed as object, picking the
 * provider by the connection's exact runtime type. Each method builds a provider command on that
 * connection. The read methods fill a new DataTable or DataSet through a data adapter,
 * ExecuteNonQuery runs a statement, and ExecuteReader wraps a live data reader in a RecordReader.
 * A connection of any other type yields an empty result, no action, or null, and a null connection
 * throws at the GetType call.
 */
using System.Data;
using System.Data.SQLite;
using System.Data.SqlClient;

namespace TPDotNetDll.Database
{
    /// <summary>
    /// Recordset for query of current SQL
    /// </summary>
    public class Recordset
    {
        /// <summary>
        /// Read data table
        /// </summary>
        /// <param name="connection">SQL connection</param>
        /// <param name="sqlQuery">SQL query string</param>
        public static DataTable ReadDataTable(object connection, string sqlQuery)
        {
            // Returned empty, not null, when the connection is neither provider type.
            DataTable dataTable = new DataTable();

            // An exact type comparison, so a type derived from SQLiteConnection would not match
            // and would fall through to the empty result.
            if (connection.GetType() == typeof(SQLiteConnection))
            {
                using (SQLiteCommand cmd = new SQLiteCommand(sqlQuery, (SQLiteConnection)connection))
                {
                    using (SQLiteDataAdapter da = new SQLiteDataAdapter(cmd))
                    {
                        // The adapter opens a closed connection for the fill and closes it again
                        // afterwards, so the connection need not be open beforehand.
                        da.Fill(dataTable);
                    }
                }
            }
            else if (connection.GetType() == typeof(SqlConnection))
            {
                using (SqlCommand cmd = new SqlCommand(sqlQuery, (SqlConnection)connection))
                {
                    using (SqlDataAdapter da = new SqlDataAdapter(cmd))
                    {
                        da.Fill(dataTable);
                    }
                }
            }

            return dataTable;
        }

        /// <summary>
        /// Read data set
        /// </summary>
        /// <param name="connection">SQL connection</param>
        /// <param name="sqlQuery">SQL query string</param>
        public static DataSet ReadDataSet(object connection, string sqlQuery)
        {
            DataSet dataSet = new DataSet();

            if (connection.GetType() == typeof(SQLiteConnection))
            {
                using (SQLiteCommand cmd = new SQLiteCommand(sqlQuery, (SQLiteConnection)connection))
                {
                    using (SQLiteDataAdapter da = new SQLiteDataAdapter(cmd))
                    {
                        // A DataSet gets one table per result set, so query text holding several
                        // SELECT statements yields several tables.
                        da.Fill(dataSet);
                    }
                }
            }
            else if (connection.GetType() == typeof(SqlConnection))
            {
                using (SqlCommand cmd = new SqlCommand(sqlQuery, (SqlConnection)connection))
                {
                    using (SqlDataAdapter da = new SqlDataAdapter(cmd))
                    {
                        da.Fill(dataSet);
                    }
                }
            }

            return dataSet;
        }

        /// <summary>
        /// Execute non query
        /// </summary>
        /// <param name="connection">SQL connection</param>
        /// <param name="sqlQuery">SQL query string</param>
        public static void ExecuteNonQuery(object connection, string sqlQuery)
        {
            if (connection.GetType() == typeof(SQLiteConnection))
            {
                using (var cmd = new SQLiteCommand(sqlQuery, (SQLiteConnection)connection))
                {
                    // The statement runs between BeginTransaction and Commit, and the connection
                    // must already be open for BeginTransaction. If ExecuteNonQuery throws, Commit
                    // is skipped and the using block disposes the uncommitted transaction.
                    using (var trans = ((SQLiteConnection)connection).BeginTransaction())
                    {
                        cmd.ExecuteNonQuery();
                        trans.Commit();
                    }
                }
            }
            else if (connection.GetType() == typeof(SqlConnection))
            {
                using (SqlCommand cmd = new SqlCommand(sqlQuery, (SqlConnection)connection))
                {
                    // No transaction is opened on this path, and the connection must already be
                    // open.
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Execute reader
        /// </summary>
        /// <param name="connection">SQL connection</param>
        /// <param name="sqlQuery">SQL query string</param>
        public static RecordReader ExecuteReader(object connection, string sqlQuery)
        {
            RecordReader recordReader;

            if( connection.GetType() == typeof(SQLiteConnection) )
            {
                using (var cmd = new SQLiteCommand(sqlQuery, (SQLiteConnection)connection))
                {
                    // The reader is created before the command's using block disposes the command;
                    // the RecordReader is handed only the reader.
                    recordReader = new RecordReader( cmd.ExecuteReader() );
                }
            }
            else if( connection.GetType() == typeof(SqlConnection) )
            {
                using (SqlCommand cmd = new SqlCommand(sqlQuery, (SqlConnection)connection))
                {
                    recordReader = new RecordReader( cmd.ExecuteReader() );
                }
            }
            else
            {
                // Unlike the other methods, an unknown connection type returns null here, so
                // callers must check the result before using it.
                return null;
            }

            return recordReader;
        }
    }
}

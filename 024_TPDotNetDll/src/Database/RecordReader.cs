/*
 * Gives callers one set of typed column reads over either a SQL Server or a SQLite data reader, so
 * rows can be read without knowing which database produced them. The constructor keeps whichever
 * reader type matches the passed object exactly, and every method forwards to that reader. When
 * neither type matched, Read returns false and the typed reads return fixed defaults without
 * touching any reader.
 */
using System;
using System.Data.SqlClient;
using System.Data.SQLite;
using System.Text;

namespace TPDotNetDll.Database
{
    /// <summary>
    /// This a wraper class which combines SQL Server and SQLite
    /// </summary>
    public class RecordReader
    {
        private SqlDataReader m_sqlDataReader;
        private SQLiteDataReader m_sqliteDataReader;
        public RecordReader(object reader)
        {
            m_sqlDataReader = null;
            m_sqliteDataReader = null;
            // GetType is compared exactly, so a subclass of either reader type is not recognized
            // and leaves both fields null.
            if (reader.GetType() == typeof(SqlDataReader))
            {
                m_sqlDataReader = (SqlDataReader)reader;
            }
            if (reader.GetType() == typeof(SQLiteDataReader))
            {
                m_sqliteDataReader = (SQLiteDataReader)reader;
            }
        }
        /// <summary>
        /// Advances the wrapped reader by one row. It must return true before any column read, as
        /// the underlying readers require.
        /// </summary>
        public bool Read()
        {
            if (m_sqlDataReader != null)
            {
                return m_sqlDataReader.Read();
            }
            if (m_sqliteDataReader != null)
            {
                return m_sqliteDataReader.Read();
            }
            return false;
        }

        public Guid ReadGuid(string columnName)
        {
            if (m_sqlDataReader != null)
            {
                // This is an unboxing cast, so the column must hold a Guid; a DBNull value throws
                // InvalidCastException.
                return (Guid)m_sqlDataReader[columnName];
            }
            else
            if (m_sqliteDataReader != null)
            {
                return (Guid)m_sqliteDataReader[columnName];
            }
            return Guid.Empty;
        }
        public string ReadString(string columnName)
        {
            if (m_sqlDataReader != null)
            {
                // Convert.ToString turns DBNull into an empty string, so a NULL column reads as
                // empty; null comes back only when no reader was wrapped.
                return Convert.ToString(m_sqlDataReader[columnName]);
            }
            else
            if (m_sqliteDataReader != null)
            {
                return Convert.ToString(m_sqliteDataReader[columnName]);
            }
            return null;
        }
        public long ReadLong(string columnName)
        {
            if (m_sqlDataReader != null)
            {
                // Convert.ToInt64 throws InvalidCastException on DBNull; the same holds for
                // ReadDouble and ReadDate.
                return Convert.ToInt64(m_sqlDataReader[columnName]);
            }
            else
            if (m_sqliteDataReader != null)
            {
                return Convert.ToInt64(m_sqliteDataReader[columnName]);
            }
            return 0;
        }
        public double ReadDouble(string columnName)
        {
            if (m_sqlDataReader != null)
            {
                return Convert.ToDouble(m_sqlDataReader[columnName]);
            }
            else
            if (m_sqliteDataReader != null)
            {
                return Convert.ToDouble(m_sqliteDataReader[columnName]);
            }
            return 0.0;
        }
        public DateTime ReadDate(string columnName)
        {
            if (m_sqlDataReader != null)
            {
                return Convert.ToDateTime(m_sqlDataReader[columnName]);
            }
            else
            if (m_sqliteDataReader != null)
            {
                return Convert.ToDateTime(m_sqliteDataReader[columnName]);
            }
            // With no wrapped reader, the current local time is returned rather than a stored
            // value.
            return DateTime.Now;
        }
        public byte[] ReadByteArray(string columnName)
        {
            if (m_sqlDataReader != null)
            {
                int ordinal = m_sqlDataReader.GetOrdinal(columnName);
                // Checked for NULL first, so a NULL column yields a null array instead of reaching
                // GetBytes.
                if (m_sqlDataReader.IsDBNull(ordinal))
                {
                    return null;
                }
                // GetBytes with a null buffer returns the field's length instead of copying, so
                // the array gets the exact size. A 16-byte blob gives a 16-byte array, and the
                // next call copies all 16 bytes from offset 0.
                byte[] byteArray = new byte[m_sqlDataReader.GetBytes(ordinal, 0, null, 0, int.MaxValue)];
                m_sqlDataReader.GetBytes(ordinal, 0, byteArray, 0, byteArray.Length);
                return byteArray;
            }
            else
            if (m_sqliteDataReader != null)
            {
                int ordinal = m_sqliteDataReader.GetOrdinal(columnName);
                if (m_sqliteDataReader.IsDBNull(ordinal))
                {
                    return null;
                }
                byte[] byteArray = new byte[m_sqliteDataReader.GetBytes(ordinal, 0, null, 0, int.MaxValue)];
                m_sqliteDataReader.GetBytes(ordinal, 0, byteArray, 0, byteArray.Length);
                return byteArray;
            }
            return null;
        }

    }
}

using System;
using System.Data.SQLite;
using ValvoVex.Engine.Base;

namespace ValvoVex.Engine.SQLite
{
    public class SQLiteRecordReader : RecordReaderBase
    {
        private SQLiteDataReader _reader;

        public SQLiteRecordReader(SQLiteDataReader reader) : base()
        {
            _reader = reader;
        }

        public override bool Read()
        {
            return _reader.Read();
        }

        public override byte[] ReadByteArray(string columnName)
        {
            int index = _reader.GetOrdinal(columnName);
            if (_reader.IsDBNull(index))
            {
                return null;
            }

            // GetBytes with a null buffer returns the field's length, which sizes the array for
            // the second call that copies the bytes.
            byte[] data = new byte[_reader.GetBytes(index, 0, null, 0, int.MaxValue)];
            _reader.GetBytes(index, 0, data, 0, data.Length);

            return data;
        }

        public override DateTime ReadDate(string columnName)
        {
            return Convert.ToDateTime(_reader[columnName]);
        }

        public override double ReadDouble(string columnName)
        {
            return Convert.ToDouble(_reader[columnName]);
        }

        public override Guid ReadGuid(string columnName)
        {
            // The cast succeeds only when the provider already returns a Guid object for this
            // column.
            return (Guid)_reader[columnName];
        }

        public override long ReadLong(string columnName)
        {
            return Convert.ToInt64(_reader[columnName]);
        }

        public override string ReadString(string columnName)
        {
            return Convert.ToString(_reader[columnName]);
        }

        public override void Close()
        {
            _reader.Close();
        }
    }
}

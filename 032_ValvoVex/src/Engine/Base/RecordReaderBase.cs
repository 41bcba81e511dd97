/*
 * Declares a forward-only row reader. Read moves to the next row, the typed Read methods fetch a
 * column of the current row by name, and Close releases the reader.
 */
using System;

namespace ValvoVex.Engine.Base
{
    public abstract class RecordReaderBase
    {
        public abstract bool Read();
        public abstract Guid ReadGuid(string columnName);
        public abstract string ReadString(string columnName);
        public abstract long ReadLong(string columnName);
        public abstract double ReadDouble(string columnName);
        public abstract DateTime ReadDate(string columnName);
        public abstract byte[] ReadByteArray(string columnName);
        public abstract void Close();
    }
}

// Stand-in for Accord.NET's core, math and controls types that 024_TPDotNetDll calls (Accord is not served).
using System;
using System.Data;
using System.Linq;

namespace Accord
{
    /// <summary>A closed range [Min, Max].</summary>
    public struct DoubleRange
    {
        public DoubleRange(double min, double max) { Min = min; Max = max; }
        public double Min { get; }
        public double Max { get; }
    }
}

namespace Accord.Math
{
    /// <summary>Conversions between tables, matrices and jagged arrays.</summary>
    public static class Matrix
    {
        public static double[,] ToMatrix(DataTable table)
        {
            return ToMatrix(table, out string[] columnNames);
        }

        public static double[,] ToMatrix(DataTable table, out string[] columnNames)
        {
            var result = new double[table.Rows.Count, table.Columns.Count];
            for (int i = 0; i < table.Rows.Count; i++)
                for (int j = 0; j < table.Columns.Count; j++)
                    result[i, j] = ToDouble(table.Rows[i][j]);
            columnNames = table.Columns.Cast<DataColumn>().Select(c => c.ColumnName).ToArray();
            return result;
        }

        public static T[][] ToJagged<T>(T[,] matrix, bool transpose = false)
        {
            int rows = matrix.GetLength(0), cols = matrix.GetLength(1);
            if (transpose)
                return Enumerable.Range(0, cols).Select(j => Enumerable.Range(0, rows).Select(i => matrix[i, j]).ToArray()).ToArray();
            return Enumerable.Range(0, rows).Select(i => Enumerable.Range(0, cols).Select(j => matrix[i, j]).ToArray()).ToArray();
        }

        public static T[][] ToJagged<T>(DataTable table)
        {
            return table.Rows.Cast<DataRow>()
                .Select(r => r.ItemArray.Select(v => (T)Convert.ChangeType(v, typeof(T))).ToArray()).ToArray();
        }

        public static double[] ToArray(DataColumn column)
        {
            return column.Table.Rows.Cast<DataRow>().Select(r => ToDouble(r[column])).ToArray();
        }

        private static double ToDouble(object value)
        {
            return value == null || value is DBNull ? double.NaN : Convert.ToDouble(value);
        }
    }
}

namespace Accord.Controls
{
    /// <summary>A view of a two-dimensional array with column and row names.</summary>
    public class ArrayDataView
    {
        public ArrayDataView(Array array) : this(array, (string[])null, null) { }
        public ArrayDataView(Array array, string[] columnNames) : this(array, columnNames, null) { }
        public ArrayDataView(Array array, object[] columnNames) : this(array, columnNames, null) { }
        public ArrayDataView(Array array, object[] columnNames, object[] rowNames)
            : this(array, columnNames?.Select(n => n?.ToString()).ToArray(), rowNames?.Select(n => n?.ToString()).ToArray()) { }

        public ArrayDataView(Array array, string[] columnNames, string[] rowNames)
        {
            ArrayData = array;
            RowCount = array.Rank == 1 ? array.Length : array.GetLength(0);
            ColumnsCount = array.Rank == 1 ? 1 : array.GetLength(1);
            ColumnNames = columnNames ?? Enumerable.Range(0, ColumnsCount).Select(i => i.ToString()).ToArray();
        }

        public Array ArrayData { get; }
        public int RowCount { get; }
        public int ColumnsCount { get; }
        public string[] ColumnNames { get; }
    }
}

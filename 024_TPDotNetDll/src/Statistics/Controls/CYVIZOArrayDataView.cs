using Accord.Controls;
using System;
using System.Windows.Forms;

namespace TPDotNetDll.Statistics.Controls
{
    /// <summary>
    /// Array data view
    /// </summary>
    public class CYVIZOArrayDataView
    {
        private ArrayDataView _arrayDataView;

        /// <summary>
        /// ArrayDataView
        /// </summary>
        public ArrayDataView ArrayDataView => _arrayDataView;

        /// <summary>
        /// Array dataview, without column names and row names
        /// </summary>
        public CYVIZOArrayDataView(Array array)
        {
            // Every overload passes its arguments straight to Accord's ArrayDataView and keeps
            // that one instance.
            _arrayDataView = new ArrayDataView(array);
        }

        /// <summary>
        /// Array dataview, with only column names
        /// </summary>
        public CYVIZOArrayDataView(Array array, string[] columnNames)
        {
            _arrayDataView = new ArrayDataView(array, columnNames);
        }

        /// <summary>
        /// Array dataview, with only column names
        /// </summary>
        public CYVIZOArrayDataView(Array array, object[] columnNames)
        {
            // Differs from the string[] overload only in the type of the name array.
            _arrayDataView = new ArrayDataView(array, columnNames);
        }

        /// <summary>
        /// Array dataview, with both column name and row name
        /// </summary>
        public CYVIZOArrayDataView(Array array, string[] columnNames, string[] rowNames)
        {
            _arrayDataView = new ArrayDataView(array, columnNames, rowNames);
        }

        /// <summary>
        /// Array dataview, with both column name and row name
        /// </summary>
        public CYVIZOArrayDataView(Array array, object[] columnNames, object[] rowNames)
        {
            _arrayDataView = new ArrayDataView(array, columnNames, rowNames);
        }

        /// <summary>
        /// Row count
        /// </summary>
        public int RowCount => _arrayDataView.RowCount;

        /// <summary>
        /// Column count
        /// </summary>
        public int ColumnCount => _arrayDataView.ColumnsCount;

        /// <summary>
        /// Get column name
        /// </summary>
        public string GetColumnName(int colIndex)
        {
            // colIndex must be below the length of the column-name array, or the indexer throws.
            return _arrayDataView.ColumnNames[colIndex];
        }

        /// <summary>
        /// Get value for (row, column) pair
        /// </summary>
        public object GetValue(int i, int j)
        {
            // i is the row and j the column. Array.GetValue(int, int) throws ArgumentException
            // unless the array is two-dimensional.
            return _arrayDataView.ArrayData.GetValue(i, j);
        }
    }
}

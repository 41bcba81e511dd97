/*
 * Wraps a COM data set taken from an Application and turns it into a System.Data.DataSet.
 * GetDataSet fetches the COM object, stores it in _comDataSet, and copies each grid into its own
 * DataTable. The Set and Get methods pass their calls on to that stored object. They do nothing,
 * or return null, until GetDataSet has stored one, so GetDataSet must run first.
 */
using System;
using System.Linq;
using TruePlanningApi_16_4;
using Application = TruePlanningApi_16_4.Application;
using System.Data;

namespace TPApiSupport_16_4
{
    public class TPApiSupport
    {
        /// <summary>
        /// Set by GetDataSet, and null when app.GetDataSet returned null; a null app leaves it
        /// unchanged.
        /// </summary>
        TruePlanningApi_16_4.DataSet _comDataSet;
        public void SetDefaultValues()
        {
            if (_comDataSet != null)
            {
                _comDataSet.ClearData();
            }
        }

        public void SetString(int gridIndex, GridOptions gridOptions, int row, int column, string value)
        {
            // Writes made before GetDataSet has stored a COM object are silently dropped; SetValue
            // and SetGrid guard the same way.
            if (_comDataSet == null)
            {
                return;
            }
            _comDataSet.SetString(gridIndex, gridOptions, row, column, value);
        }

        public void SetValue(int gridIndex, GridOptions gridOptions, int row, int column, Value value)
        {
            if (_comDataSet == null)
            {
                return;
            }
            _comDataSet.SetValue(gridIndex, gridOptions, row, column, value);
        }

        public void SetGrid(int gridIndex, GridOptions gridOptions, object[,] grid)
        {
            if (_comDataSet == null)
            {
                return;
            }
            _comDataSet.SetGrid(gridIndex, gridOptions, grid);
        }

        public Value GetValue(int gridIndex, int row, int column)
        {
            if (_comDataSet == null)
            {
                return null;
            }
            return _comDataSet.GetValue(gridIndex, row, column);
        }
        /// <summary>
        /// Method which would call the API and fills a dataset with all needed information
        /// from the model, note: this is the interface to work with a .NET dataset.
        /// </summary>
        public System.Data.DataSet GetDataSet(Application app, GridOptions gridOptions)
        {
            if (null == app)
            {
                return null;
            }

            System.Data.DataSet ds = null;
            try
            {

                // Stored before conversion starts, so later Set and Get calls reach this object
                // even if building the tables throws.
                _comDataSet = app.GetDataSet(gridOptions);
                if (_comDataSet == null)
                {
                    return null;
                }

                ds = new System.Data.DataSet();

                int nDataGridCount = 0;
                {// inner scope

                    nDataGridCount = _comDataSet.GetDataGridCount();
                    for (int gridIndex = 0; gridIndex < nDataGridCount; ++gridIndex)
                    {
                        int nRowCount = _comDataSet.GetRowCount(gridIndex);
                        int nColumnCount = _comDataSet.GetColumnCount(gridIndex);

                        System.Data.DataTable dt = new System.Data.DataTable();
                        dt.TableName = _comDataSet.GetGridName(gridIndex);
                        // The descriptor is a two-dimensional array; element [i, 0] holds the
                        // caption of column i.
                        object[,] columnDescriptor = (object[,])_comDataSet.GetColumnDescriptor(gridIndex);

                        for (int i = 0; i < nColumnCount; ++i)
                        {
                            string columnCaption = columnDescriptor[i, 0].ToString();
                            string columnName = columnCaption;

                            // DataTable column names must be unique, so repeated captions get
                            // trailing spaces: two "Cost" columns become "Cost" and "Cost ", and
                            // both keep the caption "Cost".
                            while (dt.Columns.Contains(columnName))
                            {
                                columnName += " ";
                            }

                            System.Data.DataColumn dc = dt.Columns.Add(columnName, typeof(System.Object));
                            dc.Caption = columnCaption;
                        }

                        // Empty rows are created up front so that the sparse cells below can be
                        // set by row index.
                        for (int j = 0; j < nRowCount; ++j)
                        {
                            System.Data.DataRow dr = dt.NewRow();

                            dt.Rows.Add(dr);
                        }

                        // Each row k of the grid is one cell as a triple (row, column, value); for
                        // example {3, 1, 42.0} sets dt.Rows[3][1] = 42.0. An index outside the
                        // created rows or columns throws, and that error is rethrown below.
                        object[,] gridData = (object[,])_comDataSet.GetGrid(gridIndex);
                        // A grid with no cell entries is not added, so the result can hold fewer
                        // tables than nDataGridCount.
                        if (gridData.GetLength(0) > 0)
                        {
                            for (int k = 0; k < gridData.GetLength(0); ++k)
                            {
                                int rowIndex = Convert.ToInt32(gridData[k, 0]);
                                int colIndex = Convert.ToInt32(gridData[k, 1]);

                                dt.Rows[rowIndex][colIndex] = gridData[k, 2];
                            }

                            ds.Tables.Add(dt);
                        }
                    }
                } // inner scope
                if (_comDataSet != null)
                {
                    // Frees the copied grid data on the COM side but keeps the grid named
                    // "SelectionListId".
                    _comDataSet.ClearDataButKeepThisGrid("SelectionListId");
                }
            }
            catch (Exception ex)
            {
                ds = null;
                // Only the message is passed on in a new exception; the original exception type is
                // not kept.
                throw new Exception(ex.Message);
            }
            return ds;
        }
    }
}

/*
 * Holds a rectangular grid of cell objects with its row and column counts, and moves sheet-like
 * data into and out of it. Fill methods size the grid and copy in a DataTable, nested string
 * lists, another grid or TPTuple lists, placing header tuples and data tuples at fixed row
 * offsets. Reshaping methods build a new array, copy the kept cells across, and then replace Data
 * and the counts together. Readers turn rows from 2 downward back into zero-based tuples and find
 * columns by the text in rows 0 and 1. RowCnt, ColCnt and Data are shared by every method, so the
 * grid must be allocated by SetDataSize or a fill method before cells are read or written.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TruePlanningXLDomain;

namespace TrueViewerDomain
{   
    /// <summary>
    /// The input, metric and calibration column lookups treat row 0 as the column kind and row 1 as
    /// the column name. In row 0, "Metric" marks a metric, empty or missing marks an input, and
    /// "Cost Objects" in column 0 also counts as an input.
    /// </summary>
    public class ExcelData
    {        
        /// <summary>
        /// RowCnt and ColCnt are the bounds every loop uses, so they must equal Data's dimensions;
        /// changing them without reallocating Data makes indexing fail or skip cells.
        /// </summary>
        public int RowCnt {get;set;}        
        public int ColCnt { get; set; }
        public Object[,] Data { get; set; }        
        public string SheetName { get; set; }
        public string SheetId { get; set; }
        
        /// <summary>
        /// Starts empty; Data stays null until SetDataSize or a fill method allocates it.
        /// </summary>
        public ExcelData()
        {            
            RowCnt = 0;
            ColCnt = 0;
            Data = null;                                   
        }

        /// <summary>
        /// Allocates a fresh grid of the given size and discards the previous cells; every new cell
        /// starts null.
        /// </summary>
        public void SetDataSize(int inRow, int inCol)
        {
            RowCnt = inRow;
            ColCnt = inCol;

            Data = new object[RowCnt, ColCnt];
        }

        /// <summary>
        /// Checks both indices against the counts and throws a plain Exception naming the bad
        /// value. The tuple fill methods route every placement through here, so a tuple outside the
        /// computed size fails with this message.
        /// </summary>
        public void SetCell(int row, int col, object value)
        {
            if (row < 0 || row > RowCnt-1)
            {
                throw new Exception(
                    string.Format("Attpting to set a cell value with an invalid row value: RowCnt: {0}, inbound value: {1}", 
                    RowCnt, row));
            }

            if (col < 0 || col > ColCnt-1)
            {
                throw new Exception(
                    string.Format("Attpting to set a cell value with an invalid column value: ColCnt: {0}, inbound value: {1}",
                    ColCnt, col));
            }

            Data[row, col] = value;
        }

        /// <summary>
        /// Returns null for an empty cell and for a row or column at or beyond the counts, so
        /// callers can probe past the bottom or right edge without their own check.
        /// </summary>
        public object GetCell(int row, int col)
        {
            object retValue = null;

            if (row < RowCnt && col < ColCnt && Data[row, col] != null)
            {
                retValue = Data[row, col];
            }

            return retValue;
        }

        /// <summary>
        /// Rebuilds the grid from a DataTable with one extra row on top: row 0 holds only
        /// titleCellVal at column 0, and table row i lands in grid row i+1. Column names are not
        /// copied. Example: a 3-row, 2-column table gives a 4 x 2 grid. A null table leaves counts
        /// of 0 and Data null.
        /// </summary>
        public void FillFromDataTable(DataTable dt, string titleCellVal)
        {
            RowCnt = 0;
            ColCnt = 0;
            Data = null;

            if (dt == null) return;
                        
            ColCnt = dt.Columns.Count;
            RowCnt = dt.Rows.Count + 1;
            int rows = RowCnt - 1;
            Data = new object[RowCnt, ColCnt];

            Data[0, 0] = titleCellVal;

            
            for (int i = 0; i < rows; i++)
            {
                int z = i + 1;
                for (int j = 0; j < ColCnt; j++)
                {
                    Data[z, j] = dt.Rows[i][j];
                }
            }
        }

        /// <summary>
        /// Uses the same layout as FillFromDataTable but takes nested lists: the width comes from
        /// the first inner list, and outer list i goes to grid row i+1. An empty outer list or an
        /// empty first inner list leaves an empty grid with Data null.
        /// </summary>
        public void FillFromListList(List<List<string>> inData, string titleCellVal)
        {
            RowCnt = 0;
            ColCnt = 0;
            Data = null;

            if (inData.Count() < 1) return;
            if (inData.First().Count() < 1) return;

            RowCnt = inData.Count() + 1;
            ColCnt = inData.First().Count();
            int rows = RowCnt - 1;
            Data = new object[RowCnt, ColCnt];

            Data[0, 0] = titleCellVal;
            for (int i = 0; i < rows; i++)
            {
                int z = i + 1;
                for (int j = 0; j < ColCnt; j++)
                {
                    Data[z, j] = inData[i][j];
                }
            }
        }

        /// <summary>
        /// Copies nested lists one-to-one with no title row, so list i becomes grid row i; the
        /// width again comes from the first inner list.
        /// </summary>
        public void FillFromListListNoHeader(List<List<string>> inData)
        {
            RowCnt = 0;
            ColCnt = 0;
            Data = null;
            
            if (inData.Count() < 1) return;
            if (inData.First().Count() < 1) return;

            RowCnt = inData.Count();
            ColCnt = inData.First().Count();
            Data = new object[RowCnt, ColCnt];
            
            for (int i = 0; i < RowCnt; i++)
            {                               
                for (int j = 0; j < ColCnt; j++)
                {
                    Data[i, j] = inData[i][j];
                }
            }
        }

        /// <summary>
        /// Sizes the grid from the largest tuple Row and Column, puts sheetId at (0,0), and shifts
        /// each tuple down one row. Example: max Row 3 and max Column 4 give a 5 x 5 grid, and a
        /// tuple at Row 3 lands in grid row 4. An empty list makes Max throw.
        /// </summary>
        public void FillFromTupleList(List<TPTuple> tupList, string sheetId)
        {
            RowCnt = tupList.Max(z => z.Row);
            ColCnt = tupList.Max(z => z.Column);
            RowCnt += 2;
            ColCnt += 1;
            Data = new object[RowCnt, ColCnt];
            SetCell(0, 0, sheetId);

            foreach (TPTuple t in tupList)
            {
                SetCell(t.Row + 1, t.Column, t.Value);
            }
        }

        /// <summary>
        /// Lays out a title cell, header tuples and data tuples: sheetId goes to (0,0), header
        /// tuples move down one row and data tuples move down two. Example: headers on Row 0 and
        /// data on Rows 0 to 4 give headers in grid row 1, data in rows 2 to 6 and RowCnt 7, which
        /// is the layout GetDataAsTuples reads back from row 2.
        /// </summary>
        public void FillFromTupleList(List<TPTuple> tupList, List<TPTuple> headList, string sheetId)
        {
            int numHeadRows = 3;

            RowCnt = tupList.Max(z => z.Row);
            RowCnt += numHeadRows;
            ColCnt = tupList.Max(z=>z.Column);
            ColCnt++;

            // Width is the wider of the two lists, so headers past the last data column still fit.
            int testCols = headList.Max(z => z.Column);
            testCols++;

            if (testCols > ColCnt) ColCnt = testCols;

            Data = new object[RowCnt, ColCnt];
            SetCell(0, 0, sheetId);

            foreach (TPTuple t in headList)
            {
                SetCell(t.Row + (numHeadRows - 2), t.Column, t.Value);
            }

            foreach (TPTuple t in tupList)
            {
                SetCell(t.Row + (numHeadRows - 1), t.Column, t.Value);
            }
        }

        

        /// <summary>
        /// This findings variant has no title cell: header tuples keep their own Row and data
        /// tuples move down one. Example: headers on Row 0 and data on Rows 0 to 2 give RowCnt 4,
        /// with headers in row 0 and data in rows 1 to 3.
        /// </summary>
        public void FillFromTupleListForFindings(List<TPTuple> tupList, List<TPTuple> headList, string sheetId)
        {
            int numHeadRows = 2;

            RowCnt = tupList.Max(z => z.Row);
            RowCnt += numHeadRows;
            ColCnt = tupList.Max(z => z.Column);
            ColCnt++;

            int testCols = headList.Max(z => z.Column);
            testCols++;

            if (testCols > ColCnt) ColCnt = testCols;

            Data = new object[RowCnt, ColCnt];

            foreach (TPTuple t in headList)
            {
                SetCell(t.Row, t.Column, t.Value);
            }

            foreach (TPTuple t in tupList)
            {
                SetCell(t.Row + 1, t.Column, t.Value);
            }
        }

        /// <summary>
        /// Builds a two-row grid and writes every header tuple to row 1 at its Column; tuple Row is
        /// ignored and row 0 stays empty.
        /// </summary>
        public void FillFromTupleListOfHeaders(List<TPTuple> headList)
        {
            RowCnt = 2;
            ColCnt = headList.Max(z => z.Column);
            ColCnt++;

            Data = new object[RowCnt, ColCnt];
                        
            foreach (TPTuple t in headList)
            {
                SetCell(1, t.Column, t.Value);
            }
        }

        /// <summary>
        /// Takes the other grid's size and copies its cell references, so reference-type values end
        /// up shared by both grids. An absent or empty source returns without touching this grid,
        /// and its old contents stay.
        /// </summary>
        public void FillFromExcelData(ExcelData inData)
        {
            if (inData == null || inData.RowCnt <= 0 || inData.ColCnt <= 0) return;

            SetDataSize(inData.RowCnt, inData.ColCnt);

            for (int i = 0; i < RowCnt; i++)
            {
                for (int j = 0; j < ColCnt; j++)
                {
                    Data[i, j] = inData.Data[i, j];
                }
            }
        }

        /// <summary>
        /// Reads data rows from row 2 downward as tuples and skips null cells. The row counter
        /// still advances on rows with no values, so tuple Row is always grid row minus 2 and gaps
        /// survive. This reverses the data placement of the header-taking FillFromTupleList.
        /// </summary>
        public List<TPTuple> GetDataAsTuples()
        {
            List<TPTuple> retList = new List<TPTuple>();
            int curRow = 0;

            for (int i = 2; i < RowCnt; i++)
            {
                for (int j = 0; j < ColCnt; j++)
                {
                    if (Data[i, j] != null)
                    {
                        TPTuple tup = new TPTuple();
                        tup.Row = curRow;
                        tup.Column = j;
                        tup.Value = Data[i, j];

                        retList.Add(tup);
                    }
                }
                curRow++;
            }

            return retList;
        }

        /// <summary>
        /// Works like GetDataAsTuples but drops columns whose row 1 text is "Metric". The column
        /// counter advances for every column, so tuple Column equals the grid column even when
        /// metric columns are skipped.
        /// </summary>
        public List<TPTuple> GetExcelDataAsTuples()
        {
            List<TPTuple> retList = new List<TPTuple>();
            int curRow = 0;

            for (int i = 2; i < RowCnt; i++)
            {
                int curCol = 0;
                for (int j = 0; j < ColCnt; j++)
                {                    
                    if (Data[i, j] != null)
                    {
                        if(Data[1, j] == null || Data[1, j].ToString() != "Metric")
                        {
                            TPTuple tup = new TPTuple();
                            tup.Row = curRow;
                            tup.Column = curCol;
                            tup.Value = Data[i, j];
                            retList.Add(tup);
                        }                        
                    }
                    curCol++;
                }
                curRow++;
            }

            return retList;
        }

        /// <summary>
        /// Returns only the columns listed in cols, renumbered densely in grid order. Example: cols
        /// {1, 4} give tuple Column 0 for grid column 1 and Column 1 for grid column 4. A listed
        /// column whose cell is skipped as empty or "Metric" still uses its slot, and only
        /// membership in cols matters, not its order.
        /// </summary>
        public List<TPTuple> GetExcelDataAsTuplesPacked(List<int> cols)
        {
            List<TPTuple> retList = new List<TPTuple>();
            int curRow = 0;

            for (int i = 2; i < RowCnt; i++)
            {
                int curCol = 0;
                for (int j = 0; j < ColCnt; j++)
                {
                    if (cols.Contains(j))
                    {
                        if (Data[i, j] != null)
                        {
                            if (Data[1, j] == null || Data[1, j].ToString() != "Metric")
                            {
                                TPTuple tup = new TPTuple();
                                tup.Row = curRow;
                                tup.Column = curCol;
                                tup.Value = Data[i, j];
                                retList.Add(tup);
                            }
                        }
                        curCol++;
                    }                    
                }
                curRow++;
            }

            return retList;
        }

        /// <summary>
        /// Returns at most one tuple for a single cell, at Column 0. Its Row is inRow minus 2,
        /// matching the data-row numbering of the other tuple readers. Out-of-range indices, an
        /// empty cell or "Metric" in row 1 give an empty list.
        /// </summary>
        public List<TPTuple> GetExcelDataAsSingleTuplePreserveRow(int inRow, int col)
        {
            int offset = inRow - 2;
            List<TPTuple> retList = new List<TPTuple>();            

            if (inRow < 0 || inRow >= RowCnt || col < 0  || col >= ColCnt) return retList;
                            
            if (Data[inRow, col] != null)
            {
                if (Data[1, col] == null || Data[1, col].ToString() != "Metric")
                {
                    TPTuple tup = new TPTuple();
                    tup.Row = offset;
                    tup.Column = 0;
                    tup.Value = Data[inRow, col];
                    retList.Add(tup);
                }
            }


            return retList;
        }

        /// <summary>
        /// Applies the same checks as the row-preserving variant, but places the tuple at Row 0,
        /// Column 0.
        /// </summary>
        public List<TPTuple> GetExcelDataAsSingleTuple(int row, int col)
        {
            List<TPTuple> retList = new List<TPTuple>();
            if (row < 0 || row >= RowCnt || col < 0 || col >= ColCnt) return retList;

            if (Data[row, col] != null)
            {
                if (Data[1, col] == null || Data[1, col].ToString() != "Metric")
                {
                    TPTuple tup = new TPTuple();
                    tup.Row = 0;
                    tup.Column = 0;
                    tup.Value = Data[row, col];
                    retList.Add(tup);
                }
            }

            return retList;
        }

        /// <summary>
        /// Inserts an empty column at columnLocation: cells left of it are copied unchanged and the
        /// rest shift one to the right. Example: with 3 columns and location 1, old columns 0, 1
        /// and 2 go to 0, 2 and 3, and column 1 is empty. A location equal to ColCnt appends at the
        /// end.
        /// </summary>
        public void AddColumn(int columnLocation)
        {
            Object[,] newGrid = new Object[RowCnt, ColCnt + 1];

            // Add data up until location where new column will be placed
            for (int i = 0; i < RowCnt; i++)
            {
                for (int j = 0; j <= columnLocation - 1; j++)
                {
                    if (Data[i, j] != null)
                    {
                        newGrid[i, j] = Data[i, j];
                    }
                }
            }

            // Add the data after where the new column will be
            for (int i = 0; i < RowCnt; i++)
            {
                for (int j = columnLocation; j < ColCnt; j++)
                {
                    if (Data[i, j] != null)
                    {
                        newGrid[i, j + 1] = Data[i, j];
                    }
                }
            }

            ColCnt += 1;
            Data = newGrid;
        }

        /// <summary>
        /// Appends inData's columns from colToStart onward to the right of this grid; both grids
        /// must have the same row count or an Exception is thrown. Example: 4 columns here, 3 in
        /// inData and colToStart 1 give 6 columns, with inData columns 1 and 2 landing in 4 and 5.
        /// </summary>
        public void AppendEData(ExcelData inData, int colToStart=0)
        {
            // check the rows are the same.
            if (RowCnt != inData.RowCnt) throw new Exception("ExcelData.AppendData requires both data sets to have the same number of rows.");

            int newRowCnt = RowCnt;           
            int newColCnt = ColCnt + inData.ColCnt - colToStart;


            Object[,] newGrid = new Object[newRowCnt, newColCnt];

            // Add data up until location where new data will be placed.
            for (int i = 0; i < RowCnt; i++)
            {
                for (int j = 0; j < ColCnt; j++)
                {
                    if (Data[i, j] != null)
                    {
                        newGrid[i, j] = Data[i, j];
                    }
                }
            }


            // Add the data after the existing columns
            int iAdd = ColCnt - colToStart;
            // iAdd moves source column j to j + ColCnt - colToStart, so the first copied column
            // sits directly after the existing ones.
            for (int i = 0; i < inData.RowCnt; i++)
            {
                for (int j = colToStart; j < inData.ColCnt; j++)
                {
                    if (inData.Data[i,j] != null)
                    {
                        int newIndexI = i;
                        int newIndexJ = j + iAdd;

                        newGrid[newIndexI, newIndexJ] = inData.Data[i, j];
                    }
                }
            }

            RowCnt = newRowCnt;
            ColCnt = newColCnt;
            Data = newGrid;
        }

        // Assume the first row contains the header data.
        public void MergeTwoGrids(ExcelData inData)
        {
            // Matches columns by the header name in row 0. Equal names line up, new names get
            // fresh columns after the right-most headed column here, and inData's rows below its
            // header are appended under this grid's rows.
            int rowHeader = 0;
            int maxGridColIndex = 0;

            SortedDictionary<string, int> myHeaderDict = new SortedDictionary<string, int>();

            // Maps this grid's header names to their columns; a repeated name throws because
            // columns could not be matched by it. maxGridColIndex ends as the right-most column
            // that has a header.
            for (int i = 0; i < ColCnt; i++)
            {
                if (Data[rowHeader, i] != null)
                {
                    if (myHeaderDict.ContainsKey(Data[rowHeader, i].ToString())) throw new Exception("MergeTwoGrids: duplicate header");

                    myHeaderDict.Add(Data[rowHeader, i].ToString(), i);
                    maxGridColIndex = i;
                }
            }

            // Sends each headed inData column to its target column. A known name reuses its
            // column, and a new name takes the next index, or column 0 while the map is still
            // empty. A name repeated inside inData maps to one column, so the later column's
            // values overwrite the earlier one's in each row.
            SortedDictionary<int, int> remapColDict = new SortedDictionary<int, int>();

            for (int i = 0; i < inData.ColCnt; i++)
            {
                if (inData.Data[rowHeader, i] != null)
                {
                    if (!myHeaderDict.ContainsKey(inData.Data[rowHeader, i].ToString()))
                    {
                        if (myHeaderDict.Count() > 0) maxGridColIndex++;

                        myHeaderDict.Add(inData.Data[rowHeader, i].ToString(), maxGridColIndex);
                        remapColDict.Add(i, maxGridColIndex);
                    }
                    else
                    {
                        int targetCol = myHeaderDict[inData.Data[rowHeader, i].ToString()];

                        remapColDict.Add(i, targetCol);
                    }
                }
            }

            // inData's header row is dropped, so only its RowCnt - 1 data rows are added; when
            // this grid is empty, one extra row holds the header. Example: 3 rows here and 4 in
            // inData give 6 rows.
            int newRowCnt = RowCnt + (inData.RowCnt - 1);
            if (RowCnt == 0) newRowCnt++;
            int newColCnt = Math.Max(maxGridColIndex + 1, ColCnt);

            Object[,] newGrid = new Object[newRowCnt, newColCnt];

            // Row 0 is rewritten from the map, so the header row holds the names from both grids.
            foreach (KeyValuePair<string, int> pair in myHeaderDict)
            {
                newGrid[rowHeader, pair.Value] = pair.Key;
            }

            // Existing data rows keep their positions; row 0 is skipped because it was just
            // filled.
            for (int i = 1; i < RowCnt; i++)
            {
                for (int j = 0; j < ColCnt; j++)
                {
                    newGrid[i, j] = Data[i, j];
                }
            }

            // inData row i goes to row RowCnt + i - 1, directly after the existing rows. When this
            // grid had no rows, iMod is 0 and row i goes to row i, under the new header. In the
            // 3-and-4 example, inData rows 1 to 3 land in rows 3 to 5.
            int targetStart = RowCnt;

            int iMod = targetStart != 0 ? 1 : 0;
            for (int i = 1; i < inData.RowCnt; i++)
            {
                int gridRow = targetStart + i - iMod;
                for (int j = 0; j < inData.ColCnt; j++)
                {
                    // Every inData column needs a non-null header, because only headed columns
                    // have an entry in remapColDict and this lookup has no fallback.
                    int remapCol = remapColDict[j];
                    newGrid[gridRow, remapCol] = inData.Data[i, j];
                }
            }

            RowCnt = newRowCnt;
            ColCnt = newColCnt;
            Data = newGrid;
        }

        /// <summary>
        /// Drops the first colsToGo columns and shifts the rest left, so column colsToGo becomes
        /// column 0.
        /// </summary>
        public void RemoveStartingColumns(int colsToGo)
        {
            int newColCnt = ColCnt - colsToGo;

            Object[,] newGrid = new Object[RowCnt, newColCnt];

            for (int i = 0; i < RowCnt; i++)
            {
                int curIndexJ = 0;
                for (int j = colsToGo; j < ColCnt; j++)
                {
                    if (Data[i, j] != null)
                    {
                        newGrid[i, curIndexJ] = Data[i, j];
                    }
                    curIndexJ++;
                }
            }

            ColCnt = newColCnt;
            Data = newGrid;
        }

        /// <summary>
        /// For each column whose row 1 text contains metID followed by delimiter, removes the
        /// prefix's length from the start of that text and writes metID into row 0. Example: metID
        /// "M1" with delimiter ":" turns row 1 "M1:Cost" into "Cost" and puts "M1" above it.
        /// </summary>
        public void MoveMetricIdToTopRow(string metID, string delimiter)
        {
            string prefix = metID + delimiter;
            for (int i = 0; i < ColCnt; i++)
            {
                if (Data[1, i] != null && Data[1, i].ToString().Contains(prefix))
                {
                    Data[1, i] = Data[1, i].ToString().Remove(0, prefix.Length);
                    Data[0, i] = metID;
                }
            }
        }

        /// <summary>
        /// Returns one column index per entry of headers, in the same order, with -1 for names not
        /// found in the given row; an out-of-range row gives all -1. If a name appears in several
        /// columns, the right-most wins. For a name repeated in headers, only its first position is
        /// filled.
        /// </summary>
        public List<int> GetColNumForHeaders(int row, List<string> headers)
        {
            List<int> retValue = new List<int>();
            for(int i = 0; i < headers.Count(); i++) 
            {
                retValue.Add(-1);
            }

            if (row < 0 || row >= RowCnt) return retValue;

            for (int i = 0; i < ColCnt; i++)
            {
                if (Data[row, i] != null)
                {
                    string tempVal = Data[row, i].ToString();
                    if (headers.Contains(tempVal))
                    {
                        int tempIndex = headers.IndexOf(tempVal);
                        retValue[tempIndex] = i;
                    }
                }
            }


            return retValue;
        }

        /// <summary>
        /// Finds input columns by position: a column counts when row 1 has a name and row 0 is not
        /// "Metric". The -1 and right-most rules are the same as in GetColNumForHeaders.
        /// </summary>
        public List<int> GetColNumForInputsOrig(List<string> headers)
        {

            // Row 1:  metric or Input row.
            int typeIndexI = 1;

            // Row:  header row (row 0)
            int nameIndexI = 0;

            List<int> retValue = new List<int>();
            for (int i = 0; i < headers.Count(); i++)
            {
                retValue.Add(-1);
            }

            for (int i = 0; i < ColCnt; i++)
            {
                if (Data[typeIndexI, i] != null)
                {
                    if (Data[nameIndexI, i] == null || Data[nameIndexI, i].ToString() != "Metric")
                    {
                        string tempVal = Data[typeIndexI, i].ToString();

                        if(headers.Contains(tempVal))
                        {
                            int tempIndex = headers.IndexOf(tempVal);
                            retValue[tempIndex] = i;
                        }
                    }

                }
            }


            return retValue;
        }


        /// <summary>
        /// Maps each requested input name in row 1 to its column. Unlike GetColNumForInputsOrig, a
        /// column is an input only when row 0 is empty, or when it is column 0 with "Cost Objects"
        /// in row 0. The first matching column for a name wins.
        /// </summary>
        public SortedDictionary<string,int> GetColNumForInputs(List<string> headers)
        {

            // Row 1:  metric or Input row.
            int typeIndexI = 1;

            // Row:  header row (row 0)
            int nameIndexI = 0;

            // Format is Header Name, column number to pull
            SortedDictionary<string, int> retValue = new SortedDictionary<string, int>();
            
            for (int i = 0; i < ColCnt; i++)
            {
                if (Data[typeIndexI, i] != null)
                {
                    // Check if an input.
                    bool isInput = false;
                    if(Data[nameIndexI, i] == null || string.IsNullOrEmpty(Data[nameIndexI, i].ToString()))
                    {
                        isInput = true;
                    }

                    // The Cost Objects column in the first position counts as an input.
                    if(i == 0 && Data[typeIndexI, i] != null && Data[nameIndexI, i] != null && Data[nameIndexI, i].ToString() == "Cost Objects")
                    {
                        isInput = true;
                    }


                    if (isInput)
                    {
                        string tempVal = Data[typeIndexI, i].ToString();

                        if (headers.Contains(tempVal) && !retValue.ContainsKey(tempVal))
                        {
                            retValue.Add(tempVal, i);
                        }

                        // A name containing ".Unit" also matches with its last five characters cut
                        // off. So with "Mass" requested, a "Mass.Unit" column is added under the
                        // key "Mass.Unit" beside the "Mass" column.
                        string tempInputHeaderWithPossibleUnits = tempVal;
                        if(tempInputHeaderWithPossibleUnits.Contains(".Unit"))
                        {
                            tempInputHeaderWithPossibleUnits = tempVal.Remove(tempInputHeaderWithPossibleUnits.Length-5); 
                        } 

                        if (headers.Contains(tempInputHeaderWithPossibleUnits) && !retValue.ContainsKey(tempVal))
                        {
                            retValue.Add(tempVal, i);
                        }
                    }
                    
                }
            }


            return retValue;
        }

        /// <summary>
        /// Uses the same input test and ".Unit" matching as GetColNumForInputs, but is keyed by
        /// column, so results come back in column order. ContainsValue keeps only the first column
        /// for each name.
        /// </summary>
        public SortedDictionary<int, string> GetColNumForInputsInverted(List<string> headers)
        {

            // Row 1:  metric or Input row.
            int typeIndexI = 1;

            // Row:  header row (row 0)
            int nameIndexI = 0;

            // Format is column number to pull, Header Name
            SortedDictionary<int, string> retValue = new SortedDictionary<int, string>();

            for (int i = 0; i < ColCnt; i++)
            {
                if (Data[typeIndexI, i] != null)
                {
                    // Check if an input.
                    bool isInput = false;
                    if (Data[nameIndexI, i] == null || string.IsNullOrEmpty(Data[nameIndexI, i].ToString()))
                    {
                        isInput = true;
                    }

                    // The Cost Objects column in the first position counts as an input.
                    if (i == 0 && Data[typeIndexI, i] != null && Data[nameIndexI, i] != null && Data[nameIndexI, i].ToString() == "Cost Objects")
                    {
                        isInput = true;
                    }


                    if (isInput)
                    {

                        string tempVal = Data[typeIndexI, i].ToString();

                        if (headers.Contains(tempVal) && !retValue.ContainsValue(tempVal))
                        {
                            retValue.Add(i, tempVal);
                        }

                        string tempInputHeaderWithPossibleUnits = tempVal;
                        if (tempInputHeaderWithPossibleUnits.Contains(".Unit"))
                        {
                            tempInputHeaderWithPossibleUnits = tempVal.Remove(tempInputHeaderWithPossibleUnits.Length - 5);
                        } 

                        if (headers.Contains(tempInputHeaderWithPossibleUnits) && !retValue.ContainsValue(tempVal))
                        {
                            retValue.Add(i, tempVal);
                        }
                        
                    }

                }
            }


            return retValue;
        }

        /// <summary>
        /// Finds metric columns, those with "Metric" in row 0, by position; the -1 and right-most
        /// rules are the same as in GetColNumForHeaders.
        /// </summary>
        public List<int> GetColNumForMetricsOrig(List<string> headers)
        {

            // Row 1:  metric or Input row.
            int typeIndexI = 1;

            // Row:  header row (row 0)
            int nameIndexI = 0;

            List<int> retValue = new List<int>();
            for (int i = 0; i < headers.Count(); i++)
            {
                retValue.Add(-1);
            }

            for (int i = 0; i < ColCnt; i++)
            {
                if (Data[typeIndexI, i] != null)
                {
                    if (Data[nameIndexI, i] != null && Data[nameIndexI, i].ToString() == "Metric")
                    {
                        string tempVal = Data[typeIndexI, i].ToString();

                        if (headers.Contains(tempVal))
                        {
                            int tempIndex = headers.IndexOf(tempVal);
                            retValue[tempIndex] = i;
                        }
                    }

                }
            }


            return retValue;
        }

        /// <summary>
        /// Maps requested metric names in row 1 to columns that have "Metric" in row 0. There is no
        /// duplicate check, so two metric columns with the same requested name make Add throw an
        /// ArgumentException.
        /// </summary>
        public SortedDictionary<string,int> GetColNumForMetrics(List<string> headers)
        {

            // Row 1:  metric or Input row.
            int typeIndexI = 1;

            // Row:  header row (row 0)
            int nameIndexI = 0;

            // format: <Header Name,col number>
            SortedDictionary<string, int> retValue = new SortedDictionary<string, int>();
            
            for (int i = 0; i < ColCnt; i++)
            {
                if (Data[typeIndexI, i] != null)
                {
                    if (Data[nameIndexI, i] != null && Data[nameIndexI, i].ToString() == "Metric")
                    {
                        string tempVal = Data[typeIndexI, i].ToString();
                        
                        if (headers.Contains(tempVal))
                        {
                            retValue.Add(tempVal, i);
                        }                       
                    }
                }
            }


            return retValue;
        }



        /// <summary>
        /// Returns the first column whose row 1 text equals header and whose row 0 is not "Metric",
        /// or -1. This is the looser input test of GetColNumForInputsOrig, not the empty-row-0 test
        /// of GetColNumForInputs.
        /// </summary>
        public int GetColNumForInput(string header)
        {

            // Row 1:  metric or Input row.
            int typeIndexI = 1;

            // Row:  header row (row 0)
            int nameIndexI = 0;

            int retValue = -1;

            for (int i = 0; i < ColCnt; i++)
            {
                if (Data[typeIndexI, i] != null)
                {
                    if (Data[nameIndexI, i] == null || Data[nameIndexI, i].ToString() != "Metric")
                    {
                        string tempVal = Data[typeIndexI, i].ToString();

                        if(header == tempVal)
                        {                            
                            retValue = i;
                            break;                            
                        }
                    }

                }
            }


            return retValue;
        }


        /// <summary>
        /// Returns the first column with "Metric" in row 0 whose row 1 text equals header, or -1.
        /// </summary>
        public int GetColNumForMetric(string header)
        {

            // Row 1:  metric or Input row.
            int typeIndexI = 1;

            // Row:  header row (row 0)
            int nameIndexI = 0;

            int retValue = -1;

            for (int i = 0; i < ColCnt; i++)
            {
                if (Data[typeIndexI, i] != null)
                {
                    if (Data[nameIndexI, i] != null && Data[nameIndexI, i].ToString() == "Metric")
                    {
                        string tempVal = Data[typeIndexI, i].ToString();
                        
                        if(header == tempVal)
                        {                            
                            retValue = i;
                            break;
                        }                        
                    }

                }
            }


            return retValue;
        }

        /// <summary>
        /// Matches colHeader against row 0 rather than row 1 and counts only columns that also have
        /// a row 1 value; returns the first match or -1.
        /// </summary>
        public int GetColNumForCalibration(string colHeader)
        {
            int typeIndexI = 1;
            int nameIndexI = 0;

            int retValue = -1;

            for (int i = 0; i < ColCnt; i++)
            {
                if (Data[typeIndexI, i] != null 
                    && Data[nameIndexI, i] != null 
                    && Data[nameIndexI, i].ToString() == colHeader)
                {                    
                    retValue = i;
                    break;                    
                }
            }

            return retValue;
        }

        /// <summary>
        /// Keeps the listed columns in the given order, so it can also reorder them. The new width
        /// is usedCols.Count, and indices outside the grid are skipped without taking a slot, which
        /// leaves empty columns at the right. Example: usedCols {2, 0, 9} on 3 columns gives old
        /// column 2, old column 0 and one empty column.
        /// </summary>
        public void RemoveUnusedColumns(List<int> usedCols)
        {
            int newRowCnt = RowCnt;                        
            int newColCnt = usedCols.Count();

            Object[,] newGrid = new Object[newRowCnt, newColCnt];
            int newColNum = 0;
            foreach (int i in usedCols)
            {
                if (i >= 0 && i < ColCnt)
                {
                    for (int j = 0; j < RowCnt; j++)
                    {
                        if (Data[j, i] != null)
                        {
                            newGrid[j, newColNum] = Data[j, i];
                        }
                    }

                    newColNum++;

                }

            }

            Data = newGrid;
            RowCnt = newRowCnt;
            ColCnt = newColCnt;
        }
    

        /// <summary>
        /// Copies one column into a RowCnt x 1 array; empty cells stay null.
        /// </summary>
        public Object[,] GetSingleColumnArray(int col)
        {
            Object[,] retValue = new Object[RowCnt, 1];

            for (int i = 0; i < RowCnt; i++)
            {
                if (Data[i, col] != null)
                {
                    retValue[i, 0] = Data[i, col];
                }
            }

            return retValue;
        }

        /// <summary>
        /// Searches one row for a cell whose text equals value and returns the first column, or -1.
        /// GetCell returns null past the last row, so row equal to RowCnt finds nothing.
        /// </summary>
        public int GetColumnNumberForHeader(int row, string value)
        {
            int retValue = -1;
            if (row < 0 || row > RowCnt) return retValue;

            for (int i = 0; i < ColCnt; i++)
            {                
                Object temp = GetCell(row,i);
                if(temp != null && temp.ToString() == value)
                {
                    retValue = i;
                    break;
                }
            }

            return retValue;
        }
    
        /// <summary>
        /// Keeps only the listed rows, in list order; a repeated index copies that row twice.
        /// ColCnt is unchanged.
        /// </summary>
        public void PruneRows(List<int> rowsToKeep)
        {
            // Grab the target rows               
            Object[,] tempGrid = new Object[rowsToKeep.Count(), ColCnt];
            int curRow = 0;            
            foreach (int i in rowsToKeep)
            {
                for (int j = 0; j < ColCnt; j++)
                {
                    tempGrid[curRow, j] = Data[i, j];
                }
                curRow++;
            }


            RowCnt = curRow;
            Data = tempGrid;                     
        }   


        /// <summary>
        /// Removes one column, and columns to its right move left by one. Example: removing column
        /// 1 of 4 maps old columns 2 and 3 to 1 and 2.
        /// </summary>
        public void RemoveColumn(int col)
        {            
            // Reset with smaller size, copy the older values, unless need to remove the column                    
            int newColCnt = ColCnt - 1;
            Object[,] tempGrid = new Object[RowCnt, newColCnt];
            for (int i = 0; i < ColCnt; i++)
            {
                int tempColIndex = i;
                if (i != col)
                {
                    if (i > col)
                    {
                        tempColIndex = i - 1;
                    }
                    for (int j = 0; j < RowCnt; j++)
                    {
                        tempGrid[j, tempColIndex] = Data[j, i];
                    }
                }
            }

            Data = tempGrid;
            ColCnt = newColCnt;
        }

        /// <summary>
        /// Lists, in ascending order and without repeats, the columns that hold at least one cell
        /// whose text fails to parse as a number but parses as a date. Numeric text is ruled out
        /// first so plain numbers are not counted as dates. Both parses use the current culture.
        /// </summary>
        public List<int> GetColumnsWithDates()
        {
            List<int> retList = new List<int>();

            DateTime temp = DateTime.MinValue;

            for (int i = 0; i < ColCnt; i++) // loop through columns
            {
                for (int j = 0; j < RowCnt; j++) // loop through rows
                {
                    if (Data[j, i] != null && !string.IsNullOrEmpty(Data[j,i].ToString()))
                    {

                        double doubleVal = 0;
                        if (!double.TryParse(Data[j,i].ToString(), out doubleVal))
                        {
                            if(DateTime.TryParse(Data[j,i].ToString(), out temp))
                            {
                                if(!retList.Contains(i)) retList.Add(i);
                            }
                        }
                    }

                }
            }


            return retList;
        }
    }
}

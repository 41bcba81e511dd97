/*
 * Holds a two-dimensional grid of cell values whose size is RowCnt by ColCnt. The grid is filled
 * from DataTables, nested string lists or row/column/value tuples, then reshaped, searched and
 * read back as tuples, tables or single rows and columns. Most readers treat row 0 as a category
 * row (sheet id, "Metric", "Unit", "Output" or calibration labels), row 1 as the header row, and
 * rows from 2 down as data, and several tuple getters renumber grid row 2 as tuple row 0. In data
 * rows, column 4 holds a Yes/Y run flag that several methods use to pick rows, column 5 falls back
 * to "Imperial", and columns 6 to 20 take calculator inputs. RowCnt, ColCnt and Data must stay in
 * step: fill and reshape methods replace them together, and readers index Data directly using the
 * counts.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace TruePlanningXLDomain
{
    public class ExcelData
    {
        /// <summary>
        /// Starts as an empty 0×0 grid. Data stays null until SetDataSize or a Fill method
        /// allocates it, so most readers fail on the null array if they are called before then.
        /// </summary>
        public ExcelData()
        {
            RowCnt = 0;
            ColCnt = 0;
            Data = null;
        }

        /// <summary>
        /// Columns of the maintenance concept optimizer's results.
        /// </summary>
        public enum OptimalMcResults
        {
            MaintenanceConceptName,
            TotalLifecycleNonRecurringAndRecurringCost,
            CostEffectivenessScore
        }

        /// <summary>
        /// RowCnt and ColCnt are the bounds that every loop uses. Because they have public setters,
        /// changing them without reallocating Data leaves the loops out of step with the array.
        /// </summary>
        public int RowCnt { get; set; }
        public int ColCnt { get; set; }
        /// <summary>
        /// Cells are indexed [row, col]. A null cell means empty: readers skip nulls or turn them
        /// into empty strings.
        /// </summary>
        public object[,] Data { get; set; }
        public string SheetName { get; set; }
        public string SheetId { get; set; }

        /// <summary>
        /// Returns null or empty input unchanged. Otherwise it trims the text, and if the text then
        /// ends in '}' it cuts everything from the first '{' and trims again, so "Load (kW) {X}"
        /// gives "Load (kW)". Text that does not end in '}' only loses its surrounding whitespace.
        /// </summary>
        public static string RemoveUnitFromMetric(string inS) //Remove {MTLB} from Prime Power Rating (kW) {MTLB}
        {
            if (inS == null || inS == "")
                return inS;

            string tmp = inS.Trim();

            string str = tmp[tmp.Length - 1].ToString();
            if (str == "}")
            {
                // IndexOf finds the first '{', so two braced groups are both removed: "Mass {a}
                // {b}" becomes "Mass".
                int idx = tmp.IndexOf("{");
                tmp = tmp.Substring(0, idx);
                tmp = tmp.Trim();
            }

            return tmp;
        }

        /// <summary>
        /// An overload that takes ExcelData, so it does not replace object.Equals or GetHashCode.
        /// Grids of different sizes are unequal before any cell is looked at.
        /// </summary>
        public bool Equals(ExcelData other)
        {
            if ((RowCnt != other.RowCnt) || (ColCnt != other.ColCnt))
                return false;

            for (int ii = 0; ii < RowCnt; ++ii)
            {
                for (int jj = 0; jj < ColCnt; ++jj)
                {
                    // A cell is compared only when it is non-null on both sides, so a null cell
                    // matches any value in the other grid.
                    if (Data[ii, jj] != null && other.Data[ii, jj] != null)
                    {
                        // object.Equals dispatches to the runtime type, so a boxed 1.0 and the
                        // string "1" count as different.
                        if (Data[ii, jj].Equals(other.Data[ii, jj]) == false)
                            return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Allocates a new all-null array of the given size and drops the old contents without
        /// copying any of them.
        /// </summary>
        public void SetDataSize(int inRow, int inCol)
        {
            RowCnt = inRow;
            ColCnt = inCol;
            Data = new object[RowCnt, ColCnt];
        }

        /// <summary>
        /// Valid indexes are 0..RowCnt-1 and 0..ColCnt-1. Anything else throws a plain Exception
        /// that names the bound and the bad value. The tuple fills write through here, so a tuple
        /// outside the computed size shows up as this message.
        /// </summary>
        public void SetCell(int row, int col, object value)
        {
            if (((row < 0) || (row > (RowCnt - 1))))
            {
                throw new Exception(string.Format("Attempting to set a cell value with an invalid row value: RowCnt: {0}, inbound value: {1}",
                                                  RowCnt,
                                                  row));
            }

            if (((col < 0) || (col > (ColCnt - 1))))
            {
                throw new Exception(string.Format("Attempting to set a cell value with an invalid column value: ColCnt: {0}, inbound value: {1}",
                                                  ColCnt,
                                                  col));
            }

            Data[row, col] = value;
        }

        /// <summary>
        /// Out-of-range coordinates return null rather than throwing, so a caller cannot tell an
        /// empty cell from a missing one.
        /// </summary>
        public object GetCell(int row, int col)
        {
            object retVal = null;
            if ((row < RowCnt) && (col < ColCnt) && (row >= 0) && (col >= 0))
            {
                if (Data[row, col] != null)
                    retVal = Data[row, col];
            }

            return retVal;
        }

        /// <summary>
        /// Clears to 0×0 with null Data first, so a null table leaves the object empty. Otherwise
        /// it adds one title row above the table: row 0 holds titleCellVal in column 0 and nulls
        /// elsewhere, and table row i lands in grid row i+1. A table with 3 rows and 4 columns
        /// gives a 4×4 grid.
        /// </summary>
        public void FillFromDataTable(DataTable dt, string titleCellVal)
        {
            RowCnt = 0;
            ColCnt = 0;

            Data = null;
            if (dt == null)
                return;

            ColCnt = dt.Columns.Count;
            RowCnt = dt.Rows.Count + 1;
            int actualDataRows = RowCnt - 1;

            Data = new object[RowCnt, ColCnt];

            // The title is the only cell written in row 0; the DataTable's column names are not
            // copied.
            Data[0, 0] = titleCellVal;

            for (int ii = 0; ii < actualDataRows; ++ii)
            {
                int row = ii + 1;
                for (int jj = 0; jj < ColCnt; ++jj)
                    Data[row, jj] = dt.Rows[ii][jj];
            }
        }

        /// <summary>
        /// Uses the same layout as FillFromDataTable. The width comes from the first inner list
        /// only: every other inner list must hold at least that many items or indexing throws, and
        /// extra items are dropped. An empty outer list, or an empty first list, leaves a 0×0 grid
        /// with null Data.
        /// </summary>
        public void FillFromListList(List<List<string>> inData,
                                     string titleCellVal)
        {
            RowCnt = 0;
            ColCnt = 0;

            Data = null;
            if (inData.Count() < 1)
                return;

            if (inData.First().Count() < 1)
                return;

            RowCnt = inData.Count() + 1;
            ColCnt = inData.First().Count();
            int actualDataRows = RowCnt - 1;

            Data = new object[RowCnt, ColCnt];

            Data[0, 0] = titleCellVal;

            for (int ii = 0; ii < actualDataRows; ++ii)
            {
                int row = ii + 1;
                for (int jj = 0; jj < ColCnt; ++jj)
                    Data[row, jj] = inData[ii][jj];
            }
        }

        /// <summary>
        /// Builds a fixed three-column layout: sheetId in the top-left cell, headers in row 1 at
        /// columns 1 and 2, and one pair per tuple from row 2 down, with the name in column 1 and
        /// the number in column 2. Column 0 stays null below the top cell. Two tuples give a 4×3
        /// grid. Unlike the list fills, it does not clear to 0×0 first.
        /// </summary>
        public void FillForMCOptimizer(List<Tuple<string, double>> inData, string sheetId)
        {
            RowCnt = inData.Count() + 2;
            ColCnt = 3;

            Data = new object[RowCnt, ColCnt];

            SetCell(0, 0, sheetId);
            SetCell(1, 1, "Maintenance Concept");

            // The second header depends on the sheet id: any id containing "Total Cost - Chart"
            // labels the numbers as total cost, and every other id labels them as optimization
            // scores.
            if (sheetId.Contains("Total Cost - Chart"))
                SetCell(1, 2, "Total HL Cost");
            else
                SetCell(1, 2, "Optimization Scores");

            for (int ii = 0; ii < inData.Count(); ++ii)
            {
                SetCell(ii + 2, 1, inData[ii].Item1);
                SetCell(ii + 2, 2, inData[ii].Item2);
            }
        }
        /// <summary>
        /// Follows the same sizing rules as FillFromListList but has no title row. Inner list i
        /// becomes grid row i, so RowCnt equals the number of lists.
        /// </summary>
        public void FillFromListListNoHeader(List<List<string>> inData)
        {
            RowCnt = 0;
            ColCnt = 0;

            Data = null;
            if (inData.Count() < 1)
                return;

            if (inData.First().Count() < 1)
                return;

            RowCnt = inData.Count();
            ColCnt = inData.First().Count();

            Data = new object[RowCnt, ColCnt];

            for (int ii = 0; ii < RowCnt; ++ii)
            {
                var row = ii;
                for (int jj = 0; jj < ColCnt; ++jj)
                    Data[row, jj] = inData[ii][jj];
            }
        }


        /// <summary>
        /// Sizes the grid from the largest tuple Row and Column, then moves every tuple down one
        /// row so that row 0 can hold sheetId in column 0. For example, tuples (0,0) and (3,2) give
        /// RowCnt 3+2=5 and ColCnt 2+1=3, and (3,2) lands in Data[4,2]. An empty list gives a 2×1
        /// grid holding only the sheet id.
        /// </summary>
        public void FillFromTupleList(List<TPTuple> tupList, string sheetId)
        {
            if (tupList.Count > 0)
            {
                this.RowCnt = tupList.Max(z => z.Row);
                this.ColCnt = tupList.Max(z => z.Column);
            }
            else
            {
                this.RowCnt = 0;
                this.ColCnt = 0;
            }

            this.RowCnt = this.RowCnt + 2;
            this.ColCnt = this.ColCnt + 1;

            this.Data = new object[this.RowCnt, this.ColCnt];

            this.SetCell(0, 0, sheetId);
            foreach (var tup in tupList)
            {
                this.SetCell(tup.Row + 1, tup.Column, tup.Value);
            }
        }

        /// <summary>
        /// Works like the two-argument overload but also writes sheetIdB1 into row 0, column 1, so
        /// the width is forced to at least two columns. An empty list gives 2×2, and tuples whose
        /// largest Column is 0 still get ColCnt 2.
        /// </summary>
        public void FillFromTupleList(List<TPTuple> tupList, string sheetId, string sheetIdB1)
        {
            if (tupList.Count > 0)
            {
                this.RowCnt = tupList.Max(z => z.Row);
                this.ColCnt = Math.Max(tupList.Max(z => z.Column), 1);
            }
            else
            {
                this.RowCnt = 0;
                this.ColCnt = 1;
            }

            this.RowCnt = this.RowCnt + 2;
            this.ColCnt = this.ColCnt + 1;

            this.Data = new object[this.RowCnt, this.ColCnt];

            this.SetCell(0, 0, sheetId);
            this.SetCell(0, 1, sheetIdB1);
            foreach (var tup in tupList)
            {
                this.SetCell(tup.Row + 1, tup.Column, tup.Value);
            }
        }

        /// <summary>
        /// Uses a three-band layout: sheetId in row 0, header tuples moved down one row
        /// (head.Row+1), and data tuples moved down two rows (tup.Row+2). With header Row 0 and
        /// data Rows 0..4, headers fill row 1, data fills rows 2..6, and RowCnt is 4+3=7. tupList
        /// must be non-empty, because Max over an empty sequence throws InvalidOperationException.
        /// </summary>
        public void FillFromTupleList(List<TPTuple> tupList,
                                      List<TPTuple> headList,
                                      string sheetId)
        {
            int startRow = 3;

            this.RowCnt = tupList.Max(z => z.Row);
            this.RowCnt = this.RowCnt + startRow;

            this.ColCnt = tupList.Max(z => z.Column);
            this.ColCnt = this.ColCnt + 1;

            int headCol = 0;
            // An empty headList is allowed: headCol becomes 1, which never widens the grid beyond
            // the data's own width.
            if (headList.Count != 0)
                headCol = headList.Max(z => z.Column);

            headCol = headCol + 1;

            if (headCol > this.ColCnt)
                this.ColCnt = headCol;

            this.Data = new object[this.RowCnt, this.ColCnt];

            this.SetCell(0, 0, sheetId);
            foreach (var head in headList)
            {
                // startRow-2 is 1 and startRow-1 is 2, the two offsets that place headers just
                // above the data band.
                this.SetCell(head.Row + (startRow - 2), head.Column, head.Value);
            }

            foreach (var tup in tupList)
            {
                this.SetCell(tup.Row + (startRow - 1), tup.Column, tup.Value);
            }
        }

        /// <summary>
        /// Writes header tuples into row 0, ignoring their own Row, and data tuples one row down,
        /// so no cell holds a sheet id. RowCnt is the largest data Row plus 2, and ColCnt is the
        /// wider of the two lists plus one. Both lists must be non-empty because of Max, and every
        /// header Value must be non-null for ToString.
        /// </summary>
        public void FillFindingSheetDataFromTupleList(List<TPTuple> tupList,
                                             List<TPTuple> headList,
                                             string sheetId)
        {
            int SheetIDNumRows = 2;

            int tupCol = tupList.Max(z => z.Column) + 1;
            int headCol = headList.Max(z => z.Column) + 1;
            RowCnt = tupList.Max(z => z.Row) + SheetIDNumRows;
            ColCnt = Math.Max(tupCol, headCol);

            Data = new object[RowCnt, ColCnt];

            int cordIndentColNum = -1;
            int cordDefinitionNameColNum = -1;
            int findingSetColNum = -1;
            int startDateColNum = -1;

            // Each header is written as-is first, and the loop remembers the column of four known
            // headers so they can be renamed afterwards. If a known header appears twice, only its
            // last column is remembered and renamed.
            foreach (var head in headList)
            {
                string headVal = head.Value.ToString();
                SetCell(0, head.Column, headVal);

                if (headVal == "Indent")
                    cordIndentColNum = head.Column;
                else if (headVal == "Cost Object Name")
                    cordDefinitionNameColNum = head.Column;
                else if (headVal == "WorksheetSetName")
                    findingSetColNum = head.Column;
                else if (headVal == "Start Date")
                    startDateColNum = head.Column;

            }

            // Renames run after all headers are placed, so "Indent" becomes "Level", "Cost Object
            // Name" becomes "Definition Name", and so on. A known header that is absent keeps its
            // -1 marker, and nothing is written for it.
            if (cordIndentColNum >= 0)
                SetCell(0, cordIndentColNum, "Level");

            if (cordDefinitionNameColNum >= 0)
                SetCell(0, cordDefinitionNameColNum, "Definition Name");

            if (findingSetColNum >= 0)
                SetCell(0, findingSetColNum, "Worksheet Set");

            if (startDateColNum >= 0)
                SetCell(0, startDateColNum, "Start Date (Date;;Input)");

            foreach (var tup in tupList)
            {
                SetCell(tup.Row + 1, tup.Column, tup.Value);
            }
        }

        /// <summary>
        /// Writes headers at their own Row without shifting them, and moves data tuples down one
        /// row. RowCnt is the largest data Row plus 2: with header Row 0 and data Rows 0..3,
        /// headers fill row 0 and data fills rows 1..4 of a 5-row grid. A header tuple with Row
        /// above 0 shares rows with the data, which is written afterwards. Both lists must be
        /// non-empty.
        /// </summary>
        public void FillFromTupleListForFindings(List<TPTuple> tupList,
                                             List<TPTuple> headList,
                                             string sheetId)
        {
            int startRow = 2;

            RowCnt = tupList.Max(z => z.Row);
            RowCnt = RowCnt + startRow;

            ColCnt = tupList.Max(z => z.Column);
            ColCnt = ColCnt + 1;

            int headCol = headList.Max(z => z.Column);
            headCol = headCol + 1;

            if (headCol > ColCnt)
                ColCnt = headCol;

            Data = new object[RowCnt, ColCnt];


            foreach (var head in headList)
            {
                SetCell(head.Row, head.Column, head.Value);
            }

            foreach (var tup in tupList)
            {
                SetCell(tup.Row + 1, tup.Column, tup.Value);
            }
        }
        /// <summary>
        /// Makes a two-row grid with headers in row 1 at their Column and row 0 left empty, which
        /// matches the header rows the other fills produce. Each header's own Row is ignored, and
        /// the list must be non-empty for Max.
        /// </summary>
        public void FillFromTupleListOfHeaders(List<TPTuple> headList)
        {
            RowCnt = 2;

            ColCnt = headList.Max(z => z.Column);
            ColCnt = ColCnt + 1;

            Data = new object[RowCnt, ColCnt];

            foreach (var head in headList)
            {
                SetCell(1, head.Column, head.Value);
            }
        }


        /// <summary>
        /// Copies every row, including rows 0 and 1, into a new table whose columns are named
        /// Column1, Column2 and so on. No header row is lifted into the column names.
        /// </summary>
        public DataTable GetDataAsDataTable()
        {
            var retVal = new DataTable();

            for (int ii = 0; ii < ColCnt; ++ii)
                retVal.Columns.Add("Column" + (ii + 1));

            for (int ii = 0; ii < RowCnt; ++ii)
            {
                var dr = retVal.NewRow();
                for (int jj = 0; jj < ColCnt; ++jj)
                    dr[jj] = Data[ii, jj];

                retVal.Rows.Add(dr);
            }

            return retVal;
        }

        /// <summary>
        /// Emits one tuple per non-null cell from row 2 down, keeping the grid column. Empty rows
        /// still advance the counter, so Row always equals the grid row minus 2: a value at
        /// Data[5,1] becomes (3,1). No column filter is applied, unlike the GetExcel readers.
        /// </summary>
        public List<TPTuple> GetDataAsTuples()
        {
            var retVal = new List<TPTuple>();

            int row = 0;
            for (int ii = 2; ii < RowCnt; ++ii)
            {
                for (int jj = 0; jj < ColCnt; ++jj)
                {
                    if (Data[ii, jj] != null)
                    {
                        var tup = new TPTuple()
                        {
                            Row = row,
                            Column = jj,
                            Value = Data[ii, jj]
                        };

                        retVal.Add(tup);
                    }
                }

                ++row;
            }

            return retVal;
        }

        /// <summary>
        /// Works like GetDataAsTuples but drops every column whose row-1 cell is exactly "Metric".
        /// The column counter advances for every column, dropped or not, so tuple Column stays
        /// equal to the grid column and the output can have gaps.
        /// </summary>
        public List<TPTuple> GetExcelDataAsTuples()
        {
            var retVal = new List<TPTuple>();

            int row = 0;
            for (int ii = 2; ii < RowCnt; ++ii)
            {
                int col = 0;
                for (int jj = 0; jj < ColCnt; ++jj)
                {
                    if (Data[ii, jj] != null)
                    {
                        if ((Data[1, jj] == null) || (Data[1, jj].ToString() != "Metric"))
                        {
                            var tup = new TPTuple()
                            {
                                Row = row,
                                Column = col,
                                Value = Data[ii, jj]
                            };

                            retVal.Add(tup);
                        }
                    }
                    ++col;
                }

                ++row;
            }

            return retVal;
        }

        /// <summary>
        /// Starts at row 1, so the header row becomes tuple Row 0 and grid row 2 becomes Row 1. The
        /// "Metric" test reads row 1 itself, so a column headed "Metric" is dropped together with
        /// its header cell.
        /// </summary>
        public List<TPTuple> GetExcelDataAndHeadersAsTuples()
        {
            var retVal = new List<TPTuple>();

            int row = 0;
            for (int ii = 1; ii < RowCnt; ++ii)
            {
                int col = 0;
                for (int jj = 0; jj < ColCnt; ++jj)
                {
                    if (Data[ii, jj] != null)
                    {
                        if ((Data[1, jj] == null) || (Data[1, jj].ToString() != "Metric"))
                        {
                            var tup = new TPTuple()
                            {
                                Row = row,
                                Column = col,
                                Value = Data[ii, jj]
                            };

                            retVal.Add(tup);
                        }
                    }
                    ++col;
                }

                ++row;
            }

            return retVal;
        }

        /// <summary>
        /// Reads one row at any index, puts every tuple at Row 0, and keeps the grid column number.
        /// Columns headed "Metric" in row 1 are skipped. row must lie within 0..RowCnt-1, or the
        /// array access throws.
        /// </summary>
        public List<TPTuple> GetExcelDataRowAsTuples(int row)
        {
            var retVal = new List<TPTuple>();

            for (int jj = 0; jj < ColCnt; ++jj)
            {
                if (Data[row, jj] != null)
                {
                    if ((Data[1, jj] == null) || (Data[1, jj].ToString() != "Metric"))
                    {
                        var tup = new TPTuple()
                        {
                            Row = 0,
                            Column = jj,
                            Value = Data[row, jj]
                        };

                        retVal.Add(tup);
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Pairs two grid rows into a two-row tuple set. The header row's cells come back at Row 0
        /// through GetExcelDataRowAsTuples and the data row's at Row 1, both keeping grid column
        /// numbers and the same "Metric" filter.
        /// </summary>
        public List<TPTuple> GetExcelDataRowWithHeadersAsTuples(int headerRow, int row)
        {
            var retVal = GetExcelDataRowAsTuples(headerRow);

            for (int jj = 0; jj < ColCnt; ++jj)
            {
                if (Data[row, jj] != null)
                {
                    if ((Data[1, jj] == null) || (Data[1, jj].ToString() != "Metric"))
                    {
                        var tup = new TPTuple()
                        {
                            Row = 1,
                            Column = jj,
                            Value = Data[row, jj]
                        };

                        retVal.Add(tup);
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Keeps only the columns listed in cols and numbers them densely in ascending grid order,
        /// whatever order cols lists them in: cols {7, 1, 4} gives Columns 0, 1 and 2 for grid
        /// columns 1, 4 and 7. A listed column that is all null or headed "Metric" still takes a
        /// slot, because the counter advances after those checks. Row is the grid row minus 2.
        /// </summary>
        public List<TPTuple> GetExcelDataAsTuplesPacked(List<int> cols)
        {
            var retVal = new List<TPTuple>();

            int row = 0;
            for (int ii = 2; ii < RowCnt; ++ii)
            {
                int col = 0;
                for (int jj = 0; jj < ColCnt; ++jj)
                {
                    if (cols.Contains(jj))
                    {
                        if (Data[ii, jj] != null)
                        {
                            if ((Data[1, jj] == null) || (Data[1, jj].ToString() != "Metric"))
                            {
                                var tup = new TPTuple()
                                {
                                    Row = row,
                                    Column = col,
                                    Value = Data[ii, jj]
                                };

                                retVal.Add(tup);
                            }
                        }
                        ++col;
                    }
                }

                ++row;
            }

            return retVal;
        }

        /// <summary>
        /// Handles each data row whose column 4 reads Yes or Y (in any case) and whose columns 7 to
        /// 20 are all null. It wraps column 6 as a one-element bracketed list, so Pump becomes
        /// ["Pump"] and null becomes [""], and it fills those fourteen columns with ["0"]. A run
        /// row with any input present is left alone. The grid needs at least 21 columns whenever
        /// such a row exists.
        /// </summary>
        public void ChangeEmptyDetailCalculatorToDefault()
        {
            for (int ii = 2; ii < RowCnt; ++ii)
            {
                if (Data[ii, 4] != null)
                {
                    if ((string.Equals(Data[ii, 4].ToString(), "Yes", StringComparison.OrdinalIgnoreCase)) ||
                        (string.Equals(Data[ii, 4].ToString(), "Y", StringComparison.OrdinalIgnoreCase)))
                    {
                        bool makeAllDefault = true;
                        for (int jj = 7; jj < 21; ++jj)     // Checking from the first empty value to the end.
                        {
                            if (Data[ii, jj] != null)
                            {
                                makeAllDefault = false;
                                break;
                            }
                        }

                        if (makeAllDefault)
                        {
                            // Set the text and source.
                            Data[ii, 6] = Data[ii, 6] != null ? "[\"" + Data[ii, 6]?.ToString() + "\"]" : "[\"\"]";

                            // Set the inputs
                            for (int jj = 7; jj < 21; ++jj)
                            {
                                Data[ii, jj] = "[\"0\"]";
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Packs the listed columns for run rows only, meaning rows whose column 4 is Yes or Y in
        /// any case. Column 4 itself is never emitted and never takes a slot, so cols {0, 4, 5, 6}
        /// maps grid columns 0, 5 and 6 to Columns 0, 1 and 2.
        /// </summary>
        public List<TPTuple> GetExcelDataAsTuplesPackedRunCalculators(List<int> cols)
        {
            var retVal = new List<TPTuple>();

            int row = 0;
            for (int ii = 2; ii < RowCnt; ++ii)
            {
                int col = 0;

                // Rows that are skipped still advance row, so Row keeps matching the grid row
                // minus 2 and gaps appear where rows do not run.
                if (Data[ii, 4] == null)
                {
                    ++row;
                    continue;
                }
                
                if ((!string.Equals(Data[ii, 4].ToString(), "Yes", StringComparison.OrdinalIgnoreCase)) &&
                    (!string.Equals(Data[ii, 4].ToString(), "Y", StringComparison.OrdinalIgnoreCase)))
                {
                    ++row;
                    continue;
                }

                for (int jj = 0; jj < ColCnt; ++jj)
                {
                    if (cols.Contains(jj))
                    {
                        if(jj != 4)                 // Run Calculator
                        {
                            // When column 5 is listed and empty, the slot gets "Imperial". The
                            // null check below then adds nothing, so exactly one tuple covers that
                            // slot.
                            if (jj == 5 && Data[ii,jj] == null) // Missing select system
                            {
                                var tup = new TPTuple()
                                {
                                    Row = row,
                                    Column = col,
                                    Value = "Imperial"
                                };
                                retVal.Add(tup);
                            }

                            if (Data[ii, jj] != null)
                            {
                                if ((Data[1, jj] == null) || (Data[1, jj].ToString() != "Metric"))
                                {
                                    var tup = new TPTuple()
                                    {
                                        Row = row,
                                        Column = col,
                                        Value = Data[ii, jj]
                                    };

                                    retVal.Add(tup);
                                }
                            }
                            ++col;
                        }
                    }
                }

                ++row;
            }

            return retVal;
        }

        /// <summary>
        /// Applies the same run-row filter, but a cell is emitted only when its (grid row, grid
        /// column) pair is in dirtyDictionary. Tuple&lt;int,int&gt; compares by value, so a new
        /// instance matches a stored one. Every column except 4 advances the slot whether dirty or
        /// not, so Column equals the grid column below 4 and the grid column minus 1 above it: a
        /// dirty cell at (5, 6) becomes Row 3, Column 5.
        /// </summary>
        public List<TPTuple> GetExcelDataAsTuplesPackedRunCalculators(List<Tuple<int, int>> dirtyDictionary)
        {
            var retVal = new List<TPTuple>();

            int row = 0;
            for (int ii = 2; ii < RowCnt; ++ii)
            {
                int col = 0;

                if (Data[ii, 4] == null)
                {
                    ++row;
                    continue;
                }

                if ((!string.Equals(Data[ii, 4].ToString(), "Yes", StringComparison.OrdinalIgnoreCase)) &&
                    (!string.Equals(Data[ii, 4].ToString(), "Y", StringComparison.OrdinalIgnoreCase)))
                {
                    ++row;
                    continue;
                }

                for (int jj = 0; jj < ColCnt; ++jj)
                {
                    if (dirtyDictionary.Contains(new Tuple<int, int>(ii, jj)))
                    {
                        if (jj != 4)                 // Run Calculator
                        {
                            if (jj == 5 && Data[ii, jj] == null)    // Missing select system
                            {
                                var tup = new TPTuple()
                                {
                                    Row = row,
                                    Column = col,
                                    Value = "Imperial"
                                };
                                retVal.Add(tup);
                            }

                            if (Data[ii, jj] != null)
                            {
                                if ((Data[1, jj] == null) || (Data[1, jj].ToString() != "Metric"))
                                {
                                    var tup = new TPTuple()
                                    {
                                        Row = row,
                                        Column = col,
                                        Value = Data[ii, jj]
                                    };

                                    retVal.Add(tup);
                                }
                            }
                            ++col;
                        }
                    }
                    else
                    {
                        // Columns that are not dirty still take a slot, so a cell's Column does
                        // not depend on which other cells are dirty.
                        if (jj != 4)
                        {
                            ++col;
                        }
                    }
                }

                ++row;
            }

            return retVal;
        }

        /// <summary>
        /// Handles each data row of myED whose column 4 holds something other than Yes or Y. It
        /// copies myED's columns from 5 onward into the same row of this grid, placing each value
        /// in the column whose row-1 header text matches myED's. Rows with an empty flag are not
        /// copied. Every myED header from column 5 on must be non-null and present in this grid's
        /// row 1, and this grid needs at least as many rows, or indexing fails.
        /// </summary>
        public void ReplaceRowsWithNoInRunColumn(ExcelData myED)
        {
            // Replacing the rows only when the row is not true. 
            for (int ii = 2; ii < myED.RowCnt; ii++)
            {
                if (myED.Data[ii, 4] != null && 
                    (!string.Equals(myED.Data[ii, 4].ToString(), "Yes", StringComparison.OrdinalIgnoreCase)) &&
                    (!string.Equals(myED.Data[ii, 4].ToString(), "Y", StringComparison.OrdinalIgnoreCase)) )
                {
                    // We are replacing the data in the program files to the row data from Excel. Since the header maybe at different columns we need to 
                    //  map it to the current block, then we can replace the columns in the program files. 
                    for (int jj = 5; jj < myED.ColCnt; ++jj)
                    {
                        // IndexOf returns the first match, so if this grid repeats a header,
                        // values always go to its leftmost column.
                        Data[ii, GetExcelRow(1).IndexOf(myED.Data[1, jj].ToString())] = myED.Data[ii, jj];
                    }
                }
            }
        }

        /// <summary>
        /// Returns grid row indexes starting at 2, not the renumbered tuple rows; subtract 2 to
        /// compare them with the packed getters' Row values.
        /// </summary>
        public List<int> GetListOfRowsWithYesInRunColumn()
        {
            List<int> retList = new List<int>();

            // Get list of rows where the run is true. 
            for (int ii = 2; ii < RowCnt; ii++)
            {
                if (Data[ii, 4] != null)
                {
                    if ((string.Equals(Data[ii, 4].ToString(), "Yes", StringComparison.OrdinalIgnoreCase)) ||
                        (string.Equals(Data[ii, 4].ToString(), "Y", StringComparison.OrdinalIgnoreCase)))
                    {
                        retList.Add(ii);
                    }
                }
            }

            return retList;
        }

        /// <summary>
        /// Numbers columns in the order cols lists them rather than in grid order, so cols {7, 1}
        /// puts grid column 7 at Column 0 and grid column 1 at Column 1. Negative entries and
        /// entries above ColCnt are skipped and take no slot. Row is the grid row minus 2, and a
        /// column headed "Metric" in row 1 emits nothing but keeps its slot.
        /// </summary>
        public List<TPTuple> GetExcelDataAsTuplesPackedInColOrder(List<int> cols)
        {
            var retVal = new List<TPTuple>();

            int colInd = 0;
            foreach (int col in cols)
            {
                if (col < 0 || col > this.ColCnt)
                    continue;

                int row = 0;
                for (int ii = 2; ii < RowCnt; ++ii)
                {
                    if (Data[ii, col] != null)
                    {
                        if ((Data[1, col] == null) || (Data[1, col].ToString() != "Metric"))
                        {
                            var tup = new TPTuple()
                            {
                                Row = row,
                                Column = colInd,
                                Value = Data[ii, col]
                            };

                            retVal.Add(tup);
                        }
                    }

                    ++row;
                }
                ++colInd;
            }
            return retVal;
        }

        /// <summary>
        /// Handles each listed in-range column that has an entry in headers. It emits the header
        /// text at Row 0 and the column's non-null cells below it, with grid row 2 at Row 1. Listed
        /// columns missing from headers are dropped and take no slot, so Column counts only emitted
        /// columns, in cols order. No "Metric" filter applies here.
        /// </summary>
        public List<TPTuple> GetExcelDataForColsAsTuplesPacked(List<int> cols, SortedDictionary<int, string> headers)
        {
            var retVal = new List<TPTuple>();

            int colInd = 0;
            foreach (int col in cols)
            {
                if (col < 0 || col >= this.ColCnt)
                    continue;

                if (headers.ContainsKey(col))
                {
                    var tupHead = new TPTuple()
                    {
                        Row = 0,
                        Column = colInd,
                        Value = headers[col]
                    };
                    retVal.Add(tupHead);

                    int row = 1;
                    for (int ii = 2; ii < RowCnt; ++ii)
                    {
                        if (Data[ii, col] != null)
                        {
                            var tupRow = new TPTuple()
                            {
                                Row = row,
                                Column = colInd,
                                Value = Data[ii, col]
                            };

                            retVal.Add(tupRow);
                        }
                        ++row;
                    }
                    ++colInd;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Returns at most one tuple, in Column 0 with Row set to inRow minus 2, so a cell in grid
        /// row 4 reports Row 2. A null cell or a column headed "Metric" gives an empty list, as do
        /// negative coordinates.
        /// </summary>
        public List<TPTuple> GetExcelDataAsSingleTuplePreserveRow(int inRow, int col)
        {
            var retVal = new List<TPTuple>();

            if (inRow < 0 || inRow > RowCnt || col < 0 || col > ColCnt)
                return retVal;

            var row = inRow - 2; //always skipping the first 2 rows since that's just display stuff

            if (Data[inRow, col] != null)
            {
                if ((Data[1, col] == null) || (Data[1, col].ToString() != "Metric"))
                {
                    var tup = new TPTuple()
                    {
                        Row = row,
                        Column = 0,
                        Value = Data[inRow, col]
                    };

                    retVal.Add(tup);
                }
            }

            return retVal;
        }

        /// <summary>
        /// Reads a single cell the same way but always places it at (0, 0), so the tuple carries no
        /// position.
        /// </summary>
        public List<TPTuple> GetExcelDataAsSingleTuple(int row, int col)
        {
            var retVal = new List<TPTuple>();

            if (row < 0 || row > RowCnt || col < 0 || col > ColCnt)
                return retVal;

            if (Data[row, col] != null)
            {
                if ((Data[1, col] == null) || (Data[1, col].ToString() != "Metric"))
                {
                    var tup = new TPTuple()
                    {
                        Row = 0,
                        Column = 0,
                        Value = Data[row, col]
                    };

                    retVal.Add(tup);
                }
            }

            return retVal;
        }

        /// <summary>
        /// Returns ColCnt strings for the row, with an empty string for each null cell, so list
        /// positions line up with grid columns. An out-of-range row gives an empty list.
        /// ReplaceRowsWithNoInRunColumn relies on this alignment to turn header text into a column
        /// index.
        /// </summary>
        public List<string> GetExcelRow(int row)
        {
            var retVal = new List<string>();

            if (row < RowCnt && row >= 0)
            {
                for (int col = 0; col < ColCnt; ++col)
                {
                    if (Data[row, col] != null)
                    {
                        string thisCell = Data[row, col].ToString();
                        retVal.Add(thisCell);
                    }
                    else
                    {
                        retVal.Add(string.Empty);
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Places inData to the right of this grid: the new width is the sum of both widths, and
        /// inData column j lands at ColCnt + j. A 5×3 grid appended with a 5×2 grid becomes 5×5,
        /// with the second grid in columns 3 and 4. Row counts must match exactly, or a plain
        /// Exception is thrown before anything changes.
        /// </summary>
        public void AppendEData(ExcelData inData)
        {
            if (this.RowCnt != inData.RowCnt)
                throw new Exception("ExcelData.AppendData requires both data sets to have the same number of rows.");

            int sheetRowCnt = this.RowCnt;
            int sheetColCnt = this.ColCnt + inData.ColCnt;

            object[,] obj = new object[sheetRowCnt, sheetColCnt];

            for (int ii = 0; ii < this.RowCnt; ++ii)
            {
                for (int jj = 0; jj < this.ColCnt; ++jj)
                {
                    if (this.Data[ii, jj] != null)
                        obj[ii, jj] = this.Data[ii, jj];
                }
            }

            for (int ii = 0; ii < inData.RowCnt; ++ii)
            {
                for (int jj = 0; jj < inData.ColCnt; ++jj)
                {
                    if (inData.Data[ii, jj] != null)
                    {
                        var iii = ii;
                        var jjj = jj + this.ColCnt;

                        obj[iii, jjj] = inData.Data[ii, jj];
                    }
                }
            }

            // The counts are updated only after both copies, because the second loop offsets by
            // the old ColCnt.
            this.RowCnt = sheetRowCnt;
            this.ColCnt = sheetColCnt;

            this.Data = obj;
        }

        /// <summary>
        /// Inserts an empty column at columnLocation and moves that column and everything to its
        /// right one place right. For example, columnLocation 2 on a 4-column grid moves old
        /// columns 2 and 3 to 3 and 4 and leaves column 2 null. A columnLocation equal to ColCnt
        /// adds an empty column at the end.
        /// </summary>
        public void AddColumn(int columnLocation)
        {
            object[,] obj = new object[this.RowCnt, this.ColCnt + 1];

            for (int ii = 0; ii < this.RowCnt; ++ii)
            {
                for (int jj = 0; jj <= (columnLocation - 1); ++jj)
                {
                    if (this.Data[ii, jj] != null)
                        obj[ii, jj] = this.Data[ii, jj];
                }
            }

            for (int ii = 0; ii < this.RowCnt; ++ii)
            {
                for (int jj = columnLocation; jj < this.ColCnt; ++jj)
                {
                    if (this.Data[ii, jj] != null)
                        obj[ii, jj + 1] = this.Data[ii, jj];
                }
            }

            ColCnt = ColCnt + 1;

            this.Data = obj;
        }

        /// <summary>
        /// Moves column colsToGo to column 0 and so on, and colsToGo 0 copies the grid unchanged.
        /// colsToGo must not exceed ColCnt, or the new width would be negative.
        /// </summary>
        public void RemoveStartingColumns(int colsToGo) // if you pass in a 1, we are removing the first column.
        {
            int newColCnt = ColCnt - colsToGo;

            object[,] obj = new object[RowCnt, newColCnt];

            for (int ii = 0; ii < RowCnt; ++ii)
            {
                var col = 0;
                for (int jj = colsToGo; jj < ColCnt; ++jj)
                {
                    if (Data[ii, jj] != null)
                        obj[ii, col] = Data[ii, jj];

                    col++;
                }
            }

            this.ColCnt = newColCnt;
            this.Data = obj;
        }

        /// <summary>
        /// Handles each column whose row-1 text contains metID followed by delimiter. It removes
        /// the first pattern.Length characters of that text, which is the pattern itself when the
        /// header begins with it, and writes metID into row 0. With metID "Cost" and delimiter
        /// "::", "Cost::Total" leaves "Total" in row 1 and "Cost" in row 0.
        /// </summary>
        public void MoveMetricIdToTopRow(string metID,
                                         string delimiter)
        {
            var pattern = metID + delimiter;

            for (int ii = 0; ii < ColCnt; ++ii)
            {
                if (Data[1, ii] != null)
                {
                    if (Data[1, ii].ToString().Contains(pattern) == true)
                    {
                        Data[1, ii] = Data[1, ii].ToString().Remove(0, pattern.Length);
                        Data[0, ii] = metID;
                    }
                }
            }
        }

        /// <summary>
        /// Returns a list parallel to headers: entry k is the column in the given row whose text
        /// equals headers[k], or -1. When a header appears in several columns the rightmost wins,
        /// because later matches overwrite earlier ones. A value repeated in headers fills only its
        /// first position. Headers ["A","B"] over row cells A, x, B give [0, 2].
        /// </summary>
        public List<int> GetColNumForHeaders(int row,
                                          List<string> headers)
        {
            var retList = new List<int>();
            for (int ii = 0; ii < headers.Count(); ++ii)
                retList.Add(-1);

            if (row < 0 || row > RowCnt)
                return retList;

            for (int ii = 0; ii < ColCnt; ++ii)
            {
                if (Data[row, ii] != null)
                {
                    string colHead = Data[row, ii].ToString();
                    if (headers.Contains(colHead) == true)
                    {
                        int whereAt = headers.IndexOf(colHead);
                        retList[whereAt] = ii;
                    }
                }
            }

			return retList;
        }
        /// <summary>
        /// Looks up inputs in the fixed two-row header: row 1 supplies the text, and a row-0 value
        /// of "Metric", "Output" or "Unit" disqualifies the column. The result is parallel to
        /// headers, -1 when not found, with the rightmost match winning.
        /// </summary>
        public List<int> GetColNumForInputsOrig(List<string> headers)
        {
            var inputsRow = 1;
            var metricsRow = 0;
            var retList = new List<int>();
            for (int ii = 0; ii < headers.Count(); ++ii)
                retList.Add(-1);

            for (int ii = 0; ii < ColCnt; ++ii)
            {
                if (Data[inputsRow, ii] != null)
                {
                    if (((Data[metricsRow, ii] == null) ||
                        ((Data[metricsRow, ii].ToString() != "Metric") &&
                        (Data[metricsRow, ii].ToString() != "Output") &&
                        (Data[metricsRow, ii].ToString() != "Unit"))))
                    {
                        string colHead = Data[inputsRow, ii].ToString();
                        if (headers.Contains(colHead) == true)
                        {
                            int whereAt = headers.IndexOf(colHead);
                            retList[whereAt] = ii;
                        }
                    }
                }
            }

            return retList;
        }

        /// <summary>
        /// Maps each requested header to its leftmost qualifying column. A column qualifies when
        /// row 0 is empty or is neither "Metric" nor "Unit", so Output columns count here. Column 0
        /// is also forced in when its row-0 cell equals sheetId. Any row-0 text containing
        /// "Calibration" disqualifies a column, and because that check runs last it overrides both
        /// rules above. Headers that are not found are simply absent from the dictionary.
        /// </summary>
        public SortedDictionary<string, int> GetColNumForInputs(List<string> headers, string sheetId)
        {
            var inputsRow = 1;
            var metricsRow = 0;
            var retList = new SortedDictionary<string, int>();

            for (int ii = 0; ii < ColCnt; ++ii)
            {
                if (Data[inputsRow, ii] != null)
                {
                    bool cond = false;
                    if ((Data[metricsRow, ii] == null) ||
                         ((Data[metricsRow, ii].ToString() != "Metric") && (Data[metricsRow, ii].ToString() != "Unit")))
                    {
                        cond = true;
                    }

                    if (ii == 0         // Kind of hacky to add the W1 col. 
                        && Data[inputsRow, ii] != null
                        && Data[metricsRow, ii] != null 
                        && Data[metricsRow, ii].ToString() == sheetId)
                    {
                        cond = true;
                    }

                    if (Data[metricsRow, ii] != null 
                        && Data[metricsRow, ii].ToString().Contains("Calibration"))
                    {
                        cond = false;
                    }

                    if (cond == true)
                    { 
                        string colHead = Data[inputsRow, ii].ToString();   

                        if (headers.Contains(colHead) == true && !retList.ContainsKey(colHead))
                            retList.Add(colHead, ii);
                    }
                }
            }

            return retList;
        }



        /// <summary>
        /// Column-keyed version that uses the literal "Cost Objects" instead of a sheet id for
        /// column 0. Besides exact matches, a header containing ".Unit" is tried again with its
        /// last five characters removed, so "Mass.Unit" is kept when "Mass" is requested, and the
        /// stored value is still "Mass.Unit". Each header text is stored once, at its leftmost
        /// qualifying column.
        /// </summary>
        public SortedDictionary<int, string> GetColNumForInputsInverted(List<string> headers)
        {
            var inputsRow = 1;
            var metricsRow = 0;
            var retList = new SortedDictionary<int, string>();

            for (int ii = 0; ii < ColCnt; ++ii)
            {
                if (Data[inputsRow, ii] != null)
                {
                    bool cond = false;
                    if ((Data[metricsRow, ii] == null) ||
                         ((Data[metricsRow, ii].ToString() != "Metric") && (Data[metricsRow, ii].ToString() != "Unit")))
                    {
                        cond = true;
                    }

                    if (ii == 0 && Data[inputsRow, ii] != null && Data[metricsRow, ii] != null && Data[metricsRow, ii].ToString() == "Cost Objects")
                    {
                        cond = true;
                    }

                    if (Data[metricsRow, ii] != null && Data[metricsRow, ii].ToString().Contains("Calibration"))
                    {
                        cond = false;
                    }

                    if (cond)
                    {
                        string colHead = Data[inputsRow, ii].ToString();

                        if (headers.Contains(colHead) && !retList.ContainsValue(colHead))
                            retList.Add(ii, colHead);

                        // Contains ".Unit"
                        string colHead2 = colHead;
                        // The test is Contains, but the cut always drops the last five characters,
                        // which equal ".Unit" only when it is the suffix.
                        if (colHead2.Contains(".Unit"))
                        {
                            colHead2 = colHead.Remove(colHead2.Length - 5);
                        }

                        // ContainsValue checks the full colHead, so a column already added by the
                        // exact match is not added again under the same key, which would make Add
                        // throw.
                        if (headers.Contains(colHead2) && !retList.ContainsValue(colHead))
                            retList.Add(ii, colHead);
                    }
                }
            }

            return retList;
        }

        /// <summary>
        /// Only columns whose row-0 cell is exactly "Unit" count; the header text comes from row 1,
        /// and the first occurrence is kept.
        /// </summary>
        public SortedDictionary<string, int> GetColNumForInputUnits(List<string> headers)
        {
            var inputsRow = 1;
            var metricsRow = 0;
            var retList = new SortedDictionary<string, int>();

            for (int ii = 0; ii < this.ColCnt; ++ii)
            {
                if (this.Data[inputsRow, ii] != null)
                {
                    if (this.Data[metricsRow, ii] != null)
                    {
                        if (!string.IsNullOrEmpty(this.Data[metricsRow, ii].ToString()))
                        {
                            if (this.Data[metricsRow, ii].ToString() == "Unit")
                            {
                                var colHead = this.Data[inputsRow, ii].ToString();

                                if (headers.Contains(colHead) && !retList.ContainsKey(colHead))
                                    retList.Add(colHead, ii);
                            }
                        }
                    }
                }
            }

            return retList;
        }

        /// <summary>
        /// Column-keyed twin of GetColNumForInputUnits; a header text already stored for an earlier
        /// column is not stored again.
        /// </summary>
        public SortedDictionary<int, string> GetColNumForInputUnitsInverted(List<string> headers)
        {
            var inputsRow = 1;
            var metricsRow = 0;
            var retList = new SortedDictionary<int, string>();

            for (int ii = 0; ii < ColCnt; ++ii)
            {
                if (Data[inputsRow, ii] != null)
                {
                    if (Data[metricsRow, ii] != null)
                    {
                        if (!string.IsNullOrEmpty(Data[metricsRow, ii].ToString()))
                        {
                            if (Data[metricsRow, ii].ToString() == "Unit")
                            {
                                var colHead = Data[inputsRow, ii].ToString();

                                if (headers.Contains(colHead) && !retList.ContainsValue(colHead))
                                    retList.Add(ii, colHead);
                            }
                        }
                    }
                }
            }

            return retList;
        }

        /// <summary>
        /// Counts a column when row 0 is exactly "Metric" and takes the name from row 1. The result
        /// is parallel to headers, -1 when not found, with the rightmost duplicate winning. Names
        /// are compared with any "{unit}" suffix still attached, unlike in GetColNumForMetric.
        /// </summary>
        public List<int> GetColNumForMetricsOrig(List<string> headers)
        {
            var metricsRow = 1;
            var fakeMetricsRow = 0;
            var retList = new List<int>();
            for (int ii = 0; ii < headers.Count(); ++ii)
                retList.Add(-1);

            for (int ii = 0; ii < ColCnt; ++ii)
            {
                if (Data[metricsRow, ii] != null)
                {
                    if ((Data[fakeMetricsRow, ii] != null) &&
                        (Data[fakeMetricsRow, ii].ToString() == "Metric"))
                    {
                        string colHead = Data[metricsRow, ii].ToString();
                        if (headers.Contains(colHead) == true)
                        {
                            int whereAt = headers.IndexOf(colHead);
                            retList[whereAt] = ii;
                        }
                    }
                }
            }

            return retList;
        }

        /// <summary>
        /// Dictionary form of the metric lookup. There is no ContainsKey guard, so if two metric
        /// columns carry the same requested name, SortedDictionary.Add throws ArgumentException.
        /// </summary>
        public SortedDictionary<string, int> GetColNumForMetrics(List<string> headers)
        {
            var metricsRow = 1;
            var fakeMetricsRow = 0;
            var retList = new SortedDictionary<string, int>();
     
            for (int ii = 0; ii < ColCnt; ++ii)
            {
                if (Data[metricsRow, ii] != null)
                {
                    if ((Data[fakeMetricsRow, ii] != null) &&
                        (Data[fakeMetricsRow, ii].ToString() == "Metric"))
                    {
                        var colHead = Data[metricsRow, ii].ToString();
                        if (headers.Contains(colHead) == true)
                        {
                                retList.Add(colHead, ii);
                        }
                    }
                }
            }

            return retList;
        }

        /// <summary>
        /// Finds the leftmost column whose row-1 text equals header and whose row-0 cell is empty
        /// or is neither "Metric" nor "Unit", or returns -1. Calibration and Output columns are not
        /// excluded here.
        /// </summary>
        public int GetColNumForInput(string header)
        {
            var inputsRow = 1;
            var metricsRow = 0;
            var retVal = -1;
            for (int ii = 0; ii < ColCnt; ++ii)
            {
                if (Data[inputsRow, ii] != null)
                {
                    if (((Data[metricsRow, ii] == null) ||
                        ((Data[metricsRow, ii].ToString() != "Metric") &&
                        (Data[metricsRow, ii].ToString() != "Unit"))))
                    {
                        string colHead = Data[inputsRow, ii].ToString();
                        if (header == colHead)
                        {
                            retVal = ii;
                            break;
                        }
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Matches a metric column either by its full row-1 text or with its trailing "{unit}"
        /// removed by RemoveUnitFromMetric, so asking for "Load (kW)" finds a column headed "Load
        /// (kW) {X}". Returns the leftmost match, or -1.
        /// </summary>
        public int GetColNumForMetric(string header)
        {
            var metricsRow = 1;
            var fakeMetricsRow = 0;
            var retVal = -1;
            string modHeader;
            for (int ii = 0; ii < ColCnt; ++ii)
            {
                if (Data[metricsRow, ii] != null)
                {
                    if ((Data[fakeMetricsRow, ii] != null) &&
                        (Data[fakeMetricsRow, ii].ToString() == "Metric"))
                    {
                        string colHead = Data[metricsRow, ii].ToString();
                        modHeader = RemoveUnitFromMetric(colHead);

                        if ((colHead == header) || (modHeader == header))
                        {
                            retVal = ii;
                            break;
                        }
                    }
                }
            }

            return retVal;
        }
        /// <summary>
        /// Finds the leftmost column whose row 0 is exactly "Unit" and whose row-1 text equals
        /// header, or returns -1. The text is compared exactly, with no unit stripping.
        /// </summary>
        public int GetColNumForUnit(string header)
        {
            var metricsRow = 1;
            var fakeMetricsRow = 0;
            var retVal = -1;
           
            for (int ii = 0; ii < ColCnt; ++ii)
            {
                if (Data[metricsRow, ii] != null)
                {
                    if ((Data[fakeMetricsRow, ii] != null) &&
                        (Data[fakeMetricsRow, ii].ToString() == "Unit"))
                    {
                        string colHead = Data[metricsRow, ii].ToString();
                        if (header == colHead)
                        {
                            retVal = ii;
                            break;
                        }
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Compares colHeader with row 0, not row 1, and returns the leftmost column whose row-0
        /// text equals it and whose row-1 cell is non-null, or -1.
        /// </summary>
        public int GetColNumForCalibration(string colHeader)
        {
            var metricsRow = 1;
            var fakeMetricsRow = 0;
            var retVal = -1;
            for (int ii = 0; ii < ColCnt; ++ii)
            {
                if (Data[metricsRow, ii] != null)
                {
                    if ((Data[fakeMetricsRow, ii] != null) &&
                        (Data[fakeMetricsRow, ii].ToString() == colHeader))
                    {
                        retVal = ii;
                        break;
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Rebuilds the grid with only the columns in usedCols, in the order listed: usedCols {3,
        /// 0} puts old column 3 first. The width is always usedCols.Count, so entries that fail the
        /// range check are skipped and leave trailing null columns rather than shrinking the grid.
        /// A duplicate entry copies the same column twice.
        /// </summary>
        public void RemoveUnusedColumns(List<int> usedCols)
        {
            int newRowCnt = this.RowCnt;
            int newColCnt = usedCols.Count();
            object[,] newData = new object[newRowCnt, newColCnt];

            int idx = 0;
            foreach (int iInd in usedCols)
            {
                if (iInd < 0 || iInd > this.ColCnt)
                    continue;

                for (int ii = 0; ii < this.RowCnt; ++ii)
                {
                    if (this.Data[ii, iInd] != null)
                    {
                        newData[ii, idx] = this.Data[ii, iInd];
                    }
                }
                ++idx;
            }

            this.Data = newData;
            this.RowCnt = newRowCnt;
            this.ColCnt = newColCnt;
        }

		/// <summary>
		/// Scans rows from the top and cuts the grid at the first row whose cells are all null,
		/// dropping that row and every row below it, even rows that hold data. With rows 0 to 4 and
		/// row 3 empty, RowCnt becomes 3. If no row is empty, nothing is cut. In the loops, col
		/// walks rows and row walks columns.
		/// </summary>
		public void RemoveUnusedBottomRows()
		{
			bool blankRow = false;
			int temp;
			int numRows = this.RowCnt;
			for (int col = 0; col < this.RowCnt; col++)
			{
				temp = 0;
				for (int row = 0; row < this.ColCnt; row++)
				{
					if (this.Data[col, row] != null)
						break;
					
					// If all are null for that row, we have an unused row
					if (temp == this.ColCnt - 1)
					{
						blankRow = true;
						break;
					}
					
					temp ++;
				}
				
				if (blankRow)
				{
					numRows = col;
					break;
				}
			}
			
			object[,] obj = new object[numRows, this.ColCnt];
			for (int ii = 0; ii < this.ColCnt; ++ii)
			{
				for (int jj = 0; jj < numRows; ++jj)
				{
					if (this.Data[jj, ii] != null)
					{
						obj[jj, ii] = this.Data[jj, ii];
					}
				}
			}
			
			this.Data = obj;
			this.RowCnt = numRows;
		}
        /// <summary>
        /// Returns a RowCnt×1 two-dimensional copy of one column; col must lie within 0..ColCnt-1.
        /// </summary>
        public object[,] GetSingleColumnArray(int col)
        {
            var retVal = new object[this.RowCnt, 1];

            for (int ii = 0; ii < this.RowCnt; ++ii)
            {
                if (this.Data[ii, col] != null)
                    retVal[ii, 0] = this.Data[ii, col];
            }

            return retVal;
        }

        /// <summary>
        /// Returns a 1×ColCnt two-dimensional copy of one row; row must lie within 0..RowCnt-1.
        /// </summary>
        public object[,] GetSingleRowArray(int row)
        {
            var retVal = new object[1, this.ColCnt];

            for (int ii = 0; ii < this.ColCnt; ++ii)
            {
                if (this.Data[row, ii] != null)
                    retVal[0, ii] = this.Data[row, ii];
            }

            return retVal;
        }

        /// <summary>
        /// Builds (text, number) pairs from data rows 2 onward and skips rows where either cell is
        /// null. The number is parsed with the invariant culture, so "1234.5" reads with a dot
        /// decimal on any machine, and text that does not parse throws FormatException. The output
        /// has the shape FillForMCOptimizer takes.
        /// </summary>
        public List<Tuple<string, double>> GetTwoColumnsTupleList(int col1,
                                                                  int col2)
        {
            var retVal = new List<Tuple<string, double>>();

            for (int ii = 2; ii < RowCnt; ++ii)
            {
                if ((Data[ii, col1] != null) &&
                    (Data[ii, col2] != null))
                {
                    retVal.Add(new Tuple<string, double>(Data[ii, col1].ToString(),
                                                         double.Parse(Data[ii, col2].ToString(), System.Globalization.CultureInfo.InvariantCulture)));
                }
            }
            return retVal;
        }

        /// <summary>
        /// Returns the leftmost column in the given row whose text equals value, or -1. It reads
        /// through GetCell, so a row equal to RowCnt passes the guard but finds nothing instead of
        /// throwing.
        /// </summary>
        public int GetColumnNumberForHeader(int row,
                                            string value)
        {
            var retVal = -1;

            if (row < 0 || row > this.RowCnt)
                return retVal;

            for (int ii = 0; ii < this.ColCnt; ++ii)
            {
                var data = this.GetCell(row, ii);
                if ((data != null) && (data.ToString() == value))
                {
                    retVal = ii;
                    break;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Swaps two whole columns, header rows included, through a one-column buffer; passing the
        /// same column twice leaves it unchanged.
        /// </summary>
        public void FlipTwoColumns(int colOne,
                                   int colTwo)
        {
            object[] colOneCopy = new object[this.RowCnt];

            for (int ii = 0; ii < this.RowCnt; ++ii)
                colOneCopy[ii] = this.Data[ii, colTwo];

            for (int ii = 0; ii < this.RowCnt; ++ii)
            {
                this.Data[ii, colTwo] = this.Data[ii, colOne];
                this.Data[ii, colOne] = colOneCopy[ii];
            }
        }

        /// <summary>
        /// Performs the same swap but only from the given row down; rows above stay put, so row 2
        /// leaves the two header rows in place.
        /// </summary>
        public void FlipTwoColumnsStartingAtGivenRow(int colOne,
                                                     int colTwo,
                                                     int row)
        {
            object[] colOneCopy = new object[this.RowCnt];

            for (int ii = row; ii < this.RowCnt; ++ii)
                colOneCopy[ii] = this.Data[ii, colTwo];

            for (int ii = row; ii < this.RowCnt; ++ii)
            {
                this.Data[ii, colTwo] = this.Data[ii, colOne];
                this.Data[ii, colOne] = colOneCopy[ii];
            }
        }

        /// <summary>
        /// Drops the listed columns and closes the gaps, keeping the others in order. The new width
        /// subtracts colList.Count, so every entry must be a distinct index inside 0..ColCnt-1 for
        /// the remaining columns to fit exactly.
        /// </summary>
        public void RemoveColumns(List<int> colList)
        {
            int n = colList.Count();
            int newRowCnt = this.RowCnt;
            int newColCnt = this.ColCnt - n;

            var data = new object[this.RowCnt, newColCnt];

            int idx = 0;
            for (int ii = 0; ii < this.ColCnt; ++ii)
            {
                if (!colList.Contains(ii))
                {
                    for (int jj = 0; jj < this.RowCnt; ++jj)
                    {
                        data[jj, idx] = this.Data[jj, ii];
                    }
                    ++idx;
                }
            }

            this.RowCnt = newRowCnt;
            this.ColCnt = newColCnt;

            this.Data = data;
        }

        /// <summary>
        /// Keeps the inclusive column range beginning..end: Subset(2, 4) leaves three columns, old
        /// 2 to 4 as new 0 to 2. Both ends must lie inside the grid with beginning no greater than
        /// end. RowCnt is unchanged.
        /// </summary>
        public void Subset(int beginning,
                           int end)
        {
            var data = new object[this.RowCnt, end - beginning + 1];

            var datIdx = 0;
            for (int ii = 0; ii < this.ColCnt; ++ii)
            {
                if (ii >= beginning && ii <= end)
                {
                    for (int jj = 0; jj < this.RowCnt; ++jj)
                    {
                        data[jj, datIdx] = this.Data[jj, ii];
                    }
                    ++datIdx;
                }
            }

            this.ColCnt = end - beginning + 1;
            this.Data = data;
        }

        /// <summary>
        /// Keeps the listed rows in their original top-to-bottom order, whatever order rowList
        /// gives them in. RowCnt becomes rowList.Count, so entries must be distinct and in range.
        /// </summary>
        public void KeepRows(List<int> rowList)
        {
            int n = rowList.Count();
            int newRowCnt = n;
            var data = new object[newRowCnt, this.ColCnt];

            int idx = 0;
            for (int ii = 0; ii < this.RowCnt; ++ii)
            {
                if (rowList.Contains(ii))
                {
                    for (int jj = 0; jj < this.ColCnt; ++jj)
                    {
                        data[idx, jj] = this.Data[ii, jj];
                    }
                    ++idx;
                }
            }

            this.RowCnt = newRowCnt;
            this.Data = data;
        }

        /// <summary>
        /// Overwrites the listed columns with inData's. This grid first grows to inData's height,
        /// and RowCnt follows.
        /// </summary>
        public void CopyColumns(ExcelData inData,
                                List<int> colList)
        {
            if (inData.RowCnt > this.RowCnt)
            {
                var data = new object[inData.RowCnt, this.ColCnt];
                for (int ii = 0; ii < this.RowCnt; ++ii)
                {
                    for (int jj = 0; jj < this.ColCnt; ++jj)
                    {
                        data[ii, jj] = this.Data[ii, jj];
                    }
                }
                this.Data = data;
                this.RowCnt = inData.RowCnt;
            }

            // Each listed column is cleared over this grid's full height first, so rows below
            // inData's last row end up null instead of keeping their old values. An index beyond
            // either grid's width is skipped.
            foreach (int ind in colList)
            {
                if (ind < 0 || ind > this.ColCnt || ind > inData.ColCnt)
                    continue;

                for (int ii = 0; ii < this.RowCnt; ++ii)
                {
                    this.Data[ii, ind] = null;
                }

                for (int ii = 0; ii < inData.RowCnt; ++ii)
                {
                    this.Data[ii, ind] = inData.Data[ii, ind];
                }
            }
        }

        /// <summary>
        /// Compares the listed columns cell by cell as strings, with null counting as an empty
        /// string, over this grid's rows only. Differences, rows missing from inData, and
        /// out-of-range columns (recorded as row 0) are each collected once as "row~!~col" keys,
        /// and cellsToIgnore uses the same zero-based keys. Returns an empty string when nothing
        /// differs, otherwise errMsg followed by one line per cell in one-based "row:col" form, so
        /// key 2~!~3 prints as 3:4.
        /// </summary>
        public string CompareColumns(ExcelData inData, List<int> colList, List<string> cellsToIgnore, string errMsg)
        {
            var badCells = new List<string>();

            foreach (int col in colList)
            {
                if (col < 0 || col > this.ColCnt)
                {
                    var badCell1 = "0~!~" + col.ToString();
                    if (!badCells.Contains(badCell1))
                        badCells.Add(badCell1);
                    continue;
                }

                for (int row = 0; row < this.RowCnt; ++row)
                {
                    var badCell2 = row.ToString() + "~!~" + col.ToString();

                    if (cellsToIgnore.Contains(badCell2))
                        continue;

                    if (row >= inData.RowCnt)
                    {
                        var badCell3 = row.ToString() + "~!~" + col.ToString();
                        if (!badCells.Contains(badCell3))
                            badCells.Add(badCell3);
                        continue;
                    }

                    string data1 = string.Empty;
                    string data2 = string.Empty;

                    if (this.Data[row, col] != null)
                    {
                        data1 = this.Data[row, col].ToString();
                    }
                    
                    if (inData.Data[row, col] != null)
                    {
                        data2 = inData.Data[row, col].ToString();
                    }
                    
                    if (data1 != data2)
                    {
                        var badCell4 = row.ToString() + "~!~" + col.ToString();
                        if (!badCells.Contains(badCell4))
                            badCells.Add(badCell4);
                    }
                }
            }

            var retBldr = new StringBuilder();
            if (badCells.Count() > 0)
            {
                retBldr.AppendLine(errMsg);
                foreach (var c in badCells)
                {
                    // "~!~" holds no regex metacharacters, so Regex.Split splits on that literal
                    // text.
                    string[] strAry = Regex.Split(c, "~!~");
                    int tr = Convert.ToInt32(strAry[0]);
                    ++tr;
                    int tc = Convert.ToInt32(strAry[1]);
                    ++tc;
                    retBldr.AppendLine(string.Format("{0}:{1}", tr, tc));
                }
            }

            return retBldr.ToString();
        }

        /// <summary>
        /// Prefixes an apostrophe to every non-empty cell whose text starts with "=", so "=SUM(A1)"
        /// becomes "'=SUM(A1)". Any such cell, whatever its type, is replaced by the resulting
        /// string.
        /// </summary>
        public void FixEqualsSymbolStartingCell()
        {
            for (int ii = 0; ii < this.RowCnt; ++ii)
            {
                for (int jj = 0; jj < this.ColCnt; ++jj)
                {
                    if (this.Data[ii, jj] != null)
                    {
                        if (!string.IsNullOrEmpty(this.Data[ii, jj].ToString()))
                        {
                            var data = this.Data[ii, jj].ToString();
                            if (data[0] == '=')
                            {
                                data = "'" + data;
                                this.Data[ii, jj] = data;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Works within the rows and columns both grids share, from row 2 down. It joins this cell
        /// and inData's cell as text with spacer between them, but only when both are non-empty;
        /// otherwise this cell is left as is. "A" and "B" with spacer " | " give "A | B".
        /// </summary>
        public void ConcatCells(ExcelData inData,
                                string spacer)
        {
            int actRowCnt = this.RowCnt >= inData.RowCnt ? inData.RowCnt : this.RowCnt;
            int actColCnt = this.ColCnt >= inData.ColCnt ? inData.ColCnt : this.ColCnt;

            for (int row = 2; row < actRowCnt; ++row)
            {
                for (int col = 0; col < actColCnt; ++col)
                {
                    if (this.Data[row, col] != null && inData.Data[row, col] != null && 
                        !string.IsNullOrEmpty(this.Data[row, col].ToString()) && !string.IsNullOrEmpty(inData.Data[row, col].ToString()))
                    {
                            this.Data[row, col] = this.Data[row, col].ToString() + spacer + inData.Data[row, col].ToString();
                    }
                }
            }
        }

        /// <summary>
        /// Removes the "{unit}" suffix from row-1 names in columns whose row 0 is exactly "Metric",
        /// but only when the name contains both braces. It undoes what DecorateHeaders adds.
        /// </summary>
        public void RemoveUnitFromMetrics()
        {
            for (int ii = 0; ii < this.ColCnt; ++ii)
            {
                if (this.Data[0,ii] != null && !string.IsNullOrEmpty(this.Data[0, ii].ToString()) && this.Data[0, ii].ToString() == "Metric" && 
                    this.Data[1, ii] != null && !string.IsNullOrEmpty(this.Data[1, ii].ToString()))
                {
                    string det = this.Data[1, ii].ToString();
                    if (det.Contains("{") && det.Contains("}"))
                    {
                        det = RemoveUnitFromMetric(det);
                        this.Data[1, ii] = det;
                    }
                }
            }
        }

        /// <summary>
        /// For each column, takes the first non-empty cell from row 2 down and wraps it as
        /// "{text}", keyed by column index. Columns with no such cell get no entry. In the loops,
        /// row walks columns and col walks rows. The result has the shape DecorateHeaders takes.
        /// </summary>
        public SortedList<int, string> GetUnitForCol()
        {
            var retVal = new SortedList<int, string>();

            for (int row = 0; row < this.ColCnt; ++row)
            {
                for (int col = 2; col < this.RowCnt; ++col)
                {
                    if (this.Data[col, row] != null && !String.IsNullOrEmpty(this.Data[col,row].ToString()))
                    {
                        retVal.Add(row, "{" + this.Data[col, row].ToString() + "}");
                        break;
                    }
                }
            }

            return retVal;
        }

        public void DecorateHeaders(SortedList<int, string> vals)
        {
            foreach (var val in vals)
            {
                // Appends each value to its column's row-1 text after a space, so header "Load"
                // and value "{kW}" become "Load {kW}". string.Format renders a null header as
                // empty, which leaves a leading space. Keys must be valid column indexes.
                this.Data[1, val.Key] = string.Format("{0} {1}", this.Data[1, val.Key], val.Value);
            }
        }

        /// <summary>
        /// Doubles a leading apostrophe, so "'abc" becomes "''abc". Running it after
        /// FixEqualsSymbolStartingCell also doubles the apostrophe that method adds, turning "=x"
        /// into "''=x", so the order of the two calls matters.
        /// </summary>
        public void AddNecessaryApostrophes()
        {
            for (int ii = 0; ii < this.RowCnt; ++ii)
            {
                for (int jj = 0; jj < this.ColCnt; ++jj)
                {
                    if (this.Data[ii, jj] != null)
                    {
                        if (this.Data[ii, jj].ToString().StartsWith("'"))
                        {
                            this.Data[ii, jj] = "'" + this.Data[ii, jj].ToString();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Writes only when fileName already exists, truncating and overwriting it; if the file is
        /// missing, nothing is written and no error is raised. Each row becomes one line of
        /// comma-separated cells in double quotes, with a null cell written as "".
        /// </summary>
        public void DumpToFile(string fileName)
        {
            if (File.Exists(fileName))
            {
                using (StreamWriter outputFile = new StreamWriter(fileName))
                {
                    for (int jj = 0; jj < RowCnt; ++jj)
                    {
                        StringBuilder lineBldr = new StringBuilder();
                        for (int ii = 0; ii < ColCnt; ++ii)
                        {
                            if (lineBldr.Length > 0)
                                lineBldr.Append(",");

                            lineBldr.Append("\"");
                            if (Data[jj, ii] != null)
                            {
                                lineBldr.Append(Data[jj, ii]);
                            }
                            lineBldr.Append("\"");
                        }
                        outputFile.WriteLine(lineBldr.ToString());
                        outputFile.Flush();
                    }
                    outputFile.Close();
                }
            }
        }
    }
}

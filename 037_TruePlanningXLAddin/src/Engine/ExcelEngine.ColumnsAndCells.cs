/*
 * Carries out sheet-editing commands and supplies helpers for finding and clearing used ranges.
 * Each command method reads its arguments from the "~!~"-separated CmdData of an ExcelSheetInfo
 * and looks up the worksheet by name. The column and cell commands throw when the sheet is
 * missing, while the clear commands return quietly. The last-row and last-column helpers either
 * search with Find or walk from the sheet edge with End. The edge-walking helpers briefly select
 * the target sheet and then reselect the sheet that was active before. The ConvertToNumber
 * variants normalise doubles and dates in values before they are used.
 */
namespace TruePlanningXLAddin.Engine
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Reflection;
    using System.Text.RegularExpressions;

    using Excel = Microsoft.Office.Interop.Excel;

    using TruePlanningXLDomain;

    public partial class ExcelEngine
    {
        private void CopyAndInsertColumn(ExcelSheetInfo esi)
        {
            esi.GetSheetName();

            // CmdData holds "source~!~target" as 1-based column numbers; Convert.ToInt32 throws on
            // non-numeric parts.
            var splitCmd = Regex.Split(esi.CmdData, "~!~");

            var srcColumnToCopy = Convert.ToInt32(splitCmd[0]);
            var colAfterWhichToInsert = Convert.ToInt32(splitCmd[1]);

            var targetWs = this.GetworksheetBySheetName(esi.GetSheetName(), false);
            if (targetWs == null)
            {
                throw new Exception("Worksheet: " + esi.GetSheetName() + " not found cannot copy and insert column");
            }

            // Cut takes the source column, and Insert puts it at the target index, pushing that
            // column and everything to its right one place right; for example, "5~!~2" moves
            // column E to become column B.
            targetWs.Cells[1, colAfterWhichToInsert].EntireColumn.Insert(Excel.XlInsertShiftDirection.xlShiftToRight, 
                targetWs.Cells[1, srcColumnToCopy].EntireColumn.Cut());
        }

        private void AddColumnWithHeaders(ExcelSheetInfo esi)
        {
            esi.GetSheetName();

            // CmdData holds "column~!~label~!~header", and all three parts are required, so
            // splitCmd[2] must exist.
            var splitCmd = Regex.Split(esi.CmdData, "~!~");


            var inputColumn = Convert.ToInt32(splitCmd[0]);
            var inputLabel = splitCmd[1];
            var alternateHeader = splitCmd[2];

            var targetWs = this.GetworksheetBySheetName(esi.GetSheetName(), false);
            if (targetWs == null)
            {
                throw new Exception("Worksheet: " + esi.GetSheetName() + " not found cannot add column");
            }

            // The blank column takes its formats from the column to its right, and the next line
            // removes them, so the new column starts unformatted.
            targetWs.Cells[1, inputColumn].EntireColumn.Insert(Excel.XlInsertShiftDirection.xlShiftToRight,
                Excel.XlInsertFormatOrigin.xlFormatFromRightOrBelow);

            targetWs.Cells[1, inputColumn].EntireColumn.ClearFormats();
            dynamic dws = targetWs;
            // Row 2 always receives the label, while row 1 is written only when the header part is
            // anything other than the literal "Input".
            dws.Cells[2, inputColumn] = inputLabel;

            if (alternateHeader != "Input")
            {
                dws.Cells[1, inputColumn] = alternateHeader;
            }
        }

        private void DeleteColumn(ExcelSheetInfo esi)
        {
            esi.GetSheetName();

            // For this command CmdData is the bare column number with no separators.
            dynamic cmd = esi.CmdData;

            var colnum = Convert.ToInt32(cmd);

            var targetWs = this.GetworksheetBySheetName(esi.GetSheetName(), false);
            if (targetWs == null)
            {
                throw new Exception("Worksheet: " + esi.GetSheetName() + " not found cannot add column");
            }
            dynamic dws = targetWs;
            dws.Cells[1, colnum].EntireColumn.Delete();
        }

        private void UpdateSingleCell(ExcelSheetInfo esi)
        {
            esi.GetSheetName();

            // CmdData holds "row~!~column~!~value", with 1-based row and column numbers.
            var splitCmd = Regex.Split(esi.CmdData, "~!~");

            dynamic rowId = Convert.ToInt32(splitCmd[0]);
            dynamic colId = Convert.ToInt32(splitCmd[1]);

            object val = splitCmd[2];

            ConvertToNumber(ref val);

            var targetWs = this.GetworksheetBySheetName(esi.GetSheetName(), false);
            if (targetWs == null)
            {
                throw new Exception("Worksheet: " + esi.GetSheetName() + " not found cannot update value");
            }
            // The target sheet is made the active one before the write.
            targetWs.Select(Type.Missing);

            dynamic dws = targetWs;
            dws.Cells[rowId, colId].value = val;
 
        }

        /// <summary>
        /// Works in place on a 2-D block of cell values such as Range.Value2 returns. Null cells,
        /// empty strings and types other than double or DateTime are left as they are.
        /// </summary>
        private void ConvertToNumber(ref object[,] v)
        {
            if (v == null)
                return;

            var rowCount = v.GetLength(0);
            var colCount = v.GetLength(1);

            for (var r = 0; r < rowCount; r++)
            {
                for (var c = 0; c < colCount; c++)
                {
                    var r1 = v[r, c];
                    
                    if (r1 != null && String.IsNullOrEmpty(r1.ToString()) == false)
                    {
                        if (r1.GetType() == typeof(double))
                        {
                            double d;
                            // A double is turned into a string in the current culture and parsed
                            // back in the same culture, so it round-trips; for example, 2.5
                            // becomes "2.5" and then 2.5 again.
                            if (double.TryParse(r1.ToString(), out d))
                            {
                                v[r, c] = d;
                            }
                        }
                        else if (r1.GetType() == typeof(DateTime))
                        {
                            DateTime dd;
                            if (DateTime.TryParse(v[r, c].ToString(), out dd))
                            {
                                v[r, c] = dd;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Single-value form: a double is parsed first in the current culture, and if that fails it
        /// is parsed again with the invariant culture. The method returns after the first success,
        /// so v is replaced at most once.
        /// </summary>
        private void ConvertToNumber(ref object v)
        {
            if (v != null && String.IsNullOrEmpty(v.ToString()) == false)
            {
                if (v.GetType() == typeof(double))
                {
                    double d;
                    if (double.TryParse(v.ToString(), out d))
                    {
                        v = d;
                        return;
                    }
                    if (double.TryParse(v.ToString(), System.Globalization.NumberStyles.Number,
                            System.Globalization.CultureInfo.InvariantCulture, out d))
                    {
                        v = d;
                        return;
                    }
                }
                else if (v.GetType() == typeof(DateTime))
                {
                    DateTime dd;
                    if (DateTime.TryParse(v.ToString(), out dd))
                    {
                        v = dd;
                    }
                }
            }
        }

        /// <summary>
        /// Unlike the other array overload, this one has no null check, so v must not be null.
        /// Doubles are both formatted and parsed with the invariant culture, so the result does not
        /// depend on the machine's locale settings.
        /// </summary>
        private void ConvertToNumberInvariantCulture(ref object[,] v)
        {
            var rowCount = v.GetLength(0);
            var colCount = v.GetLength(1);

            for (var r = 0; r < rowCount; r++)
            {
                for (var c = 0; c < colCount; c++)
                {
                    var r1 = v[r, c];

                    if (r1 != null && String.IsNullOrEmpty(r1.ToString()) == false)
                    {
                        if (r1.GetType() == typeof(double))
                        {
                            double d;
                            if (double.TryParse(((double)r1).ToString(System.Globalization.CultureInfo.InvariantCulture),System.Globalization.NumberStyles.Number,
                                System.Globalization.CultureInfo.InvariantCulture, out d))
                            {
                                v[r, c] = d;
                            }
                        }
                        else if (r1.GetType() == typeof(DateTime))
                        {
                            DateTime dd;
                            if (DateTime.TryParse(r1.ToString(), out dd))
                            {
                                v[r, c] = dd;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Works like pressing Ctrl+Up from the bottom row of the sheet: it returns the lowest
        /// non-empty cell in the column. If the column is empty, it returns 1.
        /// </summary>
        private int GetLastRowInColumn(int colId, Excel.Worksheet ws)
        {
            // The active sheet is saved before the target sheet is selected and is reselected
            // afterwards, so callers see no change of sheet.
            Excel.Worksheet s = Globals.ThisAddIn.Application.ActiveSheet;
            ws.Select(Type.Missing);

            var rowCount = ws.Rows.Count;

            int lr = ws.Cells[rowCount, colId].End(Excel.XlDirection.xlUp).Row;

            s.Select(Type.Missing);
            return lr;
        }

        private int GetLastRowBetter(Excel.Worksheet ws)
        {
            dynamic usf = ws.Cells[1, 1];

            // The search starts after A1 and runs backwards by rows, so it wraps around to the
            // last row that holds a formula or value. When the sheet is empty, Find returns null
            // and reading .Row throws, so the sheet must contain data.
            var rw = ws.Cells.Find("*", usf, Excel.XlFindLookIn.xlFormulas,
                Excel.XlLookAt.xlPart, Excel.XlSearchOrder.xlByRows, Excel.XlSearchDirection.xlPrevious,
                false).Row;

            return rw;
        }

        /// <summary>
        /// The same as GetLastRowInColumn, but it goes left from the sheet's last column along the
        /// given row; it returns 1 for an empty row.
        /// </summary>
        private int GetLastColInRow(int rowId, Excel.Worksheet ws)
        {
            Excel.Worksheet w = Globals.ThisAddIn.Application.ActiveSheet;
            ws.Select(Type.Missing);

            var colCount = ws.Columns.Count;

            int lc = ws.Cells[rowId, colCount].End(Excel.XlDirection.xlToLeft).Column;

            w.Select(Type.Missing);
            return lc;
        }
        private int GetLastColBetter(Excel.Worksheet ws)
        {
            dynamic usf = ws.Cells[1, 1];

            // The same backward wrap-around search as GetLastRowBetter, but column by column, so
            // it finds the rightmost used column.
            var cc = ws.Cells.Find("*", usf, Excel.XlFindLookIn.xlFormulas,
                Excel.XlLookAt.xlPart, Excel.XlSearchOrder.xlByColumns, Excel.XlSearchDirection.xlPrevious,
                false).Column;

            return cc;
        }

        private int GetLastRowUsed(Excel.Worksheet ws)
        {
            // Unlike the Better variants, this version checks the result and returns -1 when no
            // cell matches.
            Excel.Range lastCell = ws.Cells.Find("*", Missing.Value, Missing.Value, Missing.Value,
                Excel.XlSearchOrder.xlByRows, Excel.XlSearchDirection.xlPrevious, false,
                Missing.Value, Missing.Value);
            int lastRow = -1;

            if (lastCell != null)
            {
                lastRow = lastCell.Row;
            }

            return lastRow;
        }

        private int GetLastColumnUsed(Excel.Worksheet ws)
        {
            // Returns -1 for an empty sheet; otherwise it returns the rightmost column that holds
            // anything.
            Excel.Range lc = ws.Cells.Find("*", Missing.Value, Missing.Value, Missing.Value,
                Excel.XlSearchOrder.xlByColumns, Excel.XlSearchDirection.xlPrevious, false,
                Missing.Value, Missing.Value);
            var lastCol = -1;
            if (lc != null)
            {
                 lastCol = lc.Column;
            }

            return lastCol;
        }

        /// <summary>
        /// Uses reflection to collect the value of every public member of Constants whose name
        /// contains "SheetId". GetField requires each such member to be a field; the values are
        /// returned as strings in the order reflection lists them.
        /// </summary>
        private List<string> GetAllSheetIds()
        {
            List<string> l1 = new List<string>();
            Constants c = new Constants();
            var ms = c.GetType().GetMembers(); 

            foreach (var v in ms)
            {
                if (v.Name.Contains("SheetId"))
                {
                    var id = typeof(Constants).GetField(v.Name).GetValue(c).ToString();
                    l1.Add(id);
                }
            }

            return l1;
        }

        /// <summary>
        /// A missing sheet is skipped without error.
        /// </summary>
        private void ClearSheetBySheetNameLeaveSheetId(ExcelSheetInfo esi)
        {
            var ws = GetworksheetBySheetName(esi.GetSheetName(), false);
            if (ws == null)
                return ;

            ClearSheetContentsLeaveSheetId(ws);
            
        }

        private void ClearSheetBySheetIdLeaveSheetId(ExcelSheetInfo esi)
        {
            var ws = GetWorksheetBySheetId(esi.SheetId);
            if (ws == null)
                return;

            ClearSheetContentsLeaveSheetId(ws);

        }

        /// <summary>
        /// The block runs from A1 to the last row of column 1 and the last column of row 2. For
        /// example, if data ends at row 40 in column A and at column F in row 2, A1:F40 is cleared.
        /// </summary>
        private void ClearSheetValues(Excel.Worksheet ws)
        {
            var lr = GetLastRowInColumn(1, ws);
            var lc = GetLastColInRow(2, ws);

            dynamic st = ws.Cells[1, 1];
            dynamic et = ws.Cells[lr, lc];

            ws.Range[st, et].ClearContents();
        }

        /// <summary>
        /// Clears contents from row 2 to the sheet's last cell and leaves row 1 untouched. Formats
        /// and other settings stay as they are.
        /// </summary>
        private void ClearSheetContentsLeaveSheetId(Excel.Worksheet ws)
        {
            dynamic st = ws.Cells[2, 1];
            dynamic et = ws.Cells[ws.Rows.Count, ws.Columns.Count];

            ws.Range[st ,et].ClearContents();
        }

    }
}

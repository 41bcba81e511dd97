/*
 * Clears, deletes or uncolours worksheet cells, mostly from row 3 down so rows 1 and 2 survive as
 * headers. Each helper builds a range from a start cell to the sheet's last row and applies one
 * Excel range operation to it.
 */
using System;
using System.Linq;
using Excel = Microsoft.Office.Interop.Excel;

namespace TruePlanningXLAddin.Engine
{
    public partial class ExcelEngine
    {

        /// <summary>
        /// Starts at row 1, so headers are cleared too; with colCnt 4 it empties A1 through column
        /// D of the last row, keeping formatting.
        /// </summary>
        private void ClearAllRows(Excel.Worksheet ws, int colCnt)
        {
            Excel.Range firstCell1 = ws.Cells[1, 1];
            Excel.Range lastCell1 = ws.Cells[ws.Rows.Count, colCnt];
            ws.get_Range(firstCell1, lastCell1).ClearContents();
        }


        private void ClearColumnLeaveHeader(Excel.Worksheet ws, int column)
        {
            Excel.Range firstCell1 = ws.Cells[3, column];
            Excel.Range lastCell1 = ws.Cells[ws.Rows.Count, column];
            ws.get_Range(firstCell1, lastCell1).ClearContents();
        }


        /// <summary>
        /// Deleting removes the cells rather than emptying them, with the shift argument left
        /// missing.
        /// </summary>
        private void DeleteColumnLeaveHeader(Excel.Worksheet ws, int column)
        {
            Excel.Range firstCell1 = ws.Cells[3, column];
            Excel.Range lastCell1 = ws.Cells[ws.Rows.Count, column];
            ws.get_Range(firstCell1, lastCell1).Delete(System.Type.Missing);
        }


        private void DeleteSheetCellsLeaveHeaders(Excel.Worksheet ws)
        {
            Excel.Range firstCell1 = ws.Cells[3, 1];
            Excel.Range lastCell1 = ws.Cells[ws.Rows.Count, ws.Columns.Count];
            ws.get_Range(firstCell1, lastCell1).Delete(System.Type.Missing);
        }


        private void ClearColumnColorLeaveHeader(Excel.Worksheet ws, int column)
        {
            Excel.Range firstCell1 = ws.Cells[3, column];
            Excel.Range lastCell1 = ws.Cells[ws.Rows.Count, column];
            ws.get_Range(firstCell1, lastCell1).Interior.ColorIndex = 0;
        }

    }
}

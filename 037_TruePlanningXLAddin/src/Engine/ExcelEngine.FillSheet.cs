/*
 * Writes an ExcelData grid into a worksheet from A1, fits each column with a 40-character width
 * cap when outside the reports view and the auto-format preference is on, then bolds the first two
 * rows.
 */
using System;
using Excel = Microsoft.Office.Interop.Excel;
using TruePlanningXLDomain;
using TruePlanningXLDAL;
using TruePlanningXLBrain;

namespace TruePlanningXLAddin.Engine
{
    public partial class ExcelEngine
    {
        #region Worksheet Operations external views

        private void FillSheet(ExcelData ed, Excel.Worksheet ws)
        {
            if (ed.Data != null)
            {
                object[,] data = ed.Data;
                this.ConvertToNumber(ref data); // Convert strings to integers or doubles prior to writing them to cells.
                Excel.Range start = ws.Cells[1, 1];
                // The target range spans RowCnt by ColCnt cells from A1, so these counts must
                // match the array's dimensions.
                Excel.Range end = ws.Cells[ed.RowCnt, ed.ColCnt];
                ws.Range[start, end].Value = ed.Data;

                if (this.myBrain.GetCurrentOperation() != CurrentOperation.ReportsView && this.myBrain.GetPreferences().AutoFormatColumns)
                {
                    ws.Columns.AutoFit();
                    // Now for each column looking for any cells with more than 40 chars
                    int lastusedCol = GetLastColInRow(2, ws);
                    // Only columns up to the last used cell in row 2 are width-capped and wrapped.
                    for (int colcnt = 1; colcnt <= lastusedCol; colcnt++)
                    {

                        if (ws.Columns[colcnt].ColumnWidth > 40)
                        {
                            ws.Columns[colcnt].ColumnWidth = 40;
                            ws.Columns[colcnt].WrapText = true;
                            ws.Columns[colcnt].AutoFit();
                        }
                        else
                        {
                            // Wrapping is cleared first so AutoFit measures unwrapped text. A
                            // column that then exceeds 40 is capped and wrapped; otherwise
                            // wrapping is enabled at the fitted width.
                            ws.Columns[colcnt].WrapText = false;
                            ws.Columns[colcnt].AutoFit();
                            if (ws.Columns[colcnt].ColumnWidth > 40)
                            {
                                ws.Columns[colcnt].ColumnWidth = 40;
                                ws.Columns[colcnt].WrapText = true;
                                ws.Columns[colcnt].AutoFit();
                            }
                            else
                            {
                                ws.Columns[colcnt].WrapText = true;
                            }
                        }

                    }
                   
                }
                // Both header rows are bolded whenever data is written, even when column
                // formatting was skipped.
                ws.Cells[1, 1].EntireRow.Font.Bold = true;
                ws.Cells[2, 1].EntireRow.Font.Bold = true;
            }
        }
        #endregion

    }
}

/*
 * Writes a sheet's cached data grid into its worksheet from cell A1 after clearing everything
 * below row 2, then bolds rows 1 and 2. Unless the current operation is ShowData or the column
 * auto-format preference is off, it also fits column widths with a cap of 40. A hidden worksheet
 * is made visible for the update and re-hidden afterwards, and the previously active sheet is
 * reselected even if an exception occurs.
 */
using Excel = Microsoft.Office.Interop.Excel;

using System;
using System.Linq;

using TruePlanningXLBrain;
using TruePlanningXLDAL;
using TruePlanningXLDomain;
using System.Data;

namespace TruePlanningXLAddin.Engine
{
    public partial class ExcelEngine
    {
        private void FillSheetWithData(ExcelSheetInfo si)
        {
            Excel.Worksheet activeSheet = Globals.ThisAddIn.Application.ActiveSheet;
            // Placeholder only; it is overwritten with the real state whenever tempVisible is set.
            Excel.XlSheetVisibility visibility = Excel.XlSheetVisibility.xlSheetVeryHidden;
            bool tempVisible = false;
            Excel.Worksheet worksheet = null;
            try
            {
                worksheet = GetWorksheetByType(si.SheetId, si.GetSheetName(), true);
                if (worksheet == null) throw new Exception(string.Format("Worksheet with Sheet Id of {0} not found. Cannot continue processing.", si.SheetId));
                if (worksheet.Visible != Excel.XlSheetVisibility.xlSheetVisible)
                {
                    visibility = worksheet.Visible;
                    worksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible;
                    tempVisible = true;
                }
                //clear all forms contents
                Excel.Range c1 = worksheet.Cells[3, 1];
                // Clears from row 3 to the sheet's last cell, so stale rows from a larger earlier
                // load do not survive.
                Excel.Range c2 = worksheet.Cells[worksheet.Rows.Count, worksheet.Columns.Count];
                worksheet.Range[c1, c2].ClearContents();

                int r = 1;
                int maxRow = si.EData.RowCnt;
                int maxCol = si.EData.ColCnt;
                object[,] data = si.EData.Data;
                ConvertToNumber(ref data);
                Excel.Range c3 = worksheet.Cells[r, 1];
                // The target range must match the array size, e.g. RowCnt 10 and ColCnt 5 gives
                // A1:E10.
                Excel.Range c4 = worksheet.Cells[maxRow, maxCol];
                worksheet.Range[c3, c4].Value = si.EData.Data;

                if (myBrain.GetCurrentOperation() != CurrentOperation.ShowData && myBrain.GetPreferences().AutoFormatColumns)
                {
                    worksheet.Columns.AutoFit ();
                    // Row 2 sets how many columns are formatted.
                    int lc = GetLastColInRow(2, worksheet);
                    for (int i = 1; i <= lc; i++)
                    {
                        // A column wider than 40, e.g. 55, is capped at 40 and wrapped. A narrower
                        // one, e.g. 20, is refitted unwrapped and then checked against 40 again.
                        if (worksheet.Columns[i].ColumnWidth > 40)
                        {
                            worksheet.Columns[i].ColumnWidth = 40;
                            worksheet.Columns[i].WrapText = true;
                            worksheet.Columns[i].AutoFit();
                        }
                        else
                        {
                            worksheet.Columns[i].WrapText = false;
                            worksheet.Columns[i].AutoFit();
                            if (worksheet.Columns[i].ColumnWidth > 40)
                            {
                                worksheet.Columns[i].ColumnWidth = 40;
                                worksheet.Columns[i].WrapText = true;
                                worksheet.Columns[i].AutoFit();
                            }
                            else
                                worksheet.Columns[i].WrapText = true;
                        }
                    }
                }

                worksheet.Cells[1, 1].EntireRow.Font.Bold = true;
                worksheet.Cells[2, 1].EntireRow.Font.Bold = true;
            }
            finally
            {
                // Restore original visibility
                if (tempVisible && (worksheet != null))
                {
                    // Puts back the sheet's previous hidden or very hidden state.
                    worksheet.Visible = visibility;
                }
                // Runs after success or failure so the user's view returns to the sheet they were
                // on.
                activeSheet.Select();
            }
        }
    }
}

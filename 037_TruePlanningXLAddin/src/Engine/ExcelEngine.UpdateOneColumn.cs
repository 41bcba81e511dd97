using System;
using System.Linq;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.Excel;
using Microsoft.Office.Tools;
using Microsoft.Office.Tools.Excel;
using TruePlanningXLVM;
using System.Windows.Forms;
using TruePlanningXLDomain;
using TruePlanningXLBrain;
using TruePlanningXLDAL;
using System.Data;
using System.Reflection;
using Worksheet = Microsoft.Office.Interop.Excel.Worksheet;

namespace TruePlanningXLAddin.Engine
{
    public partial class ExcelEngine
    {
        #region Specialty Methods

        /// <summary>
        /// Writes one DataTable column into one worksheet column, then reselects whichever sheet
        /// was active on entry, even if a step throws.
        /// </summary>
        private void UpdateOneColumn(ExcelSheetInfo esi)
        {
            // Captured before any lookup or write, so the finally block can restore it even when
            // the target sheet is missing.
            Worksheet PreviouslyActiveWS = (Worksheet)Globals.ThisAddIn.Application.ActiveSheet;
            Worksheet ThisWorksheet = null;

            try
            {
                ThisWorksheet = GetWorksheetByType(esi.SheetId, esi.GetSheetName(), false); // Get the worksheet
                if (ThisWorksheet == null)
                {
                    throw new Exception(string.Format("Worksheet with Sheet Id of {0} not found. Cannot continue processing.", esi.SheetId));
                }
                else if (ThisWorksheet.Visible != XlSheetVisibility.xlSheetVisible)
                {
                    ThisWorksheet.Visible = XlSheetVisibility.xlSheetVisible;
                }

                // Needs exactly three ';'-separated integers, e.g. "2;0;1" reads DataTable column
                // 2 into worksheet column A; a non-numeric part throws in Convert.ToInt32.
                string[] cmdDataValues = esi.CmdData.Split(new char[] { ';' });
                if (cmdDataValues.Length != 3)
                {
                    throw new Exception(string.Format("CmdData for UpdateOneColumn did not contain the expected number of values: {0}", esi.CmdData));
                }
                // CmdData is a string with the following values:
                // 1. DataCol - DataTable column to use for data
                // 2. TargetCol - Worksheet column number to place the data
                // 3. HeadingsRow - Row # in worksheet with the column heading
                int valueRows = esi.EData.RowCnt;
                int whichDataCol = Convert.ToInt32(cmdDataValues[0]);
                int targetCol = Convert.ToInt32(cmdDataValues[1]);  // Should be 0-based
                // Excel cells are 1-based, so a CmdData value of 0 lands in column A (1).
                targetCol++;  // Now +1-based

                // First clear the column
                ThisWorksheet.Cells[1, targetCol].EntireColumn.ClearContents();
                // Get (only) the data in DataCol, convert to right format, and insert into worksheet
                object[,] theArray = esi.EData.GetSingleColumnArray(whichDataCol);
                ConvertToNumber(ref theArray);
                Range rStart = ThisWorksheet.Cells[1, targetCol]; // Denote the first row of the column to set
                // The write spans rows 1..RowCnt, so the array from GetSingleColumnArray must have
                // RowCnt rows; its row 1 lands in worksheet row 1.
                Range rEnd = ThisWorksheet.Cells[valueRows, targetCol]; // Denote the last row of the column to set
                Range rWrite = ThisWorksheet.get_Range(rStart, rEnd); // Create a range starting with the one cell, ending with the other
                rWrite.Value = theArray; // Write the data

                // Set the Column Width and Wrap if possible
                if ((myBrain.GetCurrentOperation() != CurrentOperation.Normal) &&     // Don't do autofit if normal operation
                    (myBrain.GetPreferences().AutoFormatColumns))                     // Don't do autofit if disabled
                {
                    rWrite.EntireColumn.AutoFit();
                    // Only columns up to the last used cell in row 2 get the width pass; columns
                    // further right keep their widths.
                    int lastCol = GetLastColInRow(2, ThisWorksheet);
                    for (int jj = 1; jj <= lastCol; jj++)
                    {
                        // Caps every width at 40 and wraps the text, so the final AutoFit grows
                        // row heights instead of widths.
                        if (ThisWorksheet.Columns[jj].ColumnWidth > 40)
                        {
                            ThisWorksheet.Columns[jj].ColumnWidth = 40;
                            ThisWorksheet.Columns[jj].WrapText = true;
                            ThisWorksheet.Columns[jj].AutoFit();
                        }
                        else
                        {
                            // Wrap is turned off first so AutoFit measures the unwrapped text
                            // width; the column is only capped if that width is over 40.
                            ThisWorksheet.Columns[jj].WrapText = false;
                            ThisWorksheet.Columns[jj].AutoFit();
                            if (ThisWorksheet.Columns[jj].ColumnWidth > 40)
                            {
                                ThisWorksheet.Columns[jj].ColumnWidth = 40;
                                ThisWorksheet.Columns[jj].WrapText = true;
                                ThisWorksheet.Columns[jj].AutoFit();
                            }
                            else
                            {
                                ThisWorksheet.Columns[jj].WrapText = true;
                            }
                        }
                    }
                }

                // Always make sure the first two rows are bold (even when autoformat.... is set
                ThisWorksheet.Cells[1, 1].EntireRow.Font.Bold = true;
                // Both heading rows are bolded whether or not the width pass ran.
                ThisWorksheet.Cells[2, 1].EntireRow.Font.Bold = true;
            }
            finally
            {
                // Runs on success and on failure, so the user ends up on the sheet they were on,
                // not the sheet that was just written.
                PreviouslyActiveWS.Select(Type.Missing);
            }
        }
        #endregion
    }
}

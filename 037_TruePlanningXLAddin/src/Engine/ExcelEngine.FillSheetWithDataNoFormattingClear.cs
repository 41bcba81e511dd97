/*
 * Writes one sheet's data table into the worksheet matching its sheet id. A hidden sheet is made
 * visible for the work and its earlier visibility is restored afterwards. The cell block is given
 * text format before the data is written. Columns may be auto-fitted with a width cap of 40,
 * header rows are bolded, and the previously active sheet is selected again even if an exception
 * is thrown.
 */
using Excel = Microsoft.Office.Interop.Excel;
using Office = Microsoft.Office.Core;
using Microsoft.Office.Tools.Excel;
using Microsoft.Office.Tools;
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Data;
using TruePlanningXLBrain;
using TruePlanningXLDomain;
using Microsoft.Office.Interop.Excel;
using Worksheet = Microsoft.Office.Interop.Excel.Worksheet;

namespace TruePlanningXLAddin.Engine
{
    public partial class ExcelEngine
    {
        private void FillSheetWithDataNoFormattingClear(ExcelSheetInfo si)
        {
            Worksheet activeSheet = Globals.ThisAddIn.Application.ActiveSheet;
            // This default is never applied: the finally block restores only when
            // visibilityChanged is true, and that case overwrites this value first.
            XlSheetVisibility xlSheetVisibility = XlSheetVisibility.xlSheetVeryHidden;
            bool visibilityChanged = false;
            dynamic worksheetByType = null;
            try
            {
                worksheetByType = this.GetWorksheetByType(si.SheetId, si.GetSheetName(), true);
                if (worksheetByType == null)
                {
                    throw new Exception(string.Format("Worksheet with Sheet Id of {0} not found. Cannot continue processing.", si.SheetId));
                }
                // Saving the original state here lets the finally block put a hidden or very
                // hidden sheet back exactly as it was.
                if (worksheetByType.Visible != XlSheetVisibility.xlSheetVisible)
                {
                    xlSheetVisibility = worksheetByType.Visible;
                    worksheetByType.Visible = XlSheetVisibility.xlSheetVisible;
                    visibilityChanged = true;
                }
                int rowCnt = si.EData.RowCnt;
                int colCnt = si.EData.ColCnt;
                object[,] data = si.EData.Data;
                // Sheets other than the notes sheet have their values passed through
                // ConvertToNumber.
                if (si.SheetId != "TPXL - Notes")
                    ConvertToNumber(ref data);
                this.ClearAllRows(worksheetByType, colCnt);
                var Cell1 = worksheetByType.Cells[1, 1];
                // The target block runs from A1 to (rowCnt, colCnt), so both counts must be at
                // least 1 for these cells to exist.
                var Cell2 = worksheetByType.Cells[rowCnt, colCnt];
                Excel.Range range = worksheetByType.Range[Cell1, Cell2];
                // The "@" format makes Excel store the written values as text rather than
                // reinterpreting them.
                range.NumberFormat = "@";
                range.set_Value(Type.Missing, si.EData.Data);
                // Column sizing is skipped while a model is being applied, and also when the
                // AutoFormatColumns preference is off.
                if (myBrain.GetCurrentOperation() != CurrentOperation.ApplyModel
                    && this.myBrain.GetPreferences().AutoFormatColumns)
                {
                    worksheetByType.Columns.AutoFit();
                    // Row 2 decides how many columns get sized.
                    int lastColInRow = this.GetLastColInRow(2, worksheetByType);
                    for (int i = 1; i <= lastColInRow; i++)
                    {
                        // Auto-fitting to 55 gives a cap of 40 with wrapping, so long text grows
                        // downward instead of sideways.
                        if (worksheetByType.Columns[(object)i, Type.Missing].ColumnWidth > 40)
                        {
                            worksheetByType.Columns[(object)i, Type.Missing].ColumnWidth = 40;
                            worksheetByType.Columns[(object)i, Type.Missing].WrapText = true;
                            worksheetByType.Columns[(object)i, Type.Missing].AutoFit();
                        }
                        else
                        {
                            // Unwrapping before AutoFit gives the column's natural single-line
                            // width; one that still fits within 40 ends with wrapping turned back
                            // on.
                            worksheetByType.Columns[(object)i, Type.Missing].WrapText = false;
                            worksheetByType.Columns[(object)i, Type.Missing].AutoFit();
                            if (worksheetByType.Columns[(object)i, Type.Missing].ColumnWidth > 40)
                            {
                                worksheetByType.Columns[(object)i, Type.Missing].ColumnWidth = 40;
                                worksheetByType.Columns[(object)i, Type.Missing].WrapText = true;
                                worksheetByType.Columns[(object)i, Type.Missing].AutoFit();
                            }
                            else
                            {
                                worksheetByType.Columns[(object)i, Type.Missing].WrapText = true;
                            }
                        }
                    }
                }
                worksheetByType.Cells[1, 1].EntireRow.Font.Bold = true;
                // Row 2 is bolded as a second header row, except on sheets whose names contain
                // "Cost Objects" or "Input Diff".
                if (!si.GetSheetName().Contains("Cost Objects") && !si.GetSheetName().Contains("Input Diff"))
                {
                    worksheetByType.Cells[2, 1].EntireRow.Font.Bold = true;
                }
            }
            finally
            {
                // This runs on failure too, so the sheet is never left visible by mistake.
                if (visibilityChanged && worksheetByType != null)
                {
                    worksheetByType.Visible = xlSheetVisibility;
                }
                ((Excel._Worksheet)activeSheet).Select(Type.Missing);
            }
        }
    }
}

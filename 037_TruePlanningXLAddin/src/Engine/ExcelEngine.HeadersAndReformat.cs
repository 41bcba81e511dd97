/*
 * Moves table data between Excel worksheets and myBrain. Readers turn a whole sheet, a sheet
 * without headers, or just its first two rows into an ExcelData and pass it to
 * myBrain.SetExcelData as a one-item list. Writers take the ExcelData held by an ExcelSheetInfo
 * and place it in a sheet in one of three ways: appended as new columns, replacing all content, or
 * replacing everything from row 3 down. Sheets are found by id and name through
 * GetWorksheetByType, or by name alone. Each writer passes the data array through ConvertToNumber,
 * then assigns ed.Data to a range sized from RowCnt and ColCnt.
 */
using TruePlanningXLBrain;
using System.Collections.Generic;
using TruePlanningXLDomain;
using Excel = Microsoft.Office.Interop.Excel;
using Misc = System.Reflection.Missing;

namespace TruePlanningXLAddin.Engine
{
    public partial class ExcelEngine
    {
        /// <summary>
        /// Writes the data block starting at row 1, in the first column after the last used one.
        /// </summary>
        private void AppendColumns(ExcelSheetInfo esi)
        {
            Excel.Worksheet ws = GetWorksheetByType(esi.SheetId, esi.GetSheetName(), false);
            if (ws == null)
            {
                throw new System.Exception(string.Format("Worksheet with Id: {0} and Name {1} not found. Cannot complete Append operation", esi.SheetId, esi.GetSheetName()));
            }
            ExcelData ed = esi.EData;
            object[,] data = ed.Data;
            ConvertToNumber(ref data);
            int col = GetLastColBetter(ws);
            col++;
            // The block spans ColCnt columns. For example, if the last used column is 5 and ColCnt
            // is 3, the data goes into columns 6 through 8 and rows 1 to RowCnt.
            int secondCol = col + esi.EData.ColCnt - 1;
            Excel.Range topLeft = ws.Cells[1, col];
            Excel.Range botRight = ws.Cells[esi.EData.RowCnt, secondCol];
            Excel.Range cell = ws.Range[topLeft, botRight];
            cell.Value = esi.EData.Data;
        }

        /// <summary>
        /// Reads the sheet with the command's TextOnly setting and hands it to myBrain in a
        /// single-element list, the shape SetExcelData takes here.
        /// </summary>
        private void GetSheetDataForProcessing(ExcelSheetInfo esi)
        {
            ExcelData ed = GetSheetData(esi.SheetId, esi.GetSheetName(), esi.CmdParameters.TextOnly);
            List<ExcelData> cel = new List<ExcelData> { ed };
            myBrain.SetExcelData(cel);
        }

        private void GetSheetDataForProcessingNoHeaders(ExcelSheetInfo esi)
        {
            ExcelData ed = GetSheetDataNoHeaders(esi.SheetId, esi.GetSheetName());
            List<ExcelData> cel = new List<ExcelData> { ed };
            myBrain.SetExcelData(cel);
        }

        /// <summary>
        /// Clears both formats and contents of the whole sheet, then writes the data from A1 and
        /// autofits every column and row.
        /// </summary>
        private void ReformatSheet(ExcelSheetInfo si)
        {
            Excel.Worksheet ws = GetWorksheetByType(si.SheetId, si.GetSheetName(), true);
            Excel.Range cell1 = ws.Cells[1, 1];
            // Pairing A1 with the sheet's last row and last column gives a range covering the
            // entire grid.
            Excel.Range cell2 = ws.Cells[ws.Rows.Count, ws.Columns.Count];
            Excel.Range range = ws.Range[cell1, cell2];
            range.ClearFormats();
            range.ClearContents();
            ExcelData ed = si.EData;
            object[,] data = ed.Data;
            ConvertToNumber(ref data);
            cell1 = ws.Cells[1, 1];
            cell2 = ws.Cells[ed.RowCnt, ed.ColCnt];
            range = ws.Range[cell1, cell2];
            range.Value = ed.Data;
            ws.Columns.AutoFit();
            ws.Rows.AutoFit();
        }

        /// <summary>
        /// Like ReformatSheet, but it keeps existing formatting because it clears contents only,
        /// and it does not autofit. It looks the sheet up by id when SheetId is non-empty,
        /// otherwise by name.
        /// </summary>
        private void ReformatSheetBySheetName(ExcelSheetInfo si)
        {
            Excel.Worksheet ws = null;
            if (!string.IsNullOrEmpty(si.SheetId))
            {
                ws = GetWorksheetByType(si.SheetId, si.GetSheetName(), true);
            }
            else
            {
                ws = GetworksheetBySheetName(si.GetSheetName(), true);
            }
            Excel.Range cell1 = ws.Cells[1, 1];
            Excel.Range cell2 = ws.Cells[ws.Rows.Count, ws.Columns.Count];
            Excel.Range range = ws.Range[cell1, cell2];
            range.ClearContents();
            ExcelData ed = si.EData;
            object[,] data = ed.Data;
            ConvertToNumber(ref data);
            cell1 = ws.Cells[1, 1];
            cell2 = ws.Cells[ed.RowCnt, ed.ColCnt];
            range = ws.Range[cell1, cell2];
            range.Value = ed.Data;
        }

        /// <summary>
        /// Builds a two-row ExcelData from rows 1 and 2 of the used columns, shifting to 0-based
        /// columns, and hands it to myBrain.
        /// </summary>
        private void GetHeadersFromSheet(ExcelSheetInfo esi)
        {
            Excel.Worksheet ws = GetWorksheetByType(esi.SheetId, esi.GetSheetName(), false);
            if (ws == null)
            {
                throw new System.Exception(string.Format("Worksheet: {0} not found, cannot obtain headers.", esi.SheetId));
            }
            int lc = GetLastColumnUsed(ws);
            Excel.Range cell1 = ws.Cells[1, 1];
            Excel.Range cell2 = ws.Cells[2, lc];
            Excel.Range range = ws.Range[cell1, cell2];
            // Value2 of this multi-cell range is a 1-based two-dimensional array, so rows are
            // indexed 1 and 2 and columns 1 to lc.
            object[,] data = range.Value2;
            ExcelData ed = new ExcelData();
            ed.SetDataSize(2, lc);
            // A column is copied only when its row-2 cell has a value, and then row 1 is copied if
            // present. For example, a column with "Group" in row 1 and an empty row 2 stays unset
            // in both rows of ed.
            for (int i = 1; i <= lc; i++)
            {
                if (data[2, i] != null)
                {
                    ed.SetCell(1, i - 1, data[2, i]);
                    if (data[1, i] != null)
                    {
                        ed.SetCell(0, i - 1, data[1, i]);
                    }
                }
            }
            ed.SheetName = ws.Name;
            ed.SheetId = esi.SheetId;
            List<ExcelData> cel = new List<ExcelData> { ed };
            myBrain.SetExcelData(cel);
        }

        /// <summary>
        /// Same as GetHeadersFromSheet except the sheet is found by name alone and ed.SheetId is
        /// not set.
        /// </summary>
        private void GetHeadersFromSheetByName(ExcelSheetInfo esi)
        {
            Excel.Worksheet ws = GetworksheetBySheetName(esi.GetSheetName(), false);
            if (ws == null)
            {
                throw new System.Exception(string.Format("Worksheet: {0} not found, cannot obtain headers.", esi.SheetId));
            }
            int lc = GetLastColumnUsed(ws);
            Excel.Range cell1 = ws.Cells[1, 1];
            Excel.Range cell2 = ws.Cells[2, lc];
            Excel.Range range = ws.Range[cell1, cell2];
            object[,] data = range.Value2;
            ExcelData ed = new ExcelData();
            ed.SetDataSize(2, lc);
            for (int i = 1; i <= lc; i++)
            {
                if (data[2, i] != null)
                {
                    ed.SetCell(1, i - 1, data[2, i]);
                    if (data[1, i] != null)
                    {
                        ed.SetCell(0, i - 1, data[1, i]);
                    }
                }
            }
            ed.SheetName = ws.Name;
            List<ExcelData> cel = new List<ExcelData> { ed };
            myBrain.SetExcelData(cel);
        }

        /// <summary>
        /// Fills the worksheet with the data. Note: Headers will not be filled in for this call
        /// so existing headers are retained.
        /// </summary>
        /// <param name="sheetType">Specific worksheet id to locate</param>
        /// <param name="data">Data values to populate the worksheet.</param>
        private void FillSheetWithData(string sheetType, string sheetName, List<List<string>> data)
        {
            // Saved so the finally block can reselect the sheet that was active before the write.
            Excel.Worksheet orig = Globals.ThisAddIn.Application.ActiveSheet;
            Excel.XlSheetVisibility vv = Excel.XlSheetVisibility.xlSheetVeryHidden;
            bool bHidden = false;
            Excel.Worksheet ws = null;
            try
            {
                ws = GetWorksheetByType(sheetType, sheetName, false);
                if (ws == null)
                {
                    throw new System.Exception(string.Format("Worksheet with Sheet Id of {0} not found. Cannot continue processing.", sheetType));
                }
                // A sheet that is not visible is shown for the write, and its previous visibility
                // is kept in vv. bHidden stops the default value of vv from being applied to a
                // sheet that was already visible.
                if (ws.Visible != Excel.XlSheetVisibility.xlSheetVisible)
                {
                    vv = ws.Visible;
                    bHidden = true;
                    ws.Visible = Excel.XlSheetVisibility.xlSheetVisible;
                }
                // Rows 1 and 2 are left untouched so the existing headers stay. Every cell from
                // row 3 to the end of the sheet is cleared.
                Excel.Range cell1 = ws.Cells[3, 1];
                Excel.Range cell2 = ws.Cells[ws.Rows.Count, ws.Columns.Count];
                Excel.Range range = ws.Range[cell1, cell2];
                range.ClearContents();
                ExcelData ed = new ExcelData();
                ed.FillFromListListNoHeader(data);
                object[,] odata = ed.Data;
                ConvertToNumber(ref odata);
                int firstRow = 3;
                // For example, 10 data rows fill rows 3 through 12.
                int secondRow = firstRow + ed.RowCnt - 1;
                cell1 = ws.Cells[firstRow, 1];
                cell2 = ws.Cells[secondRow, ed.ColCnt];
                range = ws.Range[cell1, cell2];
                range.Value = ed.Data;
            }
            finally
            {
                // This runs even when the lookup or the write throws, so a sheet that was unhidden
                // is put back to its saved visibility.
                if (bHidden && ws != null)
                {
                    ws.Visible = vv;
                }
                // Misc.Value supplies the COM missing value for Select's optional argument.
                orig.Select(Misc.Value);
            }
        }
    }
}

/*
 * Serves workbook commands carried by an ExcelSheetInfo. It finds worksheets by a marker in A1
 * plus an identifier, or by name. It then writes data into a sheet, sets a cell's number format,
 * or reads headers or values back to myBrain. Temporal sheets carry "Temporal Cost Object" in A1
 * and their identifier in B1.
 */
using System;
using System.Collections.Generic;
using TruePlanningXLBrain;
using tDom = TruePlanningXLDomain;
using Excel = Microsoft.Office.Interop.Excel;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using Microsoft.Office.Tools;
using Microsoft.Office.Tools.Excel;
using TruePlanningXLDomain;
using TruePlanningXLDAL;

namespace TruePlanningXLAddin.Engine
{
    public partial class ExcelEngine
    {
        private void FillTemporalSheet(tDom.ExcelSheetInfo esi)
        {
            Excel.Worksheet newSheet = null;
            foreach (Excel.Worksheet sheet in Globals.ThisAddIn.Application.Worksheets)
            {
                // Sheets whose A1 is empty or holds other text are skipped before B1 is looked at.
                if (sheet.Cells[1, 1].value == null ||
                    (sheet.Cells[1, 1].value != null && sheet.Cells[1, 1].value.ToString() != "Temporal Cost Object"))
                {
                    continue;
                }
                // The first marked sheet whose B1 equals CmdData is used, and any later match is
                // ignored.
                if (sheet.Cells[1, 2].value != null && sheet.Cells[1, 2].value.ToString() == esi.CmdData)
                {
                    newSheet = sheet;
                    break;
                }
            }
            if (newSheet == null)
            {
                throw new Exception(string.Format("Temporal Worksheet {0} not found", esi.CmdData));
            }
            ClearSheetValues(newSheet);
            FillSheet(esi.EData, newSheet);
        }
        private void FormatCell(tDom.ExcelSheetInfo esi)
        {
            // CmdData holds row, column and format joined by "~!~", so "3~!~5~!~0.00" formats cell
            // E3 as 0.00; int.Parse throws if row or column is not numeric.
            string[] cmdData = Regex.Split(esi.CmdData, "~!~");

            int row = int.Parse(cmdData[0]);
            int column = int.Parse(cmdData[1]);
            string cellType = cmdData[2];

            Excel.Worksheet workSheet = GetworksheetBySheetName(esi.GetSheetName(), false);

            workSheet.Cells[row, column].NumberFormat = cellType;
        }
        private void GetHeadersFromTemporalSheetsWithId(tDom.ExcelSheetInfo esi)
        {
            // The incoming SheetId is overwritten with the marker text, so the shared header
            // reader works on temporal sheets.
            esi.SheetId = "Temporal Cost Object";
            this.GetHeadersFromSheetsWithId(esi);
        }
        private void GetDataFromSheetBySheetName(tDom.ExcelSheetInfo esi)
        {
            Excel.Worksheet workSheet = GetworksheetBySheetName(esi.GetSheetName(), false);
            if (workSheet == null)
            {
                throw new Exception(string.Format("Worksheet: {0} not found.", esi.GetSheetName()));
            }
            tDom.ExcelData ed = GetSheetData(workSheet, esi.CmdParameters.TextOnly);
            // The one sheet's data is wrapped in a one-item list, the form SetExcelData takes.
            List<tDom.ExcelData> pm = new List<tDom.ExcelData>() { ed };
            myBrain.SetExcelData(pm);
        }
    }
}

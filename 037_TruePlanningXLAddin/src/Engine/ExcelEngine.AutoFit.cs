using System;
using System.Windows.Forms;
using Microsoft.Office.Interop.Excel;
using Microsoft.Win32;
using TruePlanningXLDomain;
using Cell = Microsoft.Office.Interop.Excel.Range;

using TruePlanningXLDAL;


namespace TruePlanningXLAddin.Engine
{
    public partial class ExcelEngine
    {

        private void AutoFitColumnsWithWrapping(Microsoft.Office.Interop.Excel.Worksheet worksheet, int width)
        {
            //Set all the columns width to the width recived, applies wrapping text only on columns that could have resized
            //bigger than the passed width

            worksheet.Columns.AutoFit();

            // The columns processed are counted along row 2, so columns past its last cell keep
            // the sheet-wide AutoFit only.
            int lastCol = GetLastColInRow(2, worksheet);
            for (int i = 1; i <= lastCol; i++)
            {
                // AutoFit has already run on every column, so this width is the content width
                // before any wrapping.
                if (worksheet.Columns[i].ColumnWidth > width)
                {
                    worksheet.Columns[i].ColumnWidth = width;
                    worksheet.Columns[i].WrapText = true;
                    worksheet.Columns[i].AutoFit();
                }
                else //this column doesn't need to be resized yet, fit it without wrapping and check again
                {
                    // Turning wrapping off first lets AutoFit measure the unwrapped width; a
                    // column that had wrapped text would otherwise fit too narrow.
                    worksheet.Columns[i].WrapText = false;
                    worksheet.Columns[i].AutoFit();
                    if (worksheet.Columns[i].ColumnWidth > width)
                    {
                        worksheet.Columns[i].ColumnWidth = width;
                        worksheet.Columns[i].WrapText = true;
                        worksheet.Columns[i].AutoFit();
                    }
                    else
                    {
                        // Wrapping is still switched on for narrow columns, so later edits wrap
                        // instead of widening the column.
                        worksheet.Columns[i].WrapText = true;
                    }
                }
            }
        }

        private void AutoFitColumnsWithWrapping(ExcelSheetInfo esi)
        {
            // Callers holding only sheet info always get a cap of 20 character widths.
            AutoFitColumnsWithWrapping(GetWorksheetBySheetId(esi.SheetId), 20);
        }

        private ExcelData GetHeadersAsExcelData(Microsoft.Office.Interop.Excel.Worksheet ws)
        {
            int maxCol = GetLastColumnUsed(ws);
            
            // An empty sheet yields an empty ExcelData that was never sized.
            if (maxCol <= 0)
            {
                return new ExcelData();
            }

            //this row will contain internal names
            Cell rangeBegin = ws.Cells[1, 1];
            //this row will contain external names/ read names
            Cell rangeEnd = ws.Cells[2, maxCol];

            //both header rows
            object[,] rangeValuesOrig = (object[,])ws.get_Range(rangeBegin, rangeEnd).Value2;
            ExcelData ed = new ExcelData();
            ed.SetDataSize(2, maxCol);

            for (int i = 1; i <= maxCol; i++)
            {//Excel coordinates start at 1
                // A column counts only if its row-2 display name is set; its row-1 internal name
                // is copied only then, so a lone internal name is dropped, except in column 1.
                if (rangeValuesOrig[2, i] != null)
                {
                    // Excel indexes from 1 while ExcelData indexes from 0: Excel column 3 goes to
                    // index 2.
                    ed.SetCell(1, i - 1, rangeValuesOrig[2, i]);
                    if (rangeValuesOrig[1, i] != null)
                    {
                        ed.SetCell(0, i - 1, rangeValuesOrig[1, i]);
                    }
                }
                else if (i == 1)
                {//case where the read name for the first column is not present.
                    ed.SetCell(0, 0, rangeValuesOrig[1, 1]);
                }
            }

            return ed;
        }
    }
}

/*
 * Synchronises calibration columns between in-memory grid data and Excel worksheets.
 * ReplaceOrAppendColumnsByHeader first deletes every calibration-named column from the target
 * sheet. It then overwrites sheet columns whose header matches a source column, appends the
 * unmatched source columns on the right, and optionally tidies column widths.
 * ClearCalibrationColumns and DeletePbsCellsLeaveHeaders act on the "Cost Objects" sheet and do
 * nothing when that sheet is absent.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TruePlanningXLBrain;
using TruePlanningXLDomain;
using TruePlanningXLVM;
using TruePlanningXLAddin;
using Microsoft.VisualStudio.Tools.Applications.Runtime;
using Microsoft.Office.Interop.Excel;

namespace TruePlanningXLAddin.Engine
{
    public partial class ExcelEngine
    {
        /// <summary>
        /// Copies each source column into the sheet by header text: matched headers are overwritten
        /// in place and unmatched ones are appended after the last used column.
        /// </summary>
        private void ReplaceOrAppendColumnsByHeader(ExcelSheetInfo esi)
        {
            // The header row index comes from CmdData; anything that is not an integer falls back
            // to 1.
            int sourceRow = 1;
            if (!int.TryParse(esi.CmdData, out sourceRow))
                sourceRow = 1;

            Worksheet sheet = GetWorksheetByType(esi.SheetId, esi.GetSheetName(), true);

            if (sheet == null)
            {
                throw new Exception(String.Format("Worksheet: {0} not found, cannot obtain headers.", esi.SheetId));
            }

            // Only the first two sheet rows are read into a two-row grid, so the later header
            // match can look at grid rows 0 or 1 only.
            int lastColumnUsed = GetLastColumnUsed(sheet);

            Range r = sheet.Cells[1, 1];
            Range r2 = sheet.Cells[2, lastColumnUsed];
            Range xcelRange = sheet.get_Range(r, r2);

            ExcelData ED_target = new ExcelData();
            ED_target.SetDataSize(2, lastColumnUsed);

            object[,] targetArray = xcelRange.Value2 as object[,];


            for (int colNum = 1; colNum <= lastColumnUsed; colNum++)
            {
                // Empty Excel cells come back as null and are left unset; Value2 arrays are
                // 1-based, hence the colNum - 1 shift.
                if (targetArray[1, colNum] != null)
                {
                    ED_target.SetCell(0, colNum - 1, targetArray[1, colNum]);
                }
                if (targetArray[2, colNum] != null)
                {
                    ED_target.SetCell(1, colNum - 1, targetArray[2, colNum]);
                }
            }



            List<int> createList = new List<int>();
            SortedDictionary<int, int> replaceList = new SortedDictionary<int, int>();

            ExcelData ED_source = esi.EData;

            // The list names "Calibration Input B" twice, so the same column index can appear
            // twice in the result.
            List<int> destcolnum = ED_target.GetColNumForHeaders(0, new List<string> { "Calibration Input B", "Calibration Target", "Calibration Input A", "Calibration Input B", "Calibration Value", "Calibration Tolerance", "Calibration Max Tries", "Calibration Results", "Calibration Complete", "Calibration Not Run", "OK", "Failed", "Calibration Started" });

            // GetColNumForHeaders yields -1 for headers that are absent; those are dropped so only
            // real columns are removed.
            destcolnum.RemoveAll(col => col == -1);

            // Removing the same columns from the grid keeps its zero-based indices aligned with
            // the sheet once those columns are deleted below.
            ED_target.RemoveColumns(destcolnum);

            var LastRowUsed = GetLastRowUsed(sheet);

            if (destcolnum.Count > 0)
            {

                // This deletes each removed column from the sheet, from right to left so the
                // positions of the columns still to be deleted stay valid.
                foreach (int delCol in destcolnum.Distinct().OrderByDescending(c => c))
                {
                    // Grid columns are zero-based, so +1 gives the Excel column; the range runs
                    // from row 1 to the last used row.
                    Range r3 = sheet.Cells[1, delCol + 1];
                    Range r4 = sheet.Cells[GetLastRowUsed(sheet), delCol + 1];
                    Range delRange = sheet.get_Range(r3, r4);

                    delRange.Columns.Delete(System.Reflection.Missing.Value);
                }
            }

            // Source and target headers are compared as strings at the same row index sourceRow.
            // The first target match wins, and each source column is keyed once.
            for (int colNum = 0; colNum < ED_source.ColCnt; colNum++)
            {
                object cellValue = ED_source.GetCell(sourceRow, colNum);
                if (cellValue != null)
                {
                    string header = cellValue.ToString();
                    bool found = false;
                    for (int tCol = 0; tCol < ED_target.ColCnt; tCol++)
                    {
                        object cellValue2 = ED_target.GetCell(sourceRow, tCol);
                        if (cellValue2 != null && cellValue2.ToString() == header)
                        {
                            found = true;
                            replaceList.Add(colNum, tCol);
                            break;
                        }
                    }


                    if (!found)
                    {
                        createList.Add(colNum);
                    }
                }
            }



            // SortedDictionary enumerates in ascending source-column order. Each value is written
            // to the same rows 1..RowCnt of the matched sheet column.
            foreach (KeyValuePair<int, int> kvp in replaceList)
            {
                object[,] vals = ED_source.GetSingleColumnArray(kvp.Key);
                ConvertToNumber(ref vals);
                int destCol = kvp.Value + 1;

                r = sheet.Cells[1, destCol];
                r2 = sheet.Cells[ED_source.RowCnt, destCol];
                xcelRange = sheet.get_Range(r, r2);

                xcelRange.set_Value(System.Reflection.Missing.Value, vals);
            }

            // New columns start one past the last used column and advance by one for each appended
            // column.
            int lastColBefore = GetLastColBetter(sheet);
            lastColBefore++;

            foreach (int kvp in createList)
            {
                object[,] vals = ED_source.GetSingleColumnArray(kvp);
                ConvertToNumber(ref vals);

                r = sheet.Cells[1, lastColBefore];

                r2 = sheet.Cells[ED_source.RowCnt, lastColBefore];
                xcelRange = sheet.get_Range(r, r2);

                xcelRange.set_Value(System.Reflection.Missing.Value, vals);

                lastColBefore++;


                // For an appended tolerance column, the cell format gets as many decimals as the
                // first data value shows. Examples: "0.005" gives "0.000", "0,25" gives "0.00",
                // "1E-05" reads "05" to give "0.00000", and "5" gives "0".
                if (vals[0, 0].ToString() == "Calibration Tolerance")
                {
                    string val = vals[1, 0].ToString();
                    int decimalPos = val.IndexOf(".");
                    int numDigits = 0;
                    string numberFormat = "0.";

                    if (decimalPos == -1)
                    {
                        if (val.IndexOf(",") == -1)
                        {
                            if (val.IndexOf("E-") == -1)
                            {
                                numberFormat = "0";
                            }
                            else
                            {
                                // This takes the two characters after "E-" as the exponent; if
                                // they do not parse, numDigits stays 0 and the format is "0.".
                                int.TryParse(val.Substring(val.IndexOf("E-") + 2, 2), out numDigits);
                            }
                        }
                        else
                        {
                            numDigits = val.Length - val.IndexOf(",") - 1;
                        }

                    }
                    else
                    {
                        numDigits = val.Length - val.IndexOf(".") - 1;
                    }

                    for (int i = 0; i < numDigits; i++)
                    {
                        numberFormat += "0";
                    }

                    xcelRange.NumberFormat = numberFormat;
                }
            }

            // Each column up to the last filled cell in row 2 ends up at most 40 wide. Columns
            // that would be wider are capped at 40 and wrapped, so their text flows onto extra
            // lines instead.
            if (myBrain.GetPreferences().AutoFormatColumns)
            {
                sheet.Columns.AutoFit();

                int lastCol = GetLastColInRow(2, sheet);

                for (int col = 1; col <= lastCol; col++)
                {
                    if (sheet.Columns[col].ColumnWidth > 40)
                    {
                        sheet.Columns[col].ColumnWidth = 40;
                        sheet.Columns[col].WrapText = true;
                        sheet.Columns[col].AutoFit();
                    }
                    else
                    {
                        // The column is refit unwrapped first so its natural width is measured
                        // before deciding whether to cap it.
                        sheet.Columns[col].WrapText = false;
                        sheet.Columns[col].AutoFit();
                        if (sheet.Columns[col].ColumnWidth > 40)
                        {
                            sheet.Columns[col].ColumnWidth = 40;
                            sheet.Columns[col].WrapText = true;
                            sheet.Columns[col].AutoFit();
                        }
                        else
                        {
                            sheet.Columns[col].WrapText = true;
                        }
                    }

                }
            }



        }

        /// <summary>
        /// Blanks the values and fill colour below the header of each calibration column on the
        /// Cost Objects sheet, leaving the headers themselves in place.
        /// </summary>
        private void ClearCalibrationColumns()
        {
            var sheet = GetWorksheetByType("Cost Objects", "", false);
            if (sheet == null)
                return;

            var headersEd = GetHeadersAsExcelData(sheet);
            List<int> colNumbers = headersEd.GetColNumForHeaders(0, new List<string> { "Calibration Input B", "Calibration Target", "Calibration Input A", "Calibration Value", "Calibration Tolerance", "Calibration Max Tries", "Calibration Results" });
            foreach (int sourceCol in colNumbers)
            {
                if (sourceCol == -1) continue;
                // Header positions are zero-based while the clear helpers take Excel's one-based
                // column number.
                ClearColumnLeaveHeader(sheet, sourceCol + 1);
                ClearColumnColorLeaveHeader(sheet, sourceCol + 1);
            }
        }

        /// <summary>
        /// Removes the cell contents under the headers on the Cost Objects sheet, if that sheet
        /// exists.
        /// </summary>
        private void DeletePbsCellsLeaveHeaders()
        {
            var sheet = GetWorksheetByType("Cost Objects", "", false);
            if (sheet == null)
                return;

            DeleteSheetCellsLeaveHeaders(sheet);
        }
    }
}

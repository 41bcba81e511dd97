/*
 * Checks worksheets in the active workbook, using the text in cell A1 as a sheet id, and marks
 * repeated entries across sheets. ScanInputViewSheets gets every sheet whose A1 reads "Input View"
 * from GetWorksheetsById and paints in red any cells that share the same row key and column key
 * with a cell on another such sheet. The other two methods hand an ExcelSheetInfo to other
 * lookups: one wraps a single sheet's data in a list for myBrain, and the other sets the id to
 * "Calculator" before reading headers.
 */
using TruePlanningXLDomain;
using Excel = Microsoft.Office.Interop.Excel;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TruePlanningXLBrain;

namespace TruePlanningXLAddin.Engine
{
    public partial class ExcelEngine
    {

        /// <summary>
        /// Row keys are read from column 3, starting at row 3, and column keys from row 2, starting
        /// at column 5. When two sheets share both a row key and a column key, the cell where that
        /// row and column meet is painted red on both sheets. A sheet is only compared with sheets
        /// later in the list, so repeats within a single sheet are never marked.
        /// </summary>
        private void ScanInputViewSheets()
        {
            List<Excel.Worksheet> inputViewSheets = GetWorksheetsById("Input View");

            for (int i = 0; i < inputViewSheets.Count; i++)
            {
                Excel.Worksheet inputViewSheet = inputViewSheets[i];

                if (inputViewSheet.Columns.Count >= 5)
                {
                    if (inputViewSheet.Rows.Count >= 3)
                    {
                        for (int j = 3; j < inputViewSheet.Rows.Count; j++)
                        {
                            // Reading stops at the first empty key cell, so any keys below a gap
                            // are never checked.
                            if (inputViewSheet.Cells[j, 3].Value == null)
                                break;

                            // Value is an object and may hold a number, so it is turned into a
                            // string before comparing. A cell holding an empty string gets past
                            // the null check but is skipped by the test below.
                            string extfild = Convert.ToString(inputViewSheet.Cells[j, 3].Value.ToString());

                            if (extfild != null && extfild != "")
                            {
                                for (int k = 5; k < inputViewSheet.Columns.Count; k++)
                                {
                                    if (inputViewSheet.Cells[2, k].Value == null)
                                        break;

                                    string extfilr = Convert.ToString(inputViewSheet.Cells[2, k].Value.ToString());

                                    if (extfilr != null && extfilr != "")
                                    {
                                        // Because k1 starts at i + 1, each pair of sheets is
                                        // compared once. For example, with three sheets the pairs
                                        // are (0,1), (0,2) and (1,2).
                                        for (int k1 = i + 1; k1 < inputViewSheets.Count; k1++)
                                        {
                                            Excel.Worksheet inputViewSheet1 = inputViewSheets[k1];

                                            if (inputViewSheet1.Columns.Count >= 5)
                                            {
                                                if (inputViewSheet1.Rows.Count >= 3)
                                                {
                                                    for (int j1 = 3; j1 < inputViewSheet1.Rows.Count; j1++)
                                                    {
                                                        if (inputViewSheet1.Cells[j1, 3].Value == null)
                                                            break;

                                                        string extfild1 = Convert.ToString(inputViewSheet1.Cells[j1, 3].Value.ToString());

                                                        if (extfild1 != null && extfild1 != "" && extfild1.Equals(extfild))
                                                        {
                                                            for (int k11 = 5; k11 < inputViewSheet1.Columns.Count; k11++)
                                                            {
                                                                if (inputViewSheet1.Cells[2, k11].Value == null)
                                                                    break;

                                                                string extfilr1 = Convert.ToString(inputViewSheet1.Cells[2, k11].Value.ToString());

                                                                if (extfilr1 != null && extfilr1 != "" && extfilr1.Equals(extfilr))
                                                                {
                                                                    // ColorTranslator.ToOle turns the .NET colour into
                                                                    // the OLE colour number that Excel's Interior.Color
                                                                    // expects.
                                                                    inputViewSheet.Cells[j, k].Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                                                                    inputViewSheet1.Cells[j1, k11].Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                                                                }

                                                            }
                                                        }

                                                    }
                                                }
                                            }
                                        }
                                    }
                                }


                            }

                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the matching sheets in workbook order, or an empty list if none match. It throws
        /// when no workbook is active. A sheet matches only if the string form of A1 is exactly
        /// equal to sheetId, so case matters.
        /// </summary>
        private List<Excel.Worksheet> GetWorksheetsById(string sheetId)
        {
            List<Excel.Worksheet> matchedWorksheets = new List<Excel.Worksheet>();

            if (Globals.ThisAddIn.Application.ActiveWorkbook == null)
            {
                throw new Exception("There are no worksheets available, please ensure there is an open Excel file.");
            }
            else
            {
                foreach (Excel.Worksheet objWorkSheet in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
                {
                    Excel.Range A1 = objWorkSheet.Cells[1, 1];

                    if (A1.Value != null && A1.Value.ToString() == sheetId)
                    {
                        matchedWorksheets.Add(objWorkSheet);
                    }
                }
            }

            return matchedWorksheets;
        }

        private void GetSheetDataByTwoPartSheetId(ExcelSheetInfo esi)
        {
            Excel.Worksheet ws = GetWorksheetByTwoPartSheetId(esi.SheetId, esi.CmdData);

            // All routed through GetSheetData since we might need to do
            // other things with these sheet types in the future.
            List<ExcelData> edList = new List<ExcelData>();
            // The single result is put in a list because SetExcelData takes a list.
            edList.Add(GetSheetData(ws, false));

            myBrain.SetExcelData(edList); // always single element
        }

        private void GetHeadersFromCalculatorSheetsWithId(ExcelSheetInfo esi)
        {
            // This changes the caller's own ExcelSheetInfo, so esi.SheetId is still "Calculator"
            // after the call returns.
            esi.SheetId = "Calculator";
            GetHeadersFromSheetsWithId(esi);
        }

    }
}

/*
 * Finds worksheets in the active workbook by the ID text stored in cell A1, and checks that those
 * IDs are not duplicated. GetWorksheetBySheetId scans the sheets in workbook order and returns the
 * first one whose A1 text matches. ValidateSheetIDs reads A1 and B1 of every sheet. It treats ten
 * IDs as single-instance, and two IDs as compound ones that are also keyed by the B1 value. It
 * then reports a validity flag and the repeated entries to myBrain.
 */
using Microsoft.Office.Interop.Excel;
using System;
using System.Collections.Generic;
using TruePlanningXLBrain;
using IExcel = Microsoft.Office.Interop.Excel;
using IOffice = Microsoft.Office.Core;

namespace TruePlanningXLAddin.Engine
{
    /// <summary>
    /// Class to manipulate the active Excel workbook.
    /// </summary>
    public partial class ExcelEngine
    {
        #region Utility

        /// <summary>
        /// Returns the worksheet with the provided sheet ID.
        /// </summary>
        /// <param name="sheetId"></param>
        /// <returns></returns>
        private Worksheet GetWorksheetBySheetId(string sheetId)
        {
            Worksheet returnSheet = null;

            // With no workbook open this throws instead of returning null, so a null result means
            // only that no sheet's A1 matched.
            if (Globals.ThisAddIn.Application.ActiveWorkbook == null)
            {
                throw new Exception("There are no worksheets available, please ensure there is an open Excel file.");
            }

            foreach (Worksheet worksheet in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
            {
                Range cell = worksheet.Cells[1, 1];

                // Blank A1 cells are skipped, and the match is an exact, case-sensitive comparison
                // of the cell's string form.
                if (cell.Value != null && cell.Value.ToString() == sheetId)
                {
                    returnSheet = worksheet;
                    // Stopping at the first hit means that, when an ID is duplicated, the earliest
                    // sheet in workbook order is returned.
                    break;
                }
            }

            return returnSheet;
        }

        /// <summary>
        /// Ensures sheet IDs are valid.
        /// </summary>
        private void ValidateSheetIDs()
        {
            // The flag starts as true on every run and only a duplicate found below clears it, so
            // an earlier invalid result does not carry over.
            myBrain.SetAreSheetIDsValid(true);
            List<string> sheetIDs = new List<string>();
            List<string> repeatedSheectIDs = new List<string>();
            Dictionary<string, List<string>> compoundSheetIDsAndItsGuids = new Dictionary<string, List<string>>();
            Dictionary<string, List<string>> repeatedCompoundSheetIDsAndItsGuids = new Dictionary<string, List<string>>();
            foreach (Worksheet worksheet in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
            {
                var cell = worksheet.Cells[1, 1];
                var value = cell.Value;
                var cell2 = worksheet.Cells[1, 2];
                var guid = cell2.Value;
                if(value != null)
                {
                    string sheetId = value.ToString();
                    if(sheetId == "Cost Objects" || sheetId == "Project Properties" || sheetId == "Worksheet Sets" || sheetId == "Escalations" || sheetId == "Activities" || sheetId == "Pivot Table Data" || sheetId == "Resources" || sheetId == "Uncertainty Data" || sheetId == "Attributes" || sheetId == "TPXL - Notes")
                    {
                        // For example, with three sheets whose A1 is "Resources", the second and
                        // third each mark the IDs invalid, but "Resources" is recorded in the
                        // repeated list only once.
                        if(sheetIDs.Contains(sheetId))
                        {
                            myBrain.SetAreSheetIDsValid(false);
                            if(!repeatedSheectIDs.Contains(sheetId))
                            {
                                repeatedSheectIDs.Add(sheetId);
                            }
                        }
                        sheetIDs.Add(sheetId);
                    }
                    else if(sheetId == "Calculator" || sheetId == "Temporal Cost Object")
                    {
                        // A compound ID may appear many times if its B1 values differ. Two
                        // "Calculator" sheets with B1 values "a" and "b" stay valid, while a
                        // second "a" marks them invalid and records Calculator with ["a"].
                        if(!compoundSheetIDsAndItsGuids.ContainsKey(sheetId))
                        {
                            compoundSheetIDsAndItsGuids.Add(sheetId, new List<string>());
                            compoundSheetIDsAndItsGuids[sheetId].Add(guid);
                        }
                        else
                        {
                            if(compoundSheetIDsAndItsGuids[sheetId].Contains(guid))
                            {
                                myBrain.SetAreSheetIDsValid(false);

                                if(!repeatedCompoundSheetIDsAndItsGuids.ContainsKey(sheetId))
                                {
                                    repeatedCompoundSheetIDsAndItsGuids.Add(sheetId, new List<string>());
                                }

                                if(!repeatedCompoundSheetIDsAndItsGuids[sheetId].Contains(guid))
                                {
                                    repeatedCompoundSheetIDsAndItsGuids[sheetId].Add(guid);
                                }
                            }
                            else
                            {
                                compoundSheetIDsAndItsGuids[sheetId].Add(guid);
                            }
                        }
                    }
                }
            }
            // Both repeated collections are handed over even when empty, so the results of the
            // previous run are replaced.
            myBrain.SetRepeatedSheetIDs(repeatedSheectIDs);
            myBrain.SetRepeatedCompoundSheetIDs(repeatedCompoundSheetIDsAndItsGuids);
        }

        #endregion
    }
}

using System;
using System.Collections.Generic;
using System.IO;
using TruePlanningXLDAL;
using TruePlanningXLDomain;
using System.Text;
using System.Linq;

namespace TruePlanningXLBrain {
    public partial class Brain : IBrain {
        private static object syncLock = new object();

        /// <summary>
        /// Refreshes myEDList from the workbook first, so the matching below sees the current
        /// sheets rather than a stale list.
        /// </summary>
        private string GetWorksheetName(string worksheetId, string defaultExcelWorksheetName) {
            this.GetMultipleSheetsData("ExcelCmd_GetAllSheetInfo", string.Empty);
            bool worksheetIdIsAnExistingSheetName = false;
            bool worksheetIdMatchesAnExistingWorksheet = false;
            bool worksheetIdIsAmbiguous = false;
            bool worksheetIdIsAnExistingWorksheet = false;
            bool worksheetIdIsAmbiguousWithAnExistingSheetName = false;
            string worksheetName = string.Empty;
            string multiWorksheetName = string.Empty;
            // One pass over every sheet records whether worksheetId appears as a sheet identifier,
            // as a sheet name, or both, and whether those are on the same sheet.
            foreach (ExcelData ed in this.myEDList) {
                if (ed.SheetId == worksheetId) {
                    // A second sheet with the same identifier stops the scan at once and the
                    // method then throws.
                    if (worksheetIdIsAnExistingWorksheet) {
                        // Using an ambiguous Worksheet Id - not Allowed
                        worksheetIdIsAmbiguous = true;
                        break;
                    }
                    worksheetIdIsAnExistingWorksheet = true;
                    multiWorksheetName = ed.SheetName;
                    // The identifier's sheet has a different name, so later results must use
                    // multiWorksheetName rather than worksheetId.
                    if (ed.SheetName != worksheetId) {
                        worksheetIdIsAmbiguousWithAnExistingSheetName = true;
                    }
                }

                if (ed.SheetName == worksheetId) {
                    worksheetIdIsAnExistingSheetName = true;
                    // Some sheet is named after the identifier but carries another identifier;
                    // reusing the name would collide.
                    if (ed.SheetId != worksheetId) {
                        worksheetIdMatchesAnExistingWorksheet = true;
                    }
                }
            }
            // Flag combinations not listed below leave worksheetName empty, and the method returns
            // an empty string.
            if (worksheetIdIsAmbiguous) {
                throw new Exception(string.Format("There are multiple worksheets using the worksheet identifier: {0}. Only one Excel worksheet can use this identifier.", worksheetId));
            }
            else if (!worksheetIdIsAnExistingWorksheet && !worksheetIdIsAnExistingSheetName && !worksheetIdMatchesAnExistingWorksheet
                && !worksheetIdIsAmbiguousWithAnExistingSheetName) {
                // Case 1 - The sheet identifier does not exist in the Excel file and there are no sheets with the sheet identifier as the name.
                // Result - Create Worksheet using default name.
                worksheetName = defaultExcelWorksheetName;
            }
            else if (worksheetIdIsAnExistingWorksheet && worksheetIdIsAnExistingSheetName && !worksheetIdMatchesAnExistingWorksheet && !worksheetIdIsAmbiguousWithAnExistingSheetName) {
                // Case 2 - The sheet identifier exists and the sheet carries the identifier as its name.
                // Result - Do not create a new sheet just use the existing sheet.
                worksheetName = multiWorksheetName;
            }
            else if (worksheetIdIsAnExistingWorksheet && worksheetIdIsAnExistingSheetName && worksheetIdMatchesAnExistingWorksheet && worksheetIdIsAmbiguousWithAnExistingSheetName) {
                // Case 3 - The sheet identifier exists on a sheet with a different name, and another sheet is named after the identifier.
                // Result - Do not create a new sheet just use the sheet carrying the identifier.
                worksheetName = multiWorksheetName;
            }
            else if (!worksheetIdIsAnExistingWorksheet && worksheetIdIsAnExistingSheetName && worksheetIdMatchesAnExistingWorksheet && !worksheetIdIsAmbiguousWithAnExistingSheetName) {
                // Case 4 - A sheet is named after the identifier but uses a different sheet identifier.
                // Result - Create the sheet with a name like <Name>_2 (or some other number that is not currently used)
                worksheetName = SuggestedWorksheetName(this.myEDList, worksheetId);
            }
            else if (worksheetIdIsAnExistingWorksheet && !worksheetIdIsAnExistingSheetName && !worksheetIdMatchesAnExistingWorksheet && worksheetIdIsAmbiguousWithAnExistingSheetName) {
                // Case 5 - The sheet identifier exists on a sheet with a different name.
                // Result - Do not create a new sheet just use the existing sheet.
                worksheetName = multiWorksheetName;
            }
            else if (worksheetIdIsAnExistingWorksheet && worksheetIdIsAnExistingSheetName && !worksheetIdMatchesAnExistingWorksheet && worksheetIdIsAmbiguousWithAnExistingSheetName) {
                // The sheet with the identifier is named differently while another sheet carries
                // the identifier as its name, yet no name clash with another identifier was seen;
                // this mix is rejected.
                throw new Exception(string.Format("There are multiple worksheets using the identifier: {0}. Only one Excel worksheet can use this identifier.", worksheetId));
            }

            return worksheetName;
        }

        /// <summary>
        /// Returns usedWorksheetName if no sheet already has it, ignoring case; otherwise tries
        /// usedWorksheetName_2, _3 up to _999. For "Cost" with "cost" and "Cost_2" present, the
        /// result is "Cost_3".
        /// </summary>
        private string SuggestedWorksheetName(List<ExcelData> edList, string usedWorksheetName) {
            string worksheetName = usedWorksheetName;
            bool nameCollsion = false;


            // Check if usedWorksheetName exists already - return it if not.
            foreach (ExcelData ed in edList) {
                if (String.Compare(ed.SheetName, worksheetName, true) == 0) {
                    nameCollsion = true;
                }
            }
            if (!nameCollsion) {
                return worksheetName;
            }

            // Name collision. Add an index 2 and check.
            for (int i = 2; i < 1000; i++) {
                worksheetName = string.Format("{0}_{1}", usedWorksheetName, i.ToString());
                nameCollsion = false;
                foreach (ExcelData ed in edList) {
                    if (String.Compare(ed.SheetName, worksheetName, true) == 0) {
                        nameCollsion = true;
                    }
                }
                if (!nameCollsion) {
                    break;
                }
            }


            return worksheetName;
        }

        /// <summary>
        /// Overwrites fileName and writes RowCnt rows by ColCnt columns, with every cell in double
        /// quotes. Null and empty cells come out as "". Quotes and commas inside values are not
        /// escaped.
        /// </summary>
        private void DumpExcelDataToCSV(string fileName, ExcelData data) {
            using (StreamWriter sw = new StreamWriter(fileName, false)) {
                for (int row = 0; row < data.RowCnt; row++) {
                    StringBuilder sb = new StringBuilder();
                    for (int col = 0; col < data.ColCnt; col++) {
                        if (sb.Length > 0) {
                            sb.Append(",");
                        }
                        // data.Data must be an object[,] with at least RowCnt rows and ColCnt
                        // columns, zero based; otherwise the cast or the indexing throws.
                        if (data.Data[row, col] != null && !string.IsNullOrEmpty(data.Data[row, col].ToString())) {
                            sb.Append(string.Format("\"{0}\"", data.Data[row, col]));
                        }
                        else {
                            sb.Append("\"\"");
                        }
                    }
                    sw.WriteLine(sb.ToString());
                    sw.Flush();
                }
                sw.Close();
            }
        }

        private List<string> GetActResDataHeaders() {
            return new List<string> {
					"Indent"
					,"Row"
					,"Name"
					,"Cost Object Name"
					,"Activity Name"
					,"Activity Definition Name"
					,"Activity Type"
					,"Resource Header"
					,"Resource Definition Name"
					,"Resource Type"
					,"Estimated Cost"
					,"Labor Requirement"
					,"Start Date"
					,"End Date"
					,"Calculated Start Date"
					,"Calculated End Date"
                  };
        }
        private class PbsE {
            public int Level { get; set; }
            public int Order { get; set; }
            public string COType { get; set; }
            public bool IsParent { get; set; }
        }
        /// <summary>
        /// True only when every listed column in the row holds a non-empty value. An empty cols
        /// list gives true.
        /// </summary>
        private bool DataExistsInGridRowForColumns(object[,] values, int row, List<int> cols) {
            bool dataExists = true;
            for (int j = 0; j < cols.Count(); j++) {
                if (values[row, cols[j]] == null || string.IsNullOrEmpty(values[row, cols[j]].ToString())) {
                    dataExists = false;
                }
            }
            return dataExists;
        }
    }
}

using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Linq;
using System.Globalization;
using System.Text.RegularExpressions;

using TruePlanningXLBrain;
using TruePlanningXLDomain;
using Excel = Microsoft.Office.Interop.Excel;

namespace TruePlanningXLAddin.Engine
{
    public partial class ExcelEngine
    {
        // MGPXL-1 - Adding function that will return an entire column of information
        private void GetSingleColumn(ExcelSheetInfo esi)
        {
            Excel.Worksheet sheetToReturnTo = Globals.ThisAddIn.Application.ActiveSheet;

            try
            {
                var workSheet = this.GetWorksheetByType(esi.SheetId, esi.GetSheetName(), false);
                if (workSheet == null) { throw new Exception(string.Format("Worksheet with Sheet Id of {0} not found. Cannot continue processing.", esi.SheetId)); }
                // A hidden sheet is made visible before it is read, and it stays visible
                // afterwards.
                if (workSheet.Visible != Excel.XlSheetVisibility.xlSheetVisible)
                {
                    workSheet.Visible = Excel.XlSheetVisibility.xlSheetVisible;
                }
                var colNum = Convert.ToInt32(esi.CmdData);
                // Rows 1 through maxRow of the given column are read. The column number comes from
                // CmdData and is 1-based.
                var maxRow = this.GetLastRowInColumn(colNum, workSheet);
                Excel.Range topLeft = workSheet.Cells[1, colNum];
                Excel.Range bottomRight = workSheet.Cells[maxRow, colNum];
                var area = workSheet.Range[topLeft, bottomRight];
                object rawValue = area.Value2;
                object[,] cells = rawValue as object[,];
                if (cells == null)
                {
                    cells = (object[,])Array.CreateInstance(typeof(object), new[] { 1, 1 }, new[] { 1, 1 });
                    cells[1, 1] = rawValue;
                }
                // convert to a zero based array
                Array destinationArray = Array.CreateInstance(typeof(object), cells.GetLength(0), cells.GetLength(1));
                int bytesToCopy = cells.GetLength(0) * cells.GetLength(1);
                Array.Copy(
                    sourceArray: cells,
                    sourceIndex: cells.GetLowerBound(0),
                    destinationArray: destinationArray,
                    destinationIndex: destinationArray.GetLowerBound(0),
                    length: bytesToCopy);

                var ed = new ExcelData();
                // Only the row count is meaningful here. Data is set separately, and one column is
                // always reported.
                ed.SetDataSize(inRow: maxRow, inCol: 1);
                ed.Data = (object[,])destinationArray;
                ed.SheetName = workSheet.Name;
                ed.SheetId = esi.SheetId;
                this.myBrain.SetExcelData(new List<ExcelData> { ed });
            }
            finally
            {
                // Reselect the sheet that was active on entry, even when the lookup or read
                // throws.
                sheetToReturnTo.Select();
            }
        }

        // MGPXL-1 - Adding function that will return the row count of an entire column
        private void GetSingleColumnRowCnt(ExcelSheetInfo esi)
        {
            Excel.Worksheet sheetToReturnTo = Globals.ThisAddIn.Application.ActiveSheet;

            try
            {
                var workSheet = this.GetWorksheetByType(esi.SheetId, esi.GetSheetName(), false);
                if (workSheet == null) { throw new Exception(string.Format("Worksheet with Sheet Id of {0} not found. Cannot continue processing.", esi.SheetId)); }
                if (workSheet.Visible != Excel.XlSheetVisibility.xlSheetVisible)
                {
                    workSheet.Visible = Excel.XlSheetVisibility.xlSheetVisible;
                }
                // The same column lookup as GetSingleColumn, except that only the size is returned
                // and no cell data is read.
                var colNum = Convert.ToInt32(esi.CmdData);
                var maxRow = this.GetLastRowInColumn(colNum, workSheet);

                var ed = new ExcelData();
                ed.SetDataSize(inRow: maxRow, inCol: 1);
                ed.SheetName = workSheet.Name;
                ed.SheetId = esi.SheetId;
                this.myBrain.SetExcelData(new List<ExcelData> { ed });
            }

            finally
            {
                sheetToReturnTo.Select();
            }
        }

        // MGPXL-1 - Adding function that will check to ensure that a particular worksheet is present.
        // This assumes there is exactly one sheet with the designate type.
        private void CheckForSheetId(ExcelSheetInfo esi)
        {
            // Call GetWorksheetByType. If it doesn't find it, then return a null record.
            // This AddIn will look at the null record and use that to decide what to do.
            var ws = this.GetWorksheetByType(esi.SheetId, string.Empty, false);
            if (ws == null)
            {
                // A null list signals that the sheet is absent, and an empty list signals that it
                // is present. Callers tell the two apart.
                this.myBrain.SetExcelData(inData: null);
            }
            else
            {
                this.myBrain.SetExcelData(inData: new List<ExcelData>());
            }
        }

        // MGPXL-1 - Adding function that will check to ensure that a particular worksheet is present.
        // This assumes there is exactly one sheet with the designate type.
        private void CheckForSheetByTwoPartId(ExcelSheetInfo esi)
        {
            try
            {
                // Call GetWorksheetByTwoPartSheetId. If it doesn't find it, then return a null record.
                // This AddIn will look at the null record and use that to decide what to do.
                var ws = this.GetWorksheetByTwoPartSheetId(esi.SheetId, esi.CmdData);
                if (ws == null)
                {
                    this.myBrain.SetExcelData(inData: null);
                }
                else
                {
                    this.myBrain.SetExcelData(inData: new List<ExcelData>());
                }
            }
            catch
            {
                // Any failure during the lookup is reported the same way as a missing sheet.
                this.myBrain.SetExcelData(inData: null);
            }
        }

        // MGPXL-1 - Adding function that will activate a particular worksheet.
        private void ActivateSheetBySheetId(ExcelSheetInfo esi)
        {
            // A null CmdData selects the single-part id lookup. Otherwise CmdData is the second
            // part of the id.
            if (esi.CmdData == null)
            {
                var ws = this.GetWorksheetBySheetId(esi.SheetId);
                ws.Activate();
            }
            else
            {
                var ws = this.GetWorksheetByTwoPartSheetId(esi.SheetId, esi.CmdData);
                ws.Activate();
            }
        }

        // MGPXL-1 - Adding function that will return the header rows of every sheet that has a valid id.
        private void GetHeadersFromAllSheetsWithId(ExcelSheetInfo esi)
        {
            List<ExcelData> returnData = new List<ExcelData>();
            List<string> validIds = this.GetAllSheetIds();

            foreach (Excel.Worksheet sheet in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
            { 
                if (sheet == null) { throw new Exception(string.Format("Worksheet: {0} not found, cannot obtain headers.", esi.SheetId)); }
            
                var maxCol = this.GetLastColumnUsed(sheet);
                if (maxCol > 0)
                {
                    //// The info was valid. Get the row that contains the headers and see if we have a valid one.
                    Excel.Range topLeft = sheet.Cells[1, 1];
                    // Rows 1 and 2 are read: row 1 carries the sheet id and other ids, and row 2
                    // carries the column headers.
                    Excel.Range bottomRight = sheet.Cells[2, maxCol];

                    // Get the range. Need to create a ranges for use within VSTO.
                    // This is how it is done.
                    // Read more here: https://docs.microsoft.com/en-us/visualstudio/vsto/how-to-create-ranges-to-access-excel-cells?view=vs-2017
                    var rangeStart = topLeft;
                    var rangeEnd = bottomRight;
                    var area = sheet.Range[rangeStart, rangeEnd];
                    object[,] cells = area.Value2;

                    // If the first header (identifier) is blank, then skip this sheet!
                    if (cells[1, 1] != null)
                    {
                        var possibleMatchingId = cells[1, 1].ToString();
                        // Only sheets whose first cell matches a known sheet id are returned.
                        if (validIds.Contains(possibleMatchingId))
                        {
                            var ed = new ExcelData();
                            ed.SetDataSize(inRow: 2, inCol: maxCol);
                            for (var j = 1; j <= maxCol; j++)
                            {
                                // A row-1 value is copied only where row 2 has a header. The
                                // exception is column 1, whose id is always kept, so GetCell(0,0)
                                // is never null below.
                                if (cells[2, j] != null)
                                {
                                    ed.SetCell(row: 1, col: j - 1, value: cells[2, j]);
                                    if (cells[1, j] != null)
                                    {
                                        ed.SetCell(row: 0, col: j - 1, value: cells[1, j]);
                                    }
                                }
                                else
                                {
                                    if (j == 1)
                                    {
                                        ed.SetCell(row: 0, col: 0, value: cells[1, 1]);
                                    }
                                }
                            }
                            ed.SheetName = sheet.Name;
                            ed.SheetId = ed.GetCell(0, 0).ToString();
                            // When several sheets share an id, only the first one in workbook
                            // order is kept.
                            if (returnData.Where(z => z.SheetId == ed.SheetId).Count() == 0)
                            {
                                returnData.Add(ed);
                            }
                        }
                    }
                }
            }

            this.myBrain.SetExcelData(returnData);
        }

        // MGPXL-382 - Need to get ALL sheets, each with its sheet name and the id stored in its first cell
        private void GetAllSheetInfo(ExcelSheetInfo esi)
        {
            var returnData = new List<ExcelData>();
            foreach (Excel.Worksheet sheet in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
            {
                if (sheet == null)
                {
                    throw new Exception(string.Format("Worksheet: {0} not found, cannot obtain headers.", esi.SheetId));
                }
                var ed = new ExcelData();
                ed.SheetName = sheet.Name;
                var maxCol = this.GetLastColumnUsed(sheet);
                // A sheet with no used columns is still listed, but with only its name and no id.
                if (maxCol > 0)
                {
                    // The info was valid. Get the cell that contains the identifier.
                    Excel.Range topLeft = sheet.Cells[1, 1];
                    Excel.Range bottomRight = sheet.Cells[1, 1];

                    // Get the range. Need to create a ranges for use within VSTO.
                    // This is how it is done.
                    // Read more here: https://docs.microsoft.com/en-us/visualstudio/vsto/how-to-create-ranges-to-access-excel-cells?view=vs-2017
                    var rangeStart = topLeft;
                    var rangeEnd = bottomRight;
                    var area = sheet.Range[rangeStart, rangeEnd];

                    // If the first header (identifier) is blank, then the sheet id is empty.
                    string sheetId = (area.Value2 == null) ? "" : area.Value2.ToString();
                    ed.SheetId = sheetId;
                }
                returnData.Add(ed);
            }
            this.myBrain.SetExcelData(returnData);
        }

        // MGPXL-627 - Turns screen updating on or off
        private void UpdateScreenUpdating(ExcelSheetInfo esi)
        {
            bool screenVal = false;
            // The comparison ignores case, and any value other than "true" turns updating off.
            // CmdData must not be null.
            if (esi.CmdData.ToUpper() == "TRUE")
            {
                screenVal = true;
            }

            Globals.ThisAddIn.Application.ScreenUpdating = screenVal;
        }

        // MGPXL-630 - Add support for "Generic" sheets
        private void CreateInputViewPbs(ExcelSheetInfo esi)
        {
            // Input-view sheets are handled as generic sheets.
            this.CreateGenericSheetIfNeeded(esi);
        }

        // MGPXL-792
        private void CreateTemporalSheetIfNeeded(ExcelSheetInfo esi)
        {
            this.CreateGenericSheetIfNeeded(esi);
        }

        // MGPXL-624
        // This will take the sheet data for "Cost Objects" and create/name
        // the cells that can be used by the TP File.
        private void NameCells(ExcelSheetInfo esi)
        {
            var namesUsed = new List<string>();
            // The default command is 'Cost Objects'. Just use the cell information passed from the TP File...whatver it is.
            var sheetData = this.GetSheetData("Cost Objects", esi.GetSheetName(), esi.CmdParameters.TextOnly);
            var sheet = this.GetWorksheetByType("Cost Objects", esi.GetSheetName(), false);
            if (sheet == null)
            {
                throw new Exception(string.Format("Unable to find sheet: {0}", esi.GetSheetName()));
            }
            
            // Step 1 - use all the priors. Remove any of these in the list as we will create/recreate them.
            // Must do this otherwise any names not used will remain and there is no way to tell what is in use based
            // apparently on my research!
            var theNameCounter = 1;
            // These are 1-based positions in the workbook's Names collection, matching what
            // Names.Item expects, which is why the counter starts at 1.
            var indexes = new List<int>();
            foreach (Excel.Name theName in Globals.ThisAddIn.Application.ActiveWorkbook.Names)
            {
                // Only names ending in "_TPXL" are removed, using a case-sensitive match, so names
                // the user created are kept.
                if (theName.Name.EndsWith("_TPXL", StringComparison.Ordinal))
                { 
                    indexes.Add(theNameCounter);
                }
                theNameCounter++;
            }
            if (indexes.Count() > 0)
            {
                // Delete from the highest index down, because removing a name shifts the positions
                // of every name after it, and the ascending indexes would then point at the wrong
                // names.
                for (var theIndex = indexes.Count() - 1; theIndex >= 0; theIndex--)
                {
                    Globals.ThisAddIn.Application.ActiveWorkbook.Names.Item(indexes[theIndex]).Delete();
                }
            }

            // Step 2 - Create/Recreate names.
            // Need this to replace any character that is not an alpha-numeric with an underscore.
            var regexAlphaNum = new Regex("[^a-zA-Z0-9]");
            var ROW_COLTYPENOTE = 0;
            var ROW_COLTYPE = 1;
            var ROW_COLHEADER = 2;
            var data = sheetData.Data;
            // The data is zero-based. Columns before index 4 and rows before index 2 hold labels
            // rather than values. Row 0 is the type note, row 1 is the column type, and column 2
            // is the row header.
            for (var colParam = 4; colParam < sheetData.ColCnt; colParam++)
            {
                for (var rowParam = 2; rowParam < sheetData.RowCnt; rowParam++)
                {
                    // A name is created only when the value, its column type and its row header
                    // are all present. The type note is optional.
                    if (data[rowParam, colParam] != null &&  
                        data[ROW_COLTYPE, colParam] != null &&                         
                        data[rowParam, ROW_COLHEADER] != null)
                    {
                        var headerCellVal = data[rowParam, ROW_COLHEADER].ToString();
                        var colTypeCellVal = data[ROW_COLTYPE, colParam].ToString();
                        var colTypeNoteCellVal = string.Empty;
                        if (data[ROW_COLTYPENOTE, colParam] != null)
                        {
                            colTypeNoteCellVal = data[ROW_COLTYPENOTE, colParam].ToString();
                        }

                        // Convert to Excel's 1-based cells. For example, data[2,4] becomes row 3,
                        // column 5, which is cell E3.
                        var xlCol = colParam + 1; // Day Zero indexing on the headers
                        var xlRow = rowParam + 1;

                        // At last, create the unique, named, cell that can be used by the TP File.
                        var newName = string.Empty;
                        var newFormula = string.Empty;
                        // Only cells whose column has a type note get their value rewritten as a
                        // formula. The name then takes the form note_header_type_TPXL; without a
                        // note it is header_type_TPXL.
                        if (!string.IsNullOrEmpty(colTypeNoteCellVal))
                        { 
                            // Capture this cell if it is a number so the number format can be maintained 
                            // so the users don't see the underscore at the end of the name as the decimal.
                            var cellValue = data[rowParam, colParam].ToString();
                            double outValue = 0;
                            if (
                                double.TryParse(
                                    s: cellValue, 
                                    result: out outValue))
                            {
                                // A numeric value is written back as a number rather than text, so
                                // the cell's number format still applies.
                                newFormula = string.Format(CultureInfo.InvariantCulture, "={0}", outValue);
                            }
                            else
                            { 
                                // Nope it isn't a number. 
                                newFormula = string.Format("=\"{0}\"", cellValue.Replace("\"", "\"\""));
                            }

                            newName = string.Format("{0}_{1}_{2}_TPXL", 
                                colTypeNoteCellVal,
                                headerCellVal, 
                                colTypeCellVal);
                        }
                        else
                        {
                            newName = string.Format("{0}_{1}_TPXL", 
                                headerCellVal, 
                                colTypeCellVal);
                        }
                        
                        // Check to make sure we don't start with a number. 
                        var regexStartsWithNum = new Regex("^[0-9]");
                        // Excel names cannot start with a digit, so an "x" is put in front. For
                        // example, "1A_Cost_TPXL" becomes "x1A_Cost_TPXL".
                        if (regexStartsWithNum.Match(newName).Success)
                        {
                            newName = "x" + newName;
                        }

                        // Fix it
                        newName = regexAlphaNum.Replace(newName, "_");
                        // The name that comes back is recorded, so each later name is checked
                        // against every name already assigned in this pass.
                        newName = GenNewCellName(namesUsed, newName);

                        // Name is unique at this point. Save it.
                        namesUsed.Add(newName);

                        Excel.Range xlCell = sheet.Cells[xlRow, xlCol];
                        xlCell.Name = newName;

                        if (!string.IsNullOrEmpty(newFormula))
                        {
                            // Scrub the value to get rid of "," as is for just util commas added to teh numnber.
                            if (!newFormula.StartsWith("=\"", StringComparison.Ordinal))
                            {
                                newFormula = newFormula.Replace(",", "");
                            }
                            xlCell.Formula = newFormula;
                        }
                    }
                }
            } // we now have created all names.
        }

        // Returns the Model Center project name stored in the first cell of the given sheet.
        private void GetModelCenterProjectName(ExcelSheetInfo esi)
        {
            var ws = this.GetworksheetBySheetName(esi.GetSheetName(), false);
            if (ws == null)
            {
                throw new Exception(string.Format("Could not find sheet with Model Center data: {0}", esi.GetSheetName()));
            }

            var modelCenterName = string.Empty;
            Excel.Range projectName = ws.Cells[1,1];
            // A blank first cell gives an empty project name, so exactly one 1x1 result is always
            // returned.
            if (projectName.Value != null)
            {
                modelCenterName = projectName.Value;
            }

            var exData = new ExcelData();
            exData.SetDataSize(1, 1);
            exData.SetCell(0, 0, modelCenterName);
            var exDataList = new List<ExcelData>();
            exDataList.Add(exData);

            this.myBrain.SetExcelData(exDataList);
        }
    }
}

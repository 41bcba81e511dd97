using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.Office.Interop.Excel;

namespace LaunchPadUtility
{
    /// <summary>
    ///     Controls access to Excel files.
    /// </summary>
    public class ExcelAccess : IExcelAccess
    {
        /// <summary>
        ///     Default constructor
        /// </summary>
        public ExcelAccess()
        {
        }

        // Value never actually used, but COM layer does not work without parameter
        private readonly object missing = Missing.Value;
        private const string ItemHeaderCol = "[Item]";
        private const string DescHeaderCol = "[Description]";
        private const string IdHeaderCol = "[Id]";
        private const string HoursHeaderCol = "[Hours]";
        private const string CostOfLaborHeaderCol = "[Cost of Labor]";
        private const string CostOfNonLaborHeaderCol = "[Cost of Non Labor]";
        private const string TotalCostHeaderCol = "[Total Cost]";

        /// <summary>
        ///     A simple example function to verify Excel COM Dll linkage.
        /// </summary>
        /// <returns>Fixed string verifying COM Dll function</returns>
        public string HelloWorld()
        {
            return "Hello world from ExcelAccess";
        }

        /// <summary>
        ///     Store main body data in Excel file in a single worksheet.
        /// </summary>
        /// <param name="dt">main body data</param>
        /// <param name="fileName">name of file to store data in without file name extension</param>
        public void PlayWithExcel(DataTable dt, string fileName)
        {
            Application xlApp = null;
            Workbook newWorkbook = null;
            Worksheet worksheet = null;

            try
            {
                const string outputCaption = "Output";
                var strFileName = fileName;

                // Creates the automation server (as ExcelHandler does; no COM activation by class
                // ID here). The instance must be quit and released on every path.
                xlApp = new Application();

                if (xlApp == null)
                {
                    throw new Exception("Excel COM object not found Excel could not be started");
                }

                // The arguments open the file for writing (ReadOnly false) and ignore a read-only
                // recommendation, so SaveAs below is not blocked by a prompt.
                newWorkbook = xlApp.Workbooks.Open(strFileName, false, false, missing, missing, missing, true, missing,
                    missing, missing, missing, missing, missing, missing, missing);

                for (var i = 0; i < newWorkbook.Worksheets.Count; i++)
                {
                    worksheet = newWorkbook.Worksheets[i + 1];
                    if (string.Compare(worksheet.Name, outputCaption, true) == 0)
                    {
                        xlApp.DisplayAlerts = false;
                        worksheet.Delete();
                        // Must do save here, because can't do 2 things with same worksheet in one Excel Save as
                        // Docs say this shouldn't have to be done, but if not done there is an object aliasing error
                        newWorkbook.Save();
                    }
                }

                // Added with no name, so Excel gives the new sheet its default name, not "Output".
                worksheet = (Worksheet)newWorkbook.Worksheets.Add(missing, missing, missing, missing);

                FillSheet(worksheet, dt, String.Empty);

                // MUST SAVE AS TempName, then save as user name in order to handle Excel's prompting the user
                // to replace the file when the file already exists. The prompt is normally not shown to the user
                var tempFileName = Path.GetTempFileName();
                // GetTempFileName creates the file. Removing it lets SaveAs create the workbook
                // fresh.
                File.Delete(tempFileName);

                newWorkbook.SaveAs(tempFileName,
                    XlFileFormat.xlOpenXMLWorkbook,
                    missing, missing, missing, missing,
                    XlSaveAsAccessMode.xlNoChange,
                    missing, missing, missing, missing, missing);

                newWorkbook.Close(Type.Missing, Type.Missing, Type.Missing);
                Marshal.ReleaseComObject(newWorkbook);
                xlApp.Quit();
                Marshal.ReleaseComObject(xlApp);

                // The target must be deleted before File.Move, which fails if the destination
                // exists.
                File.Delete(strFileName);
                File.Move(tempFileName, strFileName);
            }
            catch (Exception ex)
            {
                // Every catch below closes without saving and then rethrows the original
                // exception, so callers see the first error and the file on disk is left as it was
                // before SaveAs.
                var err = ex.Message;
                if (newWorkbook != null)
                {
                    // false discards unsaved edits, so a partly filled workbook is never written
                    // back.
                    newWorkbook.Close(false, missing, missing);
                    if (newWorkbook != null)
                    {
                        Marshal.ReleaseComObject(newWorkbook);
                        // Force garbage collection that vb.net runtime does for you automagically
                        Marshal.FinalReleaseComObject(newWorkbook);
                    }
                }

                if (xlApp != null)
                {
                    xlApp.Quit();
                    if (xlApp != null)
                    {
                        Marshal.ReleaseComObject(xlApp);
                        // Force garbage collection that vb.net runtime does for you automagically
                        Marshal.FinalReleaseComObject(xlApp);
                    }
                }

                throw;
            }
        }

        /// <summary>
        ///     Store data in an Excel workbook in separate worksheets: main body data, and calculated summary data
        /// </summary>
        /// <param name="dtList">main body data and cost and hour details for staffing compaines</param>
        /// <param name="fileName">name of file to save data in without file name extension</param>
        public void PlayWithExcel(List<DataTable> dtList, string fileName)
        {
            Application xlApp = null;
            Workbook newWorkbook = null;
            Worksheet worksheet = null;

            try
            {
                const string outputCaption = "Output";
                // Verification occurs in proxy layer so fileName extension will be something recognized by Excel
                var strFileName = fileName;

                xlApp = new Application();

                if (xlApp == null)
                {
                    throw new Exception("Excel COM object not found Excel could not be started");
                }

                newWorkbook = xlApp.Workbooks.Open(strFileName, false, false, missing, missing, missing, true, missing,
                    missing, missing, missing, missing, missing, missing, missing);

                // Any existing file should only have one worksheet with data if assume xlPak package file structure
                for (var i = 0; i < newWorkbook.Worksheets.Count; i++)
                {
                    worksheet = newWorkbook.Worksheets[i + 1];
                    if (string.Compare(worksheet.Name, outputCaption, true) == 0)
                    {
                        xlApp.DisplayAlerts = false;
                        worksheet.Delete();
                    }
                }

                // Each table gets its own new, default-named sheet and no cell style.
                foreach (var t in dtList)
                {
                    worksheet = (Worksheet)newWorkbook.Worksheets.Add(missing, missing, missing, missing);

                    FillSheet(worksheet, t, String.Empty);
                }

                // MUST SAVE AS TempName, then save as user name in order to handle Excel's prompting the user
                // to replace the file when the file already exists. The prompt is normally not shown to the user
                var tempFileName = Path.GetTempFileName();
                File.Delete(tempFileName);

                newWorkbook.SaveAs(tempFileName,
                    XlFileFormat.xlOpenXMLWorkbook,
                    missing, missing, missing, missing,
                    XlSaveAsAccessMode.xlNoChange,
                    missing, missing, missing, missing, missing);
                newWorkbook.Close(Type.Missing, Type.Missing, Type.Missing);
                Marshal.ReleaseComObject(newWorkbook);
                xlApp.Quit();
                Marshal.ReleaseComObject(xlApp);

                File.Delete(strFileName);
                File.Move(tempFileName, strFileName);
            }
            catch (Exception ex)
            {
                var err = ex.Message;
                if (newWorkbook != null)
                {
                    newWorkbook.Close(false, missing, missing);
                    if (newWorkbook != null)
                    {
                        Marshal.ReleaseComObject(newWorkbook);
                        // Force garbage collection that vb.net runtime does for you automagically
                        Marshal.FinalReleaseComObject(newWorkbook);
                    }
                }

                if (xlApp != null)
                {
                    xlApp.Quit();
                    if (xlApp != null)
                    {
                        Marshal.ReleaseComObject(xlApp);
                        // Force garbage collection that vb.net runtime does for you automagically
                        Marshal.FinalReleaseComObject(xlApp);
                    }
                }

                throw;
            }
        }

        /// <summary>
        ///     Store data in an Excel workbook in separate worksheets: main body data, and calculated summary data
        /// </summary>
        /// <param name="dtList">main body data and cost and hour details for staffing compaines</param>
        /// <param name="fileName">name of file to save data in without file name extension</param>
        public void PlayWithExcel(SortedDictionary<string, DataTable> dtList, string fileName)
        {
            Application xlApp = null;
            Workbook newWorkbook = null;
            Worksheet worksheet = null;

            try
            {
                var strFileName = fileName;

                xlApp = new Application();

                if (xlApp == null)
                {
                    throw new Exception("Excel COM object not found Excel could not be started");
                }

                // A missing file gets a new one-sheet workbook instead of failing, unlike the
                // GetWBS readers.
                if (FileExists(fileName))
                {
                    newWorkbook = xlApp.Workbooks.Open(strFileName, false, false, missing, missing, missing, true, missing,
                        missing, missing, missing, missing, missing, missing, missing);
                } else
                {
                    newWorkbook = xlApp.Workbooks.Add(XlWBATemplate.xlWBATWorksheet);
                }

                // Excel will not delete a workbook's last sheet. Adding this blank sheet first
                // means every sheet named by a key can be deleted, even if the workbook holds
                // nothing else.
                var newSheet = (Worksheet)newWorkbook.Worksheets.Add(missing, missing, missing, missing);
                // Turned off so that Delete does not raise Excel's confirmation prompt, which
                // would block an unattended run.
                xlApp.DisplayAlerts = false;
                foreach (var kvp in dtList)
                {
                    for (var i = 0; i < newWorkbook.Worksheets.Count; i++)
                    {
                        worksheet = newWorkbook.Worksheets[i + 1];
                        // Sheet names are matched case-insensitively. Only the first match per key
                        // is removed, because of the break.
                        if (string.Compare(worksheet.Name, kvp.Key, true) == 0)
                        {
                            worksheet.Delete();
                            break;
                        }
                    }
                }

                foreach (var kvp in dtList)
                {
                    worksheet = (Worksheet)newWorkbook.Worksheets.Add(missing, missing, missing, missing);
                    // Each key must be a legal, unique sheet name, otherwise setting Name throws.
                    worksheet.Name = kvp.Key;
                    // The key also selects the cell style in FillSheet, so it must be one of the
                    // style keys handled there, or be empty.
                    FillSheet(worksheet, kvp.Value, kvp.Key);
                }

                // Delete empty worksheet that originally added to have an xlsx file
                newSheet.Delete();
                xlApp.DisplayAlerts = true;

                // MUST SAVE AS TempName, then save as user name in order to handle Excel's prompting the user
                // to replace the file when the file already exists. The prompt is normally not shown to the user
                var tempFileName = Path.GetTempFileName();
                File.Delete(tempFileName);

                newWorkbook.SaveAs(tempFileName,
                    XlFileFormat.xlOpenXMLWorkbook,
                    missing, missing, missing, missing,
                    XlSaveAsAccessMode.xlNoChange,
                    missing, missing, missing, missing, missing);
                newWorkbook.Close(Type.Missing, Type.Missing, Type.Missing);
                Marshal.ReleaseComObject(newWorkbook);
                xlApp.Quit();
                Marshal.ReleaseComObject(xlApp);

                File.Delete(strFileName);
                File.Move(tempFileName, strFileName);
            }
            catch (Exception ex)
            {
                var err = ex.Message;
                if (newWorkbook != null)
                {
                    newWorkbook.Close(false, missing, missing);
                    if (newWorkbook != null)
                    {
                        Marshal.ReleaseComObject(newWorkbook);
                        // Force garbage collection that vb.net runtime does for you automagically
                        Marshal.FinalReleaseComObject(newWorkbook);
                    }
                }

                if (xlApp != null)
                {
                    xlApp.Quit();
                    if (xlApp != null)
                    {
                        Marshal.ReleaseComObject(xlApp);
                        // Force garbage collection that vb.net runtime does for you automagically
                        Marshal.FinalReleaseComObject(xlApp);
                    }
                }

                throw;
            }
        }

        /// <summary>
        ///     Copy data into an Excel file.
        /// </summary>
        /// <param name="ws">Worksheet object for data to be inserted into.</param>
        /// <param name="dt">Data to be copied into Excel worksheet</param>
        /// <param name="dataType">Format applied to the data cells; empty for no formatting</param>
        /// <exception cref="Exception">Thrown on bad "dataType"</exception>
        private void FillSheet(Worksheet ws, DataTable dt, string dataType)
        {
            // Row 0 holds column names and rows 1..n hold data, so one Value2 assignment fills the
            // sheet. For 10 rows by 5 columns this writes A1:E11.
            var tableData = new object[dt.Rows.Count + 1, dt.Columns.Count];

            for (var c = 0; c < dt.Columns.Count; c++)
            {
                tableData[0, c] = dt.Columns[c].ColumnName;
            }

            for (var c = 0; c < dt.Columns.Count; c++)
            {
                for (var r = 0; r < dt.Rows.Count; r++)
                {
                    tableData[r + 1, c] = dt.Rows[r].ItemArray[c];
                }
            }

            var topLeft = (Range)ws.Cells[1, 1];
            var bottomRight = (Range)ws.Cells[dt.Rows.Count + 1, dt.Columns.Count];
            var range = ws.get_Range(topLeft, bottomRight);
            range.Value2 = tableData;

            // Formatting
            topLeft = (Range)ws.Cells[2, 3];
            bottomRight = (Range)ws.Cells[dt.Rows.Count + 1, dt.Columns.Count];
            range = ws.get_Range(topLeft, bottomRight);

            switch (dataType)
            {
                case "Percent":
                    range.Style = "Percent";
                    break;
                case "Cost_Labor":
                    range.Style = "Currency";
                    break;
                case "Cost_NonLabor":
                    range.Style = "Currency";
                    break;
                // An empty dataType is what the list and single-table overloads pass, so those
                // sheets get no style.
                case "":
                case "Hours":
                    // Just leave it as a general value
                    break;
                // The data is already in the sheet when this throws, so the caller's catch closes
                // the workbook without saving.
                default:
                    throw new Exception("Invalid Excel format data type");
            }
        }

        /// <summary>
        ///     Check if file exists.
        /// </summary>
        /// <param name="fileName">file to verify the existence of</param>
        /// <returns>true if file exists</returns>
        private bool FileExists(string fileName)
        {
            return File.Exists(fileName);
        }

        /// <summary>
        ///     Extracts data from Excel file for Work Breakdown Structure (WBS).
        /// </summary>
        /// <param name="fileName">name of file to load data in from</param>
        /// <returns>Structured Work Breakdown (WBS) for mapping to 1C Project</returns>
        /// <exception cref="Exception">Thrown on Excel file format or for general Excel issues</exception>
        public SortedDictionary<int, List<string>> GetWBS(string fileName)
        {
            // NOTE a valid ID MUST present on every row for rows 2 through end of the file. Excel # rows can be defined by
            // the highest used cell, not just rows with data. For example if data values are in A2:D46, and E50 has 
            // formatting - Excel will still think there is a row 50 that has data - even though it does not.
            // To avoid this issue, STRONGLY RECOMMENDED that a counter column is used for # of rows in the Excel file
            Application xlApp = null;
            Workbook newWorkbook = null;
            SortedDictionary<int, List<string>> ret = new SortedDictionary<int, List<string>>();

            try
            {
                var strFileName = fileName;

                xlApp = new Application();

                if (xlApp == null)
                {
                    throw new Exception("Excel COM object not found Excel could not be started");
                }

                if (!FileExists(fileName))
                {
                    throw new Exception("WBS file does not exist");
                }

                newWorkbook = xlApp.Workbooks.Open(strFileName, false, false, missing, missing, missing, true, missing,
                    missing, missing, missing, missing, missing, missing, missing);

                // Find the last used row in Column 1
                Worksheet wks = (Worksheet)newWorkbook.ActiveSheet;
                // The row count comes from column 1 only. A row whose first column is blank past
                // the last filled cell is not read.
                var lastUsedRow = GetLastRowInColumn(1, wks);

                // Go to cell A1, then using Ctrl+Shift+Down Arrow key combination to select the range.
                Range topLeft = wks.Cells[1, 1];
                Range bottomRight = wks.Cells[lastUsedRow, 4];
                Range range = wks.Range[topLeft, bottomRight];
                // Value2 returns a 1-based array, so r lines up with the Excel row number
                // directly.
                object[,] data = range.Value2;

                // First for loop uses the first element of data array to be 1 instead of zero (0) to align to Excel rows
                // However note this assumes the source data in Excel is a rectangular matrix
                for (var r = 1; r <= lastUsedRow; r++)
                {
                    List<string> rowData = new List<string>();
                    if (data[r, 1] != null)
                    {
                        rowData.Add(data[r, 1].ToString());
                    }
                    else
                    {
                        rowData.Add(string.Empty);
                    }
                    if (data[r, 2] != null)
                    {
                        rowData.Add(data[r, 2].ToString());
                    }
                    else
                    {
                        rowData.Add(string.Empty);
                    }
                    if (data[r, 3] != null)
                    {
                        rowData.Add(data[r, 3].ToString());
                    }
                    else
                    {
                        rowData.Add(string.Empty);
                    }
                    if (data[r, 4] != null)
                    {
                        rowData.Add(data[r, 4].ToString());
                    }
                    else
                    {
                        rowData.Add(string.Empty);
                    }
                    ret.Add(r, rowData);
                }

                newWorkbook.Close(Type.Missing, Type.Missing, Type.Missing);
                Marshal.ReleaseComObject(newWorkbook);
                xlApp.Quit();
                Marshal.ReleaseComObject(xlApp);
                return ret;
            }
            catch (Exception ex)
            {
                // After closing without saving, the original exception is rethrown unchanged.
                var err = ex.Message;
                if (newWorkbook != null)
                {
                    newWorkbook.Close(false, missing, missing);
                    if (newWorkbook != null)
                    {
                        Marshal.ReleaseComObject(newWorkbook);
                        // Force garbage collection that vb.net runtime does for you automagically
                        Marshal.FinalReleaseComObject(newWorkbook);
                    }
                }

                if (xlApp != null)
                {
                    xlApp.Quit();
                    if (xlApp != null)
                    {
                        Marshal.ReleaseComObject(xlApp);
                        // Force garbage collection that vb.net runtime does for you automagically
                        Marshal.FinalReleaseComObject(xlApp);
                    }
                }

                throw;
            }
        }

        public SortedDictionary<int, List<string>> GetWBSFromQDV(string fileName)
        {
            Application xlApp = null;
            Workbook newWorkbook = null;
            // Entry 0 is a fixed root entry. It is present even when the sheet has no data rows.
            SortedDictionary<int, List<string>> ret = new SortedDictionary<int, List<string>>
            {
                { 0, new List<string>() { "", "WBS", Guid.Empty.ToString() } }
            };

            try
            {
                var strFileName = fileName;

                xlApp = new Application();

                if (xlApp == null)
                {
                    throw new Exception("Excel COM object not found Excel could not be started");
                }

                if (!FileExists(fileName))
                {
                    throw new Exception("WBS file does not exist");
                }

                newWorkbook = xlApp.Workbooks.Open(strFileName, false, false, missing, missing, missing, true, missing,
                    missing, missing, missing, missing, missing, missing, missing);

                // Check if expected worksheet is present in Excel file
                Worksheet condensedBOQWorksheet = null;
                foreach (Worksheet ws in newWorkbook.Worksheets)
                {
                    // The name match is exact and case-sensitive. If several sheets match, the
                    // last one wins.
                    if (ws.Name == "condensed_boq")
                    {
                        condensedBOQWorksheet = ws;
                    }
                }
                if (condensedBOQWorksheet == null)
                {
                    throw new Exception("QDV provided Excel file did not contain expected worksheet");
                }
                condensedBOQWorksheet.Select();

                // Find the last used row in Column 1
                Worksheet wks = condensedBOQWorksheet;
                var lastUsedRow = GetLastRowInColumn(1, wks);
                var lastUsedCol = GetLastColumnInRow(1, wks);

                // Search for columns of interest for item, description, and Ids
                var itemCol = GetColByHeader(ItemHeaderCol, wks, 1);
                var descCol = GetColByHeader(DescHeaderCol, wks, 1);
                var IdCol = GetColByHeader(IdHeaderCol, wks, 1);


                // Go to cell A3, then select the range up to the last used row and column.
                Range topLeft = wks.Cells[3, 1];
                Range bottomRight = wks.Cells[lastUsedRow, lastUsedCol];
                Range range = wks.Range[topLeft, bottomRight];
                object[,] data = range.Value2;

                // There are 2 rows of headers. Just drop those
                // Take the columns we are interested in
                for (var r = 1; r <= (lastUsedRow - 2); r++)
                {
                    List<string> rowData = new List<string>();
                    if (data[r, itemCol] != null)
                    {
                        rowData.Add(data[r, itemCol].ToString().Trim());
                    }
                    else
                    {
                        rowData.Add(null);
                    }
                    if (data[r, descCol] != null)
                    {
                        rowData.Add(data[r, descCol].ToString().Trim());
                    }
                    else
                    {
                        rowData.Add(null);
                    }
                    if (data[r, IdCol] != null)
                    {
                        // The ID is parsed and re-formatted, so every stored ID has the Guid
                        // default text form. Text that is not a GUID throws.
                        rowData.Add(new Guid(data[r, IdCol].ToString().Trim()).ToString());
                    }
                    else if (rowData[0] != null)
                    {
                        throw new Exception("Excel file in *.tpqdv file did not contain a valid ID for a WBS entry");
                    }
                    ret.Add(r, rowData);
                }

                // Closes without saving, since this method only reads.
                newWorkbook.Close(false, Type.Missing, Type.Missing);
                Marshal.ReleaseComObject(newWorkbook);
                xlApp.Quit();
                Marshal.ReleaseComObject(xlApp);
                return ret;
            }
            catch (Exception ex)
            {
                var err = ex.Message;
                if (newWorkbook != null)
                {
                    newWorkbook.Close(false, missing, missing);
                    if (newWorkbook != null)
                    {
                        Marshal.ReleaseComObject(newWorkbook);
                        // Force garbage collection that vb.net runtime does for you automagically
                        Marshal.FinalReleaseComObject(newWorkbook);
                    }
                }

                if (xlApp != null)
                {
                    xlApp.Quit();
                    if (xlApp != null)
                    {
                        Marshal.ReleaseComObject(xlApp);
                        // Force garbage collection that vb.net runtime does for you automagically
                        Marshal.FinalReleaseComObject(xlApp);
                    }
                }

                throw;
            }
        }

        /// <summary>
        ///     Store data for a work breakdown element in QDV Excel file
        /// </summary>
        /// <param name="fileName">Excel file to store the data in</param>
        /// <param name="data">data for 1 work breakdown element of the project</param>
        public void StoreDataInQDVExcel(string fileName, SortedDictionary<Guid, List<string>> data, DataTable fiscalData)
        {

            // NOTE a valid ID MUST present on every row for rows 2 through end of the file. Excel # rows can be defined by
            // the highest used cell, not just rows with data. For example if data values are in A2:D46, and E50 has 
            // formatting - Excel will still think there is a row 50 that has data - even though it does not.
            // To avoid this issue, STRONGLY RECOMMENDED that a counter column is used for # of rows in the Excel file
            Application xlApp = null;
            Workbook newWorkbook = null;

            try
            {
                var strFileName = fileName;

                xlApp = new Application();

                if (xlApp == null)
                {
                    throw new Exception("Excel COM object not found Excel could not be started");
                }

                if (!FileExists(fileName))
                {
                    throw new Exception("WBS file does not exist");
                }

                newWorkbook = xlApp.Workbooks.Open(strFileName, false, false, missing, missing, missing, true, missing,
                    missing, missing, missing, missing, missing, missing, missing);

                // Check if expected worksheet is present in Excel file
                Worksheet condensedBOQWorksheet = null;
                foreach (Worksheet ws in newWorkbook.Worksheets)
                {
                    if (ws.Name == "condensed_boq")
                    {
                        condensedBOQWorksheet = ws;
                    }
                }
                if (condensedBOQWorksheet == null)
                {
                    throw new Exception("QDV provided Excel file did not contain expected worksheet");
                }
                condensedBOQWorksheet.Select();

                // Find the last used row in Column 1
                Worksheet wks = condensedBOQWorksheet;
                var lastUsedRow = GetLastRowInColumn(1, wks);
                var lastUsedCol = GetLastColumnInRow(1, wks);

                // Search for columns of interest for Id, experience hours, cost of labor, cost of non-labor, total cost
                var colIdCol = GetColByHeader(IdHeaderCol, wks, 1);
                var hoursCol = GetColByHeader(HoursHeaderCol, wks, 1);
                var laborCol = GetColByHeader(CostOfLaborHeaderCol, wks, 1);
                var nonLaborCol = GetColByHeader(CostOfNonLaborHeaderCol, wks, 1);
                var totalCol = GetColByHeader(TotalCostHeaderCol, wks, 1);

                var cHours = 0;
                var cLabor = 1;
                var cNonLabor = 2;
                var cTotal = 3;

                // Read the Id column of the raw data in the Excel file
                Range topLeft = wks.Cells[3, colIdCol];
                Range bottomRight = wks.Cells[lastUsedRow, colIdCol];
                Range range = wks.Range[topLeft, bottomRight];
                object[,] rangeData = range.Value2;

                // Model column offsets 
                // gGuid to row in Excel       0
                // row in Excel                1

                // create map of guids to Excel row numbers (sequential ordering by row within Excel file
                SortedDictionary<Guid, int> guidToExcelRow = new SortedDictionary<Guid, int>();
                // Copy row data (with data to add to report) into another array
                for (int i = 1; i <= lastUsedRow - 2; i++)
                {
                    // Array index i is Excel row i + 2, because the range read starts at row 3.
                    // For example, i = 1 maps to row 3 and i = 10 maps to row 12.
                    guidToExcelRow.Add(new Guid(rangeData[i, 1].ToString()), i + 2);
                }

                // Create empty matrix for passing data to Excel of correct dimension (matching # rows with Guids in last row of data in row processed above
                object[,] newData = new object[lastUsedRow - 2, totalCol - hoursCol + 1];

                // Copy data for adding from passed array to row data
                foreach (var guidRow in guidToExcelRow)
                {
                    // Undoes the +2 above. Excel row 3 gives index 0, and row 12 gives index 9.
                    var iNewData = (Convert.ToInt32(guidRow.Value) - 3); // -3 converts from Excel row to C# zero based array
                    // An ID with no entry in data gets nulls, so that row's four cells are cleared
                    // by the block write below.
                    if (!data.ContainsKey(guidRow.Key))
                    {
                        newData[iNewData, cHours] = null;
                        newData[iNewData, cLabor] = null;
                        newData[iNewData, cNonLabor] = null;
                        newData[iNewData, cTotal] = null;

                    }
                    else
                    {
                        // Each list in data is read as [hours, labor, non-labor, total]. Each
                        // element must convert to double, or the whole store fails.
                        newData[iNewData, cHours] = Convert.ToDouble(data[guidRow.Key][0]);
                        newData[iNewData, cLabor] = Convert.ToDouble(data[guidRow.Key][1]);
                        newData[iNewData, cNonLabor] = Convert.ToDouble(data[guidRow.Key][2]);
                        newData[iNewData, cTotal] = Convert.ToDouble(data[guidRow.Key][3]);
                    }

                }

                // Select the range from the hours column to the total cost column.
                topLeft = wks.Cells[3, hoursCol];
                bottomRight = wks.Cells[lastUsedRow, totalCol];
                range = wks.Range[topLeft, bottomRight];
                // this matrix write could also read the retrieved data above and write it again to verify
                // that data is getting passed to/from C#/Excel
                range.Value2 = newData;

                if (fiscalData != null)
                {
                    SortedDictionary<string, int> fiscalExcelCol = new SortedDictionary<string, int>();
                    // process header row
                    SortedDictionary<string, int> fiscalColMap = new SortedDictionary<string, int>();
                    int iCount = 0;
                    foreach (DataColumn dataCol in fiscalData.Columns)
                    {
                        // Captions are wrapped in brackets so they compare against row-1 headers
                        // written in the same form as the constants above.
                        string colName = "[" + dataCol.Caption + "]";
                        // Add throws if two fiscal columns share a caption.
                        fiscalColMap.Add(colName, iCount);
                        iCount++;

                        // Only captions containing "FY" become columns, and only when no such
                        // header already exists. A header that is already present never enters
                        // fiscalExcelCol, so its cells are not written below.
                        if (colName.Contains("FY"))
                        {
                            // only add header if it does not already exist
                            if (GetColByHeader(colName, wks, 1) == 0)
                            {
                                // Each new column goes just right of the last used cell in row 1,
                                // so several new FY captions end up side by side in column order.
                                var newCol = GetLastColumnInRow(1, wks) + 1;
                                topLeft = wks.Cells[1, newCol];
                                bottomRight = wks.Cells[1, newCol];
                                range = wks.Range[topLeft, bottomRight];
                                range.Value2 = colName; // Name of column in left justify

                                fiscalExcelCol.Add(dataCol.Caption, newCol);
                            }
                        }
                    }
                    // Note the first 0 row is always ignored as it is just formatting header
                    // rows skipped in fiscal data as well, but row 0 is just not ignored as it is formatting headers, and
                    // row 1 is formatting hours, labor, non labor, and total for zero rows
                    var lastFiscalCol = fiscalExcelCol.Count();

                    // Fiscal rows go to Excel from row 3 on. The first DataRow is skipped, so
                    // DataRow k (k >= 1) lands on row k + 2, which matches the row order of the
                    // IDs above.
                    var rowCol = 3;
                    bool skipFirst = true;
                    foreach (DataRow dataRow in fiscalData.Rows)
                    {
                        if (skipFirst == true)
                        {
                            skipFirst = false;
                        }
                        else
                        {
                            // newRow is sized but values are written one cell at a time below.
                            object[,] newRow = new object[1, lastFiscalCol];
                            foreach (var fYCol in fiscalExcelCol)
                            {
                                // Throws on DBNull or non-numeric text, which abandons the save.
                                double val = Convert.ToDouble(dataRow[fYCol.Key]);

                                topLeft = wks.Cells[rowCol, fYCol.Value];
                                bottomRight = wks.Cells[rowCol, fYCol.Value];
                                range = wks.Range[topLeft, bottomRight];
                                range.Value2 = val; // Assume it is always a number in general format
                            }

                            rowCol++;
                        }

                    }
                }

                // GetTempFileName creates an empty file. Deleting it lets SaveAs write a fresh
                // workbook at that path without Excel asking to replace it.
                var tempFileName = Path.GetTempFileName();
                File.Delete(tempFileName);

                // Ideally would use Application.DefaultSaveFormat, but it does not work as of Excel 2019
                //  - returns xlsx file format, but does not store user data
                newWorkbook.SaveAs(tempFileName,
                    XlFileFormat.xlOpenXMLWorkbook,
                    missing, missing, missing, missing,
                    XlSaveAsAccessMode.xlNoChange,
                    missing, missing, missing, missing, missing);
                newWorkbook.Close(Type.Missing, Type.Missing, Type.Missing);
                Marshal.ReleaseComObject(newWorkbook);
                xlApp.Quit();
                Marshal.ReleaseComObject(xlApp);

                // The original is deleted first because File.Move throws when the destination
                // already exists.
                File.Delete(strFileName);
                File.Move(tempFileName, strFileName);
            }
            catch (Exception ex)
            {
                var err = ex.Message;
                if (newWorkbook != null)
                {
                    newWorkbook.Close(false, missing, missing);
                    if (newWorkbook != null)
                    {
                        Marshal.ReleaseComObject(newWorkbook);
                        // Force garbage collection that vb.net runtime does for you automagically
                        Marshal.FinalReleaseComObject(newWorkbook);
                    }
                }

                if (xlApp != null)
                {
                    xlApp.Quit();
                    if (xlApp != null)
                    {
                        Marshal.ReleaseComObject(xlApp);
                        // Force garbage collection that vb.net runtime does for you automagically
                        Marshal.FinalReleaseComObject(xlApp);
                    }
                }

                throw;
            }
        }


        /// <summary>
        ///     Find last used row in an Excel file given a column to check for data in the last row of.
        /// </summary>
        /// <param name="columnId">Column ID to check for last used row number</param>
        /// <param name="s">Worksheet object to search in</param>
        /// <returns></returns>
        public static int GetLastRowInColumn(int columnId, Worksheet s)
        {
            Worksheet current = s;
            s.Select();

            var range = s.Rows.Count;
            // Moves up from the sheet's bottom row to the last non-empty cell in the column. An
            // empty column yields row 1, the same as a column whose only value is in row 1.
            int ret = s.Cells[range, columnId].End(XlDirection.xlUp).Row;

            current.Select();
            return ret;
        }

        /// <summary>
        ///     Find last used column in an Excel file given a row to check for data in the last column of
        /// </summary>
        /// <param name="rowId">Row ID to check for last used column name</param>
        /// <param name="s">Worksheet object to search on</param>
        /// <returns></returns>
        public static int GetLastColumnInRow(int rowId, Worksheet s)
        {
            Worksheet current = s;
            s.Select();

            var range = s.Columns.Count;
            // Moves left from the sheet's last column in the given row. An empty row yields column
            // 1.
            int ret = s.Cells[rowId, range].End(XlDirection.xlToLeft).Column;

            current.Select();
            return ret;
        }

        /// <summary>
        ///     Get column number for a given row which has a header value in it
        /// </summary>
        /// <param name="value">string to search for in the header row</param>
        /// <param name="w">worksheet in Excel that should be searched only</param>
        /// <param name="rowId">row number to search for header</param>
        /// <returns>0 is not found, otherwise return cell index with column</returns>
        public int GetColByHeader(string value, Worksheet w, int rowId)
        {
            // Get row to search for header row
            var colLen = GetLastColumnInRow(rowId, w);

            // Select the header row from column 1 to the last used column.
            Range topLeft = w.Cells[rowId, 1];
            Range bottomRight = w.Cells[rowId, colLen];
            Range range = w.Range[topLeft, bottomRight];
            object[,] rangeData = range.Value2;
            var ret = 0;
            for (var c = 1; c <= colLen; c++)
            {
                // Every header cell from column 1 to the last used column must be non-empty, or
                // ToString throws. The comparison is exact and case-sensitive. If a header
                // repeats, the rightmost match wins.
                if (rangeData[1, c].ToString() == value)
                {
                    ret = c;
                }
            }

            // 0 means not found. Callers that index with this value need the header to exist,
            // because column 0 is outside the 1-based arrays Excel returns.
            return ret;
        }
    }
}

/*
 * Reads and writes Excel workbooks through the Office COM interop. The PlayWithExcel overloads,
 * GetWBS, GetWBSFromQDV and StoreDataInQDVExcel each start their own Excel.Application, open or
 * create a workbook, and move cell blocks as 1-based two-dimensional object arrays through
 * Range.Value2. They then close the workbook, quit Excel and release the COM objects; on any
 * exception they log the error, close without saving, quit, release and rethrow. The writing
 * methods save to a fresh temporary path and then replace the original file with it. FillSheet,
 * GetLastRowInColumn, GetLastColumnInRow and GetColByHeader are shared helpers for placing tables
 * and finding a sheet's bounds and header columns.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

using Excel = Microsoft.Office.Interop.Excel;
using System.Reflection;


using LaunchPadUtility;
using LaunchPadUtility.XMLSchemaV1_4;

namespace EMViewerLib.DAL
{
    /// <summary>
    /// Keeps no Excel objects between calls: every workbook method creates and disposes its own
    /// application and workbook, so the log and the fixed header texts are the only state the
    /// methods share.
    /// </summary>
    public class ExcelAccess : IExcelAccess
    {
        /// <summary>
        /// Passed for each optional COM parameter that should keep Excel's default.
        /// </summary>
        private object missing = System.Reflection.Missing.Value;
        #region Fields
        /// <summary>
        /// Receives the full exception text from every catch block before the COM cleanup and the
        /// rethrow.
        /// </summary>
        private EMViewerLib.Domain.IEMVLog myLog;
        /// <summary>
        /// Header texts, brackets included, as they appear in row 1 of the condensed_boq sheet;
        /// GetColByHeader matches them exactly and case-sensitively.
        /// </summary>
        private const string ItemHeaderCol = "[Item]";
        private const string DescHeaderCol = "[Description]";
        private const string IdHeaderCol = "[Id]";
        private const string HoursHeaderCol = "[Hours]";
        private const string CostOfLaborHeaderCol = "[Cost of Labor]";
        private const string CostOfNonLaborHeaderCol = "[Cost of Non Labor]";
        private const string TotalCostHeaderCol = "[Total Cost]";
        #endregion

        /// <summary>
        /// Creates a new Excel Access Object
        /// </summary>
        /// <param name="log">EMVLog file to store this classes events</param>
        public ExcelAccess(EMViewerLib.Domain.IEMVLog log)
        {
            // Not checked for null; a null log only surfaces when a catch block calls AddMessage.
            myLog = log;
        }

        /// <summary>
        /// Returns a constant string and touches no Excel state.
        /// </summary>
        public string HelloWorld()
        {
            return "Hello world from ExcelAccess";
        }

        /// <summary>
        /// Writes a datatable to a specfied excel output
        /// </summary>
        /// <param name="dt"></param>
        public void PlayWithExcel(DataTable dt, string fileName)
        {
            // Declared outside the try so the catch block can close and release whichever of them
            // had been created before the failure.
            Excel.Application xlApp = null;
            Excel.Workbook xlWorkbook = null;
            Excel.Worksheet xlWorksheet = null;

            try
            {
                string oName = "Output";
                string oFilename = fileName;
                xlApp = new Excel.Application();
                if (xlApp == null)
                    throw new Exception("Excel COM object not found Excel could not be started");
                // Opens an existing workbook without updating links, not read-only, ignoring any
                // read-only recommendation; this overload has no fallback to a new workbook, so
                // the file must exist.
                xlWorkbook = xlApp.Workbooks.Open(oFilename, false, false, missing, missing, missing, true, missing, missing, missing, missing, missing, missing, missing, missing);

                // ensure output worksheet is removed
                for (int i = 0; i < xlWorkbook.Worksheets.Count; i++)
                {
                    // Worksheets is 1-based, hence i + 1; the name comparison ignores case, so
                    // "output" or "OUTPUT" also match.
                    xlWorksheet = (Excel.Worksheet)xlWorkbook.Worksheets[i + 1];
                    if (string.Compare(xlWorksheet.Name, oName, true) == 0)
                    {
                        xlWorksheet.Delete();
                        // Each deletion is saved to the original file at once, before any new data
                        // is written.
                        xlWorkbook.Save();
                    }
                }

                // add Output worksheet
                xlWorksheet = (Excel.Worksheet)xlWorkbook.Worksheets.Add(Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                // The empty data type makes FillSheet apply no number style; the added sheet is
                // not renamed, so it keeps the name Excel gives it.
                FillSheet(xlWorksheet, dt, string.Empty);

                // write and save all data
                string newFileName = Path.GetTempFileName();
                // this opens the file and removes it
                File.Delete(newFileName);
                // Saves in the .xlsx Open XML format to the temporary path, which GetTempFileName
                // created and the delete just above emptied so SaveAs finds no file there.
                xlWorkbook.SaveAs(newFileName, Excel.XlFileFormat.xlOpenXMLWorkbook, missing, missing, missing, missing, Excel.XlSaveAsAccessMode.xlNoChange, missing, missing, missing, missing, missing);

                // The workbook was just saved under the temporary name, so closing with default
                // arguments leaves nothing pending.
                xlWorkbook.Close(Type.Missing, Type.Missing, Type.Missing);
                Marshal.ReleaseComObject(xlWorkbook);
                xlApp.Quit();
                Marshal.ReleaseComObject(xlApp);
                // The original is replaced only after Excel has quit; it is deleted first because
                // File.Move does not overwrite an existing destination.
                File.Delete(oFilename);
                File.Move(newFileName, oFilename);
            }
            catch (Exception e)
            {
                string msg = e.Message;
                // ToString keeps the exception type and stack trace in the log, not just the
                // message.
                myLog.AddMessage(e.ToString());
                if (xlWorkbook != null)
                {
                    // Discards unsaved changes; a deletion already saved inside the loop stays in
                    // the file on disk.
                    xlWorkbook.Close(false, missing, missing);
                    if (xlWorkbook != null)
                    {
                        Marshal.ReleaseComObject(xlWorkbook);
                        Marshal.FinalReleaseComObject(xlWorkbook);
                    }
                }
                if (xlApp != null)
                {
                    xlApp.Quit();
                    if (xlApp != null)
                    {
                        Marshal.ReleaseComObject(xlApp);
                        Marshal.FinalReleaseComObject(xlApp);
                    }
                }

                // Rethrows the original exception with its stack trace once Excel has been shut
                // down.
                throw;
            }
        }


        /// <summary>
        /// Writes a list of datatables to excel output
        /// </summary>
        /// <param name="dt"></param>
        public void PlayWithExcel(List<DataTable> dtList, string fileName)
        {
            Excel.Application xlApp = null;
            Excel.Workbook xlWorkbook = null;
            Excel.Worksheet xlWorksheet = null;

            try
            {
                string oName = "Output";
                string oFilename = fileName;

                xlApp = new Excel.Application();
                if (xlApp == null)
                    throw new Exception("Excel COM object not found Excel could not be started");
                xlWorkbook = xlApp.Workbooks.Open(oFilename, false, false, missing, missing, missing, true, missing, missing, missing, missing, missing, missing, missing, missing);

                // ensure output worksheet is removed
                for (int i = 0; i < xlWorkbook.Worksheets.Count; i++)
                {
                    xlWorksheet = (Excel.Worksheet)xlWorkbook.Worksheets[i + 1];
                    if (string.Compare(xlWorksheet.Name, oName, true) == 0)
                    {
                        // Unlike the single-table overload, the deletion is not saved here; it
                        // reaches disk only through the final SaveAs.
                        xlWorksheet.Delete();
                    }
                }

                // Each table gets its own new sheet; Add with no position inserts before the
                // active sheet and activates the new one, so the last table in the list ends up
                // leftmost.
                foreach (var dt in dtList)
                {
                    // add Output worksheet
                    xlWorksheet = (Excel.Worksheet)xlWorkbook.Worksheets.Add(Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                    FillSheet(xlWorksheet, dt, string.Empty);

                }

                // write and save all data
                string newFileName = Path.GetTempFileName();
                // this opens the file and removes it
                File.Delete(newFileName);
                // Same replace-by-temporary-file sequence as the single-table overload.
                xlWorkbook.SaveAs(newFileName, Excel.XlFileFormat.xlOpenXMLWorkbook, missing, missing, missing, missing, Excel.XlSaveAsAccessMode.xlNoChange, missing, missing, missing, missing, missing);

                xlWorkbook.Close(Type.Missing, Type.Missing, Type.Missing);
                Marshal.ReleaseComObject(xlWorkbook);
                xlApp.Quit();
                Marshal.ReleaseComObject(xlApp);
                File.Delete(oFilename);
                // The original file is swapped for the saved copy only after Excel has been shut
                // down and released.
                File.Move(newFileName, oFilename);
            }
            catch (Exception e)
            {
                string msg = e.Message;
                myLog.AddMessage(e.ToString());
                if (xlWorkbook != null)
                {
                    xlWorkbook.Close(false, missing, missing);
                    if (xlWorkbook != null)
                    {
                        Marshal.ReleaseComObject(xlWorkbook);
                        Marshal.FinalReleaseComObject(xlWorkbook);
                    }
                }
                if (xlApp != null)
                {
                    xlApp.Quit();
                    if (xlApp != null)
                    {
                        Marshal.ReleaseComObject(xlApp);
                        Marshal.FinalReleaseComObject(xlApp);
                    }
                }

                throw;
            }
        }

        /// <summary>
        /// Wrtie multiple datatables to Excel with sheetname as key
        /// </summary>
        /// <param name="dt"></param>
        public void PlayWithExcel(SortedDictionary<string, DataTable> dtList, string fileName)
        {
            // The COM references start as null so the catch block can tell which objects exist;
            // when fileName is missing, a new one-sheet workbook is created instead of opened.
            Excel.Application xlApp = null;
            Excel.Workbook xlWorkbook = null;
            Excel.Worksheet xlWorksheet = null;

            try
            {
                string oFilename = fileName;

                xlApp = new Excel.Application();
                if (xlApp == null)
                    throw new Exception("Excel COM object not found Excel could not be started");

                // retrieve existing workbook file (if one exists) else retrieve a new one
                if (FileExists(fileName))
                    xlWorkbook = xlApp.Workbooks.Open(oFilename, false, false, missing, missing, missing, true, missing, missing, missing, missing, missing, missing, missing, missing);
                else
                    xlWorkbook = xlApp.Workbooks.Add(Excel.XlWBATemplate.xlWBATWorksheet);


                // create new worksheet to a) replace last observation, b) prohibit beginning with previous data
                // temp holder from existing opening file
                Excel.Worksheet tempWorksheet = null;

                // A scratch sheet is added first so the workbook never drops to zero sheets while
                // the keyed sheets are deleted, because Excel refuses to delete the last remaining
                // sheet.
                tempWorksheet = (Excel.Worksheet)xlWorkbook.Worksheets.Add(Type.Missing, Type.Missing, Type.Missing, Type.Missing);

                // Suppresses the confirmation prompt that Worksheet.Delete would otherwise raise,
                // so the deletions run unattended; alerts are turned back on after the scratch
                // sheet is gone.
                xlApp.DisplayAlerts = false;

                // delete worksheets 
                foreach (var dt in dtList)
                {
                    // For each key, deletes at most one sheet whose name matches
                    // case-insensitively; the break stops the scan right after a deletion, so the
                    // shifted indices are never used.
                    for (int i = 0; i < xlWorkbook.Worksheets.Count; i++)
                    {
                        xlWorksheet = (Excel.Worksheet)xlWorkbook.Worksheets[i + 1];
                        if (string.Compare(xlWorksheet.Name, dt.Key, true) == 0)
                        {
                            xlWorksheet.Delete();
                            break;
                        }
                    }
                }

                // The scratch sheet is removed while alerts are still off, which is why it comes
                // before alerts are restored.
                tempWorksheet.Delete();
                xlApp.DisplayAlerts = true;

                foreach (var dt in dtList)
                {
                    // add most recent worksheet
                    xlWorksheet = (Excel.Worksheet)xlWorkbook.Worksheets.Add(Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                    // Each key is both the sheet name and FillSheet's data type, so a key other
                    // than Percent, Hours, Cost_Labor or Cost_NonLabor makes FillSheet throw;
                    // Excel also rejects names it cannot use for a sheet.
                    xlWorksheet.Name = dt.Key;
                    FillSheet(xlWorksheet, dt.Value, dt.Key);

                }

                // write and save all changes
                string newFileName = Path.GetTempFileName();

                // this opens the file and removes it
                File.Delete(newFileName);
                xlWorkbook.SaveAs(newFileName, Excel.XlFileFormat.xlOpenXMLWorkbook, missing, missing, missing, missing, Excel.XlSaveAsAccessMode.xlNoChange, missing, missing, missing, missing, missing);

                xlWorkbook.Close(Type.Missing, Type.Missing, Type.Missing);
                Marshal.ReleaseComObject(xlWorkbook);
                xlApp.Quit();
                Marshal.ReleaseComObject(xlApp);
                // For a workbook that was created new, File.Delete on the missing path does
                // nothing and File.Move simply places the saved copy.
                File.Delete(fileName);
                File.Move(newFileName, fileName);
            }
            catch (Exception e)
            {
                string msg = e.Message;
                myLog.AddMessage(e.ToString());
                if (xlWorkbook != null)
                {
                    xlWorkbook.Close(false, missing, missing);
                    if (xlWorkbook != null)
                    {
                        Marshal.ReleaseComObject(xlWorkbook);
                        Marshal.FinalReleaseComObject(xlWorkbook);
                    }
                }
                if (xlApp != null)
                {
                    xlApp.Quit();
                    if (xlApp != null)
                    {
                        Marshal.ReleaseComObject(xlApp);
                        Marshal.FinalReleaseComObject(xlApp);
                    }
                }

                throw;
            }
        }

        /// <summary>
        /// Fills defined worksheet templates with datatables based on data type.
        /// </summary>
        /// <param name="dt"></param>
        /// <param name="dataType"></param>
        private void FillSheet(Excel.Worksheet ws, DataTable dt, string dataType)
        {
            // fill table
            object[,] val = new object[dt.Rows.Count + 1, dt.Columns.Count];

            // column headings
            for (int i = 0; i < dt.Columns.Count; i++)
            {
                // Row 0 of this 0-based array holds the column names; written into a range
                // starting at A1 it lands in sheet row 1, so data begins at sheet row 2.
                val[0, i] = dt.Columns[i].ColumnName;
            }

            // data
            for (int ic = 0; ic < dt.Columns.Count; ic++)
            {
                // Fills column by column; table cell (ir, ic) goes to array row ir + 1, just below
                // the headers.
                for (int ir = 0; ir < dt.Rows.Count; ir++)
                {
                    val[ir + 1, ic] = dt.Rows[ir].ItemArray[ic];
                }
            }


            Excel.Range c1 = (Excel.Range)ws.Cells[1, 1];
            // The range matches the array size exactly, e.g. 4 rows and 3 columns give A1:C5 for a
            // 5 by 3 array, so one COM call writes every cell; a table with no columns yields
            // column index 0, which Excel rejects.
            Excel.Range c2 = (Excel.Range)ws.Cells[dt.Rows.Count + 1, dt.Columns.Count];
            Excel.Range range = ws.Range[c1, c2];
            range.Value2 = val;

            // formatting from data type param
            c1 = (Excel.Range)ws.Cells[2, 3];
            // The style range starts at row 2, column 3, leaving the header row and the first two
            // columns unstyled; with 4 rows and 5 columns it covers C2:E5.
            c2 = (Excel.Range)ws.Cells[dt.Rows.Count + 1, dt.Columns.Count];
            range = ws.Range[c1, c2];
            // Percent applies Excel's built-in Percent style, both cost types apply Currency, and
            // Hours or the empty string keep the default; any other string throws after the data
            // is already in the sheet.
            switch (dataType)
            {
                case "Percent":
                    range.Style = "Percent";
                    break;
                case "Hours":
                case "":
                    break;
                case "Cost_Labor":
                    range.Style = "Currency";
                    break;
                case "Cost_NonLabor":
                    range.Style = "Currency";
                    break;
                default:
                    throw new Exception("Invalid Excel format data type");
            }
        }

        private bool FileExists(string fileName)
        {
            // File.Exists returns false rather than throwing for a null, empty or inaccessible
            // path.
            return File.Exists(fileName);
        }

        /// <summary>
        /// This method returns a list of Dictionaries from the provided WBS file
        /// in the format of:
        /// - KeyId:string
        /// - Name:string
        /// - Some other property with Type name:Type value pairs  = WbsAttribute (a class that contains the value, and the type)
        /// 
        /// 
        /// if 'config_type' string is contained in the WBS file the first entry will be that and the value, not and
        /// the second row will have a 'config_value' and the 'config_id', if the 'config_type' string does not exist
        /// there will not be a 'config_id'
        /// 
        /// This method expects the file to have a 'WBS' named worksheet (case sensitive).
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        /// 
        public List<Dictionary<string, WbsAttribute>> GetWBS(string fileName, ref string wbsName, ref int startRowIndex)
        {
            Excel.Application xlApp = null;
            Excel.Workbook xlWorkbook = null;

            // Maps each 1-based column index to its property name and value type; it decides how
            // every data row becomes a dictionary.
            Dictionary<int, Tuple<string, Type>> headerValues = new Dictionary<int, Tuple<string, Type>>();
            List<Dictionary<string, WbsAttribute>> wbsItems = new List<Dictionary<string, WbsAttribute>>();
            try
            {
                string oFilename = fileName;

                xlApp = new Excel.Application();
                if (xlApp == null)
                    throw new Exception("Excel COM object not found Excel could not be started");
                // Excel is started before this check, so a missing file still goes through the
                // catch block, which quits Excel.
                if (!FileExists(fileName))
                {
                    throw new Exception("WBS file does not exist");
                }
                xlWorkbook = xlApp.Workbooks.Open(oFilename, false, false, missing, missing, missing, true, missing, missing, missing, missing, missing, missing, missing, missing);


                Excel.Worksheet xlWorksheet = null;

                // check for appropriate worksheets and retrieve values as appropriate
                foreach (Excel.Worksheet ws in xlWorkbook.Worksheets)
                {
                    // WBS data
                    if ((ws.Name.Trim() == "WBS") || ws.Name.Trim() != "Mapping")
                    {
                        // get pertinent info
                        xlWorksheet = ws;
                        // The test accepts a sheet named WBS or any sheet not named Mapping, so
                        // the first sheet in workbook order whose trimmed name is not Mapping is
                        // taken, even if a sheet called WBS comes later.
                        break;
                    }
                }

                // Reached only when every sheet's trimmed name is Mapping, or the workbook has no
                // sheets.
                if (xlWorksheet == null)
                    throw new Exception("WBS worksheet does not exist");

                // wbsName defaults to the chosen sheet's name and may be replaced by the
                // configuration row below.
                wbsName = xlWorksheet.Name.Trim();
                // Row bounds come from column A and column bounds from row 1, so cells outside
                // that rectangle are never read.
                int lastRowIndex = GetLastRowInColumn(1, xlWorksheet);
                int lastColumnIndex = GetLastColumnInRow(1, xlWorksheet);
                Excel.Range c1 = (Excel.Range)xlWorksheet.Cells[1, 1];
                Excel.Range c2 = (Excel.Range)xlWorksheet.Cells[lastRowIndex, lastColumnIndex];
                Excel.Range range = xlWorksheet.Range[c1, c2];
                // A multi-cell range's Value2 is a 1-based object[,], so values[1, 1] is A1 and
                // numeric cells come back as double.
                object[,] values = range.Value2;

                // Row 1 of EVERY sheet identifies the various property names with a KeyId (string, required) and Name (string, required)
                bool hasConfigId = false;
                // A2 equal to "0" marks a configuration row; a numeric zero comes back as double
                // 0, whose ToString is "0", so text and numeric zero both qualify.
                if (values[2, 1] != null && values[2, 1].ToString() == "0")
                    hasConfigId = true;
                // Default: row 1 holds headers and data starts at row 2.
                startRowIndex = 2;

                // This indicates that the first row has a 'query_config_type' stored in the first row | first column
                // Check if we have configId
                string value = values[1, 1] == null ? "" : values[1, 1].ToString();
                // A1 must read KeyId, ignoring case, for row 1 to be treated as a header row;
                // otherwise the sheet is read as two fixed, header-less columns.
                if (string.Compare(value, "KeyId", true) == 0)
                {
                    for (int i = 1; i <= lastColumnIndex; i++)
                    {
                        // To ensure backwards compatability, type will be after the ':' character is type is not there, then use string type
                        string columnName = values[1, i] == null ? "" : values[1, i].ToString();
                        Type t = typeof(System.String);
                        // Reads an optional type label from the last parentheses: "Cost (Number)"
                        // gives index1 5 and index2 12, type "Number" becomes double, and the name
                        // becomes "Cost " with its trailing space; without parentheses the column
                        // is a string.
                        int index1 = columnName.LastIndexOf("(");
                        int index2 = columnName.LastIndexOf(")");
                        if (index1 >= 0 && index2 > index1)
                        {
                            string type = columnName.Substring(index1 + 1, index2 - index1 - 1);
                            // The label comparison ignores case; any label other than Text or
                            // Number aborts the whole read.
                            if (string.Compare(type, "Text", true) == 0)
                                t = typeof(System.String);
                            else if (string.Compare(type, "Number", true) == 0)
                                t = typeof(double);
                            else
                                throw new Exception("Unsupported data type: " + columnName + ", only 'Text and 'Number' are supported!");
                            columnName = columnName.Substring(0, index1);
                        }
                        headerValues.Add(i, new Tuple<string, Type>(columnName, t));
                    }
                    if (hasConfigId)
                    {
                        // The configuration row is skipped as data and its B2 value becomes
                        // wbsName, so B2 must not be empty.
                        startRowIndex = 3;
                        wbsName = values[2, 2].ToString();
                    }
                }
                else
                {
                    // Without a header row every row from 1 is data and only columns A and B are
                    // read, as KeyId and Name strings; the configuration flag has no effect here.
                    startRowIndex = 1;
                    headerValues.Add(1, new Tuple<string, Type>("KeyId", typeof(System.String)));
                    headerValues.Add(2, new Tuple<string, Type>("Name", typeof(System.String)));
                    lastColumnIndex = 2;
                }


                // Each sheet row becomes one dictionary keyed by property name, in column order.
                for (int i = startRowIndex; i <= lastRowIndex; i++)
                {
                    Dictionary<string, WbsAttribute> wbsItem = new Dictionary<string, WbsAttribute>();
                    string objKey = string.Empty;
                    for (int j = 1; j <= lastColumnIndex; j++)
                    {
                        string property = headerValues[j].Item1;
                        object val = values[i, j];
                        // Need to process this cell and have the code based off the type
                        // The type is required for every property
                        Type cellType = headerValues[j].Item2;
                        WbsAttribute wValue = new WbsAttribute();

                        wValue.Type = cellType;
                        // The property name is compared case-sensitively here, while the A1 check
                        // ignored case; a header written as keyid passes that check but is then
                        // handled as an ordinary property.
                        if (property == "KeyId")
                        {
                            // The KeyId cell must not be empty; the trimmed text is kept whole in
                            // objKey and only the part before the first space is stored, so "1.2.3
                            // Site work" stores "1.2.3", and a numeric 1 becomes "1".
                            string s = val.ToString().Trim();
                            objKey = s;
                            int firstIndex = s.IndexOf(" ");
                            if (firstIndex > 0)
                                s = s.Substring(0, firstIndex);
                            wValue.Value = s;
                        }
                        else if (property == "Name")
                        {
                            // A blank Name falls back to the full KeyId text; this relies on the
                            // KeyId column coming earlier in the row than Name, which the
                            // header-less layout always gives.
                            if (val == null || val.ToString().Trim() == string.Empty)
                                wValue.Value = objKey;
                            else
                                wValue.Value = val;
                        }
                        else
                        {
                            // Other cells are stored as Value2 returned them, with no conversion
                            // to the declared Type, which is recorded alongside for consumers.
                            wValue.Value = val;
                        }
                        // Two header columns that yield the same property name make Add throw,
                        // which ends in the catch block.
                        wbsItem.Add(property, wValue);
                    }
                    wbsItems.Add(wbsItem);

                }

                // The workbook was only read, so it is closed without saving.
                xlWorkbook.Close(false, missing, missing);
                Marshal.ReleaseComObject(xlWorkbook);
                xlApp.Quit();
                Marshal.ReleaseComObject(xlApp);
                return wbsItems;
            }
            catch (Exception e)
            {
                string msg = e.Message;
                myLog.AddMessage(e.ToString());
                if (xlWorkbook != null)
                {
                    xlWorkbook.Close(false, missing, missing);
                    if (xlWorkbook != null)
                    {
                        Marshal.ReleaseComObject(xlWorkbook);
                        Marshal.FinalReleaseComObject(xlWorkbook);
                    }
                }
                if (xlApp != null)
                {
                    xlApp.Quit();
                    if (xlApp != null)
                    {
                        Marshal.ReleaseComObject(xlApp);
                        Marshal.FinalReleaseComObject(xlApp);
                    }
                }

                throw;
            }
        }

        public SortedDictionary<int, List<string>> GetWBSFromQDV(string fileName)
        {
            Excel.Application xlApp = null;
            Excel.Workbook xlWorkbook = null;

            // Keyed by the 1-based data row number, which is the sheet row minus 2, kept in
            // ascending order.
            SortedDictionary<int, List<string>> wbsIDItems = new SortedDictionary<int, List<string>>();
            try
            {
                string oFilename = fileName;

                xlApp = new Excel.Application();
                if (xlApp == null)
                    throw new Exception("Excel COM object not found Excel could not be started");
                if (!FileExists(fileName))
                {
                    throw new Exception("WBS file does not exist");
                }
                xlWorkbook = xlApp.Workbooks.Open(oFilename, false, false, missing, missing, missing, true, missing, missing, missing, missing, missing, missing, missing, missing);

                Excel.Worksheet data = null;
                // check for appropriate worksheets and retrieve values as appropriate
                foreach (Excel.Worksheet ws in xlWorkbook.Worksheets)
                    if (ws.Name == "condensed_boq")
                        data = ws;
                // The sheet name must match condensed_boq exactly, including case.
                if (data == null)
                    throw new Exception("QDV provided Excel file did not contain expected worksheet");

                // Selecting the sheet makes it active; the bound helpers below also select the
                // sheet they measure.
                data.Select(Type.Missing);

                int lastRowIndex = GetLastRowInColumn(1, data);
                int lastColumnIndex = GetLastColumnInRow(1, data);

                // GetColByHeader returns 0 for a missing header, and index 0 in the 1-based values
                // array throws, so all three headers must be present in row 1.
                int itemID = GetColByHeader(ItemHeaderCol, data, 1);
                int descID = GetColByHeader(DescHeaderCol, data, 1);
                int idID = GetColByHeader(IdHeaderCol, data, 1);

                // Data starts at sheet row 3, so values[i, …] is sheet row i + 2; values[1, …] is
                // row 3.
                Excel.Range c1 = (Excel.Range)data.Cells[3, 1];
                Excel.Range c2 = (Excel.Range)data.Cells[lastRowIndex, lastColumnIndex];
                Excel.Range range = data.Range[c1, c2];
                object[,] values = range.Value2;

                for (int i = 1; i <= lastRowIndex - 2; i++)
                {
                    // indices creating a smaller object in LaunchPad
                    List<string> wbsItem = new List<string>();
                    // Positions are fixed as item, description, id; a null placeholder keeps the
                    // later entries at their positions.
                    if (values[i, itemID] != null)
                        wbsItem.Add(values[i, itemID].ToString());
                    else
                        wbsItem.Add(null);
                    if (values[i, descID] != null)
                        wbsItem.Add(values[i, descID].ToString());
                    else
                        wbsItem.Add(null);
                    if (values[i, idID] != null)
                    {
                        wbsItem.Add(values[i, idID].ToString());
                    }
                    else
                    {
                        // A missing Id is tolerated only when Item is also empty, and such a row's
                        // list then has just two entries.
                        if (wbsItem[0] != null)
                            throw new Exception("Excel file in *.tpqdv file did not contain a valid ID for a WBS entry");
                    }
                    // The row number i is unique for each pass, so Add never collides.
                    wbsIDItems.Add(i, wbsItem);
                }
                xlWorkbook.Close(false, missing, missing);
                Marshal.ReleaseComObject(xlWorkbook);
                xlApp.Quit();
                Marshal.ReleaseComObject(xlApp);
                return wbsIDItems;
            }
            catch (Exception e)
            {
                string msg = e.Message;
                myLog.AddMessage(e.ToString());
                if (xlWorkbook != null)
                {
                    xlWorkbook.Close(false, missing, missing);
                    if (xlWorkbook != null)
                    {
                        Marshal.ReleaseComObject(xlWorkbook);
                        Marshal.FinalReleaseComObject(xlWorkbook);
                    }
                }
                if (xlApp != null)
                {
                    xlApp.Quit();
                    if (xlApp != null)
                    {
                        Marshal.ReleaseComObject(xlApp);
                        Marshal.FinalReleaseComObject(xlApp);
                    }
                }

                throw;
            }
        }

        public void StoreDataInQDVExcel(string fileName, SortedDictionary<Guid, List<double>> data, DataTable fiscalData)
        {
            Excel.Application xlApp = null;
            Excel.Workbook xlWorkbook = null;

            try
            {
                string oFilename = fileName;

                xlApp = new Excel.Application();
                if (xlApp == null)
                    throw new Exception("Excel COM object not found Excel could not be started");
                if (!FileExists(fileName))
                {
                    throw new Exception("WBS file does not exist");
                }
                xlWorkbook = xlApp.Workbooks.Open(oFilename, false, false, missing, missing, missing, true, missing, missing, missing, missing, missing, missing, missing, missing);

                Excel.Worksheet condensedData = null;

                // check for appropriate worksheets and retrieve values as appropriate
                foreach (Excel.Worksheet ws in xlWorkbook.Worksheets)
                    if (ws.Name == "condensed_boq")
                        condensedData = ws;
                if (condensedData == null)
                    throw new Exception("QDV provided Excel file did not contain expected worksheet");

                condensedData.Select(Type.Missing);

                int lastRowIndex = GetLastRowInColumn(1, condensedData);
                int lastColumnIndex = GetLastColumnInRow(1, condensedData);
                // Each lookup returns the header's 1-based column, or 0 when the header is absent.
                int idID = GetColByHeader(IdHeaderCol, condensedData, 1);
                int hrsID = GetColByHeader(HoursHeaderCol, condensedData, 1);
                int cfLaborID = GetColByHeader(CostOfLaborHeaderCol, condensedData, 1);
                int cfNLaborID = GetColByHeader(CostOfNonLaborHeaderCol, condensedData, 1);
                int tCostID = GetColByHeader(TotalCostHeaderCol, condensedData, 1);

                // These offsets index both each List<double> in data and the columns of the block
                // written from the Hours column onward; the block is tCostID - hrsID + 1 wide, so
                // Hours in E and Total Cost in H give four columns.
                int hrsOffset = 0;
                int cfLaborOffset = 1;
                int cfNLaborOffset = 2;
                int tCostOffset = 3;

                // Reads just the Id column from row 3 to the last row as a one-column 1-based
                // array.
                Excel.Range c1 = (Excel.Range)condensedData.Cells[3, idID];
                Excel.Range c2 = (Excel.Range)condensedData.Cells[lastRowIndex, idID];
                Excel.Range range = condensedData.Range[c1, c2];
                object[,] values = range.Value2;

                SortedDictionary<Guid, int> rowIndices = new SortedDictionary<Guid, int>();
                // Every Id cell must hold Guid text: an empty cell or bad format throws, and a
                // repeated Guid makes Add throw; the stored value is the sheet row, i + 2.
                for (int i = 1; i <= lastRowIndex - 2; i++)
                    rowIndices.Add(new Guid(values[i, 1].ToString()), i + 2);

                // data
                object[,] dataToPass = new object[lastRowIndex - 2, tCostID - hrsID + 1];
                // Entries come in Guid order, but each writes only to its own row slot, so the
                // order does not matter; sheet row 3 maps to array index 0.
                foreach (var d in rowIndices)
                {
                    // data starts at worksheet row 3, array index starts at 0
                    int index = Convert.ToInt32(d.Value) - 3;
                    // null if data mising for GUID that separately is in condensed table that we want
                    if (!data.ContainsKey(d.Key))
                    {
                        // Guids with no entry in data get empty cells, and because the whole block
                        // is written back, any earlier values in those cells are cleared.
                        dataToPass[index, hrsOffset] = null;
                        dataToPass[index, cfLaborOffset] = null;
                        dataToPass[index, cfNLaborOffset] = null;
                        dataToPass[index, tCostOffset] = null;
                        continue;
                    }
                    // Each list in data needs at least four values: hours, labor cost, non-labor
                    // cost and total cost; further entries are ignored.
                    dataToPass[index, hrsOffset] = data[d.Key][hrsOffset];
                    dataToPass[index, cfLaborOffset] = data[d.Key][cfLaborOffset];
                    dataToPass[index, cfNLaborOffset] = data[d.Key][cfNLaborOffset];
                    dataToPass[index, tCostOffset] = data[d.Key][tCostOffset];
                }
                c1 = (Excel.Range)condensedData.Cells[3, hrsID];
                c2 = (Excel.Range)condensedData.Cells[lastRowIndex, tCostID];
                range = condensedData.Range[c1, c2];
                // A single COM call writes the block from row 3 to the last row, across the Hours
                // to Total Cost columns.
                range.Value2 = dataToPass;
                
                // The fiscal columns are optional and only handled when a table is supplied.
                if (fiscalData != null)
                {
                    // fiscalData has to have identical columns to mapped GUID
                    SortedDictionary<string, int> finalMapping = new SortedDictionary<string, int>();
                    SortedDictionary<string, int> fiscalMapping = new SortedDictionary<string, int>();
                    int index = 0;
                    foreach (DataColumn dataCol in fiscalData.Columns)
                    {
                        // The caption is wrapped in brackets to match the sheet's header style,
                        // e.g. "FY1" becomes "[FY1]"; captions without "FY", checked
                        // case-sensitively, are not placed in the sheet.
                        string fiscalCol = "[" + dataCol.Caption + "]";
                        fiscalMapping.Add(fiscalCol, index++);
                        // looking for fiscal columsn [FY#]
                        if (!fiscalCol.Contains("FY"))
                            continue;
                        // A result of 0 means the fiscal header is not yet in row 1.
                        int colID = GetColByHeader(fiscalCol, condensedData, 1);
                        // meaning it did not exist and should be added, otherwise alread existed
                        if (colID == 0)
                        {
                            // add new column and add the appropriate header
                            int lastCol = GetLastColumnInRow(1, condensedData);
                            // A new header goes right after the last filled cell of row 1,
                            // recomputed each time so that several new columns sit side by side:
                            // if row 1 ends at K, the first goes to L and the next to M.
                            c1 = (Excel.Range)condensedData.Cells[1, lastCol + 1];
                            c2 = (Excel.Range)condensedData.Cells[1, lastCol + 1];
                            range = condensedData.Range[c1, c2];
                            range.Value2 = fiscalCol;
                            // store often used resultant
                            finalMapping.Add(dataCol.Caption, lastCol + 1);
                        }
                        else
                        {
                            // Keyed by the bare caption so each value can be read from the DataRow
                            // by column name.
                            finalMapping.Add(dataCol.Caption, colID);
                        }
                    }

                    // assuming the value of items in excel file EXACTLY match by proper sizing and content
                    // for each row we have in our table, keep column we put values into incrementing
                    int fColCount = finalMapping.Count();
                    // Fiscal values start at sheet row 3, beside the first data row.
                    int fRowIndex = 3;
                    // The first DataRow is skipped, so the second goes to row 3 and the third to
                    // row 4; rows are matched to sheet rows by position only, not by Guid.
                    bool first = true;
                    foreach (DataRow dataRow in fiscalData.Rows)
                    {
                        // skip initial row
                        if (first)
                        {
                            first = false;
                        }
                        else
                        {
                            object[,] dataToInput = new object[1, fColCount];
                            foreach (var iterator in finalMapping)
                            {
                                // we need not only the column index, but the name to access our data
                                double d = Convert.ToDouble(dataRow[iterator.Key]);
                                c1 = (Excel.Range)condensedData.Cells[fRowIndex, iterator.Value];
                                c2 = (Excel.Range)condensedData.Cells[fRowIndex, iterator.Value];
                                range = condensedData.Range[c1, c2];
                                range.Value2 = d;
                            }
                            fRowIndex++;
                        }
                    }
                }
                string newFileName = Path.GetTempFileName();
                // this opens the file and removes it
                File.Delete(newFileName);
                // Saves to the temporary path and then swaps it in for the original, as the
                // PlayWithExcel overloads do.
                xlWorkbook.SaveAs(newFileName, Excel.XlFileFormat.xlOpenXMLWorkbook, missing, missing, missing, missing, Excel.XlSaveAsAccessMode.xlNoChange, missing, missing, missing, missing, missing);
                xlWorkbook.Close(Type.Missing, Type.Missing, Type.Missing);
                Marshal.ReleaseComObject(xlWorkbook);
                xlApp.Quit();
                Marshal.ReleaseComObject(xlApp);
                File.Delete(oFilename);
                File.Move(newFileName, oFilename);
            }
            catch (Exception e)
            {
                string msg = e.Message;
                myLog.AddMessage(e.ToString());
                if (xlWorkbook != null)
                {
                    xlWorkbook.Close(false, missing, missing);
                    if (xlWorkbook != null)
                    {
                        Marshal.ReleaseComObject(xlWorkbook);
                        Marshal.FinalReleaseComObject(xlWorkbook);
                    }
                }
                if (xlApp != null)
                {
                    xlApp.Quit();
                    if (xlApp != null)
                    {
                        Marshal.ReleaseComObject(xlApp);
                        Marshal.FinalReleaseComObject(xlApp);
                    }
                }

                throw;
            }
        }



        /// <summary>
        /// Finds the last non-empty cell in a column by starting at the sheet's bottom row and
        /// jumping up with End(xlUp), like Ctrl+Up, so blanks above that cell don't matter; a fully
        /// empty column returns 1.
        /// </summary>
        public static int GetLastRowInColumn(int columnId, Excel.Worksheet s)
        {
            Excel.Worksheet thisWorkSheet = s;
            s.Select(Type.Missing);
            // Rows.Count is the sheet's full row capacity, 1,048,576 in an .xlsx workbook, not the
            // number of used rows.
            int lastUsedRow = s.Rows.Count;
            int end = s.Cells[lastUsedRow, columnId].End(Excel.XlDirection.xlUp).Row;
            thisWorkSheet.Select(Type.Missing);
            return end;
        }

        public static int GetLastColumnInRow(int rowId, Excel.Worksheet s)
        {
            Excel.Worksheet thisWorkSheet = s;
            s.Select(Type.Missing);
            int lastUsedCol = s.Columns.Count;
            // Starts at the sheet's last column, 16,384 in an .xlsx workbook, and jumps left to
            // the last filled cell in the row; an empty row returns 1.
            int end = s.Cells[rowId, lastUsedCol].End(Excel.XlDirection.xlToLeft).Column;
            thisWorkSheet.Select(Type.Missing);
            return end;
        }

        /// <summary>
        /// Returns the 1-based column whose header text equals value exactly, or 0 if none does;
        /// the loop does not stop early, so a repeated header resolves to its last occurrence.
        /// </summary>
        public int GetColByHeader(string value, Excel.Worksheet w, int rowId)
        {
            // we want to find our header row (row id)
            int end = GetLastColumnInRow(rowId, w);

            Excel.Range c1 = (Excel.Range)w.Cells[rowId, 1];
            Excel.Range c2 = (Excel.Range)w.Cells[rowId, end];
            Excel.Range range = w.Range[c1, c2];
            object[,] values = range.Value2;
            int colId = 0;
            for (int i = 1; i <= end; i++)
            {
                // A blank cell before the row's last filled cell makes ToString throw, so the
                // header row must have no gaps.
                if (values[1, i].ToString() == value)
                    colId = i;
            }

            return colId;
        }
    }
}

/*
 * Round-trips tabular data through an external mapping program by way of an Excel workbook packed
 * in a zip archive. GetMappingData writes the rows to a sheet named condensed_boq with
 * CreateExcelFile, zips the workbook, runs TrueMapper.exe on the archive and waits, then unzips it
 * and reads the sheet back into WBSElement objects. The Excel steps share the xlApp and myWB
 * fields, start a new Excel instance each time, and close and release it before returning and
 * before rethrowing a failure.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Reflection;
using System.Diagnostics;
using System.Runtime.InteropServices;

using Microsoft.Office.Interop.Excel;

namespace LaunchPadUtility
{
    public class ExcelHandler
    {
        /// <summary>
        /// Shared by CreateExcelFile and DataFromExcelPostMapping; each overwrites both fields with
        /// a new instance, and their catch blocks test for null before releasing.
        /// </summary>
        private Microsoft.Office.Interop.Excel.Application xlApp = null;
        private Workbook myWB = null;
        private object missing = Missing.Value;

        public ExcelHandler()
        {
        }

        public List<WBSElement> GetMappingData(List<List<string>> data)
        {
            // GetTempFileName creates an empty file to reserve a unique name; only the name and
            // directory are kept, so the file is deleted and the base name gets .xlsx, e.g.
            // tmp1A2B.tmp becomes tmp1A2B.xlsx in the same folder.
            string fileName = System.IO.Path.GetTempFileName();
            string path = System.IO.Path.GetDirectoryName(fileName) + "\\";
            File.Delete(fileName);
            fileName = System.IO.Path.GetFileNameWithoutExtension(fileName);
            fileName += ".xlsx";
            System.IO.File.Delete(path + fileName);

            // The archive shares the workbook's base name, e.g. tmp1A2B.tpqdv, and is the file
            // handed to the mapper.
            string zippedFileName = System.IO.Path.GetFileNameWithoutExtension(fileName) + ".tpqdv";
            System.IO.File.Delete(path + zippedFileName);

            System.Collections.Generic.List<string> strings = new System.Collections.Generic.List<string>();

            CreateExcelFile(data, path + fileName);

            strings.Add(path + fileName);
            // The workbook is stored under its bare file name, so extracting into the same
            // directory later recreates it at path + fileName.
            CompressFiles(strings, path, zippedFileName);

            File.Delete(path + fileName);

            // Blocks until the mapper process exits; the archive at that path is extracted
            // afterwards.
            LaunchMapper(path + zippedFileName);

            // ExtractToDirectory throws if a file with an entry's name already exists, so any
            // workbook at that path is removed before extracting.
            File.Delete(path + fileName);

            ExtractFiles(path, zippedFileName, path);

            System.Collections.Generic.List<WBSElement> elements = DataFromExcelPostMapping(path + fileName);

            File.Delete(path + zippedFileName);

            return elements;
        }

        /// <summary>
        /// This method builds a list of WBS elements out of the mapping excel data.
        /// </summary>
        /// <param name="fileName">the full path excel file created setup and launching TrueMap</param>
        /// <returns>the list of mapped WBS elements</returns>
        public List<WBSElement> DataFromExcelPostMapping(string fileName)
        {
            List<WBSElement> returnElements = null;

            try
            {
                // Positions are 1-based because Value2 of a multi-cell range returns an array
                // indexed from 1, matching Excel's row and column numbers.
                int idIndex = 1;

                int nameIndex = 2;

                int uniqueIdIndex = 3;

                int laborRequirementIndex = 4;

                int laborCostIndex = 5;

                int nonLaborCostIndex = 6;

                int totalCostIndex = 7;

                // Columns 1 to 7 hold the fixed fields in GetHeaders order; every column from 8 to
                // the last filled header is a per-year cost column.
                int numberOfColumns = 8;

                xlApp = new Microsoft.Office.Interop.Excel.Application();

                myWB = xlApp.Workbooks.Open(fileName, missing, missing, missing, missing, missing);

                // The name must match the one CreateExcelFile gives; a workbook without this sheet
                // makes the lookup throw, and the catch cleans up.
                Microsoft.Office.Interop.Excel.Worksheet ws = (Microsoft.Office.Interop.Excel.Worksheet)myWB.Worksheets["condensed_boq"];

                // Rows below the last filled cell of column 1, and columns right of the last
                // filled header in row 1, are not read.
                int numberOfRows = GetLastRowInColumn(1, ws);

                int numberOfWBSColumns = GetLastColumnInRow(1, ws);

                object[,] values = new object[numberOfRows, numberOfWBSColumns];

                Range r1 = ws.Cells[1, 1];

                Range r2 = ws.Cells[numberOfRows, numberOfWBSColumns];

                Range r3 = ws.get_Range(r1, r2);

                // Value2 replaces the array allocated above with Excel's own 1-based array; empty
                // cells come back as null.
                values = (object[,])r3.Value2;

                returnElements = new List<WBSElement>();

                // Row 1 holds the headers and row 2 is skipped, so data starts at row 3; with
                // fewer than three rows the result is an empty list.
                for (int i = 3; i <= numberOfRows; i++)
                {
                    WBSElement element = new WBSElement();

                    // An empty cell in the Item, Description or Id column gives null, and ToString
                    // then throws.
                    element.Id = values[i, idIndex].ToString();

                    element.Name = values[i, nameIndex].ToString();

                    // The Id column must hold Guid text; anything else makes the Guid constructor
                    // throw FormatException.
                    element.UniqueId = new Guid(values[i, uniqueIdIndex].ToString());

                    element.LaborRequirement = Convert.ToDouble(values[i, laborRequirementIndex]);

                    element.LaborCost = Convert.ToDouble(values[i, laborCostIndex]);

                    element.NonLaborCost = Convert.ToDouble(values[i, nonLaborCostIndex]);

                    element.TotalCost = Convert.ToDouble(values[i, totalCostIndex]);

                    // Inclusive of the last header column, so with row 1 filled to column 10 each
                    // element gets three years, from columns 8, 9 and 10.
                    for (int j = numberOfColumns; j <= numberOfWBSColumns; j++)
                    {
                        string fYName = values[1, j].ToString();

                        // Brackets are stripped, so a header "[FY1]" is stored as "FY1"; names and
                        // costs are added in step, index for index.
                        fYName = fYName.Replace("[", "");

                        fYName = fYName.Replace("]", "");

                        element.FYNames.Add(fYName);

                        element.FYTotalCost.Add(Convert.ToDouble(values[i, j]));
                    }
                    
                    // Add element to list
                    returnElements.Add(element);
                }

                ((_Workbook)myWB).Close();

                Marshal.ReleaseComObject(myWB);

                xlApp.Quit();

                Marshal.ReleaseComObject(xlApp);

            }
            catch (Exception ex)
            {
                // The catch closes the workbook, quits Excel, releases COM references and rethrows.
                ex.ToString();
                if (myWB != null)
                {
                    // Close(false) discards unsaved changes; a failing Close or Quit is swallowed
                    // so the release and rethrow still run.
                    try { ((_Workbook)myWB).Close(false); } catch { }
                    Marshal.ReleaseComObject(myWB);
                }

                if (xlApp != null)
                {
                    try { xlApp.Quit(); } catch { }
                    Marshal.ReleaseComObject(xlApp);
                }

                throw;
            }

            return returnElements;
        }

        public void CreateExcelFile(List<List<string>> data, string fileName)
        {
            try
            {
                xlApp = new Microsoft.Office.Interop.Excel.Application();

                string templatePath = fileName;

                // The new workbook's first sheet is found by the name Sheet1 and renamed to
                // condensed_boq, the name DataFromExcelPostMapping reads.
                myWB = xlApp.Workbooks.Add(missing);

                Worksheet remappingSheet = (Worksheet)myWB.Worksheets["Sheet1"];

                remappingSheet.Name = "condensed_boq";

                ClearSheet(remappingSheet);

                remappingSheet.Select(missing);

                int numRows = data.Count;

                // Width comes from the first row: a longer row throws IndexOutOfRangeException,
                // shorter rows leave null cells written as blanks, and an empty list makes data[0]
                // throw.
                int numCols = data[0].Count;

                object[,] values = new object[numRows, numCols];

                // Put data in to object to pass to excel
                int row = 0;

                foreach (List<System.String> excelRow in data)
                {
                    int col = 0;

                    foreach (System.String cell in excelRow)
                    {
                        values[row, col] = cell;
                        col += 1;
                    }

                    row += 1;
                }

                Range r1 = remappingSheet.Cells[1, 1];

                Range r2 = remappingSheet.Cells[numRows, numCols];

                Range r3 = remappingSheet.get_Range(r1, r2);

                // One call writes the whole 0-based array to the block from A1 to (numRows,
                // numCols).
                r3.Value2 = values;

                // This method of saving does not save the file in a place the user can see and doesn't prompt
                // the user when there is an issue saving the file.
                string tempPath = System.IO.Path.GetTempFileName();

                // GetTempFileName creates the file, so it is deleted first and SaveAs writes a new
                // workbook there without meeting an existing file.
                File.Delete(tempPath);

                myWB.SaveAs(tempPath, XlFileFormat.xlOpenXMLWorkbook, missing, missing, missing, missing, XlSaveAsAccessMode.xlNoChange, missing, missing, missing, missing, missing);

                ((_Workbook)myWB).Close();

                Marshal.ReleaseComObject(myWB);

                xlApp.Quit();

                Marshal.ReleaseComObject(xlApp);

                //delete file if it exists

                File.Delete(templatePath);

                // File.Move fails when the destination exists, which is why the target is deleted
                // before the saved file is moved onto it.
                File.Move(tempPath, templatePath);
            }
            catch
            {
                if (myWB != null)
                {
                    try { ((_Workbook)myWB).Close(false); } catch { }
                    Marshal.ReleaseComObject(myWB);
                }

                if (xlApp != null)
                {
                    try { xlApp.Quit(); } catch { }
                    Marshal.ReleaseComObject(xlApp);
                }
                
                throw;
            }
        }

        public static List<string> GetHeaders()
        {
            // These seven headers line up with the fixed columns read back: Item into Id,
            // Description into Name, Id as the Guid, then hours and three costs.
            return new System.Collections.Generic.List<System.String>() {
                "[Item]",
                "[Description]",
                "[Id]",
                "[Hours]",
                "[Cost of Labor]",
                "[Cost of Non Labor]",
                "[Total Cost]"
                };
        }

        public static List<string> GetEmptyRow()
        {
            return new System.Collections.Generic.List<System.String>() {
                String.Empty,
                String.Empty,
                String.Empty,
                String.Empty,
                String.Empty,
                String.Empty,
                String.Empty
                };
        }

        /// <summary>
        /// Gets the last row in a column.
        /// </summary>
        /// <param name="columnId">one indexed column id.</param>
        /// <returns>the last row in the given column</returns>
        public static int GetLastRowInColumn(int columnId, Microsoft.Office.Interop.Excel.Worksheet s)
        {
            int numberOfRows = s.Rows.Count;

            // Starts at the sheet's last row and moves up like Ctrl+Up to the last filled cell of
            // the column; an empty column gives 1.
            return ((Range)s.Cells[numberOfRows, columnId]).get_End(XlDirection.xlUp).Row;
        }

        /// <summary>
        /// Gets the last column in a row.
        /// </summary>
        /// <param name="rowId">one indexed row id.</param>
        /// <returns>the last column in the given row</returns>
        public static int GetLastColumnInRow(int rowId, Microsoft.Office.Interop.Excel.Worksheet s)
        {
            int numberOfColumns = s.Columns.Count;

            // Same approach leftward from the sheet's last column, giving 1 for an empty row.
            return ((Range)s.Cells[rowId, numberOfColumns]).get_End(XlDirection.xlToLeft).Column;
        }

        public int GetColByHeader(string value, Microsoft.Office.Interop.Excel.Worksheet w, int rowId)
        {
            int lastColInRow = GetLastColumnInRow(rowId, w);

            Microsoft.Office.Interop.Excel.Range r1 = w.Cells[rowId, 1];

            Microsoft.Office.Interop.Excel.Range r2 = w.Cells[rowId, lastColInRow];

            Microsoft.Office.Interop.Excel.Range r3 = w.get_Range(r1, r2);

            object[,] values = (object[,])r3.Value2;

            int colId = 0;

            // There is no break, so with duplicate headers the last match wins; 0 means none
            // matched, and an empty header cell throws on ToString.
            for (int j = 1; j <= lastColInRow; j++)
            {
                if (values[1, j].ToString() == value)
                {
                    colId = j;
                }
            }

            return colId;
        }

        public void ClearSheet(Worksheet ws)
        {
            int numberOfRows = ws.Rows.Count;

            int numberOfColumns = ws.Columns.Count;

            Range r1 = ws.Cells[1, 1];

            Range r2 = ws.Cells[numberOfRows, numberOfColumns];

            Range r3 = ws.get_Range(r1, r2);

            r3.Clear();
        }

        /// <summary>
        /// Functionality to extract files in prep for working with the files.
        /// </summary>
        /// <param name="path">Path to the temporary file structure</param>
        /// <param name="fileName">name of the file to extract</param>
        /// <param name="targetPath">the location to extract the file to</param>
        /// <returns>a list of the names of the contents of the file</returns>
        public List<string> ExtractFiles(string path, string fileName, string targetPath)
        {
            List<string> returnList = new List<string>();

            // A separator is added here, so a path already ending in a backslash, as
            // GetMappingData passes, yields a doubled one that Windows paths accept.
            string sourceFile = path + "\\" + fileName;

            ZipFile.ExtractToDirectory(sourceFile, targetPath);

            using (ZipArchive archive = ZipFile.OpenRead(sourceFile))
            {
                foreach (ZipArchiveEntry entry in archive.Entries)
                {
                    returnList.Add(entry.FullName);
                }
            }

            return returnList;
        }

        /// <summary>
        /// Functionality to compress files to build the file to import to launchpad
        /// </summary>
        /// <param name="filesToAdd">list of files to add to the archive</param>
        /// <param name="path">the directory of the archive</param>
        /// <param name="fileName">the name of the archive</param>
        public void CompressFiles(List<string> filesToAdd, string path, string fileName)
        {
            // No separator is added, so path must end with one.
            string outPathname = path + fileName;

            if (File.Exists(outPathname))
            {
                File.Delete(outPathname);
            }

            using (FileStream fs = new FileStream(outPathname, FileMode.Create))
            using (ZipArchive archive = new ZipArchive(fs, ZipArchiveMode.Create))
            {
                foreach (string file in filesToAdd)
                {
                    if (File.Exists(file))
                    {
                        // Files that do not exist are skipped without error, and entries carry
                        // only the bare file name.
                        archive.CreateEntryFromFile(file, Path.GetFileName(file));
                    }
                }
            }
        }

        public void LaunchMapper(string file)
        {
            // The executable is named without a directory, so it is found by the usual process
            // search; the path is quoted so spaces survive.
            Process p = System.Diagnostics.Process.Start("TrueMapper.exe", "\"" + file + "\"");

            p.WaitForExit();
        }
    }
}

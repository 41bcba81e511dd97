/*
 * Drives Excel through COM interop to write a 2-D data block into a new workbook, to read the
 * header row of an existing workbook, and to build a workbook with two stacked bar charts. Each
 * public method starts its own hidden Excel instance. It works on one workbook, then closes it,
 * quits Excel and releases the COM objects. SaveFile and CreateGraph both save as .xlsx through
 * SaveExcelFile. GetFindingsHeaders relies on GetLastColumnInRow to find how far the first row
 * extends.
 */
using Microsoft.Office.Interop.Excel;
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using TrueViewerDomain;
using Excel = Microsoft.Office.Interop.Excel;
using System.Globalization;

namespace TrueViewerLib
{
    public class ExcelAccess
    {
        /// <summary>
        /// Passed where a COM method's optional argument is to be left at its default.
        /// </summary>
        private object missing = Type.Missing;

        void SaveExcelFile(string fileName, Microsoft.Office.Interop.Excel.Workbook wb)
        {
            // xlOpenXMLWorkbook writes .xlsx; the two false arguments turn off
            // read-only-recommended and backup creation.
            wb.SaveAs(fileName, Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook, Type.Missing,
                Type.Missing, false, false, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange,
                Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
        }

        bool TestFileExistance(string fileName)
        {
            return File.Exists(fileName);
        }

        public void SaveFile(string fileName, ExcelData inData)
        {
            // Only new files are written; an existing path stops the call before Excel is started.
            if (TestFileExistance(fileName))
                throw new Exception(string.Format("{0} exists, for now only new Excel files can be created", fileName));

            Excel.Application excelApp = null;
            excelApp = new Excel.Application();
            excelApp.Visible = false;

            var workBooks = excelApp.Workbooks;
            // The xlWBATWorksheet template yields a workbook with a single sheet, which index 1
            // selects because Excel collections are 1-based.
            Excel.Workbook wb = workBooks.Add(Excel.XlWBATemplate.xlWBATWorksheet);
            Excel.Worksheet ws = (Excel.Worksheet)wb.Worksheets[1];
            ws.Name = "Cost Objects";

            Excel.Range start = ws.Cells[1, 1];  // where to start putting data
            // The target range is RowCnt by ColCnt cells from A1, e.g. 3 rows and 4 columns cover
            // A1:D3, and Value2 takes the whole array in one call.
            Excel.Range end = ws.Cells[inData.RowCnt, inData.ColCnt]; // where to stop

            Excel.Range c = ws.get_Range(start, end);
            c.Value2 = inData.Data;

            List<int> dateCols = inData.GetColumnsWithDates();

            foreach (var col in dateCols)
            {
                // Column indexes from GetColumnsWithDates are treated as zero-based, so index 0
                // formats column A with the current culture's short date pattern.
                ws.Cells[1, col + 1].EntireColumn.NumberFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern;
            }

            SaveExcelFile(fileName, wb);

            wb.Close(Type.Missing, Type.Missing, Type.Missing);
            Marshal.ReleaseComObject(wb);

            excelApp.Quit();
            Marshal.ReleaseComObject(excelApp);
        }

        public List<string> GetFindingsHeaders(string fileName)
        {
            List<string> retVal = new List<string>();

            Excel.Application excelApp = null;
            Excel.Workbook wb = null;

            try
            {
                excelApp = new Excel.Application();

                var workBooks = excelApp.Workbooks;
                // The workbook is opened read-only, without updating links.
                wb = workBooks.Open(fileName, false, true, missing, missing, missing, true);

                Microsoft.Office.Interop.Excel.Worksheet ws = null;
                // The sheet must be named exactly "Cost Objects", the same name SaveFile gives its
                // sheet.
                foreach (Microsoft.Office.Interop.Excel.Worksheet item in wb.Worksheets)
                {
                    if (item.Name == "Cost Objects")
                    {
                        ws = item;
                        break;;
                    }
                }

                if (ws == null)
                    throw new Exception("The provided Excle file did not contain a Cost Objects worksheets which indicates the file is not a valid EvroRix import file");

                ws.Select(Type.Missing);

                int lastVisibleCol = GetLastColumnInRow(1, ws);

                Excel.Range start = ws.Cells[1, 1];  // where to start putting data
                Excel.Range end = ws.Cells[1, lastVisibleCol]; // where to stop
                Excel._Worksheet iws = (Excel._Worksheet)ws;
                Excel.Range r = iws.get_Range(start, end);

                object[,] values = null;
                // A one-cell range returns a scalar from Value2 rather than an array, so it is
                // wrapped in an array whose [1, 1] slot matches the 1-based indexing Excel uses
                // for multi-cell results.
                if (lastVisibleCol == 1)
                {
                    object data = r.Value2;

                    values = new object[2, 2];
                    values[1, 1] = data;
                }
                else
                {
                    values = (object[,])r.Value2;
                }

                // Null cells are skipped, so the returned list can be shorter than lastVisibleCol;
                // non-null cells that render as empty text are kept as String.Empty.
                for (int i = 1; i <= lastVisibleCol; i++)
                {
                    if(values[1, i] != null)
                    {
                        if (!String.IsNullOrEmpty(values[1, i].ToString()))
                        {
                            retVal.Add(values[1, i].ToString());
                        }
                        else
                        {
                            retVal.Add(String.Empty);
                        }
                    }
                }

                wb.Close(Type.Missing, Type.Missing, Type.Missing);

            }
            finally
            {
                // Runs even when the sheet lookup throws, so Excel is still quit and released.
                if (wb != null)
                    Marshal.ReleaseComObject(wb);

                if (excelApp != null)
                {
                    excelApp.Quit();
                    Marshal.ReleaseComObject(excelApp);
                }
            }
            return retVal;
        }

        public void CreateGraph(string nFileName, ExcelData inData, ExcelData inDataTwo, string inChartTitle, string inChartTitleTwo)
        {
            string FileName;

            FileName = nFileName;
            if (String.IsNullOrEmpty(FileName))
            {
                throw new Exception("Excel file name not provided, cannot build chart file.");
            }

            Excel.Application excelApp = new Excel.Application();
            excelApp.Visible = false;


            var workBooks = excelApp.Workbooks;
            Excel.Workbook wb = workBooks.Add(Excel.XlWBATemplate.xlWBATWorksheet);
            Excel.Worksheet ws = (Excel.Worksheet)wb.Worksheets[1];
            ws.Name = "Data";

            Excel.Range start = ws.Cells[1, 1];  // where to start putting data
            Excel.Range end = ws.Cells[inData.RowCnt, inData.ColCnt]; // where to stop

            Excel._Worksheet iws = (Excel._Worksheet)ws;
            Excel.Range r = iws.get_Range(start, end);
            // Currency style applies to the first data block, which also serves as the first
            // chart's source.
            r.Style = "Currency";
            r.Value2 = inData.Data;

            // The chart is placed at left 20, top 80, 800 by 400 points.
            Excel.Chart chartPage = ((Excel.ChartObjects)iws.ChartObjects(missing)).Add(20, 80, 800, 400).Chart;
            chartPage.ChartType = Excel.XlChartType.xlBarStacked;
            chartPage.HasTitle = true;
            chartPage.ChartTitle.Text = inChartTitle;
            chartPage.SetSourceData(r);




            // The second block starts at column H (8); adding 7 to ColCnt keeps its width equal to
            // ColCnt, e.g. ColCnt 3 spans H to J.
            Excel.Range startTwo = ws.Cells[1, 8];  // where to start putting data
            Excel.Range endTwo = ws.Cells[inDataTwo.RowCnt, inDataTwo.ColCnt + 7]; // where to stop

            Excel.Range rTwo = iws.get_Range(startTwo, endTwo);
            rTwo.NumberFormat = "0,000.00";
            rTwo.Value2 = inDataTwo.Data;

            // A left offset of 900 places this chart to the right of the first one, which ends at
            // 820.
            Excel.Chart chartPageTwo = ((Excel.ChartObjects)iws.ChartObjects(missing)).Add(900, 80, 800, 400).Chart;
            chartPageTwo.ChartType = Excel.XlChartType.xlBarStacked;
            chartPageTwo.HasTitle = true;
            chartPageTwo.ChartTitle.Text = inChartTitleTwo;
            chartPageTwo.SetSourceData(rTwo);


            SaveExcelFile(FileName, wb);

            wb.Close(Type.Missing, Type.Missing, Type.Missing);
            Marshal.ReleaseComObject(wb);

            excelApp.Quit();
            Marshal.ReleaseComObject(excelApp);
        }

        /// <summary>
        /// Starts at the sheet's last column in the given row and moves left the way Ctrl+Left
        /// does, returning the column of the last non-empty cell; an empty row gives 1.
        /// </summary>
        public static int GetLastColumnInRow(int rowId, Excel.Worksheet s)
        {
            Excel.Worksheet prev = s;

            s.Select(Type.Missing);

            int totCols = s.Columns.Count;

            int retVal = s.Cells[rowId, totCols].End(Microsoft.Office.Interop.Excel.XlDirection.xlToLeft).Column;

            prev.Select(Type.Missing);

            return retVal;
        }



    }
}

/*
 * Part of the ExcelEngine class: workbook checks, a project-file picker, a cell dump, failure
 * highlighting and chart creation, each driven by an ExcelSheetInfo that carries a cell grid
 * (EData), a sheet id and, for formatting, a CmdData string. Results that other code needs are not
 * returned but handed to the shared myBrain object through its setters, as with sheet-id validity,
 * repeated ids and the chosen project file name. The formatting and chart methods locate their
 * target sheet with GetWorksheetByType, throw if it is absent and make it visible before changing
 * it.
 */
using System.Collections.Generic;
using System.Data;
using Microsoft.Office.Interop.Excel;
using System;
using TruePlanningXLDomain;
using Excel = Microsoft.Office.Interop.Excel;
using System.Collections.Concurrent;
using System.Linq;
using System.Text;
using System.IO;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using OfficeOpenXml.Drawing.Chart;

#pragma warning disable CS0169, 0162, IDE0060

namespace TruePlanningXLAddin.Engine
{
    //***********************************************************************
    public partial class ExcelEngine
    //***********************************************************************
    {
        //***********************************************************************
        private void ValidatePbsID()
        //***********************************************************************
        {
            // Validity starts true and is only cleared when a sheet whose cell A1 reads "Cost
            // Objects" is seen a second time. The first such sheet only sets repeatedFound; the
            // second marks the workbook invalid and records the id; later ones find it already
            // listed, so the list holds "Cost Objects" at most once.
            myBrain.SetAreSheetIDsValid(true);
            bool repeatedFound = false;

            List<string> repeatedIDs = new List<string>();

            foreach (Excel.Worksheet wksht in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
            {
                var wkshtPBSID = wksht.Cells[1, 1].Value;

                if (wkshtPBSID != null)
                {
                    if (wkshtPBSID.ToString() == "Cost Objects")
                    {
                        if (repeatedFound && !repeatedIDs.Contains(wkshtPBSID))
                        {
                            myBrain.SetAreSheetIDsValid(false);
                            repeatedIDs.Add(wkshtPBSID);
                        }
                        else
                        {
                            repeatedFound = true;
                        }
                    }
                }
            }

            myBrain.SetRepeatedSheetIDs(repeatedIDs);
            // Compound repeats are always reported as an empty dictionary here, replacing whatever
            // myBrain held before.
            myBrain.SetRepeatedCompoundSheetIDs(new Dictionary<string, List<string>>());
        }

        //***********************************************************************
        private List<string> GetValuesRow(object[,] values, int row, int colCnt)
        //***********************************************************************
        {
            // Reads one row of a 1-based interop value array, columns 1 through colCnt, turning
            // null cells into empty strings so the result always has colCnt entries.
            List<string> rowVals = new List<string>();

            for (int colIndex = 1; colIndex <= colCnt; colIndex++)
            {
                if (values[row, colIndex] == null)
                {
                    rowVals.Add(string.Empty);
                }
                else
                {
                    rowVals.Add(values[row, colIndex].ToString());
                }
            }

            return rowVals;
        }

        //***********************************************************************
        private void DumpDataToFile(ExcelSheetInfo si)
        //***********************************************************************
        {
            // Appends to the file rather than overwriting, so each call adds exactly one line,
            // which is blank when no cell has text.
            using (StreamWriter sw = new System.IO.StreamWriter(@"c:\a\bulkExcelDump.csv", true))
            {
                StringBuilder sb = new StringBuilder();
                object[,] data = si.EData.Data;
                for (int rowIndex = 0; rowIndex < si.EData.RowCnt; rowIndex++)
                {
                    for (int colIndex = 0; colIndex < si.EData.ColCnt; colIndex++)
                    {
                        if (data[rowIndex, colIndex] != null)
                        {
                            if (!string.IsNullOrEmpty(data[rowIndex, colIndex].ToString()))
                            {
                                if (sb.Length > 0)
                                {
                                    sb.Append(",");
                                }

                                // Indices here are 0-based; a cell at row 2, column 3 holding abc
                                // is written as "2:3:abc", and empty or null cells are skipped
                                // entirely.
                                sb.Append($"\"{rowIndex}:{colIndex}:{data[rowIndex, colIndex]}\"");
                            }
                        }
                    }
                }

                sw.WriteLine(sb.ToString());
                sw.Flush();
            }
        }

        //***********************************************************************
        private void GetTPFileName(ExcelSheetInfo esi)
        //***********************************************************************
        {
            //create the dialog instance
            OpenFileDialog ofd = new OpenFileDialog();
            ofd.FileName = string.Empty;
            ofd.DefaultExt = $".tpprj";
            ofd.Filter = "tpprj (.tpprj)|*.tpprj";
            ofd.CheckFileExists = true;

            // Cell (0,0) of the sheet data, when present, pre-fills the dialog with a previously
            // used project path.
            var value = esi.EData.GetCell(0, 0);
            if (value != null)
            {
                ofd.FileName = value.ToString();
            }
            else
            {
                ofd.Multiselect = false;
            }

            DialogResult dr = ofd.ShowDialog();

            string xmlFileName = string.Empty;
            if (dr == DialogResult.OK)
            {
                xmlFileName = ofd.FileName;
            }

            // A cancelled dialog stores an empty string, so callers must treat an empty name as no
            // file chosen.
            myBrain.SetTPFileName(xmlFileName);
        }

        //***********************************************************************
        private void AddCalibrationFailedFormatting(ExcelSheetInfo esi)
        //***********************************************************************
        {
            // The sheet that was active beforehand is captured so the finally block can reselect
            // it even when an exception is thrown.
            var activeWksht = (Excel.Worksheet)Globals.ThisAddIn.Application.ActiveSheet;

            Excel.Worksheet wksht = null;
            try
            {
                wksht = GetWorksheetByType(esi.SheetId, esi.GetSheetName(), false);
                if (wksht == null)
                {
                    throw new Exception($"Worksheet with Sheet Id of {esi.SheetId} not found. Cannot continue processing.");
                }

                if (wksht.Visible != Excel.XlSheetVisibility.xlSheetVisible)
                {
                    wksht.Visible = Excel.XlSheetVisibility.xlSheetVisible;
                }

                // CmdData must be exactly three semicolon-separated integers: source column, first
                // column and last column to format; any other count throws.
                var cData = esi.CmdData.Split(';');
                if (cData.Length != 3)
                {
                    throw new Exception($"CmdData for AddCalibrationFailedFormatting did not contain the expected number of values: {esi.CmdData}");
                }

                int rowTo = esi.EData.RowCnt;
                int col = Convert.ToInt32(cData[0]);
                int colFrom = Convert.ToInt32(cData[1]);
                int colTo = Convert.ToInt32(cData[2]);

                // The first and last columns arrive 0-based and become Excel's 1-based columns;
                // for CmdData "4;0;5" the status is read from data column 4 and Excel columns 1 to
                // 6 are formatted.
                colFrom++;
                colTo++;

                object[,] vals = esi.EData.GetSingleColumnArray(col);

                // The array is passed by ref, so the loop reads whatever ConvertToNumber leaves in
                // vals.
                ConvertToNumber(ref vals);

                // Data row tmpRow maps to worksheet row tmpRow + 1; the loop runs vals.Length
                // times, which equals the row count because the array is one column wide.
                for (int tmpRow = 0; tmpRow < vals.Length; tmpRow++)
                {
                    Excel.Range rangeFrom = wksht.Cells[tmpRow + 1, colTo];
                    Excel.Range rangeTo = wksht.Cells[tmpRow + 1, colFrom];

                    Excel.Range range = wksht.Range[rangeFrom, rangeTo];
                    if (vals[tmpRow, 0] != null)
                    {
                        // Any value containing "Failed" or "Did not run" marks the row as failed;
                        // the continue skips the reset below so the red fill stays.
                        if (vals[tmpRow, 0].ToString().Contains("Failed") ||
                            vals[tmpRow, 0].ToString().Contains("Did not run"))
                        {
                            range.Interior.Color = ColorTranslator.ToOle(Color.Red);

                            Excel.Borders rangeBorders = range.Borders;
                            rangeBorders.LineStyle = XlLineStyle.xlContinuous;
                            rangeBorders.Weight = 2;
                            rangeBorders.Color = ColorTranslator.ToOle(Color.LightGray);
                            continue;
                        }
                    }

                    // Rows that did not fail, including empty ones, have their fill reset so
                    // highlighting from an earlier run is cleared.
                    range.Interior.ColorIndex = 0;
                }
            }
            finally
            {
                activeWksht.Select(Type.Missing);
            }
        }

        //***********************************************************************
        private void CreateMCOptimizationCharts(ExcelSheetInfo esi)
        //***********************************************************************
        {
            Excel.Worksheet wksht = null;

            wksht = GetWorksheetByType(esi.SheetId, esi.GetSheetName(), false);
            if (wksht == null)
            {
                throw new Exception($"Worksheet with Sheet Id of {esi.SheetId} not found. Cannot continue processing.");
            }

            if (wksht.Visible != XlSheetVisibility.xlSheetVisible)
            {
                wksht.Visible = XlSheetVisibility.xlSheetVisible;
            }

            // Chart position and size are Left, Top, Width and Height in points; both layouts end
            // at the same right edge, 475 + 915 and 525 + 865 both giving 1390, while a "Total
            // Cost - Chart" sheet gets a wider chart starting further left.
            ChartObjects charts = (ChartObjects)wksht.ChartObjects();
            ChartObject co;
            if (esi.SheetId.Contains("Total Cost - Chart"))
            {
                co = charts.Add(475.0, 15.0, 915.0, 525.0);
            }
            else
            {
                co = charts.Add(525.0, 15.0, 865.0, 525.0);
            }

            Chart chart = co.Chart;

            Excel.Range rng1;
            // The charted range runs from B3 down to column C at the last used row of column C, so
            // the chart covers two columns of data starting at row 3.
            rng1 = wksht.Cells[3, 2];
            Excel.Range rng2;
            rng2 = wksht.Cells[GetLastRowInColumn(3, wksht), 3];
            Excel.Range chartRange = wksht.Range[rng1, rng2];

            chart.SetSourceData(chartRange);
            chart.ChartType = Excel.XlChartType.xlColumnClustered;

        }
    }
}

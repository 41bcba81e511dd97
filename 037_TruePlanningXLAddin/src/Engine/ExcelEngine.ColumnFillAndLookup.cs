/*
 * Reads metric rows from a workbook's "Metrics" tab and attaches them to matching cost objects,
 * writes selected columns of data into a worksheet found by type, reads sheet data back, and finds
 * or creates worksheets. The two fill methods unhide a hidden target sheet, write each chosen
 * column as one block starting at row 3, and in a finally block restore the sheet's visibility and
 * reselect the sheet that was active before. Worksheets are located through GetWorksheetBySheetId
 * or by exact name. When creation is requested, a new sheet is added, picked out by comparing
 * sheet names before and after the add, and then renamed. Reads without headers also start at row
 * 3, so they line up with the rows the fills write.
 */
using Microsoft.Office.Interop.Excel;
using System;
using System.Collections.Generic;
using System.Linq;
using Excel = Microsoft.Office.Interop.Excel;
using System.Runtime.Versioning;
using TruePlanningXLBrain;
using System.Data;
using TruePlanningXLDomain;

namespace TruePlanningXLAddin.Engine
{
    public partial class ExcelEngine
    {

        #region Projects

        /// <summary>
        /// Opens the file read-only, copies columns A to F down to the last used row into memory,
        /// closes the workbook, and then walks the rows. Each row with a numeric order and a name
        /// belongs to a running cost-object block. Where that block matches an entry in coList by
        /// name and order, each recognised metric in the row is appended to that entry's myMetrics.
        /// </summary>
        private void GetMetrics(string fileName, List<string> metsUsed, List<CostObjectDef> coDefList, ref List<TPCostObject> coList)
        {
            Workbook wkbk = Globals.ThisAddIn.Application.Workbooks.Open(fileName, false, true);
            Excel.Worksheet sheet = null;
            foreach (Excel.Worksheet s in wkbk.Worksheets)
            {
                if (s.Name == "Metrics")
                {
                    sheet = s;
                    break;
                }
            }

            if (sheet == null)
            {
                throw new Exception(string.Format("Excel file: {0} did not contain a metrics tab", fileName));
            }

            // Only the first six columns are read, because the column constants below index no
            // further than 5.
            int lastRow = GetLastRowUsed(sheet);
            int lastCol = 6;

            Range r = sheet.Cells[1, 1];
            Range r2 = sheet.Cells[lastRow, lastCol];
            Range rng = sheet.Range[r, r2];

            // Value2 is read before Close, because the range belongs to the workbook that is about
            // to be closed.
            object[,] inputData = rng.Value2;
            wkbk.Close();

            const int METRIC_INSTANCE_ORDER = 0;
            const int METRIC_INSTANCE_NAME = 1;
            const int METHOD_NAME_COL = 3;
            const int METRIC_VAL_COL = 4;
            const int METRIC_UNIT_COL = 5;

            // curOrder starts at -1 so the first block becomes order 0. For rows (1,"A"), (1,"A"),
            // (2,"B") and (2,"C"), curOrder is 0, 0, 1, 2, because a new block starts when either
            // the order or the name changes.
            string curCOName = string.Empty;
            int curOrder = -1;
            int lastOrder = 0;
            for (int si = 1; si <= lastRow; si++)
            {
                // Gives the six cells of row si as strings, indexed by the column constants above.
                List<string> row = GetValuesRow(inputData, si, 6);
                if (!string.IsNullOrEmpty(row[METRIC_INSTANCE_NAME]))
                {
                    if (!string.IsNullOrEmpty(row[METRIC_INSTANCE_ORDER]))
                    {
                        string name = row[METRIC_INSTANCE_NAME];
                        int order = 0;
                        // A non-numeric order, such as a heading, skips the row and resets
                        // lastOrder to 0. The next numeric row then starts a new block, unless its
                        // order is also 0 and its name matches the current one.
                        if (int.TryParse(row[METRIC_INSTANCE_ORDER], out order) == false)
                        {
                            order = 0;
                            lastOrder = 0;
                        }
                        else
                        {
                            if (order != lastOrder)
                            {
                                lastOrder = order;
                                curCOName = name;
                                curOrder += 1;
                            }
                            else
                            {
                                if (curCOName != name)
                                {
                                    lastOrder = order;
                                    curCOName = name;
                                    curOrder += 1;
                                }
                            }

                            //is this a co we have?
                            var q1 = coList.Where(z => z.Name == curCOName && z.Order == curOrder);
                            // Matching needs both the name and the running block index, so coList
                            // entries must carry Order values counted the same way.
                            if (q1.Count() > 0)
                            {
                                TPCostObject tpCO = q1.First();

                                if(tpCO != null)
                                {
                                    if (!string.IsNullOrEmpty(row[METHOD_NAME_COL]))
                                    {

                                        if (!string.IsNullOrEmpty(row[METRIC_VAL_COL]))
                                        {
                                            //is this a metric belonging to one of the cos?
                                            var q2 = coDefList.Where(z => z.HasMetricByInternalName(row[METHOD_NAME_COL]));
                                            // A metric's internal name can appear in several
                                            // definitions, so each definition holding it is
                                            // checked.
                                            if (q2.Count() > 0)
                                            {
                                                foreach (CostObjectDef cod in q2)
                                                {
                                                    // Only the definition whose Name equals this cost
                                                    // object's DefinitionName yields a match. The
                                                    // display name comes from that definition's metric
                                                    // entry, while the internal name, value and unit
                                                    // come from the row.
                                                    var md1 = cod.myMetrics.Where(y => y.InternalName == row[METHOD_NAME_COL] && tpCO.DefinitionName == cod.Name);
                                                    if (md1.Count() > 0)
                                                    {
                                                        string mname = md1.First().Name;
                                                        TPMetric mv = new TPMetric()
                                                        {
                                                            Name = mname,
                                                            InternalName = row[METHOD_NAME_COL],
                                                            Value = row[METRIC_VAL_COL],
                                                            Unit = row[METRIC_UNIT_COL]
                                                        };
                                                        tpCO.myMetrics.Add(mv);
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

        #endregion

        #region Excel Utilities
        /// <summary>
        /// Writes each column of data whose zero-based index appears in colsUsed into the same
        /// column of the target sheet, starting at row 3. For k = 2 with 4 rows, the block is
        /// column 3, rows 3 to 6.
        /// </summary>
        private void FillShetWithDataByColumn(string sheetType, string sheetName, List<List<string>> data, List<int> colsUsed)
        {
            // The active sheet is kept so the finally block can select it again after the write.
            Excel.Worksheet actSheet = Globals.ThisAddIn.Application.ActiveSheet;
            // This default is replaced whenever the sheet is unhidden; it is only used when
            // modVisState is true.
            Excel.XlSheetVisibility visState = Excel.XlSheetVisibility.xlSheetVeryHidden;
            bool modVisState = false;
            Excel.Worksheet sheet = null;

            try
            {
                sheet = this.GetWorksheetByType(sheetType, sheetName, false);

                if (sheet == null)
                {
                    throw new Exception(string.Format("Worksheet with Sheet Id of {0} not found. Cannot continue processing.", sheetType));
                }

                // The sheet is made visible before writing and put back in the finally block, even
                // if the write throws.
                if (sheet.Visible != Excel.XlSheetVisibility.xlSheetVisible)
                {
                    visState = sheet.Visible;
                    sheet.Visible = Excel.XlSheetVisibility.xlSheetVisible;
                    modVisState = true;
                }

                ExcelData exData = new ExcelData();
                // After this call Data is indexed [row, column] from zero, with RowCnt rows and
                // ColCnt columns, as the loops below use it.
                exData.FillFromListListNoHeader(data);

                for(int k = 0; k < exData.ColCnt; k++)
                {
                    if (colsUsed.Contains(k))
                    {
                        object[,] objData = new object[exData.RowCnt, 1];

                        for(int j = 0; j < exData.RowCnt; j++)
                        {
                            // Null cells stay null in the block, so they are written as empty
                            // cells.
                            if (exData.Data[j, k] != null)
                            {
                                objData[j, 0] = exData.Data[j, k];
                            }
                        }

                        this.ConvertToNumber(ref objData);

                        int r = k + 1; //Represents 1 based column number in excel
                        // The last row is RowCnt + 2, because the data starts on row 3.
                        int r1 = exData.RowCnt + 2;

                        Excel.Range rngStart = sheet.Cells[3, r]; //move to datatable
                        Excel.Range rngEnd = sheet.Cells[r1, r]; //move to datatable
                        Excel.Range rng = sheet.Range[rngStart, rngEnd]; //move to datatable

                        // One assignment writes the whole column block in a single call to Excel.
                        rng.Value[Type.Missing] = objData;
                    }
                }
            }
            finally
            {
                // Only a visibility this method changed is restored, back to hidden or very
                // hidden.
                if (modVisState)
                {
                    if (sheet != null)
                    {
                        sheet.Visible = visState;
                    }
                }
                actSheet.Select();
            }
        }

        /// <summary>
        /// Writes DataTable columns into sheet columns chosen by headers, which maps a table column
        /// name to a zero-based sheet column. The entries are taken in sorted key order. For header
        /// "Cost" mapped to 4, with 10 table rows, the values go to column 5, rows 3 to 12.
        /// </summary>
        private void FillSheetWithDataByColumn(string sheetType, string sheetName, System.Data.DataTable data, SortedDictionary<string, int> headers)
        {
            Excel.Worksheet actSheet = Globals.ThisAddIn.Application.ActiveSheet;
            Excel.XlSheetVisibility visState = Excel.XlSheetVisibility.xlSheetVeryHidden;
            bool modVisState = false;
            Excel.Worksheet sheet = null;

            try
            {
                sheet = this.GetWorksheetByType(sheetType, sheetName, false);

                if (sheet == null)
                {
                    throw new Exception(string.Format("Worksheet with Sheet Id of {0} not found. Cannot continue processing.", sheetType));
                }

                if (sheet.Visible != Excel.XlSheetVisibility.xlSheetVisible)
                {
                    visState = sheet.Visible;
                    sheet.Visible = Excel.XlSheetVisibility.xlSheetVisible;
                    modVisState = true;
                }

                string[] colNames = new string[data.Columns.Count];
                int ii = 0;
                // The table's column names are gathered so each header can be checked before its
                // column is read.
                foreach (System.Data.DataColumn col in data.Columns)
                {
                    colNames[ii++] = col.ColumnName;
                }

                foreach (var kvp in headers)
                {
                    // The match is exact and case-sensitive. Headers with no column of that name
                    // in the table are skipped.
                    if (Array.Exists<string>(colNames, (s) => s.Equals(kvp.Key)))
                    {
                        // Field<string> reads every row of the column as a string, so the column
                        // must hold strings or nulls.
                        string[] vals = data.AsEnumerable().Select(s => s.Field<string>(kvp.Key)).ToArray();

                        // A table with no rows writes nothing, and the sheet column keeps its
                        // contents.
                        if (vals.Count() > 0)
                        {
                            int r = kvp.Value + 1; //Represents 1 based column number in excel
                            object[,] objData = new object[vals.Count(), 1];
                            for (int j = 0; j < vals.Count(); j++)
                            {
                                objData[j, 0] = vals[j];
                            }

                            this.ConvertToNumber(ref objData);
                            // The last row is 2 plus the row count, because writing starts on row
                            // 3.
                            int r1 = 2 + (vals.Count());

                            Excel.Range rngStart = sheet.Cells[3, r]; //move to datatable
                            Excel.Range rngEnd = sheet.Cells[r1, r]; //move to datatable
                            Excel.Range rng = sheet.Range[rngStart, rngEnd]; //move to datatable

                            rng.Value[Type.Missing] = objData;
                        }
                    }
                }
            }
            finally
            {
                if (modVisState)
                {
                    if (sheet != null)
                    {
                        sheet.Visible = visState;
                    }
                }
                actSheet.Select();
            }
        }

        /// <summary>
        /// Throws when no sheet of this type exists, and otherwise hands the sheet to the overload
        /// that reads it.
        /// </summary>
        private ExcelData GetSheetData(string sheetType, string sheetName, bool textOnly)
        {
            Excel.Worksheet sheet = this.GetWorksheetByType(sheetType, sheetName, false);

            if (sheet == null)
            {
                throw new Exception(string.Format("Worksheet with type: {0} not found. Cannot calculate.", sheetType));
            }

            return GetSheetData(sheet, textOnly);
        }

        /// <summary>
        /// Reads from row 3 to the last used row and column, so the first two rows are left out.
        /// With a last row of 10, RowCnt is 8.
        /// </summary>
        private ExcelData GetSheetDataNoHeaders(string sheetType, string sheetName)
        {
            Excel.Worksheet sheet = this.GetWorksheetByType(sheetType, sheetName, false);

            if (sheet == null)
            {
                throw new Exception(string.Format("Worksheet with type: {0} not found. Cannot calculate.", sheetType));
            }

            int lastRow = GetLastRowUsed(sheet);
            int lastCol = GetLastColumnUsed(sheet);

            Excel.Range r = sheet.Cells[3, 1];
            Excel.Range r2 = sheet.Cells[lastRow, lastCol];
            Excel.Range rng = sheet.Range[r, r2];

            // Value2 returns an array that starts at index 1.
            object[,] data = rng.Value2;

            // The values are copied into an array of the same shape whose indexes start at 0,
            // keeping their order.
            object[,] copy = new object[data.GetLength(0), data.GetLength(1)];
            int len = data.GetLength(0) * data.GetLength(1);
            Array.Copy(data, data.GetLowerBound(0), copy, copy.GetLowerBound(0), len);

            return new ExcelData()
            {
                RowCnt = (lastRow - 2),
                ColCnt = lastCol,
                Data = copy
            };
        }
        
        /// <summary>
        /// Looks up a sheet in the active workbook by exact name. If it is missing and create is
        /// true, a sheet is added and given that name.
        /// </summary>
        private Excel.Worksheet GetworksheetBySheetName(string name, bool create)
        {
            Excel.Worksheet sheet = null;

            foreach (Excel.Worksheet wSheet in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
            {
                if (wSheet.Name == name)
                {
                    sheet = wSheet;
                    break;
                }
            }

            if ((sheet == null) & create)
            {
                //Lets give it a shot adding the sheet
                List<string> workSheetNames = new List<string>();
                foreach (Excel.Worksheet wSheet in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
                {
                    workSheetNames.Add(wSheet.Name);
                }

                // The new sheet takes Excel's default name, so it is found as the one name missing
                // from the earlier list.
                Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets.Add();

                foreach (Excel.Worksheet wSheet in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
                {
                    if (!workSheetNames.Contains(wSheet.Name))
                    {
                        sheet = wSheet;
                        sheet.Name = name;
                    }
                }
            }

            return sheet;
        }

        /// <summary>
        /// Finds a sheet through GetWorksheetBySheetId. When it is missing and create is true, a
        /// new sheet is added and named sheetName. If that name is taken, _1 up to _999 is
        /// appended, so "Data" becomes "Data_1", or "Data_2" if "Data_1" also exists. Cell A1 then
        /// gets sheetType.
        /// </summary>
        private Excel.Worksheet GetWorksheetByType(string sheetType, string sheetName, bool create)
        {
            Excel.Worksheet rc = GetWorksheetBySheetId(sheetType);

            if ((rc == null) & create)
            {
                //Lets give it a shot adding the sheet
                List<string> workSheetNames = new List<string>();
                foreach (Excel.Worksheet wSheet in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
                {
                    workSheetNames.Add(wSheet.Name);
                }

                Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets.Add();

                foreach (Excel.Worksheet wSheet in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
                {
                    if (!workSheetNames.Contains(wSheet.Name))
                    {
                        rc = wSheet;

                        // The check is against the names that existed before the add, so the new
                        // sheet's own default name never counts as a clash.
                        if (!workSheetNames.Contains(sheetName))
                        {
                            rc.Name = sheetName;
                        }
                        else
                        {
                            bool assigned = false;
                            for (int k = 1; k < 1000; k++)
                            {
                                string name2 = string.Format("{0}_{1}", sheetName, k.ToString());
                                if (!workSheetNames.Contains(name2))
                                {
                                    rc.Name = name2;
                                    assigned = true;
                                    break;
                                }
                            }

                            // The exception is thrown only after all 999 suffixed names are
                            // already in use.
                            if (!assigned)
                            {
                                throw new Exception(string.Format("Cannot load Project. An Excel worksheet with a unique name for the {0} sheet could not be created", sheetType));
                            }
                        }
                    }
                }

                // A1 is written only on the creation path. A sheet that was found keeps its
                // existing A1.
                rc.Cells[1, 1].Value = sheetType;
            }
            return rc;
        }


        #endregion

    }
}

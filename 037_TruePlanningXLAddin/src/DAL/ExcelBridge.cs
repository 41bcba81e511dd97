using System;
using System.Linq;
using System.Collections.Generic;
using System.Data;
using System.Reflection;
using TruePlanningXLDomain;
using TruePlanningXLVM;
using TruePlanningXLDAL;
using TruePlanningXLBrain;
using Excel = Microsoft.Office.Interop.Excel; 

namespace TruePlanningXLAddin.DAL
{

    public class ExcelBridge : IExcelBridge
    {

        /// <summary>
        /// Reformat the Sheet from the dataTable. minor differences between this one and the List<List<string>> one.
        /// 1) This one doesn't dump the set data from inData into the ReportGlobals Design Sheet - just to the Data Set Sheet.
        /// 2) This one adds a header row, the alternate one just dumps and reformats whatever is in there already
        /// </summary>
        /// <param name="sheetName"></param>
        /// <param name="dt"></param>
        /// <param name="titleCellVal"></param>
        public void ReformatSheet(string sheetName, DataTable dt, string titleCellVal)
        {
            // Clearing from A1 to the last cell of the grid removes anything left over from an
            // earlier, larger write, so old rows and columns beyond the new table don't remain.
            Excel.Worksheet wks = GetWorksheet(sheetName, true);
            Excel.Range st = wks.Cells[1, 1];
            Excel.Range ec = wks.Cells[wks.Rows.Count, wks.Columns.Count];
            wks.Range[st, ec].Clear();
            ExcelData rgData = new ExcelData();
            rgData.FillFromDataTable(dt, titleCellVal);
            // The target range must have exactly RowCnt by ColCnt cells to match the array
            // assigned to Value2. For example, 4 rows and 3 columns fill A1:C4.
            st = wks.Cells[1, 1];
            ec = wks.Cells[rgData.RowCnt, rgData.ColCnt];
            wks.Range[st, ec].Value2 = rgData.Data;
        }

        //reformat the sheet.
        public void ReformatSheet(string sheetName, List<List<string>> inData, string titleCellVal)
        {
            Excel.Worksheet wks = GetWorksheet(sheetName, true);
            
            Excel.Range st = wks.Cells[1, 1];
            Excel.Range ec = wks.Cells[wks.Rows.Count, wks.Columns.Count];
            wks.Range[st, ec].Clear();

            //convert inData into an array and push to Excel.
            ExcelData rgData = new ExcelData();
            // Unlike the DataTable overload, the row count here includes the header row built from
            // titleCellVal, so the block still starts at A1.
            rgData.FillFromListList(inData, titleCellVal); //title of the columns is the titleCellVal.

            st = wks.Cells[1, 1];
            ec = wks.Cells[rgData.RowCnt, rgData.ColCnt];
            wks.Range[st, ec].Value2 = rgData.Data;
        }

        public void ReformatSheet(string sheetName, List<List<string>> inData)
        {
            Excel.Worksheet wks = GetWorksheet(sheetName, true);

            Excel.Range st = wks.Cells[1, 1];
            Excel.Range ec = wks.Cells[wks.Rows.Count, wks.Columns.Count];
            wks.Range[st, ec].Clear();

            //convert inData into an array and push to Excel.
            ExcelData rgData = new ExcelData();
            // No header row is added, so row 1 of the sheet takes the first entry of inData.
            rgData.FillFromListListNoHeader(inData); 
           
            st = wks.Cells[1, 1];
            ec = wks.Cells[rgData.RowCnt, rgData.ColCnt];
            wks.Range[st, ec].Value2 = rgData.Data;
        }

        /// <summary>
        /// Row 1 holds each column's type and row 2 holds its name. The returned list has one entry
        /// per column up to the last used one, so list index i matches sheet column i+1.
        /// </summary>
        public List<Header> GetHeadersFromSheet(string sheetType)
        {
 
            //get the worksheetByType
            Excel.Worksheet wks = GetWorksheetByType(sheetType, true);

            //get the last Column in the worksheet.
            int lastCol = GetLastColumnUsed(wks);

            Excel.Range st = wks.Cells[1, 1];
            Excel.Range ec = wks.Cells[2, lastCol];
            Excel.Range rg = wks.Range[st, ec];
            // Value2 returns an array indexed from 1 in both dimensions, so data[2, i] is row 2 of
            // sheet column i.
            object[,] data=(object[,])rg.Value2;

            List<Header> headers = new List<Header>();
            
            for (int i = 1; i <= lastCol; i++)
            {
                // A column with no name in row 2 gets a null entry instead of being skipped, which
                // keeps later entries aligned with their columns.
                if (data[2, i] == null)
                {
                    headers.Add(null);
                }
                else
                {
                    string ht = string.Empty;
                    if (data[1, i]!=null)
                        ht = data[1, i].ToString();

                    Header h = new Header()
                    {
                        Name = data[2, i].ToString(),
                        Type = ht
                    };

                    headers.Add(h);
                }
            }

            return headers;
        }

        public void FillSheetWithData(string sheetType, List<List<string>> data)
        {
            // The active sheet is captured before any work so the finally block can reselect it,
            // even when the write throws.
            Excel.Worksheet initSheet = Globals.ThisAddIn.Application.ActiveSheet;
            // This value is only read back if the sheet had to be made visible.
            Excel.XlSheetVisibility saveVis = Excel.XlSheetVisibility.xlSheetVeryHidden;
            bool changedVis = false;
            Excel.Worksheet wks = null;
            try
            {
                //get the wks object that matches the sheetType
                wks = GetWorksheetByType(sheetType, false);
                if (wks == null)
                {
                    throw new Exception(string.Format("Worksheet with Sheet Id of {0} not found. Cannot continue processing.", sheetType));
                }
                else
                {
                    // The sheet is made visible before writing to it.
                    if (wks.Visible != Excel.XlSheetVisibility.xlSheetVisible)
                    {
                        saveVis = wks.Visible;
                        changedVis = true;
                        wks.Visible = Excel.XlSheetVisibility.xlSheetVisible;
                    }
                    
                    //clear the Table below the headers
                    Excel.Range stc = wks.Cells[3, 1];
                    Excel.Range endc = wks.Cells[wks.Rows.Count, wks.Columns.Count];
                    wks.Range[stc, endc].Clear();

                    ExcelData dat = new ExcelData();
                    dat.FillFromListListNoHeader(data);

                    //Push data to wks.
                    int rowStart = 3;
                    // rowEnd is inclusive. For example, 5 data rows starting at row 3 end at row
                    // 7.
                    int rowEnd = rowStart + dat.RowCnt-1;
                    Excel.Range st = wks.Cells[rowStart, 1];

                    Excel.Range ec = wks.Cells[rowEnd, dat.ColCnt];

                    wks.Range[st, ec].Value2 = dat.Data;

                }
            }
            finally
            {
                if (changedVis)
                {
                    if (wks != null)
                        wks.Visible = saveVis;
                }

                //Put the original sheet back as the active sheet and ensure that Excel exits cell editing mode.
                initSheet.Select(Missing.Value);
            }
        }

        /// <summary>
        /// Get the worksheet name sheet that has the matching sheetID on it.
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public string GetExcelSheetWithId(string id)
        {
            // An empty string is returned when no sheet has id in A1. Callers must check for it
            // before using the result as a name.
            string ret = string.Empty;

            foreach (Excel.Worksheet ws in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
            {
                Excel.Range st = ws.Cells[1, 1];
                // Only the first sheet whose A1 text equals id matches, and the comparison is
                // case-sensitive.
                if (st.Value != null && st.Value.ToString() == id)
                {
                    ret = ws.Name;
                    break;
                }

            }

            return ret;
        }


        
        public void GetMetrics(string fileName, List<string> metsUsed, List<CostObjectDef> coDefList, ref List<TPCostObject> coList)
        {
            //-------------------------
            //Open the file as read only
            //-------------------------
            Excel.Workbook metWbk = Globals.ThisAddIn.Application.Workbooks.Open(fileName,
                    UpdateLinks: false, ReadOnly: true);

            Excel.Worksheet metSheet = null;
            foreach (Excel.Worksheet wks in metWbk.Worksheets)
            {
                // The tab name must be exactly "Metrics", and the match is case-sensitive.
                if (wks.Name == "Metrics")
                {
                    metSheet = wks;
                    break;
                }
            }

            if (metSheet == null)
            {
                throw new Exception(string.Format("Excel file: {0} did not contain a metrics tab", fileName));
            }

            //--------------------------
            //Read Data from Spreadsheet
            //--------------------------
            int lastRow = GetLastRowUsed(metSheet);
            int lastCol = 6; //The data should be in A-F - but be careful if more data starts getting added.
            Excel.Range st = metSheet.Cells[1, 1];
            Excel.Range ec = metSheet.Cells[lastRow, lastCol];
            Excel.Range rg = metSheet.Range[st, ec];
            object[,] data = (object[,])rg.Value2;

            //----------------
            //Close the sheet
            //----------------
            metWbk.Close();

            // These are zero-based indexes into the list built by GetValuesRow from columns A to
            // F. Column C, at index 2, is never read.
            int ordinalCol = 0;
            int coNameCol = 1;
            int outputNameCol = 3;
            int valueCol = 4;
            int unitCol = 5;

            int curOrdinal = 0;
            string curCOName=string.Empty;
            // curOrder counts cost objects in the order they appear in the file. The first one
            // seen becomes 0, the next 1, and so on. It is matched against TPCostObject.Order.
            int curOrder = -1; //The first time through, we are going to increment it.
            for (int r = 1; r <= lastRow; r++)
            {
                List<string> row = GetValuesRow(data, r, 6);

                // A row is skipped when its ordinal or its cost-object name is blank. This drops
                // blank lines and partly filled rows.
                if (!(string.IsNullOrEmpty(row[ordinalCol]) || string.IsNullOrEmpty(row[coNameCol])))
                {
                    //We are looking for to get anything but the header or blank lines.
                    string coName = row[coNameCol];
                    int ord;
                    // A non-numeric ordinal, such as a header label, resets curOrdinal to 0. The
                    // next numeric row then counts as a new cost object even if its ordinal
                    // repeats the one before the reset.
                    if (!int.TryParse(row[ordinalCol], out ord))
                    {
                        //--------------------------
                        //reset the curOrdinal to zero - this will trigger the header or blank cell.
                        //--------------------------
                        ord = 0;
                        curOrdinal = 0;
                    }
                    else
                    {
                        //We moved to the next CO
                        if (ord != curOrdinal)
                        {
                            curOrdinal = ord;
                            curCOName = coName;
                            curOrder += 1;
                        }
                        else if (curCOName != coName)
                        {
                            //this should not happen in sequence, but who knows with excel files.
                            curOrdinal = ord;
                            curCOName = coName;
                            curOrder += 1;
                        }

                        //--------------------------
                        //See if we have a CO that matches the name e.g. Name=Seg 1
                        //--------------------------
                        IEnumerable<TPCostObject> cos = coList.Where(z => z.Name == curCOName && z.Order == curOrder);

                        if (cos.Count() != 0)
                        {
                            TPCostObject tpCO = cos.First();
                            if (tpCO != null)
                            {
                                // A metric row is only stored when it has both an output name and
                                // a value. The unit may be empty.
                                if (!(string.IsNullOrEmpty(row[outputNameCol]) || string.IsNullOrEmpty(row[valueCol])))
                                {
                                    //--------------------
                                    //Find the output location for the metric - how we store it internally based on the CO def
                                    //--------------------
                                    IEnumerable<CostObjectDef> lDefs = coDefList.Where(z => z.HasMetricByInternalName(row[outputNameCol]));
                                    if (lDefs.Count()!=0)
                                    {
                                        //There could potentially be more than one output definintion with the
                                        // same metric name e.g. metric1 in CO: Seg1 goes to Y48 and metric1 in CO: Seg2 goes to B42
                                        foreach (CostObjectDef cod in lDefs)
                                        {
                                            // The check on tpCO.DefinitionName limits each match
                                            // to the definition this cost object uses. A metric is
                                            // then added once for each definition that matches,
                                            // not once overall.
                                            IEnumerable<MetricDef> metas = cod.myMetrics.Where(y => y.InternalName == row[outputNameCol] && tpCO.DefinitionName == cod.Name);
                                            if (metas.Count() != 0)
                                            {
                                                // The display name comes from the first matching
                                                // MetricDef. The internal name comes from the file.
                                                string name = metas.First().Name;
                                                //---------------------
                                                //Add the internal name.
                                                //---------------------
                                                TPMetric tpM = new TPMetric()
                                                {
                                                    Name = name,
                                                    InternalName = row[outputNameCol],
                                                    Value = row[valueCol],
                                                    Unit = row[unitCol],
                                                };

                                                tpCO.myMetrics.Add(tpM);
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

        //Sigh - TruePlanning does not store the column order of the data in the Reporting.Globals Sheet
        // So we had to glean the order from the order we found the column name in. This function fills the array
        // by the column specified based on ordinal position.
        public void FillShetWithDataByColumn(string sheetType, List<List<string>> data, List<int>colsUsed)
        {
            Excel.Worksheet initSheet = Globals.ThisAddIn.Application.ActiveSheet;
            Excel.XlSheetVisibility saveVis = Excel.XlSheetVisibility.xlSheetVeryHidden;
            bool changedVis = false;
            Excel.Worksheet wks = null;
            try
            {
                //get the wks object that matches the sheetType
                wks = GetWorksheetByType(sheetType, false);
                if (wks == null)
                {
                    throw new Exception(string.Format("Worksheet with Sheet Id of {0} not found. Cannot continue processing.", sheetType));
                }
                else
                {
                    if (wks.Visible != Excel.XlSheetVisibility.xlSheetVisible)
                    {
                        saveVis = wks.Visible;
                        changedVis = true;
                        wks.Visible = Excel.XlSheetVisibility.xlSheetVisible;
                    }

                    //We do not need to clear the sheet because we are only writing to certain columns. Let the sheet "clear" take care of that.

                    ExcelData dat = new ExcelData();
                    dat.FillFromListListNoHeader(data);

                    // j is a zero-based column index into dat.Data. colsUsed must use the same
                    // zero-based numbering.
                    for (int j = 0; j < dat.ColCnt; j++) 
                    {
                        if (colsUsed.Contains(j))
                        {
                            //Although the data start out in a array, we have to move it in one frame at a time.
                            object[,] colData = new object[dat.RowCnt, 1];
                            for (int i = 0; i < dat.RowCnt; i++)
                            {
                                // Null cells stay null in colData. Writing null leaves the target
                                // cell empty.
                                if (dat.Data[i, j] != null)
                                {
                                    colData[i, 0] = dat.Data[i, j];
                                }
                            }
                            
                            //Push the array into a single column.
                            int col = j + 1;
                            // Data starts at row 3. For example, 4 rows fill rows 3 to 6.
                            int rowEnd = dat.RowCnt + 2;
                            Excel.Range st = wks.Cells[3, col];
                            Excel.Range ec = wks.Cells[rowEnd, col];
                            wks.Range[st, ec].Value2 = colData;
                        }
                    }

                }
            }
            finally
            {
                if (changedVis)
                {
                    if (wks != null)
                        wks.Visible = saveVis;
                }

                //Put the original sheet back as the active sheet and ensure that Excel exits cell editing mode.
                initSheet.Select(Missing.Value);
            }
        }

        public void FillSheetWithDataByColumn(string sheetType, DataTable data, SortedDictionary<string,int>headers)
        {
            //The "headers" in this context is a dictionary mapping the columns in Excel to the label from Rally.

            Excel.Worksheet initSheet = Globals.ThisAddIn.Application.ActiveSheet;
            Excel.XlSheetVisibility saveVis = Excel.XlSheetVisibility.xlSheetVeryHidden;
            bool changedVis = false;
            Excel.Worksheet wks = null;
            try
            {
                //get the wks object that matches the sheetType
                wks = GetWorksheetByType(sheetType, false);
                if (wks == null)
                {
                    throw new Exception(string.Format("Worksheet with Sheet Id of {0} not found. Cannot continue processing.", sheetType));
                }
                else
                {
                    if (wks.Visible != Excel.XlSheetVisibility.xlSheetVisible)
                    {
                        saveVis = wks.Visible;
                        changedVis = true;
                        wks.Visible = Excel.XlSheetVisibility.xlSheetVisible;
                    }
                    //clear the Table below the headers
                    //We do not need to clear the sheet because we are only writing to certain columns. Let the sheet "clear" take care of that.

                    //get the headers off the incoming data.
                    string[] arrHeaders = new string[data.Columns.Count];
                    int i = 0;
                    foreach (DataColumn dc in data.Columns)
                    {
                        // Column names are collected in DataTable order only so they can be tested
                        // for membership. The position in Excel comes from the dictionary value,
                        // not from this order.
                        arrHeaders[i++] = dc.ColumnName;
                    }

                    //Step thru the headers, first extract the data one at a time, put it an array, and move it over.
                    foreach (KeyValuePair<string,int> kvp in headers)
                    {
                        // The match is exact and case-sensitive. Dictionary labels with no column
                        // of the same name are skipped.
                        if (Array.Exists<string>(arrHeaders, s=>s.Equals(kvp.Key)))
                        {
                            //Ok, a label in Excel got is directly found in the labels returned from the API. Now lets grab the data and reformat it.
                            string[] rallyData = ((from s in data.AsEnumerable()
                                                   select s.Field<string>(kvp.Key)).ToArray());

                            if (rallyData.Count() > 0)
                            {
                                //Although the data start out in a array, we have to move it in one frame at a time.
                                int column = kvp.Value + 1; //do not forget to convert from the 0 based collection offset.
                                object[,] colData = new object[rallyData.Count(), 1];
                                for (int j = 0; j < rallyData.Count(); j++)
                                {
                                    colData[j, 0] = rallyData[j];
                                }

                                //Push the array into a single column.
                                int colStart = column;
                                // rowEnd is inclusive and data starts at row 3. For example, 10
                                // rows end at row 12.
                                int rowEnd = 2 + (rallyData.Count());

                                Excel.Range st = wks.Cells[3, colStart];
                                Excel.Range ec = wks.Cells[rowEnd, colStart];
                                wks.Range[st, ec].Value2 = colData;
                            }
                            //else do not attempt to write the data - clearing has already happened and the width of the column is set.
                        }
                    }

                   
                }
            }
            finally
            {
                if (changedVis)
                {
                    if (wks != null)
                        wks.Visible = saveVis;
                }

                //Put the original sheet back as the active sheet and ensure that Excel exits cell editing mode.
                initSheet.Select(Missing.Value);
            }
        }

        /// <summary>
        /// Get the data from the report sheet into a list of Lists of Strings - get it ready for upload.
        /// </summary>
        /// <param name="sheetType"></param>
        /// <returns></returns>
        public ExcelData GetSheetData(string sheetType)
        {
            ExcelData ret = new ExcelData();

            Excel.Worksheet wks = GetWorksheetByType(sheetType, false);
            if (wks == null)
            {
                throw new Exception(string.Format("Worksheet with type: {0} not found. Cannot calculate.", sheetType));
            }
            else
            {
                //Get the used range nect
                int rowMax = GetLastRowUsed(wks);
                int colMax = GetLastColumnUsed(wks);
                Excel.Range st = wks.Cells[1, 1];
                Excel.Range ec = wks.Cells[rowMax, colMax];

                Excel.Range rg = wks.Range[st, ec];
                // Data stays the array returned by Value2, which is indexed from 1 in both
                // dimensions.
                ret.Data = (object[,])rg.Value2;
                ret.RowCnt = rowMax;
                ret.ColCnt = colMax;
            }
            return ret;
        }

        #region PrivateHelpers

        private Excel.Worksheet GetWorksheet(string name, bool create)
        {
            Excel.Worksheet ret = null;

            // This looks up the sheet by its tab name, unlike GetWorksheetByType, which looks at
            // the id in A1.
            foreach (Excel.Worksheet ws in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
            {
                if (ws.Name == name)
                {
                    ret = ws;
                    break;
                }
            }

            if (ret == null & create)
            {
                //Better add one
                List<string> preSheetList = new List<string>(); //to get the added sheet name
                foreach (Excel.Worksheet ws in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
                {
                    preSheetList.Add(ws.Name);
                }
                Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets.Add();
                foreach (Excel.Worksheet ws in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
                {
                    if (!preSheetList.Contains(ws.Name))
                    {
                        ret = ws;
                        // Setting the tab name throws when Excel rejects the name, for example
                        // when it is too long or has characters Excel does not allow.
                        ret.Name = name;
                    }
                }
            }

            return ret;
        }

        private Excel.Worksheet GetWorksheetByType(string sheetType, bool create)
        {
            Excel.Worksheet ret = null;

            foreach (Excel.Worksheet ws in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
            {
                Excel.Range r = ws.Cells[1, 1];
                // The sheet is identified by the text in A1, not by its tab name. Users can rename
                // the tab and the lookup still works.
                if (r.Value != null && r.Value.ToString() == sheetType)
                {
                    ret = ws;
                    break;
                }
            }

            if (ret == null & create)
            {
                //Better add one
                List<string> preSheetList = new List<string>(); //to get the added sheet name
                foreach (Excel.Worksheet ws in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
                {
                    preSheetList.Add(ws.Name);
                }
                Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets.Add();
                foreach (Excel.Worksheet ws in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
                {
                    if (!preSheetList.Contains(ws.Name))
                    {
                        ret = ws;
                        // Spaces are replaced so the type can be used as a tab name. If that name
                        // is taken, the suffixes _1 to _999 are tried in order.
                        string newName = sheetType.Replace(" ", "_");
                        if (!preSheetList.Contains(newName))
                        {
                            ret.Name = newName;
                        }
                        else
                        {
                            //make the name unique
                            bool found = false;
                            for (int i = 1; i < 1000; i++)
                            {
                                string alt = string.Format("{0}_{1}", newName, i.ToString());
                                if (!preSheetList.Contains(alt))
                                {
                                    ret.Name = alt;
                                    found = true;
                                    break;
                                }
                            }
                            // If all 999 suffixed names are already used, the add fails with an
                            // exception. The new blank sheet stays in the workbook.
                            if (!found)
                            {
                                throw new Exception(string.Format("Cannot load Project. An Excel worksheet with a unique name for the {0} sheet could not be created", sheetType));
                            }
                        }
                    }
                }
                //add the sheet id
                Excel.Range r = ret.Cells[1, 1];
                r.Value = sheetType;
            }

            return ret;
        }

        private int GetLastRowUsed(Excel.Worksheet ws)
        {
            // The search for "*" runs backwards by rows from the first cell, which wraps around to
            // the last cell. The first hit is therefore the lowest row that holds any value.
            return ws.Cells.Find("*", System.Reflection.Missing.Value,
                                       System.Reflection.Missing.Value, System.Reflection.Missing.Value,
                                       Excel.XlSearchOrder.xlByRows,
                                       Excel.XlSearchDirection.xlPrevious, false,
                                       System.Reflection.Missing.Value,System.Reflection.Missing.Value).Row;
        }

        private int GetLastColumnUsed(Excel.Worksheet ws)
        {
            // This is the same backward search done by columns, so it returns the rightmost column
            // that holds any value in any row.
            return ws.Cells.Find("*", System.Reflection.Missing.Value,
                                      System.Reflection.Missing.Value, System.Reflection.Missing.Value,
                                      Excel.XlSearchOrder.xlByColumns,
                                      Excel.XlSearchDirection.xlPrevious, false,
                                      System.Reflection.Missing.Value, System.Reflection.Missing.Value).Column;

        }

        /// <summary>
        /// row and the columns are read as indexes from 1, matching the array returned by Value2.
        /// Null cells become empty strings, so the result always has exactly colCnt entries.
        /// </summary>
        private List<string> GetValuesRow(object[,] values, int row, int colCnt)
        {
            List<string> ret = new List<string>();
            for (int i = 1; i <= colCnt; i++)
            {
                if (values[row, i] == null)
                {
                    ret.Add(string.Empty);
                }
                else
                {
                    ret.Add(values[row, i].ToString());
                }
            }

            return ret;
        }

        #endregion

    }
}

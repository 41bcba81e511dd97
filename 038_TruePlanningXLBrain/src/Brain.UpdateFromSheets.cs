using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using TruePlanningXLDomain;
using TruePlanningXLDAL;



namespace TruePlanningXLBrain
{
    public partial class Brain: IBrain
    {
        #region public methods

        #region update data methods
        /// <summary>
        /// Sends the Worksheet Sets sheet to the engine. When newWorksheet is false, sets named on
        /// the sheet but not in the project are first added to the project with their country and
        /// escalation set. When it is true, every set on the sheet is renamed to a name not already
        /// in the project, and rows are sent together with the headers.
        /// </summary>
        private void UpdateWorksheetData(bool newWorksheet)
        {
            LogMsg("UpdateWorksheetData - Start");
            // The command below fills myEDList only when the sheet exists, so the list must be
            // cleared first. Otherwise data from an earlier call would look like a sheet that was
            // found.
            myEDList = null;
            esiSet = false;
            ExcelSheetInfo ei = new ExcelSheetInfo(myPrefs);
            ei.Command = "ExcelCmd_CheckForSheetById";
            ei.SheetId = "Worksheet Sets";
            eb.myCmd.ExcelCmd(ei);
            //update worksheets needs to either create the sheet or update data
            if (myEDList == null)
            {
                return;
            }
            LogMsg("UpdateWorksheetData - Getting worksheet set data from Excel");
            ExcelData ed = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Worksheet Sets");
            if (ed == null || ed.Data == null)
            {
                throw new Exception("Could not get Worksheet Set data to update");
            }
            LogMsg("UpdateWorksheetData - Got sheet data");
            // Existing set names come from the project, not the sheet. They decide which names
            // count as new, and later they are the list of taken names used for renaming.
            ExcelData edExisting = eb.myTP.GetWorksheetSetData(TPFileName).First();

            //if adding a worksheet set, only use the worksheet names and first column that contains data for that worksheet
            //then add the missing data
            int eName = edExisting.GetColumnNumberForHeader(1, "Escalation Set");
            int countryName = edExisting.GetColumnNumberForHeader(1, "Country");
            int wName = edExisting.GetColumnNumberForHeader(1, "Worksheet");
            //get existing Worksheet Set names
            List<string> wsList = new List<string>();
            object[,] workArr = edExisting.Data;
            // Rows 0 and 1 hold headers, so data starts at row 2. The column index found in the
            // project data is also used to read the sheet, so both must have the same column
            // layout.
            for (int row = 2; row < edExisting.RowCnt; row++)
            {
                if (workArr[row, wName] != null && !string.IsNullOrEmpty(workArr[row, wName].ToString()))
                {
                    if (!wsList.Contains(workArr[row, wName].ToString()))
                    {
                        wsList.Add(workArr[row, wName].ToString());
                    }
                }
            }
            //get new Worksheet names
            SortedList<string, int> newwsList = new SortedList<string, int>();
            List<string> wsProcessed = new List<string>();
            object[,] arr = ed.Data;
            // A SortedList keeps only the first row for each new name, and that row supplies the
            // country and escalation set. Because of the sorting, sets are added in name order,
            // not sheet order.
            for (int row = 2; row < ed.RowCnt; row++)
            {
                if (arr[row, wName] != null && !string.IsNullOrEmpty(arr[row, wName].ToString())
                     && !wsList.Contains(arr[row, wName].ToString()) && !newwsList.ContainsKey(arr[row, wName].ToString()))
                {
                    newwsList.Add(arr[row, wName].ToString(), row);
                }
            }
            foreach (KeyValuePair<string, int> kvp in newwsList)
            {
                int rowSt = kvp.Value;
                string wsName = kvp.Key;
                //get country and escalation set from first occurrance of worksheet
                if (arr[rowSt, countryName] == null || string.IsNullOrEmpty(arr[rowSt, countryName].ToString()))
                {
                    throw new Exception("Worksheet set: " + wsName + " cannot be created because the country name is missing");
                }
                int otherRow = rowSt;
                // The escalation set may be blank on the first row of a set and given on the row
                // after it. No other rows are checked. The next row is used only if it exists and
                // belongs to the same set.
                if (arr[otherRow, eName] == null || string.IsNullOrEmpty(arr[otherRow, eName].ToString()))
                {
                    //see if next row has it
                    otherRow = rowSt + 1;
                    if (otherRow >= ed.RowCnt || arr[otherRow, wName] == null || arr[otherRow, wName].ToString() != wsName
                        || arr[otherRow, eName] == null || string.IsNullOrEmpty(arr[otherRow, eName].ToString()))
                    {
                        throw new Exception("Worksheet set: " + wsName + " cannot be created because the Escalation Set name is missing");
                    }
                }
                //all good, rows for all columns will need to be created when submitting the CSV
                wsName = wsName + ";" + arr[rowSt, countryName].ToString() + ";" + arr[otherRow, eName].ToString();
                wsProcessed.Add(wsName);
            }
            //add a row with the country and escalation for new worksheets, only process the next rows as new data mapped to all columns
            if (!newWorksheet)
            {
                foreach (string newws in wsProcessed)
                {
                    string name = TPFileName + ";" + newws;
                    eb.myTP.AddWorksheetSet(name);
                }
            }
            //pre-parse - check and clean values for dates ... parse what we can with the TP dates in mind
            //blank, not a date or number is none
            int edateCol = ed.GetColumnNumberForHeader(1, "Economic Base Year");
            if (edateCol < 0)
            {
                throw new Exception("Economic Base Year header not found in Worksheet Set data, cannot update dates to proper format, cannot complete calculation");
            }
            // Whatever the cell holds is rewritten as a short date string for the current culture,
            // or as null. Text that parses as a date is kept. A positive number is read as an OLE
            // Automation date; for example, 36526 becomes 1/1/2000. Zero, negative values and
            // anything else become null.
            for (int row = 2; row < ed.RowCnt; row++)
            {
                object vobj = ed.GetCell(row, edateCol);
                if (vobj == null)
                {
                    ed.SetCell(row, edateCol, null);
                }
                else
                {
                    double val = 0;
                    DateTime myDate = DateTime.MinValue;
                    if (DateTime.TryParse(vobj.ToString(), out myDate))
                    {
                        ed.SetCell(row, edateCol, myDate.ToShortDateString());
                    }
                    else
                    {

                        val = CO2D(vobj);
                        if (val > 0)
                        {
                            DateTime d = DateTime.FromOADate(val);
                            ed.SetCell(row, edateCol, d.ToShortDateString());
                        }
                        else
                        {
                            ed.SetCell(row, edateCol, null);
                        }
                    }
                }
            }
            if (newWorksheet)
            {
                //get a list of the new rows only
                // create new worksheetset names, replacing the names with generated names - update the rows
                List<string> rowList = new List<string>();
                object[,] narr = ed.Data;
                for (int row = 2; row < ed.RowCnt; row++)
                {
                    if (narr[row, wName] != null && !string.IsNullOrEmpty(narr[row, wName].ToString())
                     && !rowList.Contains(narr[row, wName].ToString()))
                    {
                        rowList.Add(narr[row, wName].ToString());
                    }
                }
                //go through the uploaded list and find a unique name for each
                foreach (string newws in rowList)
                {
                    string newname = newws;
                    //all existing set names are in wsList
                    CreateNewSetName(ref newname, wsList);
                    //update the new name in the uploaded set
                    wsList.Add(newname);
                    //only need to update if different
                    if (newws != newname)
                    {
                        //search every data row, because rows of this set can appear anywhere on the sheet
                        for (int row = 2; row < ed.RowCnt; row++)
                        {
                            if (narr[row, wName] != null && narr[row, wName].ToString() == newws)
                            {
                                ed.SetCell(row, wName, newname);
                            }
                        }
                    }

                }

                LogMsg("UpdateWorksheetData - Put Excel data into tuples");
                List<TPTuple> tuples = ed.GetExcelDataAndHeadersAsTuples();
                LogMsg("UpdateWorksheetData - Push data to TruePlanning");
                string retstring = eb.myTP.UpdateWorksheetSetData(tuples, newWorksheet.ToString());
                LogMsg(string.Format("UpdateWorksheetData - Results: {0}", retstring));
                // The engine reports failure by returning text that lacks "Success". That text
                // becomes the exception message.
                if (!retstring.Contains("Success"))
                {
                    throw new Exception(retstring);
                }
            }
            else
            {
                LogMsg("UpdateWorksheetData - Put Excel data into tuples");
                List<TPTuple> tuples = ed.GetExcelDataAsTuples();
                LogMsg("UpdateWorksheetData - Push data to TruePlanning");
                string retstring = eb.myTP.UpdateWorksheetSetData(tuples, newWorksheet.ToString());
                LogMsg(string.Format("UpdateWorksheetData - Results: {0}", retstring));
                if (!retstring.Contains("Success"))
                {
                    throw new Exception(retstring);
                }
            }
            LogMsg("UpdateWorksheetData - End");
        }

        /// <summary>
        /// Finds a set name not already in wsList, in place. A taken or empty name is replaced by
        /// the next free one from the sequence A..Z, AA..ZZ, AAA..ZZZ. For example, if wsList holds
        /// "Set1", "A" and "B", then "Set1" becomes "C". Returns false and sets the name to "Error
        /// - Too Many Sets" when all 3-letter names are used up.
        /// </summary>
        private bool CreateNewSetName(ref string strName, List<string> wsList)
        {
            bool rslt = true;
            const int vlen = 3;
            char[] chars = new char[vlen + 1];
            // '@' is the character just before 'A', so a position holding '@' counts as not yet
            // used and is left out of the built name. Incrementing it gives 'A', which is how the
            // name grows from one letter to two and then three.
            for (int x = 0; x < vlen; x++)
                chars[x] = '@';
            // The last position starts at 'A', so the first increment inside the loop gives "B".
            // "A" itself is only used when the incoming name is empty.
            chars[vlen - 1] = 'A';
            if (strName == "")
                strName += chars[vlen - 1];
            while (wsList.Contains(strName))
            {
                if (!rslt)
                    break;
                bool wrap = true;
                // Counts like an odometer from the rightmost position. A position past 'Z' goes
                // back to 'A' and carries into the position on its left. For example, "AZ" becomes
                // "BA", and "Z" becomes "AA".
                for (int i = vlen - 1; i >= 0 && wrap != false; i--)
                {
                    chars[i]++;
                    if (chars[i] > 'Z')
                    {
                        chars[i] = 'A';
                    }
                    else
                    {
                        wrap = false;
                    }
                }
                // The carry ran off the leftmost position, so every 3-letter name has been tried.
                if (wrap)
                {
                    strName = "Error - Too Many Sets";
                    rslt = false;
                    break;
                }
                strName = "";
                for (int i = 0; i < vlen; i++)
                {
                    if (chars[i] != '@')
                        strName += chars[i].ToString();
                }
            }
            return rslt;
        }

        private List<TPTuple> RemoveEmptyCoordinates(List<TPTuple> data)
        {
            List<TPTuple> result = new List<TPTuple>();
            foreach (TPTuple tuple in data)
            {
                if (tuple.Value != null && !string.IsNullOrEmpty(tuple.Value.ToString()))
                {
                    result.Add(tuple);
                }
            }
            return result;
        }

        private void UpdateAttributeData()
        {
            LogMsg("UpdateAttributeData - Start");
            myEDList = null;
            esiSet = false;
            ExcelSheetInfo ei = new ExcelSheetInfo(myPrefs);
            ei.Command = "ExcelCmd_CheckForSheetById";
            ei.SheetId = "Attributes";
            eb.myCmd.ExcelCmd(ei);
            //update attributes needs to either create the sheet or update data
            if (myEDList == null)
            {
                return;
            }
            LogMsg("UpdateAttributeData - Getting attribute data from Excel");
            ExcelData ed = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Attributes");
            if(ed == null || ed.Data == null)
            {
                throw new Exception("Could not get attribute data to update");
            }
            LogMsg("UpdateAttributeData - Got sheet data");
            LogMsg("UpdateAttributeData - Put Excel data into tuples");
            // The engine's result is only logged here. A failed attribute update does not stop the
            // calculation.
            List<TPTuple> tuples = ed.GetExcelDataAndHeadersAsTuples();
            LogMsg("UpdateAttributeData - Push data to TruePlanning");
            string retstring = eb.myTP.UpdateAttributeData(tuples, string.Empty);
            LogMsg(string.Format("UpdateAttributeData - Results: {0}", retstring));
            LogMsg("UpdateAttributeData - End");
        }

        //the ExcelData is always throwing an exception if there is an issue from a function call so if the return is null or an empty Data member, its over
        private void UpdateTemporalData()
        {
            LogMsg("UpdateTemporalData - start");
            LogMsg("UpdateTemporalData - Get temporal sheets");
            List<string> pbsList = new List<string>();
            esiSet = false;
            ExcelSheetInfo ei = new ExcelSheetInfo(myPrefs);
            ei.Command = "ExcelCmd_GetHeadersFromTemporalSheetsWithId";
            eb.myCmd.ExcelCmd(ei);
            if (!esiSet)
            {
                throw new Exception("Unable to obtain Temporal sheet headers");
            }
            foreach (ExcelData edt in myEDList)
            {
                if (edt.SheetId == "Temporal Cost Object")
                {
                    object o = edt.GetCell(0, 1);
                    if (o != null)
                    {
                        pbsList.Add(o.ToString());
                    }
                }
            }
            if (pbsList.Count() == 0)
            {
                return;
            }
            
            ExcelData ed = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Cost Objects");
            if(ed == null || ed.Data == null)
            {
                LogMsg("UpdateTemporalData - Error getting headers");
                throw new Exception("Call to get headers failed to return data");
            }
            
            ExcelData edOut = new ExcelData();
            edOut.SetDataSize(myEDList.First().RowCnt, pbsList.Count() + 5);
            List<int> headerCols = new List<int> { 0, 1, 2, 3 };
            edOut.CopyColumns(myEDList.First(), headerCols);
            edOut.SetCell(1, 4, "Start Date");
            int col = 5;
            // Rows 0 and 1 are headers and are left out of the key comparison. The "row~!~col"
            // form matches the cell keys that CompareColumns skips.
            List<string> skipRows = new List<string>() { string.Format("0{0}0", "~!~"), 
                                                         string.Format("0{0}1", "~!~")};
            List<int> checkCols = new List<int> { 0, 1, 2, 3 };
            ExcelData priorTemp = null;
            string priorSheetName = string.Empty;
            foreach (string pbs in pbsList)
            {
                LogMsg(string.Format("UpdateTemporalData - processing: {0}", pbs));
                esiSet = false;
                ExcelSheetInfo ei1 = new ExcelSheetInfo(myPrefs);
                ei1.SheetId = "Temporal Cost Object";
                ei1.Command = "ExcelCmd_GetTemporalSheetDataByInputName";
                ei1.CmdData = pbs;
                ei1.SheetName = pbs;
                ei1.FullSheetNameInfo = pbs;
                //throws exception in Excel Cmd dll if there is an error
                eb.myCmd.ExcelCmd(ei1);
                if (!esiSet)
                {
                    throw new Exception(string.Format("Excel information for sheet: {0} not obtained", pbs)); 
                }
                ExcelData edCur = myEDList.First();
                string inputName = edCur.Data[0, 1].ToString();
                edOut.SetCell(1, col, inputName);

                // Every temporal sheet must list the same cost objects in columns 0-3 as the first
                // sheet, or values would be sent against the wrong rows.
                string compareRslt = edOut.CompareColumns(edCur, checkCols, skipRows, string.Format("{0} sheet has mismatched PBS in the following cells: ", pbs));
                if (!string.IsNullOrEmpty(compareRslt))
                {
                    throw new Exception(compareRslt);
                }
                if (priorTemp == null)
                {
                    priorTemp = edCur;
                    priorSheetName = pbs;
                }
                else
                {
                    // All sheets must share the same start dates in column 4, because only one
                    // start date column is sent.
                    string compareDates = edCur.CompareColumns(priorTemp, new List<int>{ 4 }, 
                                                                new List<string>(), string.Format("{0} and {1} sheets have mismatched start dates in the following cells: ", priorSheetName, pbs));
                    if (!string.IsNullOrEmpty(compareDates))
                    {
                        throw new Exception(compareDates);
                    }
                }
                //dates can be in differnt formats depending on user settings
                int rcol = 4;
                // Column 4 is always read from the current sheet, so the last sheet processed sets
                // the start dates that are sent. A number that FromOADate rejects is left as it
                // was copied from the header sheet.
                for (int row = 2; row < edCur.RowCnt; row++)
                {
                    if (edCur.Data[row, rcol] != null)
                    {
                        string dateString = edCur.Data[row, rcol].ToString();
                        DateTime locDateTime = DateTime.MinValue;
                        double val = double.MinValue;
                        // A number is taken as an OLE date and written as yyyy-MM-dd, for example
                        // 44927 becomes 2023-01-01. Date text is copied as it is, and the engine
                        // then reads it.
                        if (double.TryParse(dateString, out val))
                        {
                            //it's a double, it might represent a date
                            bool old = true;
                            try
                            {
                                locDateTime = DateTime.FromOADate(val);
                            }
                            catch
                            {
                                old = false;
                            }
                            if (old)
                            {
                                edOut.Data[row, rcol] = locDateTime.Year.ToString() + "-" + locDateTime.Month.ToString("d2") + "-" + locDateTime.Day.ToString("d2");
                            }
                        }

                        else if (DateTime.TryParse(dateString, out locDateTime))
                        {
                            edOut.Data[row, rcol] = edCur.Data[row, rcol];
                        }

                    }
                }
                //convert data values to small string arrays rounded and should be converted to string arrays only for non-zero rows, 
                //each array will be appended with the new data set ie number 0, then 1 etc...
                //count decimals
                int numDecs = GetInputData().Where(z => (z.DisplayName == inputName)).First().NumDecimals;
                //need a temporary var for the current row
                for (int row = 2; row < edCur.RowCnt; row++)
                {
                    //find the data start column for the row - 
                    //find the data end column for the row - 
                    //loop through the sub-range, figure out if we should sum and round
                    //create a string that is always edCur.ColCnt - null cells become zeros
                    int firstDataCol = Int32.MaxValue;
                    int lastDataCol = Int32.MinValue;
                    // Only the span from the first numeric cell to the last one is sent. Gaps
                    // inside it are sent as "0", so the list keeps each value in its period. For
                    // example, with cells 5, blank, 7 the row is sent as ["5","0","7"] when
                    // numDecs is 0.
                    for (int col1 = 5; col1 < edCur.ColCnt; col1++)
                    {
                        if (edCur.Data[row, col1] != null)
                        {
                            string tempStr = edCur.Data[row, col1].ToString();
                            double val = -1;
                            if (double.TryParse(tempStr, out val))
                            {
                                if (col1 < firstDataCol)
                                {
                                    firstDataCol = col1;
                                }
                                if (col1 > lastDataCol)
                                {
                                    lastDataCol = col1;
                                }
                            }
                        }
                    }
                    StringBuilder line = new StringBuilder();
                    line.Append("[\"");
                    // Both limits are set together by the same cell, so checking one would be
                    // enough. A row with no numbers gives [""] and not [], so the empty check
                    // below never matches and such rows are still written.
                    if (firstDataCol < Int32.MaxValue && lastDataCol > Int32.MinValue)
                    {
                        for (int ci = firstDataCol; ci <= lastDataCol; ci++)
                        {
                            if (line.Length > 2)
                            {
                                line.Append("\",\"");
                            }
                            if (edCur.Data[row, ci] != null)
                            {
                                string tempStr = edCur.Data[row, ci].ToString();
                                double val = -1;
                                if (double.TryParse(tempStr, out val))
                                {
                                    // Inputs that have decimals keep the typed text. Whole-number
                                    // inputs are rounded half away from zero, so 2.5 becomes 3 and
                                    // -2.5 becomes -3.
                                    if (numDecs > 0)
                                    {
                                        line.Append(tempStr);
                                    }
                                    else
                                    {
                                        line.Append(Math.Round(val, MidpointRounding.AwayFromZero).ToString());
                                    }
                                }
                                else
                                {
                                    line.Append(0);
                                }
                            }
                            else
                            {
                                line.Append("0");
                            }
                        }
                    }
                    line.Append("\"]");
                    if (line.ToString() != "[]")
                    {
                        edOut.Data[row, col] = line.ToString();
                    }
                }
                //increment the cost object number for the worksheet
                col++;
            }
            List<int> outCols = new List<int>();
            for (int i = 4; i < edOut.ColCnt; i++)
            {
                outCols.Add(i);
            }

            List<TPTuple> td = edOut.GetExcelDataAsTuplesPacked(outCols);
            StringBuilder sb = new StringBuilder();
            sb.Append(TPFileName);
            // The column list is "file;Start Date;input1;input2...", in the same order as the
            // packed columns starting at column 4.
            for (int i = 4; i < edOut.ColCnt; i++)
            {
                sb.Append(";");
                sb.Append(edOut.Data[1, i]);
            }

            string retstr = eb.myTP.TestFastComNativeUpdateTemporals(td, sb.ToString());
            // A failed engine call is reported to the user but does not throw, so the steps after
            // this still run.
            if (retstr.Contains("Error"))
            {
                SendErrMsg("Error", retstr);
            }
            LogMsg("UpdateTemporalData - complete");
        }

        private void UpdateNoteData()
        {
            LogMsg("UpdateNoteData - start");
            if (string.IsNullOrEmpty(TPFileName))
            {
                SendMsg("Please open a project before calculating");
                throw new TPXLException("Please open a project before calculating");
            }
            if (eb.myTP == null)
            {
                LogMsg("UpdateNoteData - myTP is null - throw exception");
                throw new Exception(LRS("Err_TruePlanningObjectNotInstantiated"));
            }
            LogMsg("UpdateNoteData - myTP instantiated");
            //errors are thrown if the call is unsuccessful
            if (!CheckForSheetId("TPXL - Notes"))
            {
                return;
            }
            //get data from Excel - all of the HEADERS
            ExcelData ed = GetSingleSheetData("ExcelCmd_GetHeadersFromSheet", "TPXL - Notes");
            if (ed == null || ed.Data == null)
            {
                return;
            }
            LogMsg("UpdateNoteData - Obtained headers");
            string noHeader = LRS("XLHeader_Order");
            string lvlHeader = LRS("XLHeader_Level");
            string coTypeHeader = LRS("XLHeader_CostObjectType");
            string COHeader = LRS("XLHeader_COName");
            // The notes sheet must have Order, Level, CO name and Cost object type as its first
            // four columns, in that order. The offsets of 2 rows and 4 columns used below depend
            // on this.
            if (ed.GetColNumForInput(noHeader) != 0 || ed.GetColNumForInput(lvlHeader) != 1 || ed.GetColNumForInput(COHeader) != 2 || ed.GetColNumForInput(coTypeHeader) != 3)
            {
                throw new Exception(LRS("Err_RequiredInputColumnsNotFound"));
            }
            //get all input names, Cost Object Notes is added to the list
            List<string> arrInputs = GetInputData().Select(e => e.Name).ToList();
            arrInputs.Add("Cost Object Notes");
            // Only headers that match a known input name or "Cost Object Notes" are sent, keyed by
            // their column position.
            SortedDictionary<int, string> sheetHeaders = ed.GetColNumForInputsInverted(arrInputs);
            //remove any that are only one of four data comparison columns
            List<string> approvedHeaders = new List<string>();
            List<string> skipHeaders = new List<string> { noHeader, lvlHeader, coTypeHeader, COHeader };
            List<int> inputCols = new List<int>();
            foreach (KeyValuePair<int, string> kvPair in sheetHeaders)
            {
                if (!approvedHeaders.Contains(kvPair.Value) && !skipHeaders.Contains(kvPair.Value))
                {
                    approvedHeaders.Add(kvPair.Value);
                }
                if (!inputCols.Contains(kvPair.Key) && !skipHeaders.Contains(kvPair.Value))
                {
                    inputCols.Add(kvPair.Key);
                }
            }
            //lets get the whole notes sheet
            ed = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "TPXL - Notes");
            if (ed == null || ed.Data == null)
            {
                throw new Exception("Excel data not retrieved from Worksheet");
            }
            LogMsg("UpdateNoteData - Fix selection list: display to short");
            //update the database now - all the changed cells individually, this speeds up the process
            //send a tuple for each inputcell that changed, this is only the dirty cells

            List<TPTuple> tuples = new List<TPTuple>();
            // A new project sends every note cell. Otherwise only edited cells are sent, as
            // zero-based offsets from the first data row and first input column.
            if (curOp == CurrentOperation.CREATEPROJECT)
            {
                tuples = ed.GetExcelDataAsTuplesPacked(inputCols);
            }
            else
            {
                foreach (Tuple<int, int> tup in excelDirtyManager.GetDirtyNotesCells())
                {
                    // Edited cells in the header rows, in the key columns, or outside the data
                    // read from the sheet are dropped.
                    if (tup.Item1 >= 2 && tup.Item2 >= 4 && tup.Item1 < ed.RowCnt && tup.Item2 < ed.ColCnt && inputCols.Contains(tup.Item2))
                    {
                        TPTuple t = new TPTuple()
                        {
                            Row = tup.Item1 - 2,
                            Column = inputCols.IndexOf(tup.Item2),
                            Value = ed.Data[tup.Item1, tup.Item2]
                        };
                        tuples.Add(t);
                    }
                }
            }

            StringBuilder sb = new StringBuilder();
            sb.Append(TPFileName);
            foreach (string strH in approvedHeaders)
            {
                sb.Append(";");
                sb.Append(strH);
            }
            LogMsg("UpdateNoteData - Calling myTP.TestFastComNativeUpdate");
            // With no tuples there is nothing to write, so the engine is not called.
            if (tuples.Count > 0)
            {
                eb.myTP.UpdateNoteData(tuples, sb.ToString());
            }
            LogMsg("UpdateNoteData - complete");
        }

        private void UpdateEscalationData(bool newEscalation)
        {
            string ret = string.Empty;
            LogMsg("UpdateEscalationData - Start");
            myEDList = null;
            esiSet = false;
            ExcelSheetInfo ei = new ExcelSheetInfo(myPrefs);
            ei.Command = "ExcelCmd_CheckForSheetById";
            ei.SheetId = "Escalations";
            eb.myCmd.ExcelCmd(ei);
            //update attributes needs to either create the sheet or update data
            if (myEDList == null)
            {
                return;
            }
            LogMsg("UpdateEscalationData - Getting attribute data from Excel");
            ExcelData ed = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Escalations");
            if (ed == null || ed.Data == null)
            {
                throw new Exception("Could not get escalation data to update");
            }
            // When newEscalation is true, only sets whose name in column 0 is not already in the
            // project are added, one row at a time. Existing sets are not updated.
            if (!newEscalation)
            {
                LogMsg("UpdateEscalationData - Put Excel data into tuples");
                List<TPTuple> tuples = ed.GetExcelDataAsTuples();
                LogMsg("UpdateEscalationData - Push data to TruePlanning");
                ret = eb.myTP.UpdateEscData(tuples, "CmdUpdateEscData");
                LogMsg(string.Format("UpdateEscalationData - Results: {0}", ret));
            }
            else
            {
                //add new data to the Existing data in Excel...only add the names that do not exist
                object[,] sheetArr = ed.GetSingleColumnArray(0);
                ExcelData edExisting = eb.myTP.GetEscData(TPFileName).First();
                List<string> setNames = new List<string>();
                for (int row = 2; row < edExisting.Data.GetLength(0); row++)
                {
                    setNames.Add(edExisting.Data[row, 0].ToString());
                }
                //find the name in Excel data
                for (int row = 2; row < sheetArr.Length; row++)
                {
                    if (!setNames.Contains(sheetArr[row, 0].ToString()))
                    {
                        //build the ExcelData that represents a tuple
                        ret = eb.myTP.AddEscalationSet(ed.GetExcelDataRowWithHeadersAsTuples(1, row));
                        LogMsg("UpdateEscalationData - Push data to TruePlanning");

                        // An empty reply counts as success, so the name is recorded and a repeated
                        // name further down the sheet is not added again.
                        if (ret == string.Empty || ret.Contains("Success"))
                        {
                            setNames.Add(sheetArr[row, 0].ToString());
                        }
                    }
                    if (ret != string.Empty && !ret.Contains("Success"))
                    {
                        throw new Exception(ret);
                    }
                }
            } //if this is a new set, merge the info first
            if (ret != string.Empty && !ret.Contains("Success"))
            {
                throw new Exception(ret);
            }
            LogMsg("UpdateEscalationData - End");
        }
        private void UpdateActivityData()
        {
            string ret = string.Empty;
            LogMsg("UpdateActivityData - Start");
            myEDList = null;
            esiSet = false;
            ExcelSheetInfo ei = new ExcelSheetInfo(myPrefs);
            ei.Command = "ExcelCmd_CheckForSheetById";
            ei.SheetId = "Activities";
            eb.myCmd.ExcelCmd(ei);
            //update attributes needs to either create the sheet or update data
            if (myEDList == null)
            {
                return;
            }
            LogMsg("UpdateActivityData - Getting activity data from Excel");
            ExcelData ed = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Activities");
            if (ed == null || ed.Data == null)
            {
                throw new Exception("Could not get activity data to update");
            }
            LogMsg("UpdateActivityData - Put Excel data into tuples");
            List<TPTuple> tuples = ed.GetExcelDataAsTuples();
            LogMsg("UpdateActivityData - Push data to TruePlanning");
            ret = eb.myTP.UpdateActivityData(tuples, "CmdUpdateActivityData");
            LogMsg(string.Format("UpdateActivityData - Results: {0}", ret));
            if (ret != string.Empty && !ret.Contains("Success"))
            {
                throw new Exception(ret);
            }
            LogMsg("UpdateActivityData - End");
        }

        private void UpdateResourceData()
        {
            string ret = string.Empty;
            LogMsg("UpdateResourceData - Start");
            myEDList = null;
            esiSet = false;
            ExcelSheetInfo ei = new ExcelSheetInfo(myPrefs);
            ei.Command = "ExcelCmd_CheckForSheetById";
            ei.SheetId = "Resources";
            eb.myCmd.ExcelCmd(ei);
            //update attributes needs to either create the sheet or update data
            if (myEDList == null)
            {
                return;
            }
            LogMsg("UpdateResourceData - Getting Resource data from Excel");
            ExcelData ed = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Resources");
            if (ed == null || ed.Data == null)
            {
                throw new Exception("Could not get Resource data to update");
            }
            LogMsg("UpdateResourceData - Put Excel data into tuples");
            List<TPTuple> tuples = ed.GetExcelDataAsTuples();
            LogMsg("UpdateResourceData - Push data to TruePlanning");
            ret = eb.myTP.UpdateResourceData(tuples, "CmdUpdateResourceData");
            LogMsg(string.Format("UpdateResourceData - Results: {0}", ret));
            if (ret != string.Empty && !ret.Contains("Success"))
            {
                throw new Exception(ret);
            }
            LogMsg("UpdateResourceData - End");
        }
        
        /// <summary>
        /// Copies values from each Input View sheet onto the Cost Objects (PBS) sheet. Values are
        /// matched by input header and by the cost object in column 0, and the PBS sheet is then
        /// rewritten in Excel. Nothing is sent to the engine here.
        /// </summary>
        private void UpdateInputViewData()
        {
            string retString = string.Empty;
            LogMsg("UpdateInputViewData - Start");
            myEDList = null;
            esiSet = false;
            ExcelSheetInfo ei = new ExcelSheetInfo(myPrefs);
            ei.Command = "ExcelCmd_CheckForSheetById";
            ei.SheetId = "Cost Objects";
            eb.myCmd.ExcelCmd(ei);
            //update attributes needs to either create the sheet or update data
            if (myEDList == null)
            {
                return;
            }
            ExcelData edPBS = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Cost Objects");
            if (edPBS == null || edPBS.Data == null)
            {
                throw new Exception("Could not get PBS Data");
            }
            myEDList = null;
            esiSet = false;
            ei = new ExcelSheetInfo(myPrefs);
            ei.Command = "ExcelCmd_CheckForSheetById";
            ei.SheetId = "Input View";
            eb.myCmd.ExcelCmd(ei);
            //update attributes needs to either create the sheet or update data
            if (myEDList == null)
            {
                return;
            }
            LogMsg("UpdateInputViewData - Getting data from Excel");
            GetMultipleSheetsDataByID("Input View"); //will fetch the excel data
            if (myEDList == null)
            {
                throw new Exception("Could not get InputView data to update");
            }
            //if input labels differ between sheets - they should not
            //add columns from one or another sheet as needed
            //then apply data to the PBS
            List<ExcelData> edDataList = new List<ExcelData>();
            foreach (ExcelData ed in myEDList)
            {
                // myEDList can contain sheets other than Input View ones. Only those whose cell
                // (0,0) reads "Input View" are used.
                if (Object.Equals(ed.Data[0, 0], "Input View"))
                {
                    edDataList.Add(ed);
                }
            }
            int inRow = 1;
            int pbsRow = 1;
            int inCol = 0;
            int pbsCol = 0;
            foreach (ExcelData ed in edDataList)
            {
                //the header names are in the same positions in each sheet
                //we will only copy data from a sheet if the number is not 0
                for (int col = 4; col < ed.ColCnt; col++)
                {
                    if (ed.Data[inRow, col] != null && !String.IsNullOrEmpty(ed.Data[inRow, col].ToString()))
                    {
                        //now lets find where that header exists on the PBS
                        int headerCol = -1;
                        // Header matching is exact by object equality, so a header that differs in
                        // case or type counts as a new input.
                        for (int col1 = 3; col1 < edPBS.ColCnt; col1++)
                        {
                            if (edPBS.Data[pbsRow, col1] != null && Object.Equals(edPBS.Data[pbsRow, col1], ed.Data[inRow, col]))
                            {
                                //ok here is a match
                                headerCol = col1;
                                break;
                            }
                        }
                        //if the column is not found, there is a new input that is not defined, this is OK, so lets add it
                        if (headerCol == -1)
                        {
                            headerCol = edPBS.ColCnt;
                            edPBS.AddColumn(headerCol);
                            edPBS.Data[pbsRow, headerCol] = ed.Data[inRow, col];
                        }
                        //find the first match for the value of col 0 in PBS
                        int first = pbsRow;
                        int last = pbsRow;

                        // Matching moves only forward through the PBS rows, starting after the
                        // last match. Input View rows must therefore be in the same order as the
                        // PBS rows. A row with no match further down is skipped, and the search
                        // then restarts from the same place.
                        for (int row = inRow + 1; row < ed.RowCnt; row++)
                        {
                            //start at the last match pbsRow
                            for (int row1 = last + 1; row1 < edPBS.RowCnt; row1++)
                            {
                                if (Object.Equals(ed.Data[row, inCol], edPBS.Data[row1, pbsCol]))
                                {
                                    first = row1;
                                    break;
                                }
                            }
                            //if it found something
                            if (first != last)
                            {
                                //set it
                                edPBS.Data[first, headerCol] = ed.Data[row, col];
                                last = first;
                            }
                        }
                    }
                }
            }
            myEDList = null;
            ei = new ExcelSheetInfo(myPrefs);
            // The command receives the ExcelData object itself, including any columns added above,
            // not just its array.
            ei.EData = edPBS; //feed it the object instead of the data, so it can use the headers that are passed back from the get call
            ei.Command = "ExcelCmd_FillSheetFromTPData";
            ei.SheetId = "Cost Objects";
            ei.SheetName = "PBS";
            eb.myCmd.ExcelCmd(ei);
            //lets fit the whole thing
            ei.Command = "ExcelCmd_AutoFitColumnsWithWidth";
            ei.SheetId = "Cost Objects";
            eb.myCmd.ExcelCmd(ei);
            SendStatus("Transferring data from Input View Sheets to PBS Sheet: Complete");
        }
        #endregion update data methods
        #endregion public methods

    }
}

/*
 * Moves data between Excel sheets and TruePlanning for the Brain class. It reads the Project
 * Properties and Uncertainty Data sheets through eb.myCmd, reshapes their rows into TPTuple lists
 * and pushes them to eb.myTP. It also rewrites sheet headers into the 'name
 * (type;units;Attribute)' findings form and builds the Temporal Cost Object sheet by spreading
 * bracketed per-period values across month or year columns. The sheet updates share state:
 * myEDList and esiSet are cleared before an ExcelCmd_CheckForSheetById command, and a null
 * myEDList after it makes the update return without touching TruePlanning.
 */
#region Using directives
using System;
using System.Linq;
using System.IO;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Text;

using TruePlanningXLDAL;
using TruePlanningXLDomain;
#endregion

namespace TruePlanningXLBrain
{
    public partial class Brain : IBrain
    {
        #region Update Stored Data
        /// <summary>
        /// Pushes the single data row of the Project Properties sheet to TruePlanning as packed
        /// tuples, with the file name, headers and values joined into one info string.
        /// </summary>
        private void UpdateProjectPropertyData()
        {
            string results = string.Empty;

            LogMsg("UpdateProjectPropertyData - Start");
            // Clearing myEDList before the sheet check means that a null value afterwards shows
            // nothing came back for the sheet, so the method returns quietly instead of reading
            // stale data.
            this.myEDList = null;
            this.esiSet = false;

            //Get Headers
            ExcelSheetInfo excelSheetObj = new ExcelSheetInfo(myPrefs);
            excelSheetObj.Command = "ExcelCmd_CheckForSheetById";
            excelSheetObj.SheetId = "Project Properties";
            this.eb.myCmd.ExcelCmd(excelSheetObj);
            if (myEDList == null) { return; }
            ExcelData xed = GetSingleSheetData("ExcelCmd_GetHeadersFromSheet", "Project Properties");
            if (xed == null || xed.Data == null) { throw new Exception("Call to get headers failed to return data"); }

            LogMsg("UpdateProjectProperties - Obtained headers");

            // Header names sit in row 1 of the header data and are kept for the info string sent
            // with the tuples.
            List<string> headers = xed.GetExcelRow(1);
            string allHeaders = String.Join(";", headers);

            LogMsg("UpdateProjectPropertyData - Getting attribute data from Excel");
            xed = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Project Properties");
            if (xed == null || xed.Data == null) { throw new Exception("Could not get project property data to update"); }

            // The data sheet has its headers in row 1 and its only values in row 2; every lookup
            // below uses these two rows.
            int headerRow = 1;
            int dataRow = 2;

            // Date columns may arrive as Excel serial numbers; any of these four headers that is
            // present and numeric is rewritten as a short date string before sending.
            List<string> convertToDateStringList = new List<string>();
            convertToDateStringList.Add("Start Date");
            convertToDateStringList.Add("End Date");
            convertToDateStringList.Add("Escalation Date");
            convertToDateStringList.Add("ExchangeRateYear");
            foreach (var header in convertToDateStringList)
            {
                int colNumber = xed.GetColumnNumberForHeader(headerRow, header);
                if (colNumber >= 0)
                {
                    object dField = xed.GetCell(dataRow, colNumber);
                    if (dField != null && !String.IsNullOrEmpty(dField.ToString()))
                    {
                        DateTime eDate = DateTime.MinValue;
                        double eNum = 0;

                        // Only numeric text is treated as an OLE Automation date; text that is
                        // already a date string fails TryParse and is left unchanged.
                        // ToShortDateString formats with the current culture.
                        if (double.TryParse(dField.ToString(), out eNum))
                        {
                            eDate = DateTime.FromOADate(eNum);
                            xed.SetCell(dataRow, colNumber, eDate.ToShortDateString());
                        }
                    }
                }
            }

            LogMsg("UpdateProjectPropertyData - Got sheet data");

            List<string> rowData = xed.GetExcelRow(dataRow);
            List<int> rowIndices = new List<int>();
            // Every column of the data row is selected, so each property value becomes part of the
            // packed tuples.
            for (int i = 0; i < rowData.Count; i++)
            {
                rowIndices.Add(i);
            }
            string rowDataStr = String.Join(";", rowData);
            // For headers A and B with values 1 and 2, the info string is TPFileName;A;B;1;2. The
            // receiving side sees headers and values only as one ';' separated list.
            string addlInfo = TPFileName + ";" + allHeaders + ";" + rowDataStr;

            LogMsg("UpdateProjectPropertyData - Put Excel data into tuples");
            List<TPTuple> tuples = xed.GetExcelDataAsTuplesPacked(rowIndices);

            LogMsg("UpdateProjectPropertyData - Push data to TruePlanning");
            results = this.eb.myTP.UpdateProjectPropertyData(tuples, addlInfo);

            LogMsg(String.Format("UpdateProjectPropertyData - Results: {0}", results));
            LogMsg("UpdateProjectPropertyData - End");
        }

        /// <summary>
        /// Reads the Uncertainty Data sheet and sends two grids to TruePlanning, one of optimistic
        /// and one of pessimistic values. Each grid has one row per cost object and one column per
        /// input name.
        /// </summary>
        private void UpdateUncertaintyData()
        {
            string results = string.Empty;

            LogMsg("UpdateUncertaintyData - Start");
            this.myEDList = null;
            this.esiSet = false;

            // find the sheet
            ExcelSheetInfo excelSheetObj = new ExcelSheetInfo(myPrefs);
            excelSheetObj.Command = "ExcelCmd_CheckForSheetById";
            excelSheetObj.SheetId = "Uncertainty Data";
            this.eb.myCmd.ExcelCmd(excelSheetObj);

            if (myEDList == null) { return; }

            LogMsg("UpdateUncertaintyData - Getting attribute data from Excel");
            ExcelData xed = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Uncertainty Data");
            if (xed == null || xed.Data == null) { throw new Exception("Could not get uncertainty data to update"); }
            LogMsg("UpdateUncertaintyData - Got sheet data");

            // group rows headers together that need to be displayed only once
            List<int> displayOnlyOnceIndices = new List<int> { 0, 1, 2, 3 };
            // Rows with data in columns 0 to 3 start a new cost object group. Other rows with data
            // in columns 4, 5 and 7 are input rows for the most recent group.
            List<int> displayRepeatedAlwaysIndices = new List<int> { 4, 5, 7 };
            int orderIndex = xed.GetColumnNumberForHeader(1, LRS("XLHeader_Order"));
            int levelIndex = xed.GetColumnNumberForHeader(1, LRS("XLHeader_Level"));
            int costObjectIndex = xed.GetColumnNumberForHeader(1, LRS("XLHeader_COName"));
            int typeIndex = xed.GetColumnNumberForHeader(1, LRS("XLHeader_CostObjectType"));
            int inputIdx = xed.GetColumnNumberForHeader(1, "Input");
            int optimisticIndex = xed.GetColumnNumberForHeader(1, "Optimistic");
            int valueIndex = xed.GetColumnNumberForHeader(1, "Value");
            int pessimisticIndex = xed.GetColumnNumberForHeader(1, "Pessimistic");
            // Keyed by the composed cost object key; each entry holds (input name, optimistic,
            // pessimistic) triples in sheet order.
            SortedList<string, List<Tuple<string, double, double>>> dataList = new SortedList<string, List<Tuple<string, double, double>>>();
            List<string> InputNameList = new List<string>();
            string prevKey = string.Empty;

            // Rows 0 and 1 are the title and header rows, so data starts at row 2.
            for (int i = 2; i < xed.RowCnt; i++)
            {
                // if all of grouping Indices are within bounds, start new CO level
                if (DataExistsInGridRowForColumns(xed.Data, i, displayOnlyOnceIndices))
                {
                    // Key layout is Order~!~Level~!~Name~!~Type; it is split back on the same
                    // separator when the grids are filled.
                    string newKey = xed.Data[i, orderIndex].ToString() + "~!~" + xed.Data[i, levelIndex].ToString() + "~!~" + xed.Data[i, costObjectIndex].ToString()
                                    + "~!~" + xed.Data[i, typeIndex].ToString();
                    // Only two consecutive group rows with the same key are rejected. A key that
                    // reappears later merges into the existing entry through the ContainsKey check
                    // below.
                    if (prevKey == newKey) { throw new Exception(String.Format("Duplicate row for a Cost Object found on the Uncertainty sheet. Row: {0} CO Name: {1}", i, newKey)); }
                    prevKey = newKey;
                    if (!dataList.ContainsKey(prevKey)) { dataList.Add(prevKey, new List<Tuple<string, double, double>>()); }
                }
                else if (DataExistsInGridRowForColumns(xed.Data, i, displayRepeatedAlwaysIndices))
                {
                    double opVal = 0;
                    double pesVal = 0;
                    // An input row is kept only when both the optimistic and the pessimistic cell
                    // parse as doubles. Otherwise it is skipped without error. Input rows must
                    // follow a group row, since prevKey selects the list they join.
                    if (double.TryParse(xed.Data[i, optimisticIndex].ToString(), out opVal) && double.TryParse(xed.Data[i, pessimisticIndex].ToString(), out pesVal))
                    {
                        dataList[prevKey].Add(new Tuple<string, double, double>(xed.Data[i, inputIdx].ToString(), opVal, pesVal));
                        // Input names are kept in first-seen order and without duplicates; this
                        // order fixes the column positions of both grids.
                        if (!InputNameList.Contains(xed.Data[i, inputIdx].ToString()))
                            {InputNameList.Add(xed.Data[i, inputIdx].ToString());}
                    }
                }
            }

            // Two extra rows hold the title in row 0 and the input names in row 1. Each grid has
            // one column per distinct input.
            int optimisticRows = dataList.Count() + 2;
            int colCnt = InputNameList.Count();
            ExcelData optimisticEd = new ExcelData();
            optimisticEd.SetDataSize(optimisticRows, colCnt);
            optimisticEd.SetCell(0, 0, "Uncertainty Data");
            ExcelData pessimisticEd = new ExcelData();
            pessimisticEd.SetDataSize(optimisticRows, colCnt);
            pessimisticEd.SetCell(0, 0, "Uncertainty Data");
            for (int i = 0; i < InputNameList.Count(); i++)
            {
                optimisticEd.SetCell(1, i, InputNameList[i]);
                pessimisticEd.SetCell(1, i, InputNameList[i]);
            }

            int newRow = -1;
            foreach (KeyValuePair<string, List<Tuple<string, double, double>>> kvp in dataList)
            {
                string[] keySplit = Regex.Split(kvp.Key, "~!~");
                // A cost object name or type containing ~!~ splits into more than four parts and
                // stops the update here.
                if (keySplit.Length != 4)
                {
                    throw new Exception("Invalid key processing uncertainty values: " + kvp.Key);
                }

                // The grid row comes from the Order column, not from the key's sorted position:
                // Order 1 goes to row 2, the first data row, and Order 3 goes to row 4.
                newRow = Convert.ToInt32(keySplit[0]) + 1;

                foreach (Tuple<string, double, double> t in kvp.Value)
                {
                    // Inputs are placed by their index in InputNameList, so an input absent for a
                    // cost object leaves that cell empty in both grids.
                    int colNum = InputNameList.IndexOf(t.Item1);
                    if (colNum >= 0)
                    {
                        optimisticEd.SetCell(newRow, colNum, t.Item2);
                        pessimisticEd.SetCell(newRow, colNum, t.Item3);
                    }
                }
            }

            LogMsg("UpdateEscalationData - Put Excel data into tuples");

            List<int> colList = new List<int>();
            foreach (string colHeaderName in InputNameList)
            {
                // Names in row 1 are unique and were written in InputNameList order, so the lookup
                // returns the matching position for each input.
                int colIdx = optimisticEd.GetColumnNumberForHeader(1, colHeaderName);
                if (colIdx < 0) { throw new Exception("Column header: " + colHeaderName + " not found in Excel data when updating Uncertainty data"); }
                colList.Add(colIdx);
            }

            List<TPTuple> optTuples = optimisticEd.GetExcelDataAsTuplesPacked(colList);
            List<TPTuple> pessTuples = pessimisticEd.GetExcelDataAsTuplesPacked(colList);

            // Builds TPFileName~!~Optimistic;In1;In2 (and the Pessimistic twin), naming the
            // columns in the same order as the packed tuples.
            StringBuilder optAttrSb = new StringBuilder();
            StringBuilder pessAttrSb = new StringBuilder();
            optAttrSb.Append(TPFileName);
            optAttrSb.Append("~!~");
            optAttrSb.Append("Optimistic");
            pessAttrSb.Append(TPFileName);
            pessAttrSb.Append("~!~");
            pessAttrSb.Append("Pessimistic");
            foreach (string colHeaderName in InputNameList)
            {
                optAttrSb.Append(";");
                optAttrSb.Append(colHeaderName);
                pessAttrSb.Append(";");
                pessAttrSb.Append(colHeaderName);
            }


            LogMsg("UpdateEscalationData - Push data to TruePlanning");
            // The two sets are sent separately; results keeps only the second reply, which is the
            // one logged.
            results = this.eb.myTP.UpdateUncertaintyData(optTuples, optAttrSb.ToString());
            results = this.eb.myTP.UpdateUncertaintyData(pessTuples, pessAttrSb.ToString());


            LogMsg(String.Format("UpdateEscalationData - Results: {0}", results));
            LogMsg("UpdateEscalationData - End");
        }
        #endregion Update Stored Data


        /// <summary>
        /// Replaces each input name in header row 0 with the findings header of its matching
        /// InputDef, then drops column 4 and relabels the fixed leading columns.
        /// </summary>
        private void UpdateToFindingsHeaders(ExcelData ed, List<InputDef> idList)
        {
            // Only the first column found for "Cost Object Name" is used; its cells supply the
            // values compared with COType below.
            int costObjectIndex = ed.GetColNumForHeaders(0, new List<string>(){"Cost Object Name"})[0];
            // Despite its name, levelIndex is the header row index, 0.
            int levelIndex = 0;
            for (int col = 0; col < ed.ColCnt; col++)
            {
                string inName;
                if (ed.Data[levelIndex, col] != null && !String.IsNullOrEmpty(ed.Data[levelIndex, col].ToString()))
                {
                    inName = ed.Data[levelIndex, col].ToString();
                    List<string> listOfTypes = new List<string>();
                    // For columns past 7, the values in the Cost Object Name column of each row
                    // that has a value in this column are collected as candidates for the COType
                    // match.
                    if (col > 7)
                    {
                        for (int row = 1; row < ed.RowCnt; row++)
                        {
                            if (ed.Data[row, col] != null && ed.Data[row, col].ToString() != "" )
                            {
                                listOfTypes.Add(ed.Data[row, costObjectIndex].ToString());
                            }
                        }
                    }
                    IEnumerable<InputDef> iDef = Enumerable.Empty<InputDef>();
                    // With no candidates, the first definition with the same name is used,
                    // whatever its COType.
                    if (listOfTypes.Count == 0)
                    {
                        iDef = idList.Where(z => z.Name == inName);
                    }
                    else
                    {
                        foreach (string iCostObjectType in listOfTypes)
                        {
                            // Candidates are tried in row order and the first one giving a name
                            // and COType match wins. If none matches, iDef ends empty and the
                            // header is left unchanged.
                            iDef = idList.Where(z => z.Name == inName && z.COType == iCostObjectType);
                            if (iDef.Count() > 0) { break; }
                        }

                    }
                    if (iDef.Count() > 0)
                    {
                        InputDef id = iDef.First();
                        if ((id != null))
                        {
                            string header = id.GetFindingsHeader();
                            ed.Data[levelIndex, col] = header;
                        }
                    }
                }
            }
            // Column 4 is removed before the labels are written, so the positions 0 to 3 and 6
            // refer to the layout after the removal.
            ed.RemoveColumns(new List<int>(){ 4 });
            ed.SetCell(0, 0, "Level");
            ed.SetCell(0, 1, "Row (Number;;Input)");
            ed.SetCell(0, 2, "Name");
            ed.SetCell(0, 3, "Definition Name");
            ed.SetCell(0, 6, "Start Date (Date;;Input)");
        }


        /// <summary>
        /// Replaces each non-empty name in header row 0 with the findings header of the first
        /// MetricDef with that name; unmatched names stay as they are.
        /// </summary>
        private void UpdateToFindingsHeaders(ExcelData ed, List<MetricDef> idList)
        {
            int levelIndex = 0;
            for (int col = 0; col < ed.ColCnt; col++)
            {
                string inName;
                if (ed.Data[levelIndex, col] != null && !String.IsNullOrEmpty(ed.Data[levelIndex, col].ToString()))
                {
                    inName = ed.Data[levelIndex, col].ToString();
                    IEnumerable<MetricDef> iDef = idList.Where(z => z.Name == inName);
                    if (iDef.Count() > 0)
                    {
                        MetricDef id = iDef.First();
                        if ((id != null))
                        {
                            string header = id.GetFindingsHeader();
                            ed.Data[levelIndex, col] = header;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Folds each metric's name, type and units columns into one findings header, deleting the
        /// type and units columns once they are read.
        /// </summary>
        private void UpdateToFindingsHeaders(ExcelData ed)
        {
            int headerRow = 0;
            string _dataType = "";
            string _units = "";
            // Metric columns come as name, type, units and are merged into 'name (type;units;Attribute)'
            for (int col = 0; col < ed.ColCnt - 2; col++)
            {
                // Type and units come from the first row whose name and type cells are both
                // filled. If no row qualifies, the values found for the previous column are
                // reused.
                for (int row = 1; row < ed.RowCnt; row++)
                {
                    if (ed.Data[row, col] != null && !String.IsNullOrEmpty(ed.Data[row, col].ToString()) && ed.Data[row, col + 1] != null && !String.IsNullOrEmpty(ed.Data[row, col + 1].ToString()))
                    {
                        // The type cell is passed through GetDataTypeStringValue before it goes
                        // into the header; the units cell may be empty.
                        _dataType =  GetDataTypeStringValue(ed.Data[row, col + 1].ToString());
                        _units = ed.Data[row, col + 2] != null ?ed.Data[row, col + 2].ToString() : "";
                        break;
                    }
                }
                ed.Data[headerRow, col] = GetFindingsHeader(ed.Data[headerRow, col].ToString(), _dataType, _units);
                // After the two columns go, the next metric's name column sits at col + 1, which
                // the next pass handles. The loop bound reads ColCnt again on each pass.
                ed.RemoveColumns(new List<int>() { col + 1, col + 2 });
            }
        }

        /// <summary>
        /// Builds 'name (type;units;Attribute)'. For example Weight, Mass, kg gives "Weight
        /// (Mass;kg;Attribute)". Any type in the list below becomes Number with empty units, so
        /// Cost, Currency, USD gives "Cost (Number;;Attribute)".
        /// </summary>
        private  string GetFindingsHeader(string inName, string dataTypeString, string units)
        {
            List<string> isNotNum = new List<string>();
            isNotNum.Add("NumberPerUnitWeight");
            isNotNum.Add("NumbePerSoftwareSize");
            isNotNum.Add("SoftwareSize");
            isNotNum.Add("Software Size");
            isNotNum.Add("HoursPerNumber");
            isNotNum.Add("DefectsPerNumber");
            isNotNum.Add("CurrencyPerNumber");
            isNotNum.Add("Currency");
            isNotNum.Add("CurrencyPerUnitWeight");
            isNotNum.Add("CurrencyPerArea");
            isNotNum.Add("CurrencyRate");
            isNotNum.Add("CurrencyPerLength");
            isNotNum.Add("CurrencyPerSoftwareSize");
            isNotNum.Add("Availability");

            bool isNoUnits = false;
            // Matching is exact and case-sensitive; a type not in the list keeps its own name and
            // units.
            foreach (string str in isNotNum)
            {
                if (dataTypeString == str)
                {
                    dataTypeString = "Number";
                    isNoUnits = true;
                }
            }
            return inName + " (" + dataTypeString + ";" + (isNoUnits ? "" : units) + ";Attribute)";
        }

        /// <summary>
        /// Check data to make sure it is good enough to send to TruePlanning
        /// </summary>
        /// <param name="inEditableInputs"></param>
        /// <returns>Error(s) in a string separated by \n, if nothing wrong returns string.Empty</returns>
        private string ValidateInputs(ref List<Tuple<int, int>> inEditableInputs)
        {
            string result;

            result = string.Empty;
            return result;
        }

        #region SyncData
        /// <summary>
        /// Asks TruePlanning to calculate the project identified by TPFileName.
        /// </summary>
        private void CalculateProjectInternal()
        {
            LogMsg("CalculateProjectInternal - Start");
            this.eb.myTP.CalculateProject(this.TPFileName);
            LogMsg("UpdateAttributeData - End");
        }
        #endregion

        /// <summary>
        /// Retrieves an ExcelData object that corresponds to the sheetId provided
        /// </summary>
        /// <param name="sheetId">The SheetId to search for</param>
        /// <returns>ED with SheetID information, will be null if not found</returns>
        /// <remarks>This function assumes the myEDList object has already been filled using ExcelCmd_CheckForSheet</remarks>
        private ExcelData EDID(string sheetId)
        {
            // Linear search that returns the first sheet with the id. A foreach over a null
            // myEDList throws, hence the precondition in the remarks.
            ExcelData result = null;
            foreach (ExcelData ed in myEDList)
            {
                if (ed.SheetId == sheetId) { result = ed; break; }
            }
            return result;
        }


        private void FillSelectionFilterList()
        {
            // The list is fetched only while the field is null, so later calls reuse the cached
            // lists.
            if (selectionFilterList == null)
            {
                LogMsg("FillSelectionFilterList - start");
                try
                {
                    selectionFilterList = GetSelectionLists();
                    LogMsg("FillSelectionFilterList - complete");
                }
                catch (System.Exception exc)
                {
                    // A failed fetch leaves selectionFilterList null, so the next call tries
                    // again. The error is logged and reported, not rethrown.
                    LogMsg(string.Format("FillSelectionFilterList: error: {0}", exc.ToString()));
                    SendErrMsg(exc.Message, exc.ToString());
                }
            }
        }


        private string GetFilePath(string fileName)
        {
            // Path.Combine returns fileName unchanged when it is already a rooted path, ignoring
            // the install directory.
            return System.IO.Path.Combine(eb.myReg.GetCleanTruePlaningXLInstallDir(), fileName);
        }

        // Removes the columns from index 6 on that have no header in row 0 and are not visible, non-separator inputs in iDefs.
        private void RemoveInputsNotDisplayed(ExcelData ed, List<InputDef> iDefs)
        {
            // Indices are collected first and removed in one call, so the scan never runs over
            // columns that shift during removal.
            List<int> colsToRemove = new List<int>();
            int dataCol = 6;
            for (int col = dataCol; col < ed.ColCnt; col++)
            {
                if (ed.Data[0, col] == null || ed.Data[0, col].ToString() == string.Empty)
                {
                    // For columns without a row-0 header, row 1 holds the input name checked
                    // against the definitions.
                    string inName = ed.Data[1, col].ToString();
                    if (iDefs.Where(z => z.Name == inName && z.IsSeperator == 0 && z.IsVisible == 1).Count() == 0)
                    {
                        colsToRemove.Add(col);
                    }
                }
            }
            ed.RemoveColumns(colsToRemove);
        }

        /// <summary>
        /// Builds the Temporal Cost Object sheet for one input. Each row's bracketed list of period
        /// values is placed in period columns counted from the earliest start date across all rows.
        /// The result is sent to Excel for filling.
        /// </summary>
        private void FillIndividualTemporalSheet(string inputName, ExcelData data, string timePeriodHeader)
        {
            //Now we need to pull destructure the data and split it into composite pieces
            List<string> headersNeeded = new List<string>()
            {
                LRS("XLHeader_Order"),
                LRS("XLHeader_Level"),
                LRS("XLHeader_COName"),
                LRS("XLHeader_CostObjectType"),
                "Start Date",
                inputName,
            };

            // All six headers are looked up in row 1; a missing one yields a negative index and
            // the check below throws.
            List<int> colIndicesOfData = data.GetColNumForHeaders(1, headersNeeded);

            if (colIndicesOfData.Where(z => z >= 0).Count() != headersNeeded.Count)
            {
                throw new System.Exception(String.Format("Data returned from TruePlanning did not include target input: {0}", inputName));
            }
            // Despite its name, levelIndex is the input's own column, the last header looked up;
            // firstDataCol is the Start Date column, the one before it.
            var levelIndex = colIndicesOfData.Last();
            var firstDataCol = colIndicesOfData[colIndicesOfData.Count - 2];

            //Get the starting and ending dates
            SortedDictionary<int, string[]> dataValuesAreaList = new SortedDictionary<int, string[]>();
            SortedDictionary<int, System.DateTime> dates = new SortedDictionary<int, System.DateTime>();
            System.DateTime minDate = System.DateTime.MaxValue;
            //Top Level COs (system folder type or a start date present)
            for (int i = 2; i < data.RowCnt; i++)
            {
                // set up flag for top level CO
                bool isTopLevelCO = false;
                // Column 3 is compared with the localized system folder type. Any row with a
                // non-null start date also counts as top level.
                if ((data.Data[i, 3] != null && data.Data[i, 3].ToString() == LRS("CO_SystemFolder"))
                    || (data.Data[i, firstDataCol] != null))
                {
                    isTopLevelCO = true;
                }


                //Start Date Logic
                if (data.Data[i, firstDataCol] != null)
                {
                    string sdString = data.Data[i, firstDataCol].ToString();
                    System.DateTime sd = System.DateTime.MaxValue;

                    // Start dates that fail to parse are left out of dates, so that row gets no
                    // start date cell and no period values.
                    if (DateTime.TryParse(sdString, out sd))
                    {
                        dates.Add(i, sd);
                        if (minDate > sd)
                        {
                            minDate = sd;
                        }
                    }
                }

                if ((data.Data[i, levelIndex] != null && !String.IsNullOrEmpty(data.Data[i, levelIndex].ToString())) && isTopLevelCO)
                {
                    string data_i_n = data.Data[i, levelIndex].ToString();
                    // only values given as a bracketed list are split
                    if (data_i_n.Substring(0, 1) == "[")
                    {
                        // Only a top-level row whose value starts with "[" is split. For example
                        // ["10","20","30"] becomes three values, one per period.
                        string[] sArray = data_i_n.Replace("[\"", "").Replace("\"]", "").Split(new string[] { "\",\"" }, StringSplitOptions.RemoveEmptyEntries);
                        dataValuesAreaList.Add(i, sArray);
                    }
                }
            }

            //Create the new sheet
            if (dates.Count() > 0)
            {
                //Get the minimum starting date and add it to the dates list for the first data row
                minDate = dates.Values.ToList().Min();
                // The first data row is given the earliest start date, replacing its own date if
                // it had one.
                dates[2] = minDate;
            }

            int numberOfColumns = 0;
            if (dataValuesAreaList.Count() > 0)
            {
                // The period header must be exactly "Month " with its trailing space; any other
                // text is handled as years.
                if (timePeriodHeader == "Month ")
                {
                    //Months are passed
                    //Get the maximum value of end date
                    DateTime mostEndDate = DateTime.MinValue;
                    foreach (var kvp in dates)
                    {
                        if (dataValuesAreaList.ContainsKey(kvp.Key))
                        {
                            int rangeIndex = dataValuesAreaList[kvp.Key].Length;
                            DateTime ed = kvp.Value.AddMonths(rangeIndex);
                            if (ed > mostEndDate) { mostEndDate = ed; }
                        }
                    }

                    // Whole-month span from the earliest start to the latest end. A row starting
                    // in March with four values ends in July; with minDate in January of the same
                    // year that gives (0 * 12) + (7 - 1) = 6 columns.
                    numberOfColumns = Math.Abs(((mostEndDate.Year - minDate.Year) * 12) + (mostEndDate.Month - minDate.Month) );

                }
                else
                {
                    //Years are passed
                    DateTime mostEndDate = DateTime.MinValue;
                    foreach (var kvp in dates)
                    {
                        if (dataValuesAreaList.ContainsKey(kvp.Key))
                        {
                            int rangeIndex = dataValuesAreaList[kvp.Key].Length;
                            DateTime ed = kvp.Value.AddYears(rangeIndex);
                            if (ed > mostEndDate) { mostEndDate = ed; }
                        }
                    }

                    // Year span: minDate in year Y and a row starting in Y + 1 with three values
                    // ends in Y + 4, giving 4 columns.
                    numberOfColumns = Math.Abs(mostEndDate.Year - minDate.Year);
                }
            }

            ExcelData tData = new ExcelData();
            // Five fixed columns (order, level, name, type, start date) precede the period
            // columns. The extra row leaves room for the title and header rows.
            tData.SetDataSize(data.RowCnt + 1, numberOfColumns + 5);

            tData.Data[0, 0] = "Temporal Cost Object";
            tData.Data[0, 1] = inputName;
            tData.Data[1, 0] = LRS("XLHeader_Order");
            tData.Data[1, 1] = LRS("XLHeader_Level");
            tData.Data[1, 2] = LRS("XLHeader_COName");
            tData.Data[1, 3] = LRS("XLHeader_CostObjectType");
            tData.Data[1, 4] = "Start Date";
            string dataHeader = timePeriodHeader;
            for (int i = 0; i < numberOfColumns; i++)
            {
                int dataColNum = i + 5;
                int dataColNumPlusOne = i + 1;
                // Period headers are numbered from 1, giving "Month 1", "Month 2" and so on after
                // the fixed columns.
                tData.SetCell(1, dataColNum, dataHeader + dataColNumPlusOne.ToString());
            }

            for (int row = 2; row < data.RowCnt; row++)
            {
                //Set CO Info
                for (int col = 0; col < 4; col++)
                {
                    // The four cost object columns are copied by position, so the source must hold
                    // them in columns 0 to 3.
                    tData.SetCell(row, col, data.GetCell(row, col));
                }

                //Set Start
                if (dates.ContainsKey(row))
                {
                    tData.SetCell(row, 4, dates[row].ToShortDateString());
                }

                //Set Data
                if (dataValuesAreaList.ContainsKey(row))
                {
                    int headerRow = 5;
                    int colOffset = 0;
                    if (timePeriodHeader == "Month ")
                    {
                        // Offset is the number of periods from minDate to the row's start. In the
                        // March example with a January minDate it is 2, so the four values fill
                        // columns 7 to 10, periods 3 to 6.
                        colOffset = Math.Abs(((dates[row].Year - minDate.Year) * 12) + (dates[row].Month - minDate.Month));
                    }
                    else
                    {
                        colOffset = Math.Abs(dates[row].Year - minDate.Year);
                    }
                    colOffset = colOffset + headerRow;
                    //Start at 5 and fill in the periods from the row's offset
                    for (int i = 0; i < dataValuesAreaList[row].Length; i++)
                    {
                        int col = colOffset + i;
                        // Columns start at 5
                        tData.SetCell(row, col, dataValuesAreaList[row][i]);
                    }
                }
            }
            // esiSet is cleared and the temporal grid is handed to Excel with the input name as
            // command data.
            esiSet = false;
            ExcelSheetInfo xsi = new ExcelSheetInfo(myPrefs);
            xsi.SheetId = "Temporal Cost Object";
            xsi.Command = "ExcelCmd_FillTemporalSheetWithData";
            xsi.CmdData = inputName;
            xsi.EData = tData;
            this.eb.myCmd.ExcelCmd(xsi);
        }

        /// <summary>
        /// Sends the grid to the Cost Objects sheet with the command that names its cells.
        /// </summary>
        private void FillNamedRanges(ExcelData inData)
        {
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.SheetId = "Cost Objects";
            esi.Command = "ExcelCmd_NameCells";
            esi.EData = inData;
            this.eb.myCmd.ExcelCmd(esi);
        }

        //Get the starting CPXL values for the given opSpec
        private List<double> GetStartCPXL(double opSpec)
        {
            List<double> rawCPXL = new List<double>();

            // opSpec must exceed 0.1: at or below it, or for NaN, no pair is added and the
            // indexing below throws ArgumentOutOfRangeException. Each bracket includes its lower
            // bound.
            if (opSpec > .1 && opSpec < 1.0)
            {
                rawCPXL.Add(4.92);
                rawCPXL.Add(6.37);
            }
            else if (opSpec >= 1.0 && opSpec < 1.2)
            {
                rawCPXL.Add(5.09);
                rawCPXL.Add(6.56);
            }
            else if (opSpec >= 1.2 && opSpec < 1.4)
            {
                rawCPXL.Add(5.40);
                rawCPXL.Add(6.95);
            }
            else if (opSpec >= 1.4 && opSpec < 1.6)
            {
                rawCPXL.Add(5.67);
                rawCPXL.Add(7.36);
            }
            else if (opSpec >= 1.6 && opSpec < 1.8)
            {
                rawCPXL.Add(5.92);
                rawCPXL.Add(7.80);
            }
            else if (opSpec >= 1.8 && opSpec < 2)
            {
                rawCPXL.Add(6.14);
                rawCPXL.Add(8.03);
            }
            else if (opSpec >= 2.0 && opSpec < 2.5)
            {
                rawCPXL.Add(6.74);
                rawCPXL.Add(9.51);
            }
            else if (opSpec >= 2.50)
            {
                rawCPXL.Add(10.14);
                rawCPXL.Add(1.1);
            }

            // The result holds four values: both raw values, then a third of the first, then a
            // third of the second. For opSpec 1.3 that is 5.40, 6.95, 1.8 and about 2.317.
            double cpxlM = rawCPXL[1] / 3;
            double cpxlA = rawCPXL[0] / 3;
            rawCPXL.Add(cpxlA);
            rawCPXL.Add(cpxlM);
            return rawCPXL;
        }

        //Lays the activity/resource rows out as one row per cost object, with a column per requested header
        private ExcelData FilterActResData(ExcelData data, List<string> headers)
        {
            // Fixed source column positions: column 2 marks cost object rows, column 5 phase rows
            // and column 7 resource rows. The remaining indices give the columns read for each
            // field.
            int orderHeader = 2;
            int costObjectHeader = 5;
            int phaseHeader = 6;
            int resourceNameHeader = 7;
            int resourceHeader = 9;
            int estCostHeader = 10;
            int laborHeader = 11;
            int startHeader = 12;
            int endHeader = 13;
            int calcStartHeader = 14;
            int calcEndHeader = 15;
            SortedDictionary<string, int> _phaseParsers = new SortedDictionary<string, int>() {
                { "Estimated Cost", estCostHeader },
                { "Labor Requirement", laborHeader },
                { "Start Date", startHeader },
                { "End Date", endHeader },
                { "Calculated Start Date", calcStartHeader },
                { "Calculated End Date", calcEndHeader },
                { "Phase", phaseHeader }
            };
            SortedDictionary<string, int> _resourceParsers = new SortedDictionary<string, int>() {
                { "Estimated Cost", estCostHeader },
                { "Labor Requirement", laborHeader },
                { "Resource Type", resourceHeader }
            };

            // init vars
            var dataArray = data.Data;
            int numCols = dataArray.GetLength(1);

            List<int> dataRows = new List<int>();

            ExcelData newData;

            // Rows with a non-empty order cell start a cost object. The rows after it up to the
            // next such row hold its phases and resources.
            for (int row = 2; row < data.RowCnt; row++)
            {
                if (dataArray[row, orderHeader] != null && !string.IsNullOrEmpty(dataArray[row, orderHeader].ToString()))
                {
                    dataRows.Add(row);
                }
            }

            //Filter
            newData = new ExcelData();
            // One output row per cost object from row 2, with row 1 for the header names and one
            // column per requested header.
            newData.SetDataSize(dataRows.Count() + 2, headers.Count());
            int newRow = 2;
            foreach (int dRow in dataRows)
            {
                string aphase = string.Empty;
                // The scan stops at the next cost object row, so each row's phase and resource
                // data lands only in that cost object's output row.
                for (int nextrow = dRow + 1; nextrow < data.RowCnt; nextrow++)
                {
                    if (dataRows.Contains(nextrow)) { break; }
                    if ((dataArray[nextrow, costObjectHeader] != null && !string.IsNullOrEmpty(dataArray[nextrow, costObjectHeader].ToString())))
                    {
                        aphase = dataArray[nextrow, costObjectHeader].ToString();
                        foreach (var kvp in _phaseParsers)
                        {
                            // Phase fields are matched as 'phase.field', for example "P1.Start
                            // Date". A field is copied only when that exact header is requested
                            // and the source cell is filled.
                            string head = aphase + "." + kvp.Key;
                            if (headers.Contains(head))
                            {
                                int newColIndex = headers.IndexOf(head);
                                int contentIndex = kvp.Value;
                                if (contentIndex < numCols && dataArray[nextrow, contentIndex] != null && !string.IsNullOrEmpty(dataArray[nextrow, contentIndex].ToString()))
                                {
                                    newData.SetCell(newRow, newColIndex, dataArray[nextrow, contentIndex]);
                                }
                            }
                        }
                    }
                    else if ((dataArray[nextrow, resourceNameHeader] != null && !string.IsNullOrEmpty(dataArray[nextrow, resourceNameHeader].ToString())))
                    {
                        // Resource fields use the most recent phase, as 'phase.resource.field'. A
                        // resource before any phase row of its cost object gets a key starting
                        // with '.'.
                        string content = dataArray[nextrow, resourceNameHeader].ToString();
                        foreach (var kvp in _resourceParsers)
                        {
                            string head = aphase + "." + content + "." + kvp.Key;
                            if (headers.Contains(head))
                            {
                                int newColIndex = headers.IndexOf(head);
                                int contentIndex = kvp.Value;
                                if (dataArray[nextrow, contentIndex] != null && !string.IsNullOrEmpty(dataArray[nextrow, contentIndex].ToString()))
                                {
                                    newData.SetCell(newRow, newColIndex, dataArray[nextrow, contentIndex]);
                                }
                            }
                        }
                    }
                }
                // The output row advances once per cost object, even when none of its fields
                // matched.
                newRow++;
            }

            //Name Columns
            for (int i = 0; i < headers.Count(); i++)
            {
                // The requested header names are written to row 1 in the order given, matching the
                // column indices used above.
                newData.SetCell(1, i, headers[i]);
            }
            return newData;
        }
    }
}

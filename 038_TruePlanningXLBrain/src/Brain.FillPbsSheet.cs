/*
 * Fills the workbook's Cost Objects (PBS), temporal, Worksheet Sets and Attributes sheets with
 * data read from the model file named by TPFileName, and builds a sorted lookup of input
 * definitions. Every Excel action is an ExcelSheetInfo sent through eb.myCmd.ExcelCmd, and replies
 * come back through the shared fields myEDList and esiSet. Callers therefore reset those fields
 * before a command and test them afterwards. The PBS fill reads the headers already on the sheet
 * and fetches only the matching input, metric, actres and unit columns from eb.myTP. It merges
 * them into one ExcelData, then copies each merged column to the sheet column where its header
 * sits. Temporal, worksheet-set and attribute fills fetch their data, rename header cells and hand
 * the result to the Excel side.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using TruePlanningXLDomain;
using TruePlanningXLDAL;

namespace TruePlanningXLBrain
{
    public partial class Brain: IBrain
    {
        // build sorted COType + Name (without the caret)
        // this gives us the same order as the TraceFile as we match by the concatenated COType+Name
        private void BuildSortedInputList()
        {
            // The input list is loaded only on first use and reused after that, but sortedInputs
            // is rebuilt from scratch on every call.
            if (myInputList == null)
            {
                myInputList = GetInputData();
            }
            sortedInputs = new SortedDictionary<string, InputDef>();

            foreach(InputDef i in myInputList)
            {
                // The key joins type and name with "~!~", so COType "Hardware" and Name "Mass"
                // give "Hardware~!~Mass". The SortedDictionary orders entries by this combined
                // string.
                string key = i.COType + "~!~" + i.Name;
                // When two inputs share type and name, the first one in myInputList is kept and
                // later ones are skipped, so Add never meets a duplicate key.
                if( !sortedInputs.ContainsKey(key))
                {
                    sortedInputs.Add(key, i);
                }
            }
        }

        /// <summary>
        /// Rewrites the Cost Objects sheet in place. It reads that sheet's current headers, asks
        /// the DAL for just those columns, renames and reorders them to match the sheet, then
        /// writes each column to its matching sheet column one command at a time.
        /// </summary>
        private void FillPBSSheetInternal()
        {
            // The header ExcelData decides which columns are filled and where; nothing is fetched
            // for a header the sheet does not have.
            ExcelData headerEddyBurger = GetSingleSheetData("ExcelCmd_GetHeadersFromSheet", "Cost Objects");
            if (headerEddyBurger == null || headerEddyBurger.Data == null)
            {
                LogMsg("FillPBSSheetInternal - Error getting headers");
                throw new Exception("Call to get headers failed to return data");
            }
            
            SendStatus("Filling PBS Sheet");

            // This runs before any column lookup, so the metric header lookups further down work
            // on the adjusted headers.
            headerEddyBurger.RemoveUnitFromMetrics();
            
            // figure out if the setting for WorksheetSetName exists
            string myOrderHeader = LRS("XLHeader_Order");
            // Header texts for the four hierarchy columns and the worksheet-set column come from
            // LRS; the Link and Include headers are fixed strings.
            string myLevelHeader = LRS("XLHeader_Level");
            string myCOTypeHeader = LRS("XLHeader_CostObjectType");
            string myCONameHeader = LRS("XLHeader_COName");
            string myWSHeader = LRS("XLHeader_WorksheetSetName");
            string myLinkHeader = "Link";
            string mySkipRunHeader = "Include";

            // verify that myOrderHeader exists at position 0
            // myLevelHeader exists at position 1
            // myCONameHeader exists at position 2
            // myCOTypeHeader exists at position 3
            if (headerEddyBurger.GetColNumForInput(myOrderHeader) != 0
             || headerEddyBurger.GetColNumForInput(myLevelHeader) != 1
             || headerEddyBurger.GetColNumForInput(myCONameHeader) != 2
             || headerEddyBurger.GetColNumForInput((myCOTypeHeader)) != 3)
            {
                // The sheet must start with Order, Level, CO name and CO type in columns 0 to 3.
                // Otherwise the fill stops before any data is fetched or written.
                throw new Exception(LRS("Err_RequiredInputColumnsNotFound"));
            }

            // GetInputData is called again here rather than reusing myInputList.
            List<string> inputHeaders = GetInputData().Select(e => e.Name).ToList();
            List<string> metricHeaders = GetMetricData().Select(e => e.Name).ToList();
            List<string> actresHeaders = GetActResData();

            // put back at the front
            inputHeaders.Insert(0, myOrderHeader);
            // Each Insert at index 0 pushes the previous ones right, so the list ends up starting
            // with CostObjectType, COName, Level, Order.
            inputHeaders.Insert(0, myLevelHeader);
            inputHeaders.Insert(0, myCONameHeader);
            inputHeaders.Insert(0, myCOTypeHeader);

            // we iterate through the lists to figure out how many more columns we are generating
            SortedDictionary<string, int> wsNameList = headerEddyBurger.GetColNumForInputs(new List<string> { myWSHeader }, "Cost Objects");
            // Each of these lookups asks for a single header, so the count serves only as a flag
            // for whether that optional column is on the sheet.
            int wsNameCnt = wsNameList.Count();
            SortedDictionary<string, int> linkPathList = headerEddyBurger.GetColNumForInputs(new List<string> { myLinkHeader }, "Cost Objects");
            int linkPathCnt = linkPathList.Count();
            SortedDictionary<string, int> skipRunList = headerEddyBurger.GetColNumForInputs(new List<string> { mySkipRunHeader }, "Cost Objects");
            int skipRunCnt = skipRunList.Count();

            // Each map is keyed by header name and gives the sheet column where that header was
            // found; headers the sheet lacks are not keys.
            SortedDictionary<string, int> myInputHeaderList = headerEddyBurger.GetColNumForInputs(inputHeaders, "Cost Objects");
            SortedDictionary<string, int> myMetricHeaderList = headerEddyBurger.GetColNumForMetrics(metricHeaders);
            SortedDictionary<string, int> myActResHeaderList = headerEddyBurger.GetColNumForInputs(actresHeaders, "Cost Objects");
            SortedDictionary<string, int> myInputUnitHeaders = headerEddyBurger.GetColNumForInputUnits(inputHeaders);

            // setting the inputStr used to pull from the DAL
            List<string> tpInputList = new List<string>
            { "Indent", "Row", "Name", "Cost Object Name" };
            // The DAL knows these columns by different names than the sheet does: WorksheetSetName
            // for the worksheet-set header, SkipRun for Include, and LinkPath for Link.
            if (wsNameCnt > 0) tpInputList.Add("WorksheetSetName");
            if (skipRunCnt > 0) tpInputList.Add("SkipRun");
            if (linkPathCnt > 0) tpInputList.Add("LinkPath");

            // hierarchy headers that are not pulled from the DAL
            List<string> hierList = new List<string> { myOrderHeader, myLevelHeader, myCOTypeHeader, myCONameHeader };

            // grab the headers
            foreach (string key in myInputHeaderList.Keys.ToList())
            {
                // Sheet input headers are requested under their own names unless already requested
                // or one of the four hierarchy headers. Those four come from Indent, Row, Name and
                // Cost Object Name instead.
                if (!tpInputList.Contains(key) && !hierList.Contains(key))
                {
                    tpInputList.Add(key);
                }
            }

            List<string> tpMetricList = myMetricHeaderList.Keys.ToList();
            List<string> tpInputList2 = myInputHeaderList.Keys.ToList();
            List<string> tpInputList3 = myInputUnitHeaders.Keys.ToList();

            // The first ExcelData in the returned list carries the data that gets written; the
            // last is used as a selection list below.
            List<ExcelData> newInputEDList = eb.myTP.GetInputSubsetData(TPFileName, tpInputList);

            int colnum = myInputHeaderList[LRS("XLHeader_Order")];
            int colnum2 = myInputHeaderList[LRS("XLHeader_Level")];
            int colnum3 = myInputHeaderList[LRS("XLHeader_COName")];
            int colnum4 = myInputHeaderList[LRS("XLHeader_CostObjectType")];

            // get rid of values initially set in ED
            // we're changing ordering of the columns here
            newInputEDList.First().SetCell(0, 0, "");
            // Each swap looks up the column's current position after the previous swap, because a
            // swap can move a column still to be placed. For example, if Indent starts at 0 and
            // Row at 1, the first swap moves Row to 0 and Indent to 1, and the second swap,
            // Flip(1,1), changes nothing.
            int curColNum = newInputEDList.First().GetColNumForInput("Row");
            newInputEDList.First().FlipTwoColumns(0, curColNum);
            curColNum = newInputEDList.First().GetColNumForInput("Indent");
            newInputEDList.First().FlipTwoColumns(1, curColNum);
            curColNum = newInputEDList.First().GetColNumForInput("Name");
            newInputEDList.First().FlipTwoColumns(2, curColNum);
            curColNum = newInputEDList.First().GetColNumForInput("Cost Object Name");
            newInputEDList.First().FlipTwoColumns(3, curColNum);
            if (wsNameList.Count() > 0)
            {
                // These entries are added only after tpInputList was built, so the DAL was asked
                // for them under their DAL names. Adding them here lets the copy loops below move
                // those columns to the sheet.
                myInputHeaderList.Add(myWSHeader, wsNameList[myWSHeader]);
            }
            if (linkPathCnt > 0)
            {
                myInputHeaderList.Add(myLinkHeader, linkPathList[myLinkHeader]);
            }
            if (skipRunCnt > 0)
            {
                myInputHeaderList.Add(mySkipRunHeader, skipRunList[mySkipRunHeader]);
            }

            // now set headers
            newInputEDList.First().SetCell(1, 0, myOrderHeader);
            newInputEDList.First().SetCell(1, 1, myLevelHeader);
            newInputEDList.First().SetCell(1, 2, myCONameHeader);
            newInputEDList.First().SetCell(1, 3, myCOTypeHeader);

            if (wsNameList.Count() > 0)
            {
                // The column is found by its DAL name before that header cell is overwritten with
                // the sheet's name.
                int curColumn = newInputEDList.First().GetColNumForInput("WorksheetSetName");
                newInputEDList.First().SetCell(1, curColumn, myWSHeader);
            }
            if (linkPathCnt > 0)
            {
                int curColumn = newInputEDList.First().GetColNumForInput("LinkPath");
                newInputEDList.First().SetCell(1, curColumn, myLinkHeader);
            }
            if (skipRunCnt > 0)
            {
                int curColumn = newInputEDList.First().GetColNumForInput("SkipRun");
                newInputEDList.First().SetCell(1, curColumn, mySkipRunHeader);

                // and flip the value
                for ( int i = 2; i < newInputEDList.First().RowCnt; i++)
                {
                    string curValue = "";
                    if(newInputEDList.First().GetCell(i,curColumn).ToString() == "false")
                    {
                        curValue = "true";
                    }
                    if (newInputEDList.First().GetCell(i, curColumn).ToString() == "true")
                    {
                        curValue = "false";
                    }
                    newInputEDList.First().SetCell(i, curColumn, curValue);
                }
            }

            // and set the master header that we're gonna use for dumping metrics and inputs into
            newInputEDList.First().SetCell(0, 0, "Cost Objects");
            // When the DAL returns a single ExcelData, First and Last are the same object, so this
            // change also affects the data written to the sheet.
            ExcelData mySelListEddy4 = newInputEDList.Last();
            UpdateSelectionListGuidToString(mySelListEddy4, 1);

            // get the metric data
            List<ExcelData> newMetricEDList = null;
            List<ExcelData> newMetricUnitEDList = null;
            // Metrics are fetched only if the sheet has metric headers. Otherwise both lists stay
            // null, and the metric loops below run zero times because myMetricHeaderList is empty.
            if (tpMetricList.Count() > 0)
            {
                newMetricEDList = eb.myTP.GetMetricSubsetData(TPFileName, tpMetricList);
                newMetricUnitEDList = eb.myTP.GetMetricSubsetUnitsData(TPFileName, tpMetricList);
                // With UnitWithMetricHeader set, metric headers are decorated with the unit of
                // each column, taken from the unit data.
                if (GetPreferences().UnitWithMetricHeader)
                {
                    newMetricEDList.First().DecorateHeaders(
                        newMetricUnitEDList.First().GetUnitForCol()
                        );
                }
            }

            // now get the actres data
            List<ExcelData> actresEDList = null;
            ExcelData filteredActresEddy = null;
            // Actres data is fetched only when the sheet has input headers, and it is filtered
            // against those header names.
            if (tpInputList2.Count() > 0)
            {
                actresEDList = eb.myTP.GetActResData(TPFileName, GetActResDataHeaders());
                filteredActresEddy = FilterActResData(actresEDList.First(), tpInputList2);
            }

            List<ExcelData> inputUnitColList = null;
            if (tpInputList3.Count() > 0)
            {
                inputUnitColList = eb.myTP.GetInputSubsetUnitsData(TPFileName, tpInputList3);
            }

            // Both reply fields are cleared so that values seen after the command can only come
            // from this request. The command asks for the row count of column 1 on Cost Objects.
            this.myEDList = null;
            esiSet = false;
            // verify sheet exists and we have something to fill
            var esi = new ExcelSheetInfo(myPrefs)
            {
                SheetId = "Cost Objects",
                Command = "ExcelCmd_GetSingleColumnRowCnt",
                CmdData = "1",
            };
            eb.myCmd.ExcelCmd(esi);
            if (!esiSet || this.myEDList == null)
            {
                LogMsg("FillPBSSheetInternal - Error getting headers");
                throw new Exception("Call to get headers failed to return data");
            }

            // The reply for Cost Objects supplies RowCnt, which is sent as the row count with
            // every column copy below.
            headerEddyBurger = this.EDID("Cost Objects");
            if (headerEddyBurger == null || headerEddyBurger.Data == null)
            {
                LogMsg("FillPBSSheetInternal - Error getting headers");
                throw new Exception("Call to get headers failed to return data");
            }

            var curRowCount = headerEddyBurger.RowCnt;
            // One ExcelSheetInfo is reused for every column copy; only CmdData changes between
            // commands.
            esi = new ExcelSheetInfo(myPrefs)
            {
                SheetId = "Cost Objects",
                Command = "ExcelCmd_UpdateSingleColumn",
                EData = newInputEDList.First()
            };

            // append eds
            if (tpMetricList.Count() > 0)
            {
                // Appended tables are placed beside the input columns, so every source column
                // number found later refers to this merged table.
                esi.EData.AppendEData(newMetricEDList.First());
                esi.EData.MoveMetricIdToTopRow("Metric", "~!~");
            }
            if ( tpInputList2.Count() > 0)
            {
                esi.EData.AppendEData(filteredActresEddy);
            }
            if (tpInputList3.Count() > 0)
            {
                esi.EData.AppendEData(inputUnitColList.First());
                esi.EData.MoveMetricIdToTopRow("Unit", "~!~");
            }

            // CmdData reads "source;destination;rows". For example, "5;12;40" copies merged column
            // 5 into sheet column 12 for 40 rows. A lookup result of -1 means the merged data
            // lacks that header, and the column is skipped.
            if (curOp == CurrentOperation.OK)
            {
                foreach (var v in myInputHeaderList)
                {
                    int srcCol = esi.EData.GetColNumForInput(v.Key);
                    if (srcCol >= 0)
                    {
                        int destCol = Convert.ToInt32(v.Value);
                        int rowCount = Convert.ToInt32(curRowCount);  // need to include the header as we're appending the header
                        esi.CmdData = $"{srcCol};{destCol};{rowCount}";
                        eb.myCmd.ExcelCmd(esi);
                    }
                }
                foreach (var v in myMetricHeaderList)
                {
                    int srcCol = esi.EData.GetColNumForMetric(v.Key);
                    if (srcCol >= 0)
                    {
                        int destCol = Convert.ToInt32(v.Value);
                        int rowCount = Convert.ToInt32(curRowCount);  // need to include the header as we're appending the header
                        esi.CmdData = $"{srcCol};{destCol};{rowCount}";
                        eb.myCmd.ExcelCmd(esi);
                    }
                }
            }
            else
            {
                // When the preferences say only outputs should refresh on Calculate or Open, just
                // the four hierarchy columns are rewritten, and other input columns keep what the
                // sheet holds. Metric columns are written in every branch.
                if ((GetPreferences().OnlyUpdateOutputsOnCalculate && curOp == CurrentOperation.CALCULATE) ||
                    (GetPreferences().OnlyUpdateOutputsOnOpen && curOp == CurrentOperation.OPEN))
                {
                    List<string> hierarchyHeaders = new List<string>();
                    hierarchyHeaders.Add(LRS("XLHeader_Order"));
                    hierarchyHeaders.Add(LRS("XLHeader_Level"));
                    hierarchyHeaders.Add(LRS("XLHeader_COName"));
                    hierarchyHeaders.Add(LRS("XLHeader_CostObjectType"));

                    foreach (string s in hierarchyHeaders)
                    {
                        int srcCol = esi.EData.GetColNumForInput(s);
                        if (srcCol >= 0)
                        {
                            // All four hierarchy keys are in myInputHeaderList because the
                            // position check at the top passed.
                            int destCol = Convert.ToInt32(myInputHeaderList[s]);
                            int rowCount = Convert.ToInt32(curRowCount);  // need to include the header as we're appending the header
                            esi.CmdData = $"{srcCol};{destCol};{rowCount}";
                            eb.myCmd.ExcelCmd(esi);
                        }
                    }
                }
                else
                {
                    foreach (var v in myInputHeaderList)
                    {
                        int srcCol = esi.EData.GetColNumForInput(v.Key);
                        if (srcCol >= 0)
                        {
                            int destCol = Convert.ToInt32(v.Value);
                            int rowCount = Convert.ToInt32(curRowCount);  // need to include the header as we're appending the header
                            esi.CmdData = $"{srcCol};{destCol};{rowCount}";
                            eb.myCmd.ExcelCmd(esi);
                        }
                    }
                }
                foreach (var v in myMetricHeaderList)
                {
                    int srcCol = esi.EData.GetColNumForMetric(v.Key);
                    if (srcCol >= 0)
                    {
                        int destCol = Convert.ToInt32(v.Value);
                        int rowCount = Convert.ToInt32(curRowCount);  // need to include the header as we're appending the header
                        esi.CmdData = $"{srcCol};{destCol};{rowCount}";
                        eb.myCmd.ExcelCmd(esi);
                    }
                }
            }

            // Actres and input-unit columns are copied whatever the current operation is.
            foreach (var v in myActResHeaderList)
            {
                int srcCol = esi.EData.GetColNumForInput(v.Key);
                if (srcCol >= 0)
                {
                    int destCol = Convert.ToInt32(v.Value);
                    int rowCount = Convert.ToInt32(curRowCount);  // need to include the header as we're appending the header
                    esi.CmdData = $"{srcCol};{destCol};{rowCount}";
                    eb.myCmd.ExcelCmd(esi);
                }
            }
            foreach (var v in myInputUnitHeaders)
            {
                int srcCol = esi.EData.GetColNumForUnit(v.Key);
                if (srcCol >= 0)
                {
                    int destCol = Convert.ToInt32(v.Value);
                    int rowCount = Convert.ToInt32(curRowCount);  // need to include the header as we're appending the header
                    esi.CmdData = $"{srcCol};{destCol};{rowCount}";
                    eb.myCmd.ExcelCmd(esi);
                }
            }

            // The cell-update and formatting commands from here on are sent with the sheet name
            // "PBS".
            esi.SheetName = "PBS";

            if (GetPreferences().UnitWithMetricValue)
            {
                // The decimalSeparator used in the format strings below is requested only when
                // UnitWithMetricValue is set, which is the only case that reads it.
                esi.Command = "ExcelCmd_GetDecimalSeparator";
                eb.myCmd.ExcelCmd(esi);
            }

            // now set the number format for the metrics
            foreach (var v in myMetricHeaderList)
            {
                int sourceIndex = esi.EData.GetColNumForMetric(v.Key);
                int destIndex = Convert.ToInt32(v.Value);

                // UpdateSingleCell takes "row~!~column~!~text" with 1-based indices. Sheet row 2
                // is the header row, so destIndex 7 and header "Mass" give "2~!~8~!~Mass". The
                // text is the merged header, which may carry a unit.
                esi.Command = "ExcelCmd_UpdateSingleCell";

                // build the header string
                esi.CmdData = $"{2}{"~!~"}{destIndex + 1}{"~!~"}{(string)esi.EData.GetCell(1, sourceIndex)}";
                eb.myCmd.ExcelCmd(esi);

                // now build the number format
                for (int i = 2; i < esi.EData.RowCnt; i++)
                {
                    if (GetPreferences().UnitWithMetricValue)
                    {
                        string display;
                        // Unit columns are found by the header "Unit~!~" plus the metric name in
                        // row 1; a missing unit is shown as an empty suffix.
                        int curCol = newMetricUnitEDList.First().GetColumnNumberForHeader(1, "Unit~!~" + v.Key);
                        display = (string)newMetricUnitEDList.First().Data[i, curCol];
                        if (display == null)
                        {
                            display = "";
                        }
                        display = " " + display;

                        // This is a four-part Excel number format: positive; negative; zero; text.
                        // With separator "." and unit "kg" it becomes 0.0###" kg";-0.0###" kg";0"
                        // kg";@.
                        string displayFmt = "0" + decimalSeparator + "0###\"" + display + "\";-0" + decimalSeparator + "0###\"" + display + "\";0\"" + display + "\";@";

                        esi.Command = "ExcelCmd_FormatCell";
                        esi.CmdData = $"{i + 1}{"~!~"}{destIndex + 1}{"~!~"}{displayFmt}";
                        eb.myCmd.ExcelCmd(esi);
                    }
                    else
                    {
                        // Without units, each data cell gets an empty format string.
                        string display = "";
                        esi.Command = "ExcelCmd_FormatCell";
                        esi.CmdData = $"{i + 1}{"~!~"}{destIndex + 1}{"~!~"}{display}";
                        eb.myCmd.ExcelCmd(esi);
                    }
                }
            }

            // Named ranges are built from the written data only during Open, and only when
            // GenNameRangesOnOpen is set.
            if (myPrefs.GenNameRangesOnOpen && curOp == CurrentOperation.OPEN)
            {
                FillNamedRanges(newInputEDList.First());
            }

            SendStatus("Filling PBS Sheet: Complete");
        }

        /// <summary>
        /// Collects the names of temporal inputs to show, from existing temporal sheets and, on
        /// Open, from the user's selection. It fetches their data once and fills one sheet per
        /// input, choosing yearly or monthly units for each.
        /// </summary>
        private void FillTemporalCOs()
        {
            LogMsg("FillTemporalCOs - start");
            
            List<string> temporalsToDo = new List<string>();

            LogMsg("FillTemporalCOs - Get temporal sheets");

            // esiSet is cleared first so a false value afterwards means the headers request got no
            // reply, which aborts the fill.
            esiSet = false;
            var esi = new ExcelSheetInfo(myPrefs)
            {
                Command = "ExcelCmd_GetHeadersFromTemporalSheetsWithId",
            };
            eb.myCmd.ExcelCmd(esi);
            if (!esiSet)
            {
                throw new Exception("Unable to obtain Temporal sheet headers");
            }

            // now get a list of temporal individual sheets
            foreach (ExcelData e in myEDList)
            {
                // On each Temporal Cost Object sheet, cell (0,1) holds the input name; sheets
                // where it is empty are ignored.
                if (e.SheetId == "Temporal Cost Object")
                {
                    var o = e.GetCell(0, 1);
                    if (o != null)
                    {
                        temporalsToDo.Add(o.ToString());
                    }
                }
            }

            LogMsg("FillTemporalCOs - create list of unique temporal sheets");
            
            // add all selected
            if (curOp == CurrentOperation.OPEN)
            {
                // On Open, inputs the user selected in preferences are added by name when not
                // already listed.
                foreach (var item in myPrefs.selTemporalInputs)
                {
                    if (!temporalsToDo.Contains(item.Value.Name))
                    {
                        temporalsToDo.Add(item.Value.Name);
                    }
                }
            }
            // With nothing to fill, the method returns before sending any status.
            if (temporalsToDo.Count() == 0)
            {
                LogMsg("FillTemporalCOs - No temporal inputs selected, stop processing");
                LogMsg("FillTemporalCOs - complete");
                return;
            }

            SendStatus("Filling Temporal COs");

            string myOrderHeader = LRS("XLHeader_Order");
            string myLevelHeader = LRS("XLHeader_Level");
            string myCOTypeHeader = LRS("XLHeader_CostObjectType");
            string myCONameHeader = LRS("XLHeader_COName");

            // now start filling data

            // Let's assume that the schedules are all the same ... not gonna make a templated sheet
            // will all the data, and so forth.
            //
            // so we'll use the 1st temporal input
            //
            // setting the inputStr used to pull from the DAL
            List<string> tpInputList = new List<string>
            { "Row", "Indent", "Name", "Cost Object Name", "Start Date" };

            // hierarchy headers that are not pulled from the DAL
            List<string> hierList = new List<string> { myOrderHeader, myLevelHeader, myCOTypeHeader, myCONameHeader };

            SortedDictionary<int, string> subList = new SortedDictionary<int, string>();
            int curCol = 4;

            // grab the headers we want to pull
            foreach (string s in temporalsToDo)
            {
                // Only names that are not already requested and are not hierarchy headers are
                // added, so a repeated name is fetched once.
                if (!tpInputList.Contains(s) && !hierList.Contains(s))
                {
                    tpInputList.Add(s);
                    subList.Add(curCol, s);
                    curCol++;
                }
            }

            // All temporal inputs come back in one ExcelData alongside the hierarchy columns.
            List<ExcelData> newInputEDList = eb.myTP.GetInputSubsetData(TPFileName, tpInputList);

            if (newInputEDList.Count() == 0)
            {
                LogMsg("FillTemporalCOs - no data returned for temporals - stop processing");
                LogMsg("FillTemporalCOs - complete");
                SendStatus("Filling Temporal COs: Complete");
                return ;
            }

            // The first two columns are swapped before row 1 gets the sheet's hierarchy header
            // texts in columns 0 to 3.
            newInputEDList.First().FlipTwoColumns(0, 1);

            // now set headers
            newInputEDList.First().SetCell(1, 0, myOrderHeader);
            newInputEDList.First().SetCell(1, 1, myLevelHeader);
            newInputEDList.First().SetCell(1, 2, myCONameHeader);
            newInputEDList.First().SetCell(1, 3, myCOTypeHeader);

            LogMsg("FillTemporalCOs - Building list of yearly temporal inputs");

            // build a list of temporal inputs that are yearly - since we need to treat these differently
            var myTempInputs = this.GetInputData().Where(z => z.IsTemporal == 1 && z.IsYearly == 1);
            List<string> myTempInputsList = new List<string>();
            if (myTempInputs.Count() > 0)
            {
                myTempInputsList = myTempInputs.Select(z => z.Name).ToList();
            }

            // now fill individual temporal sheets
            foreach (string s in temporalsToDo)
            {
                string unitStr = "Month ";
                if (myTempInputsList.Contains(s))
                {
                    unitStr = "Year ";
                }
                // The same combined ExcelData is passed for every temporal sheet, together with
                // that sheet's input name and period label.
                FillIndividualTemporalSheet(s, newInputEDList.First(), unitStr);
            }

            LogMsg("FillTemporalCOs - complete");
            SendStatus("Filling Temporal COs: Complete");
        }

        /// <summary>
        /// Fills the Worksheet Sets sheet only when the sheet already exists or the WorksheetSets
        /// preference is on.
        /// </summary>
        private void FillWorksheetSets()
        {
            // do a cheap check to see if Worksheet Sets exist
            // and we should fill worksheet sets
            myEDList = null;
            esiSet = false;
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs)
            {
                Command = "ExcelCmd_CheckForSheetById",
                SheetId = "Worksheet Sets"
            };
            eb.myCmd.ExcelCmd(esi);

            if (! (myEDList != null || myPrefs.WorksheetSets))
            {
                return;
            }

            SendStatus("Filling WorksheetSet Sheet");

            // and the 'Worksheet Set' tab might not be called 'Worksheet Set' either
            string worksheetSetsSheetName = GetWorksheetName("Worksheet Sets", "Worksheet Sets");

            List<ExcelData> wsSetData = eb.myTP.GetWorksheetSetData(TPFileName);

            // myEDList is cleared again before the fill command so a stale reply from the check is
            // not left behind.
            myEDList = null;
            esi = new ExcelSheetInfo(myPrefs)
            {
                EData = wsSetData.First(),
                Command = "ExcelCmd_FillSheetWithDataNoFormattingClear",
                SheetId = "Worksheet Sets",
                SheetName = worksheetSetsSheetName
            };
            eb.myCmd.ExcelCmd(esi);

            SendStatus("Filling WorksheetSet Sheet: Complete");
        }

        /// <summary>
        /// Fills the Attributes sheet when it exists, clearing it first, or when the Attributes
        /// preference is on. If the sheet is missing and the preference is off, it does nothing.
        /// </summary>
        private void FillAttributes()
        {

            if(!CheckForSheetById("Attributes"))
            {
                if(!myPrefs.Attributes)
                {
                    return;
                }
            }
            else
            {
                ClearSheetBySheetId("Attributes");
            }

            SendStatus("Filling Attributes");

            string attributeSheetName = GetWorksheetName("Attributes", "Attributes");

            List<ExcelData> attributeData = eb.myTP.GetAttributeData(TPFileName);
            
            // add back in LRS strings
            string myOrderHeader = LRS("XLHeader_Order");
            string myLevelHeader = LRS("XLHeader_Level");
            string myCOTypeHeader = LRS("XLHeader_CostObjectType");

            // After the first two columns are swapped, row 1 gets the Order, Level and
            // CostObjectType headers in columns 0, 1 and 3; column 2 keeps the header from the
            // DAL.
            attributeData.First().FlipTwoColumns(0, 1);

            // now set headers
            attributeData.First().SetCell(1, 0, myOrderHeader);
            attributeData.First().SetCell(1, 1, myLevelHeader);
            attributeData.First().SetCell(1, 3, myCOTypeHeader);

            // The row-0 label found in column 1 is moved to column 0 and column 1 is emptied, so
            // the label sits over the first column after the swap.
            attributeData.First().SetCell(0, 0, attributeData.First().GetCell(0, 1));
            attributeData.First().SetCell(0, 1, "");
            FillSheetWithDataNoFormattingClear("Attributes", attributeSheetName, attributeData.First());

            SendStatus("Filling Attributes: Complete");
        }
    }
}

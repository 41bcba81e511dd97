//   <Comment>
//      Implements the TruePlanning brain, which contains the main logic for TruePlanning Excel and syncing it with the TruePlanning engine
//   </Comment>

namespace TruePlanningXLBrain
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using TruePlanningXLDomain;
    using TruePlanningXLDAL;



    using System.Text;

    using System.Security.Cryptography;



    public partial class Brain : IBrain
    {
        /// <summary>
        /// Reads the named calculator sheet, swaps display names in selection-list columns for
        /// their selection IDs, and packs each cost object's detail rows into one row. Each packed
        /// cell holds a bracketed list of quoted values. The result is sent to the engine as a
        /// single calculator update. Any failure in reading the sheet, checking its headers or the
        /// engine reply is raised as an exception.
        /// </summary>
        private void PushSingleCalcToTPDetailed(string sheetName, string calcId)
        {
            // Fills selectionFilterList, which is read later to map display names to selection
            // IDs.
            FillSelectionFilterList();

            // Get Data
            myEDList = null;
            // Both fields are cleared before the Excel command, so the check below only passes if
            // the command filled them in during this call.
            esiSet = false;
            ExcelSheetInfo result = new ExcelSheetInfo(myPrefs);
            result.Command = "ExcelCmd_GetDataFromSheetBySheetName";
            result.SheetName = sheetName;
            eb.myCmd.ExcelCmd(result);
            if (!esiSet || myEDList == null)
            {
                throw new Exception("Sheet: " + sheetName + " not found, cannot validate Calculator sheet");
            }

            // Get required column headers
            string orderColName = LRS("XLHeader_Order");
            // The four required headers must sit in the first four columns in the fixed order
            // Order, Level, Name, Type; any other layout is rejected before any data is changed.
            string levelColName = LRS("XLHeader_Level");
            string typeColName = LRS("XLHeader_CostObjectType");
            string nameColName = LRS("XLHeader_COName");

            // Validate Required column headers are present
            ExcelData d = myEDList.First();
            if (d.GetColNumForInput(orderColName) != 0 ||
                d.GetColNumForInput(levelColName) != 1 ||
                d.GetColNumForInput(nameColName) != 2 ||
                d.GetColNumForInput(typeColName) != 3)
            {
                throw new Exception(LRS("Err_RequiredInputColumnsNotFound"));
            }

            // check for Measurement System Column
            if (!sheetName.Contains(LRS("Calc_Detail_Detail")))
            {
                // Sheets whose name lacks the detail-detail marker get a new column at index 5,
                // headed "Measurement System" in the header row.
                myEDList.First().AddColumn(5);
                myEDList.First().SetCell(1, 5, "Measurement System");
            }

            // The array is read after the column insert, so column indexes below include the
            // Measurement System column.
            object[,] excelData = myEDList.First().Data;

            int colCnt = myEDList.First().ColCnt;
            int rowCount = myEDList.First().RowCnt;
            // Row 0 carries calculator IDs above the columns, row 1 carries headers, and detail
            // data starts at row 2.
            int calcIdRow = 0;
            int hRow = 1;

            SortedList<int, Tuple<Guid, string>> calcCellsToProcess = new SortedList<int, Tuple<Guid, string>>();
            // The first two columns, plus every header column found below that has no calculator
            // ID in row 0, are passed later as columns that are not packed.
            List<int> colsNotToPack = new List<int>();
            // Order is the first and Level is second in list
            colsNotToPack.Add(0);
            colsNotToPack.Add(1);
            for (int colNum = 0; colNum < colCnt; colNum++)
            {
                // A column qualifies when it has non-empty header text and an empty calculator ID
                // cell.
                if (excelData[hRow, colNum] != null &&
                    !string.IsNullOrEmpty(excelData[hRow, colNum].ToString()) && 
                    excelData[calcIdRow, colNum] == null)
                {
                    colsNotToPack.Add(colNum);
                    IEnumerable<Tuple<string, string, Guid>> matchingSelection = null;
                    if (calcSelections != null)
                    {
                        // A qualifying column is a selection-list column when calcSelections has
                        // an entry whose first item is this calculator ID and whose second item is
                        // the header text. That entry's Guid is kept as the list ID.
                        matchingSelection = calcSelections.Where(z => z.Item1 == calcId && z.Item2 == excelData[hRow, colNum].ToString());
                    }
                    if (matchingSelection != null && matchingSelection.Any())
                    {
                        // Keys are column numbers, so the SortedList walks selection columns left
                        // to right; each column is visited once, so a key is never added twice.
                        calcCellsToProcess.Add(colNum, new Tuple<Guid, string>(matchingSelection.First().Item3, excelData[hRow, colNum].ToString()));
                    }
                }
            }

            foreach (KeyValuePair<int, Tuple<Guid, string>> cell in calcCellsToProcess)
            {
                int colNum = cell.Key;
                Guid selectionListId = cell.Value.Item1;
                string metricName = cell.Value.Item2;
                // For running calculators, we do not want to use the selection data, so change the cell values to Selection IDs
                for (int r = 2; r < rowCount; r++)
                {
                    // Only non-empty cells are looked up. A display name with no match in the
                    // column's selection list is left as it was.
                    if (excelData[r, colNum] != null && !string.IsNullOrEmpty(excelData[r, colNum].ToString()))
                    {
                        string currName = excelData[r, colNum].ToString();
                        IEnumerable<SelectionFilter> matchingList = selectionFilterList.Where(z => z.DispName == currName && z.SelectionListId == selectionListId);
                        if (matchingList.Any())
                        {
                            SelectionFilter fil = matchingList.First();
                            // When several filters share the display name within one list, the
                            // first one's DISelectionId is used.
                            excelData[r, colNum] = fil.DISelectionId;
                        }
                    }
                }
            }

            // Columns 0 and 1 are swapped in the first data set before rows are grouped on column
            // 0.
            myEDList.First().FlipTwoColumns(0, 1);

            // Starts at -1 until the first row with a non-empty column 0 opens a group.
            int currOrderNum = -1;
            SortedList<int, List<int>> groupedrows = new SortedList<int, List<int>>();
            for (int r = 0; r < myEDList.First().RowCnt; r++)
            {
                // Order col
                if (excelData[r, 0] != null && !string.IsNullOrEmpty(excelData[r, 0].ToString()))
                {
                    currOrderNum = r;
                    // Each row with a non-empty column 0 starts a new group, keyed by its row
                    // index.
                    groupedrows.Add(currOrderNum, new List<int>());
                }
                else
                {
                    // A row with an empty column 0 joins the most recent group only if some cell
                    // in it has a value; fully empty rows are dropped.
                    bool anyNotNulls = false;
                    // if any cell has a value, the row belongs to the current Cost Object, so add it.
                    for (int cnumber = 0; cnumber < myEDList.First().ColCnt; cnumber++)
                    {
                        if (excelData[r, cnumber] != null && !string.IsNullOrEmpty(excelData[r, cnumber].ToString()))
                        {
                            anyNotNulls = true;
                            break;
                        }
                    }
                    if (anyNotNulls)
                    {
                        groupedrows[currOrderNum].Add(r);
                    }
                }
            }

            // this hash helps us remove columns to not be packed that are not in use. 
            HashSet<int> colsToKeep = new HashSet<int>();
            // Gathers every column that has a value in at least one detail row of any group; group
            // heading rows are not counted. Only these columns are packed.
            foreach (KeyValuePair<int, List<int>> currInd in groupedrows)
            {
                if (currInd.Value.Count() > 0)
                {
                    foreach (int rowNum in currInd.Value)
                    {
                        for (int colNum = 0; colNum < myEDList.First().ColCnt; colNum++)
                        {
                            if (excelData[rowNum, colNum] != null && !string.IsNullOrEmpty(excelData[rowNum, colNum].ToString())
                                && !colsToKeep.Contains(colNum))
                            {
                                colsToKeep.Add(colNum);
                            }
                        }
                    }
                }
            }

            ExcelData newD = new ExcelData();
            // The packed data has one row per group and the same column count as the sheet.
            newD.SetDataSize(groupedrows.Count(), myEDList.First().ColCnt);
            object[,] newExData = newD.Data;

            int newDIndex = 0;

            foreach (KeyValuePair<int, List<int>> currGrouping in groupedrows)
            {
                // first add cost object row line 

                int currRowNum = currGrouping.Key;

                for (int currColNum = 0; currColNum < myEDList.First().ColCnt; currColNum++)
                {
                    // The group's heading row is copied whole, so columns that are not packed keep
                    // the heading row's values.
                    newExData[newDIndex, currColNum] = excelData[currRowNum, currColNum];
                }

                // A group with no detail rows keeps its heading row unchanged and gets no packed
                // cells.
                if (currGrouping.Value.Count <= 0)
                {
                    newDIndex++;
                    continue;
                }

                foreach (int col in colsToKeep)
                {
                    // Builds a string such as ["5","0","7"], with each detail row's value quoted
                    // in row order.
                    string myStrDet = "[\"";

                    foreach (int dataRow in currGrouping.Value)
                    {
                        string currVal = "";
                        if (excelData[dataRow, col] != null &&
                            !string.IsNullOrEmpty(excelData[dataRow, col].ToString()))
                        {
                            currVal = excelData[dataRow, col].ToString();
                        }
                        else
                        {
                            // An empty cell packs as "0", except in column 6, where it packs as an
                            // empty string. For example, detail values 5, empty and 7 give
                            // ["5","0","7"], but ["5","","7"] in column 6.
                            if (col != 6)
                            {
                                currVal = "0";
                            }
                        }

                        // A separator goes in before every value except the first row's, even
                        // when that first value is empty.
                        if (dataRow != currGrouping.Value[0])
                        {
                            myStrDet += "\",\"";
                        }

                        myStrDet += currVal;
                    }

                    myStrDet += "\"]";

                    // The packed string overwrites the heading row's value in that column. Each
                    // column is written on its own, so HashSet order does not matter.
                    newExData[newDIndex, col] = myStrDet;
                }

                newDIndex++;
            }

            newD.ChangeEmptyDetailCalculatorToDefault();
            // Converts the packed rows to tuples, leaving the columns in colsNotToPack unpacked.
            List<TPTuple> tList = newD.GetExcelDataAsTuplesPackedRunCalculators(colsNotToPack);
            if (tList.Count == 0)
            {
                // Nothing is sent to the engine when no tuples result.
                return;
            }

            string fixedCalcId = calcId.Replace('.', ';');

            StringBuilder optParams = new StringBuilder();
            optParams.Append(TPFileName);
            optParams.Append(";");
            optParams.Append(fixedCalcId);
            string results = eb.myTP.UpdateSingleCalculator(tList, optParams.ToString());
            // An empty reply counts as success. A non-empty reply without "Success" is raised with
            // the reply text as the exception message.
            if (!string.IsNullOrEmpty(results) && !results.Contains("Success"))
            {
                throw new Exception(results);
            }
        }

        /// <summary>
        /// Reads the calculator sheet and checks each numeric input cell against the input's
        /// limits. Limits are converted for rows under a Metric measurement system.
        /// Percent-of-total groups of the MCPLXSDetail calculator are also checked. Each problem is
        /// returned as a one-string list; an empty list means no problems were found.
        /// </summary>
        private List<List<string>> ValidateDetailedCalculatorData(string sheetName)
        {
            // Cleared before the command so a stale sheet from an earlier call cannot pass the
            // check below.
            myEDList = null;
            esiSet = false;
            ExcelSheetInfo result = new ExcelSheetInfo(myPrefs);
            result.Command = "ExcelCmd_GetDataFromSheetBySheetName";
            result.SheetName = sheetName;
            eb.myCmd.ExcelCmd(result);
            if (!esiSet || myEDList == null)
            {
                throw new Exception("Sheet: " + sheetName + " not found, cannot validate Calculator sheet");
            }

            List<List<string>> allErr = new List<List<string>>();

            ExcelData d = myEDList.First();

            // too few columns so not calculator
            if (d.ColCnt <= 4)
            {
                // A sheet with four or fewer columns holds only the required headers, so it is
                // returned with no errors.
                return allErr;
            }

            string errStr = string.Empty;
            FillCalculatorInputList();
            // The calculator ID is read from row 0, column 1 and selects which inputs apply to
            // this sheet.
            string calcId = d.Data[0, 1].ToString();
            List<TPCalculatorInput> calcInputListFiltered = calcInputList.Where(z => z.CheckCalcId(calcId)).ToList();
            List<string> hNameFilters = new List<string>();
            foreach (TPCalculatorInput cur in calcInputListFiltered)
            {
                hNameFilters.Add(cur.Name);
            }

            List<int> colNums = new List<int>();
            // Maps each applicable input name to its column in the sheet; the "Calculator"
            // argument is passed through to the lookup.
            SortedDictionary<string, int> headerPosMap = d.GetColNumForInputs(hNameFilters, "Calculator");

            object[,] detailData = d.Data;

            // for each Input that needs to be checked
            foreach (TPCalculatorInput currIn in calcInputListFiltered)
            {
                int colNum;
                if (headerPosMap.ContainsKey(currIn.Name))
                {
                    colNum = headerPosMap[currIn.Name];
                }
                else
                {
                    // A missing input column aborts the whole validation with an exception rather
                    // than adding an error entry.
                    throw new Exception(currIn.Name + " did not have a column in the worksheet " + d.SheetName);
                }

                double minv;
                double maxv;
                // check all cells in column
                for (int r = 2; r < d.RowCnt; r++)
                {
                    // The limits are reset on every row because a Metric row converts them in
                    // place, and the next row may fall under a different system.
                    minv = System.Convert.ToDouble(currIn.MinVal);
                    maxv = System.Convert.ToDouble(currIn.MaxVal);

                    if (detailData[r, colNum] == null || string.IsNullOrEmpty(detailData[r, colNum].ToString()))
                    {
                        continue;
                    }
                    string calcVal = detailData[r, colNum].ToString();
                    // Unitless and percent inputs skip conversion and use the raw limits.
                    if (currIn.Unit != "" && currIn.Unit != "%")
                    {
                        // Walks up from the current row to the nearest row that names a
                        // measurement system in column 5; that row decides whether the limits are
                        // converted. Row 2 is the last row checked.
                        for (int metricRow = r; metricRow >= 2; metricRow--)
                        {
                            // get measurement system row
                            if (detailData[metricRow, 5] != null && detailData[metricRow, 5].ToString() == "Metric")
                            {
                                // Only convert to Metric, because App limits are in Metric. 
                                int isRate = 0;
                                // isRate stays 0 when no data type matches the input's type name,
                                // so such inputs take the single-unit path.
                                IEnumerable<DataTypeDef> dataRateTypes = dataTypeList.Where(z => z.DisplayName == currIn.CalculatorInputType);
                                if (dataRateTypes.Count() > 0)
                                {
                                    isRate = dataRateTypes.First().IsRate;
                                }

                                if (isRate == 0)
                                {
                                    // single unit not a conversion rate;
                                    string currentUnit = currIn.Unit;
                                    double convertFactorFrom = unitConversions.Find(z => z.DataUnit == currentUnit).CVFactor;
                                    double convertFactorTo = unitConversions.Find(z => z.DataUnit == unitConversionPairs.Find(x => x.Item1 == currentUnit).Item2).CVFactor;
                                    // Each limit is multiplied by the current unit's factor and
                                    // divided by the factor of its paired unit, then rounded to 5
                                    // places. For example, factors 1 and 0.5 turn a limit of 10
                                    // into 20.
                                    minv = Math.Round((minv * convertFactorFrom / convertFactorTo), 5);
                                    maxv = Math.Round((maxv * convertFactorFrom / convertFactorTo), 5);
                                    break;
                                }
                                else if (isRate == 1)
                                {
                                    // do rate conversion
                                    string[] units = currIn.Unit.Split('/');
                                    string numerator = units[0];
                                    string denominator = units[1];

                                    // Get Numerator Conversion values
                                    double convertFactorFromNum = 1;
                                    // Factors stay 1 when the numerator has no conversion entry,
                                    // so that part is left unchanged.
                                    double convertFactorToNum = 1;

                                    IEnumerable<DataUnitConversion> matchingDataConversions = unitConversions.Where(z => z.DataUnit == numerator);
                                    if (matchingDataConversions.Count() > 0)
                                    {
                                        convertFactorFromNum = matchingDataConversions.First().CVFactor;
                                        convertFactorToNum = unitConversions.Find(z => z.DataUnit == unitConversionPairs.Find(x => x.Item1 == numerator).Item2).CVFactor;
                                    }

                                    // Get Denominator Conversion values
                                    double convertFactorFromDen = 1;
                                    // Factors stay 1 when the denominator has no conversion entry,
                                    // so that part is left unchanged.
                                    double convertFactorToDen = 1;

                                    IEnumerable<DataUnitConversion> matchingDataConversionDens = unitConversions.Where(z => z.DataUnit == denominator);
                                    if (matchingDataConversionDens.Count() > 0)
                                    {
                                        convertFactorFromDen = matchingDataConversionDens.First().CVFactor;
                                        convertFactorToDen = unitConversions.Find(z => z.DataUnit == unitConversionPairs.Find(x => x.Item1 == denominator).Item2).CVFactor;
                                    }

                                    // Convert value from Num/Den from -> to 
                                    minv = Math.Round((minv * (convertFactorFromNum * convertFactorToDen) / (convertFactorToNum * convertFactorFromDen)), 5);
                                    // For example, with a limit of 10, numerator factors 2 (from)
                                    // and 1 (to), and denominator factors 1 (from) and 4 (to), the
                                    // result is 10*(2*4)/(1*1) = 80.
                                    maxv = Math.Round((maxv * (convertFactorFromNum * convertFactorToDen) / (convertFactorToNum * convertFactorFromDen)), 5);
                                    break;
                                }
                            }
                            else if (detailData[metricRow, 5] != null && detailData[metricRow, 5].ToString() == "Imperial")
                            {
                                // An Imperial row ends the walk with the limits unconverted.
                                break;
                            }
                        }
                    }

                    // Check actual cell value
                    double cellNum = 0;
                    // Text that does not parse as a number is not reported here. A value of
                    // exactly 0 always passes both limit checks.
                    if (Double.TryParse(calcVal, out cellNum))
                    {
                        if (cellNum < minv && cellNum != 0)
                        {
                            // Positions are reported 1-based, so r=2 with colNum=7 is reported as
                            // "Row: 3 Col: 8".
                            errStr = string.Format(
                                "Row: {0} Col: {1} contains a value for {2} that is below the minimum value of: {3}.\n"
                                , r + 1, colNum + 1, currIn.Name, minv);
                            allErr.Add(new List<string>() { errStr });
                        }
                        if (cellNum > maxv && cellNum != 0)
                        {
                            errStr = string.Format(
                                "Row: {0} Col: {1} contains a value for {2} that is above the maximum value of: {3}.\n"
                                , r + 1, colNum + 1, currIn.Name, maxv);
                            // A value can add at most one entry, since it cannot be both below the
                            // minimum and above the maximum when the minimum does not exceed the
                            // maximum.
                            allErr.Add(new List<string>() { errStr });
                        }
                    }
                }

            }

            // validate unratable OH%GA
            IEnumerable<TPCalculatorInput> mcPlx = calcInputListFiltered.Where(z => z.CalculatorShortName == "MCPLXSDetail" && z.ShortName == "PercentTotal");
            // The PercentTotal input is in the filtered list, so the loop above has already
            // confirmed its column exists; the indexer lookup below therefore finds it.
            if (mcPlx.Any())
            {
                int colNum = headerPosMap[mcPlx.First().Name];
                // A non-empty cell in column 3 marks the heading row of a new group. The rows
                // after it, up to the next heading row, make up one group whose percentages must
                // total 100.
                int startCol = 3;
                int rowStart = -1;
                List<double> percArray = new List<double>();
                for (int r = 2; r < d.RowCnt; r++)
                {
                    // Check to see if row has a Order number, if it does indicate a new Folder. Previous rows had better total 100 as a whole. 
                    // Need to break into CO groupings. 
                    if (detailData[r, startCol] != null && !string.IsNullOrEmpty(detailData[r, startCol].ToString()))
                    {
                        // A group is checked when it has more than one value, or one non-zero
                        // value. A group with no values, or a single 0, is skipped.
                        if (percArray.Count() > 1 || (percArray.Count() == 1 && percArray.First() != 0))
                        {
                            // For example, values 40, 30 and 20 sum to 90, so an error is reported
                            // for the group, citing its heading row 1-based.
                            if (percArray.Sum() != 100)
                            {
                                errStr = string.Format(
                                    "Rows starting at: {0} have a Percent of Total that do not add up to 100%.\n", rowStart + 1);
                                allErr.Add(new List<string>() { errStr });
                            }
                        }

                        // Records the new group's heading row and starts an empty list for its
                        // values.
                        rowStart = r;
                        percArray.Clear();
                        continue;
                    }
                    
                    double cellNum = 0;

                    // A null cell counts as 0. A non-null cell that does not parse, including
                    // empty text, is reported and left out of the sum.
                    if (detailData[r, colNum] != null && !Double.TryParse(detailData[r, colNum].ToString(), out cellNum))
                    {
                        errStr = string.Format("Cell: {0}:{1} has a invalid value. Please ensure the value is a number.\n",
                        r + 1, colNum + 1);
                        allErr.Add(new List<string>() { errStr });
                        continue;
                    }

                    percArray.Add(cellNum);
                }

                // Save off last calc
                if (percArray.Count() > 1 || (percArray.Count() == 1 && percArray.First() != 0))
                {
                    if (percArray.Sum() != 100)
                    {
                        errStr = string.Format(
                            "Rows starting at: {0} have a Percent of Total that do not add up to 100%.\n", rowStart + 1);
                        allErr.Add(new List<string>() { errStr });
                    }

                }
            }

            return allErr;
        }

        /// <summary>
        /// Reads the headers of the "Cost Objects" sheet and checks that the required columns are
        /// present. It then requests the matching input values from the engine. The first returned
        /// data set is relabelled with the sheet's header names, and the last one is passed on for
        /// selection-list conversion.
        /// </summary>
        private void UpdateSelectionListDataAfterCreateProject()
        {
            // Get sheet headers to get the true column numbers of input
            ExcelData sheetHeaders = GetSingleSheetData("ExcelCmd_GetHeadersFromSheet", "Cost Objects");
            // A failed header read is logged and then raised, so nothing is requested from the
            // engine.
            if (sheetHeaders == null || sheetHeaders.Data == null)
            {
                LogMsg("UpdateSelectionListDataAfterCreateProject - Error getting headers");
                throw new Exception("Call to get headers failed to return data");
            }

            // Get required column headers
            string orderColName = LRS("XLHeader_Order");
            string levelColName = LRS("XLHeader_Level");
            string typeColName = LRS("XLHeader_CostObjectType");
            string nameColName = LRS("XLHeader_COName");

            // Validate Required column headers are present
            if (sheetHeaders.GetColNumForInput(orderColName) != 0 ||
                sheetHeaders.GetColNumForInput(levelColName) != 1 ||
                sheetHeaders.GetColNumForInput(nameColName) != 2 ||
                sheetHeaders.GetColNumForInput(typeColName) != 3)
            {
                throw new Exception(LRS("Err_RequiredInputColumnsNotFound"));
            }

            List<string> inputNames = GetInputData().Select(e => e.Name).ToList();
            List<string> metricNames = GetMetricData().Select(e => e.Name).ToList();
            List<string> actualNames = GetActResData();
            // The four required header names are put at the front of the lookup list, so the
            // position map includes them if they are found.
            inputNames.Insert(0, orderColName);
            inputNames.Insert(0, levelColName);
            inputNames.Insert(0, nameColName);
            inputNames.Insert(0, typeColName);

            SortedDictionary<string, int> inputHeaderPosMap = sheetHeaders.GetColNumForInputs(inputNames, "Cost Objects");
            SortedDictionary<string, int> metricHeaderPosMap = sheetHeaders.GetColNumForMetrics(metricNames);
            SortedDictionary<string, int> actHeaderPosMap = sheetHeaders.GetColNumForInputs(actualNames, "Cost Objects");

            // The request always begins with these four engine fields. Every other input header
            // found in the sheet is appended once, skipping the four fixed names and the required
            // header names.
            List<string> inputNamesToGet = new List<string>() { "Row", "Indent", "Name", "Cost Object Name" };
            List<string> mustExistingInputNames = new List<string>() { orderColName, levelColName, typeColName, nameColName };
            foreach (string name in inputHeaderPosMap.Keys.ToList())
            {
                if (!inputNamesToGet.Contains(name) && !mustExistingInputNames.Contains(name))
                {
                    inputNamesToGet.Add(name);
                }
            }

            List<string> metricNamesToGet = metricHeaderPosMap.Keys.ToList();
            List<string> actualNameToGet = actHeaderPosMap.Keys.ToList();

            // Send Request for values
            List<ExcelData> eo = eb.myTP.GetInputSubsetData(TPFileName, inputNamesToGet);
            // After the first two columns are swapped, the header row is rewritten with the
            // sheet's own names for the four fixed columns. Row 0 is labelled "Cost Objects" with
            // its second cell blank.
            eo.First().FlipTwoColumns(0, 1);
            eo.First().SetCell(1, 0, orderColName);
            eo.First().SetCell(1, 1, levelColName);
            eo.First().SetCell(1, 2, nameColName);
            eo.First().SetCell(1, 3, typeColName);
            eo.First().SetCell(0, 0, "Cost Objects");
            eo.First().SetCell(0, 1, string.Empty);
            ExcelData lastEx = eo.Last();
            // Passes the last returned data set, with argument 1, on for selection-list
            // conversion; when only one set is returned, this is the same set relabelled above.
            UpdateSelectionListGuidToString(lastEx, 1);
        }
        /// <summary>
        /// Walks the PBS rows from row 2 and returns the first rule that fails as a message, or an
        /// empty string when all rows pass. The rules are: contiguous order numbers, a valid cost
        /// object type, level 0 only on the first row, a level deepening by at most one step, a
        /// parent-type row above any child, and children under non-folder parent types.
        /// </summary>
        private string PBSValid(ExcelData data)
        {
            string ret = string.Empty;
            object[,] thisData = data.Data;
            List<CostObjectDef> allDefs = GetCostObjects();

            int ordColNum = 0;
            int LevelColNum = 1;
            int COTypeColNum = 3;

            int prevLevel = 0;
            string prevType = string.Empty;
            // prev* fields describe the row just processed; all three branches at the end of the
            // loop update them the same way.
            int prevOrder = 0;
            bool prevIsParent = false;
            // currOrder counts data rows from 1, so the row at index 2 is expected to carry Order
            // 1.
            int currOrder = 0;
            // Holds, for each level, the most recent row seen at that level. A row's parent is the
            // latest entry one level up.
            SortedDictionary<int, PbsE> myPbsMappings = new SortedDictionary<int, PbsE>();
            for (int r = 2; r < data.RowCnt; r++)
            {
                // Stops on the row after one where an error was recorded without an immediate
                // break.
                if (ret.Length > 0)
                {
                    break;
                }

                currOrder++;

                // validate required at least for first four columns 
                for (int c = 0; c < 4; c++)
                {
                    // Order, Level, Name and Type must all be non-null and non-empty. The message
                    // cites the expected order number, not the cell's content.
                    if (thisData[r, c] == null)
                    {
                        ret = string.Format("PBS data not valid missing data in row with order number: {0}", currOrder);
                        break;
                    }
                    else if (string.IsNullOrEmpty(thisData[r, c].ToString()))
                    {
                        ret = string.Format("PBS data not valid missing data in row with order number: {0}", currOrder);
                        break;
                    }
                }

                // break out if missing data
                if (ret.Length > 0)
                {
                    break;
                }

                string ord = thisData[r, ordColNum].ToString();
                string level = thisData[r, LevelColNum].ToString();
                string coDefName = thisData[r, COTypeColNum].ToString();

                int currO = 0;
                int currLevel = 0;
                if (!int.TryParse(ord, out currO))
                {
                    ret = string.Format("PBS data has an invalid Order value on row with order number: {0} -- it is not a valid number", currOrder);
                    break;
                }

                if (!int.TryParse(level, out currLevel))
                {
                    ret = string.Format(
                        "PBS data has an invalid Level value on row with order number: {0} -- it is not a valid number",
                        currOrder);
                    break;
                }

                IEnumerable<CostObjectDef> matching = allDefs.Where(z => z.Name == coDefName);
                if (!matching.Any())
                {
                    ret = string.Format(
                        "Cost Object definition value: {0} at row with order number: {1} not a valid Cost Object definition",
                        coDefName,
                        currOrder);
                    break;
                }

                // A type counts as a parent type only when its definition's Parent value is 1.
                bool currIsParent = matching.First().Parent == 1;

                // Order numbers must run 1, 2, 3 and so on with no gaps; a row carrying 5 at the
                // fourth position fails here.
                if (currOrder != currO)
                {
                    ret = string.Format(
                        "PBS data order value is out of sequence at row with order number: {0}",
                        currOrder);
                    break;
                }

                // validate levels

                if (currLevel == 0 && currOrder > 1)
                {
                    ret = string.Format(
                        "Row with order number: {0} is zero but only the System Folder can have a level of zero.",
                        currOrder);
                    break;
                }

                // Levels may rise by at most one per row. For example, a row at level 4 right
                // after a row at level 2 fails, while any drop in level is allowed.
                if (currLevel > prevLevel + 1)
                {
                    ret = string.Format(
                        "PBS data Level value invalid at row with order number: {0}.\n" +
                        "The previous parent level was: {1} and the current level is: {2}.\n" +
                        " A child need to be one level greater than its parent.",
                        currOrder, prevLevel, currLevel);
                    break;
                }
                
                // The latest row one level up is this row's parent; it fails if that row's type is
                // not a parent type.
                if (myPbsMappings.Keys.Contains(currLevel - 1))
                {
                    if (!myPbsMappings[currLevel - 1].IsParent)
                    {
                        ret = string.Format(
                            "Row with order number: {0} has a level that would make it a child of a Cost Object definition type that is not a parent.\n" +
                            "{1} cannot be a parent Cost Object", currOrder, myPbsMappings[currLevel - 1].COType);
                        break;
                    }
                }
                else
                {
                    // This message is set without a break, so the rest of the row is still
                    // processed and the loop stops at the next row's check. A later message set in
                    // this same row replaces it.
                    if (currOrder > 1)
                    {
                        ret = string.Format(
                            "Row with order number: {0} has an invalid level number.\nThe level value should be one more than this Cost Object's immediate parent", currOrder);
                    }
                }

                // The current row becomes the latest entry at its level, replacing any earlier
                // sibling.
                if (!myPbsMappings.Keys.Contains(currLevel))
                {
                    myPbsMappings.Add(currLevel, new PbsE() { COType = coDefName, IsParent = currIsParent, Level = currLevel, Order = currOrder });
                }
                else
                {
                    myPbsMappings[currLevel] = new PbsE() { COType = coDefName, IsParent = currIsParent, Level = currLevel, Order = currOrder };
                }

                // moving up the hierarchy or first row
                if (currLevel < prevLevel || currOrder == 1)
                {
                    // previous was not a folder and current is at a higher level, this means the previous had no kids;
                    if (prevIsParent && currOrder == prevOrder + 1 && prevType != "Folder")
                    {
                        ret = string.Format(
                            "Childless Parent Cost Object at row with order number: {0}.\n" +
                            "Cost Objects of type: {1} need children for a project to calculate.", prevOrder, prevType);
                        break;
                    }

                    // prevOrder is updated on every row, so currOrder == prevOrder + 1 holds for
                    // each row after the first.
                    prevLevel = currLevel;
                    prevType = coDefName;
                    prevOrder = currOrder;
                    prevIsParent = currIsParent;
                }
                else if (currLevel == prevLevel)
                {
                    // previous was not a folder and current is same level, this means the previous had no kids;
                    if (prevIsParent && currOrder == prevOrder + 1 && prevType != "Folder")
                    {
                        ret = string.Format(
                            "Childless Parent Cost Object at row with order number: {0}.\n" +
                            "Cost Objects of type: {1} need children for a project to calculate.", prevOrder, prevType);
                        break;
                    }

                    prevLevel = currLevel;
                    prevType = coDefName;
                    prevOrder = currOrder;
                    prevIsParent = currIsParent;
                }
                else
                {
                    // A deeper row is a child of the previous row, so no childless check is
                    // needed; only the tracking fields move on.
                    prevLevel = currLevel;
                    prevType = coDefName;
                    prevOrder = currOrder;
                    prevIsParent = currIsParent;
                }
            }

            // An empty string means every row passed.
            return ret;
        }


    }
}

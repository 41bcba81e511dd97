/*
 * Works out which calculator inputs and outputs stay visible for each data row, trims the
 * calculator sheet to match, and gathers activity and resource names for cost objects.
 * GetVisibleCalcInfo turns each row's selection-filter choices into short names and asks eb.myTP
 * for the visible calc, asking again when header groups 2 and 3 reveal more inputs.
 * HideCalcColumns uses those per-row results to delete columns that no row needs, and keeps
 * calcInputGridMap in step through UpdateCalcInputGridMapWithRemoval. GetActResDataInternal fills
 * blank cells in an activity/resource subset and attaches activities and resources to cost
 * objects, which GetActDateInputs and GetActResData flatten into dotted names.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TruePlanningXLDAL;
using TruePlanningXLDomain;
using System.ComponentModel;
using System.Diagnostics;

namespace TruePlanningXLBrain
{
    public partial class Brain : IBrain
    {
        #region Selection Filter
        /// <summary>
        /// Using the selection filter list, get the visible calculation info
        /// </summary>
        /// <param name="calcData"></param>
        /// <param name="calcId"></param>
        private DynamicCalculatorInfo GetVisibleCalcInfo(List<ExcelData> calcData, string calcId)
        {
            // Both lists are attached to the result up front, so an early return still hands back
            // a result with empty, non-null lists.
            DynamicCalculatorInfo calcInfoList = new DynamicCalculatorInfo();
            List<Tuple<ExcelData, int>> visibleCalcInfoList = new List<Tuple<ExcelData, int>>();
            List<Tuple<ExcelData, int>> visibleOutputList = new List<Tuple<ExcelData, int>>();
            ExcelData visibleCalcInfo = new ExcelData();
            ExcelData visibleOutputInfo = new ExcelData();
            calcInfoList.visibleCalcInfoList = visibleCalcInfoList;
            calcInfoList.OutputList = visibleOutputList;
            // Catalog items are dot-separated strings: their first four parts are compared with
            // calcId, and the fifth part holds the catalog ID.
            List<string> catalogItems = GetCalculatorDefinitionDataWithCatalogShortName();
            // calcId needs at least four dot-separated parts; the fourth is the calculator name
            // used for every header lookup below.
            string[] calcIdSplit = calcId.Split('.');
            string calcName = calcIdSplit[3];
            string calcCatalogID = "";
            // If several catalog items match, the last one wins; with no match calcCatalogID stays
            // empty and the query name ends in a bare ';'.
            foreach (string catalogItem in catalogItems) // get the calculator definition items to figure out the calculator ID
            {
                string[] catalogItemSplit = catalogItem.Split('.');
                if (calcIdSplit[0] == catalogItemSplit[0] && calcIdSplit[1] == catalogItemSplit[1] && calcIdSplit[2] == catalogItemSplit[2] && calcIdSplit[3] == catalogItemSplit[3])
                {
                    calcCatalogID = catalogItemSplit[4];
                }
            }
            // Fixes the slot order of the short-name list sent to eb.myTP, with one slot per
            // display header.
            List<string> displayNamesInputOrder = ShortNameListCalcInputOrder(calcName);
            // Rows 0 and 1 of the first sheet are headers, so data rows start at 2, and each row
            // gets its own visible-calc query.
            for (int i = 2; i < calcData.First().RowCnt; i++)
            {
                List<string> displayHeaders = GetCalcHeaders(calcName, 1);
                // Column numbers of the group-1 headers in the first sheet; the loop below reads
                // colInList and displayHeaders at the same position calcCol.
                List<int> colInList = calcData.First().GetColNumForInputsOrig(displayHeaders);
                if (colInList.Count == 0) // if there are no columns return the calc info without any dynamic stuff
                {
                    return calcInfoList; // end processing
                }
                List<string> shortHeaders = new List<string>(new string[displayNamesInputOrder.Count]);  // create a new array of ""
                // new string[n] yields nulls, so this loop turns every slot into an empty string;
                // an input without a selection is then sent as "" in its fixed position.
                for (int calcColIndex = 0; calcColIndex < shortHeaders.Count; calcColIndex++)
                {
                    shortHeaders[calcColIndex] = "";
                }
                // Set when at least one group-1 column in this row matches a selection filter
                // entry; a row without a match adds nothing to either list.
                bool visibleOutputExists = false;
                // Only reassigned when a calcSelections entry exists, so within the loop below it
                // otherwise keeps the value from the previous column.
                string selectionListId = "";
                string displayName = "";
                for (int calcCol = 0; calcCol < colInList.Count; calcCol++) // get values of headers for comparing to selection filter list
                {
                    // A null cell is treated as an empty display name, which matches only filter
                    // entries whose DispName is empty.
                    displayName = calcData.First().GetCell(i, colInList[calcCol]) == null ? "" : calcData.First().GetCell(i, colInList[calcCol]).ToString();
                    // calcSelections tuples map a (calcId, display header) pair to a selection
                    // list id held in Item3.
                    var selectionIdTuple = calcSelections.Where(z => z.Item1 == calcId && z.Item2 == displayHeaders[calcCol]);
                    if (selectionIdTuple.Any())
                    {
                        selectionListId = selectionIdTuple.First().Item3.ToString();
                    }
                    // A filter entry matches on its list id, compared case-insensitively as text,
                    // and on the exact cell text.
                    var matchingSelectionTuple = selectionFilterList.Where(z => selectionListId.Equals(z.SelectionListId.ToString(), StringComparison.InvariantCultureIgnoreCase) && z.DispName == displayName);
                    // Position of this header in the input order, used as the slot that receives
                    // its short name.
                    int displayNamesInputOrderIndex = displayNamesInputOrder.FindIndex(x => x == displayHeaders[calcCol]);
                    if (matchingSelectionTuple.Any())
                    {
                        visibleOutputExists = true;
                        shortHeaders[displayNamesInputOrderIndex] = matchingSelectionTuple.First().ShortName;
                    }
                }
                if (visibleOutputExists)
                {
                    // Calculator name and catalog ID are joined with ';', e.g. calc "Hardware"
                    // with catalog ID "12" gives "Hardware;12".
                    string swiftCalcName = calcName + ";" + calcCatalogID;
                    // The returned list carries the output sheet first and the visible-input sheet
                    // last; both are kept for this row.
                    List<ExcelData> visibleCalcGot = eb.myTP.GetVisibleCalcInfo(swiftCalcName, shortHeaders);
                    visibleCalcInfo = visibleCalcGot.Last();
                    visibleOutputInfo = visibleCalcGot.First();

                    //Put Cost minimum selection filter logic here
                    bool superSetCostBool = false;

                    // Group 2 is checked only after the first query, because only inputs that the
                    // returned calc shows in its row 2 are read.
                    displayHeaders = GetCalcHeaders(calcName, 2);
                    if (displayHeaders.Any())
                    {
                        colInList = calcData.First().GetColNumForInputsOrig(displayHeaders);
                        superSetCostBool = false;
                        // Columns are located in the returned calc, while cells are read from
                        // calcData through colInList at the same position, so both lists are
                        // indexed by calcCol.
                        List<int> colInOutList = visibleCalcInfo.GetColNumForInputsOrig(displayHeaders);
                        for (int calcCol = 0; calcCol < colInOutList.Count; calcCol++)
                        {
                            if (visibleCalcInfo.GetCell(2, colInOutList[calcCol]) != null) //if an input is unhidden
                            {
                                superSetCostBool = true;
                                // Reset for each unhidden column, so the lookup uses only this
                                // column's own calcSelections entry.
                                selectionListId = "";
                                displayName = calcData.First().GetCell(i, colInList[calcCol]) == null ? "" : calcData.First().GetCell(i, colInList[calcCol]).ToString();
                                var selectionIdTuple = calcSelections.Where(z => z.Item1 == calcId && z.Item2 == displayHeaders[calcCol]);
                                if (selectionIdTuple.Any())
                                {
                                    selectionListId = selectionIdTuple.First().Item3.ToString();
                                }
                                var matchingSelectionTuple = selectionFilterList.Where(z => selectionListId.Equals(z.SelectionListId.ToString(), StringComparison.InvariantCultureIgnoreCase) && z.DispName == displayName);
                                if (matchingSelectionTuple.Any())
                                {
                                    // Short names go into the same slots array, so the second
                                    // query still carries every group-1 choice.
                                    shortHeaders[displayNamesInputOrder.FindIndex(x => x == displayHeaders[calcCol])] = matchingSelectionTuple.First().ShortName;
                                }
                            }
                        }

                        if (superSetCostBool) //update row with selection filter logic applied
                        {
                            string swiftCalcNameMin = calcName + ";" + calcCatalogID;
                            // Re-querying replaces both sheets, so the group-3 pass below reads
                            // the inputs unhidden by the group-2 choices.
                            List<ExcelData> visibleCalcGotMin = eb.myTP.GetVisibleCalcInfo(swiftCalcNameMin, shortHeaders);
                            visibleCalcInfo = visibleCalcGotMin.Last();
                            visibleOutputInfo = visibleCalcGotMin.First();
                        }
                    }

                    //insertedComps can include labor & ODC
                    displayHeaders = GetCalcHeaders(calcName, 3);
                    // Group 3 repeats the group-2 pass against the calc returned so far and adds
                    // its choices to the same slots.
                    if (displayHeaders.Any())
                    {
                        colInList = calcData.First().GetColNumForInputsOrig(displayHeaders);
                        superSetCostBool = false;
                        List<int> colInOutList = visibleCalcInfo.GetColNumForInputsOrig(displayHeaders);
                        for (int calcCol = 0; calcCol < colInOutList.Count; calcCol++)
                        {
                            if (visibleCalcInfo.GetCell(2, colInOutList[calcCol]) != null) //if an input is unhidden
                            {
                                superSetCostBool = true;
                                selectionListId = "";
                                displayName = calcData.First().GetCell(i, colInList[calcCol]) == null ? "" : calcData.First().GetCell(i, colInList[calcCol]).ToString();
                                var selectionIdTuple = calcSelections.Where(z => z.Item1 == calcId && z.Item2 == displayHeaders[calcCol]);
                                if (selectionIdTuple.Any())
                                {
                                    selectionListId = selectionIdTuple.First().Item3.ToString();
                                }
                                var matchingSelectionTuple = selectionFilterList.Where(z => selectionListId.Equals(z.SelectionListId.ToString(), StringComparison.InvariantCultureIgnoreCase) && z.DispName == displayName);
                                if (matchingSelectionTuple.Any())
                                {
                                    shortHeaders[displayNamesInputOrder.FindIndex(x => x == displayHeaders[calcCol])] = matchingSelectionTuple.First().ShortName;
                                }
                            }
                        }

                        if (superSetCostBool) //update row with selection filter logic applied
                        {
                            string swiftCalcNameMin = calcName + ";" + calcCatalogID;
                            // Whichever query ran last supplies the sheets stored for this row.
                            List<ExcelData> visibleCalcGotMin = eb.myTP.GetVisibleCalcInfo(swiftCalcNameMin, shortHeaders);
                            visibleCalcInfo = visibleCalcGotMin.Last();
                            visibleOutputInfo = visibleCalcGotMin.First();
                        }
                    }

                    // Each tuple pairs a returned sheet with its data row index i, which
                    // HideCalcColumns later uses to blank cells in that row.
                    visibleCalcInfoList.Add(new Tuple<ExcelData, int>(visibleCalcInfo, i));
                    visibleOutputList.Add(new Tuple<ExcelData, int>(visibleOutputInfo, i));
                }
            }

            calcInfoList.visibleCalcInfoList = visibleCalcInfoList;
            calcInfoList.OutputList = visibleOutputList;
            return calcInfoList;
        }

        /// <summary>
        /// Given the Visible Calc Info, gets rid of any unnecessary columns
        /// </summary>
        /// <param name="visibleCalcInfoList"></param>
        private void HideCalcColumns(DynamicCalculatorInfo calculatorInfo, ref List<ExcelData> calcData)
        {
            if(calculatorInfo.visibleCalcInfoList.Count == 0) //if there are no visible calcs, there's nothing to hide
            {
                return;
            }
            // Cell (0,1) holds the dotted calculator id; its fourth part is the name used for the
            // header lookups and the grid map.
            string calcName = calcData.First().GetCell(0, 1).ToString().Split('.')[3];
            List<int> removeColList = new List<int>();
            // Columns 0 to 5 are never removed; every later column in header row 1 starts as a
            // removal candidate and is kept once any row's result needs it.
            for (int i = 6; i < calcData.First().GetExcelRow(1).Count; i++) // default all the removal columns to be all the possible headers that can be hidden (only the inputs)
            {
                removeColList.Add(i);
            }
            foreach (Tuple<ExcelData, int> calcInfo in calculatorInfo.visibleCalcInfoList) // go through and take away any column that shows up on a visible calculation
            {
                for (int colNum = 6; colNum < calcData.First().GetExcelRow(1).Count; colNum++)
                {
                    string displayHeader = calcData.First().GetExcelRow(1)[colNum];
                    // Row 0 of calcData marks each column's category; here only non-Output columns
                    // can be kept by an input-header match.
                    if (calcInfo.Item1.GetExcelRow(1).Contains(displayHeader) && calcData.First().GetExcelRow(0)[colNum] != "Output") // Visible Calc has display header we see in the row header, and it's an input, get rid of it
                    {
                        removeColList.Remove(colNum);
                    }
                    else if (displayHeader.Contains(" Units")) // if it's a database input column (i.e., there's also a Central Mean Location column), handle the check
                    {
                        // E.g. a "Weight Units" column is kept when the visible calc has a
                        // "Weight" header.
                        string coordHeader = displayHeader.Substring(0, displayHeader.IndexOf(" Units"));
                        if (calcInfo.Item1.GetExcelRow(1).Contains(coordHeader))
                        {
                            removeColList.Remove(colNum);
                        }
                    }
                }
            }
            foreach (Tuple<ExcelData, int> calcInfo in calculatorInfo.OutputList) // go through and take away any column that shows up in the Output Category on the Visible Calc
            {
                for (int colNum = 6; colNum < calcData.First().GetExcelRow(1).Count; colNum++)
                {
                    string displayHeader = calcData.First().GetExcelRow(1)[colNum];
                    // Output sheets list their headers in row 2 and mark a shown output with a
                    // non-null value in row 3 of the same column.
                    if (calcInfo.Item1.GetExcelRow(2).Contains(calcData.First().GetExcelRow(1)[colNum]))
                    {
                        int headerNum = calcInfo.Item1.GetExcelRow(2).IndexOf(calcData.First().GetExcelRow(1)[colNum]);
                        if (calcInfo.Item1.GetCell(3, headerNum) != null && calcData.First().GetExcelRow(0)[colNum] == "Output")
                        {
                            removeColList.Remove(colNum);
                        }
                    }
                    else if (displayHeader.Contains(" (") && displayHeader.EndsWith(")"))
                    {
                        // Strips the last parenthesised suffix before matching, e.g. "Cost
                        // (Hours)" becomes "Cost", and "Cost (A) (B)" becomes "Cost (A)".
                        string swiftHeader = displayHeader.Substring(0, displayHeader.LastIndexOf(" ("));
                        if (calcInfo.Item1.GetExcelRow(2).Contains(swiftHeader))
                        {
                            int headerNum = calcInfo.Item1.GetExcelRow(2).IndexOf(swiftHeader);
                            if (calcInfo.Item1.GetCell(3, headerNum) != null && calcData.First().GetExcelRow(0)[colNum] == "Output")
                            {
                                removeColList.Remove(colNum);
                            }
                        }
                    }
                }
            }
            // Columns are removed only after every row has been checked, so all column numbers
            // compared above refer to the layout before removal.
            calcData.First().RemoveColumns(removeColList);
            // The grid map is updated with the same pre-removal column numbers.
            UpdateCalcInputGridMapWithRemoval(calcName, removeColList);
            List<string> ColAdjustedHeaders = GetCalcHeaders(calcName, 2);
            ColAdjustedHeaders.AddRange(GetCalcHeaders(calcName, 3));
            // Destination columns are looked up after removal, so they index the narrowed sheet.
            List<int> destinationColNum = calcData.First().GetColNumForHeaders(1, ColAdjustedHeaders);

            //bodged in choose ODC type selection filtering - this section "hides" rather than "deleting" irrelevant ODC taxonomy columns
            foreach (Tuple<ExcelData, int> calcInfo in calculatorInfo.visibleCalcInfoList)
            {
                // Header positions in this row's visible calc; -1 means that calc does not have
                // the header.
                List<int> sourceColNum = calcInfo.Item1.GetColNumForHeaders(1, ColAdjustedHeaders);
                for (int j = 0; j < sourceColNum.Count; j++)
                {
                    // A header the calc has but leaves null in row 3 is blanked in this row only,
                    // so the column stays for other rows.
                    if (sourceColNum[j] != -1 && calcInfo.Item1.GetCell(3, sourceColNum[j]) == null)
                    {
                        calcData.First().SetCell(calcInfo.Item2, destinationColNum[j], "");
                    }
                }

            }
        }
        #endregion

        /// <summary>
        /// Drops the "Value" entry of calcName for each removed column and decrements Item3 of
        /// every later entry, whatever its calcName, so the Item3 positions close the gap; Item4
        /// column numbers stay as they are. E.g. later entries with Item3 5 and 6 become 4 and 5
        /// after the entry at 4 is removed.
        /// </summary>
        private void UpdateCalcInputGridMapWithRemoval(string calcName, List<int> removeColNums)
        {
            foreach (var colNum in removeColNums)
            {
                // Only the first matching entry is removed for each column.
                var indexInCalcInputGridMap = calcInputGridMap.FindIndex(z => z.Item4 == colNum && z.Item1 == calcName && z.Item2 == "Value");
                if (indexInCalcInputGridMap != -1)
                {
                    calcInputGridMap.RemoveAt(indexInCalcInputGridMap);
                    for (int i = indexInCalcInputGridMap; i < calcInputGridMap.Count; i++)
                    {
                        var tuple = calcInputGridMap[i];
                        calcInputGridMap[i] = Tuple.Create(tuple.Item1, tuple.Item2, tuple.Item3 - 1, tuple.Item4);
                    }
                }
            }
        }

        #region Data Unit Conversion

        /// <summary>
        /// Reads the conversion table from eb.myTP and turns each row into a DataUnitConversion,
        /// keeping only the Imperial or Metric rows.
        /// </summary>
        private List<DataUnitConversion> GetDataUnitConversions()
        {
            List<ExcelData> result = eb.myTP.GetDataUnitConversions(new List<string>());
            List<DataUnitConversion> dataConversions = new List<DataUnitConversion>();
            // Data starts at row 3, and the bound RowCnt - 1 leaves out the final row.
            for (int i = 3; i < result.First().RowCnt - 1; i++) //skip the headers and the last row
            {
                var col1 = result.First().GetCell(i, 0);
                var col2 = result.First().GetCell(i, 1);
                var col3 = result.First().GetCell(i, 2);
                var col4 = result.First().GetCell(i, 3);
                Double convValue = 0;
                // TryParse leaves 0 for a null or non-numeric cell, so a bad factor or type
                // becomes 0 rather than throwing.
                Double.TryParse(col2 != null ? col2.ToString() : "", out convValue);
                int convType = 0;
                int.TryParse(col4 != null ? col4.ToString() : "", out convType);
                DataUnitConversion du = new DataUnitConversion() { DataUnit = col1 != null ? col1.ToString() : "", CVFactor = convValue, Measurement = col3 != null ? col3.ToString() : "", Type = convType };
                // Exact, case-sensitive match; rows with any other measurement text are dropped.
                if (du.Measurement == "Imperial" || du.Measurement == "Metric")
                {
                    dataConversions.Add(du);
                }
            }
            
            return dataConversions;
        }

        #endregion

        #region Act/Res

        /// <summary>
        /// Lists "Start Date" and "End Date" names for each distinct activity across all cost
        /// objects, e.g. "Design.Start Date", in first-seen order.
        /// </summary>
        private List<string> GetActDateInputs()
        {
            var modelHeaders = new List<string> { "Start Date", "End Date" };
            var origData = GetCostObjects();
            // Activities and resources are attached to the cost objects here, before the lists are
            // walked.
            GetActResDataInternal(ref origData);
            List<string> result = new List<string>();
            foreach(CostObjectDef co in origData)
            {
                foreach(TPActivity task in co.myActs)
                {
                    foreach(String type in modelHeaders)
                    {
                        string value = task.Name + "." + type;
                        // Same-named activities under different cost objects yield a single entry.
                        if(!result.Contains(value))
                        {
                            result.Add(value);
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Builds dotted input names for each activity (eight fields) and each of its resources
        /// (four fields), e.g. "Design.Engineer.Phase"; a name repeated across cost objects appears
        /// once.
        /// </summary>
        private List<string> GetActResData()
        {
            var modelHeaders = new List<string> { "Estimated Cost", "Resource Type", "Labor Requirement", "Start Date", "End Date", "Calculated Start Date", "Calculated End Date", "Phase" };
            var resModelHeaders = new List<string> { "Estimated Cost", "Resource Type", "Labor Requirement", "Phase" };
            var origData = GetCostObjects();
            GetActResDataInternal(ref origData);
            List<string> result = new List<string>();
            foreach (CostObjectDef co in origData)
            {
                foreach (TPActivity task in co.myActs)
                {
                    foreach (String type in modelHeaders)
                    {
                        string value = task.Name + "." + type;
                        // result.Contains scans the whole list, so the work grows with the square
                        // of the number of names.
                        if (!result.Contains(value))
                        {
                            result.Add(value);
                        }
                    }
                    foreach (TPResource res in task.ResList)
                    {
                        foreach (String type in resModelHeaders)
                        {
                            string value = task.Name + "." + res.Name + "." + type;
                            if (!result.Contains(value))
                            {
                                result.Add(value);
                            }
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Adds activities and resources from the workbook subset onto the matching cost objects in
        /// coData; the list itself is not replaced, only its items are changed.
        /// </summary>
        private void GetActResDataInternal(ref List<CostObjectDef> coData)
        {
            List<string> keyNames = new List<string> { "Cost Object Name", "Family Name", "Activity Definition Name", "Resource Definition Name" };
            // Columns 0 to 3 of the subset are read as cost object, family, activity and resource
            // names.
            List<ExcelData> modelInputs = eb.myTP.GetActResDataSubset("", keyNames);

            //required, must jump over empty cells and copy values into each empty cell
            for (int i = 2; i < modelInputs.First().RowCnt; i++)
            {
                // A value is copied into the blank cells below it up to the next non-null cell,
                // e.g. a cost object named once above three activity rows fills all three; the
                // last column is not filled.
                for (int k = 0; k < modelInputs.First().ColCnt - 1; k++)
                {
                    if (modelInputs.First().Data[i, k] != null)
                    {
                        for (int j = i + 1; j < modelInputs.First().RowCnt; j++)
                        {
                            if (modelInputs.First().Data[j, k] != null)
                                break;
                            else
                                modelInputs.First().Data[j, k] = modelInputs.First().Data[j - 1, k];
                        }
                    }
                }
            }

            // Only rows whose first four cells are all non-null are matched; the scan starts at
            // row 0, so header rows are included.
            for (int i = 0; i < modelInputs.First().RowCnt; i++)
            {
                if (modelInputs.First().Data[i, 0] != null && modelInputs.First().Data[i, 1] != null && modelInputs.First().Data[i, 2] != null && modelInputs.First().Data[i, 3] != null)
                {
                    string coName = modelInputs.First().Data[i, 0].ToString();
                    string familyName = modelInputs.First().Data[i, 1].ToString();
                    string ActName = modelInputs.First().Data[i, 2].ToString();
                    string ResName = modelInputs.First().Data[i, 3].ToString();
                    var currCo = coData.Where(z => z.Name == coName && z.FamilyName == familyName);
                    // Name and family together must identify one cost object; more than one match
                    // stops the whole load.
                    if (currCo.Count() > 1)
                    {
                        throw new Exception("Duplicate Cost Object Definition found for: " + coName);
                    }
                    // Rows naming a cost object not in coData are skipped.
                    if (currCo.Count() > 0)
                    {
                        var c = currCo.First();
                        var currAct = c.myActs.Where(z => z.Name == ActName);
                        if (currAct.Count() > 0) //if it exists, look for the resource
                        {
                            var a = currAct.First();
                            // A resource is added once per activity, so repeated rows change
                            // nothing.
                            if (a.ResList.Where(z => z.Name == ResName).Count() == 0)
                            {
                                TPResource res = new TPResource() { Name = ResName };
                                a.ResList.Add(res);
                            }
                        }
                        else
                        {
                            // A new activity starts with the resource named on this row.
                            TPActivity task = new TPActivity() { Name = ActName };
                            TPResource res = new TPResource() { Name = ResName };
                            task.ResList.Add(res);
                            c.myActs.Add(task);
                        }
                    }
                }
            }
        }

        #endregion 

        #region Selection Filter

        /// <summary>
        /// Looks up an input by key in sortedInputs, building that dictionary on the first call;
        /// returns null when the key is absent.
        /// </summary>
        private InputDef GetInputByCONameInputName(string key)
        {
            if (sortedInputs == null)
            {
                BuildSortedInputList();
            }
            InputDef inputVal = null;
            if (sortedInputs.ContainsKey(key))
            {
                inputVal = sortedInputs[key];
            }
            return inputVal;
        }
        #endregion
    }
}

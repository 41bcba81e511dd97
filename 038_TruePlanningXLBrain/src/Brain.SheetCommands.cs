using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using TruePlanningXLDomain;

namespace TruePlanningXLBrain
{
    public partial class Brain : IBrain
    {
        #region Validation Routines

        /// <summary>
        /// Validate the blank temporal sheets to make sure all headers match the calculator sheet and the sheet names are correct
        /// If successful returns an empty list, otherwise returns error messages that are then used to present the issue to the user
        /// </summary>
        private List<string> ValidateTemporalInputSheets()
        {
            LogMsg("ValidateTemporalInputSheets - start");
            List<string> retMsgs = new List<string>();
            //Get the temporal sheets
            LogMsg("ValidateTemporalInputSheets - Get temporal sheets");
            List<string> myData = new List<string>();
            // esiSet is cleared before each command and set by the command callback, so a false
            // value after the call means the command gave back nothing.
            esiSet = false;
            var esi = new ExcelSheetInfo(myPrefs)
            {
                Command = "ExcelCmd_GetHeadersFromTemporalSheetsWithId"
            };
            eb.myCmd.ExcelCmd(esi);
            if (!esiSet) { throw new Exception("Unable to obtain Temporal sheet headers"); }
            //Use the links to get the corresponding cost objects sheet so that we can verify the health of the temporal sheets
            foreach (var l in myEDList)
            {
                // Get link cell to get the cost object name
                if (l.SheetId == "Temporal Cost Object")
                {
                    var myLinks = l.GetCell(0, 1);
                    if (myLinks != null) { myData.Add(myLinks.ToString()); }
                }
            }
            //If no sheets found then return
            if (myData.Count() == 0) { return retMsgs; }

            //Get the cost object headers to compare against the temporal sheets as there should be consistent Cost Object Header structure between sheets
            var coED = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Cost Objects");
            if (coED == null || coED.Data == null) 
            {
                LogMsg("ValidateTemporalInputSheets - Error getting headers");
                throw new Exception("Call to get headers failed to return data");
            }

            //Locals for validating the fixed columns
            var firstBlankED = myEDList.First();
            var headerSearchPlacementAll = new List<string>() { "0~!~0", "0~!~1" };
            var columnsToFind = new List<int> { 0, 1, 2, 3 };
            //Date values for comparing sheets
            ExcelData firstBlankTemporalED = null;
            string firstDateTemporalSheetName = string.Empty;

            foreach (var dataSheet in myData)
            {
                LogMsg($"ValidateTemporalInputSheets - processing: {dataSheet}");
                esiSet = false;
                // Get the Cost Objects sheet
                var esiCD = new ExcelSheetInfo(myPrefs)
                {
                    SheetId = "Temporal Cost Object",
                    Command = "ExcelCmd_GetTemporalSheetDataByInputName",
                    CmdData = dataSheet,
                    SheetName = dataSheet,
                    FullSheetNameInfo = dataSheet,
                };
                eb.myCmd.ExcelCmd(esiCD);
                if (!esiSet) { throw new Exception($"Excel information for sheet: {dataSheet} not obtained"); }

                //Ignoring exception checks here because TruePlanning code for "Get Temporal Sheet Data by Input Name" verifies this
                var blankED = myEDList.First();
                // Reads the cell at row 0, column 1 of the temporal sheet; it throws if Data is
                // not a 2-D object array or that cell is null, even though the value is not used
                // afterwards.
                var rowOneCellOne = blankED.Data[0, 1].ToString();

                //compare the fixed column headers
                var vsHeaderRetMsg = firstBlankED.CompareColumns(blankED, columnsToFind, headerSearchPlacementAll, $"{dataSheet} sheet has mismatched PBS in the following cells: ");
                if (!string.IsNullOrEmpty(vsHeaderRetMsg))
                {
                    retMsgs.Add(vsHeaderRetMsg);
                    return retMsgs;
                }

                //compare the date columns
                if (firstBlankTemporalED == null)
                {
                    firstBlankTemporalED = blankED;
                    firstDateTemporalSheetName = dataSheet;
                }
                else
                {
                    // Only column 4 (start dates) is compared, and against the first sheet seen
                    // rather than the previous one, so three sheets A, B, C are checked as A-B and
                    // A-C.
                    var dateHeaderRetMsg = blankED.CompareColumns(firstBlankTemporalED, new List<int> {4}, new List<string> { },
                        $"{firstDateTemporalSheetName} and {dataSheet} sheets have mismatched start dates in the following cells: ");
                    if (!string.IsNullOrEmpty(dateHeaderRetMsg))
                    {
                        retMsgs.Add(dateHeaderRetMsg);
                        return retMsgs;
                    }
                }
            }

            return retMsgs;
        }
        
        #endregion

        #region Private Methods

        /// <summary>
        /// Methods to get access to the various validation values, used calculator input and unit conversions lists
        /// </summary>
        private void FillCalculatorInputList()
        {
            // Loads once and caches; an empty cached list is treated the same as never loaded, so
            // an empty result is fetched again on each call.
            if (calcInputList == null || calcInputList.Count() == 0)
            { calcInputList = GetCalculatorInputDefinitionData(); }
        }

        private void FillDataUnitConversionList()
        {
            // Same lazy-load rule as the calculator input list: null or empty triggers a fetch.
            if (unitConversions == null || unitConversions.Count() == 0)
            { unitConversions = GetDataUnitConversions(); }
        }

        /// <summary>
        /// This method takes the wizard sheet data from Excel, builds up a new carpet of data that contains all
        /// wizard fields based on the current TruePlanning wizard data and then pushes it to TruePlanning.
        /// </summary>
        private void UpdateWizardData()
        {
            LogMsg("UpdateWizardData- Start");
            // myEDList is cleared so that a non-null value after the command can only come from
            // this check; a missing Wizard sheet leaves it null and the update is skipped quietly.
            myEDList = null;
            esiSet = false;
            var esi = new ExcelSheetInfo(myPrefs)
            {
                Command = "ExcelCmd_CheckForSheetById",
                SheetId = "Wizard"
            };
            eb.myCmd.ExcelCmd(esi);
            if (myEDList == null) 
            {
                return;
            }
            LogMsg("UpdateWizardData- Getting worksheet set data from Excel");
            var shtData = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Wizard");
            if (shtData == null || shtData.Data == null) { throw new Exception("Could not get Worksheet Set data to update"); }
            LogMsg("UpdateWizardData- Got sheet data");
            LogMsg("UpdateWizardData- Get current TP Wizard data to have a template to update");
            // The current wizard data from TruePlanning is the template; BuildUpdateGrid writes
            // the sheet values into it through ref, so fields not on the sheet keep their current
            // values.
            var origED = eb.myTP.GetWizardData(TPFileName).First();

            TPWizard.BuildUpdateGrid(shtData, ref origED);

            LogMsg("UpdateWizardData- Put Excel data into tuples");
            var myTData = origED.GetExcelDataAsTuples();

            // Put together file name
            StringBuilder tpFN = new StringBuilder();
            tpFN.Append(TPFileName);
            // The update call takes the file name followed by four more fields separated by
            // semicolons; only the file name is meaningful here, the four trailing values fill the
            // positions.
            tpFN.Append(";junk;junk;junk;junk");
            //send the message
            LogMsg("UpdateWizardData- Push data to TruePlanning");
            var res = eb.myTP.UpdateWizardData(myTData, tpFN.ToString());
            LogMsg($"UpdateWizardData- Results: {res}");
            // Any result text without "Success" is raised as the exception message so it reaches
            // the user.
            if (!res.Contains("Success")) { throw new Exception(res.ToString()); }
            LogMsg("UpdateWizardData- End");
        }

        /// <summary>
        /// calcId must have at least four dot-separated parts (family, cost object, input,
        /// calculator) or indexing throws; for example "F.C.I.K" gives family F and calculator K.
        /// </summary>
        private List<string> GetUnitsList(string calcId, string calcInputName)
        {
            List<string> retList = new List<string>();
            var calcIDPieces = calcId.Split('.');
            List<TPCalculatorInput> li;

            var famName = calcIDPieces[0];
            var coName = calcIDPieces[1];
            var inputName = calcIDPieces[2];
            var calcName = calcIDPieces[3];
            // Requires calcInputList to be filled already; matching rows with an empty UnitsList
            // are skipped, and each UnitsList is split on ';' so "m;ft" yields two entries.
            li = calcInputList.Where(z => z.FamilyName == famName && z.COName == coName && z.InputName == inputName && z.CalculatorName == calcName && z.UnitsList != string.Empty && z.Name == calcInputName).ToList();
            if (li.Any())
            {
                foreach (TPCalculatorInput tci in li)
                {
                    string[] myListOfInputsAndUnits = tci.UnitsList.Split(';');
                    foreach (string st in myListOfInputsAndUnits) { retList.Add(st); }
                }
            }
            return retList;
        }
        
        /// <summary>
        /// Routine that takes the sheet name and and [1,0] type argument to determine whether or not the
        /// values associated with the cell, if dynamic, requires a list of chosen values to filter the
        /// whole list or whether it is just there to add calculator inputs.
        /// If no calculator input is present in the dropdown no data is returned
        /// </summary>
        private Tuple<string, string, string, string, string, List<string>, List<string>> GetCalculatorInputValuesInternal(string sheetName, int row, int col)
        {
            List<string> retList = new List<string>();
            List<string> alIDs = new List<string>();
            FillSelectionFilterList();
            myEDList = null;
            esiSet = false;
            var esi = new ExcelSheetInfo(myPrefs)
            {
                Command = "ExcelCmd_GetDataFromSheetBySheetName",
                SheetName = sheetName
            };
            eb.myCmd.ExcelCmd(esi);
            if (!esiSet || myEDList == null)
            { throw new Exception("Sheet: " + sheetName + " not found, cannot validate Calculator sheet"); }

            //Get out the sheet data
            var vals = myEDList.First().Data;
            int rowCnt = myEDList.First().RowCnt;
            int colCnt = myEDList.First().ColCnt;

            //locations
            const int Col_CalcId = 0;
            const int Row_ChooseSubDOCs = 1;

            // Row and col arrive one-based from the sheet, and Data is zero-based, so cell (3, 5)
            // reads vals[2, 4].
            var hdrCol = col - 1;
            var hdrRw = row - 1;

            //validate location
            if (vals[Col_CalcId, 1] == null || string.IsNullOrEmpty(vals[Col_CalcId, 1].ToString()))
            {
                return new Tuple<string, string, string, string, string, List<string>, List<string>>(string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, new List<string>(), new List<string>());
            }
            var calcId = vals[Col_CalcId, 1].ToString();
            // The type-two check takes the id with "." replaced by "~!~", for example "A.B.C.D"
            // becomes "A~!~B~!~C~!~D".
            var newCalcId = calcId.Replace(".", "~!~");
            if (hdrRw >= rowCnt || hdrCol >= colCnt)
            {
                return new Tuple<string, string, string, string, string, List<string>, List<string>>(string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, new List<string>(), new List<string>());
            }
            // No dropdown when the row already has a value in column 3 and the calculator is type
            // two, when row 1 has no header for this column, or when row 0 has a value in this
            // column.
            if (vals[hdrRw, 3] != null && CalculatorIsTypeTwo(newCalcId) || (vals[Row_ChooseSubDOCs, hdrCol] == null || string.IsNullOrEmpty(vals[Row_ChooseSubDOCs, hdrCol].ToString()) || vals[Col_CalcId, hdrCol] != null))
            { return new Tuple<string, string, string, string, string, List<string>, List<string>>(string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, new List<string>(), new List<string>()); }

            //All validations passed
            string selHdr = vals[Row_ChooseSubDOCs, hdrCol].ToString();
            string famName = string.Empty;
            string coName = string.Empty;
            string inputName = string.Empty;
            string calcName = string.Empty;
            var idParts = calcId.Split('.');
            if (idParts.Length == 4) { famName = idParts[0]; coName = idParts[1]; inputName = idParts[2]; calcName = idParts[3]; }

            List<ExcelData> singleSheetList = new List<ExcelData> { myEDList.First() };
            // Keeps only the two header rows and the clicked row so the visible calc info reflects
            // just that row's selections; this changes the cached sheet data in place.
            singleSheetList.First().KeepRows(new List<int> { 0, 1, hdrRw });
            var calcInfo = GetVisibleCalcInfo(singleSheetList, calcId);
            List<string> alreadySelected = new List<string>();
            if (calcInfo.visibleCalcInfoList.Count() > 0)
            {
                var curEd = calcInfo.visibleCalcInfoList.First().Item1;
                var idList = curEd.GetColNumForHeaders(1, new List<string> { selHdr });
                if (idList.First() != -1)
                {
                    object[,] sub = curEd.GetSingleColumnArray(idList.First());
                    // Values start at index 2, after the two header rows, and stop at the first
                    // empty cell, so gaps end the list; duplicates are added once.
                    for (int i = 2; i < sub.Length; i++)
                    {
                        if (sub[i, 0] == null) { break; }
                        if (!alreadySelected.Contains(sub[i, 0].ToString()))
                        { alreadySelected.Add(sub[i, 0].ToString()); }
                    }
                }
            }

            // A selection list is used only when one is defined for this calculator and header;
            // otherwise only " Units" headers get a list, from the units definitions.
            var selectionIDs = calcSelections.Where(z => z.Item1 == calcId && z.Item2 == selHdr);
            if (selectionIDs.Any())
            {
                var selId = selectionIDs.First().Item3;
                var mySelections = selectionFilterList.Where(z => z.SelectionListId == selId);
                if (mySelections.Any())
                {
                    //special handling to limit choice to calbrate precision to units choice
                    if (selHdr == LRS("Calc_Detail_Precision"))
                    {
                        //drill down to get whether or not metric or imperial
                        string metOrImp = "";
                        // Walks up from the clicked row to row 2 and takes the nearest "Metric" or
                        // "Imperial" in column 5; if none is found metOrImp stays empty, and
                        // Contains("") then keeps every selection.
                        for (int i = hdrRw; i >= 2; i--)
                        {
                            if (vals[i, 5] != null && vals[i, 5].ToString() == "Metric")
                            { metOrImp = "Metric"; break; }
                            else if (vals[i, 5] != null && vals[i, 5].ToString() == "Imperial")
                            { metOrImp = "Imperial"; break; }
                        }
                        foreach (var sel in mySelections) { if (sel.ShortName.Contains(metOrImp)) { retList.Add(sel.DispName); } }
                    }
                    else
                    {
                        foreach (var sel in mySelections)
                        {
                            // For calculators with dynamic behavior only values already chosen in
                            // the column are offered; others get the full list.
                            if (!(calcsWithDynamicBehavior.Contains(calcName)) || alreadySelected.Contains(sel.DispName))
                            { retList.Add(sel.DispName); }
                        }
                    }
                    //Type 2 calculators have to have a different input/output
                    if (CalculatorIsTypeTwo(newCalcId) && calcInputList.Where(z => z.FamilyName == famName && z.COName == coName && z.InputName == inputName && z.CalculatorName == calcName && z.CalculatorType == "2").Any())
                    {
                        foreach (var sel in mySelections) { alIDs.Add(sel.SelectionValue); }
                    }
                }
            }
            else
            {
                if (selHdr.Contains(" Units")) //special handling for units default unit list
                {
                    // The text before " Units" is the input name, for example "Weight Units" looks
                    // up input "Weight".
                    List<string> utsList = GetUnitsList(calcId, selHdr.Substring(0, selHdr.IndexOf(" Units")));
                    foreach (string s in utsList) { retList.Add(s); }
                }
            }

            return new Tuple<string, string, string, string, string, List<string>, List<string>>(famName, coName, inputName, calcName, selHdr, retList, alIDs);
        }

        /// <summary>
        /// Routine that takes the sheet name and and [1, 0] type argument to determine whether or not the
        /// values associated with the cell require a wizard fill in value.  
        /// </summary>
        private Tuple<string, string, string, string, string, List<string>> GetWizardInputValuesInternal(string sheetName, int row, int col)
        {
            // Without loaded wizards there is nothing to offer, so an empty tuple is returned
            // before any sheet is read.
            if (myWizList == null || myWizList.Count() == 0) { return new Tuple<string, string, string, string, string, List<string>>(string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, new List<string>()); }
            myEDList = null;
            esiSet = false;
            var esi = new ExcelSheetInfo(myPrefs)
            {
                Command = "ExcelCmd_GetDataFromSheetBySheetName",
                SheetName = sheetName
            };
            eb.myCmd.ExcelCmd(esi);
            if (!esiSet || myEDList == null)
            { throw new Exception("Sheet: " + sheetName + " not found, cannot validate Calculator sheet"); }

            //Get out the sheet data
            var vals = myEDList.First().Data;
            int rowCnt = myEDList.First().RowCnt;
            int colCnt = myEDList.First().ColCnt;

            //Validate indexes
            int Col_A = 0;
            int Row_ChooseSubDOCs = 1;

            var hdrCol = col - 1;
            var hdrRw = row - 1;

            if (hdrRw >= rowCnt || hdrCol >= colCnt)
            {
                return new Tuple<string, string, string, string, string, List<string>>(string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, new List<string>());
            }

            //validate that this is a valid wizard location
            if (vals[hdrRw, hdrCol] == null || string.IsNullOrEmpty(vals[hdrRw, hdrCol].ToString()) ||
                vals[Row_ChooseSubDOCs, hdrCol] == null || string.IsNullOrEmpty(vals[Row_ChooseSubDOCs, hdrCol].ToString()) ||
                vals[Col_A, hdrCol] != null)
            { return new Tuple<string, string, string, string, string, List<string>>(string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, new List<string>()); }


            //All validations passed
            var headerRw = 0;
            var inputRw = 1;
            var firstUnitCol = 2;
            string wizName = string.Empty;
            // Scans column 0 from the clicked row down to row 2 and stops at the first non-empty
            // row, so the name comes from the nearest wizard at or above the row.
            for (int i = hdrRw; i >= firstUnitCol; i--)
            {
                if (vals[i, headerRw] != null && !string.IsNullOrEmpty(vals[i, headerRw].ToString()))
                { wizName = vals[i, headerRw].ToString(); break; }
            }
            if (string.IsNullOrEmpty(wizName))
            { return new Tuple<string, string, string, string, string, List<string>>(string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, new List<string>()); }

            //validate that we are getting values for the units column only when a value is present behind the units column
            if (vals[hdrRw, firstUnitCol] == null || string.IsNullOrEmpty(vals[hdrRw, firstUnitCol].ToString()))
            { return new Tuple<string, string, string, string, string, List<string>>(string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, new List<string>()); }

            if (vals[hdrRw, inputRw] == null || string.IsNullOrEmpty(vals[hdrRw, inputRw].ToString()))
            { return new Tuple<string, string, string, string, string, List<string>>(string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, new List<string>()); }

            string inputName = vals[hdrRw, inputRw].ToString();
            var selHdr = "Value";
            List<string> vis = null;
            foreach (var tw in myWizList)
            {
                if (tw.Value.Name == wizName)
                {
                    foreach (TPWizardInputs twi in tw.Value.myInputs)
                    {
                        if (twi.Name == inputName)
                        {
                            // Column 2 offers the input's selections; any other column offers its
                            // units and reports the header as "Units".
                            if (hdrCol == firstUnitCol) { vis = twi.Selections; }
                            else { vis = twi.Units; selHdr = "Units"; }
                        }
                    }
                }
            }
            Tuple<string, string, string, string, string, List<string>> ret = null;
            if (vis == null || vis.Count() == 0) { ret = new Tuple<string, string, string, string, string, List<string>>(string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, new List<string>()); }
            else { ret = new Tuple<string, string, string, string, string, List<string>>("Wizard", wizName, inputName, selHdr, string.Empty, vis); }

            return ret;
        }

        #endregion

        #region Interface Methods

        /// <summary>
        /// Routine to determine if a sheet is present in the active workbook
        /// </summary>
        public bool CheckForSheetById(string SheetId)
        {
            myEDList = null;
            var esi = new ExcelSheetInfo(myPrefs)
            {
                Command = "ExcelCmd_CheckForSheetById",
                SheetId = SheetId
            };
            eb.myCmd.ExcelCmd(esi);
            // The command sets myEDList only when the sheet is found, and myEDList is cleared
            // first here, so an earlier value cannot carry over.
            return (myEDList != null);
        }

        /// <summary>
        /// Routine to see if a sheet has already been created already This method manages the ExcelData manipulations
        /// </summary>
        /// <param name="sheetId"></param>
        /// <returns></returns>
        private bool CheckForSheetId(string sheetId)
        {
            myEDList = null;
            esiSet = false;
            var esi = new ExcelSheetInfo(myPrefs)
            {
                Command = "ExcelCmd_CheckForSheetById",
                SheetId = sheetId
            };
            eb.myCmd.ExcelCmd(esi);
            var ret = true;
            //A minimum of info will be set if the sheet is not found.  Do not check esi object but check if ExcelDataList is null
            if (!esiSet || myEDList == null)
            { ret = false; }
            return ret;
        }

        /// <summary>
        /// Routine to determine if a sheet is present given the input values of the left side cell and the excel sheet
        /// </summary>
        public bool CheckForSheetByTwoPartId(string a1SheetId, string b1SheetId)
        {
            myEDList = null;
            var esi = new ExcelSheetInfo(myPrefs)
            {
                SheetId = a1SheetId,
                CmdData = b1SheetId,
                Command = "ExcelCmd_CheckForSheetByTwoPartId"
            };
            eb.myCmd.ExcelCmd(esi);
            // Like CheckForSheetById, relies on myEDList left by the command after clearing it
            // beforehand.
            return (myEDList != null);
        }

        /// <summary>
        /// Routine to call the EngineBucket ExcelCmd to clear a sheet based on the sheet id
        /// </summary>
        private void ClearSheetBySheetId(string sheetId)
        {
            var esi = new ExcelSheetInfo(myPrefs)
            {
                SheetId = sheetId,
                Command = "ExcelCmd_ClearSheetBySheetId"
            };
            eb.myCmd.ExcelCmd(esi);
        }

        /// <summary>
        /// Routine to call the EngineBucket ExcelCmd to clear a sheet based on the sheet name
        /// </summary>
        private void ClearSheetBySheetName(string sheetName)
        {
            var esi = new ExcelSheetInfo(myPrefs)
            {
                SheetName = sheetName,
                Command = "ExcelCmd_ClearSheetBySheetName"
            };
            eb.myCmd.ExcelCmd(esi);
        }

        /// <summary>
        /// Takes a Sheet Id and a data set and populates the data in the sheet
        /// </summary>
        private void FillSheetWithDataNoFormattingClear(string SheetId, string SheetName, ExcelData data)
        {
            myEDList = null;
            var esi = new ExcelSheetInfo(myPrefs)
            {
                SheetId = SheetId,
                SheetName = SheetName,
                EData = data,
                Command = "ExcelCmd_FillSheetWithDataNoFormattingClear",
            };
            eb.myCmd.ExcelCmd(esi);
        }

        /// <summary>
        /// Validation that the Worksheet Sets have valid sheet IDs to prevent wrong data from being passed and
        /// potentially overwriting a user's values
        /// </summary>
        public bool ValidateSheetIDs()
        {
            var esi = new ExcelSheetInfo(myPrefs)
            {
                Command = "ExcelCmd_ValidateSheetIDs",          //EngineBucket command
                SheetId = "Worksheet Sets"                         //TP Sheet ID
            };
            eb.myCmd.ExcelCmd(esi);
            // The command reports through areSheetIDsValid, which the callback sets; the return
            // value is that field after the call.
            return areSheetIDsValid;
        }

        /// <summary>
        /// Validation that the Worksheet Sets have valid sheet IDs to prevent wrong data from being passed and
        /// potentially overwriting a user's values
        /// </summary>
        public bool ValidatePbsID()
        {
            var esi = new ExcelSheetInfo(myPrefs)
            {
                Command = "ExcelCmd_ValidatePbsID",             //EngineBucket command
                SheetId = "Worksheet Sets"                         //TP Sheet ID
            };
            eb.myCmd.ExcelCmd(esi);
            // Shares the areSheetIDsValid field with ValidateSheetIDs, so the result is whatever
            // the PBS command set.
            return areSheetIDsValid;
        }

        /// <summary>
        /// This method determines if a sheet exists based on the first location and the sheet name.
        /// </summary>
        public bool SheetExistsByTwoPartId(string a1SheetId, string b1SheetId)
        {
            myEDList = null;
            var esi = new ExcelSheetInfo(myPrefs)
            {
                SheetId = a1SheetId,
                CmdData = b1SheetId,
                Command = "ExcelCmd_CheckForSheetByTwoPartId"
            };
            eb.myCmd.ExcelCmd(esi);
            return (myEDList != null);
        }

        /// <summary>
        /// Method to add the selected Input View to the available views.  This will explode the selected Input View
        /// specified and create a new input view that is filtered by the filter
        /// </summary>
        /// <param name="filterName">the name of the filter that will be linked to an input view</param>
        /// <param name="inputViewName">the display name of the input view</param>
        /// <returns>the sheet information used for the command</returns>
        public ExcelSheetInfo CreateInputViewPbs(string filterName, string inputViewName)
        {
            var esi = new ExcelSheetInfo(myPrefs)
            {
                EData = null,
                SheetId = "Input View",
                FullSheetNameInfo = filterName + "." + inputViewName,
                SheetName = filterName + " " + inputViewName,
                Command = "ExcelCmd_CreateInputViewPbs"
            };
            eb.myCmd.ExcelCmd(esi);
            // The same info object is returned so the caller can read what the command wrote into
            // it.
            return esi;
        }

        /// <summary>
        /// Routine that wraps the engine bucket calls to get the headers for each sheet with the specified sheetId and return it in myEDList
        /// </summary>
        /// <param name="sheetId">Value of CmdParamters that identifies a group of Equiv Temp Input sheets</param>
        public void GetHeadersFromSheetsWithId(string sheetId)
        {
            myEDList = null;
            esiSet = false;
            var esi = new ExcelSheetInfo(myPrefs)
            {
                Command = "ExcelCmd_GetHeadersFromSheetsWithId",
                SheetId = sheetId
            };
            eb.myCmd.ExcelCmd(esi);
        }

        /// <summary>
        /// Gets and returns all the data  from the named sheet.  
        /// </summary>
        public ExcelData GetSheetDataByName(string sheetName, bool textOnly = false)
        {
            myEDList = null;
            var esiCD = new ExcelSheetInfo(myPrefs)
            {
                Command = "ExcelCmd_GetDataFromSheetBySheetName",
                SheetName = sheetName
            };
            esiCD.CmdParameters.TextOnly = textOnly;
            eb.myCmd.ExcelCmd(esiCD);

            // Throws if the command leaves myEDList null or empty, as for a missing sheet.
            return myEDList.First();
        }

        /// <summary>
        /// This method lets you pass in a command and a sheetId so that you can get any information on a sheet
        /// via the EngineBucket and expects only one sheet to return data
        /// </summary>
        public ExcelData GetSingleSheetData(string cmd, string sheetId)
        {
            ExcelData ret = null;
            myEDList = null;
            esiSet = false;
            var esi = new ExcelSheetInfo(myPrefs)
            {
                Command = cmd,
                SheetId = sheetId
            };
            eb.myCmd.ExcelCmd(esi);

            //Determine if sheet was found
            //A minimum of info will be set if the sheet is not found.  Do not check esi object
            //but check if ExcelDataList is null
            if (!esiSet || myEDList == null) { return ret; }

            // Only reached when the command reported data; EDID picks the entry for this sheet id.
            ret = EDID(sheetId);
            return ret;
        }

        private void GetMultipleSheetsData(string cmd, string sheetId)
        {
            myEDList = null;
            esiSet = false;
            var esi = new ExcelSheetInfo(myPrefs)
            {
                Command = cmd,
                SheetId = sheetId
            };
            eb.myCmd.ExcelCmd(esi);

            //Determine if sheet was found
            //A minimum of info will be set if the sheet is not found.  Do not check esi object
            //but check if ExcelDataList is null
            if (!esiSet) { myEDList = null; }
        }

        private void GetMultipleSheetsDataByID(string sheetId)
        {
            GetHeadersFromSheetsWithId(sheetId);
            //Determine if sheet was found
            //A minimum of info will be set if the sheet is not found.  Do not check esi object
            //but check if ExcelDataList is null
            if (!esiSet) { myEDList = null; return; }
            List<ExcelData> retList = new List<ExcelData>();
            foreach (ExcelData eData in myEDList)
            {
                // Each call replaces myEDList, so results are gathered in retList and assigned at
                // the end.
                retList.Add(GetSheetDataByName(eData.SheetName));
            }
            myEDList = retList;
        }

        private List<string> GetSheetNamesById(string sheetId)
        {
            List<string> retList = new List<string>();
            GetHeadersFromSheetsWithId(sheetId);
            // With the flag clear the result is an empty list, not an exception.
            if (esiSet)
            {
                foreach (ExcelData eData in myEDList) { retList.Add(eData.SheetName); }
            }
            return retList;
        }

        /// <summary>
        /// Method to populate a sheet with data.  allows you to specify sheetId but gets body from provided ExcelDataModel
        /// </summary>
        public void FillSheetFromTPData(string sheetId, string sheetName, ExcelData data)
        {
            var esi = new ExcelSheetInfo(myPrefs)
            {
                SheetId = sheetId,
                SheetName = sheetName,
                Command = "ExcelCmd_FillSheetFromTPData",
                EData = data
            };
            eb.myCmd.ExcelCmd(esi);
        }

        /// <summary>
        /// Populate the sheet with the correct header and LH/TL cell value
        /// </summary>
        public void FillSheetByTwoPartSheetId(string a1SheetId, string b1SheetId, ExcelData data)
        {
            var esi = new ExcelSheetInfo(myPrefs)
            {
                SheetId = a1SheetId,
                CmdData = b1SheetId,
                EData = data,
                Command = "ExcelCmd_FillSheetByTwoPartSheetId"
            };
            eb.myCmd.ExcelCmd(esi);
        }

        public void GetSheetDataByTwoPartSheetId(string a1SheetId, string b1SheetId)
        {
            var esi = new ExcelSheetInfo(myPrefs)
            {
                SheetId = a1SheetId,
                CmdData = b1SheetId,
                Command = "ExcelCmd_GetSheetDataByTwoPartSheetId"
            };
            eb.myCmd.ExcelCmd(esi);
        }

        public void ActivateSheetBySheetId(string a1SheetId, string b1SheetId = null)
        {
            var esi = new ExcelSheetInfo(myPrefs)
            {
                SheetId = a1SheetId,
                CmdData = b1SheetId,
                Command = "ExcelCmd_ActivateSheetBySheetId"
            };
            eb.myCmd.ExcelCmd(esi);
        }

        /// <summary>  
        /// Locates all columns in a COT sheet with the header "Best Est. : Underlying HR (Alt Source #1)" and clears out the contents of those columns
        /// </summary>
        public void ClearCalibrationColumns()
        {
            var esi = new ExcelSheetInfo(myPrefs)
            {
                Command = "ExcelCmd_ClearCalibrationColumns"
            };
            eb.myCmd.ExcelCmd(esi);
        }

        public void DeletePbsCellsLeaveHeaders()
        {
            var esi = new ExcelSheetInfo(myPrefs)
            {
                Command = "ExcelCmd_DeletePbsCellsLeaveHeaders"
            };
            eb.myCmd.ExcelCmd(esi);
        }

        /// <summary>
        /// Private method to get a string from the resource file.  Different from the interface method because we only
        /// use one version of it throughout Brain implementation, and don't need a flag to trigger exception handling
        /// variant.
        /// </summary>
        private string LRSOrig(string resId)
        {
            string ret = string.Empty;
            // Get resource not found message
            eb.myCmd.GetResource(resId);
            ret = ResourceValue;
            //If Error message is not found then throw exception to show improper resource usage
            if (string.IsNullOrEmpty(ret))
            {
                eb.myCmd.GetResource("Err_ResourceValueNotFound");
                ret = ResourceValue;
                throw new Exception(ret);
            }
            return ret;
        }

        #endregion

        #region Conversion Utilities

        private double CO2D(object obj)
        {
            if (obj == null) { return 0.0D; }
            double retD = 0.0D;
            // Null or unparsable values become 0, so a blank cell and a literal zero look the same
            // to callers.
            if (double.TryParse(obj.ToString(), out retD) == false) { retD = 0.0D; }
            return retD;
        }

        private int CO2I(object obj)
        {
            if (obj == null) { return 0; }
            int retI = 0;
            // Parsing is integer only; a value like "2.5" fails and becomes 0.
            if (int.TryParse(obj.ToString(), out retI) == false) { retI = 0; }
            return retI;
        }

        private bool IOaD(object obj)
        {
            if (obj == null) { return false; }
            var ret = false;
            double retD = 0.0D;
            // Reports only whether the text parses as a double; the parsed value is discarded.
            if (double.TryParse(obj.ToString(), out retD)) { ret = true; }
            return ret;
        }

        private bool IOaI(object obj)
        {
            if (obj == null) { return false; }
            bool ret = false;
            int retI = 0;
            // Reports only whether the text parses as an integer, so "2.0" is false.
            if (int.TryParse(obj.ToString(), out retI)) { ret = true; }
            return ret;
        }

        private string CO2S(object obj)
        {
            // Null becomes an empty string instead of throwing.
            if (obj == null) { return string.Empty; }
            return obj.ToString();
        }

        #endregion
    }
}

/*
 * Copies TruePlanning project data into Excel sheets and sends Cost Objects sheet edits back to
 * the project. Most Fill methods follow one pattern. They reset the shared myEDList field and the
 * esiSet flag, ask Excel through eb.myCmd.ExcelCmd whether the sheet exists, and return early when
 * the field is still null and the matching preference is off. Otherwise they read data from
 * eb.myTP for TPFileName, reshape it and send a fill command in an ExcelSheetInfo. UpdatePBSData
 * runs the other way: it validates the sheet, reads its headers and then its data, and makes three
 * update passes: values, activity dates and units.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Text;
using TruePlanningXLDAL;
using TruePlanningXLDomain;
using Microsoft.Win32;
using System.Collections;

namespace TruePlanningXLBrain
{
    public partial class Brain : IBrain
    {
        /// <summary>
        /// Reads note data, rewrites the first block's title and header rows, and writes it to the
        /// Notes sheet, clearing the sheet first when a file is being opened.
        /// </summary>
        private void FillNotes()
        {
            // The field is nulled before the existence check so that afterwards a still-null field
            // means the check returned nothing for this sheet.
            this.myEDList = null;
            esiSet = false;
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_CheckForSheetById";
            esi.SheetId = "TPXL - Notes";
            eb.myCmd.ExcelCmd(esi); //Don't want to clear this
            // The sheet is filled when it already exists or when the Notes preference is on.
            if ((this.myEDList == null) && (myPrefs.Notes == false))
                return;

            SendStatus("Filling Notes");
            string SheetName = GetWorksheetName("TPXL - Notes", "TPXL - Notes");

            // This local shadows the field of the same name, so from here on this.myEDList means
            // the field and myEDList means the freshly read list.
            List<ExcelData> myEDList = eb.myTP.GetNoteData(TPFileName);

            
            // Fix the = in line A that is formated as =TPXL - Notes
            if (myEDList.Count() > 0)
                myEDList.First().FixEqualsSymbolStartingCell();

            // Fix the headers.  TP isn't storing the headers correctedly
            string tempOrderHeader = LRS("XLHeader_Order");
            string tempLevelHeader = LRS("XLHeader_Level");
            string tempCOTypeHeader = LRS("XLHeader_CostObjectType");
            string tempCONameHeader = LRS("XLHeader_COName");

            // First Flip 2 columns
            myEDList.First().FlipTwoColumns(0,1);

            // Next set the header names
            myEDList.First().SetCell(1, 0, tempOrderHeader);
            myEDList.First().SetCell(1, 1, tempLevelHeader);
            myEDList.First().SetCell(1, 2, tempCONameHeader);
            myEDList.First().SetCell(1, 3, tempCOTypeHeader);

            // fix the name
            myEDList.First().SetCell(0, 0, "TPXL - Notes");
            // Row 0 is the title row: column 0 gets the sheet id and column 1 is blanked.
            myEDList.First().SetCell(0, 1, "");

            // The field is reset again before the fill command, the same as before the existence
            // check.
            this.myEDList = null;
            esi = new ExcelSheetInfo(myPrefs);
            esi.EData = myEDList.First();
            esi.SheetId = "TPXL - Notes";
            esi.SheetName = SheetName;
            
            // Clear sheet data is user opens a new file, else you want to clear on a send
            if (curOp == CurrentOperation.OPEN)
            {
                // This clear runs only on OPEN; other operations go straight to the fill command.
                esi.Command = "ExcelCmd_ClearSheetBySheetName";
                eb.myCmd.ExcelCmd(esi);
            }
            esi.Command = "ExcelCmd_FillSheetWithDataNoFormattingClear";
            eb.myCmd.ExcelCmd(esi);

            // The notes dirty state is reset only after the fill command has run.
            excelDirtyManager.CleanNotes();
            SendStatus("Filling Notes: Complete");
        }

        /// <summary>
        /// For each calculator sheet, takes a snapshot of the sheet, refills it and takes a second
        /// snapshot. When canSetRunToYes is set and the sheet's size has not changed, every cell
        /// that differs between the snapshots is reported through ExcelSheetChanged as a calculator
        /// change.
        /// </summary>
        private void FillCalculators(bool fillOnlyYesRows, bool canSetRunToYes)
        {
            LogMsg("FillCalculators - start");
            //Get calculator sheets and caclulator names on the sheets
            var calcnames = GetCalculatorExcelSheets();
            // Item1 holds sheet ids and Item2 holds sheet names, paired by index; the loop runs
            // over the names and reads ids at the same index.
            var calcidlist = calcnames.Item1;
            var calcsnameslist = calcnames.Item2;

            if (!calcidlist.Any())
            {
                LogMsg("FillCalculators - No Calculator sheets found, stop processing");
                LogMsg("FillCalculators - Complete");
                return;
            }

            SendStatus("Filling Calculator Sheets");
            // The calculator input list is loaded once for all sheets, before any sheet is filled.
            FillCalculatorInputList();
            int totalCalculators = calcidlist.Count();
            // Dirty state is reset once before the loop, not per sheet.
            excelDirtyManager.CleanCalculators();
            for (int i = 0; i < calcsnameslist.Count(); i++)
            {
                var origData = GetSheetDataByName(calcsnameslist[i], false);
                LogMsg($"FillCalculators - processing calculator sheet: {calcsnameslist[i]} number:{i}/{totalCalculators}");
                // Row-change tracking is ignored while FillIndividualCalculatorSheet writes, so
                // its own writes are not recorded as row changes.
                excelDirtyManager.SetIgnoreCalcRowChanges(true);
                FillIndividualCalculatorSheet(calcidlist[i], calcsnameslist[i], fillOnlyYesRows);
                excelDirtyManager.SetIgnoreCalcRowChanges(false);

                var newData = GetSheetDataByName(calcsnameslist[i], false);

                //if we are running all and nothing has been added/removed from the sheet, run to yes check
                if (canSetRunToYes && (origData.RowCnt == newData.RowCnt) && (origData.ColCnt == newData.ColCnt))
                {
                    // Rows 0 and 1 hold the title and headers, and columns 0 to 4 are skipped.
                    // Example: a change at data index [3,6] is reported as row 4, column 7 because
                    // the report uses 1-based positions.
                    for (int rowCntr = 2; rowCntr < newData.RowCnt; rowCntr++)
                    {
                        for (int colCntr = 5; colCntr < newData.ColCnt; colCntr++)
                        {
                            // A cell is skipped if either snapshot is null there. Values are
                            // compared as strings, and columns whose row-1 header is "Metric" are
                            // never reported.
                            if ((origData.Data[rowCntr, colCntr] != null) 
                                && (newData.Data[rowCntr, colCntr] != null)
                                && (origData.Data[rowCntr, colCntr].ToString() !=
                                newData.Data[rowCntr, colCntr].ToString())
                                && ((newData.Data[1, colCntr]).ToString() != "Metric"))
                            {
                                // Tracking is turned on only for the report, so ExcelSheetChanged
                                // gets a 1-based position and an empty 1x1 value array, and is
                                // then ignored again.
                                excelDirtyManager.SetIgnoreCalcRowChanges(false);
                                ExcelSheetChanged(calcsnameslist[i], rowCntr + 1, colCntr + 1, new object[1,1], "Calculator");
                                excelDirtyManager.SetIgnoreCalcRowChanges(true);
                            }
                        }
                    }
                }
            }
            SendStatus("Filling Calculator Sheets: Complete");
        }

        /// <summary>
        /// Writes the first ExcelData of the escalation data unchanged to the Escalations sheet,
        /// using the same existence-or-preference check as the notes.
        /// </summary>
        private void FillEscalations()
        {
            this.myEDList = null;
            esiSet = false;
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_CheckForSheetById";
            esi.SheetId = "Escalations";
            eb.myCmd.ExcelCmd(esi); //Don't want to clear this
            // The sheet is filled when it exists or when the Escalations preference is on.
            if ((this.myEDList == null) && (myPrefs.Escalations == false))
                return;
            
            SendStatus("Filling Escalation Sheet");
            string SheetName = GetWorksheetName("Escalations", "Escalations");

            List<ExcelData> myEDList = eb.myTP.GetEscData(TPFileName);


            this.myEDList = null;
            esi = new ExcelSheetInfo(myPrefs);
            // Only the first block of the returned list is written.
            esi.EData = myEDList.First();
            esi.Command = "ExcelCmd_FillSheetWithDataNoFormattingClear";
            esi.SheetId = "Escalations";
            esi.SheetName = SheetName;
            eb.myCmd.ExcelCmd(esi);
            SendStatus("Filling Escalation Sheet: Complete");
        }

        /// <summary>
        /// Writes the first block of the project property data with the FillSheetFromTPData
        /// command, gated by the sheet's existence or the ProjectProperties preference.
        /// </summary>
        private void FillProjectPropertyData()
        {
            this.myEDList = null;
            esiSet = false;
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_CheckForSheetById";
            esi.SheetId = "Project Properties";
            eb.myCmd.ExcelCmd(esi); //Don't want to clear this
            if ((this.myEDList == null) && (myPrefs.ProjectProperties == false))
                return;

            
            SendStatus("Filling Project Property Sheet");
            string SheetName = GetWorksheetName("Project Properties", "Project Properties");

            List<ExcelData> myEDList = eb.myTP.GetProjectPropertyData(TPFileName);


            this.myEDList = null;
            esi = new ExcelSheetInfo(myPrefs);
            esi.EData = myEDList.First();
            esi.Command = "ExcelCmd_FillSheetFromTPData";
            esi.SheetId = "Project Properties";
            esi.SheetName = SheetName;
            eb.myCmd.ExcelCmd(esi);
            SendStatus("Filling Project Property Sheet: Complete");
        }

        /// <summary>
        /// Writes activity data with the same existence-or-preference gate and sends no status
        /// messages. With no local of that name declared, myEDList here is the field.
        /// </summary>
        private void FillActivityData()
        {
            myEDList = null;
            esiSet = false;
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_CheckForSheetById";
            esi.SheetId = "Activities";
            eb.myCmd.ExcelCmd(esi); //Don't want to clear this
            // The sheet is filled when it exists or when the Activities preference is on.
            if ((myEDList == null) && (myPrefs.Activities == false))
                return;

            string SheetName = GetWorksheetName("Activities", "Activities");
            ExcelData myEData = eb.myTP.GetActivityData(TPFileName).First();

            esi = new ExcelSheetInfo(myPrefs);
            esi.EData = myEData;
            esi.Command = "ExcelCmd_FillSheetFromTPData";
            esi.SheetId = "Activities";
            esi.SheetName = SheetName;
            eb.myCmd.ExcelCmd(esi);
        }

        /// <summary>
        /// Writes resource data in the same way as activities, gated by the Resources preference.
        /// </summary>
        private void FillResourceData()
        {
            myEDList = null;
            esiSet = false;
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_CheckForSheetById";
            esi.SheetId = "Resources";
            eb.myCmd.ExcelCmd(esi); //Don't want to clear this
            if ((myEDList == null) && (myPrefs.Resources == false))
                return;
            
            string SheetName = GetWorksheetName("Resources", "Resources");
            ExcelData myEData = eb.myTP.GetResourceData(TPFileName).First();

            esi = new ExcelSheetInfo(myPrefs);
            esi.EData = myEData;
            esi.Command = "ExcelCmd_FillSheetFromTPData";
            esi.SheetId = "Resources";
            esi.SheetName = SheetName;
            eb.myCmd.ExcelCmd(esi);
        }

        /// <summary>
        /// Builds a new 8-column sheet. Each cost object row is followed by one row per qualifying
        /// input, holding the input name, an optimistic value from block 0, a current value from an
        /// input subset read and a pessimistic value from block 1.
        /// </summary>
        private void FillUncertaintyData()
        {
            this.myEDList = null;
            esiSet = false;
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_CheckForSheetById";
            esi.SheetId = "Uncertainty Data";
            eb.myCmd.ExcelCmd(esi); 
            // The gate uses the RiskResults preference.
            if ((this.myEDList == null) && (myPrefs.RiskResults == false))
                return;

            SendStatus("Filling Uncertainty Data Sheet");
            string SheetName = GetWorksheetName("Uncertainty Data", "Uncertainty Data");

            List<ExcelData> myEDList = eb.myTP.GetUncertaintyData(TPFileName);

            //Fix header text (there is a bug with how headers are saved in TP)
            myEDList[0].FlipTwoColumns(0, 1);
            myEDList[1].FlipTwoColumns(0, 1);


            //Add extra rows for other risk inputs
            List<InputDef> myInp = this.GetInputData();
            // Maps each cost object name to its ordered risk input names; inputIndex maps an input
            // name to its column in block 0; inputs holds the distinct names for the subset read.
            SortedList<string, List<string>> costObjectToAddlRiskInputDB = new SortedList<string, List<string>>();
            SortedList<string, int> inputIndex = new SortedList<string, int>();
            List<string> inputs = new List<string>();
            // The cost object column is found by its header in row 1.
            int covCol = myEDList[0].GetColumnNumberForHeader(1, "Cost Object Name");
            object[,] ueData = myEDList[0].Data;
            object[,] ctData = myEDList[1].Data;

            // Starts at 2 for the title and header rows. Each source row from index 2 adds 1, and
            // rows with a cost object also add that object's input count. Example: one row for
            // object A with 3 inputs plus one blank row gives 2+4+1 = 7 rows, while only 6 are
            // written.
            int addedRows = 2;
            for (int rowCntr = 2; rowCntr < myEDList[0].RowCnt; rowCntr++)
            {
                string CO = "";
                addedRows = addedRows + 1;
                if ((ueData[rowCntr, covCol] != null) && (!string.IsNullOrEmpty(ueData[rowCntr, covCol].ToString())))
                {
                    CO = ueData[rowCntr, covCol].ToString();
                    // An input list is built only the first time a cost object appears; later rows
                    // for the same object reuse it.
                    if (!costObjectToAddlRiskInputDB.ContainsKey(CO))
                    {
                        // Keeps this object's inputs that are risk inputs, or that support a range
                        // and are visible, drops separators, and orders them by DisplayOrder.
                        List<string> lstInputs = myInp.Where(
                                    z =>
                                    {
                                        if (z.COName == CO)
                                        {
                                            if (z.IsRiskInput == 1 || (z.SupportRange == 1 && z.IsVisible == 1))
                                            {
                                                if (z.IsSeperator != 1)
                                                    return true;
                                            }
                                        }
                                        return false;
                                    })
                                .OrderBy(z => z.DisplayOrder)
                                .Select(q => q.Name).ToList();

                        costObjectToAddlRiskInputDB.Add(CO, lstInputs);
                        foreach (string newInput in lstInputs)
                        {
                            if (!inputs.Contains(newInput))
                                inputs.Add(newInput);
                            if (!inputIndex.ContainsKey(newInput))
                            {
                                // A negative column means block 0 has no header for the input;
                                // that input then gets only its name row and no optimistic or
                                // pessimistic value.
                                int colin = myEDList[0].GetColumnNumberForHeader(1, newInput);
                                if (colin >= 0)
                                    inputIndex.Add(newInput, colin);
                            }

                        }

                    }
                    // This is added for every row with a cost object, repeated objects included,
                    // matching the rows the second pass writes for them.
                    addedRows += costObjectToAddlRiskInputDB[CO].Count();
                }
            }

            object[,] checkingData = null;
            SortedList<string, int> checkingIndex = new SortedList<string, int>();
            // The subset is read only if some input qualified; otherwise checkingData stays null
            // and checkingIndex stays empty, so checkingData is never read.
            if (inputs.Count() > 0)
            {
                ExcelData myTestData = eb.myTP.GetInputSubsetData(TPFileName, inputs).First();

                foreach (KeyValuePair<string, int> pair in inputIndex)
                {
                    // Column positions in the subset are looked up by header separately, but rows
                    // are read at the same rowCntr as block 0.
                    int colin = myTestData.GetColumnNumberForHeader(1, pair.Key);
                    if (colin >= 0)
                        checkingIndex.Add(pair.Key, colin);
                }
                checkingData = myTestData.Data;
            }
            ExcelData finalEData = new ExcelData();
            // Eight columns: four copied identity columns, then Input, Optimistic, Value and
            // Pessimistic.
            finalEData.SetDataSize(addedRows, 8);
            object[,] finalData = finalEData.Data;
            finalData[0, 0] = "Uncertainty Data";

            finalData[1, 0] = LRS("XLHeader_Order");
            finalData[1, 1] = LRS("XLHeader_Level");
            finalData[1, 2] = LRS("XLHeader_COName");
            finalData[1, 3] = LRS("XLHeader_CostObjectType");

            finalData[1, 4] = "Input";
            finalData[1, 5] = "Optimistic";
            finalData[1, 6] = "Value";
            finalData[1, 7] = "Pessimistic";
            int finalRowCntr = 2;
            int inputColCtr = 4;
            int optimisticColCtr = 5;
            int valueColCtr = 6;
            int pessimisticColCtr = 7;
            // Source columns 0, 1, 2 and 4 go to destination columns 0 to 3; source column 3 is
            // not copied.
            var colsToMap = new List<int>() { 0, 1, 2, 4 };
            var colsDest = new List<int>() { 0, 1, 2, 3 };
            for (int rowCntr = 2; rowCntr < myEDList[0].RowCnt; rowCntr++)
            {
                if ((ueData[rowCntr, covCol] != null) && (!string.IsNullOrEmpty(ueData[rowCntr, covCol].ToString())))
                {
                    string costObject = ueData[rowCntr, covCol].ToString();
                    for (int colCntr = 0; colCntr < colsToMap.Count(); colCntr++)
                    {
                        finalData[finalRowCntr, colsDest[colCntr]] =
                            ueData[rowCntr, colsToMap[colCntr]];
                    }

                    // The cost object row takes one row, and each of its inputs then takes the
                    // next row, with the input name in column 4.
                    finalRowCntr = finalRowCntr + 1;
                    foreach (var addlRisk in costObjectToAddlRiskInputDB[costObject])
                    {
                        finalData[finalRowCntr, inputColCtr] = addlRisk;
                        // Optimistic and pessimistic come from the same row and column of blocks 0
                        // and 1; null or empty source cells leave the destination null.
                        if (inputIndex.ContainsKey(addlRisk))
                        {
                            int inColCntr = inputIndex[addlRisk];
                            if ((ueData[rowCntr, inColCntr] != null) &&
                                (!string.IsNullOrEmpty(ueData[rowCntr, inColCntr].ToString())))
                                finalData[finalRowCntr, optimisticColCtr] = ueData[rowCntr, inColCntr];
                            if ((ctData[rowCntr, inColCntr] != null) &&
                                (!string.IsNullOrEmpty(ctData[rowCntr, inColCntr].ToString())))
                                finalData[finalRowCntr, pessimisticColCtr] = ctData[rowCntr, inColCntr];
                        }
                        if (checkingIndex.ContainsKey(addlRisk))
                        {
                            int checkingCol = checkingIndex[addlRisk];
                            // Current values use IsNullOrWhiteSpace, so whitespace-only values are
                            // also left out here, unlike the other two columns.
                            if ((checkingData[rowCntr, checkingCol] != null) &&
                                (!string.IsNullOrWhiteSpace(checkingData[rowCntr, checkingCol].ToString())))
                                finalData[finalRowCntr, valueColCtr] = checkingData[rowCntr, checkingCol];
                        }
                        finalRowCntr = finalRowCntr + 1;
                    }
                }
            }

            esi = new ExcelSheetInfo(myPrefs);
            esi.EData = finalEData;
            esi.Command = "ExcelCmd_FillSheetFromTPData";
            esi.SheetId = "Uncertainty Data";
            esi.SheetName = SheetName;
            eb.myCmd.ExcelCmd(esi);
            SendStatus("Filling Uncertainty Data Sheet: Complete");
        }

        /// <summary>
        /// Fills the Wizard sheet only when it already exists; no preference can force it. Each
        /// wizard becomes a name row followed by one row per input.
        /// </summary>
        private void FillWizardData()
        {
            this.myEDList = null;
            esiSet = false;
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_CheckForSheetById";
            esi.SheetId = "Wizard";
            eb.myCmd.ExcelCmd(esi); 
            if (this.myEDList == null)
                return;

            SendStatus("Filling Wizard Data Sheet");
            string SheetName = GetWorksheetName("Wizard", "Wizard");
           
            List<ExcelData> myEDList = eb.myTP.GetWizardData(TPFileName);


            // Convert to something the parser can use
            myWizList = TPWizard.ParseTPWizard(myEDList.First());
            int inputCnt = 0;
            foreach (KeyValuePair<int, TPWizard> item in myWizList)
            {
                // One row per input plus one for the wizard's name row. Example: wizards with 3
                // and 2 inputs give 4+3 = 7, and the 2 added below make 9.
                inputCnt += item.Value.myInputs.Count() + 1;
            }
            inputCnt += 2; //One for name row one for header row

            // Setup where all the final data will go
            object[,] finalData = new object[inputCnt, 4];
            
            // Fill in the header portion
            finalData[0, 0] = "Wizard";
            finalData[1, 0] = "Wizard Name";
            finalData[1, 1] = "Question";
            finalData[1, 2] = "Value";
            finalData[1, 3] = "Unit";

            // Fill in the details
            int rowIndex = 2;
            // The wizard name goes in column 0 on its own row; each input's name, value and unit
            // go in columns 1 to 3 of the following rows.
            foreach (KeyValuePair<int, TPWizard> item in myWizList)
            {
                finalData[rowIndex, 0] = item.Value.Name;
                rowIndex++;
                foreach (TPWizardInputs input in item.Value.myInputs)
                {
                    finalData[rowIndex, 1] = input.Name;
                    finalData[rowIndex, 2] = input.Value;
                    finalData[rowIndex, 3] = input.Unit;
                    rowIndex++;
                }
            }

            // Copy data into Final Excel Data
            ExcelData finalEData = new ExcelData();
            // SetDataSize runs first and Data is then replaced by finalData, which already has the
            // same dimensions.
            finalEData.SetDataSize(inputCnt, 4);
            finalEData.Data = finalData;

            // Setup sheet info
            esi = new ExcelSheetInfo(myPrefs);
            esi.EData = finalEData;
            esi.Command = "ExcelCmd_FillSheetFromTPData";
            esi.SheetId = "Wizard";
            esi.SheetName = SheetName;
            eb.myCmd.ExcelCmd(esi);
            SendStatus("Filling Wizard Data Sheet: Complete");
        }

        /// <summary>
        /// Sends Cost Objects sheet values back to the project. It throws if no project is open, if
        /// myTP is missing, if validation fails, if the first four columns are out of place, or if
        /// the update returns text that is neither empty nor contains "Success".
        /// </summary>
        private void UpdatePBSData()
        {
            LogMsg("UpdatePBSData - start");

            //Validate data on sheet
            if (string.IsNullOrEmpty(TPFileName))
            {
                SendMsg("Please open a project before calculating");
                throw new TPXLException("Please open a project before calculating");
            }

            if (eb.myTP == null)
            {
                LogMsg("UpdatePBSData - myTP is null - throw exception");
                throw new Exception(LRS("Err_TruePlanningObjectNotInstantiated"));
            }
            else
                LogMsg("UpdatePBSData - myTP instantiated");

            //Convert any blank cells to add program to "nothing"
            List<Tuple<int, int>> cellSelected = new List<Tuple<int, int>>();
            // ValidateInputs returns an error text, and also fills cellSelected with row and
            // column pairs that are set to null in the data read later.
            String result = ValidateInputs(ref cellSelected);
            if (!String.IsNullOrEmpty(result))
            {
                LogMsg("UpdatePBSData - Validation results:" + result);
                SendMsg(result);
                throw new InputValidationException(result);
            }

            // Headers are read first to locate columns; the full data is read only after the
            // extraction lists are built.
            ExcelData myEData = GetSingleSheetData("ExcelCmd_GetHeadersFromSheet", "Cost Objects");
            if ((myEData == null) || (myEData.Data == null))
            {
                throw new Exception("Call to get headers failed to return data");
            }
            LogMsg("UpdatePBSData - Obtained headers");

            string OrderHeader = LRS("XLHeader_Order");
            string LevelHeader = LRS("XLHeader_Level");
            string COTypeHeader = LRS("XLHeader_CostObjectType");
            string CONameHeader = LRS("XLHeader_COName");
            string worksheetSheetPath = LRS("XLHeader_WorksheetSetName");
            string linkHeader = "Link";
            string includeHeader = "Include";


            //We need these four columns
            if (myEData.GetColNumForInput(OrderHeader) != 0 ||
                 myEData.GetColNumForInput(LevelHeader) != 1 ||
                 myEData.GetColNumForInput(CONameHeader) != 2 ||
                 myEData.GetColNumForInput(COTypeHeader) != 3)
            {
                throw new Exception(LRS("Err_RequiredInputColumnsNotFound"));
            }

            //First we'll set up all of our inputs that the engine will always use
            List<string> inputs = GetInputData().Select(e => e.Name).ToList();
            inputs.Add(CONameHeader);

            // The inverted dictionaries are keyed by column number, so iterating them goes in
            // ascending column order.
            SortedDictionary<int, string> miscFields = myEData.GetColNumForInputsInverted(new List<string>() { worksheetSheetPath });
            int worksheetFileCnt = miscFields.Count();

            SortedDictionary<int, string> miscLinkFields = myEData.GetColNumForInputsInverted(new List<string>() { linkHeader });
            int miscLinkCnt = miscLinkFields.Count();

            SortedDictionary<int, string> miscIncludeFields = myEData.GetColNumForInputsInverted(new List<string>() { includeHeader });
            int miscIncludeCnt = miscIncludeFields.Count();
            
            //Check for inputs on sheets
            SortedDictionary<int, string> otherInputs = myEData.GetColNumForInputsInverted(inputs);
            SortedDictionary<int, string> otherInputsUnits = myEData.GetColNumForInputUnitsInverted(inputs);

            List<string> actDateInputs = GetActDateInputs();
            SortedDictionary<int, string> actDateInputFields = myEData.GetColNumForInputsInverted(actDateInputs);


            //We'll extract the values using these
            List<string> somethingToExtract = new List<string>();

            // Field names go in a fixed order: WorksheetSetName, SkipRun, LinkPath, then other
            // inputs in column order. This list becomes the ";"-joined header of the update call.
            if (worksheetFileCnt > 0)
            {
                somethingToExtract.Add("WorksheetSetName");
            }

            if (miscIncludeCnt > 0)
            {
                somethingToExtract.Add("SkipRun");
            }

            if (miscLinkCnt > 0)
            {
                somethingToExtract.Add("LinkPath");
            }

            // Order, Level and cost object type columns are kept out of both the field names and
            // the extracted columns.
            List<string> invalidNames = new List<string> { OrderHeader, LevelHeader, COTypeHeader };

            foreach (KeyValuePair<int, string> pair in otherInputs)
            {
                if (!somethingToExtract.Contains(pair.Value) && (!invalidNames.Contains(pair.Value)))
                {
                    somethingToExtract.Add(pair.Value);
                }
            }

            // This second read replaces the header-only data with the sheet's values.
            myEData = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Cost Objects");

            if ((myEData == null) || (myEData.Data == null))
                throw new Exception("Excel data not retrieved from Worksheet");

            foreach (Tuple<int, int> pair in cellSelected)
            {
                myEData.SetCell(pair.Item1, pair.Item2, null);
            }
            LogMsg("UpdatePBSData - Fix selection list: display to short");
            
            //Determine the number of inputs to send with the getData call
            List<int> extractColumns = new List<int>();
            // The Name column, when present, is extracted first, ahead of worksheet, include and
            // link columns.
            if (otherInputs.ContainsValue("Name"))
                extractColumns.Add(otherInputs.FirstOrDefault(x => x.Value == "Name").Key);

            if (worksheetFileCnt > 0)
                extractColumns.Add(miscFields.First().Key);

            if (miscIncludeCnt > 0)
                extractColumns.Add(miscIncludeFields.First().Key);

            if (miscLinkCnt > 0)
                extractColumns.Add(miscLinkFields.First().Key);


            //Iterate through all of other inputs 
            foreach (KeyValuePair<int, string> pair in otherInputs)
            {
                if (!extractColumns.Contains(pair.Key) && (!invalidNames.Contains(pair.Value)))
                    extractColumns.Add(pair.Key);
            }

            // May have an error where the name exists and works sheet path dosent, add back to the missing one
            if (worksheetFileCnt > 0)
            {
                // This runs after extractColumns is complete, so it changes otherInputs only and
                // not the columns already chosen.
                if (!otherInputs.ContainsKey(miscFields.First().Key))
                    otherInputs.Add(miscFields.First().Key, miscFields.First().Value);
            }

            // Fix Skiprun
            if (miscIncludeCnt > 0)
            {
                // Include values are inverted into SkipRun text from row 2 on: false becomes
                // "true", true becomes "false", and any other non-null value becomes an empty
                // string.
                int col = myEData.GetColNumForInput("Include");

                // Flipping the Yes No
                for (int rowCnt = 2; rowCnt < myEData.RowCnt; rowCnt++)
                {
                    string tempResult = "";
                    object tempObj = myEData.GetCell(rowCnt, col);
                    if (tempObj != null)
                    {
                        if (tempObj.Equals(false))
                            tempResult = "true";
                        if (tempObj.Equals(true))
                            tempResult = "false";
                        myEData.SetCell(rowCnt, col, tempResult);
                    }
                        
                }
            }

            // Tuples are packed in the order of extractColumns.
            List<TPTuple> myTuples = myEData.GetExcelDataAsTuplesPackedInColOrder(extractColumns);

            //Send data to XLL
            StringBuilder tempStr = new StringBuilder();
            // The field string is TPFileName followed by ";" and each field name in turn.
            tempStr.Append(TPFileName);
            foreach (string input in somethingToExtract)
            {
                tempStr.Append(";");
                tempStr.Append(input);
            }

            LogMsg("UpdatePBSData - Calling myTP.TestFastComNativeUpdate");
            string rtnVal2 = eb.myTP.TestFastComNativeUpdate(myTuples, tempStr.ToString());
            // An empty return is accepted as well as one containing "Success".
            if ((rtnVal2 != "") && (!rtnVal2.Contains("Success")))
            {
                throw new Exception(rtnVal2);
            }


            //Activity Date update
            LogMsg("UpdatePBSData - Updating Activity Start Dates");
            // The column list is reused for the activity date columns, in ascending column order.
            extractColumns.Clear();
            foreach (int input in actDateInputFields.Keys.ToList())
            {
                extractColumns.Add(input);
            }

            if (extractColumns.Count() > 0)
            {

                // The activity date result is only logged; it does not stop the method.
                string actDateResults = GenUpdateGridForActivityDates(myEData, extractColumns);
                LogMsg("UpdatePBSData: Results from updating Activity Dates: " + actDateResults);
            }

            //Update units call
            extractColumns.Clear();
            // The units pass takes columns from the unit headers, leaving out the invalid names.
            foreach (KeyValuePair<int, string> pair in otherInputsUnits)
            {
                if (!extractColumns.Contains(pair.Key) && (!invalidNames.Contains(pair.Value)))
                    extractColumns.Add(pair.Key);
            }

            if (extractColumns.Count() > 0)
            {
                // This pass uses GetExcelDataAsTuplesPacked rather than the column-order variant
                // used for values.
                List<TPTuple> myTuples2 = myEData.GetExcelDataAsTuplesPacked(extractColumns);

                //Send data to XLL
                somethingToExtract.Clear();
                // Unit field names come from the same dictionary in the same column order as the
                // columns above.
                foreach (KeyValuePair<int, string> pair in otherInputsUnits)
                {
                    if (!somethingToExtract.Contains(pair.Value) && (!invalidNames.Contains(pair.Value)))
                        somethingToExtract.Add(pair.Value);
                }

                tempStr.Clear();
                tempStr.Append(TPFileName);
                foreach (string input in somethingToExtract)
                {
                    tempStr.Append(";");
                    tempStr.Append(input);
                }

                LogMsg("UpdatePBSData - Calling myTP.UpdateInputUnits for input units");
                // The return value of the units update is not checked.
                eb.myTP.UpdateInputUnits(myTuples2, tempStr.ToString());
            }

            LogMsg("UpdatePBSData - complete");
        }
    }
}

/*
 * Coordinates a TruePlanning model object (eb.myTP) with an Excel workbook by building
 * ExcelSheetInfo requests that carry a command string and sending them through eb.myCmd.ExcelCmd.
 * Replies come back through the shared fields myEDList and esiSet, so request methods clear both
 * before sending and check them afterward. Multi-part strings such as selection paths, sheet lists
 * and cell updates are joined with "~!~". Most model calls use TPFileName, which
 * ApiOpenProjectForModelCenter sets. excelDirtyManager records user edits, and its ignore flag is
 * switched on while the code writes calculator sheets itself.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TruePlanningXLDAL;
using TruePlanningXLDomain;
using System.Text.RegularExpressions;

namespace TruePlanningXLBrain
{
    public partial class Brain : IBrain
    {
        /// <summary>
        /// Sends one sheet-creation request for each distinct cost object found among the selected
        /// temporal inputs. It throws when the TruePlanning object is missing and returns without
        /// doing anything when no project file name is set.
        /// </summary>
        public void CreateTemporalSheets()
        {
            LogMsg("CreateTemporalSheets start");
            if (eb.myTP == null)
            {
                LogMsg("CreateTemporalSheets - myTP is null - throw exception");
                throw new Exception(LRS("Err_TruePlanningObjectNotInstantiated"));
            }
            LogMsg("CreateTemporalSheets - myTP instantiated");
            if (string.IsNullOrEmpty(TPFileName))
            {
                return;
            }

            LogMsg("CreateTemporalSheets Get temporal Inputs");
            List<string> inputNames = new List<string>();
            List<string> inList = GetPreferences().GetSelectedTemporalInputFullPaths();
            foreach (string input in inList)
            {
                // Each selected input path is a "~!~"-joined string whose third segment (index 2)
                // is the cost object name, so every path must have at least three segments.
                string[] splits = Regex.Split(input, "~!~");
                //Temporal Input
                string costObject = splits[2];

                // Several inputs can belong to one cost object, so names are deduplicated:
                // "A~!~B~!~Engine~!~X" and "A~!~B~!~Engine~!~Y" yield a single "Engine" sheet
                // request.
                if (!inputNames.Contains(costObject))
                {
                    inputNames.Add(costObject);
                }
            }
            foreach (string input in inputNames)
            {
                ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
                // No cell data goes with this request; the sheet is identified only by its id, its
                // name and the full name info.
                esi.EData = null;
                esi.SheetId = "Temporal Cost Object";
                esi.SheetName = input;
                esi.FullSheetNameInfo = input;
                esi.Command = "ExcelCmd_CreateTemporalSheetIfNeeded";
                eb.myCmd.ExcelCmd(esi);
            }
            LogMsg("CreateTemporalSheets end");
        }

        /// <summary>
        /// Sends one sheet-creation request for each distinct selected calculator, each seeded with
        /// a two-row header block. The null-object and no-project checks behave as in
        /// CreateTemporalSheets.
        /// </summary>
        public void CreateCalculatorSheets()
        {
            LogMsg("CreateCalculatorSheets start");
            if (eb.myTP == null)
            {
                LogMsg("CreateCalculatorSheets - myTP is null - throw exception");
                throw new Exception(LRS("Err_TruePlanningObjectNotInstantiated"));
            }
            LogMsg("CreateCalculatorSheets - myTP instantiated");
            if (string.IsNullOrEmpty(TPFileName))
            {
                return;
            }
            
            // Calculator row changes are ignored while the header blocks are written, so they are
            // not recorded as user edits. The flag is turned back off after the loop.
            excelDirtyManager.SetIgnoreCalcRowChanges(true);

            LogMsg("CreateCalculatorSheets Get calculator list");
            List<string> calcList = new List<string>();
            foreach (string calc in GetPreferences().GetSelectedCalculatorFullPaths())
            {
                // Path separators become dots, so "Cat~!~Sub~!~Calc" becomes "Cat.Sub.Calc".
                // Deduplication is then done on this dotted form.
                string calcName = calc.Replace("~!~", ".");
                if (!calcList.Contains(calcName))
                {
                    calcList.Add(calcName);
                }
            }
            foreach (string calc in calcList)
            {
                ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
                esi.EData = new ExcelData();
                // The 2 x 4 header puts the "Calculator" label and the full dotted name in row 0,
                // and the localized order, level, cost object name and type headers in row 1.
                esi.EData.SetDataSize(2, 4);
                esi.EData.SetCell(0, 0, "Calculator");
                esi.EData.SetCell(0, 1, calc);
                esi.EData.SetCell(1, 0, LRS("XLHeader_Order"));
                esi.EData.SetCell(1, 1, LRS("XLHeader_Level"));
                esi.EData.SetCell(1, 2, LRS("XLHeader_COName"));
                esi.EData.SetCell(1, 3, LRS("XLHeader_CostObjectType"));
                esi.SheetId = "Calculator";
                // Only the last dotted segment becomes the sheet name ("Cat.Sub.Calc" gives
                // "Calc"). The full dotted path travels separately in FullSheetNameInfo.
                esi.SheetName = calc.Split('.').Last();
                esi.FullSheetNameInfo = calc;
                esi.Command = "ExcelCmd_CreateCalculatorSheetIfNeeded";
                eb.myCmd.ExcelCmd(esi);
            }
            LogMsg("CreateTemporalSheets end");
            excelDirtyManager.SetIgnoreCalcRowChanges(false);
        }

        /// <summary>
        /// Asks Excel for a project file name tied to the "MC" sheet, stores it in TPFileName and
        /// opens that project in TruePlanning.
        /// </summary>
        public void ApiOpenProjectForModelCenter()
        {
            LogMsg("ApiOpenTruePlanningProject - start");
            if (eb.myTP == null)
            {
                LogMsg("ApiOpenTruePlanningProject - myTP is null - throw exception");
                throw new Exception(LRS("Err_TruePlanningObjectNotInstantiated"));
            }
            LogMsg("ApiOpenTruePlanningProject - myTP instantiated");

            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.SheetName = "MC";
            esi.FullSheetNameInfo = "MC";
            esi.Command = "ExcelCmd_GetModelCenterTPFileName";
            // Clearing the reply fields first keeps a reply left over from an earlier command from
            // being read as this command's answer.
            myEDList = null;
            esiSet = false;

            eb.myCmd.ExcelCmd(esi);
            // With no reply, the method returns before touching TPFileName, so any previously open
            // project name stays in place.
            if (!esiSet || myEDList == null)
            {
                return;
            }

            ExcelData ed = myEDList.First();
            // The file name is read from cell (0,0) of the first returned ExcelData.
            TPFileName = ed.GetCell(0, 0).ToString();

            // By this point TPFileName has already been overwritten. An empty reply therefore also
            // makes IsProjectOpen report false afterward.
            if (string.IsNullOrEmpty(TPFileName))
            {
                return;
            }

            SendStatus(string.Format("Opening project: {0}", TPFileName));
            eb.myTP.OpenProject(TPFileName);
            LogMsg("ApiOpenTruePlanningProject - complete");
        }
        
        /// <summary>
        /// Judges "open" only by TPFileName being non-empty; TruePlanning itself is not queried.
        /// </summary>
        public bool IsProjectOpen()
        {
            return !string.IsNullOrEmpty(TPFileName);
        }

        public void SetCurrentOperation(CurrentOperation inOp)
        {
            curOp = inOp;
        }
        public CurrentOperation GetCurrentOperation()
        {
            return curOp;
        }

        public void FillInTemporalSheets()
        {
            FillTemporalCOs();
        }

        /// <summary>
        /// A null or empty version is replaced by placeholder text, so curTPVersion is never left
        /// empty by this method.
        /// </summary>
        public void SetCurTPVersion(string inVersion)
        {
            string vStrToUse = "No version supplied";
            if (!string.IsNullOrEmpty(inVersion))
            {
                vStrToUse = inVersion;
            }
            LogMsg(string.Format("SetCurTPVersion = Start, version: {0}", vStrToUse));
            curTPVersion = vStrToUse;
        }

        /// <summary>
        /// The reply fields are cleared, but no reply is read; the sheet name travels in CmdData.
        /// </summary>
        public void SelectSheetByName(string sheetName)
        {
            myEDList = null;
            esiSet = false;
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_SetSelectedSheet";
            esi.CmdData = sheetName;

            eb.myCmd.ExcelCmd(esi);
        }

        /// <summary>
        /// The selected sheet's name comes back in the SheetName property of the first returned
        /// ExcelData, not in its cells. The method throws when no reply arrives.
        /// </summary>
        public string GetCurrentSheet()
        {
            myEDList = null;
            esiSet = false;
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_GetCurrentlySelectedSheet";
            
            eb.myCmd.ExcelCmd(esi);
            if (!esiSet || myEDList == null)
            {
                throw new Exception("Unable to obtain currently selected sheet name");
            }
            ExcelData ed = myEDList.First();
            return ed.SheetName;
        }

        /// <summary>
        /// All sheet names arrive as one "~!~"-joined string in SheetName: "PBS~!~Cost Objects"
        /// becomes ["PBS", "Cost Objects"]. An empty string gives an empty list, while a missing or
        /// empty reply list throws.
        /// </summary>
        public List<string> GetListOfSheets()
        {
            myEDList = null;
            esiSet = false;
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_GetListOfExistingSheets";
            eb.myCmd.ExcelCmd(esi);
            if (!esiSet || myEDList == null || myEDList.Count <= 0)
            {
                throw new Exception("Unable to obtain currently selected sheet name");
            }
            ExcelData ed = myEDList.First();
            string sheetString = ed.SheetName;
            List<string> sheetList = new List<string>();
            if (!string.IsNullOrEmpty(sheetString))
            {
                sheetList = Regex.Split(sheetString, "~!~").ToList();
            }
            return sheetList;
        }

        public void SelectSheetById(string sheetId)
        {
            myEDList = null;
            esiSet = false;
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_SelectSheetNameBySheetId";
            esi.SheetId = sheetId;
            eb.myCmd.ExcelCmd(esi);
        }

        /// <summary>
        /// Shows the localized "project not open" message when no file name is set, and returns
        /// whether a project is open.
        /// </summary>
        public bool TestAndNotifyTPProjectOpen()
        {
            bool isOpen = false;
            if (!IsProjectOpen())
            {
                SendMsg(LRS("Err_TruePlanningProjectNotOpen"));
            }
            else
            {
                isOpen = true;
            }
            return isOpen;
        }

        public void FillPBSSheet()
        {
            FillPBSSheetInternal();
        }

        public void FillInCalculatorSheets()
        {
            FillCalculators(false, false);
        }

        /// <summary>
        /// Reads the first table of calculator definitions, skipping header row 0, and joins
        /// columns 0 to 3 (user name, catalog, calculator, path) with "~!~". The id in column 4 is
        /// appended only when includeType is set. Duplicates are dropped and first-seen order is
        /// kept, so without the id, rows that differ only in id collapse into one entry.
        /// </summary>
        public List<string> GetCalculatorDefinitionData(bool includeType)
        {
            List<string> retList = new List<string>();
            const string joinTxt = "~!~";

            object[,] obData = eb.myTP.GetCalculatorDefinitionData().First().Data;

            //Start on the second row, the first row has headers that are not needed.
            for (int row = 1; row < obData.GetLength(0); row++)
            {
                // Each cell read here must be non-null, because calling ToString on a null cell
                // raises NullReferenceException.
                string userName = obData[row, 0].ToString();
                string catalogName = obData[row, 1].ToString();
                string calcName = obData[row, 2].ToString();
                string calcPath = obData[row, 3].ToString();
                string id = obData[row, 4].ToString();
                string dataAndType = userName + joinTxt + catalogName + joinTxt + calcName + joinTxt + calcPath;
                if (includeType)
                {
                    dataAndType += joinTxt + id;
                }
                if (!retList.Contains(dataAndType))
                {
                    retList.Add(dataAndType);
                }
            }

            return retList;
        }

        /// <summary>
        /// Same walk as GetCalculatorDefinitionData, but the parts are joined with "." and the
        /// catalog short name from column 5 is appended. Because the separator is a dot, a part
        /// that itself contains a dot cannot be split back out unambiguously.
        /// </summary>
        public List<string> GetCalculatorDefinitionDataWithCatalogShortName()
        {
            List<string> retList = new List<string>();
            const string joinTxt = ".";

            object[,] obData = eb.myTP.GetCalculatorDefinitionData().First().Data;

            //Start on the second row, the first row has headers that are not needed.
            for (int row = 1; row < obData.GetLength(0); row++)
            {
                string userName = obData[row, 0].ToString();
                string catalogName = obData[row, 1].ToString();
                string calcName = obData[row, 2].ToString();
                string calcPath = obData[row, 3].ToString();
                string catalogShortName = obData[row, 5].ToString();
                string dataAndCatalogName = userName + joinTxt + catalogName + joinTxt + calcName + joinTxt + calcPath + joinTxt + catalogShortName;
                if (!retList.Contains(dataAndCatalogName))
                {
                    retList.Add(dataAndCatalogName);
                }
            }

            return retList;
        }

        /// <summary>
        /// Refuses to run when no calculator cell is dirty, unless a project is being created.
        /// Otherwise it validates the sheets, pushes their data to TruePlanning and, if the push
        /// reports so, refills the calculator and PBS sheets.
        /// </summary>
        public bool RunCalculators(bool createProject)
        {
            if (!excelDirtyManager.CalculatorsAreDirty() && !createProject)
            {
                throw new Exception("Nothing has changed. There is nothing to run.");
            }
            SendStatus("Run Calculators: Validating Calculator Sheets");

            // Any non-empty validation text stops the run before anything is pushed, and the
            // method returns false.
            string errString = ValidateCalculatorSheets();

            if (!string.IsNullOrEmpty(errString))
            {
                SendErrMsg(LRS("Err_CalculatorValidationFailed"), errString);
                return false;
            }
            SendStatus("Run Calculators: Calculating");

            // The push result decides both the refill and the return value. For example, with
            // createProject false and a true result, FillCalculators(true, false) runs and then
            // the PBS sheet is refilled.
            bool clearResults = PushCalculatorDataToTP(createProject);
            if(clearResults)
            {
                FillCalculators(!createProject, false);
                FillPBSSheet();
            }

            SendStatus("Run Calculators: Complete");
            return clearResults;
        }

        /// <summary>
        /// Sends wizard data to the model first, then reads it back into the workbook, and
        /// refreshes the PBS sheet last.
        /// </summary>
        public void RunWizards()
        {
            UpdateWizardData();
            FillWizardData();
            FillPBSSheet();   
        }

        /// <summary>
        /// Fetches the sheet's headers first and throws if the sheet cannot be found. Cell (0,0) is
        /// passed through CO2S, but the result is discarded; the returned values come from
        /// GetCalculatorInputValuesInternal.
        /// </summary>
        public Tuple<string, string, string, string, string, List<string>, List<string>> GetCalculatorInputValues(string sheetName, int row, int col)
        {
            myEDList = null;
            esiSet = false;
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_GetHeadersFromSheetBySheetName ";
            esi.SheetName = sheetName;

            eb.myCmd.ExcelCmd(esi);
            if (!esiSet || myEDList == null)
            {
                throw new Exception("Sheet: " + sheetName + " not found, cannot validate Calculator sheet");
            }
            //Is not used but leaving it here because it should be validated at this point
            ExcelData edHeaderData = myEDList.First();
            object o = edHeaderData.GetCell(0, 0);//Header
            CO2S(o);

            return GetCalculatorInputValuesInternal(sheetName, row, col);
        }

        /// <summary>
        /// Packs the target into CmdData as "row~!~col~!~value", so (3, 5, "Yes") becomes
        /// "3~!~5~!~Yes". A value that itself contains "~!~" adds extra segments.
        /// </summary>
        public void UpdateCellOnSheet(string sheetName, int row, int col, string val)
        {
            myEDList = null;
            esiSet = false;
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_UpdateSingleCell";
            esi.SheetName = sheetName;
            esi.CmdData = string.Format("{0}{1}{2}{3}{4}", row, "~!~", col, "~!~", val);
            eb.myCmd.ExcelCmd(esi);
        }

        /// <summary>
        /// Chooses a worksheet name for the pivot data, fetches that data from TruePlanning for the
        /// open file, and sends the first table to be written into that sheet under the id "Pivot
        /// Table Data".
        /// </summary>
        public void GetPivotData()
        {
            string wsName = GetWorksheetName("Pivot Table Data", "TP Pivot Data");

            List<ExcelData> pvList = eb.myTP.GetPivotData(TPFileName);

            myEDList = null;

            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.EData = pvList.First();
            esi.Command = "ExcelCmd_FillSheetFromTPData";
            esi.SheetId = "Pivot Table Data";
            esi.SheetName = wsName;
            eb.myCmd.ExcelCmd(esi);
        }

        /// <summary>
        /// Stores a yes/no answer that CheckIsYes returns later; nothing else in this class sets
        /// it.
        /// </summary>
        public void SetYesNo(bool inIsYes)
        {
            isYes = inIsYes;
        }

        public bool CheckIsYes()
        {
            return isYes;
        }

        /// <summary>
        /// Runs for calculator-sheet edits right of Excel column 5 and below row 2 (1-based). It
        /// reloads the sheet and, for a probed cell, finds the closest row above that has a value
        /// in column E (index 4), then writes "Yes" there.
        /// </summary>
        public void SetCalculatorRunYes(int excelRow, int excelColumn, string calcName, object[,] range)
        {
            if (excelColumn > 5 && excelRow > 2)
            {
                myEDList = null;
                esiSet = false;
                ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
                esi.Command = "ExcelCmd_GetDataFromSheetBySheetName";
                esi.SheetName = calcName;
                eb.myCmd.ExcelCmd(esi);

                object[,] obData = myEDList.First().Data;
                // Converts the 1-based Excel row to a 0-based array index; an edit on Excel row 7
                // probes index 6.
                int excelTopRow = excelRow - 1;//0 based
                int excelTopColumn;//0 based
                bool runFound = false;
                for (int r = 1; r <= range.GetLength(0); r++)
                {                
                    excelTopColumn = excelColumn - 1;
                    for (int c = 1; c <= range.GetLength(1); c++)
                    {
                        runFound = false;
                        // The method returns outright as soon as a probed cell lies outside the
                        // loaded data or is empty.
                        if (excelTopRow >= obData.GetLength(0) || excelTopColumn >= obData.GetLength(1) || obData[excelTopRow,excelTopColumn] == null)
                        {
                            //Outside of range skip
                            return;
                        }
                        
                        // Index 1 is excluded as well as index 0, matching the two header rows
                        // that CreateCalculatorSheets writes.
                        for (int r2 = excelTopRow; r2 > 1 /* first row is always headers*/; r2--)
                        {
                            if (obData[r2, 4] != null)
                            {//This is the first not empty row, that should be checked.
                                
                                //Stop dirty from firing
                                excelDirtyManager.SetIgnoreCalcRowChanges(true);

                                //Informing gui that this calc needs to be run.
                                UpdateCellOnSheet(calcName, r2 + 1, 5, "Yes");
                                
                                excelDirtyManager.SetIgnoreCalcRowChanges(false);
                                // Each inner step advances the probed row and column together, and
                                // finding a row ends the current inner pass. The outer loop resets
                                // only the column, so the row keeps moving down across passes.
                                runFound = true;
                                break;
                            }
                        }
                        
                        excelTopRow++;
                        excelTopColumn++;
                        if (runFound)
                        {
                            break;
                        }
                    }
                }
                
            }
        }

        /// <summary>
        /// Forwards the question to the message service; this method does not return the answer.
        /// </summary>
        public void AskYesNo(string inTitle, string inMsg)
        {
            eb.myMsg.AskYesNo(inTitle, inMsg);
        }

        /// <summary>
        /// Fetches the default country and escalation names for the open project file.
        /// </summary>
        public List<string> GetCreateProjectDefaultValues()
        {
            return eb.myTP.GetDefaultCountryEscNames(TPFileName);
        }
        public void SetCreateProjectDefaultValues(string defaults)
        {
            eb.myTP.SetDefaultCountryEscNames(defaults);
        }
        
        /// <summary>
        /// GetGlobalEscalationsAndCountries puts escalations first and countries last. The returned
        /// tuple reorders them as countries, escalations, then PPP years.
        /// </summary>
        public Tuple<List<string>, List<string>, List<string>> GetCreateProjectInfoLists()
        {
            List<List<string>> escAndCountry = GetGlobalEscalationsAndCountries();
            List<string> globalEsc = escAndCountry.First();
            List<string> countries = escAndCountry.Last();
            List<string> pppYears = GetPPPYears();
            return new Tuple<List<string>, List<string>, List<string>>(countries, globalEsc, pppYears);
        }
        /// <summary>
        /// Reads column 1 of the first returned table from row 2 onward, skipping rows 0 and 1 and
        /// any null cells.
        /// </summary>
        public List<string> GetInputViewNames()
        {
            List<string> retList = new List<string>();

            List<ExcelData> viewList = eb.myTP.GetInputViews(TPFileName);
            for (int row = 2; row < viewList.First().RowCnt; row++)
            {
                object objView = viewList.First().GetCell(row, 1);
                if (objView != null)
                {
                    retList.Add(objView.ToString());
                }
            }
            return retList;
        }
        /// <summary>
        /// Uses the same row and column layout and null skipping as GetInputViewNames, applied to
        /// filter names.
        /// </summary>
        public List<string> GetFilterNames()
        {
            List<string> retList = new List<string>();

            List<ExcelData> filterList = eb.myTP.GetFilterNames(TPFileName);
            for (int row = 2; row < filterList.First().RowCnt; row++)
            {
                object objView = filterList.First().GetCell(row, 1);
                if (objView != null)
                {
                    retList.Add(objView.ToString());
                }
            }
            return retList;
        }

        /// <summary>
        /// Returns the Order of each selected entry whose name equals one of the five optimizer
        /// column names. Only Item2 is compared; the type in Item1 is ignored. Keys must run 0 to
        /// Count-1, because a missing key makes the indexer throw KeyNotFoundException.
        /// </summary>
        public List<int> FindMCOptimizerColumnsInInpMetData()
        {
            List<int> returnValue = new List<int>();
            SortedDictionary<int, InputMetricSelection> currentInMetData = GetPreferences().selectedImpMet;
            List<Tuple<string, string>> ItemsToSearchFor = new List<Tuple<string, string>>
            {
                new Tuple<string, string>("", "Maintenance Concept"),
                new Tuple<string, string>("", "Select Allowable Maintenance Concepts"),
                new Tuple<string, string>("Metric", "Optimal Maintenance Concept"),
                new Tuple<string, string>("Metric", "Total Cost"),
                new Tuple<string, string>("Metric", "System Operational Readiness")
            };

            int rowCount = currentInMetData.Count;
            for (int i = 0; i < rowCount; i++)
            {
                int numberOfMatches = ItemsToSearchFor.Where(tuple => tuple.Item2 == currentInMetData[i].Name).Count();

                if (numberOfMatches > 0)
                {
                    returnValue.Add(currentInMetData[i].Order);
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Mutates and returns the same dictionary: it drops a trailing blank-named entry, then
        /// appends the five optimizer columns keyed and ordered by the current count. For keys 0 to
        /// 2 where key 2 is blank, key 2 is removed and the new entries take keys 2 to 6, typed
        /// Input, Input, Metric, Metric, Metric. If the count already exists as a key, Add throws
        /// ArgumentException.
        /// </summary>
        public SortedDictionary<int, InputMetricSelection> AddMCOptimizerColumnstoInpMetData(SortedDictionary<int, InputMetricSelection> sd)
        {
            List<Tuple<string, string>> ColumnsToProcess = new List<Tuple<string, string>>();
            ColumnsToProcess.Add(new Tuple<string, string>("", "Maintenance Concept"));
            ColumnsToProcess.Add(new Tuple<string, string>("", "Select Allowable Maintenance Concepts"));
            ColumnsToProcess.Add(new Tuple<string, string>("Metric", "Optimal Maintenance Concept"));
            ColumnsToProcess.Add(new Tuple<string, string>("Metric", "Total Cost"));
            ColumnsToProcess.Add(new Tuple<string, string>("Metric", "System Operational Readiness"));

            if (sd.Count != 0)
            {
                if (sd.Last().Value.Name == "")
                {
                    sd.Remove(sd.Last().Key);
                }
            }
            foreach (Tuple<string, string> item in ColumnsToProcess)
            {
                InputMetricSelection miToAdd = new InputMetricSelection();
                miToAdd.Order = sd.Count();
                miToAdd.Name = item.Item2;
                if (item.Item1 == "Metric")
                {
                    miToAdd.Type = "Metric";
                }
                else if (item.Item1 == "Unit")
                {
                    miToAdd.Type = "Unit";
                }
                else
                {
                    miToAdd.Type = "Input";
                }
                sd.Add(sd.Count(), miToAdd);
            }
            return sd;
        }

        /// <summary>
        /// Takes the 1-based PBS row of the selection. It accepts only "Hardware Lifecycle" cost
        /// objects, fetches their optimizer results, and writes one data sheet and two chart-data
        /// sheets. It then builds two charts and selects the data sheet.
        /// </summary>
        public void GetDetailedMCResults(int row)
        {

            SendStatus("Getting Detailed Maintenance Concept Optimization Data");
            int selectedRowIndex = row - 1;

            myEDList = null;
            esiSet = false;
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_GetDataFromSheetBySheetName";
            esi.SheetName = "PBS";
            eb.myCmd.ExcelCmd(esi);
            if (!esiSet || myEDList == null)
            {
                throw new Exception("Sheet: PBS not found");
            }

            object[,] obPBSData = myEDList.First().Data;

            // A row past the last PBS data row gets the same prompt as a wrong cost object type,
            // rather than an exception.
            if (selectedRowIndex > obPBSData.GetUpperBound(0))
            {
                SendMsg("Select a Hardware Lifecycle Cost Object.");
                return;
            }

            // In the PBS data, column 2 holds the cost object name and column 3 holds its type.
            string selectedCostObjectName = obPBSData[selectedRowIndex, 2].ToString();
            string selectedCOType = obPBSData[selectedRowIndex, 3].ToString();
            if (selectedCOType != "Hardware Lifecycle")
            {
                SendMsg("Select a Hardware Lifecycle Cost Object.");
                return;
            }

            ExcelData tempEd = eb.myTP.GetMCOptimizerData(TPFileName, selectedCostObjectName).First();
            // Fills myEDList with information on every sheet, which SuggestedWorksheetName uses to
            // pick three names. All three names are chosen before myEDList is cleared below.
            GetMultipleSheetsData("ExcelCmd_GetAllSheetInfo", string.Empty);
            string mcWorksheet = SuggestedWorksheetName(myEDList, "MC Optimizer Data");
            // The first element holds the total-cost series and the last holds cost effectiveness,
            // matching the order in which GetMCOptimizerChartData adds them.
            List<ExcelData> mcChartData = GetMCOptimizerChartData(tempEd, selectedCostObjectName);
            string mcTotalCostChartDataWS = SuggestedWorksheetName(myEDList, "Total Cost - Chart");
            string mcCostEffectWS = SuggestedWorksheetName(myEDList, "Cost Effectiveness - Chart");

            myEDList = null;
            esi = new ExcelSheetInfo(myPrefs);
            esi.EData = tempEd;
            esi.Command = "ExcelCmd_FillSheetWithDataNoFormattingClearInvariantCulture";
            esi.SheetId = "MC Optimizer Data";
            esi.SheetName = mcWorksheet;
            eb.myCmd.ExcelCmd(esi);

            esi = new ExcelSheetInfo(myPrefs);
            esi.EData = mcChartData.First();
            esi.Command = "ExcelCmd_FillSheetWithDataNoFormattingClearInvariantCulture";
            esi.SheetId = "Total Cost - Chart";
            esi.SheetName = mcTotalCostChartDataWS;
            eb.myCmd.ExcelCmd(esi);

            esi = new ExcelSheetInfo(myPrefs);
            esi.EData = mcChartData.Last();
            esi.Command = "ExcelCmd_FillSheetWithDataNoFormattingClearInvariantCulture";
            esi.SheetId = "Cost Effectiveness - Chart";
            esi.SheetName = mcCostEffectWS;
            eb.myCmd.ExcelCmd(esi);

            // Charts are requested only after their data sheets are filled. Their ids carry the
            // same titles that FillForMCOptimizer was given.
            esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_CreateMCOptimizationCharts";
            esi.SheetId = string.Format("{0} Total Cost - Chart", selectedCostObjectName);
            esi.SheetName = mcTotalCostChartDataWS;
            eb.myCmd.ExcelCmd(esi);

            esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_CreateMCOptimizationCharts";
            esi.SheetId = string.Format("{0} Cost Effectiveness - Chart", selectedCostObjectName);
            esi.SheetName = mcCostEffectWS;
            eb.myCmd.ExcelCmd(esi);

            SelectSheetByName(mcWorksheet);

            SendStatus("Detailed MC Results: Complete");
        }

        /// <summary>
        /// Strips the characters Excel forbids in sheet names and truncates the result to 27
        /// characters, so "Cost/Object: A" becomes "CostObject A".
        /// </summary>
        string GetExcelSheetName(string name)
        {
            string[] invalidChars = { ":", @"\", "/", "?", "*", "[", "]" };
            foreach(string invalidChar in invalidChars)
            {
                name = name.Replace(invalidChar, "");
            }
            name = name.Replace(@"/", "");
            if (name.Length > 27)
            {
                name = name.Substring(0, 27);
            }
            return name;
        }

        /// <summary>
        /// Builds two (maintenance concept, value) series, one for total cost and one for cost
        /// effectiveness, each wrapped in a chart-ready ExcelData.
        /// </summary>
        List<ExcelData> GetMCOptimizerChartData(ExcelData ed, string costObjectUserName)
        {
            List<ExcelData> listD = new List<ExcelData>();

            List<Tuple<string, double>> dataListTotalCost = ed.GetTwoColumnsTupleList((int)ExcelData.OptimalMcResults.MaintenanceConceptName, (int)ExcelData.OptimalMcResults.TotalLifecycleNonRecurringAndRecurringCost);
            List<Tuple<string, double>> dataListCostEffect = ed.GetTwoColumnsTupleList((int)ExcelData.OptimalMcResults.MaintenanceConceptName, (int)ExcelData.OptimalMcResults.CostEffectivenessScore);

            //Zero values are removed so they do not show up in the chart
            dataListTotalCost.RemoveAll(tuple => tuple.Item2 == 0);
            dataListCostEffect.RemoveAll(tuple => tuple.Item2 == 0);

            //The items need to be ordered by the double
            dataListTotalCost.Sort((a, b) => a.Item2.CompareTo(b.Item2));
            // The order is ascending: after zeros are removed, [(A,300), (B,0), (C,120)] becomes
            // [(C,120), (A,300)]. List.Sort is not stable, so ties may change order.
            dataListCostEffect.Sort((a, b) => a.Item2.CompareTo(b.Item2));

            ExcelData edTotalCost = new ExcelData();
            ExcelData edCostEffect = new ExcelData();

            edTotalCost.FillForMCOptimizer(dataListTotalCost, $"{costObjectUserName} Total Cost - Chart");
            edCostEffect.FillForMCOptimizer(dataListCostEffect, $"{costObjectUserName} Cost Effectiveness - Chart");

            listD.Add(edTotalCost);
            listD.Add(edCostEffect);
            return listD;
        }
        
        /// <summary>
        /// Rebuilds the input/metric selection from the "Cost Objects" sheet and returns an empty
        /// dictionary if that sheet cannot be read.
        /// </summary>
        public SortedDictionary<int, InputMetricSelection> GetSetInpMetDataFromPBS()
        {
            SortedDictionary<int, InputMetricSelection> rVal = new SortedDictionary<int, InputMetricSelection>();
            ExcelData ed;
            try
            {
                ed = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Cost Objects");
            }
            catch
            {
                return rVal;
            }
            //Columns are: 0:Order, 1:Name, 2:Type, 3:Units, 4+:CostObjects
            //Row 0 : Type or Calibration
            //Row 1 : Name or Calibration Method
            int colCnt = ed.ColCnt;
            // Each column from 4 onward becomes one entry, keyed by col-4. Skipped calibration
            // columns still use up a key, so keys can have gaps: columns Input, Calibration,
            // Metric give keys 0 and 2.
            for (int col = 4; col < colCnt; col++)
            {
                //Get name
                string cType = ed.GetCell(0, col) == null? "" : ed.GetCell(0, col).ToString();
                string cName;
                if (cType == "Metric")
                {
                    // Metric names have their unit removed before being stored.
                    cName = ed.GetCell(1, col) == null ? "" : ExcelData.RemoveUnitFromMetric(ed.GetCell(1, col).ToString());
                }
                else
                {
                    cName = ed.GetCell(1, col) == null ? "" : ed.GetCell(1, col).ToString();
                }

                int ineedthis = col - 4;
                InputMetricSelection ims = new InputMetricSelection();
                ims.Order = ineedthis;
                ims.Name = cName;
                if(cType == "Metric")
                {
                    ims.Type = "Metric";
                }
                else if (cType == "Unit")
                {
                    ims.Type = "Unit";
                }
                else if (cType.Contains("Calibration"))
                {
                    //The backend does not want this to be added to the list.
                    continue; 
                }
                else 
                {
                    ims.Type = "Input";
                }
                rVal.Add(ineedthis, ims);
            }
            
            return rVal;
        }

        /// <summary>
        /// Requests only the "Name" property for each report in the open project.
        /// </summary>
        public List<string> GetReportNames()
        {
            List<string> propNames = new List<string>() { "Name" };
            return eb.myTP.GetReportNames(TPFileName, propNames);
        }

        public void Clean()
        {
            excelDirtyManager.Clean();
        }

        /// <summary>
        /// Every change marks the workbook dirty, even while the ignore flag is set. The flag
        /// suppresses only per-cell recording for notes and calculator sheets.
        /// </summary>
        public void ExcelSheetChanged(string sheetName,  int row,int column, object[,] value2, string sheetId)
        {
            excelDirtyManager.Dirty();
            if(!excelDirtyManager.GetIgnoreCalcRowChanges())
            {
                if(sheetId == "TPXL - Notes" && sheetName.Length > 0)
                {
                    excelDirtyManager.AddRangeToDirtyNotesCells(row, column, value2);
                }
                else if (sheetId == "Calculator" && sheetName.Length > 0)
                {
                    excelDirtyManager.AddRangeToDirtyCalculatorCells(sheetName, row, column, value2);
                    // Calculator edits are both recorded as dirty cells and used to mark the
                    // affected calculator row for running.
                    SetCalculatorRunYes(row, column, sheetName, value2);
                }
            }
        }
    }
}

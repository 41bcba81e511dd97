/*
 * Singleton that connects an Excel workbook with a TruePlanning project: it asks the project
 * engine (eb.myTP) for sheet-shaped ExcelData, reshapes headers, and sends each write or read to
 * Excel as an ExcelSheetInfo command through eb.myCmd.ExcelCmd. Reads from Excel arrive through
 * the shared myEDList field (and esiSet), so callers clear it before a command and check it
 * afterwards. A project must be opened with OpenTruePlanningProject first, because that sets
 * TPFileName, which the fill, report, findings and diff methods pass to the engine. The PBS ("Cost
 * Objects") sheet is built by CreateCOSheets or CreateCOSheetAllInputs, realigned by
 * UpdateCOSheets, and can be snapshotted with StorePbsStructure and later compared with
 * VerifyPbsStructure.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using TruePlanningXLDAL;
using TruePlanningXLDomain;

namespace TruePlanningXLBrain
{
    public partial class Brain : IBrain
    {
        #region Local fields 
        /// <summary>
        /// Holds the one Brain that GetBrains creates and then returns on every later call.
        /// </summary>
        static IBrain _instance = null; //required for singleton pattern 
        String TPFileName = null;
        /// <summary>
        /// Sheet data from the most recent Excel read command; methods read it right after issuing
        /// a command and set it back to null afterwards so a stale result is not reused.
        /// </summary>
        List<ExcelData> myEDList = null;
        /// <summary>
        /// CreateReportSheet sets this to false before its read command and treats it still being
        /// false afterwards as the sheet not being found.
        /// </summary>
        bool esiSet = false;
        String APIMessage = "";
        string ResourceValue = null;
        List<SelectionFilter> selectionFilterList = null;
        List<TPCalculatorInput> calcInputList = null;
        List<DataUnitConversion> unitConversions = null;
        List<Tuple<int, int, Guid, string>> selectionCells = null;
        List<Tuple<string, string, Guid>> calcSelections = null;
        List<string> calculatorsTypeTwoList = null;
        /// <summary>
        /// Reset to false both after a project is opened and when opening is cancelled.
        /// </summary>
        bool TPProjectDirty;
        /// <summary>
        /// The fill methods turn on its ignore-calc-row-changes setting before writing to the
        /// workbook and turn it off again when they finish.
        /// </summary>
        ExcelDirtyManager excelDirtyManager;
        bool isYes = false;
        bool areSheetIDsValid = true;
        List<string> repeatedSheetIDs = new List<string>();
        Dictionary<string, List<string>> repeatedCompoundSheetIDs = new Dictionary<string, List<string>>();
        /// <summary>
        /// Three pairs of unit names, each pairing a first unit with a second one.
        /// </summary>
        List<Tuple<string, string>> unitConversionPairs = new List<Tuple<string, string>>
        {
            Tuple.Create("in", "mm"),
            Tuple.Create("lbs", "kg"),
            Tuple.Create("microinch", "micron")
        };
        List<String> doNotSetColumns = new List<string>
        {
            "Construction Prev",
            "Function Prev",
            "Weight Range Prev",
            "Primary Material Prev"
        };

        List<String> calcsWithDynamicBehavior = new List<string>()
        {
            "Conceptual",
            "PRICE Calibrated Values",
            "Legacy - PRICE Calibrated Values",
            "PCB (Printed Circuit Board)",
            "Legacy - Calculator",
            "Operating_Specification",
            "Operating Specification",
            "EquipCalc",
            "Space Component",
            "Composite Manufacturing"
        };
        SortedList<int, TPWizard> myWizList;
        List<InputDef> myInputList;
        SortedDictionary<string, InputDef> sortedInputs;
        List<MetricDef> myMetricList;
        List<DataTypeDef> dataTypeList;
        List<Tuple<string, string, int, int>> calcInputGridMap;
        String originalWorkbookName;
        String decimalSeparator;
        bool isAPI;
        ExcelData pbsStructureData;
        String curTPVersion;
        Preferences myPrefs;

        /// <summary>
        /// Instance of "EngineBucket" that is populated when the "Brain" is created
        /// </summary>
        EngineBucket eb;

        /// <summary>
        /// Our current operation, set by the calls from EntryPoint (via Invoke or BGW)
        /// </summary>
        CurrentOperation curOp;

        #endregion

        #region Constructors

        /// <summary>
        /// CTOR is protected for Singleton pattern
        /// </summary>
        /// <param name="ineb">This is the EngineBucket returned by LIBrain.EngineBucket</param>
        /// <note>
        /// Nothing greater than 10^6 iterations, or 1 second!
        /// Nothing allowed that hits network, SQLite instantiation!
        /// </note>
        protected Brain(EngineBucket ineb)
        {
            // eb has to be assigned first, because the next line and LoadPreferences both read
            // members of the bucket.
            eb = ineb;
            eb.myTP = TPFactory.GetTP(eb.myMsg, eb.myReg, eb.myLog, "Brain.CTOR");
            LoadPreferences();
            TPProjectDirty = false;
            excelDirtyManager = new ExcelDirtyManager();
            selectionFilterList = null;
            dataTypeList = null;
            curOp = CurrentOperation.NOOP;
            // Starts as an empty snapshot, so VerifyPbsStructure has an object to test before
            // StorePbsStructure has been called.
            pbsStructureData = new ExcelData();
        }


        //###########################################
        //  This is our CTOR access provider

        /// <summary>
        /// Access provider to the Brain CTOR
        /// </summary>
        /// <param name="ineb">is the EngineBucket instance containing all primary objects</param>
        /// <returns>An instance of this Brain for the calling program to use</returns>
        public static IBrain GetBrains(EngineBucket ineb)
        {
            // Double-checked locking: the outer test skips the lock once the instance exists, and
            // the inner test stops two threads that both passed the outer test from each building
            // a Brain. On every call after the first, ineb is ignored.
            if (_instance == null)
            {
                lock (syncLock)
                {
                    if (_instance == null)
                    {
                        _instance = new Brain(ineb);
                    }
                }
            }
            return _instance;
        }

        #endregion

        /// <summary>
        /// This is just a test method to verify everything is loaded correctly
        /// </summary>
        /// <param name="x">is a test string</param>
        public void DoSomething(String x)
        {
        }

        /// <summary>
        /// Loads the preferences values from disk.
        /// Do not put anything in LoadPreferences that hits network, SQLite instantiation!
        /// </summary>
        public void LoadPreferences()
        {
            // SavePreferenceData writes this same file name in this same directory, so preferences
            // that are saved are the ones loaded here.
            String prefFile = Path.Combine(eb.myReg.GetTPAppDataDirectory(), "TPExcelSolPrefs.txt");
            myPrefs = eb.myXB.GetPreferences(prefFile);
        }

        //given a full path to a project get all versioning and learning curve status - used by project prerequisites dialog
        public string GetProjectVersionStatus(string projectPath)
        {
            // The status sits in row 2 of the first returned sheet: column 4 holds a code and
            // column 5 holds the message. A code of "0" means there is nothing to show.
            List<ExcelData> data = eb.myTP.GetProjectVersionStatus(projectPath);

            //if result is 0, then should not see a message, and we can return early, since it would be blank anyway
            if (((object[,])data[0].Data)[2, 4].ToString().Equals("0"))
                return "";
            else if (((object[,])data[0].Data)[2, 5] == null)
                return "Project version message expected, but none provided.";

            return ((object[,])data[0].Data)[2, 5].ToString();
        }

        /// <summary>
        /// Opens the given project, refreshes the input view sheets and recalculates the project if its results are dirty
        /// </summary>
        /// <param name="tpFileName">Full path of the project file</param>
        /// <returns>false if no file name was given, otherwise true</returns>
        public bool OpenTruePlanningProject(string tpFileName)
        {
            LogMsg("OpenTruePlanningProject - start");
            // Fails at once if the engine was not created, before TPFileName is touched.
            if (eb.myTP == null)
            {
                LogMsg("OpenTruePlanningProject - myTP is null - throw exception");
                throw new Exception(LRS("Err_TruePlanningObjectNotInstantiated"));
            }
            LogMsg("OpenTruePlanningProject - myTP instantiated");

            LogMsg("OpenTruePlanningProject - about to set TPFileName from Create Project");
            TPFileName = tpFileName;
            LogMsg(string.Format("OpenTruePlanningProject - Set TP filename: {0}", TPFileName));
            // A null or empty name means the file choice was cancelled, so nothing is opened and
            // the method returns false.
            if (String.IsNullOrEmpty(TPFileName))
            {
                //if the user cancels, dirty flag should remain at false
                TPProjectDirty = false;
                return false;
            }

            SendStatus($"Opening project: {TPFileName}");
            // The order is: open the project, rebuild the input view sheets, clear the PBS cells
            // while keeping their headers, and only then recalculate, and only when the engine
            // says the stored results are dirty.
            eb.myTP.OpenProject(TPFileName);
            RerunInputViewSheets();
            DeletePbsCellsLeaveHeaders();
            if (eb.myTP.IsProjectResultDirty(TPFileName))
            {
                SendStatus($"Calculating project: {TPFileName}");
                CalculateProjectInternal();
            }

            // Cleared after the recalculation as well, so the calculation done while opening does
            // not count as an unsaved change.
            TPProjectDirty = false;
            LogMsg("OpenTruePlanningProject - Project dirty flag set to false");
            LogMsg("OpenTruePlanningProject - complete");
            return true;
        }

        //////////////////////////////////////////////
        //    Methods required for IBrain
        ////////////////////////////////////////////// 


        /// <summary>
        /// Stores the PBS data for checking later
        /// </summary>
        public void StorePbsStructure()
        {
            // Subset(0, 3) trims the sheet to its leading structure columns. VerifyPbsStructure
            // applies the same trim, so the two snapshots line up cell for cell.
            ExcelData newData = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Cost Objects");
            newData.Subset(0, 3);
            pbsStructureData = newData;
        }

        /// <summary>
        /// This method returns a set of error messages when the PBS structure has changed
        /// </summary>
        public string VerifyPbsStructure()
        {
            string ret = "";
            // With no stored snapshot (never stored, or cleared by ClearPbsStructure) there is
            // nothing to compare, so an empty string means "no problems".
            if (pbsStructureData.RowCnt == 0)
                return ret;

            ExcelData newData = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Cost Objects");
            newData.Subset(0,3);
            // Size mismatches are reported first and end the check early, since comparing cell by
            // cell across arrays of different sizes would index out of range.
            if (newData.RowCnt != pbsStructureData.RowCnt)
            {
                ret += "Unexpected number of rows. Expected:" + pbsStructureData.RowCnt + " Actual:" + newData.RowCnt + ". ";
            }
            // There are 4 columns shown: Order, Level, CO Name, CO ID 
            if (newData.ColCnt != pbsStructureData.ColCnt)
            {
                ret += "Unexpected number of columns. Expected:" + pbsStructureData.ColCnt + " Actual:" + newData.ColCnt + ". ";
            }
            if (ret != "")
            {
                return ret;
            }
            bool pbsFormatMisMatch = false;
            // Row 0 is skipped. Two nulls count as a match, and a null on only one side counts as
            // a difference. The "PBS format mismatch:" heading is added once, before the first
            // differing cell. For example, a stored "Engine" at row 2, column 2 that is now
            // "Motor" adds "\nRow:2 Col:2 -- Expected Value:Engine Actual Value:Motor ".
            for (int x = 1; x < newData.RowCnt; x++)
            {
                for (int y = 0; y < newData.ColCnt; y++)
                {
                    if (newData.Data[x, y] == null)
                    {
                        if (pbsStructureData.Data[x, y] != null)
                        {
                            if (pbsFormatMisMatch == false)
                            {
                                ret += "PBS format mismatch:";
                            }
                            pbsFormatMisMatch = true;
                            ret += "\n" + "Row:" + x + " Col:" + y + " -- Expected Value:" + pbsStructureData.Data[x, y] + " Actual Value:NULL ";
                        }
                    }
                    else if (pbsStructureData.Data[x, y] == null)
                    {
                        if (pbsFormatMisMatch == false)
                        {
                            ret += "PBS format mismatch:";
                        }
                        pbsFormatMisMatch = true;
                        ret += "\n" + "Row:" + x + " Col:" + y + " -- Expected Value:NULL Actual Value:" + newData.Data[x, y] + " ";

                    }
                    else if (newData.Data[x, y].Equals(pbsStructureData.Data[x, y]) == false)
                    {
                        if (pbsFormatMisMatch == false)
                        {
                            ret += "PBS format mismatch:";
                        }
                        pbsFormatMisMatch = true;
                        ret += "\n" + "Row:" + x + " Col:" + y + " -- Expected Value:" + pbsStructureData.Data[x, y] + " Actual Value:" + newData.Data[x, y] + " ";
                    }
                }

            }
            return ret;
        }

        public void ClearPbsStructure()
        {
            // After this, VerifyPbsStructure returns an empty string until StorePbsStructure takes
            // a new snapshot.
            pbsStructureData = new ExcelData();
        }

        /// <summary>
        /// Calls FileBucket.GetTPPrjFileName(), but this call cannot go away - too many calls to change it out
        /// </summary>
        /// <returns>The project file name returned by the file bucket</returns>
        public string FileSelectDialog()
        {
            // Passes the current project's file name, without its extension, to the file bucket.
            return eb.myFB.GetTPPrjFileName(Path.GetFileNameWithoutExtension(TPFileName));
        }

        public List<ExcelData> GED()
        {
            // Returns the shared list itself, so it reflects whatever the last Excel read command
            // left there, or null.
            return myEDList;
        }

        public bool ValidPBSSheetExists()
        {
            // Issues the check-by-id command first; if it leaves myEDList null, no sheet with that
            // id is treated as existing.
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.SheetId = "Cost Objects";
            esi.Command = "ExcelCmd_CheckForSheetById";
            eb.myCmd.ExcelCmd(esi);

            if (myEDList == null)
                return false;

            ExcelData edHeaders = GetSingleSheetData("ExcelCmd_GetHeadersFromSheet", "Cost Objects");
            if (edHeaders == null || edHeaders.Data == null) return false;
            if (edHeaders.Data[0, 0] == null) return false;

            // A valid sheet has "Cost Objects" in its top-left header cell and, in header row 1,
            // the four localized fixed headings that CreateCOSheets and CreateCOSheetAllInputs
            // write, in the same order.
            if (edHeaders.Data[0, 0].ToString() != "Cost Objects")
                return false;

            if (edHeaders.Data[1, 0] == null || edHeaders.Data[1, 1] == null ||
                edHeaders.Data[1, 2] == null || edHeaders.Data[1, 3] == null)
                return false;

            if (edHeaders.Data[1, 0].ToString() != LRS("XLHeader_Order")) return false;
            if (edHeaders.Data[1, 1].ToString() != LRS("XLHeader_Level")) return false;
            if (edHeaders.Data[1, 2].ToString() != LRS("XLHeader_COName")) return false;
            if (edHeaders.Data[1, 3].ToString() != LRS("XLHeader_CostObjectType")) return false;
            return true;
        }

        /// <summary>
        /// Gets BOE report data from TP, and puts it in the "Report" tab
        /// </summary>
        /// <param name="favoriteName">Name of the report favorite</param>
        /// <param name="row">1-based row of the selected PBS element</param>
        /// <returns>The report data written to the sheet</returns>
        public object[,] CreateReportSheet(string favoriteName, int row)
        {
            LogMsg("CreateReportSheet start");
            // Cleared beforehand so that the check after the command can only pass if this command
            // filled them.
            myEDList = null;
            esiSet = false;

            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.Command = "ExcelCmd_GetDataFromSheetBySheetName";
            esi.SheetName = "PBS";
            eb.myCmd.ExcelCmd(esi);
            if (esiSet == false || myEDList == null)
            {
                throw new Exception("Sheet: PBS not found");
            }
            // The caller's row is 1-based and is turned into a 0-based index into the sheet data.
            row--;  //Excel range selection like SelectedRange.Row expects 1 based, even if they convert to 0 based within TP methods.
            object[,] edData = myEDList.First<ExcelData>().Data;
            // Indexes 0 and 1 are the two header rows, so they are rejected, as is any row past
            // the end. For example, Excel row 3 becomes index 2, the first cost object, while
            // Excel row 2 becomes 1 and is refused. A refused row returns an empty 0x0 array
            // instead of throwing.
            if (row > edData.GetUpperBound(0) || row <= 1)
            {
                SendMsg("Select a PBS Element");
                return new object[0, 0];
            }
            String CostObjectName;
            // Column 2 of the PBS sheet holds the cost object name.
            if (edData[row, 2] != null)
            {
                CostObjectName = edData[row, 2].ToString();
            }
            else
            {
                SendMsg("Cost Object Name not found in the selected row.");
                return new object[0, 0];
            }
            // The engine gets a two-item list: the cost object name first, then the report
            // favorite name.
            List<string> costObjectFavorites = new List<string>();
            costObjectFavorites.Add(CostObjectName);
            costObjectFavorites.Add(favoriteName);

            List<ExcelData> reportData = eb.myTP.GetReportData(TPFileName, costObjectFavorites);

            const string delSheet = "Report";

            // The report goes to the sheet with id "Report"; its visible name is built from
            // "Report " plus the cost object name and passed through GetExcelSheetName.
            ExcelSheetInfo esi2 = new ExcelSheetInfo(myPrefs);
            esi2.EData = reportData[0];
            esi2.SheetId = delSheet;
            esi2.SheetName = GetExcelSheetName("Report " + CostObjectName);
            esi2.FullSheetNameInfo = GetExcelSheetName("Report " + CostObjectName);
            esi2.Command = "ExcelCmd_ReformatSheetWithHeaders";
            eb.myCmd.ExcelCmd(esi2);

            // Returns the data held in esi2 after the command has run, not the raw engine result.
            return esi2.EData.Data;
        }

        public void UpdateCOSheets()
        {
            LogMsg("UpdateCOSheets start");
            if (myPrefs.selectedImpMet == null)
            {
                throw new Exception("UpdateCOSheets: list of selected inputs / metrics empty: cannot continue to process.");
            }
            int maxCounter = 0;
            // selectedImpMet is keyed by slot number; the highest key sets how many slots are
            // scanned, and keys that are missing in between are skipped.
            if (myPrefs.selectedImpMet.Count != 0)
            {
                maxCounter = Convert.ToInt32(myPrefs.selectedImpMet.Keys.Max(z => z));
            }
            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.SheetId = "Cost Objects";
            esi.SheetName = "PBS";
            for (int i = 0; i <= maxCounter; i++)
            {
                if (myPrefs.selectedImpMet.ContainsKey(i))
                {
                    // Slot i belongs at 0-based column i + 4, after the four fixed columns (Order,
                    // Level, CO Name, Type).
                    int colNum = i + 4;
                    string inputName = myPrefs.selectedImpMet[i].Name;
                    string whatType = myPrefs.selectedImpMet[i].Type;
                    if (String.IsNullOrEmpty(inputName) == false)
                    {
                        // Headers are read again for each slot, because the add and copy commands
                        // in earlier passes move columns around.
                        ExcelData edHeading = GetSingleSheetData("ExcelCmd_GetHeadersFromSheet", "Cost Objects");
                        string currentHeading = "";
                        if (colNum < edHeading.ColCnt)
                        {
                            if (edHeading.Data[0, colNum] != null && edHeading.Data[0, colNum].ToString() == "Metric")
                            {
                                // Metric headings carry a unit, which is stripped so the heading
                                // can be compared with the bare preference name.
                                currentHeading = ExcelData.RemoveUnitFromMetric(edHeading.Data[1, colNum].ToString());
                            }
                            else
                            {
                                currentHeading = edHeading.Data[1, colNum]?.ToString() ?? "";
                            }
                        }

                        // Work is needed when the slot's column is past the current header width,
                        // or when it has a heading that differs from the preference name. A slot
                        // whose in-range heading cell is null is left alone.
                        if ((colNum >= edHeading.ColCnt) || ((edHeading.Data[1, colNum] != null) && (currentHeading != inputName)))
                        {
                            // The lookups return a 0-based index and adding 1 turns it into a
                            // 1-based Excel column number, so a result of 0 is handled as "not
                            // found".
                            int foundColumn = 0;
                            if (whatType == "Unit")
                                foundColumn = edHeading.GetColNumForUnit(inputName) + 1;
                            else if (whatType == "Metric")
                                foundColumn = edHeading.GetColNumForMetric(inputName) + 1;
                            else
                                foundColumn = edHeading.GetColNumForInput(inputName) + 1;
                            // 1-based target column; for example, slot 0 gives colNum 4 and newCol
                            // 5.
                            int newCol = colNum + 1;
                            //if column does not exist in sheet, add it
                            if (foundColumn == 0)
                            {
                                // The command arguments are joined with "~!~": the target column,
                                // the name and the type.
                                esi.CmdData = newCol + "~!~" + inputName + "~!~" + whatType;
                                esi.Command = "ExcelCmd_AddColumn";
                                eb.myCmd.ExcelCmd(esi);
                            }
                            else //if column exists, copy in place
                            {
                                // Copies the existing column at foundColumn into position newCol,
                                // both 1-based.
                                esi.CmdData = foundColumn + "~!~" + newCol;
                                esi.Command = "ExcelCmd_CopyAndInsertColumn";
                                eb.myCmd.ExcelCmd(esi);
                            }
                        }
                    }
                }
            }
            // Remove columns that are no longer needed
            ExcelData newHeading = GetSingleSheetData("ExcelCmd_GetHeadersFromSheet", "Cost Objects");
            // Starts at column 4 so the fixed structure columns are never deleted.
            for (int i = 4; i < newHeading.ColCnt; i++)
            {
                if (newHeading.Data[1, i] != null)
                {
                    string name;
                    string type = "";
                    // evaluate if input or metric
                    if (newHeading.Data[0, i] == null || newHeading.Data[0, i].ToString() == "")
                    {
                        type = "Input";
                        name = newHeading.Data[1, i].ToString();
                    }
                    else
                    {
                        type = newHeading.Data[0, i].ToString();
                        name = ExcelData.RemoveUnitFromMetric(newHeading.Data[1, i].ToString());
                    }
                    // is this heading still in the prefs? if not, delete
                    if (myPrefs.selectedImpMet.Where(z => z.Value.Name == name && z.Value.Type == type).Count() == 0)
                    {
                        // i is 0-based, and the delete command takes a 1-based column.
                        esi.CmdData = Convert.ToString(i + 1);
                        esi.Command = "ExcelCmd_DeleteColumn";
                        eb.myCmd.ExcelCmd(esi);
                        // Deleting shifts the later columns left, so the headers are read again
                        // and the same index is tested again.
                        newHeading = GetSingleSheetData("ExcelCmd_GetHeadersFromSheet", "Cost Objects"); // re-sync
                        i--; // since the column was deleted, test the same column number again.
                    }
                }
            }
            LogMsg("UpdateCOSheets end");
        }

        public void CreateCOSheets()
        {
            LogMsg("CreateCOSheets start");
            if (myPrefs.selectedImpMet == null)
            {
                throw new Exception("CreateCOSheets: list of selected inputs / metrics empty: cannot continue to process.");
            }
            int col = 0;
            int curRow = 0;
            int headerRow = 1;
            int rowHeaderRows = 2;
            int maxCounter = 0;
            if (myPrefs.selectedImpMet.Count != 0)
            {
                maxCounter = Convert.ToInt32(myPrefs.selectedImpMet.Keys.Max(z => z));
            }
            // One column per slot from 0 to the highest key, after the four fixed columns. For
            // example, keys {0, 2, 5} give 4 + 5 + 1 = 10 columns, with slots 1, 3 and 4 left
            // blank.
            int totalColumnCount = 4 + maxCounter + 1;
            ExcelData newHeader = new ExcelData();
            newHeader.SetDataSize(rowHeaderRows, totalColumnCount);
            // Row 0 carries the sheet title in column 0 and, above each metric or unit column, its
            // type. Input columns leave row 0 empty, which UpdateCOSheets reads as "Input".
            newHeader.SetCell(curRow, col, "Cost Objects");
            col = 0;
            newHeader.SetCell(headerRow, col++, LRS("XLHeader_Order"));
            newHeader.SetCell(headerRow, col++, LRS("XLHeader_Level"));
            newHeader.SetCell(headerRow, col++, LRS("XLHeader_COName"));
            newHeader.SetCell(headerRow, col++, LRS("XLHeader_CostObjectType"));
            for (int i = 0; i <= maxCounter; i++)
            {
                if (myPrefs.selectedImpMet.ContainsKey(i))
                {
                    int colNum = i + 4;
                    string inputName = myPrefs.selectedImpMet[i].Name;
                    String whatType = myPrefs.selectedImpMet[i].Type;
                    if (String.IsNullOrEmpty((myPrefs.selectedImpMet[i].Name)) == false)
                    {
                        if (whatType == "Metric")
                        {
                            newHeader.SetCell(curRow, colNum, "Metric");
                        }
                        else if (whatType == "Unit")
                        {
                            newHeader.SetCell(curRow, colNum, "Unit");
                        }
                        newHeader.SetCell(headerRow, colNum, inputName);
                    }
                }
            }

            // This is used as the sheet id; the visible sheet name is "PBS".
            const string sheetName = "Cost Objects";

            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.EData = newHeader;
            esi.SheetId = sheetName;
            esi.SheetName = "PBS";
            esi.FullSheetNameInfo = "PBS";
            esi.Command = "ExcelCmd_ReformatSheetWithHeaders";
            eb.myCmd.ExcelCmd(esi);
            LogMsg("CreateCOSheets end");
        }

        public void CreateCOSheetAllInputs()
        {
            LogMsg("CreateCOSheetAllInputs start");
            if (eb.myTP == null)
            {
                LogMsg("CreateCOSheetAllInputs - myTP is null - throw exception");
                throw new Exception(LRS("Err_TruePlanningObjectNotInstantiated"));
            }
            LogMsg("CreateCOSheetAllInputs - myTP instantiated");
            // Without an open project the method simply returns without building anything.
            if (String.IsNullOrEmpty(TPFileName))
            {
                return;
            }
            LogMsg("CreateCOSheetAllInputs Get input/metric data");
            List<ExcelData> edInp = eb.myTP.GetAllProjectInputHeaders(TPFileName);
            List<ExcelData> edMet = eb.myTP.GetAllProjectMetricHeaders(TPFileName);

            // Drops from the input headers any inputs that GetInputData does not list.
            RemoveInputsNotDisplayed(edInp.First<ExcelData>(), GetInputData());

            // Remove the leading cost object columns from the metric headers
            edMet.First().RemoveColumns(new List<int>() { 0, 1, 2, 3 });

            LogMsg("CreateCOSheetAllInputs Process input/metric data");
            int col = 0;
            int curRow = 0;
            int headerRow = 1;
            ExcelData newHeader = new ExcelData();
            newHeader.RowCnt = edInp.First<ExcelData>().RowCnt;
            newHeader.ColCnt = edInp.First<ExcelData>().ColCnt;
            newHeader.Data = edInp.First<ExcelData>().Data;
            newHeader.SetCell(curRow, col, "Cost Objects");
            // Columns 3 and 4 are swapped before the fixed headings are written, so the heading
            // written at column 3 lands on the swapped column.
            newHeader.FlipTwoColumns(3, 4);
            col = 0;
            newHeader.SetCell(headerRow, col++, LRS("XLHeader_Order"));
            newHeader.SetCell(headerRow, col++, LRS("XLHeader_Level"));
            newHeader.SetCell(headerRow, col++, LRS("XLHeader_COName"));
            newHeader.SetCell(headerRow, col++, LRS("XLHeader_CostObjectType"));

            // The metric columns are added after the input columns.
            newHeader.AppendEData(edMet.First<ExcelData>());

            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.EData = newHeader;
            esi.SheetId = "Cost Objects";
            esi.SheetName = "PBS";
            esi.FullSheetNameInfo = "PBS";
            esi.Command = "ExcelCmd_ReformatSheetWithHeaders";
            eb.myCmd.ExcelCmd(esi);
            LogMsg("CreateCOSheetAllInputs end");
        }

        public void FillExcelFromProject(bool fillCalculators, bool canSetRunToYes)
        {
            if (eb.myTP == null || String.IsNullOrEmpty(TPFileName))
            {
                SendMsg(LRS("Err_TruePlanningProjectNotOpen"));
                return;
            }

            // Stays on for every fill step and is switched off only after the last one.
            excelDirtyManager.SetIgnoreCalcRowChanges(true);

            // The PBS sheet is filled first, followed by the other sheets; calculators are filled
            // only when the caller asks for them.
            FillPBSSheetInternal();
            FillTemporalCOs();
            FillWorksheetSets();
            FillAttributes();
            FillNotes();
            
            if(fillCalculators)
                FillCalculators(false, canSetRunToYes);
            
            FillEscalations();
            FillProjectPropertyData();
            FillUncertaintyData();
            FillActivityData();
            FillResourceData();
            excelDirtyManager.SetIgnoreCalcRowChanges(false);
        }

        /// <summary>
        /// This method is called from the Preferences dialog OK- click, so we will fill in
        /// data if we are on, otherwise do not bother
        /// </summary>
        public void FillProjectPropertiesIfNeeded()
        {
            // Project properties are refilled only when that preference is turned on.
            if (myPrefs.ProjectProperties)
            {
                FillProjectPropertyData();
            }
        }

        public void FillExcelFromPreferences()
        {
            if (eb.myTP == null || String.IsNullOrEmpty(TPFileName))
            {
                SendMsg(LRS("Err_TruePlanningProjectNotOpen"));
                return;
            }

            // Unlike FillExcelFromProject, this refills only the sections enabled in the
            // preferences and does not touch the PBS, temporal cost object or calculator sheets.
            excelDirtyManager.SetIgnoreCalcRowChanges(true);

            if (myPrefs.ProjectProperties)
            {
                FillProjectPropertyData();
            }

            if (myPrefs.WorksheetSets)
            {
                FillWorksheetSets();
            }

            if (myPrefs.Escalations)
            {
                FillEscalations();
            }

            if (myPrefs.RiskResults)
            {
                FillUncertaintyData();
            }

            if (myPrefs.Attributes)
            {
                FillAttributes();
            }

            if (myPrefs.Activities)
            {
                FillActivityData();
            }

            if (myPrefs.Resources)
            {
                FillResourceData();
            }

            if (myPrefs.Notes)
            {
                FillNotes();
            }
            excelDirtyManager.SetIgnoreCalcRowChanges(false);
        }
        
        public void SavePreferenceData()
        {
            // The preferences are serialized to XML and written to the same file that
            // LoadPreferences reads.
            String pref = myPrefs.GetPreferencesAsXml();

            String path = eb.myFB.CombinePath(eb.myReg.GetTPAppDataDirectory(), "TPExcelSolPrefs.txt");
            eb.myFB.WriteOutStringToFile(path, pref, false);
        }
        
        /// <summary>
        /// Performs a 'Findings' query against the project model and writes the result to a new worksheet.
        /// </summary>
        public void FindingsFullLoad()
        {
            Stopwatch stop_watch = new Stopwatch();
            stop_watch.Start();

            SendStatus($"Generate Import Sheet: Loading Inputs");
            // The stopwatch is timed in two phases, the engine pull and the Excel push, and both
            // times are reported in the final status message.
            List<ExcelData> findingsEDList = eb.myTP.GetFindingSheetData(TPFileName, myPrefs.ActResFindingsImportMultiplier);
            stop_watch.Stop();

            double findingsPullSeconds = stop_watch.Elapsed.TotalSeconds;
            stop_watch.Reset();
            stop_watch.Start();

            // Push data to a brand new worksheet every single time.
            string workSheetName;
            // Fills myEDList with information on every sheet, so SuggestedWorksheetName can build
            // a new sheet name from "Cost Objects"; the list is cleared right afterwards.
            GetMultipleSheetsData("ExcelCmd_GetAllSheetInfo", string.Empty);
            workSheetName = SuggestedWorksheetName(myEDList, "Cost Objects");
            myEDList = null;

            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.EData = findingsEDList.First();
            esi.Command = "ExcelCmd_FillSheetWithDataNoFormattingClear";
            // The sheet id is empty, so the command targets the sheet by its new name.
            esi.SheetId = string.Empty;
            esi.SheetName = workSheetName;

            eb.myCmd.ExcelCmd(esi);

            // activate (select) the sheet that was just modified.
            SelectSheetByName(workSheetName);

            stop_watch.Stop();

            double excelPushSeconds = stop_watch.Elapsed.TotalSeconds;

            SendStatus($"Generate Import Sheet: Execution Times: Pull Data: {findingsPullSeconds} - Push to Excel: {excelPushSeconds}");
        }

        /// <summary>
        /// Performs an 'Input Diff' query against the project model and writes the result to a new worksheet.
        /// </summary>
        public void InputDiff()
        {
            SendStatus("Getting Input Diff Data");

            // Only the first returned sheet is used.
            ExcelData inputDiffEDList = eb.myTP.GetInputDiff(TPFileName).First();

            // Row 0 is overwritten with eight fixed column titles, so the engine result is
            // expected to have at least eight columns.
            inputDiffEDList.Data[0, 0] = "Cost Object Name";
            inputDiffEDList.Data[0, 1] = "Input Name";
            inputDiffEDList.Data[0, 2] = "Default Value";
            inputDiffEDList.Data[0, 3] = "Default Units";
            inputDiffEDList.Data[0, 4] = "Value";
            inputDiffEDList.Data[0, 5] = "Units";
            inputDiffEDList.Data[0, 6] = "Category";
            inputDiffEDList.Data[0, 7] = "Notes";

            // Push data to a brand new worksheet every single time.
            string workSheetName;
            // Same pattern as FindingsFullLoad: read every sheet's info, build a new name from
            // "Input Diff", then clear the shared list.
            GetMultipleSheetsData("ExcelCmd_GetAllSheetInfo", string.Empty);
            workSheetName = SuggestedWorksheetName(myEDList, "Input Diff");
            myEDList = null;

            ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
            esi.EData = inputDiffEDList;
            esi.Command = "ExcelCmd_FillSheetWithDataNoFormattingClear";
            esi.SheetId = string.Empty;
            esi.SheetName = workSheetName;

            eb.myCmd.ExcelCmd(esi);

            // activate (select) the sheet that was just modified.
            SelectSheetByName(workSheetName);

            SendStatus("Input Diff: Complete");
        }

        public List<CatalogDef> GetCatalogTreeOfTemporals(bool sortAlpha)
        {
            List<CatalogDef> flatList = new List<CatalogDef>();
            // Get temporal COs and group them by their family names
            foreach (CostObjectDef cd in GetCOsWithTemporalInputs())
            {
                if (sortAlpha)
                {
                    cd.SortInputsMetricsByName();
                }
                else
                {
                    cd.SortInputsMetricsByDisplayOrder();
                }
                // Cost objects with no family name are left out of the tree; the others are added
                // to an existing family node with the same name or to a new one.
                if (!String.IsNullOrEmpty(cd.FamilyName))
                {
                    IEnumerable<CatalogDef> result = flatList.Where(z => z.Name == cd.FamilyName);
                    if (result.Count() == 0)
                    {
                        CatalogDef parent = new CatalogDef()
                        {
                            Name = cd.FamilyName,
                        };
                        parent.myCOs.Add(cd);
                        flatList.Add(parent);
                    }
                    else
                    {
                        CatalogDef casd = (CatalogDef)result.First();
                        if (casd != null)
                        {
                            casd.myCOs.Add(cd);
                        }
                    }
                }
            }
            // Loading the families into a sorted dictionary returns them ordered by name; the key
            // check skips a repeated name instead of throwing.
            SortedDictionary<string, CatalogDef> sd = new SortedDictionary<string, CatalogDef>();
            foreach (CatalogDef cd in flatList)
            {
                if (!sd.ContainsKey(cd.Name))
                {
                    sd.Add(cd.Name, cd);
                }
            }
            return sd.Values.ToList();
        }
    }
}

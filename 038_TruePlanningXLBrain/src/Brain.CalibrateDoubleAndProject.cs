/*
 * Runs a two-input calibration of cost objects against a target output and writes the results back
 * to Excel, then offers helpers for resources, preferences, selection-value conversion, project
 * creation and global escalation sets. CalibrateDouble validates the fixed column layout of the
 * "Cost Objects" sheet and recalculates the project. It then reads the calibration settings from
 * row 1 and packs every row that has a target value into a table of TPTuples for eb.myTP. It then
 * runs the calibrations one or more times, writing inputs, status and output values back column by
 * column. LRS expects eb.myCmd.GetResource to fill the shared ResourceValue field during the call;
 * SetResourceValue is the setter for it. CreateTruePlanningProject and the escalation methods
 * treat any returned message without "SUCCESS" in any letter case as a failure and throw.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TruePlanningXLDomain;
using System.IO;

namespace TruePlanningXLBrain
{
    #region Brain Class

    public partial class Brain : IBrain
    {
        /// <summary>
        /// Calibrates two inputs (A and B) of each selected cost object so that one output reaches
        /// a per-row target value. The order is fixed: preferences, project check, header layout,
        /// recalculation, settings from row 1, row selection, sending the calibration table, then
        /// one or more run-and-write passes. It returns quietly when no project file is set; every
        /// other setup problem throws before anything is written to the sheet. worksheetSetsChanged
        /// is only passed on to CalculateProject.
        /// </summary>
        public void CalibrateDouble(bool worksheetSetsChanged = true)
        {
            //Main Requirement; Calibration of CO using another CO
            //1. Use Excel data to figure out what we need to do - pick calibration CO, target CO(s), and target outputs
            // and run the calibration            

            LogMsg("CalibrateDouble - Start");

            // Preferences are loaded first so that CalibrationApplyCalibrations and
            // CalibrationCO_A, read further down, reflect the current settings.
            LoadPreferences();

            // With no project file there is nothing to calibrate, so this exits without a status
            // message or an exception.
            if (string.IsNullOrEmpty(TPFileName))
            {
                return;
            }

            if (eb.myTP == null)
            {
                LogMsg("CalibrateDouble - myTP is null - throw exception");
                throw new Exception(LRS("Err_TruePlanningObjectNotInstantiated"));
            }

            LogMsg("CalibrateDouble - myTP instantiated");

            // Resets the shared esiSet flag before any sheet command below is issued.
            esiSet = false;

            // This read returns headers only; it is used to check the layout and find column
            // indexes, which stay valid for the full data read further down.
            ExcelData excelData = GetSingleSheetData("ExcelCmd_GetHeadersFromSheet", "Cost Objects");

            if (excelData == null || excelData.Data == null)
            {
                LogMsg("CalibrateDouble - Error getting headers");
                throw new Exception("Call to get headers failed to return data");
            }

            LogMsg("CalibrateDouble - Obtained header data");

            string headOrder = LRS("XLHeader_Order");
            string headLevel = LRS("XLHeader_Level");
            string headCOType = LRS("XLHeader_CostObjectType");
            string headCOName = LRS("XLHeader_COName");

            // The first four columns must be exactly Order (0), Level (1), CO name (2) and CO type
            // (3). The row loop below reads column 3 directly, so it depends on this check.
            if (excelData.GetColNumForInput(headOrder) != 0 || excelData.GetColNumForInput(headLevel) != 1 || excelData.GetColNumForInput(headCOName) != 2 || excelData.GetColNumForInput(headCOType) != 3)
            {
                LogMsg(string.Format("CalibrateDouble - {0}", LRS("Err_RequiredInputColumnsNotFound")));
                throw new Exception(LRS("Err_RequiredInputColumnsNotFound"));
            }

            // 2. Based on CO calibration to drive, run the calibration updating Excel as appropriate (periodically, not silently at end)

            // 2a) Get selected Calibration header information
            int colNumCalibrate = excelData.GetColNumForCalibration("Calibration Value");
            // Each calibration column is found by its fixed header text. A missing header gives a
            // negative index, which the check below turns into an exception before any calculation
            // runs.
            int colNumCalibTol = excelData.GetColNumForCalibration("Calibration Tolerance");
            int colNumCalibTries = excelData.GetColNumForCalibration("Calibration Max Tries");
            int colNumCalibInputA = excelData.GetColNumForCalibration("Calibration Input A");
            int colNumCalibInputB = excelData.GetColNumForCalibration("Calibration Input B");
            int colNumCalibMetric = excelData.GetColNumForCalibration("Calibration Target");
            int colNumCalibResults = excelData.GetColNumForCalibration("Calibration Results");

            // These three columns label each selected row; the Order value is what gets sent as
            // both the input and the output cost object of that row's calibration.
            int colCOName = excelData.GetColNumForInput(headCOName);
            int colCOOrder = excelData.GetColNumForInput(headOrder);
            int colCOLevel = excelData.GetColNumForInput(headLevel);

            if (colNumCalibTol < 0 || colNumCalibTries < 0 || colNumCalibInputA < 0 || colNumCalibMetric < 0 || colNumCalibResults < 0 || colNumCalibrate < 0 || colNumCalibInputB < 0)
            {
                LogMsg("CalibrateDouble - Required headers not found, cannot calibrate");
                throw new Exception(LRS("Err_NoCalibrationHeaders"));
            }

            LogMsg("CalibrateDouble - Calculate Project start");
            // The project is recalculated before the settings and targets are read, so the
            // calibration starts from current results.
            CalculateProject(false, false, worksheetSetsChanged);
            LogMsg("RunCalibration - Calculate Project complete");

            SendStatus("Calibration: calculation complete - getting data");

            // Now, re-get the data
            excelData = GetSingleSheetData("ExcelCmd_GetHeadersFromSheet", "Cost Objects");

            if (excelData == null || excelData.Data == null)
            {
                LogMsg("RunCalibration - Error getting headers");
                throw new Exception("Call to get headers failed to return data");
            }

            // The tolerance, tries and both input names are taken only from row 1 of their columns
            // and apply to every calibration row. CO2D, CO2I and CO2S convert the raw cell
            // objects.
            double defaultCalibTolerance = CO2D(excelData.GetCell(1, colNumCalibTol));
            int defaultCalibTries = CO2I(excelData.GetCell(1, colNumCalibTries));
            string calibInput = CO2S(excelData.GetCell(1, colNumCalibInputA));
            string calibInputB = CO2S(excelData.GetCell(1, colNumCalibInputB));

            // Both input names are required; the log names the two headers, while the user sees
            // the localized message.
            if (string.IsNullOrEmpty(calibInput) || string.IsNullOrEmpty(calibInputB))
            {
                string temp = string.Format("Calibration cannot be run because the required input name is not supplied under the header A: {0} or B: {1}. Please supply a valid input name below this header.", "Calibration Input A", "Calibration Input B");
                LogMsg(temp);
                throw new Exception(LRS("Err_SetupCalibrationInPreferences"));
            }

            // We need to make sure the Calibration union has been selected.
            List<string> inputList = new List<string> { calibInput, calibInputB, "Operating Specification", "Weight of Structure", "Weight of Electronics" };

            // The result maps sheet column number to input name for those names in the list that
            // have a column. Keys are columns, so a name can only be tested with ContainsValue.
            SortedDictionary<int, string> inputsColNums = excelData.GetColNumForInputsInverted(inputList);

            if (!inputsColNums.ContainsValue(calibInput))
            {
                throw new Exception(LRS("Err_Calibration_CalibrationInputNotSelected"));
            }

            // Because the dictionary is sorted by column, FirstOrDefault returns the leftmost
            // column whose header equals the input A name. This column is later used to write
            // calibrated values to the PBS sheet.
            int colCalibInput = Convert.ToInt32(inputsColNums.FirstOrDefault(z => z.Value == calibInput).Key);

            if (!inputsColNums.ContainsValue(calibInputB))
            {
                throw new Exception(LRS("Err_Calibration_CalibrationInputNotSelected"));
            }


            // Found the same way as input A, after its own presence check.
            int colCalibInputB = Convert.ToInt32(inputsColNums.FirstOrDefault(z => z.Value == calibInputB).Key);

            // Row 1 of the Calibration Target column holds the output name being targeted. The
            // rows below it in that same column hold each row's target value, which the selection
            // loop reads.
            string metric = CO2S(excelData.GetCell(1, colNumCalibMetric));
            if (string.IsNullOrEmpty(metric))
            {
                throw new Exception(LRS("Err_Calibration_CalibrationMetricNotSelected"));
            }


            List<string> outputsList = new List<string> { metric };

            SendStatus("Calibration: calculation complete - getting definition data");
            // Refreshes input data before the full sheet read that follows.
            GetInputData();

            // Full data read. From here on, row indexes of this data are the keys that tie each
            // calibration to its sheet row, including through the "Calibration N" names sent to
            // eb.myTP.
            excelData = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Cost Objects");

            if (excelData == null || excelData.Data == null)
            {
                LogMsg("RunCalibration - Excel data not retrieved from Worksheet");
                throw new Exception(@"Excel data not retrieved from Worksheet");
            }


            //Status and Info start here, write out that we're beginning...
            TruePlanningXLDomain.ExcelSheetInfo esiLocal = new TruePlanningXLDomain.ExcelSheetInfo(myPrefs);

            // Each column write sends a one-column ExcelData block with CmdData "0;column;rows",
            // where the last field equals the block's row size.
            esiLocal.SheetId = "Cost Objects";
            esiLocal.Command = "ExcelCmd_UpdateSingleColumn";

            // The start-up blocks span the whole sheet height, but only header row 0 and row 1 are
            // filled: input names for A and B, and "Calibration Started" for the results column.
            int colUpStart = excelData.RowCnt;

            ExcelData writeExcelData = new ExcelData();
            ExcelData writeExcelData2 = new ExcelData();
            ExcelData writeExcelDataCalibResults = new ExcelData();

            writeExcelData.SetDataSize(colUpStart, 1);
            writeExcelData2.SetDataSize(colUpStart, 1);
            writeExcelDataCalibResults.SetDataSize(colUpStart, 1);

            writeExcelData.SetCell(0, 0, "Calibration Input A");
            writeExcelData.SetCell(1, 0, calibInput);
            writeExcelData2.SetCell(0, 0, "Calibration Input B");
            writeExcelData2.SetCell(1, 0, calibInputB);
            writeExcelDataCalibResults.SetCell(0, 0, "Calibration Results");
            writeExcelDataCalibResults.SetCell(1, 0, "Calibration Started");

            esiLocal.EData = writeExcelData;

            string edInfo = string.Format("{0};{1};{2}", 0, colNumCalibInputA, colUpStart);

            esiLocal.CmdData = edInfo;

            // The same esiLocal is reused for three writes, with only EData and CmdData swapped
            // between calls.
            eb.myCmd.ExcelCmd(esiLocal);

            esiLocal.EData = writeExcelData2;

            edInfo = string.Format("{0};{1};{2}", 0, colNumCalibInputB, colUpStart);

            esiLocal.CmdData = edInfo;

            eb.myCmd.ExcelCmd(esiLocal);


            esiLocal.EData = writeExcelDataCalibResults;

            edInfo = string.Format("{0};{1};{2}", 0, colNumCalibResults, colUpStart);

            esiLocal.CmdData = edInfo;

            eb.myCmd.ExcelCmd(esiLocal);


            SendStatus("Calibration: calculation complete - processing PBS");

            // Gather the Calibration rows that are selected

            List<int> calibrationRowsToRun = new List<int>();

            List<string> calibCONamesToRun = new List<string>();
            List<string> calibCONamesToRunPkg = new List<string>();
            List<string> calibCONamesToRunPackText = new List<string>();

            SortedDictionary<int, double> calibValues = new SortedDictionary<int, double>();
            SortedDictionary<int, double> teCalibInputA = new SortedDictionary<int, double>();
            SortedDictionary<int, double> teCalibInputB = new SortedDictionary<int, double>();
            SortedDictionary<int, string> calibCompletes = new SortedDictionary<int, string>();
            SortedDictionary<int, double> calibOutputVals = new SortedDictionary<int, double>();
            SortedDictionary<int, int> calibTries = new SortedDictionary<int, int>();

            // A row is selected when IOaD finds a value in its target cell. Selected rows keep
            // sheet order, so calibrationRowsToRun is ascending.
            for (int xlrow = 0; xlrow < excelData.RowCnt; xlrow++)
            {
                object calibValue = excelData.GetCell(xlrow, colNumCalibMetric);

                // If this is an Calibration row, there will be something there..an input value
                if (IOaD(calibValue))
                {
                    // Collect the data
                    // if the XL row is already in our list, no need to calibrate it anymore
                    if (!calibrationRowsToRun.Contains(xlrow))
                    {
                        // The three name lists get exactly one entry for each selected row, so
                        // index i in every list refers to calibrationRowsToRun[i].
                        calibrationRowsToRun.Add(xlrow);

                        // If there is an actual CO name, capture it so we no longer need to rely on it being in the same order as in the Cost Object array.

                        if (excelData.GetCell(xlrow, 3) != null)
                        {
                            // When the CO type cell is filled, the order, name and level cells are
                            // read with ToString, so they are expected to be non-null as well.
                            calibCONamesToRunPkg.Add(excelData.GetCell(xlrow, colCOOrder).ToString());
                            calibCONamesToRun.Add(excelData.GetCell(xlrow, colCOName).ToString());
                            calibCONamesToRunPackText.Add(excelData.GetCell(xlrow, colCOLevel).ToString());
                        }
                        else
                        {
                            // Without a CO type, the order and level go through CO2S and the name
                            // is a fixed placeholder, keeping the lists aligned.
                            calibCONamesToRunPkg.Add(CO2S(excelData.GetCell(xlrow, colCOOrder)));
                            calibCONamesToRun.Add("CO name not found");
                            calibCONamesToRunPackText.Add(CO2S(excelData.GetCell(xlrow, colCOLevel)));
                        }
                    }
                }
            }

            // Fresh collections for the run. calibTries is not recreated, so it keeps summing
            // tries across all passes of the loop below.
            calibValues = new SortedDictionary<int, double>();
            teCalibInputA = new SortedDictionary<int, double>();
            teCalibInputB = new SortedDictionary<int, double>();
            calibCompletes = new SortedDictionary<int, string>();
            calibOutputVals = new SortedDictionary<int, double>();

            // Convert the data to XLProperties (CalibId, Calibration Value)
            foreach (int rowCounter in calibrationRowsToRun)
            {
                // Each target value is stored under its sheet row so it can be looked up when
                // building the table.
                double xlrowEV = CO2D(excelData.GetCell(rowCounter, colNumCalibMetric));

                calibValues.Add(rowCounter, xlrowEV);

            }

            // The Target names

            List<string> ExcelCalibInputData = new List<string>(){
                "Name",
                "InputCostObject",
                "InputName",
                "OutputCostObject",
                "OutputName",
                "Tolerance",
                "Iterations",
                "DoubleCalibration",
                "TargetValue"
            };

            // Builds a grid of TPTuples: row 0 holds the nine column names above, and rows 1
            // onward hold one calibration each.
            List<TPTuple> calibCmdData = new List<TPTuple>();

            for (int colcounter = 0; colcounter < ExcelCalibInputData.Count; colcounter++)
            {
                TPTuple curTuple = new TPTuple { Row = 0, Column = colcounter, Value = ExcelCalibInputData[colcounter] };
                calibCmdData.Add(curTuple);
            }

            // Table rows are 1-based, so each selected row is read at index rowCounter-1. For
            // example, with sheet rows 5 and 9 selected, table row 1 is "Calibration 5" and row 2
            // is "Calibration 9", each with its own target value.
            for (int rowCounter = 1; rowCounter <= calibrationRowsToRun.Count; rowCounter++)
            {
                TPTuple curTuple = new TPTuple { Row = rowCounter, Column = 0, Value = "Calibration " + calibrationRowsToRun[rowCounter-1].ToString() };
                calibCmdData.Add(curTuple);

                // The Order value is used as both the input and the output cost object, so each
                // row calibrates its own cost object's inputs against its own output.
                curTuple = new TPTuple { Row = rowCounter, Column = 1, Value = calibCONamesToRunPkg[rowCounter-1] };
                calibCmdData.Add(curTuple);
                curTuple = new TPTuple { Row = rowCounter, Column = 2, Value = calibInput };
                calibCmdData.Add(curTuple);
                curTuple = new TPTuple { Row = rowCounter, Column = 3, Value = calibCONamesToRunPkg[rowCounter - 1] };
                calibCmdData.Add(curTuple);
                curTuple = new TPTuple { Row = rowCounter, Column = 4, Value = metric };
                calibCmdData.Add(curTuple);
                curTuple = new TPTuple { Row = rowCounter, Column = 5, Value = defaultCalibTolerance };
                calibCmdData.Add(curTuple);
                curTuple = new TPTuple { Row = rowCounter, Column = 6, Value = defaultCalibTries };
                calibCmdData.Add(curTuple);
                // "1" goes into the DoubleCalibration column for every row; tolerance and
                // iterations are the shared row-1 settings.
                curTuple = new TPTuple { Row = rowCounter, Column = 7, Value = "1" };
                calibCmdData.Add(curTuple);
                curTuple = new TPTuple { Row = rowCounter, Column = 8, Value = calibValues[calibrationRowsToRun[rowCounter - 1]] };
                calibCmdData.Add(curTuple);
            }

            // The table must be loaded into eb.myTP before RunCalibrations is called.
            eb.myTP.UpdateCalibrationData(calibCmdData, "CmdUpdateCalibrationData");

            // At 0 the do-while runs exactly once. Only when calibrations are applied and CO_A is
            // the assembly type does it run once per distinct level value. For example, levels
            // "1","2","2" give 2 passes.
            int calibIterations = 0;

            if (myPrefs.CalibrationApplyCalibrations && myPrefs.CalibrationCO_A == LRS("CO_Assembly"))
            {
                // Get the unique count of package numbers.  This tells us how many times we should attempt to run individual calibration package groups
                calibIterations = calibCONamesToRunPackText.Distinct().Count();
            }

            do
            {
                SendStatus("Calibration: calibrating values");
                // An empty result ends the method at once, skipping the write-back, any remaining
                // passes and the final status.
                List<ExcelData> calibratedData = eb.myTP.RunCalibrations(TPFileName);

                if (calibratedData.Count == 0)
                {
                    return;
                }

                // Only the first returned block is read. Its columns are found by name, and only
                // CalibratedInputB is allowed to be missing (-1).
                ExcelData calibratedXL = calibratedData[0];

                int calibratedIndex = calibratedXL.GetColNumForInput("Name");
                int calibratedInputA = calibratedXL.GetColNumForInput("CalibratedInputA");
                int calibratedInputB = calibratedXL.GetColNumForInput("CalibratedInputB");
                int calibratedResult = calibratedXL.GetColNumForInput("CalibrationOutputValue");
                int calibStatus = calibratedXL.GetColNumForInput("StatusDescription");
                int calibTriesRow = calibratedXL.GetColNumForInput("LastIteration");

                // Result rows are read from row 2 onward, and only those whose Name contains
                // "Calibration" are used.
                for (int rowCounter = 2; rowCounter < calibratedXL.RowCnt; rowCounter++)
                {
                    string name1 = calibratedXL.GetCell(rowCounter, calibratedIndex).ToString();

                    if (name1.Contains("Calibration"))
                    {
                        // Recovers the sheet row from the name: "Calibration 9" splits into "9",
                        // which parses to 9. A failed parse leaves 0.
                        string calibIndex = name1.Split(' ')[1];
                        string calInputA = calibratedXL.GetCell(rowCounter, calibratedInputA).ToString();
                        string calInputB = "";

                        if (calibratedInputB != -1)
                        {
                            calInputB = calibratedXL.GetCell(rowCounter, calibratedInputB).ToString();
                        }

                        string calResult = calibratedXL.GetCell(rowCounter, calibratedResult).ToString();
                        string calcTriesCount = calibratedXL.GetCell(rowCounter, calibTriesRow).ToString();

                        int calcTriesCountI = 0;
                        int.TryParse(calcTriesCount, out calcTriesCountI);

                        int calIndexI = 0;
                        int.TryParse(calibIndex, out calIndexI);

                        // Tries are summed per sheet row over all passes. For example, 3 tries
                        // then 2 with a limit of 10 give "Try: 5/10" in the status text.
                        if (calibTries.ContainsKey(calIndexI))
                        {
                            calibTries[calIndexI] += calcTriesCountI;
                        }
                        else
                        {
                            calibTries.Add(calIndexI, calcTriesCountI);
                        }

                        string calStatus = calibratedXL.GetCell(rowCounter, calibStatus).ToString() + " Try: " + calibTries[calIndexI].ToString() + "/" + defaultCalibTries;

                        double dcalInputA = 0.0;
                        double dcalInputB = 0.0;
                        double dcalResult = 0.0;

                        // Values that do not parse stay 0.0. A zero input A also keeps that row
                        // out of the PBS update below.
                        double.TryParse(calInputA, out dcalInputA);
                        double.TryParse(calInputB, out dcalInputB);
                        double.TryParse(calResult, out dcalResult);

                        // Add throws if one result set names the same sheet row twice. The clears
                        // at the end of each pass let the next pass reuse the same keys.
                        teCalibInputA.Add(calIndexI, dcalInputA);
                        teCalibInputB.Add(calIndexI, dcalInputB);

                        calibOutputVals.Add(calIndexI, dcalResult);
                        calibCompletes.Add(calIndexI, calStatus);
                    }
                }

                esiLocal = new TruePlanningXLDomain.ExcelSheetInfo(myPrefs);

                esiLocal.SheetId = "Cost Objects";
                esiLocal.Command = "ExcelCmd_UpdateSingleColumn";

                // Get the max row number, need +1
                if (teCalibInputA.Count > 0)
                {
                    // SortedDictionary.Last gives the highest sheet row, so blocks are sized one
                    // past it. For example, rows 5 and 9 give 10 rows so that index 9 fits. With
                    // no results only rows 0 and 1 are written.
                    colUpStart = teCalibInputA.Last().Key + 1;
                }
                else
                {
                    colUpStart = 2;
                }

                writeExcelData = new ExcelData();
                writeExcelData2 = new ExcelData();
                writeExcelDataCalibResults = new ExcelData();

                // A fourth block writes the achieved output values into the Calibration Value
                // column, with the metric name in row 1.
                ExcelData writeExcelDataCalibTol = new ExcelData();

                writeExcelData.SetDataSize(colUpStart, 1);
                writeExcelData2.SetDataSize(colUpStart, 1);
                writeExcelDataCalibResults.SetDataSize(colUpStart, 1);

                writeExcelDataCalibTol.SetDataSize(colUpStart, 1);

                writeExcelData.SetCell(0, 0, "Calibration Input A");
                writeExcelData.SetCell(1, 0, calibInput);
                writeExcelData2.SetCell(0, 0, "Calibration Input B");
                writeExcelData2.SetCell(1, 0, calibInputB);
                writeExcelDataCalibResults.SetCell(0, 0, "Calibration Results");
                writeExcelDataCalibResults.SetCell(1, 0, "Calibration Complete");


                writeExcelDataCalibTol.SetCell(0, 0, "Calibration Value");
                writeExcelDataCalibTol.SetCell(1, 0, metric);

                // Rows between calibrated rows are left unset. Inputs B and status share input A's
                // keys because all three were added together.
                for (int rowCounter = 2; rowCounter < colUpStart; rowCounter += 1)
                {
                    if (teCalibInputA.ContainsKey(rowCounter))
                    {
                        writeExcelData.SetCell(rowCounter, 0, teCalibInputA[rowCounter]);

                        writeExcelData2.SetCell(rowCounter, 0, teCalibInputB[rowCounter]);

                        writeExcelDataCalibResults.SetCell(rowCounter, 0, calibCompletes[rowCounter]);

                        // PBS cells are written only when calibrations are applied and input A is
                        // positive. Row and column are shifted by one from the zero-based data
                        // indexes before the write.
                        if (myPrefs.CalibrationApplyCalibrations & teCalibInputA[rowCounter] > 0d)
                        {
                            // colCalibInput and colCalibInputB were found on the Cost Objects
                            // headers and are applied here to the PBS sheet.
                            UpdateCellOnSheet("PBS", rowCounter + 1, colCalibInput + 1, teCalibInputA[rowCounter].ToString());
                            UpdateCellOnSheet("PBS", rowCounter + 1, colCalibInputB + 1, teCalibInputB[rowCounter].ToString());
                        }
                    }

                    // Output values are checked separately, though they are added under the same
                    // keys as input A.
                    if (calibOutputVals.ContainsKey(rowCounter))
                    {
                        writeExcelDataCalibTol.SetCell(rowCounter, 0, calibOutputVals[rowCounter].ToString());
                    }
                }

                // Now that we have that data complete, let's cleanup and write it
                teCalibInputA.Clear();
                teCalibInputB.Clear();
                calibCompletes.Clear();
                calibOutputVals.Clear();


                esiLocal.EData = writeExcelData;

                // Written over rows 0 to colUpStart-1, replacing the start-up block sent before
                // the run.
                edInfo = string.Format("{0};{1};{2}", 0, colNumCalibInputA, colUpStart);

                esiLocal.CmdData = edInfo;

                eb.myCmd.ExcelCmd(esiLocal);

                esiLocal.EData = writeExcelData2;

                edInfo = string.Format("{0};{1};{2}", 0, colNumCalibInputB, colUpStart);

                esiLocal.CmdData = edInfo;

                eb.myCmd.ExcelCmd(esiLocal);

                esiLocal.EData = writeExcelDataCalibResults;

                edInfo = string.Format("{0};{1};{2}", 0, colNumCalibResults, colUpStart);

                esiLocal.CmdData = edInfo;

                eb.myCmd.ExcelCmd(esiLocal);


                // The achieved output goes to the Calibration Value column, not to the target
                // column that supplied the targets.
                esiLocal.EData = writeExcelDataCalibTol;

                edInfo = string.Format("{0};{1};{2}", 0, colNumCalibrate, colUpStart);

                esiLocal.CmdData = edInfo;

                eb.myCmd.ExcelCmd(esiLocal);

                esiLocal = new TruePlanningXLDomain.ExcelSheetInfo(myPrefs);

                esiLocal.SheetId = "Cost Objects";
                // A separate command marks failed calibrations. It gets the results block, with
                // the results and target column numbers passed in CmdData.
                esiLocal.Command = "ExcelCmd_AddCalibrationFailedFormatting";

                esiLocal.EData = writeExcelDataCalibResults;

                edInfo = string.Format("{0};{1};{2}", 0, colNumCalibResults, colNumCalibMetric);

                esiLocal.CmdData = edInfo;

                eb.myCmd.ExcelCmd(esiLocal);

                // When applying, sheet values are pushed to the project, the project is
                // recalculated, and PBS is refilled. This order gives the next pass of
                // RunCalibrations updated inputs.
                if (myPrefs.CalibrationApplyCalibrations)
                {
                    UpdatePBSData();

                    CalculateProjectInternal();

                    FillPBSSheetInternal();
                }

                // From a starting value of 0 this becomes -1, so the single-pass case stops here.
                calibIterations -= 1;

            }
            while (calibIterations > 0);


            SendStatus("Calibration: Complete");

            return;
        }

        /// <summary>
        /// Clears ResourceValue, then relies on GetResource to set it during the call. If it stays
        /// empty, the "not found" message is fetched and thrown instead; if that lookup also yields
        /// nothing, the exception message is empty.
        /// </summary>
        public string LRS(string resId)
        {
            ResourceValue = string.Empty;

            eb.myCmd.GetResource(resId);

            if (string.IsNullOrEmpty(ResourceValue))
            {
                eb.myCmd.GetResource("Err_ResourceValueNotFound");
                throw new Exception(ResourceValue);
            }

            return ResourceValue;
        }

        /// <summary>
        /// Passes the sheet info straight to eb.myCmd.ExcelCmd with no checks.
        /// </summary>
        public void EEC(ExcelSheetInfo esi)
        {
            eb.myCmd.ExcelCmd(esi);
        }

        public List<CostObjectDef> GetCOList()
        {
            return FillCOListFromDB();
        }

        /// <summary>
        /// Loads the cost object definitions again on every call and keeps only those having the
        /// input "Manufacturing Complexity for Structure".
        /// </summary>
        public List<CostObjectDef> GetCOListWithMCPLXSANDE()
        {
            return FillCOListFromDB().Where(z => z.GetInputNames().Contains("Manufacturing Complexity for Structure")).ToList();
        }

        public bool AnyInputMetricSelected()
        {
            return myPrefs.AnyInputMetricsSeledted();
        }

        public void SetResourceValue(string val)
        {
            ResourceValue = val;
        }

        public Preferences GetPreferences()
        {
            return myPrefs;
        }

        /// <summary>
        /// Replaces the reference, so later reads of myPrefs see the caller's object and any
        /// changes the caller makes to it.
        /// </summary>
        public void UpdatePreferences(Preferences inPrefs)
        {
            myPrefs = inPrefs;
        }

        /// <summary>
        /// Sets nine flags on the current preferences; uncertainty maps to RiskResults and
        /// findingsActResMultipliers to ActResFindingsImportMultiplier.
        /// </summary>
        public void SetProjectDataPreferences(bool projectProperties, bool worksheetSets, bool escalations, bool uncertainty, bool attributes, bool notes, bool activities, bool resources, bool findingsActResMultipliers)
        {
            myPrefs.ProjectProperties = projectProperties;
            myPrefs.WorksheetSets = worksheetSets;
            myPrefs.Escalations = escalations;
            myPrefs.RiskResults = uncertainty;
            myPrefs.Attributes = attributes;
            myPrefs.Notes = notes;
            myPrefs.Activities = activities;
            myPrefs.Resources = resources;
            myPrefs.ActResFindingsImportMultiplier = findingsActResMultipliers;
        }

        /// <summary>
        /// The flag travels as text, "True" or "False", from bool.ToString, aimed at the PBS sheet.
        /// </summary>
        public void SetExcelScreenUpdating(bool updateScreen)
        {
            LogMsg("SetExcelScreenUpdating start");

            TruePlanningXLDomain.ExcelSheetInfo esi = new TruePlanningXLDomain.ExcelSheetInfo(myPrefs);

            esi.EData = null;
            esi.SheetId = "Cost Objects";
            esi.SheetName = "PBS";
            esi.FullSheetNameInfo = "PBS";
            esi.Command = "ExcelCmd_SetExcelScreenUpdating";
            esi.CmdData = updateScreen.ToString();

            eb.myCmd.ExcelCmd(esi);

            LogMsg("SetExcelScreenUpdating end");
        }


        #region Fix Selection Display Strings

        /// <summary>
        /// Changes selection-input cells of inED in place from display names to short names. A
        /// column qualifies when it is from index 4 on, has an empty row 0 and a row-1 header
        /// naming a selection input. A cell is changed only when a filter entry matches the input
        /// name, the row's column-2 value and the cell's text.
        /// </summary>
        public void FixSelectionDisplayToShort(ExcelData inED)
        {
            ExcelData excelData = inED;

            if (excelData == null || excelData.Data == null)
            {
                throw new Exception("Call to get headers failed to return data");
            }

            // Both lists are refreshed before any matching so the lookups see current data.
            FillSelectionFilterList();

            //... If there's no data for the input lists, get it.

            GetInputData();

            List<int> convList = new List<int>();

            int inputHeaderRow = 1;
            

            int inputZeroHeaderCol = 0;


            // Columns 0 to 3 are the fixed layout columns and are never converted.
            for (int counter = 4; counter < excelData.ColCnt; counter++)
            {
                // Header names containing ".Unit" are excluded even when they match a selection
                // input.
                if (excelData.GetCell(inputZeroHeaderCol, counter) == null && excelData.GetCell(inputHeaderRow, counter) != null)
                {
                    String inputName = excelData.GetCell(inputHeaderRow, counter).ToString();

                    if (!inputName.Contains(".Unit") && ((selectionFilterList.Where(z => z.InputName == inputName).Count() > 0) && !convList.Contains(counter)))
                    {
                        convList.Add(counter);
                    }
                }
            }

            // Time to convert

            List<List<string>> convCols = new List<List<string>>();

            int colTypeCO = 2;
            int colTypeName = 3;

            foreach (int activeCol in convList)
            {
                string inputName = excelData.GetCell(inputHeaderRow, activeCol).ToString();

                // For each row,
                // For each SelectionInput type Type=Mat, Min, S/E
                for (int curRow = inputHeaderRow; curRow < excelData.RowCnt; curRow++)
                {
                    if (excelData.GetCell(curRow, activeCol) != null && excelData.GetCell(curRow, colTypeCO) != null && excelData.GetCell(curRow, colTypeName) != null)
                    {
                        string coType = excelData.GetCell(curRow, colTypeCO).ToString();
                            string coName = excelData.GetCell(curRow, colTypeName).ToString();

                        // Here, we're going to extrapolate this data, convert and change the col entry

                        string inputVal = excelData.GetCell(curRow, activeCol).ToString();

                        // When several entries match, the first one is used; with none, the cell
                        // keeps its value.
                        var info = selectionFilterList.Where(z => z.InputName == inputName && z.COName == coType && z.DispName == inputVal);
                            
                        if (info.Count() != 0)
                        {
                            // Get the (presumably single) value from the list
                            SelectionFilter mySelectedValue = info.First();

                            if (mySelectedValue != null)
                            {
                                excelData.SetCell(curRow, activeCol, mySelectedValue.ShortName);
                            }
                        }
                    }
                }

            }
        }

        /// <summary>
        /// Reverse of FixSelectionDisplayToShort: short names become display names, using the same
        /// column rules. Here the cost object match uses column 0 rather than column 2.
        /// </summary>
        public void FixSelectionShortToDisplay(ExcelData inED)
        {
            // Fills both Package and CO-level
            FillSelectionFilterList();

            // Our Data:
            ExcelData excelData = inED;

            if (excelData == null || excelData.Data == null)
            {
                throw new Exception("Call to get headers failed to return data");
            }

            GetInputData();

            List<int> convList = new List<int>();

            int inputHeaderRow = 1;
            

            int inputZeroHeaderCol = 0;


            // Same qualifying rule as the forward conversion: index 4 on, empty row 0, a non-unit
            // header that names a selection input.
            for (int counter = 4; counter < excelData.ColCnt; counter++)
            {
                if ((excelData.GetCell(inputZeroHeaderCol, counter) == null && excelData.GetCell(inputHeaderRow, counter) != null))
                {
                    String inputName = excelData.GetCell(inputHeaderRow, counter).ToString();

                    if (!inputName.Contains(".Unit") && ((selectionFilterList.Where(z => z.InputName == inputName).Count() > 0) && !convList.Contains(counter)))
                    {
                        convList.Add(counter);
                    }
                }
            }

            List<List<string>> convCols = new List<List<string>>();

            int colTypeCO = 0;
            int colTypeName = 3;


            foreach (int activeCol in convList)
            {
                string inputName = excelData.GetCell(inputHeaderRow, activeCol).ToString();

                // For each row,
                // For each SelectionInput type Type=Mat, Min, S/E
                for (int curRow = inputHeaderRow; curRow < excelData.RowCnt; curRow++)
                {
                    if (excelData.GetCell(curRow, activeCol) != null && excelData.GetCell(curRow, colTypeCO) != null && excelData.GetCell(curRow, colTypeName) != null)
                    {

                        string coType = excelData.GetCell(curRow, colTypeCO).ToString();
                        string coName = excelData.GetCell(curRow, colTypeName).ToString();

                        // Here, we're going to extrapolate this data, convert and change the col entry

                        string inputVal = excelData.GetCell(curRow, activeCol).ToString();

                        // Matches on ShortName and writes DispName; the first match wins, and with
                        // no match the cell is left as it is.
                        var info = selectionFilterList.Where(z => z.InputName == inputName && z.COName == coType && z.ShortName == inputVal);

                        if (info.Count() != 0)
                        {
                            // Get the (presumably single) value from the list
                            SelectionFilter mySelectedValue = info.First();

                            if (mySelectedValue != null)
                            {
                                excelData.SetCell(curRow, activeCol, mySelectedValue.DispName);
                            }
                        }
                    }
                }

            }
        }
        #endregion


        /// <summary>
        /// Creates a project file from the Cost Objects sheet. It resolves the file name, checks
        /// the layout and PBS rows, then sends the packed indent, name and cost object name columns
        /// along with the settings string. On success it reruns the view sheets and refreshes the
        /// selection lists.
        /// </summary>
        public void CreateTruePlanningProject(string countryName, string escName, string pppYear, bool isMetricDefault, string fileName = null)
        {
            this.LogMsg("CreateTruePlanningProject - start");

            if (eb.myTP == null)
            {
                this.LogMsg("CreateTruePlanningProject - myTP is null - throw exception");
                throw new Exception(LRS("Err_TruePlanningObjectNotInstantiated"));
            }

            this.LogMsg("CreateTruePlanningProject - myTP instantiated");

            string oldFileName = TPFileName;

            // An empty current name is replaced by a default path so GetDirectoryName has a
            // directory to start from.
            if (string.IsNullOrEmpty(TPFileName))
            {
                TPFileName = @"c:\untitled.tpprj";
            }

            if (fileName == null)
            {
                // Without an explicit fileName, GetSaveAsFileName supplies the name, starting in
                // the current file's directory.
                TPFileName = eb.myFB.GetSaveAsFileName(Path.GetDirectoryName(TPFileName));
            }
            else
            {
                TPFileName = fileName;
            }

            // An empty result restores the previous name, clears the dirty flag and throws an
            // input validation error, so no project is created.
            if (string.IsNullOrEmpty(TPFileName))
            {
                TPFileName = oldFileName;
                TPProjectDirty = false;
                throw new InputValidationException("Project Name not supplied");
            }

            //get the input names and units for the view data table function
            UpdateInputViewData();

            // Same fixed four-column layout check as in calibration. This header read is used
            // without a null check.
            ExcelData excelData = GetSingleSheetData("ExcelCmd_GetHeadersFromSheet", "Cost Objects");

            string headOrder = LRS("XLHeader_Order");
            string headLevel = LRS("XLHeader_Level");
            string headCOType = LRS("XLHeader_CostObjectType");
            string headCOName = LRS("XLHeader_COName");

            if (excelData.GetColNumForInput(headOrder) != 0 || excelData.GetColNumForInput(headLevel) != 1 || excelData.GetColNumForInput(headCOName) != 2 || excelData.GetColNumForInput(headCOType) != 3)
            {
                throw new Exception(LRS("Err_RequiredInputColumnsNotFound"));
            }

            // Sheet columns 1, 2 and 3 are packed under the names Indent, Name and Cost Object
            // Name.
            List<int> headerText = new List<int>() { 1, 2, 3 };

            SortedDictionary<int, string> headerColumnDict = new SortedDictionary<int, string>();

            headerColumnDict.Add(1, "Indent");
            headerColumnDict.Add(2, @"Name");
            headerColumnDict.Add(3, @"Cost Object Name");

            excelData = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Cost Objects");

            if (excelData == null || excelData.Data == null)
            {
                throw new Exception(@"Excel data not retrieved from Worksheet");
            }

            // PBSValid returns an empty string when valid; any other text is thrown as the error
            // message.
            string isPBSValid = PBSValid(excelData);

            if (isPBSValid.Length > 0)
            {
                throw new Exception(isPBSValid);
            }


            List<TPTuple> cmdData = excelData.GetExcelDataForColsAsTuplesPacked(headerText, headerColumnDict);

            string myData = TPFileName;

            // Fields are joined with ";", for example "file;country;esc;year;True", with the
            // metric flag written by bool.ToString.
            myData = myData + ";" + countryName + ";" + escName + ";" + pppYear + ";" + isMetricDefault.ToString();

            string returnMsg = eb.myTP.CreateProject(cmdData, myData);

            // Success is a case-insensitive substring test for "SUCCESS" anywhere in the reply.
            if (!returnMsg.ToUpper().Contains(@"SUCCESS"))
            {
                LogMsg(string.Format("CreateTruePlanningProject - Project create failed: {0}", returnMsg));
                throw new Exception(string.Format("Project create failed: {0}", returnMsg));
            }

            RerunInputViewSheets();

            LogMsg(string.Format("CreateTruePlanningProject - Updating selection list data for validation later"));
            UpdateSelectionListDataAfterCreateProject();

            LogMsg("CreateTruePlanningProject - complete");

            return;
        }

        /// <summary>
        /// Sends one escalation set, found by name in column 0 of the Escalations sheet, to eb.myTP
        /// as a global set.
        /// </summary>
        public void AddGlobalEscalationSet(string escName, string fileName)
        {
            if (eb.myTP == null)
            {
                eb.myLog.LogMsg("AddGlobalEscalationSet - myTP is null");
                throw new Exception(LRS("Err_TruePlanningObjectNotInstantiated"));
            }

            ExcelData excelData = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Escalations");

            List<TPTuple> cmdData = new List<TPTuple>();

            object[,] dataArray = excelData.GetSingleColumnArray(0);

            int targetSetIndex = 0;

            // The search starts at row 2 and stops at the first exact match. For example, a name
            // found at row 4 sends row 4 together with header row 1. It throws when the last row
            // is reached without a match. With fewer than three rows the loop does not run, and
            // targetSetIndex stays 0.
            for (int rowCounter = 2; rowCounter < dataArray.Length; rowCounter++)
            {
                if (dataArray[rowCounter, 0].ToString().Equals(escName))
                {
                    targetSetIndex = rowCounter;
                    break;
                }

                if (rowCounter == dataArray.Length - 1)
                {
                    throw new Exception(@"Target Custom Escalation Set not found");
                }
            }

            cmdData.AddRange(excelData.GetExcelDataRowWithHeadersAsTuples(1, targetSetIndex));

            string manageNameAs = escName;

            // The set is managed under the same name it has on the sheet.
            string returnMsg = eb.myTP.AddGlobalEscalationSet(cmdData, manageNameAs);

            if (!returnMsg.ToUpper().Contains(@"SUCCESS"))
            {
                eb.myLog.LogMsg(string.Format(@"Brain.AddGlobalEscalationSet - Add Global Escalation Set failed: {0}", returnMsg));
                throw new Exception(string.Format(@"Project create failed: {0}", returnMsg));
            }

            return;
        }

        /// <summary>
        /// Removes a global escalation set by name and throws when the reply lacks "SUCCESS" in any
        /// letter case.
        /// </summary>
        public void RemoveGlobalEscalation(string escalationName)
        {
            string returnMsg = eb.myTP.RemoveGlobalEscalationSet(escalationName);

            if (!returnMsg.ToUpper().Contains(@"SUCCESS"))
            {
                eb.myLog.LogMsg(string.Format(@"Brain.RemoveGlobalEscalationSet - Remove Global Escalation Set failed: {0}", returnMsg));
                throw new Exception(string.Format(@"Project create failed: {0}", returnMsg));
            }
        }
    }

    #endregion
}

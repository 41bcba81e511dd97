/*
 * Runs a calibration pass over the "Cost Objects" worksheet. It first checks that the four
 * identity columns and the calibration header columns are in place and recalculates the project.
 * It then reads the tolerance, max tries, input name and target metric from row 1 and collects
 * every row that holds a target value. Those rows become a table of calibration definitions passed
 * to eb.myTP. The results of RunCalibrations are matched back to sheet rows and written as three
 * single-column updates: input values, status text and computed output. When calibrations are
 * applied, the PBS sheet is refreshed after each pass, and under the Assembly cost-object
 * preference the pass repeats once per distinct level value.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Remoting;
using TruePlanningXLDAL;
using TruePlanningXLDomain;

namespace TruePlanningXLBrain
{
    public partial class Brain : IBrain
    {
        /// <summary>
        /// worksheetSetsChanged is only passed through to CalculateProject. Errors are reported by
        /// throwing Exception with a localized or literal message, after a log line in most cases.
        /// </summary>
        public void CalibrateBasic(bool worksheetSetsChanged = true)
        {
            LogMsg("CalibrateBasic - Start");

            //check preferences
            LoadPreferences();

            // Preferences are loaded first. With no file name the method returns quietly, before
            // any sheet is read or the project is calculated.
            if (string.IsNullOrEmpty(TPFileName))
            {
                return;
            }

            if (eb.myTP == null)
            {
                LogMsg("CalibrateBasic - myTP is null - throw exception");
                throw new Exception(LRS("Err_TruePlanningObjectNotInstantiated"));
            }
            LogMsg("CalibrateBasic - myTP instantiated");

            esiSet = false;

            // Row 0 of this data holds the headers. Row 1 of the same columns holds the
            // calibration settings read further down.
            ExcelData myExcelHeaders = GetSingleSheetData("ExcelCmd_GetHeadersFromSheet", "Cost Objects");
            if (myExcelHeaders == null || myExcelHeaders.Data == null)
            {
                LogMsg("CalibrateBasic - Error getting headers");
                throw new Exception("Call to get headers failed to return data");
            }
            LogMsg("CalibrateBasic - Obtained header data");

            string orderHeader = LRS("XLHeader_Order");
            string levelHeader = LRS("XLHeader_Level");
            string cotypeHeader = LRS("XLHeader_CostObjectType");
            string conameHeader = LRS("XLHeader_COName");

            // The identity columns must sit at fixed positions 0 to 3 in this order. The row scan
            // below tests column index 3 directly for the cost object type, so this order is
            // relied on.
            if (myExcelHeaders.GetColNumForInput(orderHeader) != 0 //"ORDER"
                || myExcelHeaders.GetColNumForInput(levelHeader) != 1 //"LEVEL"
                || myExcelHeaders.GetColNumForInput(conameHeader) != 2 //"COST OBJECT NAME"
                || myExcelHeaders.GetColNumForInput(cotypeHeader) != 3 //"COST OBJECT TYPE"
                )
            {
                LogMsg(string.Format("CalibrateBasic - {0}",LRS("Err_RequiredInputColumnsNotFound")));
                throw new Exception(LRS("Err_RequiredInputColumnsNotFound"));
            }

            #region Find Columns

            // These columns are found with GetColNumForCalibration, a separate lookup from the
            // input columns. Any negative result means the header is absent, and calibration
            // stops.
            int headerCol = myExcelHeaders.GetColNumForCalibration("Calibration Value");
            int toleranceCol = myExcelHeaders.GetColNumForCalibration("Calibration Tolerance");
            int maxtriesCol = myExcelHeaders.GetColNumForCalibration("Calibration Max Tries");
            int inputCol = myExcelHeaders.GetColNumForCalibration("Calibration Input A");
            int targetCol = myExcelHeaders.GetColNumForCalibration("Calibration Target");
            int resultsCol = myExcelHeaders.GetColNumForCalibration("Calibration Results");

            int conameCol = myExcelHeaders.GetColNumForInput(conameHeader);
            int cotypeCol = myExcelHeaders.GetColNumForInput(cotypeHeader);
            int orderCol = myExcelHeaders.GetColNumForInput(orderHeader);
            int levelCol = myExcelHeaders.GetColNumForInput(levelHeader);
            if (toleranceCol < 0 || maxtriesCol < 0 || inputCol < 0 || targetCol < 0 || resultsCol < 0 || headerCol < 0)
            {
                LogMsg("CalibrateBasic - Required headers not found, cannot calibrate");
                throw new Exception(LRS("Err_NoCalibrationHeaders"));
            }

            LogMsg("CalibrateBasic - Calculate Project start");
            // The headers are read again after the calculation, so the settings and values used
            // below come from the sheet as it stands after the recalculation.
            CalculateProject(false, false, worksheetSetsChanged);
            LogMsg("CalibrateBasic - Calculate Project complete");

            SendStatus("Calibration: calculation complete - getting data");

            myExcelHeaders = GetSingleSheetData("ExcelCmd_GetHeadersFromSheet", "Cost Objects");
            if (myExcelHeaders == null || myExcelHeaders.Data == null)
            {
                LogMsg("CalibrateBasic - Error getting headers");
                throw new Exception("Call to get headers failed to return data");
            }

            // Settings are taken from row 1 of their columns, the row directly under the headers.
            // CO2D, CO2I and CO2S convert the raw cell objects.
            double tolerance = CO2D(myExcelHeaders.GetCell(1, toleranceCol));
            int maxtries = CO2I(myExcelHeaders.GetCell(1, maxtriesCol));
            string calibInput = CO2S(myExcelHeaders.GetCell(1, inputCol));

            if (string.IsNullOrEmpty(calibInput))
            {
                string message = $"CalibrateBasic - Calibration cannot be run because the required input name is not supplied under the header A: {"Calibration Input A"}. Please supply a valid input name below this header.";
                LogMsg(message);
                throw new Exception(LRS("Err_SetupCalibrationInPreferences"));
            }
            List<string> inputNames = new List<string>();
            inputNames.Add(calibInput);
            // The inverted dictionary maps a column number to a header name. The key found for the
            // input name becomes calibInputCol, which is later used to write calibrated values
            // into the PBS sheet.
            SortedDictionary<int, string> inputDictionary = myExcelHeaders.GetColNumForInputsInverted(inputNames);
            if (!inputDictionary.ContainsValue(calibInput))
            {
                throw new Exception(LRS("Err_Calibration_CalibrationInputNotSelected"));
            }
            // FirstOrDefault cannot fall back to its default here, because the ContainsValue check
            // above already threw when the name was missing.
            int calibInputCol = inputDictionary.FirstOrDefault(z => z.Value == calibInput).Key;

            string target = CO2S(myExcelHeaders.GetCell(1, targetCol));
            if (string.IsNullOrEmpty(target))
            {
                throw new Exception(LRS("Err_Calibration_CalibrationMetricNotSelected"));
            }

            List<string> outputNames = new List<string>();
            outputNames.Add(target);

            #endregion

            SendStatus("Calibration: calculation complete - getting definition data");
            GetInputData();
            // From here on, myExcelHeaders holds the full sheet data rather than only the headers,
            // and rowCnt is its row count.
            myExcelHeaders = GetSingleSheetData("ExcelCmd_GetDataFromSheet", "Cost Objects");

            if (myExcelHeaders == null || myExcelHeaders.Data == null)
            {
                LogMsg("CalibrateBasic - Excel data not retrieved from Worksheet");
                throw new Exception("Excel data not retrieved from Worksheet");
            }

            // Before the run, the input column is rewritten with its header in row 0 and the input
            // name in row 1. The results column gets "Calibration Started" in row 1. Both are
            // sized to the full row count, and rows from 2 down are sent with no value set.
            ExcelSheetInfo inputInfo = new ExcelSheetInfo(myPrefs);
            inputInfo.SheetId = "Cost Objects";
            inputInfo.Command = "ExcelCmd_UpdateSingleColumn";
            int rowCnt = myExcelHeaders.RowCnt;
            var data = new ExcelData();
            var results = new ExcelData();
            data.SetDataSize(rowCnt, 1);
            results.SetDataSize(rowCnt, 1);
            data.SetCell(0, 0, "Calibration Input A");
            data.SetCell(1, 0, calibInput);

            results.SetCell(0, 0, "Calibration Results");
            results.SetCell(1, 0, "Calibration Started");

            inputInfo.EData = data;
            // The interpolation {0} yields the literal 0. For inputCol 7 and 120 rows, CmdData is
            // "0;7;120".
            inputInfo.CmdData = $"{0};{inputCol};{rowCnt}";
            eb.myCmd.ExcelCmd(inputInfo);

            inputInfo.EData = results;
            inputInfo.CmdData = $"{0};{resultsCol};{rowCnt}";
            eb.myCmd.ExcelCmd(inputInfo);

            SendStatus("Calibration: calculation complete - processing PBS");
            //do processing - save data

            List<int> rowsToUpdate = new List<int>();
            List<string> conames = new List<string>();
            List<string> cotypes = new List<string>();
            List<string> orders = new List<string>();
            List<string> levels = new List<string>();

            // A row is kept when IOaD accepts its target cell, and the Contains check keeps each
            // row only once. The order, name, type and level texts go into parallel lists, so
            // index k in each list belongs to rowsToUpdate[k].
            for (int i = 0; i < myExcelHeaders.RowCnt; i++)
            {
                object targetValue = myExcelHeaders.GetCell(i, targetCol);
                if (IOaD(targetValue) && !rowsToUpdate.Contains(i))
                {
                    rowsToUpdate.Add(i);
                    if (myExcelHeaders.GetCell(i, 3) != null)
                    {
                        orders.Add(myExcelHeaders.GetCell(i, orderCol).ToString());
                        conames.Add(myExcelHeaders.GetCell(i, conameCol).ToString());
                        cotypes.Add(myExcelHeaders.GetCell(i, cotypeCol).ToString());
                        levels.Add(myExcelHeaders.GetCell(i, levelCol).ToString());
                    }
                    else
                    {
                        int rw = i + 1;
                        // The index is reported one-based, so a failing row at index 4 is shown as
                        // row 5.
                        throw new Exception($"Cost Object Type not found in row {rw.ToString()}");
                    }
                }
            }
            if (rowsToUpdate.Count == 0)
            {
                // The format argument has no placeholder in the message, so the text is always the
                // fixed sentence.
                throw new Exception(string.Format("Calibration invalid: No target values set", inputNames.First()));
            }
            // All four dictionaries are keyed by sheet row index. results2check holds the targets.
            // The next three are filled from each pass's output and cleared after writing. tries
            // keeps a running iteration total across passes.
            SortedDictionary<int, double> results2check = new SortedDictionary<int, double>();
            SortedDictionary<int, double> results2recalc = new SortedDictionary<int, double>();
            SortedDictionary<int, string> results2display = new SortedDictionary<int, string>();
            SortedDictionary<int, double> results2computed = new SortedDictionary<int, double>();

            SortedDictionary<int, int> tries = new SortedDictionary<int, int>();
            foreach (var row in rowsToUpdate)
            {
                double targetValue = CO2D(myExcelHeaders.GetCell(row, targetCol));
                results2check.Add(row, targetValue);
            }

            // Builds a sparse table of TPTuple cells, with headers in row 0 and one row per target
            // row. The name "Calibration <row>" embeds the sheet row index, which is split back
            // out of the results to find the row. Sheet row 7 becomes "Calibration 7".
            List<string> hdrs = new List<string> { "Name", "InputCostObject", "InputName", "OutputCostObject", "OutputName", "Tolerance", "Iterations", "DoubleCalibration", "TargetValue" };
            List<TPTuple> vals = new List<TPTuple>();
            for (int i = 0; i < hdrs.Count; i++)
            {
                TPTuple aTP = new TPTuple();
                aTP.Row = 0;
                aTP.Column = i;
                aTP.Value = hdrs[i];
                vals.Add(aTP);
            }

            // i is the one-based table row, while the parallel lists and rowsToUpdate are
            // zero-based, hence i - 1. Columns 1 and 3 both take the order text, and column 7 is
            // always "0".
            for (int i = 1; i <= rowsToUpdate.Count; i++)
            {
                TPTuple aTP = new TPTuple();
                aTP.Row = i;
                aTP.Column = 0;
                aTP.Value = "Calibration " + rowsToUpdate[i - 1].ToString();
                vals.Add(aTP);

                aTP = new TPTuple();
                aTP.Row = i;
                aTP.Column = 1;
                aTP.Value = orders[i - 1];
                vals.Add(aTP);

                aTP = new TPTuple();
                aTP.Row = i;
                aTP.Column = 2;
                aTP.Value = calibInput;
                vals.Add(aTP);

                aTP = new TPTuple();
                aTP.Row = i;
                aTP.Column = 3;
                aTP.Value = orders[i - 1];
                vals.Add(aTP);

                aTP = new TPTuple();
                aTP.Row = i;
                aTP.Column = 4;
                aTP.Value = target;
                vals.Add(aTP);

                aTP = new TPTuple();
                aTP.Row = i;
                aTP.Column = 5;
                aTP.Value = tolerance;
                vals.Add(aTP);

                aTP = new TPTuple();
                aTP.Row = i;
                aTP.Column = 6;
                aTP.Value = maxtries;
                vals.Add(aTP);

                aTP = new TPTuple();
                aTP.Row = i;
                aTP.Column = 7;
                aTP.Value = "0";
                vals.Add(aTP);

                // Column 8 is the target value. We need to line it up by order
                aTP = new TPTuple();
                aTP.Row = i;
                aTP.Column = 8;
                // The target comes from results2check through the sheet row index, not through i.
                // This keeps it aligned with the row named in column 0.
                aTP.Value = results2check[rowsToUpdate[i - 1]];
                vals.Add(aTP);

            }

            // The whole definition table is sent once, before any pass. Later passes reuse it.
            eb.myTP.UpdateCalibrationData(vals, "CmdUpdateCalibrationData");

            // if the calibration is being run by Cost Model (Costing Setup values) it runs once per distinct level, otherwise it runs once
            int SA_count = 0;

            // SA_count stays 0 unless calibrations are applied and cost object A is the Assembly
            // type. The do-while always runs once, so 0 and 1 both give one pass. Three distinct
            // level values give three passes: the count goes 3, 2, 1, then the loop stops at 0.
            if (myPrefs.CalibrationApplyCalibrations && myPrefs.CalibrationCO_A == LRS("CO_Assembly"))
            {
                SA_count = levels.Distinct().Count();
            }

            do
            {
                SendStatus("Calibration: calibrating values");
                // An empty result list ends the method at once, with no exception and no
                // "Complete" status.
                List<ExcelData> results2Return = eb.myTP.RunCalibrations(TPFileName);
                if (results2Return.Count == 0)
                {
                    // something went wrong - bail out
                    return;
                }
                // OK - now parse the results
                if (results2Return.Count > 0)
                {
                    ExcelData result = results2Return[0];

                    // Result columns are found by header name in the first returned ExcelData
                    // only. Any further entries in the list are ignored.
                    int colCalName = result.GetColNumForInput("Name");
                    int calibratedInputACol = result.GetColNumForInput("CalibratedInputA");
                    int calibratedOutputValueCol = result.GetColNumForInput("CalibrationOutputValue");
                    int calibrationStatusDescriptionCol = result.GetColNumForInput("StatusDescription");
                    int calibrationIterationsCol = result.GetColNumForInput("LastIteration");
                    // Parsing starts at row 2. Only names containing "Calibration" are handled,
                    // and the text after the first space is taken as the sheet row index.
                    for (int row = 2; row < result.RowCnt; row++)
                    {
                        string calName = result.GetCell(row, colCalName).ToString();
                        if (calName.Contains("Calibration"))
                        {
                            string order = calName.Split(' ')[1];
                            string calibratedInputAStr = result.GetCell(row, calibratedInputACol).ToString();
                            string calibratedOutputValue = result.GetCell(row, calibratedOutputValueCol).ToString();
                            string returnedStatusDescription = result.GetCell(row, calibrationStatusDescriptionCol).ToString();
                            string returnedIterations = result.GetCell(row, calibrationIterationsCol).ToString();

                            int iter = 0;
                            int row2update = 0;
                            // A failed TryParse leaves 0, so an unreadable order maps to row 0,
                            // which the write loop below never reaches.
                            int.TryParse(returnedIterations, out iter);
                            int.TryParse(order, out row2update);
                            // Iterations add up across passes. With 4 in the first pass and 3 in
                            // the second and maxtries 10, the status reads "... Try: 7/10".
                            if (tries.ContainsKey(row2update))
                            {
                                tries[row2update] = tries[row2update] + iter;
                            }
                            else
                            {
                                tries.Add(row2update, iter);
                            }
                            string tryCountMsg = returnedStatusDescription + " Try: " + tries[row2update] + "/" + maxtries;

                            double calibratedInputA = 0;
                            double calibratedOutputVal = 0;
                            double.TryParse(calibratedInputAStr, out calibratedInputA);
                            double.TryParse(calibratedOutputValue, out calibratedOutputVal);

                            // Each row may appear once per pass: SortedDictionary.Add throws
                            // ArgumentException on a repeated key. The clears after writing allow
                            // the same rows again in the next pass.
                            results2recalc.Add(row2update, calibratedInputA);
                            results2computed.Add(row2update, calibratedOutputVal);
                            results2display.Add(row2update, tryCountMsg);
                        }
                    }
                    inputInfo = new ExcelSheetInfo(myPrefs);
                    inputInfo.SheetId = "Cost Objects";
                    inputInfo.Command = "ExcelCmd_UpdateSingleColumn";
                    if (results2recalc.Count() > 0)
                    {
                        // The columns are sized to reach the highest calibrated row. If the
                        // highest key is 12, 13 rows are sent. With no results, only the header
                        // and row 1 are sent.
                        rowCnt = results2recalc.Last().Key + 1;
                    }
                    else
                    {
                        rowCnt = 2;
                    }
                    ExcelData resultsCalVal = null;
                    data = new ExcelData();
                    results = new ExcelData();
                    resultsCalVal = new ExcelData();
                    data.SetDataSize(rowCnt, 1);
                    results.SetDataSize(rowCnt, 1);
                    resultsCalVal.SetDataSize(rowCnt, 1);
                    data.SetCell(0, 0, "Calibration Input A");
                    data.SetCell(1, 0, calibInput);

                    results.SetCell(0, 0, "Calibration Results");
                    results.SetCell(1, 0, "Calibration Complete");

                    resultsCalVal.SetCell(0, 0, "Calibration Value");
                    resultsCalVal.SetCell(1, 0, target);
                    // Rows 0 and 1 are the header and setting rows set above, so results start at
                    // row 2. Rows without a result keep no value.
                    for (int r = 2; r < rowCnt; r++)
                    {
                        if (results2recalc.ContainsKey(r))
                        {
                            data.SetCell(r, 0, results2recalc[r]);
                            results.SetCell(r, 0, results2display[r]);
                            // Only positive calibrated inputs go to the PBS sheet. Row and column
                            // are shifted by one, so row 5 and column 9 become cell (6, 10).
                            if (myPrefs.CalibrationApplyCalibrations & results2recalc[r] > 0)
                            {
                                UpdateCellOnSheet("PBS", r + 1, calibInputCol + 1, results2recalc[r].ToString());
                            }
                        }
                        if (results2computed.ContainsKey(r))
                        {
                            resultsCalVal.SetCell(r, 0, results2computed[r].ToString());
                        }
                    }
                    results2recalc.Clear();
                    results2display.Clear();
                    results2computed.Clear();
                    inputInfo.EData = data;
                    // Same "0;column;rows" layout as the first write, now covering rowCnt rows
                    // from the results. Three separate commands write the input, results and value
                    // columns.
                    inputInfo.CmdData = $"{0};{inputCol};{rowCnt}";
                    eb.myCmd.ExcelCmd(inputInfo);

                    inputInfo.EData = results;
                    inputInfo.CmdData = $"{0};{resultsCol};{rowCnt}";
                    eb.myCmd.ExcelCmd(inputInfo);

                    inputInfo.EData = resultsCalVal;
                    inputInfo.CmdData = $"{0};{headerCol};{rowCnt}";
                    eb.myCmd.ExcelCmd(inputInfo);

                    inputInfo = new ExcelSheetInfo(myPrefs);
                    inputInfo.SheetId = "Cost Objects";
                    // The formatting command gets the status texts together with the results and
                    // target column numbers. What it marks is decided on the Excel side.
                    inputInfo.Command = "ExcelCmd_AddCalibrationFailedFormatting";
                    inputInfo.EData = results;
                    inputInfo.CmdData = $"{0};{resultsCol};{targetCol}";
                    eb.myCmd.ExcelCmd(inputInfo);

                }
                // call accept all
                if (myPrefs.CalibrationApplyCalibrations)
                {
                    // Applying calibrations pushes PBS data, recalculates and refills the PBS
                    // sheet. A following pass then starts from the updated project.
                    UpdatePBSData();
                    CalculateProjectInternal();
                    FillPBSSheetInternal();
                }
                // The count is decremented even after a pass that returned no rows, so the number
                // of passes depends only on SA_count.
                SA_count--;
            } while (SA_count > 0);

            // This status is sent only when every pass ran through. Early returns and exceptions
            // skip it.
            SendStatus("Calibration: Complete");


        }


    }
}

/*
 * Backs a calibration setup dialog: it holds the chosen cost objects, inputs, target metric,
 * tolerance and max tries, and sends the matching option lists to an ICailbSetup form.
 * InitailzeForm must run before the other setters, because it stores the form they call and loads
 * fullCOList, which every lookup reads. Double calibration decides which cost object list is
 * loaded, either the brain's full list or its restricted list, and SetDoubleCalibClicked switches
 * between the two while the dialog is open. SetDataFromAPI fills the same state from direct
 * arguments and throws on the first value that fails its check. CreateColumns builds a two-row
 * header and value table from the preferences and passes it to the brain.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using TruePlanningXLDomain;

namespace TruePlanningXLVM.ViewModels
{
    public class CalibSetupViewModel
    {
        /// <summary>
        /// Set to true in the constructor and changed only through SetCancled, so a dialog that
        /// closes without calling SetCancled(false) reads as cancelled.
        /// </summary>
        public bool Cancled { get; private set; }
        public string CalibCO_A { get; set; }
        public string CalibInputA { get; private set; }
        public string CalibCO_B { get; set; }
        public string CalibInputB { get; private set; }
        public string CalibCO_Metric { get; set; }
        public string CalibMetric { get; private set; }
        /// <summary>
        /// CreateColumns writes the tolerance and max tries held in the preferences, not the values
        /// of these two properties.
        /// </summary>
        public double CalibTolerance { get; private set; }
        public int CalibMaxTries { get; private set; }

        public bool CreateColumnsClicked { get; private set; }
        public bool HighlightFailuresClicked { get; private set; }
        public bool ApplyCalibrationsClicked { get; private set; }
        public bool DoubleCalibCLicked { get; private set; }
        /// <summary>
        /// Cost object definitions that the dialog currently offers. LoadFullCOInfo and
        /// LoadPartialCOInfo replace the whole list, and every lookup below matches on Name and
        /// uses the first match.
        /// </summary>
        public List<CostObjectDef> fullCOList { get; private set; }
        
        //=================================================================
        private ICailbSetup myForm;
        private Preferences myPrefs;
        private TruePlanningXLBrain.IBrain myBrain;

        /// <summary>
        /// Records which list is loaded: true after LoadFullCOInfo and false after
        /// LoadPartialCOInfo. SetDoubleCalibClicked reloads and resets defaults only when this is
        /// true.
        /// </summary>
        private bool isFullList;

        //=================================================================
		public CalibSetupViewModel(Preferences inPRefs, TruePlanningXLBrain.IBrain inBrain)
        {
            Cancled = true;
            myPrefs = inPRefs;
            myBrain = inBrain;
            // Both options start switched on, and only their setters change them.
            CreateColumnsClicked = true;
            HighlightFailuresClicked = true;
        }
        //=================================================================
        public void InitailzeForm(ICailbSetup inForm)
        {
            myForm = inForm;

            fullCOList = new List<CostObjectDef>();

            // This checks the double calibration flag in the brain's preferences, not the myPrefs
            // passed to the constructor.
            if (myBrain.GetPreferences().DoubleCalib)
            {
                LoadPartialCOInfo();
            }
            else
            {
                LoadFullCOInfo();
            }

            // FillLists reads fullCOList, so it has to run after the load above.
            FillLists();

            myForm.SetCalibTolerance(myPrefs.CalibrationTolerance);
            myForm.SetCalibMaxTries(myPrefs.CalibrationMaxTries);
            myForm.SetApplyCalibrations(myPrefs.CalibrationApplyCalibrations);
            
            // Saved cost objects go to the form without being checked. A saved input or metric is
            // restored only if it is still listed for its cost object, so a stale input name is
            // dropped.
            if (!string.IsNullOrEmpty(myPrefs.CalibrationCO_A))
            {
                myForm.SetCalibCO_A(myPrefs.CalibrationCO_A);

                if (!string.IsNullOrEmpty(myPrefs.CalibrationInput_A)
                    && InputBelongsTOCO(myPrefs.CalibrationCO_A, myPrefs.CalibrationInput_A))
                {
                    myForm.SetCalibInputA(myPrefs.CalibrationInput_A);
                }
            }

            if (!string.IsNullOrEmpty(myPrefs.CalibrationCO_B))
            {
                myForm.SetCalibCO_B(myPrefs.CalibrationCO_B);

                if (!string.IsNullOrEmpty(myPrefs.CalibrationInput_B)
                    && InputBelongsTOCO(myPrefs.CalibrationCO_B, myPrefs.CalibrationInput_B))
                {
                    myForm.SetCalibInputB(myPrefs.CalibrationInput_B);
                }
            }

            if (!string.IsNullOrEmpty(myPrefs.CalibrationCO_Metric))
            {
                myForm.SetCalibCO_Metric(myPrefs.CalibrationCO_Metric);

                if (!string.IsNullOrEmpty(myPrefs.CalibrationMetric)
                    && MetricBelongsToCO(myPrefs.CalibrationCO_Metric, myPrefs.CalibrationMetric))
                {
                    myForm.SetCalibMetric(myPrefs.CalibrationMetric);
                }
            }

            // The double calibration state is sent last, once the lists and saved selections are
            // in place.
            myForm.SetDoubleCalibClicked(myBrain.GetPreferences().DoubleCalib);
        }

		
		/// <summary>
		/// Applies settings given directly rather than through the form, but it still updates the
		/// form's lists, so myForm must already be set. Tolerance, tries and the two flags are
		/// applied before any check. If co_A is not in fullCOList, the method throws "Invalid Cost
		/// Object A" and those four settings stay in effect.
		/// </summary>
		public void SetDataFromAPI(
            string co_A, string inputA, string coMetric, string metric, 
            double tolerance, int maxTries, bool doubleCalib, bool applyCalibrations)
        {
            SetCalibTolerance(tolerance);
            SetCalibMaxTries(maxTries);
            SetDoubleCalibClicked(doubleCalib);
            SetApplyCalibrationsClicked(applyCalibrations);

            //// A
            if (!string.IsNullOrEmpty(co_A) && COBelongsToCOList(co_A))
            {
                SetCalibCO_A(co_A);
                if (!string.IsNullOrEmpty(inputA)
                    && InputBelongsTOCO(co_A, inputA))
                {
                    SetCalibInputA(inputA);
                }
                else
                {
                    throw new Exception("Invalid Cost Object Input A");
                }
            }
            else
            {
                throw new Exception("Invalid Cost Object A");
            }

            //// B
            if (!string.IsNullOrEmpty(co_A) & doubleCalib)
            {
                SetCalibCO_B(co_A);
            }

            //// Metric
            if (!string.IsNullOrEmpty(coMetric) && COBelongsToCOList(coMetric))
            {
                SetCalibCOMetric(coMetric);
                if (!string.IsNullOrEmpty(metric) && MetricBelongsToCO(coMetric, metric))
                {
                    SetCalibMetric(metric);
                }
                else
                {
                    throw new Exception("Invalid Metric");
                }
            }
            else
            {
                throw new Exception("Invalid Metric Cost Object");
            }

            if (doubleCalib)
            {
                SetCalibCO_B(co_A);
            }
        }


        /// <summary>
        /// Stores the cost object and sends its input names to the form. A name that is not in
        /// fullCOList gives the form an empty list.
        /// </summary>
        public void SetCalibCO_A(string val)
        {
            CalibCO_A = val;
            List<string> aInput = GetInputsForCO(val);
            myForm.SetCalibInputAList(aInput);
        }

        /// <summary>
        /// Besides refreshing the B input list, this selects a fixed input on the form. It is the
        /// same input B that SetDoubleCalibClicked sets.
        /// </summary>
        public void SetCalibCO_B(string val)
        {
            CalibCO_B = val;
            List<string> bInput = GetInputsForCO(val);
            myForm.SetCalibInputBList(bInput);
            myForm.SetCalibInputB("Manufacturing Complexity for Electronics");
        }

        /// <summary>
        /// Works like SetCalibCO_A but loads metric names. An unknown cost object gives an empty
        /// metric list.
        /// </summary>
        public void SetCalibCOMetric(string val)
        {
            CalibCO_Metric = val;
            List<string> COMetric = GetMetricsForCO(val);
            myForm.SetCalibMetricList(COMetric);
        }

        public void SetCalibInputA(string val)
        {
            CalibInputA = val;
        }

        public void SetCalibInputB(string val)
        {
            CalibInputB = val;
        }

        public void SetCalibMetric(string val)
        {
            CalibMetric = val;
        }

        public void SetCalibTolerance(double val)
        {
            CalibTolerance = val;
        }

        public void SetCalibMaxTries(int val)
        {
            CalibMaxTries = val;
        }

        public void SetCancled(bool isCancled)
        {
            Cancled = isCancled;
        }

        public void SetCreateColumnsClicked(bool wasClicked)
        {
            CreateColumnsClicked = wasClicked;
        }

        public void SetHighlightFailuresClicked(bool wasClicked)
        {
            HighlightFailuresClicked = wasClicked;
        }

        public void SetApplyCalibrationsClicked(bool wasClicked)
        {
            ApplyCalibrationsClicked = wasClicked;
        }

        /// <summary>
        /// Turning double calibration on while the full list is loaded swaps in the restricted list
        /// and resets the cost objects and metric to fixed defaults. After that, whichever list is
        /// loaded, it fixes both inputs and locks the target input. Turning it off reloads the full
        /// list, even if the full list is already loaded, and clears the B selections.
        /// </summary>
        public void SetDoubleCalibClicked(bool wasClicked)
        {
            DoubleCalibCLicked = wasClicked;

            if (DoubleCalibCLicked)
            {
                if (isFullList)
                {
                    LoadPartialCOInfo();
                    FillLists();

                    CalibCO_A = "Hardware Component";
                    CalibCO_B = "Hardware Component";
                    CalibCO_Metric = "Hardware Component";
                    CalibMetric = "Estimated Cost";

                    // CalibCO_B is set above but is not sent to the form here.
                    myForm.SetCalibCO_A(CalibCO_A);
                    myForm.SetCalibCO_Metric(CalibCO_Metric);
                    myForm.SetCalibMetric(CalibMetric);
                }

                //// Set Input A to Structure and B to Electronics
                CalibInputA = "Manufacturing Complexity for Structure";
                CalibInputB = "Manufacturing Complexity for Electronics";
                myForm.SetCalibInputA(CalibInputA);
                myForm.SetCalibInputB(CalibInputB);
                // Input B is also written back to the preferences, where CreateColumns reads it.
                myPrefs.CalibrationInput_B = CalibInputB;

                // The inputs are fixed in double mode, so the form's target input control is
                // disabled.
                myForm.SetEnablingOfTargetCOInput(false);
            }
            else
            {
                LoadFullCOInfo();
                FillLists();
                // Leaving double mode re-enables the target input and empties B, so B does not
                // keep its double-mode values.
                myForm.SetEnablingOfTargetCOInput(true);
                CalibCO_B = string.Empty;
                CalibInputB = string.Empty;
            }
        }

        /// <summary>
        /// Row 0 holds the headers and row 1 the values, and i advances one column per pair. A
        /// single calibration fills columns 0 to 5. Double calibration adds Input B at column 2 and
        /// moves the rest right, giving 7 columns, which matches SetDataSize.
        /// </summary>
        public void CreateColumns()
        {
            LogMsg("Append Calibration start");

            int i = 0;

            ExcelData excelData = new ExcelData();
            if (DoubleCalibCLicked)
            {
                excelData.SetDataSize(2, 7);
            }
            else
            {
                excelData.SetDataSize(2, 6);
            }

            excelData.SetCell(0, i, "Calibration Target");
            excelData.SetCell(1, i++, myPrefs.CalibrationMetric);
            excelData.SetCell(0, i, "Calibration Input A");
            excelData.SetCell(1, i++, myPrefs.CalibrationInput_A);

            if (DoubleCalibCLicked)
            {
                excelData.SetCell(0, i, "Calibration Input B");
                excelData.SetCell(1, i++, myPrefs.CalibrationInput_B);
            }

            excelData.SetCell(0, i, "Calibration Value");
            // The value cell is filled from CalibrationMetric, the same preference used for the
            // target cell above.
            excelData.SetCell(1, i++, myPrefs.CalibrationMetric);
            excelData.SetCell(0, i, "Calibration Tolerance");
            excelData.SetCell(1, i++, myPrefs.CalibrationTolerance.ToString());
            excelData.SetCell(0, i, "Calibration Max Tries");
            excelData.SetCell(1, i++, myPrefs.CalibrationMaxTries.ToString());
            excelData.SetCell(0, i, "Calibration Results");
            excelData.SetCell(1, i++, "Calibration Not Run");


            // Sends the table to the "PBS" sheet as a replace-or-append-by-header command, so a
            // column whose header already exists is a candidate for replacement instead of being
            // added again.
            ExcelSheetInfo newSheetData = new ExcelSheetInfo(myPrefs);
            newSheetData.EData = excelData;
            newSheetData.SheetId = "Cost Objects";
            newSheetData.SheetName = "PBS";
            newSheetData.FullSheetNameInfo = "PBS";
            newSheetData.CmdData = "0";
            newSheetData.Command = "ExcelCmd_ReplaceOrAppendColumnByHeader";

            // The filled sheet info is handed to the brain's EEC call.
            myBrain.EEC(newSheetData);

            LogMsg("CreateCOSheets end");
        }
        //=================================================================
        private void LoadFullCOInfo()
        {
            fullCOList = myBrain.GetCOList();
            isFullList = true;
        }

        private void LoadPartialCOInfo()
        {
            fullCOList = myBrain.GetCOListWithMCPLXSANDE();
            isFullList = false;
        }

        //=================================================================
        private void FillLists()
        {
            List<string> coA = new List<string>();
            coA.AddRange(GetCOListFromFileData());

            List<string> coB = new List<string>();
            coB.AddRange(GetCOListFromFileData());

            List<string> coMetric = new List<string>();
            coMetric.AddRange(GetCOListFromFileData());

            myForm.SetCalibCOListA(coA);
            myForm.SetCalibCOListB(coB);
            myForm.SetCalibCOListM(coMetric);
        }

        //=================================================================
        private List<string> GetCOListFromFileData()
        {
            return fullCOList.Select(z => z.Name).ToList();
        }

        //=================================================================
        private List<string> GetInputsForCO(string co)
        {
            List<string> inputs = new List<string>();
            IEnumerable<CostObjectDef> cor = fullCOList.Where(z => z.Name == co);
            if (cor.Count() > 0)
            {
                CostObjectDef c = cor.First();
                if (c != null)
                {
                    inputs.AddRange(c.GetInputNames());
                }
            }
            return inputs;
        }

        //=================================================================
        private List<string> GetMetricsForCO(string co)
        {
            List<string> metrics = new List<string>();
            IEnumerable<CostObjectDef> cor = fullCOList.Where(z => z.Name == co);
            if (cor.Count() > 0)
            {
                CostObjectDef c = cor.First();
                if (c != null)
                {
                    metrics.AddRange(c.GetMetricNames());
                }
            }
            return metrics;
        }

        //=================================================================
        private bool COBelongsToCOList(string co)
        {
            int count = fullCOList.Where(z => z.Name == co).Count();
            if (count > 0)
            {
                return true;
            }
            return false;
        }

        //=================================================================
        private bool InputBelongsTOCO(string co, string input)
        {
            List<string> myInput = GetInputsForCO(co);
            return myInput.Contains(input);
        }

        //=================================================================
        private bool MetricBelongsToCO(string co, string metric)
        {
            List<string> myMetrics = GetMetricsForCO(co);
            return myMetrics.Contains(metric);
        }

        //=================================================================
        private void LogMsg(string msg)
        {
            myBrain.LogMsg(msg);
        }
        //=================================================================
    }
}

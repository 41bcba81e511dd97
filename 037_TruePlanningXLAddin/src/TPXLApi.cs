/*
 * Exposes the add-in's operations to COM clients by forwarding each call to a MainViewModel,
 * usually passing the name of Excel's active workbook so the view model knows which workbook to
 * act on. Most methods wrap the forwarded call the same way: they call SetIsAPI(!displayErrorMsgs)
 * first and SetIsAPI(false) after, so API mode is set only for that one call, and
 * SetDisplayErrorMsgs decides which value is set. The selector dialogs are driven step by step. A
 * Launch method stores the child view model it gets back in a field, and the matching
 * SelectInputsMetrics_, FilterPbs_, SelectCalculators_ or SelectTemporals_ methods then act on
 * that stored object until the next Launch replaces it. Other methods read sheet data, flags,
 * messages and ribbon button states back out as arrays or scalars.
 */
#region

using System;
using System.Linq;
using System.Runtime.InteropServices;
using TruePlanningXLAddin.Engine;
using TruePlanningXLVM.ViewModels;
using Microsoft.Office.Interop.Excel;
using Microsoft.CSharp.RuntimeBinder;

#endregion

namespace TruePlanningXLAddin
{
    /// <summary>
    /// Defines the API interface
    /// </summary>
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.None)]
	public class TPXLApi : ITPXLApi_16_4, IDisposable
	{
		// The dotnet view model object
		private MainViewModel myVM;
		private TpXlEngine myEng;
        /// <summary>
        /// Selector view model returned by LaunchInputMetricSelector. It is null until that method
        /// runs, so every SelectInputsMetrics_ method needs LaunchInputMetricSelector called first
        /// or it throws NullReferenceException.
        /// </summary>
        private SelInputMetricsViewModel mySelInptMetVM;
        /// <summary>
        /// Set by LaunchCalculatorSelector and used by every SelectCalculators_ method; it is null
        /// until the first launch.
        /// </summary>
        private CalculatorSelectedViewModel myCalcSelectVM;
        /// <summary>
        /// Set by LaunchTemporalSelector and used by every SelectTemporals_ method; it is null
        /// until the first launch.
        /// </summary>
        private TemporalSelectedViewModel myTempSelectVM;
        /// <summary>
        /// Set by LaunchFilterPbsSelect and used by every FilterPbs_ method; it is null until the
        /// first launch.
        /// </summary>
        private InputViewPbsViewModel myInputViewVM;

		private bool disposed;
        /// <summary>
        /// Inverted when passed to SetIsAPI. The value false puts the view model in API mode, and
        /// true runs calls with API mode off.
        /// </summary>
        private bool displayErrorMsgs;

        public string status;

		// Constructor
		public TPXLApi(MainViewModel  inVM, TpXlEngine inE)
		{
			disposed = false;

			this.myVM = inVM;
			this.myEng = inE;

            // Starts false, so until SetDisplayErrorMsgs(true) is called, each wrapped call runs
            // with SetIsAPI(true).
            this.displayErrorMsgs = false;
		}

		/// <summary>
		/// Opens the project for the active workbook through the view model's ModelCenter route.
		/// Unlike OpenProject, no path or save options are passed.
		/// </summary>
		public void RunModelCenterProject()
		{
            // The same three steps repeat in most methods below: set API mode from the inverse of
            // displayErrorMsgs, make the view-model call, then set API mode back to false.
            myVM.SetIsAPI(!displayErrorMsgs);
            // ActiveWorkbook is read at call time, so the operation targets whichever workbook
            // Excel has active when the caller invokes it. With no workbook open, ActiveWorkbook
            // is null and reading Name throws.
            myVM.OpenProjectForModelCenter(Globals.ThisAddIn.Application.ActiveWorkbook.Name);
            myVM.SetIsAPI(false);
		}

        /// <summary>
        /// Forwards the project path, the calculate flag, the save-dialog option and the save-as
        /// file name unchanged, with the active workbook name placed first.
        /// </summary>
        public void OpenProject(string projectPath, bool calculate, string saveDialogOption, string saveAsFileName)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            myVM.OpenProject(Globals.ThisAddIn.Application.ActiveWorkbook.Name, projectPath, calculate, saveDialogOption, saveAsFileName);
            myVM.SetIsAPI(false);
        }

		public void CloseApplication(string workbookFileName, bool calculate, bool saveWorkbook, string saveDialogOption, string saveAsFileName)
		{
            myVM.SetIsAPI(!displayErrorMsgs);
            // The active workbook name and the calculate and save options are recorded here,
            // before Close. After Close, ActiveWorkbook refers to another workbook or to none.
            myVM.SetCloseApplicationVariables(Globals.ThisAddIn.Application.ActiveWorkbook.Name, calculate, saveDialogOption, saveAsFileName);

            ((Workbook)Globals.ThisAddIn.Application.ActiveWorkbook).Close(saveWorkbook, workbookFileName);
            // Reached only after Close returns. saveWorkbook and workbookFileName went to
            // Workbook.Close as its SaveChanges and Filename arguments.
            myVM.SetIsAPI(false);
		}

        /// <summary>
        /// Saves the project tied to the active workbook, and recalculates first if the view model
        /// acts on calculate that way.
        /// </summary>
        public void SaveProject(bool calculate)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            myVM.SaveProject(Globals.ThisAddIn.Application.ActiveWorkbook.Name, calculate);
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// fileName is the target for the save-as and is passed after the calculate flag.
        /// </summary>
        public void SaveAsProject(bool calculate, string fileName)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            myVM.SaveAsProject(Globals.ThisAddIn.Application.ActiveWorkbook.Name, calculate, fileName);
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// The argument order changes when forwarding: isMetricDefault moves ahead of fileName.
        /// usingCustomEscalation is also inverted, so its default false reaches the view model as
        /// true.
        /// </summary>
        public void CreateProject(string countryName, string escName, string pppYear, string fileName, bool isMetricDefault = false, bool usingCustomEscalation = false)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            myVM.CreateProject(Globals.ThisAddIn.Application.ActiveWorkbook.Name, countryName, escName, pppYear, isMetricDefault, fileName, !usingCustomEscalation);
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// Hands all calibration settings unchanged to SetupCalibrationForApi. No workbook name is
        /// passed, unlike RunCalibration.
        /// </summary>
        public void SetupCalibration2(string co_A, string inputA, string coMetric, string metric, double tolerance, int maxTries, bool doubleCalib, bool applyCalibrations)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            myVM.SetupCalibrationForApi(co_A, inputA, coMetric, metric, tolerance, maxTries, doubleCalib, applyCalibrations);
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// Wider signature that reuses SetupCalibration2 and passes on only the eight values that
        /// method takes. API mode is set inside SetupCalibration2, so this method does not set it
        /// itself.
        /// </summary>
        public void SetupCalibration(string co_A, string inputA, string coMetric, string metric, double tolerance, int maxTries, bool updateSheet, bool doubleCalib, bool highlightFailures, bool applyCalibrations)
        {
            this.SetupCalibration2(co_A, inputA, coMetric, metric, tolerance, maxTries, doubleCalib, applyCalibrations);
        }

        /// <summary>
        /// worksheetSetsChanged defaults to true when a caller omits it, and it is forwarded with
        /// the active workbook name.
        /// </summary>
        public void RunCalibration(bool worksheetSetsChanged = true)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            myVM.RunCalibration(Globals.ThisAddIn.Application.ActiveWorkbook.Name, worksheetSetsChanged);
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// Same defaulting as RunCalibration: omitting worksheetSetsChanged sends true to
        /// CalculateProject.
        /// </summary>
        public void Calculate(bool worksheetSetsChanged = true)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            myVM.CalculateProject(Globals.ThisAddIn.Application.ActiveWorkbook.Name, worksheetSetsChanged);
            myVM.SetIsAPI(false);
        }

        public void RunCalculators()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            myVM.RunCalculators(Globals.ThisAddIn.Application.ActiveWorkbook.Name);
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// Calls the same view-model LookUpValueInputInfo as the method below but returns the
        /// tuple's second array, Item2. The method below returns Item1.
        /// </summary>
        public string[] LookUpValueInputValues(string sheetName, int row, int col)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            var results = myVM.LookUpValueInputInfo(Globals.ThisAddIn.Application.ActiveWorkbook.Name, sheetName, row,col);
            myVM.SetIsAPI(false);
            return results.Item2;
        }

        /// <summary>
        /// Returns Item1 of the same lookup, so a caller wanting both arrays runs the lookup twice.
        /// </summary>
        public string[] LookUpValueInputInfo(string sheetName, int row, int col)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            var results = myVM.LookUpValueInputInfo(Globals.ThisAddIn.Application.ActiveWorkbook.Name, sheetName, row, col);
            myVM.SetIsAPI(false);
            return results.Item1;
        }

        /// <summary>
        /// Sends the chosen value for the lookup cell at row and col on sheetName to
        /// LookupCalcValues, together with the active workbook name.
        /// </summary>
        public void LookUpValueSelectValue(string sheetName, int row, int col, string value)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            myVM.LookupCalcValues(Globals.ThisAddIn.Application.ActiveWorkbook.Name, sheetName, row, col, value);
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// Both false arguments pass straight to LaunchInputMetricSelect. The returned view model
        /// replaces any earlier one and backs the SelectInputsMetrics_ calls that follow.
        /// </summary>
        public void LaunchInputMetricSelector()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            mySelInptMetVM = myVM.LaunchInputMetricSelect(false, false);
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// Requires LaunchInputMetricSelector to have run. Otherwise mySelInptMetVM is null and
        /// this throws NullReferenceException.
        /// </summary>
        public void SelectInputsMetrics_ImportFromPBS()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.mySelInptMetVM.ImportFromPBS();
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// colNumb is passed through without adjustment, unlike GetColumn and GetRow, which
        /// subtract one.
        /// </summary>
        public void SelectInputsMetrics_SetCurrentColumn(int colNumb)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.mySelInptMetVM.SetCurrentColumn(colNumb);
            myVM.SetIsAPI(false);
        }

        public void SelectInputsMetrics_AddColumn()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.mySelInptMetVM.AddColClicked();
            myVM.SetIsAPI(false);
        }

        public void SelectInputsMetrics_ClearCurrentColumn()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.mySelInptMetVM.ClearColumn();
            myVM.SetIsAPI(false);
        }

        public void SelectInputsMetrics_RemoveCurrentColumn()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.mySelInptMetVM.RemoveColumn();
            myVM.SetIsAPI(false);
        }

        public void SelectInputsMetrics_AddUnit()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.mySelInptMetVM.AddUnit();
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// value and type go to the selector's SetColumnData in that order.
        /// </summary>
        public void SelectInputsMetrics_SetColumnData(string value, string type)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.mySelInptMetVM.SetColumnData(value, type);
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// Returns the selector's column data as a two-dimensional object array, as produced by the
        /// view model.
        /// </summary>
        public object[,] SelectInputsMetrics_GetColumnData()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            var results =  this.mySelInptMetVM.GetColumnData();
            myVM.SetIsAPI(false);
            return results;
        }

        /// <summary>
        /// path is passed unchanged to the selector's GetTreeData.
        /// </summary>
        public object[,] SelectInputsMetrics_GetTreeData(string path)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            var results = this.mySelInptMetVM.GetTreeData(path);
            myVM.SetIsAPI(false);
            return results;
        }

        public void SelectInputsMetrics_RemoveAllColumns()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            System.Threading.Thread.CurrentThread.GetApartmentState();

            this.mySelInptMetVM.RemoveAllColumns();
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// Confirms through OKClicked. The field keeps the same view model afterwards, so further
        /// SelectInputsMetrics_ calls still reach it.
        /// </summary>
        public void SelectInputsMetrics_OK()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.mySelInptMetVM.OKClicked();
            myVM.SetIsAPI(false);
        }

        public void SelectInputsMetrics_Cancel()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.mySelInptMetVM.CancelClicked();
            myVM.SetIsAPI(false);
        }

        public void SelectInputsMetrics_IncludeAllInputs(bool includeAllInputs)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.mySelInptMetVM.IncludeAllInputsChanged(includeAllInputs);
            myVM.SetIsAPI(false);
        }

        public void SelectInputsMetrics_OnlyUpdateOutputsOnCalculate(bool onlyUpdate)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.mySelInptMetVM.UpdateOutputsOnlyOnCalculate(onlyUpdate);
            myVM.SetIsAPI(false);
        }

        public void SelectInputsMetrics_OnlyUpdateOutputsOnOpen(bool onlyUpdate)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.mySelInptMetVM.UpdateOutputsOnlyOnOpen(onlyUpdate);
            myVM.SetIsAPI(false);
        }

        public void CreateInputViewSheet(string inputViewName, string filterName)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// Stores the view model from CreateInputViewSheetViewModel(false). The FilterPbs_ methods
        /// throw NullReferenceException if called before this.
        /// </summary>
        public void LaunchFilterPbsSelect()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myInputViewVM = myVM.CreateInputViewSheetViewModel(false);
            myVM.SetIsAPI(false);
        }

        public void FilterPbs_OK()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            // IsCanceled is cleared before EvalIVVM receives the view model, so the evaluation
            // sees it as false whatever it held before.
            this.myInputViewVM.IsCanceled = false;
            myVM.EvalIVVM(myInputViewVM);
            myVM.SetIsAPI(false);
        }

        public void FilterPbs_Cancel()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myInputViewVM.CancelClicked();
            myVM.SetIsAPI(false);
        }

        public string[] FilterPbs_GetInputViewNames()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            // ToArray copies the names into a new array, so later changes to InputViewNames do not
            // alter what the caller received.
            var results = this.myInputViewVM.InputViewNames.ToArray();
            myVM.SetIsAPI(false);
            return results;
        }

        public void FilterPbs_SetInputViewName(string inputViewName)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myInputViewVM.SetInputViewName(inputViewName);
            myVM.SetIsAPI(false);
        }

        public string[] FilterPbs_GetFilterOptions()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            // Copied into a new array in the same way as the input view names.
            var results = this.myInputViewVM.CostObjectFilterOptions.ToArray();
            myVM.SetIsAPI(false);
            return results;
        }

        public void FilterPbs_SetFilterOption(string filterOption)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myInputViewVM.SetFilterOption(filterOption);
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// The false argument goes to the view model's LaunchCalculatorSelector. The returned
        /// object backs every SelectCalculators_ method until the next launch.
        /// </summary>
        public void LaunchCalculatorSelector()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            System.Threading.Thread.CurrentThread.GetApartmentState();

            this.myCalcSelectVM = myVM.LaunchCalculatorSelector(false);
            myVM.SetIsAPI(false);
        }

        public void SelectCalculators_OK()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myCalcSelectVM.OKClicked();
            myVM.SetIsAPI(false);
        }

        public void SelectCalculators_Clear()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myCalcSelectVM.ClearButtonPressed();
            myVM.SetIsAPI(false);
        }

        public void SelectCalculators_SelectForAdd(string calculator)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            // The calculator name is handed to SelectedToBeTreeNode as given.
            this.myCalcSelectVM.SelectedToBeTreeNode(calculator);
            myVM.SetIsAPI(false);
        }

        public void SelectCalculators_SelectForRemoval(string calculator)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myCalcSelectVM.CalculatorSelectedForRemoval(calculator);
            myVM.SetIsAPI(false);
        }

        public void SelectCalculators_Add()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myCalcSelectVM.AddButtonPressed();
            myVM.SetIsAPI(false);
        }

        public void SelectCalculators_Remove()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myCalcSelectVM.RemoveButtonPressed();
            myVM.SetIsAPI(false);
        }

        public void SelectCalculators_Cancel()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myCalcSelectVM.CancleClicked();
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// Returns the selected calculators as a two-dimensional object array built by the selector
        /// view model.
        /// </summary>
        public object[,] SelectCalculators_GetSelectedCalculators()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            var results =  this.myCalcSelectVM.GetSelectedCalculators();
            myVM.SetIsAPI(false);
            return results;
        }

        public object[,] SelectCalculators_GetTreeData(string path)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            var results = this.myCalcSelectVM.GetTreeData(path);
            myVM.SetIsAPI(false);
            return results;
        }

        /// <summary>
        /// Same launch scheme as the calculator selector: the returned temporal view model is
        /// stored and reused by every SelectTemporals_ method.
        /// </summary>
        public void LaunchTemporalSelector()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myTempSelectVM = myVM.LaunchTemporalSelect(false);
            myVM.SetIsAPI(false);
        }

        public void SelectTemporals_OK()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myTempSelectVM.OKClicked();
            myVM.SetIsAPI(false);
        }

        public void SelectTemporals_Clear()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myTempSelectVM.ClearButtonPressed();
            myVM.SetIsAPI(false);
        }

        public void SelectTemporals_SelectForAdd(string temporal)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myTempSelectVM.SelectedToBeTreeNode(temporal);
            myVM.SetIsAPI(false);
        }

        public void SelectTemporals_SelectForRemoval(string temporal)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            // The temporal view model uses InputSelectedForRemoval, while the calculator view
            // model uses CalculatorSelectedForRemoval.
            this.myTempSelectVM.InputSelectedForRemoval(temporal);
            myVM.SetIsAPI(false);
        }

        public void SelectTemporals_Add()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myTempSelectVM.AddButtonPressed();
            myVM.SetIsAPI(false);
        }

        public void SelectTemporals_Remove()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myTempSelectVM.RemoveButtonPressed();
            myVM.SetIsAPI(false);
        }

        public void SelectTemporals_Cancel()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myTempSelectVM.CancleClicked();
            myVM.SetIsAPI(false);
        }

        public object[,] SelectTemporals_GetSelectedTemporals()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            var results = this.myTempSelectVM.GetSelectedTemporals();
            myVM.SetIsAPI(false);
            return results;
        }

        public object[,] SelectTemporals_GetTreeData(string path)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            var results = this.myTempSelectVM.GetTreeData(path);
            myVM.SetIsAPI(false);
            return results;
        }

        /// <summary>
        /// Each boolean is forwarded in the same order to the view model's SelectProjectData.
        /// Unlike most methods, no workbook name is passed.
        /// </summary>
        public void SelectProjectData(bool projectProperties, bool worksheetSets, bool escalations, bool uncertainty, bool attributes, bool notes, bool activities, bool resources, bool findingsActResMultipliers)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            this.myVM.SelectProjectData(projectProperties, worksheetSets, escalations, uncertainty, attributes, notes, activities, resources, findingsActResMultipliers);
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// Runs the input comparison for the active workbook.
        /// </summary>
        public void InputDiff()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            myVM.InputDiff(Globals.ThisAddIn.Application.ActiveWorkbook.Name);
            myVM.SetIsAPI(false);
        }

        public void PivotData()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            myVM.GetPivotData(Globals.ThisAddIn.Application.ActiveWorkbook.Name);
            myVM.SetIsAPI(false);
        }

        public void GenerateFindingsSheet()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            myVM.FindingsFullLoad(Globals.ThisAddIn.Application.ActiveWorkbook.Name);
            myVM.SetIsAPI(false);
        }

        public void SetUpMCOptimizer()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            myVM.SetupMCOptimizer(Globals.ThisAddIn.Application.ActiveWorkbook.Name);
            myVM.SetIsAPI(false);
        }

        public void DetailedMCResults()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            // Uses the row of the active cell and the name of the active sheet. The cast to
            // Worksheet throws InvalidCastException when the active sheet is a chart sheet.
            int row = Globals.ThisAddIn.Application.ActiveCell.Row;
            string name = ((Worksheet)Globals.ThisAddIn.Application.ActiveSheet).Name;
            myVM.DetailedMCResults(Globals.ThisAddIn.Application.ActiveWorkbook.Name, row, name);
            myVM.SetIsAPI(false);
        }

        /// <summary>
        /// Reads a sheet by name. textOnly defaults to false and is forwarded unchanged.
        /// </summary>
        public object[,] GetSheetData(string sheetName, bool textOnly = false)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            var results = this.myVM.GetSheetDataByName(sheetName, textOnly);
            myVM.SetIsAPI(false);
            return results;
        }

        public object[,] GetColumn(int column, string sheetName, bool textOnly = false)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            // Callers pass 1-based column numbers as Excel shows them, and subtracting one gives
            // the zero-based index the view model receives. For example, column 3 is sent as 2.
            var results = this.myVM.GetColumn(column - 1, sheetName, textOnly);
            myVM.SetIsAPI(false);
            return results;
        }

        public object[,] GetRow(int row, string sheetName, bool textOnly = false)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            // Same 1-based to zero-based shift as GetColumn: row 1 is sent as 0.
            var results = this.myVM.GetRow(row - 1, sheetName, textOnly);
            myVM.SetIsAPI(false);
            return results;
        }

        public string GetCurrentProject()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            var results = this.myVM.GetCurrentProject();
            myVM.SetIsAPI(false);
            return results;
        }

        /// <summary>
        /// Builds the favorite report named favoriteName for the given row of the active workbook
        /// through FavoritesReportWithoutDialog. row is forwarded without adjustment.
        /// </summary>
        public object[,] GetReport(int row, string favoriteName)
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            var results = this.myVM.FavoritesReportWithoutDialog(Globals.ThisAddIn.Application.ActiveWorkbook.Name,
                                                                 row, favoriteName);
            myVM.SetIsAPI(false);
            return results;
        }

        /// <summary>
        /// Returns the view model's calculated flag.
        /// </summary>
        public bool GetCalculatedFlag()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            var results = this.myVM.GetCalculatedFlag();
            myVM.SetIsAPI(false);
            return results;
        }

        /// <summary>
        /// Returns the view model's project-saved flag.
        /// </summary>
        public bool GetProjectSavedFlag()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            var results = this.myVM.GetProjectSavedFlag();
            myVM.SetIsAPI(false);
            return results;
        }

        /// <summary>
        /// Returns one row per ribbon control, with its label in column 0 and its Enabled state in
        /// column 1, read from the ribbon at call time.
        /// </summary>
        public object[,] GetButtonStates()
        {
            myVM.SetIsAPI(!displayErrorMsgs);
            // The declared 18 rows must match the number of initializer rows or the code does not
            // compile. Rows keep the listed order, with Open at index 0 through the Help menu at
            // index 17, so inserting a control shifts the index of every control after it.
            object[,] results = new object[18, 2] {
                                               {Globals.Ribbons.TpXlRibbon.btn_Open.Label, Globals.Ribbons.TpXlRibbon.btn_Open.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.btn_Save.Label, Globals.Ribbons.TpXlRibbon.btn_Save.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.btn_SaveAs.Label, Globals.Ribbons.TpXlRibbon.btn_SaveAs.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.btn_Create.Label, Globals.Ribbons.TpXlRibbon.btn_Create.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.btn_Calc.Label, Globals.Ribbons.TpXlRibbon.btn_Calc.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.btn_RunCalc.Label, Globals.Ribbons.TpXlRibbon.btn_RunCalc.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.btn_calcLookup.Label, Globals.Ribbons.TpXlRibbon.btn_calcLookup.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.btn_SetupCalibration.Label, Globals.Ribbons.TpXlRibbon.btn_SetupCalibration.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.btn_RunCalib.Label, Globals.Ribbons.TpXlRibbon.btn_RunCalib.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.btn_SelInpMet.Label, Globals.Ribbons.TpXlRibbon.btn_SelInpMet.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.btn_SelCalculators.Label, Globals.Ribbons.TpXlRibbon.btn_SelCalculators.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.btn_SelTemporals.Label, Globals.Ribbons.TpXlRibbon.btn_SelTemporals.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.btn_Prefs.Label, Globals.Ribbons.TpXlRibbon.btn_Prefs.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.btn_findingsFull.Label, Globals.Ribbons.TpXlRibbon.btn_findingsFull.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.btn_InputDiff.Label, Globals.Ribbons.TpXlRibbon.btn_InputDiff.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.menu_MC.Label, Globals.Ribbons.TpXlRibbon.menu_MC.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.btn_GetPivot.Label, Globals.Ribbons.TpXlRibbon.btn_GetPivot.Enabled},
                                               {Globals.Ribbons.TpXlRibbon.menu_Help.Label, Globals.Ribbons.TpXlRibbon.menu_Help.Enabled},
                   };

            myVM.SetIsAPI(false);
            return results;
        }

        /// <summary>
        /// Reads the view model's message without changing API mode.
        /// </summary>
        public string GetAPIMessage()
        {
            return myVM.GetAPIMessage();
        }

        /// <summary>
        /// Standard pattern: Dispose(bool) does the work, and SuppressFinalize tells the garbage
        /// collector that no finalizer run is needed for this object.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Takes effect from the next wrapped call. With true, those calls set SetIsAPI(false);
        /// with false, they set SetIsAPI(true).
        /// </summary>
        public void SetDisplayErrorMsgs(bool displayErrorMsgs)
        {
            this.displayErrorMsgs = displayErrorMsgs;
        }

        /// <summary>
        /// Only sets the disposed flag. A repeat call returns at once.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposed)
                return;


            disposed = true;
        }
    }
}

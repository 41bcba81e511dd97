/*
 * Declares the CurrentOperation state enum and the IBrain contract that the partial Brain class
 * implements. The contract covers opening, saving, calculating and calibrating projects, finding
 * and validating sheets, filling Excel from project data, reporting sheet edits, preferences, and
 * status and error messages. The current state is stored with SetCurrentOperation and read back
 * with GetCurrentOperation, so code can check what is running before it acts.
 */
using System;
using System.Collections.Generic;
using TruePlanningXLDomain;

namespace TruePlanningXLBrain {
	/// <summary>
	/// Several names share one value, so ToString on such a value may return any name with that
	/// value. A switch cannot use two aliases of one value as separate case labels, because that is
	/// a duplicate case.
	/// </summary>
	public enum CurrentOperation {
		NOOP, OPEN, CALCULATE, SAVE, OK, CREATEPROJECT,
		Normal, ShowData, ApplyModel, Importing, ReportsView,
		/// <summary>
		/// Idle, None and NONE all equal NOOP. NOOP is the first member and has the value zero, so
		/// default(CurrentOperation) and an uninitialised field both compare equal to every one of
		/// these names.
		/// </summary>
		Idle = NOOP, None = NOOP, NONE = NOOP, OpenProject = OPEN, ProjectLoad = OPEN, CalculateProject = CALCULATE,
		/// <summary>
		/// SEL_INPMET_FORM is not a separate state; it has the same value as OK, so a test for
		/// either name matches both.
		/// </summary>
		SaveProject = SAVE, CreateProject = CREATEPROJECT, SEL_INPMET_FORM = OK
	}
	
	/// <summary>
	/// Brain is declared as a partial class implementing this interface, so each member here may be
	/// defined in any of its partial files.
	/// </summary>
	public interface IBrain {
		#region Old Stuff
		void DoSomething(string x);
		void LoadPreferences();
		bool OpenTruePlanningProject(string tpFileName);
		#endregion
		
		string FileSelectDialog();
		string GetProjectVersionStatus(string projectPath);
		List<ExcelData> GED();

		bool CheckForSheetById(string id);
        /// <summary>
        /// These three setters store sheet-ID validation results. ValidateSheetIDs and
        /// GetSheetIDsInvalidMsg are the matching members that report validity.
        /// </summary>
        void SetAreSheetIDsValid(bool areSheetIDsValid);
        void SetRepeatedSheetIDs(List<String> repeatedSheetIDs);
        void SetRepeatedCompoundSheetIDs(Dictionary<String, List<String>> repeatedCompoundSheetIDs);
        bool ValidPBSSheetExists();

		object[,] CreateReportSheet(string favoriteName, int row);
		List<string> GetReportNames();
		
		void ExcelSheetChanged(string sheetName, int row, int column, object[,] value2, string sheetId);

		void UpdateCOSheets();
		void CreateCOSheets();
		void CreateCOSheetAllInputs();
		
		/// <summary>
		/// Default parameter values are taken from the declaration the caller compiles against. A
		/// call through IBrain therefore gets true and false here, even if Brain's own signature
		/// declares different defaults.
		/// </summary>
		void FillExcelFromProject(bool fillCalculators = true, bool canSetRunToYes = false);
		void FillExcelFromPreferences();
		void FillProjectPropertiesIfNeeded();
		void SavePreferenceData();
		
		void SendMsg(String msg);
		void SendStatus(String msg);
		void LogMsg(string msg);
		void SendErrMsg(String msg, string details);
		
		void SetOriginalWorkbookName(string workbook);

		void FindingsFullLoad();
		void InputDiff();

		void SetExcelData(List<ExcelData> inData);
		void SetTPFileName(string fileName);
		string GetTPFileName();
		bool GetProjectDirty();
		bool GetExcelDirty();
		string GetOriginalWorkBookName();
		void Clean();
		/// <summary>
		/// Only fillCalculators is required. Callers through this interface get newWorksheet as
		/// false and worksheetSetSheetChanged as true unless they pass them.
		/// </summary>
		void CalculateProject(bool fillCalculators, bool newWorksheet = false, bool worksheetSetSheetChanged = true);
		void CreateInputViewPbsSheet(string inputViewName, string filterName);
		List<string> GetFilterNames();
		bool ValidateSheetIDs();
		bool ValidatePbsID();
		string GetSheetIDsInvalidMsg();
		void SaveTruePlanningProject();
		bool SaveAsTruePlanningProject(string saveAsFileName);

		bool StopTruePlanning(string wbName);

		string CheckSheetIsSetUpForCalibration();
		/// <summary>
		/// Both calibration calls default the worksheet-set flag to true. Call
		/// CheckSheetIsSetUpForCalibration first to get its message about the sheet's setup.
		/// </summary>
		void CalibrateBasic(bool worksheetSetsChanged = true);
		void CalibrateDouble(bool worksheetSetsChanged = true);
		string LRS(string resId);
		void EEC(ExcelSheetInfo esi);
		
		List<CostObjectDef> GetCOList();
		List<CostObjectDef> GetCOListWithMCPLXSANDE();
		bool AnyInputMetricSelected();
		void SetResourceValue(string val);

		Preferences GetPreferences();
		void UpdatePreferences(Preferences inPrefs);
		void SetProjectDataPreferences(bool projectProperties, bool worksheetSets, bool escalations, bool uncertainty, bool attributes, bool notes, bool activities, bool resources, bool findingsActResMultipliers);
		void SetExcelScreenUpdating(bool updateScreen);

		void FixSelectionDisplayToShort(ExcelData inED);
		void FixSelectionShortToDisplay(ExcelData inED);

		void CreateTruePlanningProject(string countryName, string escName, string pppYear, bool isMetricDefault, string fileName = null);

		void AddGlobalEscalationSet(string escName, string fileName);
		void RemoveGlobalEscalation(string escalationName);
		
		void CreateTemporalSheets();
		void CreateCalculatorSheets();
		void ApiOpenProjectForModelCenter();


		bool IsProjectOpen();
		void SetCurrentOperation(CurrentOperation inOp);
		CurrentOperation GetCurrentOperation();
		void FillInTemporalSheets();
		void SetCurTPVersion(string inVersion);
		void SelectSheetByName(string sheetName);
		string GetCurrentSheet();
		List<String> GetListOfSheets();
		void SelectSheetById(string sheetId);
		bool TestAndNotifyTPProjectOpen();
		void FillPBSSheet();
		void FillInCalculatorSheets();
		List<String> GetCalculatorDefinitionData(bool includeType);
		List<CatalogDef> GetCatalogTreeData(bool sortAlpha);
		List<CatalogDef> GetCatalogTreeOfTemporals(bool sortAlpha);
		bool RunCalculators(bool createProject = false);
		Tuple<string, string, string, string, string, List<string>, List<string>> GetCalculatorInputValues(string sheetName, int row, int col);
		void UpdateCellOnSheet(string sheetName, int row, int col, string val);
		void GetPivotData();
		void SetYesNo(bool inIsYes);
		bool CheckIsYes();
		void SetCalculatorRunYes(int row, int column, string calcName, object[,] range);
		void AskYesNo(string inTitle, string inMsg);
		void RunWizards();
		
		List<string> GetCreateProjectDefaultValues();
		void SetCreateProjectDefaultValues(string defaults);
		Tuple<List<string>, List<string>, List<string>> GetCreateProjectInfoLists();
		List<string> GetInputViewNames();
		SortedDictionary<int, InputMetricSelection> GetSetInpMetDataFromPBS();
		List<int> FindMCOptimizerColumnsInInpMetData();
		SortedDictionary<int, InputMetricSelection> AddMCOptimizerColumnstoInpMetData(SortedDictionary<int, InputMetricSelection> sd);
		void GetDetailedMCResults(int row);

		ExcelData GetSheetDataByName(string sheetName, bool textOnly = false);
		/// <summary>
		/// Brain's sheet-name lookup passes the command string "ExcelCmd_GetAllSheetInfo" with an
		/// empty sheet ID to the related GetMultipleSheetsData call. The cmd argument here is a
		/// command string of that same form.
		/// </summary>
		ExcelData GetSingleSheetData(string cmd, string sheetId);
		void SetDecimalSeparator(string separator);
		void SetIsAPI(bool isAPI);
		bool GetIsAPI();
		void SetAPIMessage(string apiMessage);
		string GetAPIMessage();
		bool CheckForSheetByTwoPartId(string a1SheetId, string b1SheetId);
		void ActivateSheetBySheetId(string a1SheetId, string b1SheetId);

		/// <summary>
		/// StorePbsStructure saves a structure that VerifyPbsStructure later checks, returning a
		/// string. ClearPbsStructure discards it, so call these in store, verify, clear order.
		/// </summary>
		void StorePbsStructure();
		string VerifyPbsStructure();
		void ClearPbsStructure();
    }


}

/*
 * ITPXLApi is the COM-visible automation surface of the add-in. Through it, scripts and other COM
 * clients open, create, save and close projects, set up and run calibrations and calculations, and
 * read sheet data as two-dimensional arrays. They also drive the input/metric, calculator and
 * temporal selectors through separate launch, edit, OK and Cancel calls, then read status flags
 * and messages. It holds no logic, and an implementing class supplies every behavior.
 */
using Microsoft.Office.Interop.Excel;
using System.Runtime.InteropServices;
using TruePlanningXLAddin.DAL;
using TruePlanningXLDAL;
using TruePlanningXLDomain;
using TruePlanningXLVM;
using WinForms = System.Windows.Forms;

using Application = Microsoft.Office.Interop.Excel.Application;

namespace TruePlanningXLAddin
{
    /// <summary>
    /// ComVisible(true) exposes this interface to COM, and with no InterfaceType attribute it is
    /// exported as a dual interface. The declaration order of members therefore fixes its vtable
    /// layout, and inserting, removing or reordering members breaks early-bound COM clients built
    /// against it.
    /// </summary>
    [ComVisible(true)]
    public interface ITPXLApi
    {
        void RunModelCenterProject();
        void OpenProject(string projectPath
                        , bool calculate
                        , string saveDialogOption
                        , string saveAsFileName);
        void CloseApplication(string workbookFileName
                            , bool calculate
                            , bool saveWorkbook
                            , string saveDialogOption
                            , string saveAsFileName);
        void SaveProject(bool calculate);
        void SaveAsProject(bool calculate, string fileName);
        /// <summary>
        /// isMetricDefault and isEscalationDefault default to false, so managed callers may omit
        /// them, while the first four arguments are always required.
        /// </summary>
        void CreateProject(string countryName, string escName, string pppYear, string fileName, bool isMetricDefault = false, bool isEscalationDefault = false);
        void SetupCalibration2(string co_A,
                              string inputA,
                              string coMetric,
                              string metric,
                              double tolerance,
                              int maxTries,
                              bool doubleCalib,
                              bool applyCalibrations);
        /// <summary>
        /// SetupCalibration adds updateSheet and highlightFailures to SetupCalibration2's
        /// parameters and keeps the shared ones in the same order.
        /// </summary>
        void SetupCalibration(string co_A,
                              string inputA,
                              string coMetric,
                              string metric,
                              double tolerance,
                              int maxTries,
                              bool updateSheet,
                              bool doubleCalib,
                              bool highlightFailures,
                              bool applyCalibrations);
        /// <summary>
        /// RunCalibration and Calculate both default worksheetSetsChanged to true, so omitting it
        /// passes true.
        /// </summary>
        void RunCalibration(bool worksheetSetsChanged = true);
        void Calculate(bool worksheetSetsChanged = true);
        void RunCalculators();
        /// <summary>
        /// The three lookup members address a cell by sheet name followed by row and column
        /// numbers. The first two return string arrays, and the third passes a chosen string value.
        /// </summary>
        string[] LookUpValueInputValues(string sheetName,
            int row,
            int col);
        string[] LookUpValueInputInfo(string sheetName,
           int row,
           int col);
        void LookUpValueSelectValue(string sheetName,
            int row,
            int col,
            string value);
        void SelectProjectData(bool projectProperties,
            bool worksheetSets,
            bool escalations,
            bool uncertainty,
            bool attributes,
            bool notes,
            bool activities,
            bool resources,
            bool findingsActResMultipliers);
        void InputDiff();
        void GenerateFindingsSheet();
        void SetUpMCOptimizer();
        void DetailedMCResults();
        /// <summary>
        /// The object[,] results are two-dimensional arrays, which COM marshals as a SAFEARRAY of
        /// VARIANT, the same shape Excel uses for range values. textOnly defaults to false.
        /// </summary>
        object[,] GetSheetData(string sheetName, bool textOnly = false);
        object[,] GetColumn(int column, string sheetName, bool textOnly = false);
        object[,] GetRow(int row, string sheetName, bool textOnly = false);

        // Input and Metric Selector
        void LaunchInputMetricSelector();
        void SelectInputsMetrics_ImportFromPBS();
        void SelectInputsMetrics_SetCurrentColumn(int colNumb);
        void SelectInputsMetrics_ClearCurrentColumn();
        void SelectInputsMetrics_RemoveCurrentColumn();
        void SelectInputsMetrics_RemoveAllColumns();
        void SelectInputsMetrics_AddColumn();
        void SelectInputsMetrics_AddUnit();
        void SelectInputsMetrics_SetColumnData(string value, string type);
        object[,] SelectInputsMetrics_GetColumnData();
        object[,] SelectInputsMetrics_GetTreeData(string path);
        void SelectInputsMetrics_OK();
        void SelectInputsMetrics_Cancel();
        void SelectInputsMetrics_IncludeAllInputs(bool includeAllInputs);
        void SelectInputsMetrics_OnlyUpdateOutputsOnCalculate(bool onlyUpdate);
        void SelectInputsMetrics_OnlyUpdateOutputsOnOpen(bool onlyUpdate);
        void CreateInputViewSheet(string inputViewName, string filterName);

        // Calculator Selector
        void LaunchCalculatorSelector();
        void SelectCalculators_OK();
        void SelectCalculators_Clear();
        void SelectCalculators_SelectForAdd(string calculator);
        void SelectCalculators_SelectForRemoval(string calculator);
        void SelectCalculators_Add();
        void SelectCalculators_Remove();
        void SelectCalculators_Cancel();
        object[,] SelectCalculators_GetSelectedCalculators();
        object[,] SelectCalculators_GetTreeData(string path);
        
        // Temporal Selector
        void LaunchTemporalSelector();
        void SelectTemporals_OK();
        void SelectTemporals_Clear();
        void SelectTemporals_SelectForAdd(string temporal);
        void SelectTemporals_SelectForRemoval(string temporal);
        void SelectTemporals_Add();
        void SelectTemporals_Remove();
        void SelectTemporals_Cancel();
        object[,] SelectTemporals_GetSelectedTemporals();
        object[,] SelectTemporals_GetTreeData(string path);
        /// <summary>
        /// These getters hand project state, button states and an API message to a COM caller as
        /// plain strings, booleans and arrays.
        /// </summary>
        string GetCurrentProject();
        bool GetCalculatedFlag();
        bool GetProjectSavedFlag();
        object[,] GetButtonStates();
        string GetAPIMessage();
        object[,] GetReport(int row, string favoriteName);
        void SetDisplayErrorMsgs(bool displayErrorMsgs);
    }
}

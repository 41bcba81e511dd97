/*
 * Declares the calls made against a project: opening, calculating and saving it, reading sheet
 * data, and writing edits back. Reads return lists of ExcelData, usually chosen by a project name
 * and sometimes narrowed by a headers list. Most writes take a list of TPTuple plus a cmdData
 * string and return a string, and many Get methods have a matching Update method. Some calls, such
 * as SaveProject, take no project name, so they act on whatever the implementing object holds.
 */
using System.Collections.Generic;
using TruePlanningXLDomain;


namespace TruePlanningXLDAL
{
    public interface ITPBridge
    {
        
        string OpenProject(string projname);
        bool IsProjectResultDirty(string projname);
        /// <summary>
        /// Unlike the other reads, this returns a single ExcelData and takes a file name rather
        /// than a project name.
        /// </summary>
        ExcelData TestFileImport(string fileName);
        List<ExcelData> FindingsFullInputs(string projName);
        List<ExcelData> GetFindingSheetData(string projName, bool IncludeActResMultipliers);
        List<ExcelData> GetMCOptimizerData(string projName, string costObjectUserName);
        List<ExcelData> GetInputDiff(string projName);
        /// <summary>
        /// This group takes only a headers list and no project name, so none of these results is
        /// chosen by project through its parameters.
        /// </summary>
        List<ExcelData> GetInputDetails(List<string> headers);
        List<ExcelData> GetMetricDetails(List<string> headers);
        List<ExcelData> GetDataUnitConversions(List<string> headers);
        List<ExcelData> GetVisibleCalcInfo(string calcName, List<string> shortNameList);
        List<ExcelData> GetSelectionLists(List<string> headers);
        List<ExcelData> GetGlobalCVFactors(List<string> headers);
        List<ExcelData> GetGlobalEscalations(List<string> headers);
        List<ExcelData> GetDataTypes(List<string> headers);
        List<ExcelData> GetCostObjects(List<string> headers);
        /// <summary>
        /// Chosen by a path rather than a project name; GetCalculatorDefinitionData below takes no
        /// argument at all.
        /// </summary>
        List<ExcelData> GetProjectVersionStatus(string path);
        List<ExcelData> GetCalculatorDefinitionData();
        List<ExcelData> FindingsFullMetrics(string projName);
        List<ExcelData> FindingsFullAttributes(string projName);
        List<ExcelData> GetInputSubsetData(string projName, List<string> headers);
        /// <summary>
        /// Returns plain strings instead of ExcelData, looked up by a file name plus headers.
        /// </summary>
        List<string> GetReportNames(string TPFileName, List<string> headers);
        string TestFastComNativeUpdate(List<TPTuple> data, string cmdData);
        string TestFastComNativeUpdateTemporals(List<TPTuple> data, string cmdData);
        List<ExcelData> GetMetricData(string projName);
        List<ExcelData> GetMetricSubsetData(string projName, List<string> headers);
        /// <summary>
        /// Takes no file or project name; SaveAsProject is the variant that receives a target file
        /// name.
        /// </summary>
        void SaveProject();
        void SaveAsProject(string fileName);
        void StopPipeServer();

        

        //grid view data calls
        List<ExcelData> GetAllProjectInputHeaders(string projName);
        List<ExcelData> GetAllProjectMetricHeaders(string projName);

        //worksheets
        List<ExcelData> GetWorksheetSetData(string projName);
        string UpdateWorksheetSetData(List<TPTuple> data, string cmdData);


        //attributes
        string UpdateAttributeData(List<TPTuple> data, string cmdData);
        List<ExcelData> GetAttributeData(string projName);
        void CalculateProject(string projName);
        /// <summary>
        /// These two sit in the attributes group but use the same tuple-list and cmdData shape as
        /// the update calls.
        /// </summary>
        string CreateProject(List<TPTuple> data, string cmdData);
        string AddGlobalEscalationSet(List<TPTuple> data, string cmdData);

        //notes
        List<ExcelData> GetNoteData(string projName);
        string UpdateNoteData(List<TPTuple> data, string cmdData);
        List<ExcelData> GetAllNoteHeaders(string projName);

        //activity/resource

        List<ExcelData> GetActResData(string projName, List<string> headers);
        List<ExcelData> GetActResDataSubset(string projName, List<string> headers);
        string UpdateActivityDates(List<TPTuple> data, string cmdData);

        //calculator
        List<ExcelData> GetCalculatorInputDefinitionData(List<string> headers);
        List<ExcelData> GetCalculatorInputData(string projName, List<string> calcInfo);
        List<ExcelData> GetCalculatorOutputData(string projName, List<string> calcInfo);
        string UpdateSingleCalculator(List<TPTuple> data, string cmdData);
        string UpdateSingleCalculatorUnits(List<TPTuple> data, string cmdData);

        //pivot
        List<ExcelData> GetPivotData(string projName);

        //escalations
        List<ExcelData> GetEscData(string projName);

        //input views
        List<ExcelData> GetInputViews(string projName);
        /// <summary>
        /// Returns one ExcelData rather than a list, picked by both a view name and a filter name.
        /// </summary>
        ExcelData GetInputViewData(string projName, string inputViewName, string filterName);
        List<ExcelData> GetFilterNames(string projName);

        string UpdateEscData(List<TPTuple> data, string cmdData);
        string UpdateActivityData(List<TPTuple> data, string cmdData);
        string UpdateResourceData(List<TPTuple> data, string cmdData);
        string UpdateGlobalEscData(List<TPTuple> data, string cmdData);
        /// <summary>
        /// Takes only the set's name, unlike the tuple-based add and update calls around it.
        /// </summary>
        string RemoveGlobalEscalationSet(string escalationName);

        //calibration
        string UpdateCalibrationData(List<TPTuple> data, string cmdData);
        List<ExcelData> RunCalibrations(string projName);
        /// <summary>
        /// Takes tuples without a cmdData string, and AddWorksheetSet below takes a single string.
        /// </summary>
        string AddEscalationSet(List<TPTuple> data);
        string AddWorksheetSet(string data);
        /// <summary>
        /// The getter returns a list for a project, while the setter takes one string and no
        /// project name.
        /// </summary>
        List<string> GetDefaultCountryEscNames(string projName);
        void SetDefaultCountryEscNames(string defaults);

        //project property
        List<ExcelData> GetProjectPropertyData(string projName);
        string UpdateProjectPropertyData(List<TPTuple> data, string cmdData);

        //uncertainty
        List<ExcelData> GetUncertaintyData(string projName);
        string UpdateUncertaintyData(List<TPTuple> data, string cmdData);

        //dump
        List<ExcelData> GetActivityData(string projName);
        List<ExcelData> GetResourceData(string projName);

        //inputs
        List<ExcelData> GetInputSubsetUnitsData(string projName, List<string> headers);
        List<ExcelData> GetMetricSubsetUnitsData(string projName, List<string> headers);
        /// <summary>
        /// Write counterpart to the two units reads above, with the shared tuple-list and cmdData
        /// shape.
        /// </summary>
        string UpdateInputUnits(List<TPTuple> data, string cmdData);

        //report
        List<ExcelData> GetReportData(string projName, List<string> reportInfo);


        //wizard
        List<ExcelData> GetWizardData(string projName);

        string UpdateWizardData(List<TPTuple> data, string cmdData);

        void TPBootstrap();
    }
}

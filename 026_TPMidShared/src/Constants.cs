/*
 * Collects the fixed strings that both ends of the JSON command channel must agree on: command
 * names sent in the "command" property, the success and error markers, and registry, file and
 * delimiter settings. Only the values travel, and they are compared as exact strings, so a field
 * name is no guide to its wire text. Several values lack the "Cmd" prefix their names carry, and
 * some names differ from their values outright. Changing any value breaks a peer built with the
 * old one.
 */
using System;
using System.Collections.Generic;

namespace TPMidShared
{
    /// <summary>
    /// Plain holder with no behavior; every member is static, so it is used without creating an
    /// instance.
    /// </summary>
    public class Constants
    {

        /// <summary>
        /// The first eight command values are bare command words. From CmdGetWorksheetSetData on,
        /// most values repeat the field name including its "Cmd" prefix. A peer must send exactly
        /// the text the value holds, not the field name.
        /// </summary>
        public const string CmdGetFindingSheetData = "GetFindingSheetData";
        public const string CmdGetFindingSheetDataHeader = "GetFindingSheetDataHeader";
        public const string CmdGetInputData = "GetInputData";
        public const string CmdGetAllInputHeaders = "GetAllInputHeaders";
        public const string CmdGetAllMetricHeaders = "GetAllMetricHeaders";
        public const string CmdGetInputSubset = "GetInputSubset";
        public const string CmdGetMetricData = "GetMetricData";
        public const string CmdGetMetricSubset = "GetMetricSubset";
        public const string CmdGetWorksheetSetData = "CmdGetWorksheetSetData";
        public const string CmdGetAttributeData = "CmdGetAttributeData";
        public const string CmdGetAttributeDataNoHeaders = "CmdGetAttributeDataNoHeaders";
        public const string CmdGetAllAttributeHeaders = "CmdGetAllAttributeHeaders";
        public const string CmdGetAllNoteHeaders = "CmdGetAllNoteHeaders";
        public const string CmdGetNotesData = "CmdGetNotesData";
        public const string CmdUpdateNoteData = "CmdUpdateNoteData";
        public const string CmdSaveAsProject = "CmdSaveAsProject";
        public const string CmdGetActResData = "CmdGetActResData";
        public const string CmdGetActResDataSubset = "CmdGetActResDataSubset";
        public const string CmdSetActResDataSubSet = "CmdSetActResDataSubSet";
        public const string CmdGetCalcDefData = "CmdGetCalcDefData";
        public const string CmdGetCalculatorInputData = "CmdGetCalculatorInputData";
        public const string CmdGetCalculatorInputUnitsData = "CmdGetCalculatorInputUnitsData";
        public const string CmdGetCalculatorOutputData = "CmdGetCalculatorOutputData";
        public const string CmdGetCalculatorOutputUnitsData = "CmdGetCalculatorOutputUnitsData";
        public const string CmdUpdateCalculatorData = "CmdUpdateCalculatorData";
        public const string CmdUpdateCalculatorUnitsData = "CmdUpdateCalculatorUnitsData";
        public const string CmdGetPivotData = "CmdGetPivotData";
        public const string CmdGetEscData = "CmdGetEscData";
        public const string CmdGetDefaultCountryEscNames = "CmdGetDefaultCountryEscNames";
        public const string CmdSetDefaultCountryEscNames = "CmdSetDefaultCountryEscNames";
        public const string CmdGetProjectPropertyData = "CmdGetProjectPropertyData";
        public const string CmdGetUncertaintyData = "CmdGetUncertaintyData";
        public const string CmdGetActivityData = "CmdGetActivityData";
        public const string CmdGetResourceData = "CmdGetResourceData";
        public const string CmdGetInputSubsetUnits = "CmdGetInputSubsetUnits";
        public const string CmdGetMetricSubsetUnits = "CmdGetMetricSubsetUnits";
        public const string CmdGetWizardData = "CmdGetWizardData";
        public const string CmdUpdateWizardData = "CmdUpdateWizardData";
        public const string CmdGetInputDiffData = "CmdGetInputDiffData";
        public const string CmdGetCostObjects = "CmdGetCostObjects";
        public const string CmdGetCalcInputDefinitionData = "CmdGetCalcInputDefinitionData";
        public const string CmdGetCOInputDefinitionData = "CmdGetCOInputDefinitionData";
        public const string CmdGetCOOutputDefinitionData = "CmdGetCOOutputDefinitionData";
        public const string CmdGetDataUnitConversions = "CmdGetDataUnitConversions";
        public const string CmdGetDataTypes = "CmdGetDataTypes";
        public const string CmdGetGlobalCVFactors = "CmdGetGlobalCVFactors";
        public const string CmdGetGlobalEscalations = "CmdGetGlobalEscalations";
        public const string CmdGetSelectionLists = "CmdGetSelectionLists";
        public const string CmdGetVisibleCalcInfo = "CmdGetVisibleCalcInfo";
        public const string CmdGetInputDiff = "CmdGetInputDiff";
        public const string CmdGetMCOptimizerData = "CmdGetMCOptimizerData";
        /// <summary>
        /// The value is "CmdGetReport", without the "Data" ending of the field name.
        /// </summary>
        public const string CmdGetReportData = "CmdGetReport";
        public const string CmdGetReportNames = "CmdGetReportNames";
        /// <summary>
        /// These two values speak of input sets ("CmdGetInputSets", "CmdGetInputSetData") although
        /// the fields are named for views; only the values are sent.
        /// </summary>
        public const string CmdGetInputViews = "CmdGetInputSets";
        public const string CmdGetInputViewsData = "CmdGetInputSetData";
        public const string CmdGetFilterNames = "CmdGetFilterNames";
        public const string CmdGetProjectVersionStatus = "CmdGetProjectVersionStatus";

        /// <summary>
        /// Like the project commands further down, these two values carry no "Cmd" prefix.
        /// </summary>
        public const string CmdUpdateProject = "UpdateProject";
        public const string CmdUpdateProjectTemporals = "UpdateProjectTemporals";
        public const string CmdUpdateWorksheetSetData = "CmdUpdateWorksheetSetData";
        public const string CmdUpdateAttributeData = "CmdUpdateAttributeData";
        public const string CmdUpdateEscData = "CmdUpdateEscData";
        public const string CmdAddNewEsc = "CmdAddNewEsc";
        public const string CmdAddGlobalEsc = "CmdAddGlobalEsc";
        public const string CmdRemoveGlobalEsc = "CmdRemoveGlobalEsc";
        public const string CmdUpdateGlobalEsc = "CmdUpdateGlobalEsc";
        public const string CmdUpdateActivityData = "CmdUpdateActivityData";
        public const string CmdUpdateResourceData = "CmdUpdateResourceData";
        public const string CmdAddNewWorksheetSet = "CmdAddNewWorksheetSet";
        public const string CmdUpdateProjectPropertyData = "CmdUpdateProjectPropertyData";
        public const string CmdUpdateUncertaintyData = "CmdUpdateUncertaintyData";
        public const string CmdUpdateInputUnitData = "CmdUpdateInputUnitData";
        public const string CmdUpdateCalibrationData = "CmdUpdateCalibrationData";
        public const string CmdRunCalibrations = "CmdRunCalibrations";

        public const string CmdValidateSheetIDs = "CmdValidateSheetIDs";

        public const string CmdOpenProject = "OpenProject";
        public const string CmdSaveProject = "SaveProject";
        public const string CmdCalculateProject = "CalculateProject";
        public const string CmdCreateproject = "CreateProject";

        public const string CmdNoCommand = "NoCommand";
        public const string CmdSuccess = "Success";
        /// <summary>
        /// GetErrorFromJson treats a message whose command equals this value as an error and
        /// returns its data property as the message text.
        /// </summary>
        public const string CmdError = "Error";
        /// <summary>
        /// The only all upper-case value in the class; a peer sending "Close" would not match it
        /// under an exact string comparison.
        /// </summary>
        public const string CmdClose = "CLOSE";
        public const string CmdBootstrap = "Bootstrap";

        public const string CmdIsProjectResultDirty = "IsProjectResultDirty";

        /// <summary>
        /// These hold the same text as CmdSuccess and CmdError, so checking a reply against either
        /// pair matches the same message; changing one pair without the other splits them.
        /// </summary>
        public const string Result_Success = "Success";
        public const string Result_Error = "Error";

        /// <summary>
        /// A bare file name with no directory, so where the file lands depends on how the caller
        /// combines it with a folder, or else on the working directory.
        /// </summary>
        public const string LogPath = "TPMidAppLog_16_2.txt";
        /// <summary>
        /// A registry subkey path with escaped backslashes, relative to whichever hive the reader
        /// opens; SharedRegKeyIdToAddin names the value read beneath it.
        /// </summary>
        public const string SharedRegPathToAddin = "SOFTWARE\\Microsoft\\Office\\Excel\\Addins\\TruePlanningXLAddin_16_2";
        public const string SharedRegKeyIdToAddin = "Manifest";
        /// <summary>
        /// Absolute path with a drive root; the doubled backslash in the literal is one backslash
        /// in the actual text.
        /// </summary>
        public const string SharedDefaultPath = "c:\\untitled.tpprj";
        public const string SharedMasterInputVisFileName = "MasterList.json";
        public const string SharedTPAppDataRegKey = "AppDataPath";
        public const string SharedTPTopRegPath = "SOFTWARE\\TorsaNo";
        public const string SharedTPXLAppDataSubDir = "TPXL";
        /// <summary>
        /// A plain marker string compared by value, so a stored registry value that is literally
        /// "NoVal" cannot be told apart from it.
        /// </summary>
        public const string SharedRegNoVal = "NoVal";
        /// <summary>
        /// Three-character separator for compound names, as in the entry of
        /// InputsToIgnoreInValidation, which joins two names with it. Because it has more than one
        /// character, splitting on it needs a string separator rather than a single char.
        /// </summary>
        public const string SharedDelimiter = "~!~";
        public const string SharedTPNamedPipeAsyncRegKey = "NamedPipeAsync";

        /// <summary>
        /// Each entry is two names joined by SharedDelimiter, but written out as a literal, so a
        /// change to SharedDelimiter does not reach it. The list is static and not readonly:
        /// anything added or removed at run time is seen by every user in the process.
        /// </summary>
        public static List<string> InputsToIgnoreInValidation = new List<string> { "Hardware Component~!~Equipment Type" };


    }
}

/*
 * Gathers the string keys shared across the add-in: sheet identifiers and display names, registry
 * paths, file names, JSON tags, sheet headers, calibration status text, command identifiers and
 * the exact names of model inputs. Every member except the validation ignore list is a const, so
 * each value is compiled into every assembly that references it, and a changed value reaches that
 * assembly only after it is rebuilt. These strings are compared against workbook text, registry
 * entries and command messages, so editing a value changes what is found, not just what is shown.
 */
using System.Collections.Generic;
using System.Data.SqlTypes;

namespace TruePlanningXLDomain
{
    /// <summary>
    /// The validation ignore list is the only non-constant member and is an instance field, so it
    /// can be reached only through a Constants object, and each object gets its own copy of the
    /// list.
    /// </summary>
    public class Constants
    {
        // version number - used when doing multiple install points for different versions of TA
        public const string _version = "_16_4";

        // Sheet IDs
        public const string SheetIdCostObject = "Cost Objects";
        /// <summary>
        /// These serve as keys, not captions: the ById and TwoPartId commands below locate sheets
        /// by them. Several share their text with other constants. SheetIdInputDiff and
        /// InputDiffSheetName are both "Input Diff", so a lookup by either value reaches the same
        /// sheet.
        /// </summary>
        public const string SheetIdProjectProperties = "Project Properties";
        public const string SheetIdWorksheetSets = "Worksheet Sets";
        public const string SheetIdEscalations = "Escalations";
        public const string SheetIdScheduleData = "Schedule Data";
        public const string SheetIdActivities = "Activities";
        public const string SheetIdResources = "Resources";
        public const string SheetIdUncertaintyData = "Uncertainty Data";
        public const string SheetIdPivotTable = "Pivot Table Data";
        public const string SheetIdAttributes = "Attributes";
        public const string SheetIdNotes = "TPXL - Notes";
        public const string SheetIdTemporalCO = "Temporal Cost Object";
        public const string SheetIdCalculator = "Calculator";
        public const string SheetIdWizard = "Wizard";
        public const string SheetIdInputDiff = "Input Diff";
        public const string SheetIdInputValues = "Input Values";
        public const string SheetIdInputUnits = "Input Units";
        public const string SheetIdDefaultValues = "Default Values";
        public const string SheetIdDefaultUnits = "Default Units";
        public const string SheetIdMCOptimizerData = "MC Optimizer Data";
        public const string SheetIdTotalCostChart = "Total Cost - Chart";
        public const string SheetIdCostEffectivenessChart = "Cost Effectiveness - Chart";
        public const string SheetIdInputView = "Input View";

        // TPF display and form names
        public const string PBSSheetName = "PBS";
        public const string ReportSheetName = "Report";
        /// <summary>
        /// Holds the same text as SheetIdCostObject, "Cost Objects", so the two cannot be told
        /// apart by value.
        /// </summary>
        public const string FindingsSheetName = "Cost Objects";
        public const string InputDiffSheetName = "Input Diff";

        /// <summary>
        /// Joins two parts into one key. The ignore-list entry "Hardware Component~!~Equipment
        /// Type" splits on this into "Hardware Component", the value of DoubleCalibCOTarget, and
        /// "Equipment Type", the value of equipmentType. Entries without the delimiter, such as
        /// "Application Services Operations", are a single part.
        /// </summary>
        public const string Delimiter = "~!~";
        /// <summary>
        /// A single period, so any name split on it is broken at every period it contains, not just
        /// the first.
        /// </summary>
        public const string CalculatorNameDelimiter = ".";
        public const string NotApplicable = "NA";
        /// <summary>
        /// InputList.txt and the two files below are bare names with no folder, so code opening
        /// them has to supply the directory.
        /// </summary>
        public const string inputFileName = "InputList.txt";

        public const string metricFileName = "MetricList.txt";
        public const string preferenceFile = "TPExcelSolPrefs.txt";
        /// <summary>
        /// The Wow6432Node form is the path 32-bit programs see under HKLM on 64-bit Windows, so a
        /// lookup can try both to find the key whichever bitness wrote it. TPTopRegPath below holds
        /// the same path in upper case. Registry key names are not case sensitive, so both name the
        /// same key.
        /// </summary>
        public const string RegPRICESubKey = @"Software\TorsaNo";
        public const string RegPRICESubKeyWow = @"Software\Wow6432Node\TorsaNo";
        public const string RegTPInstallDirKeyName = "InstallDir";
        public const string LogFile = "TruePlanningXLLog.txt";
        /// <summary>
        /// This and RegVersionTP write the version suffix _16_4 as literal text instead of building
        /// it from _version. Changing _version alone leaves the executable name and the registry
        /// version key on the old version.
        /// </summary>
        public const string TPMidAppExeName = @"TPMidApp_16_4.exe";
        public const string RegVersionTP = "TruePlanning_16_4"; // for our version of True Planning this should be TruePlanning_
        /// <summary>
        /// A plain message word in capitals, unlike the ExcelCmd_ identifiers; both ends have to
        /// use exactly this text.
        /// </summary>
        public const string ClosePipeCommand = "CLOSE";
        /// <summary>
        /// Both labels end in a colon and a space, so whatever value is appended directly follows,
        /// giving for example "Current Project: " followed by the project name.
        /// </summary>
        public const string AboutMsg = "TruePlanningXL Version: ";
        public const string currentProject = "Current Project: ";
        public const string InputMetricSelectionBlank = "Blank";
        public const string InputMetricSelectionAddInpMet = "Add Input or Metric";
        public const string CatalogHeader = "Catalog";
        public const string CostObjectHeader = "Cost Object";

        // message used when disabling buttons
        public const string DisabledButtonToolTip = "Open or create a workbook to enable.";

        // registry used for addin cleanup
        public const string RegPathToAddin = @"SOFTWARE\Microsoft\Office\Excel\Addins\TruePlanningXLAddin" + _version;
        /// <summary>
        /// The value name read under RegPathToAddin. Because _version is const, that path folds at
        /// compile time into the Excel Addins key ending in XLAddin_16_4, so each version has its
        /// own add-in key.
        /// </summary>
        public const string RegKeyIdToAddin = @"Manifest";

        //cost object validation - commonly used cost objects are placed in this list for convenience.
        public List<string> ValidationIgnoreList = new List<string>() { "Hardware Component~!~Equipment Type", "Hardware COTS~!~Equipment Type", "Application Development Services New Projects~!~Development Application Type", "Application Development Services Operations", "Application Services New Projects", "Application Services Operations", "Infrastructure Services New Projects", "", "", "", "", "", "", "", "" };


        // defaul path added to message window when error occurs with bad project file
        public const string DefaultPath = @"c:\untitled.tpprj";

        // list of master inputs
        public const string MasterInputVisFileName = "MasterList.json";

        // Date location of AppData folder - registry key to be appended to TP_16_4.0 registry location
        public const string TPAppDataRegKey = @"AppDataPath";

        // Registry paths
        public const string TPTopRegPath = @"SOFTWARE\TorsaNo";
        /// <summary>
        /// The hive name without the trailing backslash that RegBridge_RegCU carries. A subkey
        /// appended to this needs the separator added, while RegBridge_RegCU can be concatenated
        /// with a subkey directly.
        /// </summary>
        public const string TPRegCUHive = @"HKEY_CURRENT_USER";

        /// <summary>
        /// Only a folder name, meant to sit under an AppData directory resolved elsewhere.
        /// </summary>
        public const string TPXLAppDataSubDir = "TPXL";

        public const string RegNoVal = @"NoVal";

        public const string SharedTPNamedPipeAsyncRegKey = @"NamedPipeAsync";

        // JSON tags
        public const string JsonInputDiffData = "inputDiffData";
        /// <summary>
        /// Display headers for the input diff data. The Json block below holds camelCase keys for
        /// the same fields, for example "Default Value" here against "defaultValue" there, so
        /// moving data between the two forms needs an explicit mapping.
        /// </summary>
        public const string InputDiffCostObjectName = "Cost Object Name";
        public const string InputName = "Input Name";
        public const string DefaultValue = "Default Value";
        public const string DefaultUnits = "Default Units";
        public const string Value = "Value";
        public const string Units = "Units";
        public const string Category = "Category";
        public const string Notes = "Notes";

        // Used by json row data
        public const string JsonRow = "row";
        public const string JsonCostObjectName = "costObjectName";
        public const string JsonCostObjectType = "costObjectType";
        public const string JsonInputName = "inputName";
        public const string JsonDefaultValue = "defaultValue";
        public const string JsonDefaultUnits = "defaultUnits";
        public const string JsonValue = "value";
        public const string JsonUnits = "units";
        public const string JsonCategory = "category";
        public const string JsonNotes = "notes";

        // Zone of PBS
        public const string Order = "Order";
        /// <summary>
        /// CostObjectName is "Name", the same text as AC_NameHeader and
        /// TPGridOptionsCreateProjHeader_Name, so a header search by that text cannot tell these
        /// zones apart.
        /// </summary>
        public const string Level = "Level";
        public const string CostObjectName = "Name";
        public const string CostObjectDefName = "Cost Object Type";
        /// <summary>
        /// These form a pair, one brace opening and one closing around a unit, and text bracketed
        /// with one needs the other to be read back.
        /// </summary>
        public const string UnitOpen = "{";
        public const string UnitClose = "}";
        public const string Link = "Link";
        public const string LinkPath = "LinkPath";
        public const string Include = "Include";
        public const string SkipRun = "SkipRun";

        public const string MetricId = "Metric";
        public const string OutputId = "Output";
        public const string UnitValue = "Unit";

        /// <summary>
        /// CalibrationInputA, CalibrationInputB, CalibrationTolerance and CalibrationMaxTries have
        /// the same names as CalibrationData properties. Those properties default to .01 tolerance
        /// and 100 tries when a CalibrationData is created.
        /// </summary>
        public const string CalibrationId = "Calibration";
        public const string CalibrationTarget = "Calibration Target";
        public const string CalibrationInputA = "Calibration Input A";
        public const string CalibrationInputB = "Calibration Input B";
        public const string CalibrationFinalValue = "Calibration Value";
        public const string CalibrationTolerance = "Calibration Tolerance";
        public const string CalibrationMaxTries = "Calibration Max Tries";
        public const string CalibrationResults = "Calibration Results";
        public const string CalibrationComplete = "Calibration Complete";
        /// <summary>
        /// CalibrationSuccess is the short "OK". Both failure texts begin with "Failed", so
        /// CalibrationFailTargetValueZero still starts with the value of CalibrationFail. A
        /// starts-with test on "Failed" therefore catches either failure.
        /// </summary>
        public const string CalibrationNotRun = "Calibration Not Run";
        public const string CalibrationSuccess = "OK";
        public const string CalibrationFail = "Failed";
        /// <summary>
        /// The message rejects a target of zero or below, since it asks for a value strictly
        /// greater than zero.
        /// </summary>
        public const string CalibrationFailTargetValueZero = "Failed: target value must be greater than zero";
        public const string CalibrationStarted = "Calibration Started";

        // double calibration variables
        public const string DoubleCalibCOTarget = "Hardware Component";
        /// <summary>
        /// With DoubleCalibCOTarget these name the cost object type, the two inputs A and B and the
        /// metric used for a two-input calibration. DoubleCalibOpSpec has the same value as opSpec
        /// below.
        /// </summary>
        public const string DoubleCalibInputTargetA = "Manufacturing Complexity for Structure";
        public const string DoubleCalibInputTargetB = "Manufacturing Complexity for Electronics";
        public const string DoubleCalibTargetMetric = "Estimated Cost";
        public const string DoubleCalibSetupValid = "DoubleCalibSetupValid";
        public const string DoubleCalibOpSpec = "Operating Specification";
        public const string DoubleCalibWS = "Weight of Structure";
        public const string DOubleCalibWE = "Weight of Electronics";


        // Excel commands sent on named pipe - each must end with a character of the following to be parsed correctly by the server - @ ! ` ( ) , and &
        // These are used accross all TP Excel interfaces (addin, modeler, app).  If adding a new one, this is the first place to start.
        public const string ExcelCmd_ReformatSheetWithHeaders = "ExcelCmd_ReformatSheetWithHeaders";
        /// <summary>
        /// What is exchanged is the string value, not the constant's name.
        /// ExcelCmd_GetHeadersFromAllSheetsWithId, for example, carries
        /// "ExcelCmd_GetHeadersFromAllSheets", so the receiving side has to match that text.
        /// Renaming a constant is harmless, but editing its value breaks the match.
        /// </summary>
        public const string ExcelCmd_ReformatSheetWithHeadersBySheetName = "ExcelCmd_ReformatSheetWithHeadersBySheetName";
        /// <summary>
        /// Many values are prefixes of others: ExcelCmd_GetDataFromSheet starts
        /// ExcelCmd_GetDataFromSheetNoHeaders and ExcelCmd_GetDataFromSheetBySheetName.
        /// ExcelCmd_GetSingleColumn starts ExcelCmd_GetSingleColumnRowCnt. Only an exact
        /// whole-string comparison tells them apart.
        /// </summary>
        public const string ExcelCmd_FillSheetFromTPData = "ExcelCmd_FillSheetFromTPData";
        public const string ExcelCmd_DumpDataToFile = "ExcelCmd_DumpDataToFile";
        public const string ExcelCmd_GetDataFromSheet = "ExcelCmd_GetDataFromSheet";
        public const string ExcelCmd_GetTPFileName = "ExcelCmd_GetTPFileName";
        public const string ExcelCmd_GetDataFromSheetNoHeaders = "ExcelCmd_GetDataFromSheetNoHeaders";
        public const string ExcelCmd_GetHeadersFromSheet = "ExcelCmd_GetHeadersFromSheet";
        public const string ExcelCmd_UpdateSingleColumn = "ExcelCmd_UpdateSingleColumn";
        public const string ExcelCmd_GetSingleColumn = "ExcelCmd_GetSingleColumn";
        public const string ExcelCmd_GetSingleColumnRowCnt = "ExcelCmd_GetSingleColumnRowCnt";
        public const string ExcelCmd_AppendColumns = "ExcelCmd_AppendColumns";
        public const string ExcelCmd_ReplaceOrAppendColumnByHeader = "ExcelCmd_ReplaceOrAppendColumnByHeader";
        public const string ExcelCmd_CheckForSheetById = "ExcelCmd_CheckForSheetById";
        public const string ExcelCmd_CheckForSheetByTwoPartId = "ExcelCmd_CheckForSheetByTwoPartId";
        public const string ExcelCmd_GetHeadersFromAllSheetsWithId = "ExcelCmd_GetHeadersFromAllSheets";
        public const string ExcelCmd_GetAllSheetInfo = "ExcelCmd_GetAllSheetInfo";
        public const string ExcelCmd_SetExcelScreenUpdating = "ExcelCmd_SetExcelScreenUpdating";
        public const string ExcelCmd_CreateTemporalSheetIfNeeded = "ExcelCmd_CreateTemporalSheetIfNeeded";
        public const string ExcelCmd_NameCells = "ExcelCmd_NameCells";
        public const string ExcelCmd_GetModelCenterTPFileName = "ExcelCmd_GetModelCenterTPFileName";
        public const string ExcelCmd_FillTemporalSheetWithData = "ExcelCmd_FillTemporalSheetWithData";
        public const string ExcelCmd_GetHeadersFromTemporalSheetsWithId = "ExcelCmd_GetHeadersFromTemporalSheetsWithId";
        public const string ExcelCmd_GetDataFromSheetBySheetName = "ExcelCmd_GetDataFromSheetBySheetName";
        public const string ExcelCmd_GetTemporalSheetDataByInputName = "ExcelCmd_GetTemporalSheetDataByInputName";
        public const string ExcelCmd_SetSelectedSheet = "ExcelCmd_SetSelectedSheet";
        public const string ExcelCmd_GetCurrentlySelectedSheet = "ExcelCmd_GetCurrentlySelectedSheet";
        public const string ExcelCmd_GetListOfExistingSheets = "ExcelCmd_GetListOfExistingSheets";
        public const string ExcelCmd_SelectSheetNameBySheetId = "ExcelCmd_SelectSheetNameBySheetId";
        public const string ExcelCmd_FillSheetWithDataNoFormattingClear = "ExcelCmd_FillSheetWithDataNoFormattingClear";
        /// <summary>
        /// Differs from the previous value only by the InvariantCulture suffix, another case where
        /// the shorter command is a prefix of the longer one.
        /// </summary>
        public const string ExcelCmd_FillSheetWithDataNoFormattingClearInvariantCulture = "ExcelCmd_FillSheetWithDataNoFormattingClearInvariantCulture";
        public const string ExcelCmd_CreateCalculatorSheetIfNeeded = "ExcelCmd_CreateCalculatorSheetIfNeeded";
        public const string ExcelCmd_FillCalculatorSheetWithData = "ExcelCmd_FillCalculatorSheetWithData";
        public const string ExcelCmd_FillSheetByTwoPartSheetId = "ExcelCmd_FillSheetByTwoPartSheetId";
        public const string ExcelCmd_GetSheetDataByTwoPartSheetId = "ExcelCmd_GetSheetDataByTwoPartSheetId";
        public const string ExcelCmd_GetHeadersFromCalculatorSheetsWithId = "ExcelCmd_GetHeadersFromCalculatorSheetsWithId";
        public const string ExcelCmd_GetHeadersFromSheetsWithId = "ExcelCmd_GetHeadersFromSheetsWithId";
        public const string ExcelCmd_CopyAndInsertColumn = "ExcelCmd_CopyAndInsertColumn";
        public const string ExcelCmd_AddColumn = "ExcelCmd_AddColumn";
        public const string ExcelCmd_DeleteColumn = "ExcelCmd_DeleteColumn";
        public const string ExcelCmd_UpdateSingleCell = "ExcelCmd_UpdateSingleCell";
        public const string ExcelCmd_GetHeadersFromSheetBySheetName = "ExcelCmd_GetHeadersFromSheetBySheetName ";
        public const string ExcelCmd_AddCalibrationFailedFormatting = "ExcelCmd_AddCalibrationFailedFormatting";
        public const string ExcelCmd_CreateMCOptimizationCharts = "ExcelCmd_CreateMCOptimizationCharts";
        public const string ExcelCmd_ClearSheetBySheetName = "ExcelCmd_ClearSheetBySheetName";
        public const string ExcelCmd_ClearSheetBySheetId = "ExcelCmd_ClearSheetBySheetId";
        public const string ExcelCmd_GetDecimalSeparator = "ExcelCmd_GetDecimalSeparator";
        public const string ExcelCmd_FormatCell = "ExcelCmd_FormatCell";
        public const string ExcelCmd_GetReport = "ExcelCmd_GetReport";
        public const string ExcelCmd_ValidateSheetIDs = "ExcelCmd_ValidateSheetIDs";
        public const string ExcelCmd_ValidatePbsID = "ExcelCmd_ValidatePbsID";
        public const string ExcelCmd_CreateInputViewPbs = "ExcelCmd_CreateInputViewPbs";
        public const string ExcelCmd_ActivateSheetBySheetId = "ExcelCmd_ActivateSheetBySheetId";
        public const string ExcelCmd_ScanInputViewSheets = "ExcelCmd_ScanInputViewSheets";
        public const string ExcelCmd_AutoFitColumnsWithWidth = "ExcelCmd_AutoFitColumnsWithWidth";
        public const string ExcelCmd_ClearCalibrationColumns = "ExcelCmd_ClearCalibrationColumns";
        public const string ExcelCmd_DeletePbsCellsLeaveHeaders = "ExcelCmd_DeletePbsCellsLeaveHeaders";


        // dialog titles
        public const string TpxlDialogTitle_FileVersionWarning = "File Version Warning";

        // Sentinel values for the optimizer
        public const string TPGridOptionsCreateProjHeader_CompId = "Cost Object Name";
        /// <summary>
        /// "Cost Object Name" also appears as InputDiffCostObjectName and AC_CostObjectHeader, and
        /// Indent and Name repeat AC_IndentHeader and AC_NameHeader.
        /// </summary>
        public const string TPGridOptionsCreateProjHeader_Indent = "Indent";
        public const string TPGridOptionsCreateProjHeader_Name = "Name";
        /// <summary>
        /// Same text as AC_StartDateHeader, "Start Date".
        /// </summary>
        public const string TemporalStartDateHeader = "Start Date";
        /// <summary>
        /// The month and year headers end in a space, so any header compared against them must
        /// include that space to match.
        /// </summary>
        public const string TemporalMonthHeader = "Month ";
        public const string TemporalYearHeader = "Year ";
        public const string TemporalYearlyValue = "Yearly";

        // Sentinel value for determining the cell naming tag created by Excel 
        public const string CellNameAppendage = "_TPXL";

        public const string CostObjectNotesHeader = "Cost Object Notes";

        // addin startup states & shutdown states
        public const string ExcelProjectSame = "ExcelProjectSame";
        /// <summary>
        /// ExcelProject values and ProjectFile values each come in Same, Different and None forms.
        /// Code compares the string values, not the constant names, so each side must use the same
        /// constant.
        /// </summary>
        public const string ExcelProjectDifferent = "ExcelProjectDiferent";
        public const string ExcelProjectNone = "ExcelProjectNone";
        public const string ProjectFileSame = "ProjectFileSame";
        public const string ProjectFileDifferent = "ProjectFileDifferent";
        public const string ProjectFileNone = "ProjectFileNone";
        public const string ProjectNameNoneOpen = "No Project Open";
        /// <summary>
        /// These are the choices offered for an unsaved project. ProjectDirtyIgnore and
        /// IgnoreBeforeSave are both "Discard", so a reply of that text matches either.
        /// </summary>
        public const string ProjectDirtySave = "Save";
        public const string ProjectDirtySaveAs = "SaveAs";
        public const string ProjectDirtyIgnore = "Discard";
        public const string ProjectDirtyCancel = "Cancel";
        public const string CalcBeforeSave = "Calculate";
        public const string IgnoreBeforeSave = "Discard";

        // Activity zone headers
        public const string AC_IndentHeader = "Indent";
        /// <summary>
        /// Indent and Name repeat the TPGridOptionsCreateProjHeader values, and
        /// AC_EstimatedCostHeader has the same text as DoubleCalibTargetMetric, "Estimated Cost".
        /// </summary>
        public const string AC_RowHeader = "Row";
        public const string AC_NameHeader = "Name";

        public const string AC_CostObjectHeader = "Cost Object Name";
        public const string AC_ActivityNameHeader = "Activity Name";
        public const string AC_ActivityDefNameHeader = "Activity Definition Name";
        public const string AC_ActivityTypeHeader = "Activity Type";
        public const string AC_ResourceNameHeader = "Resource Header";
        public const string AC_ResourceDefNameHeader = "Resource Definition Name";
        public const string AC_ResourceTypeHeader = "Resource Type";
        public const string AC_EstimatedCostHeader = "Estimated Cost";
        public const string AC_LaborRequirementHeader = "Labor Requirement";
        /// <summary>
        /// "Start Date" is contained in "Calculated Start Date", and "End Date" in "Calculated End
        /// Date". A contains-style search for the shorter header also hits the calculated one, so
        /// only exact matching keeps them apart.
        /// </summary>
        public const string AC_StartDateHeader = "Start Date";
        public const string AC_EndDateHeader = "End Date";
        public const string AC_CalcStartDateHeader = "Calculated Start Date";
        public const string AC_CalcEndDateHeader = "Calculated End Date";

        // RegBridge fields
        public const string RegBridge_TruePlanningName = "TruePlanning";
        /// <summary>
        /// RegBridge_RegCU already ends in this separator, and RegBridge_TPClientTruePlannerKey has
        /// one inside it, so joining them needs no extra separator between hive and subkey.
        /// </summary>
        public const string RegBridge_PathSeparator = @"\";
        public const string RegBridge_RegCU = @"HKEY_CURRENT_USER\";
        /// <summary>
        /// Built from _version plus the .vsto extension, so it ends in _16_4.vsto and follows
        /// _version, unlike TPMidAppExeName.
        /// </summary>
        public const string RegBridge_AddInName = "TruePlanningXLAddin" + Constants._version + @".vsto";
        public const string RegBridge_NoAppDataErr = "RegBridge.GetTPAppDataDirectory - Could not get AppData directory from environment class or curTPVersion is null";
        public const string RegBridge_TPClientTruePlannerKey = @"Client\TruePlanner";
        public const string RegBridge_DefaultCountryKey = "DefaultCountry";
        public const string RegBridge_DefaultEscalationKey = "DefaultEscalation";

        /// <summary>
        /// UncertaintyValue and Value are both "Value", so a header of that text matches either
        /// constant.
        /// </summary>
        public const string UncertaintyInputName = "Input";
        public const string UncertaintyOptimistic = "Optimistic";
        public const string UncertaintyPessimistic = "Pessimistic";
        public const string UncertaintyValue = "Value";


        /// <summary>
        /// Values from here on are whole input names, spaces and capitals included. opSpec equals
        /// DoubleCalibOpSpec, and equipmentType is the second part of the ignore-list entries
        /// joined by Delimiter.
        /// </summary>
        public const string opSpec = "Operating Specification";
        public const string calibrationFactor = "Calibration Factor";
        public const string function = "Function";
        public const string equipmentType = "Equipment Type";
        public const string heritageStructure = "Heritage Structure";
        public const string material = "Material";
        public const string weightRange = "Weight Range";
        public const string MaintenanceConcept = "Maintenance Concept";
        public const string SelectAllowableMC = "Select Allowable Maintenance Concepts";
        public const string OptimalMC = "Optimal Maintenance Concept";
        public const string TotalCost = "Total Cost";
        public const string SystemOperationalReadiness = "System Operational Readiness";
        public const string techType = "Structural Technology Type";
        public const string techDetail = "Structural Technology Detail";
        public const string GraphiteComposites = "Graphite Composites";
        public const string MechAssemblies = "Other Mechanical Assemblies";
        public const string ShipStructures = "Ship Structures";
        public const string construction = "Construction";
        public const string primaryMaterial = "Primary Material";
        public const string numberOfParts = "Number of Parts";
        public const string machinabilityIndex = "Machinability Index";
        /// <summary>
        /// Not the same text as DoubleCalibInputTargetA, "Manufacturing Complexity for Structure",
        /// so the two name different inputs.
        /// </summary>
        public const string calibrationManufacturingComplexity = "Calibration Manufacturing Complexity";

        public const string equipmentSubtype = "Equipment Subtype";
        public const string technology = "Technology";
        /// <summary>
        /// The hyphen and the question mark are part of the value, so a match must include them.
        /// </summary>
        public const string platedThruHoles = "Plated Thru-holes?";
        /// <summary>
        /// Contains the text of numberOfLayers, "Number of Layers", with different capitalisation
        /// of "of", so exact and case-insensitive matches treat them differently.
        /// </summary>
        public const string totalNumberofLayers = "Total Number of Layers";


        // Electronic Interim Constants
        public const string AudioDiscretes = "Analog Audio - Discretes";
        /// <summary>
        /// Each value is a family name, then " - ", then a scale. Audio, Transmitter and Power
        /// Supply run from Discretes to Very Large, and Analog RF/Video stops at Large. Digital,
        /// Display and Display no CRT add two Very High Speed entries, Gate Array and Memory.
        /// </summary>
        public const string AudioSmall = "Analog Audio - Small Scale Integrated Circuits";
        public const string AudioMedium = "Analog Audio - Medium Scale Integrated Circuits";
        public const string AudioLarge = "Analog Audio - Large Scale Integrated Circuits";
        public const string AudioVeryLarge = "Analog Audio - Very Large Scale Integrated Circuits";


        /// <summary>
        /// Family names such as Analog RF/Video and Power Supply/VLSI Memory contain a slash.
        /// Splitting on " - " separates family from scale, but splitting on "/" would cut the
        /// family name.
        /// </summary>
        public const string AnalogDiscretes = "Analog RF/Video - Discretes";
        public const string AnalogSmall = "Analog RF/Video - Small Scale Integrated Circuits";
        public const string AnalogMedium = "Analog RF/Video - Medium Scale Integrated Circuits";
        public const string AnalogLarge = "Analog RF/Video - Large Scale Integrated Circuits";

        public const string DigitalDiscretes = "Digital - Discretes";
        public const string DigitalSmall = "Digital - Small Scale Integrated Circuits";
        public const string DigitalMedium = "Digital - Medium Scale Integrated Circuits";
        public const string DigitalLarge = "Digital - Large Scale Integrated Circuits";
        public const string DigitalVeryLarge = "Digital - Very Large Scale Integrated Circuits";
        public const string DigitalVeryHighGateArray = "Digital - Very High Speed Integrated Circuits-Gate Array";
        public const string DigitalVeryHighMemory = "Digital - Very High Speed Integrated Circuits-Memory";


        public const string DisplayDiscretes = "Display - Discretes";
        public const string DisplaySmall = "Display - Small Scale Integrated Circuits";
        public const string DisplayMedium = "Display - Medium Scale Integrated Circuits";
        public const string DisplayLarge = "Display - Large Scale Integrated Circuits";
        public const string DisplayVeryLarge = "Display - Very Large Scale Integrated Circuits";
        public const string DisplayVeryHighGateArray = "Display - Very High Speed Integrated Circuits-Gate Array";
        public const string DisplayVeryHighMemory = "Display - Very High Speed Integrated Circuits-Memory";

        public const string DisplaynoCRTDiscretes = "Display no CRT - Discretes";
        public const string DisplaynoCRTSmall = "Display no CRT - Small Scale Integrated Circuits";
        public const string DisplaynoCRTMedium = "Display no CRT - Medium Scale Integrated Circuits";
        public const string DisplaynoCRTLarge = "Display no CRT - Large Scale Integrated Circuits";
        public const string DisplaynoCRTVeryLarge = "Display no CRT - Very Large Scale Integrated Circuits";
        public const string DisplaynoCRTVeryHighGateArray = "Display no CRT - Very High Speed Integrated Circuits-Gate Array";
        public const string DisplaynoCRTVeryHighMemory = "Display no CRT - Very High Speed Integrated Circuits-Memory";

        public const string TransmitterDiscretes = "Transmitter - Discretes";
        public const string TransmitterSmall = "Transmitter - Small Scale Integrated Circuits";
        public const string TransmitterMedium = "Transmitter - Medium Scale Integrated Circuits";
        public const string TransmitterLarge = "Transmitter - Large Scale Integrated Circuits";
        public const string TransmitterVeryLarge = "Transmitter - Very Large Scale Integrated Circuits";

        public const string PowerSupplyDiscretes = "Power Supply/VLSI Memory - Discretes";
        public const string PowerSupplySmall = "Power Supply/VLSI Memory - Small Scale Integrated Circuits";
        public const string PowerSupplyMedium = "Power Supply/VLSI Memory - Medium Scale Integrated Circuits";
        public const string PowerSupplyLarge = "Power Supply/VLSI Memory - Large Scale Integrated Circuits";
        public const string PowerSupplyVeryLarge = "Power Supply/VLSI Memory - Very Large Scale Integrated Circuits";

        public const string QualityAdjustment = "Quality Adjustment";
        public const string percentofSurfaceMountedDevices = "Percentage of Surface Mounted Devices that populate the board";
        public const string densityAdjustment = "Density Adjustment";
        /// <summary>
        /// Contains the text of DoubleCalibInputTargetB, "Manufacturing Complexity for
        /// Electronics", so a contains-style search for that input also hits this one.
        /// </summary>
        public const string calibratedManufacturingComplexityforElectronics = "Calibrated Manufacturing Complexity for Electronics";

        public const string mode = "Mode";
        public const string platformType = "Platform Type";
        public const string hardwarePlatform = "Hardware Platform";
        public const string softwarePlatform = "Software Platform";
        public const string reliability = "Reliability";
        public const string portability = "Portability";
        public const string security = "Security";
        public const string documentation = "Documentation";
        public const string testing = "Testing";
        public const string standard = "Standard";
        /// <summary>
        /// The parenthesised "(DAL)" is part of the value.
        /// </summary>
        public const string designAssuranceLevel = "Design Assurance Level (DAL)";
        public const string softwareClassification = "Software Classification";
        public const string operatingEnvironment = "Operating Environment";
        public const string totalWeight = "Total Weight";
        public const string subsystemType = "Subsystem Type";
        public const string componentType = "Component Type";

        public const string allComponentTypes = "All Component Types";
        public const string platform = "Platform";
        public const string partsClass = "Parts Class";
        public const string componentInputs = "Component Inputs";
        public const string unitMass = "Unit Mass";
        public const string numberFlightUnits = "Number of Flight Units";
        public const string numberSpares = "Number of Spares";
        public const string numberPrototypes = "Number of Prototypes";
        public const string heritageElectronics = "Heritage Electronics";
        public const string advancedTechnologyDevelopment = "Advanced Technology Development";
        public const string softwareHeritage = "Software Heritage";
        public const string chemistry = "Chemistry";
        public const string type = "Type";
        public const string frequencyBand = "Frequency Band";
        public const string antenna = "Antenna";
        public const string materialType = "Material Type";
        /// <summary>
        /// The slash is part of the input name, like the slashes in the electronics family names
        /// above.
        /// </summary>
        public const string manufacturingFabricationProcess = "Manufacturing/Fabrication Process";
        public const string partGeometricComplexity = "Part Geometric Complexity";
        public const string numberOfLayers = "Number of Layers";

    }
}

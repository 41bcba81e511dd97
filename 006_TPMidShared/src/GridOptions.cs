/*
 * Holds string constants and nothing else: E_GRIDTYPE_* values naming grid types, E_GRIDINFO_*
 * values naming parts of grid data, and *_FEATURE_* option keys grouped by grid, together with the
 * exact text values some keys accept. There are no methods or state. Every member is a const
 * string, which C# treats as static and copies into each assembly that reads it, so a changed
 * value reaches other assemblies only after they are rebuilt. Many groups reuse the same key text,
 * such as "ProjectToken" or "ColumnInfo", so a key alone does not identify its grid. On/off
 * options are the strings "true" and "false", not bool values.
 */
using System;

namespace TPMidShared
{
    /// <summary>
    /// A list of the built in grid types
    /// </summary>
    public class GridOptions
    {
        /// <summary>
        /// Type for Results grid
        /// </summary>
        public const string E_GRIDTYPE_RESULTS =                "Results";
        /// <summary>
        /// Type for Inputs grid.
        /// </summary>
        public const string E_GRIDTYPE_INPUTS =                 "Inputs";
        /// <summary>
        /// Type for Outputs grid.
        /// </summary>
        public const string E_GRIDTYPE_OUTPUTS =                "Outputs";
        /// <summary>
        /// Type for Notes grid.
        /// </summary>
        public const string E_GRIDTYPE_NOTES =                  "Notes";
        /// <summary>
        /// Type for Summary grid.
        /// </summary>
        public const string E_GRIDTYPE_SUMMARY =                "CSummaryDataLogic";
        /// <summary>
        /// Type for Projects list grid.
        /// </summary>
        public const string E_GRIDTYPE_PROJECTS =               "CProjectListEngine";
        /// <summary>
        /// Type for Constants grid.
        /// </summary>
        public const string E_GRIDTYPE_CONSTANTS =              "Constants";
        /// <summary>
        /// Type for Calibrations grid - Inputs view.
        /// </summary>
        public const string E_GRIDTYPE_CALIBRATIONS =           "CCalibrationsViewEngine";
        /// <summary>
        /// Type for Escalations grid.
        /// </summary>
        public const string E_GRIDTYPE_ESCALATIONS =            "Escalations";
        /// <summary>
        /// Type for Escalation Data grid.
        /// </summary>
        public const string E_GRIDTYPE_ESCALATIONDATA =         "EscalationData";
        /// <summary>
        /// Type for Selections grid.
        /// </summary>
        public const string E_GRIDTYPE_SELECTIONS =             "Selections";
        /// <summary>
        /// Type for Selection Actions grid.
        /// </summary>
        public const string E_GRIDTYPE_SELECTIONACTIONS =       "SelectionActions";
        /// <summary>
        /// Type for WorksheetManagement grid.
        /// </summary>
        public const string E_GRIDTYPE_WORKSHEETMANAGEMENT =    "CWorksheetManagementViewBuilder";
        /// <summary>
        /// Type for Input Sensitivity grid.
        /// </summary>
        public const string E_GRIDTYPE_INPUTSENSITIVITY =                "CInputSensitivityViewBuilder";
        /// <summary>
        /// These three values and E_GRIDTYPE_INPUTSENSITIVITY all begin with "CInputSensitivity"
        /// and end with "ViewBuilder". Only a comparison of the whole string separates them; a
        /// prefix or suffix test would match all four. The key groups named for the input list,
        /// output list and output sub list each use the same key text "ProjectElementToken", and
        /// only the sub list group adds "OutputShortName".
        /// </summary>
        public const string E_GRIDTYPE_INPUTSENSITIVITY_INLIST =         "CInputSensitivityInputListViewBuilder";
        public const string E_GRIDTYPE_INPUTSENSITIVITY_OUTLIST =        "CInputSensitivityOutputListViewBuilder";
        public const string E_GRIDTYPE_INPUTSENSITIVITY_OUTSUBLIST =     "CInputSensitivityOutputSubListViewBuilder";
        /// <summary>
        /// E_GRIDTYPE_CALCULATOR and E_GRIDTYPE_CALCULATORINPUTLIST are different strings, but
        /// CALCULATOR_FEATURE_CALCID and CALCULATORINPUTLIST_FEATURE_CALCID are both
        /// "CalculatorId". Option keys are plain text, so a lookup by "CalculatorId" finds the same
        /// entry whichever of the two constants is used. It is the grid type value, not the key,
        /// that tells these two grids apart.
        /// </summary>
        public const string E_GRIDTYPE_CALCULATOR =             "CCalculatorGridViewBuilder";
        public const string E_GRIDTYPE_CALCULATORINPUTLIST =    "CCalculatorInputListViewBuilder";
        /// <summary>
        /// Type for Currency Factor grid.
        /// </summary>
        public const string E_GRIDTYPE_CURRENCYFACTORS =        "CCurrencyFactorGridViewBuilder";
        /// <summary>
        /// Type for Finding Contents List
        /// </summary>
        public const string E_GRIDTYPE_FINDINGCONTENTSLIST =    "CFindingContentsListViewBuilder";
        /// <summary>
        /// Type for Findings List
        /// </summary>
        public const string E_GRIDTYPE_FINDINGSLIST =           "CFindingsListViewBuilder";
        /// <summary>
        /// E_GRIDTYPE_FINDINGDATASET ends in "ListViewBuilder", like the two findings values above
        /// it. The FINDINGSLIST_ and FINDINGCONTENTSLIST_ key groups both hold a "FindingDataSetId"
        /// key and a "Type" key whose values include "Shared", "Project" and "Cost Object". The
        /// space inside "Cost Object" is part of the value and must be matched as written.
        /// </summary>
        public const string E_GRIDTYPE_FINDINGDATASET =         "CFindingDataSetListViewBuilder";

        /// <summary>
        /// Type for Attributes Grid
        /// </summary>
        public const string E_GRIDTYPE_ATTRIBUTES =             "CAttributeViewBuilder";
        /// <summary>
        /// E_GRIDTYPE_ATTRIBUTESUNITLIST starts with the same "CAttributeView" text as
        /// E_GRIDTYPE_ATTRIBUTES, so matching by prefix would confuse the two. The
        /// ATTRIBUTESVIEWUNITLIST_FEATURE_* keys are "ProjectElementToken" and "AttributeName",
        /// with no project token. The ATTRIBUTESDEFINITIONVIEW_FEATURE_* group declares only
        /// "ProjectToken".
        /// </summary>
        public const string E_GRIDTYPE_ATTRIBUTESUNITLIST =     "CAttributeViewUnitListBuilder";
        public const string E_GRIDTYPE_ATTRIBUTEDEFINITIONS=    "CAttributeDefinitionViewBuilder";
        /// <summary>
        /// Type for mapping node list
        /// </summary>
        public const string E_GRIDTYPE_MAPPINGNODELIST =        "CMappingNodeListViewBuilder";
        /// <summary>
        /// Type for cross project report
        /// </summary>
        public const string E_GRIDTYPE_CROSSPROJECTREPORT =     "CCrossProjectReportListEngine";
        /// <summary>
        /// Type for phasset grid - logical
        /// </summary>
        public const string E_GRIDTYPE_PHASELIST =              "CPhaseGridViewBuilder";
        /// <summary>
        /// The milestone list and phase set management types sit beside E_GRIDTYPE_PHASELIST. The
        /// PHASEEDITOR_ and MILESTONEEDITOR_ key groups declare the same five strings, key for key,
        /// so options written with one group's constants read identically through the other's. The
        /// PHASESETMANAGEMENT_ group has its own keys, including "Id" and "Name".
        /// </summary>
        public const string E_GRIDTYPE_MILESTONELIST =          "CMilestoneGridViewBuilder";
        public const string E_GRIDTYPE_PHASESETMANAGEMENT =      "CPhaseSetManagementViewBuilder";

        /// <summary>
        /// Each E_GRIDTYPE_PROJECTELEMENT* value from here through the results view engine is a
        /// class-style name ending in "Engine". Several have a key group further down headed by a
        /// comment that repeats the value, such as the PROJECTELEMENTINPUTDATA_FEATURE_* keys under
        /// the CProjectElementInputDataEngine heading. Each of those headed groups begins with
        /// "ProjectToken", and many add "TreeType" and "ColumnInfo".
        /// </summary>
        public const string E_GRIDTYPE_PROJECTELEMENTLIST =         "CProjectElementListEngine";
        public const string E_GRIDTYPE_PROJECTELEMENTFILTERDATA =   "CProjectElementFilterDataEngine";
        public const string E_GRIDTYPE_PROJECTELEMENTINPUTVIEWDATA =   "CProjectElementInputViewDataEngine";
        public const string E_GRIDTYPE_PROJECTELEMENTINPUTDATA =    "CProjectElementInputDataEngine";
        public const string E_GRIDTYPE_PROJECTELEMENTINPUTDIFFDATA =    "CProjectElementInputDiffDataEngine";
        public const string E_GRIDTYPE_PROJECTELEMENTMETRICDATA =   "CProjectElementMetricDataEngine";
        public const string E_GRIDTYPE_PROJECTELEMENTATTRIBUTEDATA = "CProjectElementAttributeDataEngine";
        /// <summary>
        /// The value reads "DataItem" where the constant name reads ITEMDATA. Comparisons use the
        /// value, so search for "CProjectElementDataItemEngine" when tracing this grid type. The
        /// PROJECTELEMENTITEMDATA_FEATURE_* group under the heading of that name holds only the
        /// project token, tree type and column info keys.
        /// </summary>
        public const string E_GRIDTYPE_PROJECTELEMENTITEMDATA = "CProjectElementDataItemEngine";
        /// <summary>
        /// The activity/resource detail, activity and resource engines are three separate values.
        /// Their key groups further down declare the identical trio "ProjectToken", "TreeType" and
        /// "ColumnInfo", so nothing in the keys shows which of the three grids an options set was
        /// filled for; only the grid type value does.
        /// </summary>
        public const string E_GRIDTYPE_PROJECTELEMENTACTRESDETAILDATA = "CProjectElementActResDetailDataEngine";
        public const string E_GRIDTYPE_PROJECTELEMENTACTIVITYDATA =   "CProjectElementActivityDataEngine";
        public const string E_GRIDTYPE_PROJECTELEMENTRESOURCEDATA =   "CProjectElementResourceDataEngine";
        /// <summary>
        /// The four calculator engine values share the prefix "CProjectElementCalculator" and
        /// differ only in the word before "DataEngine": none, Input, Output or Definition. A test
        /// for the prefix, or for the "DataEngine" ending, accepts all four.
        /// PROJECTELEMENTCALCULATORDEFINITIONDATA_FEATURE_COLUMNINFO is the only key named for the
        /// definition engine.
        /// </summary>
        public const string E_GRIDTYPE_PROJECTELEMENTCALCDATA = "CProjectElementCalculatorDataEngine";
        public const string E_GRIDTYPE_PROJECTELEMENTCALCINPUTDATA = "CProjectElementCalculatorInputDataEngine";
        public const string E_GRIDTYPE_PROJECTELEMENTCALCOUTPUTDATA = "CProjectElementCalculatorOutputDataEngine";
        public const string E_GRIDTYPE_PROJECTELEMENTCALCDEFDATA = "CProjectElementCalculatorDefinitionDataEngine";
        public const string E_GRIDTYPE_PROJECTELEMENTPIVOTTABLEDATA = "CProjectElementPivotTableDataEngine";
        /// <summary>
        /// The PROJECTBOE_FEATURE_* keys, named for this engine, are "ProjectToken", "ColumnInfo",
        /// "WBSName" and "CostObjectId". "CostObjectId" is the same text as the cost object key of
        /// the element list, input data, calculator data and template wizard groups.
        /// </summary>
        public const string E_GRIDTYPE_PROJECTELEMENTBOEDATA = "CProjectElementBOEDataEngine";
        /// <summary>
        /// This constant name keeps the ENGINE ending of its value, unlike the other
        /// E_GRIDTYPE_PROJECTELEMENT* names, and its key group
        /// PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_* repeats that long name. The next value,
        /// for the monthly resource engine, has no "Element" in its text and pairs by name with the
        /// PROJECTRESOURCEMONTHLYDATA_FEATURE_* keys.
        /// </summary>
        public const string E_GRIDTYPE_PROJECTELEMENTRESULTSVIEWDATAENGINE = "CProjectElementResultsViewDataEngine";
        public const string E_GRIDTYPE_PROJECTRESOURCEMONTHLYDATAENGINE = "CProjectResourceMonthlyDataEngine";
        /// <summary>
        /// The value "CProjectJson" has neither an "Engine" nor a "ViewBuilder" ending, so code
        /// that recognises grid types by suffix would not match it.
        /// PROJECTJSON_FEATURE_PROJECTTOKEN is the only key named for it.
        /// </summary>
        public const string E_GRIDTYPE_PROJECTJSON = "CProjectJson";

        //data disp lists
        public const string E_GRIDTYPE_PROJECTDATA = "CProjectDataEngine";
        /// <summary>
        /// E_GRIDTYPE_PROJECTINFODATA holds the same text as E_GRIDTYPE_PROJECTINFODATAENGINE, so
        /// either constant matches the same grid type string. Its key is declared twice as well:
        /// PROJECINFOTDATA_FEATURE_PROJECTPATH and PROJECTINFODATAENGINE_FEATURE_PROJECTPATH are
        /// both "ProjectPath".
        /// </summary>
        public const string E_GRIDTYPE_PROJECTINFODATA = "CProjectInfoDataEngine";
        /// <summary>
        /// The project escalation engine's key group is the usual project token, tree type and
        /// column info trio. The global escalation data group further down declares only
        /// "ColumnInfo".
        /// </summary>
        public const string E_GRIDTYPE_PROJECTESCALATIONDATA = "CProjectEscalationDataEngine";

        /// <summary>
        /// Type for cost object definition list
        /// </summary>
        public const string E_GRIDTYPE_COSTOBJECTDEFLIST = "CCostObjectDefinitionListEngine";

        /// <summary>
        /// Type for inputs view - logical
        /// </summary>
        public const string E_GRIDTYPE_INPUTSVIEW = "CInputsViewEngine";

        /// <summary>
        /// Type for Find and Replace View
        /// </summary>
        public const string E_GRIDTYPE_FANDRRESULTSVIEW = "CFindAndReplaceView";

        /// <summary>
        /// Type for Find & Replace Filter Grid Logic
        /// </summary>
        public const string E_GRIDTYPE_FANDRFILTERGRIDLOGIC = "CFindAndReplaceFilterGridLogic";

        /// <summary>
        /// These four values all end in "FilterGridLogic", as do E_GRIDTYPE_FANDRFILTERGRIDLOGIC
        /// and E_GRIDTYPE_ATTACHMENTFILTERGRIDLOGIC. The find and replace, attachment, wizard
        /// mappings and add globals filter grid key groups each have a "ProjectToken" key and a
        /// "ColumnInfo" key. FILTERGRID_FEATURE_PROJECTTOKEN gives the same "ProjectToken" text
        /// without naming any one grid.
        /// </summary>
        public const string E_GRIDTYPE_WIZARDMAPPINGSFILTERGRIDLOGIC = "CWizardMappingsFilterGridLogic";
        public const string E_GRIDTYPE_ACTIVITYDEFINITIONFILTERGRIDLOGIC = "CActivityDefinitionFilterGridLogic";
        public const string E_GRIDTYPE_RESOURCEDEFINITIONFILTERGRIDLOGIC = "CResourceDefinitionFilterGridLogic";
        public const string E_GRIDTYPE_ADDGLOBALSFILTERGRIDLOGIC = "CAddGlobalsFilterGridLogic";

        /// <summary>
        /// Type for CWorksheetDataViewLogic
        /// </summary>
        public const string E_GRIDTYPE_WORKSHEETDATAVIEW = "CWorksheetDataViewLogic";

        /// <summary>
        /// Type for CCatalogListEngine
        /// </summary>
        public const string E_GRIDTYPE_CATALOGLIST = "CCatalogListEngine";

        /// <summary>
        /// E_GRIDTYPE_EXISTINGFAMILYLIST ends in "ListEngine", like the catalog list before it and
        /// the definition lists after it. The CATALOGLIST_FEATURE_* keys "UseEnglishName" and
        /// "LicensedOnly" each come with lowercase "true" and "false" value constants.
        /// </summary>
        public const string E_GRIDTYPE_EXISTINGFAMILYLIST = "CExistingFamilyListEngine";

        /// <summary>
        /// Type for CActivityDefinitionListEngine
        /// </summary>
        public const string E_GRIDTYPE_ACTDEFSLIST = "CActivityDefinitionListEngine";

        /// <summary>
        /// Type for CResourceDefinitionListEngine
        /// </summary>
        public const string E_GRIDTYPE_RESDEFSLIST = "CResourceDefinitionListEngine";

        /// <summary>
        /// Type for CCalculatorDefinitionListEngine
        /// </summary>
        public const string E_GRIDTYPE_CALCDEFSLIST = "CCalculatorDefinitionListEngine";

        /// <summary>
        /// Type for CCalculatorInputDefinitionListEngine
        /// </summary>
        public const string E_GRIDTYPE_CALCINPDEFSLIST = "CCalculatorInputDefinitionListEngine";

        /// <summary>
        /// Type for CCalculatorOutputDefinitionListEngine
        /// </summary>
        public const string E_GRIDTYPE_CALCOUTDEFSLIST = "CCalculatorOutputDefinitionListEngine";

        /// <summary>
        /// E_GRIDTYPE_WIZARDMAPPINGSVIEW ("CWizardMappingsView") and
        /// E_GRIDTYPE_WIZARDMAPPINGSFILTERGRIDLOGIC share the "CWizardMappings" prefix, so they
        /// must be compared whole. The WIZARDMAPPINGSVIEW_FEATURE_* and
        /// WIZARDMAPPINGSFILTERGRID_FEATURE_* groups both carry "WizardDefToken", "ProjectToken"
        /// and "ColumnInfo". For the output, the filter grid uses the key "OutputName" while the
        /// view uses "WizardOutputFilter".
        /// </summary>
        public const string E_GRIDTYPE_WIZARDDATALIST = "CWizardGridViewBuilder";
        public const string E_GRIDTYPE_PROJECTELEMENTNOTESVIEW = "CProjectElementNotesViewEngine";
        public const string E_GRIDTYPE_WIZARDMAPPINGSVIEW = "CWizardMappingsView"; 
        /// <summary>
        /// PROJECTELEMENTWIZARDINPUTDATA_FEATURE_CODISPNAME is "Cost Object Name", with spaces, so
        /// it never equals the "CostObjectName" key of the calculator input and output groups. The
        /// wizard calculator input group declares just "ProjectToken" and "ColumnInfo".
        /// </summary>
        public const string E_GRIDTYPE_PROJECTELEMENTWIZARDINPUTDATA = "CProjectElementWizardInputDataEngine";
        public const string E_GRIDTYPE_PROJECTELEMENTWIZARDCALCINPUTDATA = "CProjectElementWizardCalculatorInputDataEngine";

        /// <summary>
        /// The SENSITIVITYDATA_FEATURE_* keys include "Run" and "Create" alongside the usual
        /// project token, tree type and column info. Unlike groups such as INPUTSVIEW_FEATURE_*, no
        /// "true"/"false" value constants are declared for these two keys.
        /// </summary>
        public const string E_GRIDTYPE_SENSITIVITYDATA = "CSensitivityDataEngine";

        /// <summary>
        /// These six view values all end in "View". Their key groups (COSTOBJECTINPUTDEFVIEW_,
        /// COSTOBJECTOUTPUTDEFVIEW_, CDATATYPEVIEW_, CDATAUNITCONVERSIONVIEW_, CGLOBALCVFACTORVIEW_
        /// and CGLOBALESCALATIONVIEW_) each include a "ColumnInfo" key. The input, output and data
        /// type groups also share "LicensedOnly" with lowercase "true" and "false" values.
        /// </summary>
        public const string E_GRIDTYPE_COINPUTDEFVIEW = "CCostObjectInputDefinitionView";
        public const string E_GRIDTYPE_COOUTPUTDEFVIEW = "CCostObjectOutputDefinitionView";
        public const string E_GRIDTYPE_CDATATYPEVIEW = "CDataTypeView";
        public const string E_GRIDTYPE_CDATAUNITCONVERSIONVIEW = "CDataUnitConversionView";
        public const string E_GRIDTYPE_GLOBALCVFACTORVIEW = "CGlobalCVFactorView";
        public const string E_GRIDTYPE_GLOBALESCALATIONVIEW = "CGlobalEscalationView";

        /// <summary>
        /// E_GRIDTYPE_SELECTIONGRIDVIEWBUILDER ("CSelectionGridViewBuilder"), E_GRIDTYPE_SELECTIONS
        /// ("Selections") and E_GRIDTYPE_SELECTIONACTIONS ("SelectionActions") are three different
        /// strings. The first also differs in form from the other two, which are plain words rather
        /// than class-style names.
        /// </summary>
        public const string E_GRIDTYPE_SELECTIONGRIDVIEWBUILDER = "CSelectionGridViewBuilder";
        /// <summary>
        /// The CALCULATORDYNAMICBEHAVIOR_FEATURE_* keys for this view include "CalculatorName" and
        /// "GridName", the same text as keys in the calculator data groups, plus "CatalogShortName"
        /// and "InputList".
        /// </summary>
        public const string E_GRIDTYPE_CALCULATORDYNAMICBEHAVIORVIEW = "CCalculatorDynamicBehaviorView";

        /// <summary>
        /// E_GRIDTYPE_PROJECTCALIBRATIONDATA and E_GRIDTYPE_CALIBRATIONS are different strings. The
        /// CALIBRATION_FEATURE_* group declares both a "ProjectElementToken" key and a
        /// "ProjectToken" key, along with "ColumnInfo".
        /// </summary>
        public const string E_GRIDTYPE_PROJECTCALIBRATIONDATA = "CProjectCalibrationDataEngine";
        /// <summary>
        /// The UNDOSTACKLIST_FEATURE_* keys further down take a "StackType" and two hide flags,
        /// "HideTimeStamp" and "HideCommandData".
        /// </summary>
        public const string E_GRIDTYPE_UNDOSTACKLIST = "CUndoStackListEngine";

        /// <summary>
        /// Like E_GRIDTYPE_CDATATYPEVIEW and E_GRIDTYPE_CSTEPFILEVIEW, this constant name keeps the
        /// leading C of its value. The PROJECTELEMENTMCOPTIMIZER_FEATURE_* keys include "Cost
        /// Object User Name", written with spaces, next to "ProjectToken", "ColumnInfo" and
        /// "GridName".
        /// </summary>
        public const string E_GRIDTYPE_CPROJECTELEMENTMCOPTIMIZERDATAENGINE = "CProjectElementMCOptimizerDataEngine";

        /// <summary>
        /// The CATEGORIESLIST_FEATURE_* keys follow the same pattern as the findings list keys: a
        /// "Type" of "Shared" or "Project", a "ProjectToken", and "ForExcelExport" with lowercase
        /// "true"/"false".
        /// </summary>
        public const string E_GRIDTYPE_CATEGORIESLIST = "CCategoriesListViewBuilder";

        /// <summary>
        /// E_GRIDTYPE_DESIGNMODELIST is a class-style "ListEngine" name like the other list
        /// engines. The seven E_GRIDTYPE_DM_* values that follow use another form: a "DesignMode_"
        /// prefix, a middle segment and a "_Grid" suffix.
        /// </summary>
        public const string E_GRIDTYPE_DESIGNMODELIST = "CDesignModeListEngine";
        /// <summary>
        /// The DM values differ only in the middle segment, and that segment is compared exactly as
        /// written, case included. Refer to these constants rather than retyping or rebuilding the
        /// strings from the constant names.
        /// </summary>
        public const string E_GRIDTYPE_DM_CODEF = "DesignMode_CODef_Grid";
        public const string E_GRIDTYPE_DM_ACTDEF = "DesignMode_ActDef_Grid";
        public const string E_GRIDTYPE_DM_RESDEF = "DesignMode_Resef_Grid";
        public const string E_GRIDTYPE_DM_CALCDEF = "DesignMode_CalcDef_Grid";
        public const string E_GRIDTYPE_DM_SELLIST = "DesignMode_SelList_Grid";
        public const string E_GRIDTYPE_DM_ASSIGNTREE = "DesignMode_AssignmentTree_Grid";
        public const string E_GRIDTYPE_DM_CODEBLOCKS = "DesignMode_CodeBlocks_Grid";

        /// <summary>
        /// E_GRIDTYPE_GLOBALESCALATIONDATA ("CGlobalEscalationDataEngine") and
        /// E_GRIDTYPE_GLOBALESCALATIONVIEW ("CGlobalEscalationView") share the "CGlobalEscalation"
        /// prefix. Each has a key group made up of a single "ColumnInfo" key.
        /// </summary>
        public const string E_GRIDTYPE_GLOBALESCALATIONDATA = "CGlobalEscalationDataEngine";
        /// <summary>
        /// E_GRIDTYPE_REPORTFAVORITESVIEW and E_GRIDTYPE_REPORTSVIEW share "CReport" but are
        /// different strings. The REPORTFAVORITE_FEATURE_* keys further down are named for the
        /// favourites view.
        /// </summary>
        public const string E_GRIDTYPE_REPORTFAVORITESVIEW = "CReportFavoritesView";
        public const string E_GRIDTYPE_REPORTSVIEW = "CReportsView";
        /// <summary>
        /// The SOFTWARESIZEUNITCONVERSIONRATESGRIDVIEW_FEATURE_* group has a "ProjectToken" key and
        /// two flags, "IsTruePlannerDlg" and "IsRestoreRates". This class declares no
        /// "true"/"false" value constants for those flags.
        /// </summary>
        public const string E_GRIDTYPE_SOFTWARESIZEUNITCONVERSIONRATES = "CSoftwareSizeUnitConversionRatesGridViewBuilder";
        /// <summary>
        /// E_GRIDTYPE_RATES and E_GRIDTYPE_RATESASSIGNMENT are distinct. The
        /// RATESASSIGNMENTINTAB_FEATURE_* keys are "ProjectToken", "IsGlobal" and
        /// "ReturnDefaultValues". The last two take lowercase "true"/"false", with the same key and
        /// value texts as in the GRIDVIEWERINTAB_ group.
        /// </summary>
        public const string E_GRIDTYPE_RATES = "CRatesView";
        public const string E_GRIDTYPE_RATESASSIGNMENT = "CRatesAssignmentView";
        /// <summary>
        /// The value is "CResourceRatesEngine", with no "List" in it. The RESOURCERATES_FEATURE_*
        /// keys are "ColumnInfo" and "SetName".
        /// </summary>
        public const string E_GRIDTYPE_RESOURCERATESLIST = "CResourceRatesEngine";
        /// <summary>
        /// The BI data extract engine pairs by name with the PROJECTBIDATAEXTRACT_FEATURE_* keys
        /// and with the E_GRIDINFO_BIDATAEXTRACT_* names.
        /// </summary>
        public const string E_GRIDTYPE_PROJECTBIDATAEXTRACTENGINE = "CProjectBIDataExtractEngine";
        /// <summary>
        /// The attachment filter grid's key group declares a single "InputsToReturn" code, "ATT".
        /// It uses the same key text the find and replace filter grid uses for its own codes.
        /// </summary>
        public const string E_GRIDTYPE_ATTACHMENTFILTERGRIDLOGIC = "CAttachmentFilterGridLogic";
        /// <summary>
        /// The CSTEPFILEVIEW_FEATURE_* group holds "ColumnInfo" and "FileName"; it is the only
        /// "FileName" key in the class.
        /// </summary>
        public const string E_GRIDTYPE_CSTEPFILEVIEW = "CStepFileView";
        /// <summary>
        /// The PROJECTTOFINDINGSCDATA_FEATURE_* group holds "ProjectToken", "ColumnInfo" and
        /// "IncludeActResMultipliers".
        /// </summary>
        public const string E_GRIDTYPE_PROJECTTOFINDINGSDATA = "CProjectToFindingsDataEngine";
        /// <summary>
        /// E_GRIDTYPE_INPUTVIEWLIST and E_GRIDTYPE_INPUTVIEWEDITORBUILDER both begin with
        /// "CInputView", so only a whole-value comparison separates them. The
        /// INPUTVIEWLIST_FEATURE_* keys repeat the WBS list layout, and
        /// INPUTVIEWLISTBUILDER_FEATURE_VIEWID is the separate key "InputViewId".
        /// </summary>
        public const string E_GRIDTYPE_INPUTVIEWLIST = "CInputViewListViewBuilder"; 
        public const string E_GRIDTYPE_INPUTVIEWEDITORBUILDER = "CInputViewEditorBuilder";
        /// <summary>
        /// This value equals E_GRIDTYPE_PROJECTINFODATA, so a C# switch cannot list both constants
        /// as case labels. Duplicate case values fail to compile, so only one of the two can appear
        /// in any one switch.
        /// </summary>
        public const string E_GRIDTYPE_PROJECTINFODATAENGINE = "CProjectInfoDataEngine";
        // FEATURE INFO
        public const string E_GRIDINFO_VALUE =                      "Value";
        /// <summary>
        /// E_GRIDINFO_UNITS holds the same "Units" text as
        /// PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_UNITS, and E_GRIDINFO_VALUE equals
        /// WORKSHEETMANAGEMENT_FEATURE_VALUE. Which meaning applies comes from where the string is
        /// looked up, not from the text itself.
        /// </summary>
        public const string E_GRIDINFO_UNITS =                      "Units";
        public const string E_GRIDINFO_TYPE =                       "Type";
        public const string E_GRIDINFO_PESSIMISTIC  =               "Pessimistic";
        public const string E_GRIDINFO_OPTIMISTIC   =               "Optimistic";
        public const string E_GRIDINFO_SELECTIONLISTID =            "SelectionListId";
        public const string E_GRIDINFO_UNCERTAINTYMETHOD =          "UncertaintyMethod";
        public const string E_GRIDINFO_APPLYUNCERTAINTY =           "ApplyUncertainty";
        public const string E_GRIDINFO_COLUMNATTRIBUTES =           "ColumnAttributes";
        public const string E_GRIDINFO_DIRECTRATES =                "DirectRates";
        public const string E_GRIDINFO_BURDENRATES =                "BurdenRates";
        public const string E_GRIDINFO_CERSELECTION =               "CERSelection";
        /// <summary>
        /// E_GRIDINFO_OUTPUTS and E_GRIDINFO_NOTES have the same text as E_GRIDTYPE_OUTPUTS and
        /// E_GRIDTYPE_NOTES. The same string can therefore stand for a grid type or an info name,
        /// and only the place it is compared tells which.
        /// </summary>
        public const string E_GRIDINFO_OUTPUTS =                    "Outputs";
        /// <summary>
        /// E_GRIDINFO_VISIBLESELECTIONSLONGNAME begins with the whole of
        /// E_GRIDINFO_VISIBLESELECTIONS. A StartsWith test for "VisibleSelections" would therefore
        /// also accept "VisibleSelectionsLongName"; compare whole values to tell them apart.
        /// </summary>
        public const string E_GRIDINFO_VISIBLESELECTIONS =          "VisibleSelections";
        public const string E_GRIDINFO_VISIBLESELECTIONSLONGNAME =  "VisibleSelectionsLongName";
        public const string E_GRIDINFO_SELECTEDVALUES =             "SelectedValues";
        public const string E_GRIDINFO_SENSITIVITY =                "Sensitivity";
        /// <summary>
        /// Unlike every other E_GRIDINFO value, "Mapping_" ends in an underscore. Joining a name
        /// onto it, for example "Mapping_" + "A", gives "Mapping_A", which no longer equals the
        /// constant, so such a string can only be matched against this constant with a prefix test.
        /// </summary>
        public const string E_GRIDINFO_MAPPING =                    "Mapping_";
        public const string E_GRIDINFO_PROJECTPROPERTIES =          "ProjectProperties";
        public const string E_GRIDINFO_WORKSHEETSETS =              "WorksheetSets";
        public const string E_GRIDINFO_COPROPERTIES =               "COProperties";
        public const string E_GRIDINFO_NOTES =                      "Notes";
        public const string E_GRIDINFO_LOG =                        "Log";
        public const string E_GRIDINFO_INPUTDIFF =                  "InputDiff";
        public const string E_GRIDINFO_MAPPINGRESOURCESUMMARY =     "MappingResourceSummary";
        public const string E_GRIDINFO_RETURNINFO =                 "ReturnInfo";
        /// <summary>
        /// The E_GRIDINFO_BIDATAEXTRACT_* names are plain words, and two of them repeat other
        /// constants: "Inputs" equals E_GRIDTYPE_INPUTS, and "WorksheetSets" equals
        /// E_GRIDINFO_WORKSHEETSETS. By text alone, these two cannot be told apart from those
        /// constants.
        /// </summary>
        public const string E_GRIDINFO_BIDATAEXTRACT_COSTLABOR =    "CostLabor";
        public const string E_GRIDINFO_BIDATAEXTRACT_ATTRIBUTES =   "Attributes";
        public const string E_GRIDINFO_BIDATAEXTRACT_INPUTS =       "Inputs";
        public const string E_GRIDINFO_BIDATAEXTRACT_METRICS =      "Metrics";
        public const string E_GRIDINFO_BIDATAEXTRACT_WORKSHEETSETS = "WorksheetSets";
        public const string E_GRIDINFO_BIDATAEXTRACT_INFO = "Info";

        // FEATURE options
        public const string PHASEEDITOR_FEATURE_PROJECTTOKEN = "ProjectToken";
        /// <summary>
        /// The PHASEEDITOR_FEATURE_* keys name a project token, a phase set token and an attribute
        /// row/column flag. The flag's text "IncludeAttributeRowColumn" starts with a capital I.
        /// The CURRENCYFACTORINTAB_ and GRIDVIEWERINTAB_ groups spell the same word
        /// "includeAttributeRowColumn", and the two differ under a case-sensitive comparison.
        /// </summary>
        public const string PHASEEDITOR_FEATURE_PHASESETTOKEN = "PhaseSetToken";
        public const string PHASEEDITOR_FEATURE_INCLUDEATTRIBUTEROWCOLUMN = "IncludeAttributeRowColumn";
        /// <summary>
        /// A _TRUE or _FALSE constant gives the exact text an on/off key takes. Every such pair in
        /// the class is lowercase "true"/"false" except SELECTION_FEATURE_SUPPORTACTIONSTRUE/FALSE.
        /// A value such as "1" or "yes" is a different string entirely.
        /// </summary>
        public const string PHASEEDITOR_FEATURE_INCLUDEATTRIBUTEROWCOLUMN_TRUE = "true";
        public const string PHASEEDITOR_FEATURE_INCLUDEATTRIBUTEROWCOLUMN_FALSE = "false";

        public const string MILESTONEEDITOR_FEATURE_PROJECTTOKEN = "ProjectToken";
        public const string MILESTONEEDITOR_FEATURE_PHASESETTOKEN = "PhaseSetToken";
        public const string MILESTONEEDITOR_FEATURE_INCLUDEATTRIBUTEROWCOLUMN = "IncludeAttributeRowColumn";
        public const string MILESTONEEDITOR_FEATURE_INCLUDEATTRIBUTEROWCOLUMN_TRUE = "true";
        public const string MILESTONEEDITOR_FEATURE_INCLUDEATTRIBUTEROWCOLUMN_FALSE = "false";

        /// <summary>
        /// The PHASESETMANAGEMENT_ group declares an "IncludeTitle" key with only a "false" value
        /// constant, while WORKSHEETMANAGEMENT_FEATURE_INCLUDETITLE has both "true" and "false".
        /// This group's "Id" and "Name" keys have the same text as the worksheet management
        /// group's.
        /// </summary>
        public const string PHASESETMANAGEMENT_FEATURE_INCLUDETITLE = "IncludeTitle";
        public const string PHASESETMANAGEMENT_FEATURE_PROJECTTOKEN = "ProjectToken";
        public const string PHASESETMANAGEMENT_FEATURE_ID = "Id";
        public const string PHASESETMANAGEMENT_FEATURE_NAME = "Name";
        public const string PHASESETMANAGEMENT_FEATURE_INCLUDETITLE_FALSE = "false";

        public const string INPUTSENSITIVITY_FEATURE_SENSITIVITYID = "InputSensitivityId";
        /// <summary>
        /// The three RETURNDATA choices are the key text plus a suffix: "ReturnData" + "_GridOnly"
        /// gives "ReturnData_GridOnly", and likewise "_ChartOnly" and "_Both". A StartsWith test on
        /// the key text therefore accepts all three values, and also the key itself.
        /// </summary>
        public const string INPUTSENSITIVITY_FEATURE_RETURNDATA = "ReturnData";
        public const string INPUTSENSITIVITY_FEATURE_RETURNDATA_GRIDONLY = "ReturnData_GridOnly";
        public const string INPUTSENSITIVITY_FEATURE_RETURNDATA_CHARTONLY = "ReturnData_ChartOnly";
        public const string INPUTSENSITIVITY_FEATURE_RETURNDATA_BOTH = "ReturnData_Both";

        public const string INPUTSENSITIVITYOUTPUTLIST_FEATURE_PROJECTELEMENTTOKEN = "ProjectElementToken";

        public const string INPUTSENSITIVITYOUTPUTSUBLIST_FEATURE_PROJECTELEMENTTOKEN = "ProjectElementToken";
        public const string INPUTSENSITIVITYOUTPUTSUBLIST_FEATURE_OUTPUTSHORTNAME = "OutputShortName";

        public const string INPUTSENSITIVITYINPUTLIST_FEATURE_PROJECTELEMENTTOKEN = "ProjectElementToken";


        /// <summary>
        /// The CALCULATOR_FEATURE_* group pairs a "CalculatorId" key with three on/off keys,
        /// "IncludeDescriptions", "UseListShortName" and "WizardMode". Each on/off key is followed
        /// by its lowercase "true" and "false" value constants.
        /// </summary>
        public const string CALCULATOR_FEATURE_CALCID = "CalculatorId";
        public const string CALCULATOR_FEATURE_INCLUDEDESCRIPTIONS = "IncludeDescriptions";
        public const string CALCULATOR_FEATURE_INCLUDEDESCRIPTIONS_TRUE = "true";
        public const string CALCULATOR_FEATURE_INCLUDEDESCRIPTIONS_FALSE = "false";
        public const string CALCULATOR_FEATURE_USELISTSHORTNAME = "UseListShortName";
        public const string CALCULATOR_FEATURE_USELISTSHORTNAME_TRUE = "true";
        public const string CALCULATOR_FEATURE_USELISTSHORTNAME_FALSE = "false";
        public const string CALCULATOR_FEATURE_WIZARDMODE = "WizardMode";
        public const string CALCULATOR_FEATURE_WIZARDMODE_TRUE = "true";
        public const string CALCULATOR_FEATURE_WIZARDMODE_FALSE = "false";

        /// <summary>
        /// The MOREVARIABLE_FEATURE_* keys include "ComponentId", the same text as
        /// SELECTION_FEATURE_COMPONENTID, and "MapComponentId", which starts differently and so
        /// never collides with it. "CalcMapping" is the only key in the group with true/false value
        /// constants.
        /// </summary>
        public const string MOREVARIABLE_FEATURE_COMPONENTTYPE = "ComponentType";
        public const string MOREVARIABLE_FEATURE_COMPONENTID = "ComponentId";
        public const string MOREVARIABLE_FEATURE_MAPCOMPONENTID = "MapComponentId";
        public const string MOREVARIABLE_FEATURE_DIUSAGETYPE = "DIUsageType";
        public const string MOREVARIABLE_FEATURE_CALCMAPPING = "CalcMapping";
        public const string MOREVARIABLE_FEATURE_CALCMAPPING_TRUE = "true";
        public const string MOREVARIABLE_FEATURE_CALCMAPPING_FALSE = "false";

        /// <summary>
        /// USERGRID_FEATURE_UNITTYPE and USERGRID_FEATURE_SOFTWARELANGUAGE are keys with no value
        /// constants declared for them in this class.
        /// </summary>
        public const string USERGRID_FEATURE_UNITTYPE = "UnitType";
        public const string USERGRID_FEATURE_SOFTWARELANGUAGE = "SoftwareLanguage";

        /// <summary>
        /// The COSTOBJECTDEFLIST_FEATURE_* group has two on/off keys, "LicensedOnly" and
        /// "IncludeSystemFolder", and two keys without value constants, "ColumnInfo" and
        /// "CatalogList". "LicensedOnly" is also the key text in the cost object input and output
        /// view, data type view and catalog list groups.
        /// </summary>
        public const string COSTOBJECTDEFLIST_FEATURE_LICENSEDONLY = "LicensedOnly";
        public const string COSTOBJECTDEFLIST_FEATURE_LICENSEDONLY_TRUE = "true";
        public const string COSTOBJECTDEFLIST_FEATURE_LICENSEDONLY_FALSE = "false";
        public const string COSTOBJECTDEFLIST_FEATURE_INCLUDESYSTEMFOLDER = "IncludeSystemFolder";
        public const string COSTOBJECTDEFLIST_FEATURE_INCLUDESYSTEMFOLDER_TRUE = "true";
        public const string COSTOBJECTDEFLIST_FEATURE_INCLUDESYSTEMFOLDER_FALSE = "false";
        public const string COSTOBJECTDEFLIST_FEATURE_COLUMNINFO = "ColumnInfo";
        public const string COSTOBJECTDEFLIST_FEATURE_CATALOGLIST = "CatalogList";

        public const string RESOURCERATES_FEATURE_COLUMNINFO = "ColumnInfo";
        public const string RESOURCERATES_FEATURE_SETNAME = "SetName";

        /// <summary>
        /// The COSTOBJECTINPUTDEFVIEW_FEATURE_* group repeats the "LicensedOnly" flag and
        /// "ColumnInfo". It then lists "Add..." keys such as "AddCODefDisplayName" and
        /// "AddIsNumeric", for which no true/false constants are declared here.
        /// </summary>
        public const string COSTOBJECTINPUTDEFVIEW_FEATURE_LICENSEDONLY = "LicensedOnly";
        public const string COSTOBJECTINPUTDEFVIEW_FEATURE_LICENSEDONLY_TRUE = "true";
        public const string COSTOBJECTINPUTDEFVIEW_FEATURE_LICENSEDONLY_FALSE = "false";
        public const string COSTOBJECTINPUTDEFVIEW_FEATURE_COLUMNINFO = "ColumnInfo";
        public const string COSTOBJECTINPUTDEFVIEW_FEATURE_ADDCODEFDISPLAYNAME = "AddCODefDisplayName";
        public const string COSTOBJECTINPUTDEFVIEW_FEATURE_ADDCODEFSHORTNAME = "AddCODefShortName";
        public const string COSTOBJECTINPUTDEFVIEW_FEATURE_ADDCODEFFAMILTYDISPLAYNAME = "AddCODefFamilyDisplayName";
        public const string COSTOBJECTINPUTDEFVIEW_FEATURE_USESELECTIONVALUE = "UseSelectionValue";                
        public const string COSTOBJECTINPUTDEFVIEW_FEATURE_ADDHASSELECTIONS = "AddHasSelections";                
        public const string COSTOBJECTINPUTDEFVIEW_FEATURE_ADDISNUMERIC = "AddIsNumeric";                
        public const string COSTOBJECTINPUTDEFVIEW_FEATURE_ADDSTARTDATE = "AddStartDate";     
        /// <summary>
        /// The text "CODefDisplayName" is the tail of the "AddCODefDisplayName" key declared above
        /// it, so an EndsWith or Contains test for "CODefDisplayName" matches both keys.
        /// </summary>
        public const string COSTOBJECTINPUTDEFVIEW_FEATURE_CODEFDISPLAYNAME = "CODefDisplayName";     
        public const string COSTOBJECTINPUTDEFVIEW_FEATURE_INCLUDEGLOABLS = "IncludeGlobals";     
       

        /// <summary>
        /// The COSTOBJECTOUTPUTDEFVIEW_ group has the same four texts as the input view group's
        /// first four constants and none of its "Add..." keys.
        /// </summary>
        public const string COSTOBJECTOUTPUTDEFVIEW_FEATURE_LICENSEDONLY = "LicensedOnly";
        public const string COSTOBJECTOUTPUTDEFVIEW_FEATURE_LICENSEDONLY_TRUE = "true";
        public const string COSTOBJECTOUTPUTDEFVIEW_FEATURE_LICENSEDONLY_FALSE = "false";
        public const string COSTOBJECTOUTPUTDEFVIEW_FEATURE_COLUMNINFO = "ColumnInfo";

        /// <summary>
        /// The unit conversion, data type, step file, global currency factor and global escalation
        /// view groups all include "ColumnInfo". Only the data type group adds "LicensedOnly", and
        /// only the step file group adds "FileName".
        /// </summary>
        public const string CDATAUNITCONVERSIONVIEW_FEATURE_COLUMNINFO = "ColumnInfo";

        public const string CDATATYPEVIEW_FEATURE_LICENSEDONLY = "LicensedOnly";
        public const string CDATATYPEVIEW_FEATURE_LICENSEDONLY_TRUE = "true";
        public const string CDATATYPEVIEW_FEATURE_LICENSEDONLY_FALSE = "false";
        public const string CDATATYPEVIEW_FEATURE_COLUMNINFO = "ColumnInfo";
        
        public const string CSTEPFILEVIEW_FEATURE_COLUMNINFO = "ColumnInfo";
        public const string CSTEPFILEVIEW_FEATURE_FILENAME = "FileName";

        public const string CGLOBALCVFACTORVIEW_FEATURE_COLUMNINFO = "ColumnInfo";
        public const string CGLOBALESCALATIONVIEW_FEATURE_COLUMNINFO = "ColumnInfo";

            /// <summary>
            /// These INPUTSVIEW_FEATURE_* constants are indented further than their neighbours,
            /// which has no effect; they are ordinary members of GridOptions. The INCLUDENOTES
            /// key's text is "IncludeFullNotes", so code must use the value and not a string built
            /// from the constant name.
            /// </summary>
            public const string INPUTSVIEW_FEATURE_INPUTTYPE            = "InputType";
            public const string INPUTSVIEW_FEATURE_PROJECTELEMENTTOKEN  = "ProjectElementToken";
            public const string INPUTSVIEW_FEATURE_TREETYPE             = "TreeType";
            public const string INPUTSVIEW_FEATURE_INCLUDENOTES         = "IncludeFullNotes";
            public const string INPUTSVIEW_FEATURE_INCLUDENOTES_TRUE    = "true";
            public const string INPUTSVIEW_FEATURE_INCLUDENOTES_FALSE   = "false";
            public const string INPUTSVIEW_FEATURE_COLUMNINFO           = "ColumnInfo";
            /// <summary>
            /// Each of the three column flags here, "IncludeOptPesCols", "IncludeHighLowCols" and
            /// "IncludeSeparators", takes lowercase "true" or "false". "IncludeSeparators" is also
            /// the key text in the currency factor and grid viewer groups, while the project
            /// element input data group uses the singular "IncludeSeparator".
            /// </summary>
            public const string INPUTSVIEW_FEATURE_INCLUDEOPTPES        = "IncludeOptPesCols";
            public const string INPUTSVIEW_FEATURE_INCLUDEOPTPES_TRUE   = "true";
            public const string INPUTSVIEW_FEATURE_INCLUDEOPTPES_FALSE  = "false";
            public const string INPUTSVIEW_FEATURE_INCLUDEHIGHLOW       = "IncludeHighLowCols";
            public const string INPUTSVIEW_FEATURE_INCLUDEHIGHLOW_TRUE  = "true";
            public const string INPUTSVIEW_FEATURE_INCLUDEHIGHLOW_FALSE = "false";
            public const string INPUTSVIEW_FEATURE_INCLUDESEPARATORS    = "IncludeSeparators";
            public const string INPUTSVIEW_FEATURE_INCLUDESEPARATORS_TRUE   = "true";
            public const string INPUTSVIEW_FEATURE_INCLUDESEPARATORS_FALSE  = "false";
            /// <summary>
            /// INPUTSVIEW_FEATURE_FILTERS is "Filters", the same text as the PELISTVIEW_,
            /// FINDANDREPLACE_ and PROJECTELEMENTINPUTDATA_ filter keys.
            /// </summary>
            public const string INPUTSVIEW_FEATURE_FILTERS              = "Filters";

        public const string CALIBRATION_FEATURE_PROJECTELEMENTTOKEN = "ProjectElementToken";
        public const string CALIBRATION_FEATURE_PROJECTTOKEN        = "ProjectToken";
        public const string CALIBRATION_FEATURE_COLUMNINFO          = "ColumnInfo";

            /// <summary>
            /// The CALCULATORINPUTLIST_FEATURE_* group includes both a "CalcInputName" and a
            /// "CalcInputId" key, next to "CalculatorId", "GridIndex" and "Attribute".
            /// "CalcInputName" is the same text as
            /// PROJECTELEMENTCALCDATA_FEATURE_CALCINPUTDISPNAME.
            /// </summary>
            public const string CALCULATORINPUTLIST_FEATURE_CALCID          = "CalculatorId";
            public const string CALCULATORINPUTLIST_FEATURE_GRIDINDEX       = "GridIndex";
            public const string CALCULATORINPUTLIST_FEATURE_CALCINPUTNAME   = "CalcInputName";
            public const string CALCULATORINPUTLIST_FEATURE_CALCINPUTID     = "CalcInputId";
            public const string CALCULATORINPUTLIST_FEATURE_ATTRIBUTE       = "Attribute";

        /// <summary>
        /// These five CURRENCYFACTORINTAB_GRIDTYPE_ values stand apart from the E_GRIDTYPE_ list
        /// and have the same text as the GRIDVIEWERINTAB_GRIDTYPE_ values. The two deleted variants
        /// are the base names with "Deleted" appended, as in "ExchangeRates" + "Deleted" =
        /// "ExchangeRatesDeleted", so a StartsWith test on "ExchangeRates" matches both.
        /// </summary>
        public const string CURRENCYFACTORINTAB_GRIDTYPE_RATETYPES = "RateTypes";
        public const string CURRENCYFACTORINTAB_GRIDTYPE_EXCHANGE = "ExchangeRates";
        public const string CURRENCYFACTORINTAB_GRIDTYPE_PPP = "PPPRates";
        public const string CURRENCYFACTORINTAB_GRIDTYPE_EXCHANGE_DELETE = "ExchangeRatesDeleted";
        public const string CURRENCYFACTORINTAB_GRIDTYPE_PPP_DELETE = "PPPRatesDeleted";

            public const string CATALOGLIST_FEATURE_USEENGLISHNAME          = "UseEnglishName";
            public const string CATALOGLIST_FEATURE_USEENGLISHNAME_TRUE     = "true";
            public const string CATALOGLIST_FEATURE_USEENGLISHNAME_FALSE    = "false";
            public const string CATALOGLIST_FEATURE_LICENSEDONLY            = "LicensedOnly";
            public const string CATALOGLIST_FEATURE_LICENSEDONLY_TRUE       = "true";
            public const string CATALOGLIST_FEATURE_LICENSEDONLY_FALSE      = "false";

        public const string FILTERGRID_FEATURE_PROJECTTOKEN                     = "ProjectToken";
            /// <summary>
            /// The PROJECTLIST_FEATURE_* keys take a "WorkspaceToken" rather than a project token,
            /// a "Criteria" key, and a "SearchType" whose values are "All", "Shared" or "Owner".
            /// "Shared" is also the text of the Shared type in the findings, favourites, WBS, input
            /// view and categories lists.
            /// </summary>
            public const string PROJECTLIST_FEATURE_WORKSPACETOKEN                  = "WorkspaceToken";
            public const string PROJECTLIST_FEATURE_SEARCHTYPE                      = "SearchType";
            public const string PROJECTLIST_FEATURE_SEARCHTYPE_ALL                  = "All";
            public const string PROJECTLIST_FEATURE_SEARCHTYPE_SHARED               = "Shared";
            public const string PROJECTLIST_FEATURE_SEARCHTYPE_OWNER                = "Owner";
            public const string PROJECTLIST_FEATURE_CRITERIA                        = "Criteria";
            /// <summary>
            /// The PELISTVIEW_FEATURE_* group and the FINDANDREPLACE_FEATURE_* group that follows
            /// share much of their key text: "ProjectToken", "TreeType", "InputType", "StartItem",
            /// "IncludeAct", "IncludeRes", "IsCOAttributes", "ColumnInfo" and "Filters". Options
            /// filled with one group's constants for those keys can be read through the other's.
            /// </summary>
            public const string PELISTVIEW_FEATURE_PROJECTTOKEN             = "ProjectToken";
            public const string PELISTVIEW_FEATURE_TREETYPE                 = "TreeType";
            public const string PELISTVIEW_FEATURE_INPUTTYPE                = "InputType";
            public const string PELISTVIEW_FEATURE_STARTITEM                = "StartItem";
            public const string PELISTVIEW_FEATURE_INCLUDEACT               = "IncludeAct";
            public const string PELISTVIEW_FEATURE_INCLUDEACT_TRUE          = "true";
            public const string PELISTVIEW_FEATURE_INCLUDEACT_FALSE         = "false";
            public const string PELISTVIEW_FEATURE_INCLUDERES               = "IncludeRes";
            public const string PELISTVIEW_FEATURE_INCLUDERES_TRUE          = "true";
            public const string PELISTVIEW_FEATURE_INCLUDERES_FALSE         = "false";
            public const string PELISTVIEW_FEATURE_ISCOATTRIBUTES           = "IsCOAttributes";
            public const string PELISTVIEW_FEATURE_ISCOATTRIBUTES_TRUE      = "true";
            public const string PELISTVIEW_FEATURE_ISCOATTRIBUTES_FALSE     = "false";
            public const string PELISTVIEW_FEATURE_COLUMNINFO               = "ColumnInfo";
            /// <summary>
            /// Of the keys from "CurrentItemToken" on, all but "Filters" are absent from the find
            /// and replace group. "CostObjectId" and "IncludeCODefFamilyDisplayName" have no
            /// true/false value constants here.
            /// </summary>
            public const string PELISTVIEW_FEATURE_CURRENTITEMTOKEN         = "CurrentItemToken";
            public const string PELISTVIEW_FEATURE_COSTOBJECTID             = "CostObjectId";
            public const string PELISTVIEW_FEATURE_INCLUDECODEFFAMILYDISPLAYNAME    = "IncludeCODefFamilyDisplayName";
            public const string PELISTVIEW_FEATURE_INCLUDECOSTOBJECTOUTLINELEVELSIMPLE    = "IncludeCOOutlineLevelSimple";
            public const string PELISTVIEW_FEATURE_FILTERS                  = "Filters";
            public const string PELISTVIEW_FEATURE_ISFORINPUTVIEW                  = "IsForInputView";
            public const string FINDANDREPLACE_FEATURE_PROJECTTOKEN         = "ProjectToken";
            public const string FINDANDREPLACE_FEATURE_TREETYPE             = "TreeType";
            public const string FINDANDREPLACE_FEATURE_INPUTTYPE            = "InputType";
            public const string FINDANDREPLACE_FEATURE_STARTITEM            = "StartItem";
            /// <summary>
            /// The find and replace group adds "InputName", "FilterItems", an "IsAttribute" flag
            /// and a "FandRAdvancedView" flag. The constant named ISATTRIBUTEGRID has the text
            /// "IsAttribute", which differs from the "IsCOAttributes" key in the same group.
            /// </summary>
            public const string FINDANDREPLACE_FEATURE_INPUTNAME            = "InputName";
            public const string FINDANDREPLACE_FEATURE_ISATTRIBUTEGRID      = "IsAttribute";
            public const string FINDANDREPLACE_FEATURE_ISATTRIBUTEGRID_TRUE = "true";
            public const string FINDANDREPLACE_FEATURE_ISATTRIBUTEGRID_FALSE = "false";
            public const string FINDANDREPLACE_FEATURE_COLUMNINFO           = "ColumnInfo";
            public const string FINDANDREPLACE_FEATURE_FILTERITEMS          = "FilterItems";
            public const string FINDANDREPLACE_FEATURE_INCLUDEACT           = "IncludeAct";
            public const string FINDANDREPLACE_FEATURE_INCLUDEACT_TRUE      = "true";
            public const string FINDANDREPLACE_FEATURE_INCLUDEACT_FALSE     = "false";
            public const string FINDANDREPLACE_FEATURE_INCLUDERES           = "IncludeRes";
            public const string FINDANDREPLACE_FEATURE_INCLUDERES_TRUE      = "true";
            public const string FINDANDREPLACE_FEATURE_INCLUDERES_FALSE     = "false";
            public const string FINDANDREPLACE_FEATURE_ISCOATTRIBUTES       = "IsCOAttributes";
            public const string FINDANDREPLACE_FEATURE_ISCOATTRIBUTES_TRUE  = "true";
            public const string FINDANDREPLACE_FEATURE_ISCOATTRIBUTES_FALSE = "false";
            public const string FINDANDREPLACE_FEATURE_FILTERS              = "Filters";
            public const string FINDANDREPLACE_FEATURE_FANDR_ADVANCEDVIEW   = "FandRAdvancedView";
            public const string FINDANDREPLACE_FEATURE_FANDR_ADVANCEDVIEW_TRUE = "true";
            public const string FINDANDREPLACE_FEATURE_FANDR_ADVANCEDVIEW_FALSE = "false";

            /// <summary>
            /// The FANDRFILTERGRID_FEATURE_* group's "InputsToReturn" key has six short codes,
            /// declared one by one and then joined together in the _ALL constant.
            /// </summary>
            public const string FANDRFILTERGRID_FEATURE_PROJECTTOKEN        = "ProjectToken";
            public const string FANDRFILTERGRID_FEATURE_INPUTSTORETURN            = "InputsToReturn";
            public const string FANDRFILTERGRID_FEATURE_INPUTSTORETURN_COI        = "COI";
            public const string FANDRFILTERGRID_FEATURE_INPUTSTORETURN_COA        = "COA";
            public const string FANDRFILTERGRID_FEATURE_INPUTSTORETURN_AAI        = "AAI";
            public const string FANDRFILTERGRID_FEATURE_INPUTSTORETURN_RAI        = "RAI";
            public const string FANDRFILTERGRID_FEATURE_INPUTSTORETURN_WSAI        = "WSAI";
            public const string FANDRFILTERGRID_FEATURE_INPUTSTORETURN_WSRI        = "WSRI";
            /// <summary>
            /// The _ALL value is the six codes above joined by "|" in their declaration order:
            /// "COI" + "|" + "COA" and so on up to "|" + "WSRI". Text built the same way from the
            /// individual constants equals it exactly; any other order or separator does not.
            /// </summary>
            public const string FANDRFILTERGRID_FEATURE_INPUTSTORETURN_ALL        = "COI|COA|AAI|RAI|WSAI|WSRI";
            public const string FANDRFILTERGRID_FEATURE_COLUMNINFO          = "ColumnInfo";

            public const string ATTACHMENTFILTERGRID_FEATURE_PROJECTTOKEN = "ProjectToken";
            public const string ATTACHMENTFILTERGRID_FEATURE_INPUTSTORETURN = "InputsToReturn";
            public const string ATTACHMENTFILTERGRID_FEATURE_INPUTSTORETURN_ATT = "ATT";
            public const string ATTACHMENTFILTERGRID_FEATURE_COLUMNINFO = "ColumnInfo";

            public const string WIZARDMAPPINGSFILTERGRID_FEATURE_PROJECTTOKEN         = "ProjectToken";
            public const string WIZARDMAPPINGSFILTERGRID_FEATURE_COLUMNINFO           = "ColumnInfo";
            public const string WIZARDMAPPINGSFILTERGRID_FEATURE_OUTPUT               = "OutputName";
            public const string WIZARDMAPPINGSFILTERGRID_FEATURE_WIZARDDEFTOKEN       = "WizardDefToken";

        /// <summary>
        /// The WIZARDMAPPINGSVIEW_FEATURE_* group reuses the tree type, input type, start item and
        /// IsCOAttributes key texts of the element list group. It adds "WizardOutputFilter" and
        /// "WizardDefToken", and has an "ExistingMappings" flag with lowercase true/false values.
        /// </summary>
        public const string WIZARDMAPPINGSVIEW_FEATURE_COLUMNINFO = "ColumnInfo";
        public const string WIZARDMAPPINGSVIEW_FEATURE_PROJECTTOKEN = "ProjectToken";
        public const string WIZARDMAPPINGSVIEW_FEATURE_TREETYPE = "TreeType";
        public const string WIZARDMAPPINGSVIEW_FEATURE_INPUTTYPE = "InputType"; 
        public const string WIZARDMAPPINGSVIEW_FEATURE_STARTITEM = "StartItem";
        public const string WIZARDMAPPINGSVIEW_FEATURE_WIZARDOUTPUTFILTER = "WizardOutputFilter";
        public const string WIZARDMAPPINGSVIEW_FEATURE_WIZARDDEFTOKEN = "WizardDefToken";        
        public const string WIZARDMAPPINGSVIEW_FEATURE_ISCOATTRIBUTES = "IsCOAttributes";
        public const string WIZARDMAPPINGSVIEW_FEATURE_ISCOATTRIBUTES_TRUE = "true";
        public const string WIZARDMAPPINGSVIEW_FEATURE_ISCOATTRIBUTES_FALSE = "false";
        public const string WIZARDMAPPINGSVIEW_FEATURE_EXISTINGMAPPINGS = "ExistingMappings";
        public const string WIZARDMAPPINGSVIEW_FEATURE_EXISTINGMAPPINGS_TRUE = "true";
        public const string WIZARDMAPPINGSVIEW_FEATURE_EXISTINGMAPPINGS_FALSE = "false";

        /// <summary>
        /// The CONSTANT_FEATURE_* keys are "ProjectToken" and "LinkedOnly"; no true/false constants
        /// are declared for "LinkedOnly".
        /// </summary>
        public const string CONSTANT_FEATURE_PROJECTTOKEN                       = "ProjectToken";
        public const string CONSTANT_FEATURE_LINKEDONLY                         = "LinkedOnly";
        //Currency Exchange View
        public const string CURRENCYFACTORINTAB_FEATURE_PROJECTTOKEN            = "ProjectToken";
        /// <summary>
        /// From the project token key to the end of this group, every CURRENCYFACTORINTAB_FEATURE_
        /// constant has the same text as the GRIDVIEWERINTAB_FEATURE_ constant with the same
        /// suffix. Either set of names therefore produces identical keys and values.
        /// </summary>
        public const string CURRENCYFACTORINTAB_FEATURE_INCLUDERATETYPES        = "IncludeRateTypes";
        public const string CURRENCYFACTORINTAB_FEATURE_INCLUDERATETYPES_TRUE   = "true";
        public const string CURRENCYFACTORINTAB_FEATURE_INCLUDERATETYPES_FALSE  = "false";
        /// <summary>
        /// RATESTORETURN takes "ExchangeRates", "PPPRates" or "Both". The first two equal the
        /// CURRENCYFACTORINTAB_GRIDTYPE_EXCHANGE and _PPP values, so the same strings serve both as
        /// grid type names and as option values.
        /// </summary>
        public const string CURRENCYFACTORINTAB_FEATURE_RATESTORETURN           = "RatesToReturn";
        public const string CURRENCYFACTORINTAB_FEATURE_RATESTORETURN_EX        = "ExchangeRates";
        public const string CURRENCYFACTORINTAB_FEATURE_RATESTORETURN_PPP       = "PPPRates";
        public const string CURRENCYFACTORINTAB_FEATURE_RATESTORETURN_BOTH      = "Both";
        public const string CURRENCYFACTORINTAB_FEATURE_ISGLOBAL                = "IsGlobal";
        public const string CURRENCYFACTORINTAB_FEATURE_ISGLOBAL_TRUE           = "true";
        public const string CURRENCYFACTORINTAB_FEATURE_ISGLOBAL_FALSE          = "false";
        public const string CURRENCYFACTORINTAB_FEATURE_INCLUDESEPARATORS       = "IncludeSeparators";
        public const string CURRENCYFACTORINTAB_FEATURE_INCLUDESEPARATORS_TRUE  = "true";
        public const string CURRENCYFACTORINTAB_FEATURE_INCLUDESEPARATORS_FALSE = "false";
        /// <summary>
        /// Several keys in this group begin with a lowercase letter ("inuseOnly",
        /// "includeAttributeRowColumn", "allDirty", "includeDeletedData"), while others such as
        /// "IncludeRateTypes" and "ReturnDefaultValues" are capitalised. Each must be used with its
        /// exact case.
        /// </summary>
        public const string CURRENCYFACTORINTAB_FEATURE_INUSEONLY               = "inuseOnly";
        public const string CURRENCYFACTORINTAB_FEATURE_INUSEONLY_TRUE          = "true";
        public const string CURRENCYFACTORINTAB_FEATURE_INUSEONLY_FALSE         = "false";
        public const string CURRENCYFACTORINTAB_FEATURE_INCLUDEATTRIBUTEROWCOLUMN       = "includeAttributeRowColumn";
        public const string CURRENCYFACTORINTAB_FEATURE_INCLUDEATTRIBUTEROWCOLUMN_TRUE  = "true";
        public const string CURRENCYFACTORINTAB_FEATURE_INCLUDEATTRIBUTEROWCOLUMN_FALSE = "false";
        public const string CURRENCYFACTORINTAB_FEATURE_RETURNDEFAULTS = "ReturnDefaultValues";
        public const string CURRENCYFACTORINTAB_FEATURE_RETURNDEFAULTS_TRUE = "true";
        public const string CURRENCYFACTORINTAB_FEATURE_RETURNDEFAULTS_FALSE = "false";
        public const string CURRENCYFACTORINTAB_FEATURE_CLEARDATASET = "ClearDataSet";
        public const string CURRENCYFACTORINTAB_FEATURE_CLEARDATASET_TRUE = "true";
        public const string CURRENCYFACTORINTAB_FEATURE_CLEARDATASET_FALSE = "false";
        public const string CURRENCYFACTORINTAB_FEATURE_ALLDIRTY = "allDirty";
        public const string CURRENCYFACTORINTAB_FEATURE_ALLDIRTY_TRUE = "true";
        public const string CURRENCYFACTORINTAB_FEATURE_ALLDIRTY_FALSE = "false";
        public const string CURRENCYFACTORINTAB_FEATURE_INCLUDE_DELETEDDATA = "includeDeletedData";
        public const string CURRENCYFACTORINTAB_FEATURE_INCLUDE_DELETEDDATA_TRUE = "true";
        public const string CURRENCYFACTORINTAB_FEATURE_INCLUDE_DELETEDDATA_FALSE = "false";

        /// <summary>
        /// The FINDINGSLIST_FEATURE_* group's "Type" values include "Statistics" besides the three
        /// it shares with the finding contents list. It also has "Link Type", whose text contains a
        /// space, "FindingDataSetId" and "InputName".
        /// </summary>
        public const string FINDINGSLIST_FEATURE_TYPE                       = "Type";
            public const string FINDINGSLIST_TYPE_SHARED                        = "Shared";
            public const string FINDINGSLIST_TYPE_PROJECT                       = "Project";
            public const string FINDINGSLIST_TYPE_COSTOBJECT                    = "Cost Object";
            public const string FINDINGSLIST_TYPE_STATISTICS                    = "Statistics";
            public const string FINDINGSLIST_FEATURE_PROJECTTOKEN				= "ProjectToken";
            /// <summary>
            /// Every "ForExcelExport" key in the class (findings, finding contents, WBS, input view
            /// and categories lists) uses the same key text and the same lowercase true/false
            /// values.
            /// </summary>
            public const string FINDINGSLIST_FEATURE_FOREXCELEXPORT				= "ForExcelExport";
            public const string FINDINGSLIST_FEATURE_FOREXCELEXPORT_TRUE		= "true";
            public const string FINDINGSLIST_FEATURE_FOREXCELEXPORT_FALSE		= "false";
            public const string FINDINGSLIST_FEATURE_LINKTYPE                   = "Link Type";
            public const string FINDINGSLIST_FEATURE_FINDINGDATASETID           = "FindingDataSetId";
            public const string FINDINGSLIST_FEATURE_PROJECTELEMENTTOKEN		= "ProjectElementToken";
            public const string FINDINGSLIST_FEATURE_INPUTNAME			        = "InputName";
            /// <summary>
            /// The FINDINGCONTENTSLIST_FEATURE_* keys mirror the findings list ones but add
            /// "FindingId", and have no "Statistics" type, "Link Type" key or "InputName" key.
            /// </summary>
            public const string FINDINGCONTENTSLIST_FEATURE_TYPE                = "Type";
            public const string FINDINGCONTENTSLIST_TYPE_SHARED                 = "Shared";
            public const string FINDINGCONTENTSLIST_TYPE_PROJECT                = "Project";
            public const string FINDINGCONTENTSLIST_TYPE_COSTOBJECT             = "Cost Object";
            public const string FINDINGCONTENTSLIST_FEATURE_PROJECTTOKEN		= "ProjectToken";
            public const string FINDINGCONTENTSLIST_FEATURE_FOREXCELEXPORT		= "ForExcelExport";
            public const string FINDINGCONTENTSLIST_FEATURE_FOREXCELEXPORT_TRUE		= "true";
            public const string FINDINGCONTENTSLIST_FEATURE_FOREXCELEXPORT_FALSE		= "false";
            public const string FINDINGCONTENTSLIST_FEATURE_FINDINGID           = "FindingId";
            public const string FINDINGCONTENTSLIST_FEATURE_FINDINGDATASETID    = "FindingDataSetId";
            public const string FINDINGCONTENTSLIST_FEATURE_PROJECTELEMENTTOKEN = "ProjectElementToken";

        /// <summary>
        /// The WORKSHEETMANAGEMENT_FEATURE_* group combines plain keys ("Id", "Value", "Name",
        /// "IsDefault", "Order") with three on/off keys, "Inherited", "Custom" and "IncludeTitle".
        /// It also has three currency keys with the shortened texts "CurCountry", "CurSymbol" and
        /// "CurCode".
        /// </summary>
        public const string WORKSHEETMANAGEMENT_FEATURE_PROJECTTOKEN        = "ProjectToken";
            public const string WORKSHEETMANAGEMENT_FEATURE_ID                  = "Id";
            public const string WORKSHEETMANAGEMENT_FEATURE_VALUE               = "Value";
            public const string WORKSHEETMANAGEMENT_FEATURE_NAME                = "Name";
            public const string WORKSHEETMANAGEMENT_FEATURE_ISDEFAULT           = "IsDefault";
            public const string WORKSHEETMANAGEMENT_FEATURE_ORDER               = "Order";
            public const string WORKSHEETMANAGEMENT_FEATURE_INHERITEDINFO       = "Inherited";
            public const string WORKSHEETMANAGEMENT_FEATURE_INHERITEDINFO_TRUE  = "true";
            public const string WORKSHEETMANAGEMENT_FEATURE_INHERITEDINFO_FALSE = "false";
            public const string WORKSHEETMANAGEMENT_FEATURE_CUSTOMINFO          = "Custom";
            public const string WORKSHEETMANAGEMENT_FEATURE_CUSTOMINFO_TRUE     = "true";
            public const string WORKSHEETMANAGEMENT_FEATURE_CUSTOMINFO_FALSE    = "false";
            public const string WORKSHEETMANAGEMENT_FEATURE_INCLUDETITLE        = "IncludeTitle";
            public const string WORKSHEETMANAGEMENT_FEATURE_INCLUDETITLE_TRUE   = "true";
            public const string WORKSHEETMANAGEMENT_FEATURE_INCLUDETITLE_FALSE  = "false";
            public const string WORKSHEETMANAGEMENT_FEATURE_CURRENCYCOUNTRY     = "CurCountry";
            public const string WORKSHEETMANAGEMENT_FEATURE_CURRENCYSYMBOL      = "CurSymbol";
            public const string WORKSHEETMANAGEMENT_FEATURE_CURRENCYCODE        = "CurCode";

        /// <summary>
        /// The WORKSHEETDATAVIEWLOGIC_FEATURE_* group includes "UseDisplayName" and
        /// "IncludeDisplayName" as two distinct keys, as well as "StartPeriod" and "EndPeriod". No
        /// value constants are declared for any of them.
        /// </summary>
        public const string WORKSHEETDATAVIEWLOGIC_FEATURE_PROJECTTOKEN             = "ProjectToken";
            public const string WORKSHEETDATAVIEWLOGIC_FEATURE_PROJECTELEMENTTOKEN      = "ProjectElementToken";
            public const string WORKSHEETDATAVIEWLOGIC_FEATURE_USEDISPLAYNAME           = "UseDisplayName";
            public const string WORKSHEETDATAVIEWLOGIC_FEATURE_ADDWORKSHEETRESTYPE      = "AddWorksheetResourceType";
            public const string WORKSHEETDATAVIEWLOGIC_FEATURE_ADDWORKSHEETRESVALUEOVERTIME      = "AddWorksheetResourceValueOverTime";
            public const string WORKSHEETDATAVIEWLOGIC_FEATURE_STARTPERIOD              = "StartPeriod";
            public const string WORKSHEETDATAVIEWLOGIC_FEATURE_ENDPERIOD                = "EndPeriod";
            public const string WORKSHEETDATAVIEWLOGIC_FEATURE_CUSTOMINPUT_UNIT_COLUMN  = "CostomInputUnitColumn";
            public const string WORKSHEETDATAVIEWLOGIC_FEATURE_INCLUDEDISPLAYNAME       = "IncludeDisplayName";

        /// <summary>
        /// This option inidicates the project to use
        /// </summary>
        public const string ESCALATIONINTAB_FEATURE_PROJECTTOKEN                = "ProjectToken";
            /// <summary>
            /// This option indicates the ID of the escalation to return
            /// </summary>
            public const string ESCALATIONINTAB_FEATURE_ESCALATIONID                = "EscalationId";
            /// <summary>
            /// This option indicates if we should be configuring the global inputs or project
            /// </summary>
            public const string ESCALATIONINTAB_FEATURE_ISGLOBAL                    = "IsGlobal";
            /// <summary>
            /// ESCALATIONINTAB_FEATURE_ISGLOBAL uses the same "IsGlobal" text and lowercase values
            /// as the currency factor, grid viewer and rates assignment groups. "ForExport" and
            /// "HeaderOnly" are further on/off keys with their own true/false constants.
            /// </summary>
            public const string ESCALATIONINTAB_FEATURE_ISGLOBAL_TRUE               = "true";
            public const string ESCALATIONINTAB_FEATURE_ISGLOBAL_FALSE              = "false";
            public const string ESCALATIONINTAB_FEATURE_FOREXPORT                   = "ForExport";
            public const string ESCALATIONINTAB_FEATURE_FOREXPORT_TRUE              = "true";
            public const string ESCALATIONINTAB_FEATURE_FOREXPORT_FALSE             = "false";
            public const string ESCALATIONINTAB_FEATURE_HEADERONLY                  = "HeaderOnly";
            public const string ESCALATIONINTAB_FEATURE_HEADERONLY_TRUE             = "true";
            public const string ESCALATIONINTAB_FEATURE_HEADERONLY_FALSE            = "false";

        /// <summary>
        /// The view mode key is "viewMode", with a lowercase v. Its five values, "Default",
        /// "Simple", "Manager", "Generator" and "MenuList", are each capitalised.
        /// </summary>
        public const string REPORTFAVORITE_FEATURE_VIEWMODE                     = "viewMode";
            public const string REPORTFAVORITE_FEATURE_VIEWMODE_DEFAULT             = "Default";
            public const string REPORTFAVORITE_FEATURE_VIEWMODE_SIMPLE              = "Simple";
            public const string REPORTFAVORITE_FEATURE_VIEWMODE_MANAGER             = "Manager";

            /// <remarks>This is the mode that is used when configuring the items included in a Report Selection</remarks>
            public const string REPORTFAVORITE_FEATURE_VIEWMODE_GENERATOR           = "Generator";
            public const string REPORTFAVORITE_FEATURE_VIEWMODE_MENULIST            = "MenuList";
            /// <summary>
            /// The three on/off keys here, "IsFromDB", "IsForChart" and "useFilters", mix
            /// capitalised and lowercase first letters, and each has its own lowercase true/false
            /// constants.
            /// </summary>
            public const string REPORTFAVORITE_FEATURE_ISFROMDB                     = "IsFromDB";
            public const string REPORTFAVORITE_FEATURE_ISFROMDB_TRUE                = "true";
            public const string REPORTFAVORITE_FEATURE_ISFROMDB_FALSE               = "false";
            public const string REPORTFAVORITE_FEATURE_ISFORCHART                   = "IsForChart";
            public const string REPORTFAVORITE_FEATURE_ISFORCHART_TRUE              = "true";
            public const string REPORTFAVORITE_FEATURE_ISFORCHART_FALSE             = "false";
            public const string REPORTFAVORITE_FEATURE_USEFILTERS                   = "useFilters";
            public const string REPORTFAVORITE_FEATURE_USEFILTERS_TRUE              = "true";
            public const string REPORTFAVORITE_FEATURE_USEFILTERS_FALSE             = "false";
            /// <summary>
            /// INCLUDECUSTOM is not an on/off key: its three values are "none", "all" and
            /// "placeHolder", the last with a capital H in the middle.
            /// </summary>
            public const string REPORTFAVORITE_FEATURE_INCLUDECUSTOM                = "includeCustom";
            public const string REPORTFAVORITE_FEATURE_INCLUDECUSTOM_NONE           = "none";
            public const string REPORTFAVORITE_FEATURE_INCLUDECUSTOM_ALL            = "all";
            public const string REPORTFAVORITE_FEATURE_INCLUDECUSTOM_PLACEHOLDER    = "placeHolder";
            /// <summary>
            /// REPORTFAVORITE_FEATURE_PROJECTTOKEN is "projectToken", with a lowercase p. It does
            /// not equal the "ProjectToken" key of the other groups under an ordinal comparison
            /// such as C#'s string ==.
            /// </summary>
            public const string REPORTFAVORITE_FEATURE_PROJECTTOKEN                 = "projectToken";
            /// <summary>
            /// The FAVORITELIST_ and WBSLIST_ groups each declare a "Type" key with the values
            /// "Shared" and "Project". The WBS list group also has a project token and the
            /// "ForExcelExport" flag.
            /// </summary>
            public const string FAVORITELIST_FEATURE_TYPE                           = "Type";
                public const string FAVORITELIST_TYPE_SHARED                            = "Shared";
                public const string FAVORITELIST_TYPE_PROJECT                           = "Project";
            public const string WBSLIST_FEATURE_TYPE                                = "Type";
                public const string WBSLIST_TYPE_SHARED                                 = "Shared";
                public const string WBSLIST_TYPE_PROJECT                                = "Project";
            public const string WBSLIST_FEATURE_PROJECTTOKEN                        = "ProjectToken";
            public const string WBSLIST_FEATURE_FOREXCELEXPORT                      = "ForExcelExport";
            public const string WBSLIST_FEATURE_FOREXCELEXPORT_TRUE                 = "true";
            public const string WBSLIST_FEATURE_FOREXCELEXPORT_FALSE                = "false";

            /// <summary>
            /// The INPUTVIEWLIST_FEATURE_* group repeats the WBS list layout of Type, ProjectToken
            /// and ForExcelExport, and adds "AddSimpleView". INPUTVIEWLISTBUILDER_FEATURE_VIEWID is
            /// the separate key "InputViewId".
            /// </summary>
            public const string INPUTVIEWLIST_FEATURE_TYPE                          = "Type";
                public const string INPUTVIEWLIST_TYPE_SHARED                           = "Shared";
                public const string INPUTVIEWLIST_TYPE_PROJECT                          = "Project";

            public const string INPUTVIEWLIST_FEATURE_PROJECTTOKEN                  = "ProjectToken";
            public const string INPUTVIEWLIST_FEATURE_FOREXCELEXPORT                = "ForExcelExport";
            public const string INPUTVIEWLIST_FEATURE_FOREXCELEXPORT_TRUE           = "true";
            public const string INPUTVIEWLIST_FEATURE_FOREXCELEXPORT_FALSE          = "false";

            public const string INPUTVIEWLIST_FEATURE_ADDSIMPLEVIEW                 = "AddSimpleView";
            public const string INPUTVIEWLISTBUILDER_FEATURE_VIEWID                 = "InputViewId";

        /// <summary>
        /// SUMMARY_FEATURE_PROJECTTOKEN and DEFAULTOPTIONS_FEATURE_PROJECTTOKEN are both
        /// "ProjectToken", the same text as the other capitalised project token keys in the class.
        /// </summary>
        public const string SUMMARY_FEATURE_PROJECTTOKEN                = "ProjectToken";
        public const string DEFAULTOPTIONS_FEATURE_PROJECTTOKEN         = "ProjectToken";

        /// <summary>
        /// Options for CAttributesViewEngine
        /// </summary>
        public const string ATTRIBUTESVIEW_FEATURE_PROJECTTOKEN         = "ProjectToken";
        /// <summary>
        /// The attributes view takes both a project token and a project element token, the same two
        /// key texts that the results view data engine group declares.
        /// </summary>
        public const string ATTRIBUTESVIEW_FEATURE_PROJECTELEMENTTOKEN  = "ProjectElementToken";

        public const string ATTRIBUTESVIEWUNITLIST_FEATURE_PROJECTELEMENTTOKEN  = "ProjectElementToken";
        public const string ATTRIBUTESVIEWUNITLIST_FEATURE_ATTRIBUTENAME            = "AttributeName";

        /// <summary>
        /// Options for CAttributesDefinitionViewEngine
        /// </summary>
        public const string ATTRIBUTESDEFINITIONVIEW_FEATURE_PROJECTTOKEN   = "ProjectToken";

        /// <summary>
        /// The FAVARITESTVIEW_FEATURE_* keys are "Name", "ProjectToken", "ProjectElementToken" and
        /// "ColumnInfo". "Name" is the same text as the worksheet management and phase set
        /// management name keys.
        /// </summary>
        public const string FAVARITESTVIEW_FEATURE_NAME                    = "Name";
        public const string FAVARITESTVIEW_FEATURE_PROJECTTOKEN            = "ProjectToken";
        public const string FAVARITESTVIEW_FEATURE_PROJECTELEMENTTOKEN     = "ProjectElementToken";
        public const string FAVARITESTVIEW_FEATURE_COLUMNINFO              = "ColumnInfo";

            /// <summary>
            /// The ADDGLOBALSFILTERGRID_ group's "InputsToReturn" key has only the "COI" code
            /// declared, the same text as FANDRFILTERGRID_FEATURE_INPUTSTORETURN_COI. Unlike that
            /// group, it also takes a project element token.
            /// </summary>
            public const string ADDGLOBALSFILTERGRID_FEATURE_PROJECTTOKEN                   = "ProjectToken";
            public const string ADDGLOBALSFILTERGRID_FEATURE_PROJECTELEMENTTOKEN            = "ProjectElementToken";
            public const string ADDGLOBALSFILTERGRID_FEATURE_INPUTSTORETURN                 = "InputsToReturn";
            public const string ADDGLOBALSFILTERGRID_FEATURE_INPUTSTORETURN_COI             = "COI";
            public const string ADDGLOBALSFILTERGRID_FEATURE_COLUMNINFO                     = "ColumnInfo";

        // CProjectElementInputDataEngine
        public const string PROJECTELEMENTINPUTDATA_FEATURE_PROJECTTOKEN                   = "ProjectToken";
        /// <summary>
        /// Beyond the common project token, tree type and column info keys, this group has
        /// "GridName", the default country, escalation and PPP year keys, "GetDefault",
        /// "CostObjectId", "IncludeSeparator", "TotalValueOnly", two "Add...Grid" keys, "LogError"
        /// and "Filters". None of these has value constants.
        /// </summary>
        public const string PROJECTELEMENTINPUTDATA_FEATURE_TREETYPE                       = "TreeType";
        public const string PROJECTELEMENTINPUTDATA_FEATURE_COLUMNINFO                     = "ColumnInfo";
        public const string PROJECTELEMENTINPUTDATA_FEATURE_GRIDNAME                       = "GridName";
        // Project Element Group Values
        public const string PROJECTELEMENTINPUTDATA_FEATURE_DEFAULTCOUNTRY              = "DefaultCountry";
        public const string PROJECTELEMENTINPUTDATA_FEATURE_DEFAULTESCALATION              = "DefaultEscalation";
        public const string PROJECTELEMENTINPUTDATA_FEATURE_DEFAULTPPPYEAR              = "DefaultPPPYear";
        public const string PROJECTELEMENTINPUTDATA_FEATURE_GETDEFAULT                  = "GetDefault";
        public const string PROJECTELEMENTINPUTDATA_FEATURE_COSTOBJECTID                  = "CostObjectId";
        public const string PROJECTELEMENTINPUTDATA_FEATURE_INCLUDESEPARATOR              = "IncludeSeparator";
        public const string PROJECTELEMENTINPUTDATA_FEATURE_TOTALVALUEONLY              = "TotalValueOnly";
        public const string PROJECTELEMENTINPUTDATA_FEATURE_ADDSELECTIONIDGRID              = "AddSelectionIdGrid";
        public const string PROJECTELEMENTINPUTDATA_FEATURE_ADDRETURNINFOGRID              = "AddReturnInfoGrid";
        public const string PROJECTELEMENTINPUTDATA_FEATURE_LOGERROR                    = "LogError";
        public const string PROJECTELEMENTINPUTDATA_FEATURE_FILTERS                       = "Filters";
        // CProjectElementMetricDataEngine
        public const string PROJECTELEMENTMETRICDATA_FEATURE_PROJECTTOKEN               = "ProjectToken";
        /// <summary>
        /// The metric data group has only the three common keys. The attribute data group below
        /// adds "IncludeUnitsAndType", "Verbose" and "IncludesHeaders"; their constant names do not
        /// spell the text exactly, so match by value.
        /// </summary>
        public const string PROJECTELEMENTMETRICDATA_FEATURE_TREETYPE                   = "TreeType";
        public const string PROJECTELEMENTMETRICDATA_FEATURE_COLUMNINFO                 = "ColumnInfo";

        // CProjectElementAttributeDataEngine
        public const string PROJECTELEMENTATTRIBUTEDATA_FEATURE_PROJECTTOKEN            = "ProjectToken";
        public const string PROJECTELEMENTATTRIBUTEDATA_FEATURE_TREETYPE                = "TreeType";
        public const string PROJECTELEMENTATTRIBUTEDATA_FEATURE_COLUMNINFO              = "ColumnInfo";
        public const string PROJECTELEMENTATTRIBUTEDATA_FEATURE_UNITSANDTYPE            = "IncludeUnitsAndType";
        public const string PROJECTELEMENTATTRIBUTEDATA_FEATURE_VERBOSE                 = "Verbose";
        public const string PROJECTELEMENTATTRIBUTEDATA_FEATURE_INCLUDESHEADERS         = "IncludesHeaders";
        // CProjectElementNotesViewEngine
        public const string PROJECTELEMENTNOTESVIEW_FEATURE_PROJECTTOKEN         = "ProjectToken";
        /// <summary>
        /// The notes view, data item, activity/resource detail, activity and resource groups here
        /// each consist of exactly "ProjectToken", "TreeType" and "ColumnInfo".
        /// </summary>
        public const string PROJECTELEMENTNOTESVIEW_FEATURE_TREETYPE                = "TreeType";
        public const string PROJECTELEMENTNOTESVIEW_FEATURE_COLUMNINFO              = "ColumnInfo";
        
        // CProjectElementDataItemEngine
        public const string PROJECTELEMENTITEMDATA_FEATURE_PROJECTTOKEN = "ProjectToken";
        public const string PROJECTELEMENTITEMDATA_FEATURE_TREETYPE = "TreeType";
        public const string PROJECTELEMENTITEMDATA_FEATURE_COLUMNINFO = "ColumnInfo";

        // CProjectElementActResDetailDataEngine
        public const string PROJECTELEMENTACTRESDETAILDATA_FEATURE_PROJECTTOKEN =   "ProjectToken";
        public const string PROJECTELEMENTACTRESDETAILDATA_FEATURE_TREETYPE =       "TreeType";
        public const string PROJECTELEMENTACTRESDETAILDATA_FEATURE_COLUMNINFO =     "ColumnInfo";
        
        // CProjectElementActivityDataEngine
        public const string PROJECTELEMENTACTIVITYDATA_FEATURE_PROJECTTOKEN =   "ProjectToken";
        public const string PROJECTELEMENTACTIVITYDATA_FEATURE_TREETYPE =       "TreeType";
        public const string PROJECTELEMENTACTIVITYDATA_FEATURE_COLUMNINFO =     "ColumnInfo";
        
        // CProjectElementResourceDataEngine
        public const string PROJECTELEMENTRESOURCEDATA_FEATURE_PROJECTTOKEN =   "ProjectToken";
        public const string PROJECTELEMENTRESOURCEDATA_FEATURE_TREETYPE =       "TreeType";
        public const string PROJECTELEMENTRESOURCEDATA_FEATURE_COLUMNINFO =     "ColumnInfo";
        //CProjectElementCalculatorDataEngine
        public const string PROJECTELEMENTCALCDATA_FEATURE_PROJECTTOKEN =           "ProjectToken";
        /// <summary>
        /// The calculator data group has no "TreeType" key. Its display keys are "InputName",
        /// "CalculatorName", "CalcInputName" and "CalcOutputName", and it adds "IncludeCustom" and
        /// "IncludeDescription" without value constants. "IncludeDescription" differs from
        /// CALCULATOR_FEATURE_INCLUDEDESCRIPTIONS, whose text is the plural "IncludeDescriptions".
        /// </summary>
        public const string PROJECTELEMENTCALCDATA_FEATURE_COLUMNINFO =             "ColumnInfo";
        public const string PROJECTELEMENTCALCDATA_FEATURE_COSTOBJECTID =           "CostObjectId";
        public const string PROJECTELEMENTCALCDATA_FEATURE_COINPUTDISPNAME =        "InputName";
        public const string PROJECTELEMENTCALCDATA_FEATURE_CALCULATORDISPNAME =     "CalculatorName";
        public const string PROJECTELEMENTCALCDATA_FEATURE_CALCINPUTDISPNAME =      "CalcInputName";
        public const string PROJECTELEMENTCALCDATA_FEATURE_CALCOUTPUTDISPNAME =     "CalcOutputName";
        public const string PROJECTELEMENTCALCDATA_FEATURE_INCLUDECUSTOM =          "IncludeCustom";
        public const string PROJECTELEMENTCALCDATA_FEATURE_INCLUDEDESCRIPTION =     "IncludeDescription";
        // CProjectElementCalculatorInputDataEngine
        public const string PROJECTELEMENTCALCINPUTDATA_FEATURE_PROJECTTOKEN =      "ProjectToken";
        /// <summary>
        /// The calculator input and output groups declare the same key texts, "FamilyName",
        /// "CostObjectName", "InputName", "CalculatorName" and "GridName", apart from the input
        /// group's extra "AddCostObjectShortName". "InputName" is also the text used in the
        /// calculator data and wizard input groups.
        /// </summary>
        public const string PROJECTELEMENTCALCINPUTDATA_FEATURE_TREETYPE =          "TreeType";
        public const string PROJECTELEMENTCALCINPUTDATA_FEATURE_COLUMNINFO =        "ColumnInfo";
        public const string PROJECTELEMENTCALCINPUTDATA_FEATURE_FAMILYDISPNAME =    "FamilyName";
        public const string PROJECTELEMENTCALCINPUTDATA_FEATURE_CODEFDISPNAME =     "CostObjectName";
        public const string PROJECTELEMENTCALCINPUTDATA_FEATURE_COINPUTDISPNAME =   "InputName";
        public const string PROJECTELEMENTCALCINPUTDATA_FEATURE_CALCULATORDISPNAME =   "CalculatorName";
        public const string PROJECTELEMENTCALCINPUTDATA_FEATURE_GRIDNAME =          "GridName";
        public const string PROJECTELEMENTCALCINPUTDATA_FEATURE_ADDCODEFSHORTNAME =          "AddCostObjectShortName";
        // CProjectElementCalculatorOutputDataEngine
        public const string PROJECTELEMENTCALCOUTPUTDATA_FEATURE_PROJECTTOKEN =     "ProjectToken";
        public const string PROJECTELEMENTCALCOUTPUTDATA_FEATURE_TREETYPE =         "TreeType";
        public const string PROJECTELEMENTCALCOUTPUTDATA_FEATURE_COLUMNINFO =       "ColumnInfo";
        public const string PROJECTELEMENTCALCOUTPUTDATA_FEATURE_FAMILYDISPNAME =    "FamilyName";
        public const string PROJECTELEMENTCALCOUTPUTDATA_FEATURE_CODEFDISPNAME =     "CostObjectName";
        public const string PROJECTELEMENTCALCOUTPUTDATA_FEATURE_COINPUTDISPNAME =   "InputName";
        public const string PROJECTELEMENTCALCOUTPUTDATA_FEATURE_CALCULATORDISPNAME =   "CalculatorName";
        public const string PROJECTELEMENTCALCOUTPUTDATA_FEATURE_GRIDNAME =          "GridName";

        // CProjectElementInputViewDataEngine
        public const string PROJECTELEMENTINPUTVIEWDATA_FEATURE_PROJECTTOKEN            = "ProjectToken";
        /// <summary>
        /// The input view data group takes "InputViewName" and "FilterName" along with its project
        /// token, with no tree type or column info.
        /// </summary>
        public const string PROJECTELEMENTINPUTVIEWDATA_FEATURE_INPUTVIEWNAME           = "InputViewName";
        public const string PROJECTELEMENTINPUTVIEWDATA_FEATURE_FILTERNAME              = "FilterName";

        // CProjectElementFilterDataEngine
        public const string PROJECTELEMENTFILTERDATA_FEATURE_PROJECTTOKEN               = "ProjectToken";
        public const string PROJECTELEMENTFILTERDATA_FEATURE_COLUMNINFO                 = "ColumnInfo";
       
        // CProjectDataEngine
        public const string PROJECTDATA_FEATURE_PROJECTTOKEN                            = "ProjectToken";
        /// <summary>
        /// The project data group uses the project token, tree type and column info trio. The
        /// project info key declared next is "ProjectPath", a path rather than a token.
        /// </summary>
        public const string PROJECTDATA_FEATURE_TREETYPE                                = "TreeType";
        public const string PROJECTDATA_FEATURE_COLUMNINFO                              = "ColumnInfo";
        // CProjectInfoDataEngine
        public const string PROJECINFOTDATA_FEATURE_PROJECTPATH                         = "ProjectPath";
        // CProjectToFindingsDataEngine
        public const string PROJECTTOFINDINGSCDATA_FEATURE_PROJECTTOKEN                = "ProjectToken";
        /// <summary>
        /// The project-to-findings group adds "IncludeActResMultipliers" to its project token and
        /// column info keys.
        /// </summary>
        public const string PROJECTTOFINDINGSCDATA_FEATURE_COLUMNINFO                  = "ColumnInfo";
        public const string PROJECTTOFINDINGSCDATA_FEATURE_INCLUDEACTRESMULTIPLIERS        = "IncludeActResMultipliers";

        // CProjectEscalationDataEngine
        public const string PROJECTESCALATIONDATA_FEATURE_PROJECTTOKEN                   = "ProjectToken";
        public const string PROJECTESCALATIONDATA_FEATURE_TREETYPE                       = "TreeType";
        public const string PROJECTESCALATIONDATA_FEATURE_COLUMNINFO                     = "ColumnInfo";
        // CGlobalEscalationDataEngine
        public const string GLOBALESCALATIONDATA_FEATURE_COLUMNINFO                     = "ColumnInfo";

        /// <summary>
        /// The TEMPLATEWIZARD_FEATURE_* keys are "ProjectToken", "CostObjectId" and
        /// "TemplateWizardId". No E_GRIDTYPE value in this class contains the word TemplateWizard.
        /// </summary>
        public const string TEMPLATEWIZARD_FEATURE_PROJECTTOKEN                   = "ProjectToken";
        public const string TEMPLATEWIZARD_FEATURE_COSTOBJECTID                   = "CostObjectId";
        public const string TEMPLATEWIZARD_FEATURE_TEMPLATEWIZARDID               = "TemplateWizardId";

        // CSelectionGridViewBuilder
        public const string SELECTION_FEATURE_DATAITEMDEFID = "DataItemDefinitionId";
        /// <summary>
        /// The SELECTION_FEATURE_* group holds keys for a data item definition id, a catalog id, a
        /// component id and a selection id, followed by the "SupportActions" and "SourceType" keys
        /// and their values.
        /// </summary>
        public const string SELECTION_FEATURE_CATALOGID = "CatalogId";
        public const string SELECTION_FEATURE_COMPONENTID = "ComponentId";
        public const string SELECTION_FEATURE_SELECTIONID = "SelectionId";
        public const string SELECTION_FEATURE_SUPPORTACTIONS = "SupportActions";
        /// <summary>
        /// The SupportActions values are "True" and "False" with capital letters, unlike every
        /// other true/false pair here. A case-sensitive comparison such as C#'s string == does not
        /// treat "True" as equal to, say, CALCULATOR_FEATURE_WIZARDMODE_TRUE.
        /// </summary>
        public const string SELECTION_FEATURE_SUPPORTACTIONSTRUE = "True";
        public const string SELECTION_FEATURE_SUPPORTACTIONSFALSE = "False";
        public const string SELECTION_FEATURE_SOURCETYPE = "SourceType";
        /// <summary>
        /// The three source type values are "Input", "CalcInput" and "WizardInput". "Input" is the
        /// tail of the other two, so an EndsWith test for "Input" accepts all three; compare whole
        /// values.
        /// </summary>
        public const string SELECTION_FEATURE_SOURCETYPE_INPUT = "Input";
        public const string SELECTION_FEATURE_SOURCETYPE_CALCINPUT = "CalcInput";
        public const string SELECTION_FEATURE_SOURCETYPE_WIZARDINPUT = "WizardInput";

        // CProjectElementWizardInputDataEngine
        public const string PROJECTELEMENTWIZARDINPUTDATA_FEATURE_PROJECTTOKEN = "ProjectToken";
        public const string PROJECTELEMENTWIZARDINPUTDATA_FEATURE_CODISPNAME = "Cost Object Name";
        public const string PROJECTELEMENTWIZARDINPUTDATA_FEATURE_INPUTDISPNAME = "InputName";
        public const string PROJECTELEMENTWIZARDINPUTDATA_FEATURE_WIZARDDISPNAME = "WizardName";
        public const string PROJECTELEMENTWIZARDINPUTDATA_FEATURE_COLUMNINFO = "ColumnInfo";
        // CProjectElementWizardCalculatorInputDataEngine
        public const string PROJECTELEMENTWIZARDCALCINPUTDATA_FEATURE_PROJECTTOKEN = "ProjectToken";
        public const string PROJECTELEMENTWIZARDCALCINPUTDATA_FEATURE_COLUMNINFO = "ColumnInfo";

        // CSensitivityDataEngine
        public const string SENSITIVITYDATA_FEATURE_PROJECTTOKEN = "ProjectToken";
        public const string SENSITIVITYDATA_FEATURE_TREETYPE = "TreeType";
        public const string SENSITIVITYDATA_FEATURE_COLUMNINFO = "ColumnInfo";
        public const string SENSITIVITYDATA_FEATURE_RUN = "Run";
        public const string SENSITIVITYDATA_FEATURE_CREATE = "Create";
        

        public const string PROJECTELEMENTCALCULATORDEFINITIONDATA_FEATURE_COLUMNINFO = "ColumnInfo";

        public const string PROJECTBOE_FEATURE_PROJECTTOKEN = "ProjectToken";
        public const string PROJECTBOE_FEATURE_COLUMNINFO = "ColumnInfo";
        public const string PROJECTBOE_FEATURE_WBSNAME = "WBSName";
        public const string PROJECTBOE_FEATURE_COSTOBJECTID = "CostObjectId";

        /// <summary>
        /// The monthly resource group adds "Type", "MappingName", "ApplyEscalation", "CalculateCER"
        /// and a key whose text is "UserConfiguration", all with no value constants. "MappingName"
        /// is also the text of the BI data extract group's mapping key.
        /// </summary>
        public const string PROJECTRESOURCEMONTHLYDATA_FEATURE_PROJECTTOKEN = "ProjectToken";
        public const string PROJECTRESOURCEMONTHLYDATA_FEATURE_COLUMNINFO = "ColumnInfo";
        public const string PROJECTRESOURCEMONTHLYDATA_FEATURE_TYPE = "Type";
        public const string PROJECTRESOURCEMONTHLYDATA_FEATURE_MAPPINGNAME = "MappingName";
        public const string PROJECTRESOURCEMONTHLYDATA_FEATURE_APPLYESCALATION = "ApplyEscalation";
        public const string PROJECTRESOURCEMONTHLYDATA_FEATURE_CALCULATECER = "CalculateCER";
        public const string PROJECTRESOURCEMONTHLYDATA_FEATURE_UERCONFIGURATION = "UserConfiguration";

        public const string CALCULATORDYNAMICBEHAVIOR_FEATURE_COLUMNINFO = "ColumnInfo";
        public const string CALCULATORDYNAMICBEHAVIOR_FEATURE_GRIDNAME = "GridName";
        public const string CALCULATORDYNAMICBEHAVIOR_FEATURE_CALCNAME = "CalculatorName";
        public const string CALCULATORDYNAMICBEHAVIOR_FEATURE_CATALOGSHORTNAME = "CatalogShortName";
        public const string CALCULATORDYNAMICBEHAVIOR_FEATURE_INPUTLIST = "InputList";

        /// <summary>
        /// The input diff group has two "Add..." keys, "AddCostObjectInfo" and "AddFindingData",
        /// and declares its column info and tree type keys after them. Declaration order does not
        /// affect the values.
        /// </summary>
        public const string PROJECTELEMENTINPUTDIFFDATA_FEATURE_PROJECTTOKEN = "ProjectToken";
        public const string PROJECTELEMENTINPUTDIFFDATA_FEATURE_ADDCOSTOBJECTINFO = "AddCostObjectInfo";
        public const string PROJECTELEMENTINPUTDIFFDATA_FEATURE_ADDFINDINGDATA = "AddFindingData";

        public const string PROJECTELEMENTINPUTDIFFDATA_FEATURE_COLUMNINFO = "ColumnInfo";
        public const string PROJECTELEMENTINPUTDIFFDATA_FEATURE_TREETYPE = "TreeType";

        public const string PROJECTELEMENTMCOPTIMIZER_FEATURE_PROJECTTOKEN = "ProjectToken";
        public const string PROJECTELEMENTMCOPTIMIZER_FEATURE_COSTOBJECTUSERNAME = "Cost Object User Name";
        public const string PROJECTELEMENTMCOPTIMIZER_FEATURE_COLUMNINFO = "ColumnInfo";
        public const string PROJECTELEMENTMCOPTIMIZER_FEATURE_GRIDNAME = "GridName";

        /// <summary>
        /// Each hide flag takes lowercase "true" or "false". "StackType" takes "Undo" or "Redo",
        /// which are capitalised.
        /// </summary>
        public const string UNDOSTACKLIST_FEATURE_HIDETIMESTAMP = "HideTimeStamp";
        public const string UNDOSTACKLIST_FEATURE_HIDETIMESTAMP_TRUE = "true";
        public const string UNDOSTACKLIST_FEATURE_HIDETIMESTAMP_FALSE = "false";

        public const string UNDOSTACKLIST_FEATURE_HIDECOMMANDDATA = "HideCommandData";
        public const string UNDOSTACKLIST_FEATURE_HIDECOMMANDDATA_TRUE = "true";
        public const string UNDOSTACKLIST_FEATURE_HIDECOMMANDDATA_FALSE = "false";

        public const string UNDOSTACKLIST_FEATURE_STACKTYPE = "StackType";
        public const string UNDOSTACKLIST_FEATURE_STACKTYPE_UNDO = "Undo";
        public const string UNDOSTACKLIST_FEATURE_STACKTYPE_REDO = "Redo";

        public const string CATEGORIESLIST_FEATURE_TYPE                       = "Type";
        public const string CATEGORIESLIST_TYPE_SHARED                        = "Shared";
        public const string CATEGORIESLIST_TYPE_PROJECT                       = "Project";
        public const string CATEGORIESLIST_FEATURE_PROJECTTOKEN				= "ProjectToken";
        public const string CATEGORIESLIST_FEATURE_FOREXCELEXPORT				= "ForExcelExport";
        public const string CATEGORIESLIST_FEATURE_FOREXCELEXPORT_TRUE			= "true";
        public const string CATEGORIESLIST_FEATURE_FOREXCELEXPORT_FALSE		= "false";

        public const string PROJECTJSON_FEATURE_PROJECTTOKEN = "ProjectToken";

        /// <summary>
        /// Options for CDMListViewEngine
        /// </summary>
        public const string DMLISTVIEW_FEATURE_CATALOGTOKEN = "CatalogToken";
        /// <summary>
        /// The DMLISTVIEW_FEATURE_* group has six include flags, "IncludeAct", "IncludeRes",
        /// "IncludeCalc", "IncludeSelList", "IncludeActAssign" and "IncludeResAssign", each with
        /// lowercase true/false constants, plus "CatalogToken", "ColumnInfo" and
        /// "ProjectElementToken". "IncludeAct" and "IncludeRes" are the same texts as in the
        /// element list group.
        /// </summary>
        public const string DMLISTVIEW_FEATURE_INCLUDEACT = "IncludeAct";
        public const string DMLISTVIEW_FEATURE_INCLUDEACT_TRUE = "true";
        public const string DMLISTVIEW_FEATURE_INCLUDEACT_FALSE = "false";
        public const string DMLISTVIEW_FEATURE_INCLUDERES = "IncludeRes";
        public const string DMLISTVIEW_FEATURE_INCLUDERES_TRUE = "true";
        public const string DMLISTVIEW_FEATURE_INCLUDERES_FALSE = "false";
        public const string DMLISTVIEW_FEATURE_INCLUDECALC = "IncludeCalc";
        public const string DMLISTVIEW_FEATURE_INCLUDECALC_TRUE = "true";
        public const string DMLISTVIEW_FEATURE_INCLUDECALC_FALSE = "false";
        public const string DMLISTVIEW_FEATURE_INCLUDESELLIST = "IncludeSelList";
        public const string DMLISTVIEW_FEATURE_INCLUDESELLIST_TRUE = "true";
        public const string DMLISTVIEW_FEATURE_INCLUDESELLIST_FALSE = "false";
        public const string DMLISTVIEW_FEATURE_INCLUDEACTASSIGN = "IncludeActAssign";
        public const string DMLISTVIEW_FEATURE_INCLUDEACTASSIGN_TRUE = "true";
        public const string DMLISTVIEW_FEATURE_INCLUDEACTASSIGN_FALSE = "false";
        public const string DMLISTVIEW_FEATURE_INCLUDERESASSIGN = "IncludeResAssign";
        public const string DMLISTVIEW_FEATURE_INCLUDERESASSIGN_TRUE = "true";
        public const string DMLISTVIEW_FEATURE_INCLUDERESASSIGN_FALSE = "false";
        public const string DMLISTVIEW_FEATURE_COLUMNINFO = "ColumnInfo";
        public const string DMLISTVIEW_FEATURE_PROJECTELEMENTTOKEN = "ProjectElementToken";

        public const string SOFTWARESIZEUNITCONVERSIONRATESGRIDVIEW_FEATURE_PROJECTTOKEN   = "ProjectToken";
        public const string SOFTWARESIZEUNITCONVERSIONRATESGRIDVIEW_FEATURE_ISTRUEPLANNERDLG = "IsTruePlannerDlg";  
        public const string SOFTWARESIZEUNITCONVERSIONRATESGRIDVIEW_FEATURE_ISRESTORERATES = "IsRestoreRates";

        //Rate View
        public const string GRIDVIEWERINTAB_GRIDTYPE_RATETYPES = "RateTypes";
        public const string GRIDVIEWERINTAB_GRIDTYPE_EXCHANGE = "ExchangeRates";
        public const string GRIDVIEWERINTAB_GRIDTYPE_PPP = "PPPRates";
        public const string GRIDVIEWERINTAB_GRIDTYPE_EXCHANGE_DELETE = "ExchangeRatesDeleted";
        public const string GRIDVIEWERINTAB_GRIDTYPE_PPP_DELETE = "PPPRatesDeleted";

            public const string GRIDVIEWERINTAB_FEATURE_PROJECTTOKEN = "ProjectToken";
            public const string GRIDVIEWERINTAB_FEATURE_INCLUDERATETYPES = "IncludeRateTypes";
            public const string GRIDVIEWERINTAB_FEATURE_INCLUDERATETYPES_TRUE = "true";
            public const string GRIDVIEWERINTAB_FEATURE_INCLUDERATETYPES_FALSE = "false";
            public const string GRIDVIEWERINTAB_FEATURE_RATESTORETURN = "RatesToReturn";
            public const string GRIDVIEWERINTAB_FEATURE_RATESTORETURN_EX = "ExchangeRates";
            public const string GRIDVIEWERINTAB_FEATURE_RATESTORETURN_PPP = "PPPRates";
            public const string GRIDVIEWERINTAB_FEATURE_RATESTORETURN_BOTH = "Both";
            public const string GRIDVIEWERINTAB_FEATURE_ISGLOBAL = "IsGlobal";
            public const string GRIDVIEWERINTAB_FEATURE_ISGLOBAL_TRUE = "true";
            public const string GRIDVIEWERINTAB_FEATURE_ISGLOBAL_FALSE = "false";
            public const string GRIDVIEWERINTAB_FEATURE_INCLUDESEPARATORS = "IncludeSeparators";
            public const string GRIDVIEWERINTAB_FEATURE_INCLUDESEPARATORS_TRUE = "true";
            public const string GRIDVIEWERINTAB_FEATURE_INCLUDESEPARATORS_FALSE = "false";
            public const string GRIDVIEWERINTAB_FEATURE_INUSEONLY = "inuseOnly";
            public const string GRIDVIEWERINTAB_FEATURE_INUSEONLY_TRUE = "true";
            public const string GRIDVIEWERINTAB_FEATURE_INUSEONLY_FALSE = "false";
            public const string GRIDVIEWERINTAB_FEATURE_INCLUDEATTRIBUTEROWCOLUMN = "includeAttributeRowColumn";
            public const string GRIDVIEWERINTAB_FEATURE_INCLUDEATTRIBUTEROWCOLUMN_TRUE = "true";
            public const string GRIDVIEWERINTAB_FEATURE_INCLUDEATTRIBUTEROWCOLUMN_FALSE = "false";
            public const string GRIDVIEWERINTAB_FEATURE_RETURNDEFAULTS = "ReturnDefaultValues";
            public const string GRIDVIEWERINTAB_FEATURE_RETURNDEFAULTS_TRUE = "true";
            public const string GRIDVIEWERINTAB_FEATURE_RETURNDEFAULTS_FALSE = "false";
            public const string GRIDVIEWERINTAB_FEATURE_CLEARDATASET = "ClearDataSet";
            public const string GRIDVIEWERINTAB_FEATURE_CLEARDATASET_TRUE = "true";
            public const string GRIDVIEWERINTAB_FEATURE_CLEARDATASET_FALSE = "false";
            public const string GRIDVIEWERINTAB_FEATURE_ALLDIRTY = "allDirty";
            public const string GRIDVIEWERINTAB_FEATURE_ALLDIRTY_TRUE = "true";
            public const string GRIDVIEWERINTAB_FEATURE_ALLDIRTY_FALSE = "false";
            public const string GRIDVIEWERINTAB_FEATURE_INCLUDE_DELETEDDATA = "includeDeletedData";
            public const string GRIDVIEWERINTAB_FEATURE_INCLUDE_DELETEDDATA_TRUE = "true";
            public const string GRIDVIEWERINTAB_FEATURE_INCLUDE_DELETEDDATA_FALSE = "false";

        // RatesAssignmentView
        public const string RATESASSIGNMENTINTAB_FEATURE_PROJECTTOKEN = "ProjectToken";
        public const string RATESASSIGNMENTINTAB_FEATURE_ISGLOBAL = "IsGlobal";
        public const string RATESASSIGNMENTINTAB_FEATURE_ISGLOBAL_TRUE = "true";
        public const string RATESASSIGNMENTINTAB_FEATURE_ISGLOBAL_FALSE = "false";
        public const string RATESASSIGNMENTINTAB_FEATURE_RETURNDEFAULTS = "ReturnDefaultValues";
        public const string RATESASSIGNMENTINTAB_FEATURE_RETURNDEFAULTS_TRUE = "true";
        public const string RATESASSIGNMENTINTAB_FEATURE_RETURNDEFAULTS_FALSE = "false";

        /// <summary>
        /// The BI data extract keys include "UseMapping" and "Overwrite", which have no true/false
        /// constants, and an "ExportFolderPath" key. Its "ProjectToken" key is the usual text.
        /// </summary>
        public const string PROJECTBIDATAEXTRACT_FEATURE_PROJECTTOKEN = "ProjectToken";
        public const string PROJECTBIDATAEXTRACT_FEATURE_USEMAPPING = "UseMapping";
        public const string PROJECTBIDATAEXTRACT_FEATURE_MAPPINGNAME = "MappingName";
        public const string PROJECTBIDATAEXTRACT_FEATURE_EXPORTFOLDERPATH = "ExportFolderPath";
        public const string PROJECTBIDATAEXTRACT_FEATURE_OVERWRITE = "Overwrite";

        /// <summary>
        /// The results view group declares project and project element tokens and "ColumnInfo". It
        /// then declares the keys "Data", "Column", "Row", "SubGroup" and "SubGroupL2", each with a
        /// matching category filter key whose text contains spaces.
        /// </summary>
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_PROJECTTOKEN = "ProjectToken";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_PROJECTELEMENTTOKEN = "ProjectElementToken";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_COLUMNINFO = "ColumnInfo";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_DATA = "Data";
        /// <summary>
        /// For "Data", "Column" and "Row", each filter key's text is the paired key plus " Category
        /// Filter"; for example, "Row" + " Category Filter" = "Row Category Filter". The subgroup
        /// filters read "Subgroup" with a lowercase g, so "SubGroup" + " Category Filter" does not
        /// equal "Subgroup Category Filter". Use the constants rather than building these strings.
        /// </summary>
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_DATA_CATEGORYFILTER = "Data Category Filter";
        /// <summary>
        /// The text "Active WBS" contains a space and an upper-case abbreviation. It sits between
        /// the data and column keys and has no category filter key of its own.
        /// </summary>
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_ACTIVEWBS = "Active WBS";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_COLUMN = "Column";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_COLUMN_CATEGORYFILTER = "Column Category Filter";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_ROW = "Row";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_ROW_CATEGORYFILTER = "Row Category Filter";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_SUBGROUP = "SubGroup";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_SUBGROUP_CATEGORYFILTER = "Subgroup Category Filter";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_SUBGROUPL2 = "SubGroupL2";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_SUBGROUPL2_CATEGORYFILTER = "SubgroupL2 Category Filter";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_PARENTSINCLUDEROLLUPDATA = "ParentsIncludeRollUpData";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_WBSPARENTSINCLUDEROLLUPTOTAL = "WbsParentsIncludeRollUpTotal";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_SHOWBUDGET = "ShowBudget";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_SHOWCUMULATIVETOTAL = "ShowCumulativeTotal";
        /// <summary>
        /// LEVELDEPTHALL's text "AllLevel" does not begin with its key text "LevelDepth", unlike
        /// the input sensitivity return data values, which start with their key text.
        /// </summary>
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_LEVELDEPTH = "LevelDepth";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_LEVELDEPTHALL = "AllLevel";
        /// <summary>
        /// The three include keys and "HideZeroRowsAndColumns" are declared without true/false
        /// constants, as are "Scaling", "Decimals" and "Units".
        /// </summary>
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_INCLUDEUNCALCULATEDCOSTOBJECT = "IncludeUncalculatedCostObject";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_INCLUDESELECTEDCOSTOBJECT = "IncludeSelectedCostObject";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_INCLUDEBENEFITCOSTOBJECT = "IncludeBenefitCostObject";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_HIDEZEROROWSANDCOLUMNS = "HideZeroRowsAndColumns";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_SCALING = "Scaling";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_DECIMALS = "Decimals";
        public const string PROJECTELEMENTRESULTSVIEWDATAENGINE_FEATURE_UNITS = "Units";

        public const string PROJECTINFODATAENGINE_FEATURE_PROJECTPATH = "ProjectPath";
    }

}

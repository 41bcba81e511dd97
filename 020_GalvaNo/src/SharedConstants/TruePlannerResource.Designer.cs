namespace SharedConstants
{
    using System;


    public class TruePlannerResource
    {
        /// <summary>  
        ///  Locates the starting ID of available recent projects.
        /// This is useful of we want to know if a file is "recent" and also if we 
        /// want to "categorize" recent files in another MRU list (favorites)
        /// </summary>	
        public const string ID_RECENT_PROJECT_START = "ID_RECENT_MRU01";

        public const string ID_RECENT_PROJECT1 = "ID_RECENT_MRU01";

        public const string ID_RECENT_PROJECT2 = "ID_RECENT_MRU02";

        public const string ID_RECENT_PROJECT3 = "ID_RECENT_MRU03";

        public const string ID_RECENT_PROJECT4 = "ID_RECENT_MRU04";

        public const string ID_RECENT_PROJECT5 = "ID_RECENT_MRU05";

        public const string ID_RECENT_PROJECT6 = "ID_RECENT_MRU06";

        public const string ID_RECENT_PROJECT7 = "ID_RECENT_MRU07";

        public const string ID_RECENT_PROJECT8 = "ID_RECENT_MRU08";

        public const string ID_RECENT_PROJECT9 = "ID_RECENT_MRU09";

        public const string ID_RECENT_PROJECT10 = "ID_RECENT_MRU10";

        public const string ID_RECENT_PROJECT11 = "ID_RECENT_MRU11";

        public const string ID_RECENT_PROJECT12 = "ID_RECENT_MRU12";

        public const string ID_RECENT_PROJECT13 = "ID_RECENT_MRU13";

        public const string ID_RECENT_PROJECT14 = "ID_RECENT_MRU14";

        public const string ID_RECENT_PROJECT15 = "ID_RECENT_MRU15";

        public const string ID_RECENT_PROJECT16 = "ID_RECENT_MRU16";

        public const string ID_RECENT_PROJECT_END = "ID_RECENT_MRU16";

        /// <summary>  
        ///  Locates the starting ID of available recent catalogs.
        /// This is useful of we want to know if a file is "recent" and also if we 
        /// want to "categorize" recent files in another MRU list (favorites)
        /// </summary>	
        public const string ID_RECENT_CATALOG_START = "ID_RECENT_MRU17";

        public const string ID_RECENT_CATALOG1 = "ID_RECENT_MRU17";

        public const string ID_RECENT_CATALOG2 = "ID_RECENT_MRU18";

        public const string ID_RECENT_CATALOG3 = "ID_RECENT_MRU19";

        public const string ID_RECENT_CATALOG4 = "ID_RECENT_MRU20";

        public const string ID_RECENT_CATALOG5 = "ID_RECENT_MRU21";

        public const string ID_RECENT_CATALOG6 = "ID_RECENT_MRU22";

        public const string ID_RECENT_CATALOG7 = "ID_RECENT_MRU23";

        public const string ID_RECENT_CATALOG8 = "ID_RECENT_MRU24";

        public const string ID_RECENT_CATALOG9 = "ID_RECENT_MRU25";

        public const string ID_RECENT_CATALOG10 = "ID_RECENT_MRU26";

        public const string ID_RECENT_CATALOG11 = "ID_RECENT_MRU27";

        public const string ID_RECENT_CATALOG12 = "ID_RECENT_MRU28";

        public const string ID_RECENT_CATALOG13 = "ID_RECENT_MRU29";

        public const string ID_RECENT_CATALOG14 = "ID_RECENT_MRU30";

        public const string ID_RECENT_CATALOG15 = "ID_RECENT_MRU31";

        public const string ID_RECENT_CATALOG16 = "ID_RECENT_MRU32";

        public const string ID_RECENT_CATALOG_END = "ID_RECENT_MRU32";

        public const int IDR_MAINFRAME = 128;

        public const int IDS_CHART_NODATA = 25000;

        public const int IDS_CHART_UNAVAILABLE = 25002;

        /// <summary>Custom Resource: Project Data</summary>
        public const int IDR_PROJECT = 25003;

        /// <summary>Custom Resource: Reports</summary>
        public const int IDR_REPORTS = 25004;

        /// <summary>Dialog Button: Import Project.xml File...</summary>
        public const int ID_FILE_IMPORT_PROJECT = 25005;

        /// <summary>Dialog Static Text: View:</summary>
        public const int IDC_S_QUICKLOOKLABEL = 25006;

        /// <summary>Dialog ID: Quick Look Views Tab</summary>
        public const int IDD_QUICKLOOK_VIEWS = 25007;

        /// <summary>Dialog ID: Quick Look Notes Tab</summary>
        public const int IDD_QUICKLOOK_NOTES = 25008;

        /// <summary>Dialog ID: Quick Look Chart Tab</summary>
        public const int IDD_QUICKLOOK_CHART = 25009;

        /// <summary>Dialog ID: Quick Look Constants Tab</summary>
        public const int CONSTANTS_IDD = 25010;

        /// <summary>Dialog ID: Quick Look Calibrations Tab</summary>
        public const int CALIBRATIONS_IDD = 25011;

        /// <summary>Dialog ID: Quick Look Calculation Log Tab</summary>
        public const int IDD_QUICKLOOK_CALCULATIONLOG = 25012;

        /// <summary>Dialog ID: Quick Look Cost Objects Tab</summary>
        public const int IDD_QUICKLOOK_COSTOBJECTS = 25013;

        /// <summary>Dialog ID: New-Wrapped Quick Look Notes Tab</summary>
        public const int IDD_QUICKLOOK_NOTES2 = 25014;

        /// <summary>Dialog ID: Quick Look Inputs Tab</summary>
        public const int IDD_QUICKLOOK_INPUTSVIEW = 25015;

        /// <summary>Menu Item: Toggle display of File Toolbar</summary>
        public const int ID_VIEW_FILETOOLBAR = 25016;

        /// <summary>Menu Item: Toggle display of View Toolbar</summary>
        public const int ID_VIEW_VIEWTOOLBAR = 25017;

        /// <summary>Menu Item: Toggle display of Tools Toolbar</summary>
        public const int ID_VIEW_TOOLSTOOLBAR = 25018;

        /// <summary>Menu Item: Toggle display of Help Toolbar</summary>
        public const int ID_VIEW_HELPTOOLBAR = 25019;

        /// <summary>Menu Item: Toggle display of Edit Toolbar</summary>
        public const int ID_VIEW_EDITTOOLBAR = 25020;

        /// <summary>Menu Item: New Project...</summary>
        public const int ID_FILE_NEW_PROJECT = 25021;

        /// <summary>Dialog Static Text: PBS:</summary>
        public const int IDS_PBSLABEL = 25022;

        /// <summary>Dialog Button: Copy Grid...</summary>
        public const int IDC_B_COPYGRID = 25023;

        /// <summary>Dialog Button: Apply</summary>
        public const int IDC_B_APPLY = 25024;

        /// <summary>Toolbar/statusbar Pane: Indication of Project state (dirty)</summary>
        public const int ID_INDICATOR_DIRTY = 25025;

        /// <summary>Window Menu Item: Reset window layout to factory default</summary>
        public const int ID_WINDOW_RESETWORKSPACE = 25026;

        /// <summary>Menu Item: Toggle display of Quick Look tabs</summary>
        public const int ID_VIEW_QUICKLOOKTABS = 25027;

        /// <summary>TruePlanner window caption when the open project is dirty</summary>
        public const int IDS_DIRTYTITLE = 25028;

        /// <summary>[YOU ID] Project has unsaved changes. Do you want to save changes?</summary>
        public const int IDS_DIRTYMESSAGE = 25029;

        /// <summary>ID for first "toggle tab" menu item.  Must be consecutive (No GAPS).</summary>
        public const int ID_VIEW_QLTABS_START = 25030;

        /// <summary>And the last one.</summary>
        public const int ID_VIEW_QLTABS_END = 25045;

        /// <summary>ID for first "create popup window" menu item.  Must be consecutive (No GAPS).</summary>
        public const int ID_TOOLS_QLPOPUPS_START = 25046;

        /// <summary>And the last one.</summary>
        public const int ID_TOOLS_QLPOPUPS_END = 25061;

        ///<summary>
        /// Menu string for PASTE AS SIBLING before the currently selected item.
	    ///</summary>
        public const int ID_EDIT_PASTEASPREVSIBLING = 25062;


        ///<summary>
        /// Menu string for PASTE AS SIBLING after the currently selected item.
	    ///</summary>
        public const int ID_EDIT_PASTEASNEXTSIBLING = 25063;

        ///<summary>
        /// Menu string for PASTE AS CHILD of the currently selected item.
	    ///</summary>
        public const int ID_EDIT_PASTEASCHILD = 25064;

        /// <summary>
        /// Menu item "Locate in Catalog"
        /// </summary>
        public const int ID_EDIT_LOCATECATALOG = 25065;

        /// <summary>Offer help in Contents Mode.</summary>
        public const int ID_HELP_CONTENTS = 25069;

        /// <summary>Microsoft Project: WBS::Attach To Item Menu String</summary>
        public const int CONSTANTS_S_ATTACHTOITEM = 25070;

        /// <summary>Item name of the test menu item</summary>
        public const int IDM_TESTME_MENUITEM = 25071;

        /// <summary>String appended to test value of item in Quick Look - Cost Objects</summary>
        public const int IDS_SPREADVALUE = 25072;

        /// <summary>TOOLS menu string for open project in MSProject</summary>
        public const int ID_TOOLS_MSPROJECT_SEND = 25074;

        /// <summary>MSProject is linking tasks: Inherit Menu Item String</summary>
        public const int IDM_INHERIT = 25075;

        /// <summary>Inputs/Business Values spreadsheets value menu option</summary>
        public const int LINKTOEXCEL_IDM_LINKTO = 25076;

        /// <summary>Inputs/Business Values spreadsheets value menu option</summary>
        public const int LINKTOEXCEL_IDM_DELETE = 25077;

        /// <summary>Inputs/Business Values spreadsheets value menu option</summary>
        public const int LINKTOEXCEL_IDM_EDIT = 25078;

        /// <summary>Inputs validation warning title string</summary>
        public const int IDS_INPUTVALIDATE_WARNING = 25079;

        /// <summary>Inputs validation error title string</summary>
        public const int IDS_INPUTVALIDATE_ERROR = 25080;

        /// <summary>MSProject WBS::Remove From Item Name String</summary>
        public const int CONSTANTS_S_REMOVEFROMITEM = 25081;

        /// <summary>MSProject Link_To_Task FALSE -- Break current link menu item</summary>
        public const int IDM_UNINHERIT = 25082;

        /// <summary>Static text label for PBS (Promotion button).</summary>
        public const int IDC_S_PBSLABEL = 25083;

        /// <summary>Remove the selected escalation table button.</summary>
        public const int ESCALATION_B_REMOVETABLE = 25084;

        /// <summary>Propagate order of escalation table FORWARD button.</summary>
        public const int ESCALATION_B_PROPAGATEFORWARD = 25085;

        /// <summary>Propagate order of escalation table BACKWARD button.</summary>
        public const int ESCALATION_B_PROPAGATEBACKWARD = 25086;

        /// <summary>Label that currently selected year is used.</summary>
        public const int ESCALATION_S_SELECTEDYEAR = 25087;

        /// <summary>End of First Month of Fiscal Calendar</summary>
        public const int ESCALATION_S_FISCALSTART = 25088;

        /// <summary>String indicating changes to the selected global escalation table will be immediately saved.</summary>
        public const int ESCALATION_B_MAKEGLOBALCOPY = 25089;

        ///<summary>String indicating changes to the selected local escalation table will be immediately saved.</summary>
        public const int ESCALATION_B_MAKELOCALCOPY = 25090;

        ///<summary>String indicating changes to the selected escalation table will be save only to the open project.</summary>
        public const int ESCALATION_B_MAKEACOPY = 25091;

        /// <summary>Button to add new constants.</summary>
        public const int CONSTANTS_B_ADD = 25092;

        /// <summary>Button to remove constants.</summary>
        public const int CONSTANTS_B_REMOVE = 25093;

        /// <summary>Tools Menu Sub-Menu for Languages. 
        /// Must be contiguous/consecutive	. Do NOT change.</summary>
        public const int ID_TOOLS_LANGUAGES_START = 25094;

        public const int ID_TOOLS_LANGUAGES_END = 25145;


        /// <summary>Title of the Action Menu Item (the third menu in the top-level menu bar).</summary>
        public const int PROJECTMAN_IDD = 25146;

        /// <summary>This item cannot be deleted warning message</summary>
        public const int PROJECTMAN_S_DELETEWARNING = 25147;

        ///<summary>"Chart" tab name string for quick look panel</summary>
        public const int IDS_QUICKLOOK_CHART = 25148;

        ///<summary>"Calculation log" tab name string for quick look panel</summary>
        public const int IDS_QUICKLOOK_CALCULATIONLOG = 25149;

        ///<summary>"Notes" tab name string for quick look panel</summary>
        public const int IDS_QUICKLOOK_NOTES = 25150;

        ///<summary>"Constants" tab name string for quick look panel</summary>
        public const int IDS_QUICKLOOK_CONSTANTS = 25151;

        ///<summary>"Cost objects" tab name string for quick look panel</summary>
        public const int IDS_QUICKLOOK_COSTOBJECTS = 25152;

        ///<summary>"Calibrations" tab name string for quick look panel</summary>
        public const int IDS_QUICKLOOK_CALIBRATIONS = 25153;

        ///<summary>"Inputs" tab name string for quick look panel</summary>
        public const int IDS_QUICKLOOK_INPUTSVIEW = 25154;

        ///<summary>"Results" tab name string for quick look panel</summary>
        public const int IDS_QUICKLOOK_RESULTSVIEW = 25155;

        ///<summary>Static text label for "NAME" column, for constants grid</summary>
        public const int CONSTANTS_S_COLNAME = 25156;

        ///<summary>Static text label for "VALUE" column, for constants grid</summary>
        public const int CONSTANTS_S_COLVALUE = 25157;

        ///<summary>Static text label for "DESCRIPTION" column, for constants grid</summary>
        public const int CONSTANTS_S_COLDESC = 25158;

        ///<summary>String to "stand in" as a constants name for a new 'blank' row</summary>
        public const int CONSTANTS_NEWNAME = 25159;

        ///<summary>String to "stand in" as a constants description for a new 'blank' row</summary>
        public const int CONSTANTS_NEWDESC = 25160;

        ///<summary>String to "stand in" as a constants value for a new 'blank' row</summary>
        public const int CONSTANTS_NEWVALUE = 25161;

        ///<summary>Calibrations delete warning dialog title</summary>
        public const int CALIBRATIONS_S_DELETETITLE = 25162;

        ///<summary>Calibrations delete warning message</summary>
        public const int CALIBRATIONS_S_WARNING_DELETE = 25163;

        ///<summary>Calibrations warning message about dirty project (when trying to run calibrations)</summary>
        public const int CALIBRATIONS_S_WARNING_RUNDIRTY = 25164;

        ///<summary>Calibrations warning message about project dirty (when trying to apply calibration)</summary>
        public const int CALIBRATIONS_S_WARNING_APPLYPROJECTDIRTY = 25165;

        ///<summary>Calibrations warning message indicating that you have to run calibrations first (before trying
        /// to apply)</summary>
        public const int CALIBRATIONS_S_WARNING_APPLYRUN = 25166;

        ///<summary>Calibrations message box indicating that a catastrophic failure occurred during apply
        /// calibrations process</summary>
        public const int CALIBRATIONS_S_WARNING_APPLYFAILED = 25167;

        ///<summary>Calibrations toolbar button string for Add Calibration</summary>
        public const int CALIBRATIONS_B_ADD = 25168;

        ///<summary>Calibrations toolbar button string for Edit Calibration</summary>
        public const int CALIBRATIONS_B_EDIT = 25169;

        ///<summary>Calibrations toolbar button string for Delete Calibration</summary>
        public const int CALIBRATIONS_B_DELETE = 25170;

        ///<summary>Calibrations toolbar button string for Run Calibrations</summary>
        public const int CALIBRATIONS_B_RUN = 25171;

        ///<summary>Calibration Settings dialog title static text</summary>
        public const int CALIBSETTINGS_S_NAME = 25172;

        ///<summary>Calibration Settings dialog "Input Cost Object:" label</summary>
        public const int CALIBSETTINGS_S_INPUTCO = 25173;

        ///<summary>Calibration Settings dialog "Input Cost Object:" label string for no items (initial combo box item)</summary>
        public const int CALIBSETTINGS_S_INPUTCOSTITEM = 25174;

        ///<summary>Calibration Settings dialog "Current Value:" label</summary>
        public const int CALIBSETTINGS_S_INPUTCURRVALUE = 25175;

        ///<summary>Calibration Settings dialog "Output Cost Object:" label</summary>
        public const int CALIBSETTINGS_S_OUTPUTCO = 25176;

        ///<summary>Calibration Settings dialog "Current Value:" label</summary>
        public const int CALIBSETTINGS_S_OUTPUTCURRVALUE = 25177;

        ///<summary>Calibration Settings dialog "Output Cost Object:" label string for no items (initial combo box item)</summary>
        public const int CALIBSETTINGS_S_OUTPUTCOSTITEM = 25178;

        ///<summary>Calibration Settings dialog "Target Value:" label</summary>
        public const int CALIBSETTINGS_S_OUTPUTTARGETVALUE = 25179;

        ///<summary>Calibration Settings dialog "Maximum Iterations:" label</summary>
        public const int CALIBSETTINGS_S_MAXITERATIONS = 25180;

        ///<summary>Calibration Settings dialog "Tolerance:" label</summary>
        public const int CALIBSETTINGS_S_TOLERANCE = 25181;

        ///<summary>Calibration Settings dialog treeview "Input Cost Object:" static text label string</summary>
        public const int CALIBSETTINGS_CT_INPUTCO = 25182;

        ///<summary>Calibration Settings dialog treeview "Output Cost Object:" static text label string</summary>
        public const int CALIBSETTINGS_CT_OUTPUTCO = 25183;

        ///<summary>Calibration Settings dialog groupbox "Input Cost:" static text label string</summary>
        public const int CALIBSETTINGS_GB_INPUTCOST = 25184;

        ///<summary>Calibration Settings dialog groupbox "Output Cost:" static text label string</summary>
        public const int CALIBSETTINGS_GB_OUTPUTCOST = 25185;

        ///<summary>Calibration Settings dialog groupbox "Constraints:" static text label string</summary>
        public const int CALIBSETTINGS_GB_CONSTRAINTS = 25186;

        ///<summary>Calibration Settings dialog "Target Value is invalid" warning message</summary>
        public const int CALIBSETTINGS_S_WARNING_TARGETVALUE = 25187;

        /// <summary>TP Correlation Identifiers (Very Tight, Tight, Average, Loose, Very Loose)
        /// Sum Identifier: "Total"
        /// </summary>
        public const int IDS_CORRELATION_NONE = 25188;

        /// <summary>TP Correlation Identifiers (Very Tight, Tight, Average, Loose, Very Loose)
        /// Sum Identifier: "Total"
        /// </summary>
        public const int IDS_CORRELATION_VERYLOOSE = 25189;

        /// <summary>TP Correlation Identifiers (Very Tight, Tight, Average, Loose, Very Loose)
        /// Sum Identifier: "Total"
        /// </summary>
        public const int IDS_CORRELATION_NOMINAL = 25190;

        /// <summary>TP Correlation Identifiers (Very Tight, Tight, Average, Loose, Very Loose)
        /// Sum Identifier: "Total"
        /// </summary>
        public const int IDS_CORRELATION_TIGHT = 25191;

        /// <summary>TP Correlation Identifiers (Very Tight, Tight, Average, Loose, Very Loose)
        /// Sum Identifier: "Total"
        /// </summary>
        public const int IDS_CORRELATION_VERYTIGHT = 25192;

        /// <summary>TP Correlation Identifiers (Very Tight, Tight, Average, Loose, Very Loose)
        /// Sum Identifier: "Total"
        /// </summary>
        public const int IDS_CORRELATION_TOTAL = 25193;


        public const int IDS_QUICKLOOK_DESIGNMODE = 25194;

        /// <summary>TP control bar string for capacities target spreadsheet 
        /// "budget" column
        ///</summary>
        public const int IDS_CHART_CAPACITY = 25195;

        public const int IDS_E_MSG_NOGENERATOR = 25196;

        public const int IDS_E_MSG_GENERATORUPDATE = 25197;

        public const int IDS_E_MSG_NOTESUPDATE = 25198;

        public const int IDS_E_MSG_NOMAINFRAME = 25199;

        public const int IDS_E_MSG_PROCESSSHELL = 25200;

        public const int IDS_E_MSG_AFXOLEINIT = 25201;

        public const int IDS_E_MSG_MIDDLETIERINIT = 25202;

        public const int IDS_E_MSG_BADSTARTENDDATES = 25203;

        public const int IDS_CHART_CAPACITY_AV = 25204;


        /// <summary>
        ///Worksheet Sets label ID.
        ///</summary>
        public const int IDS_WORKSHEETSET = 25205;

        public const int CALIBRATIONS_S_WARNING_UNABLETOCONVERGE = 25206;

        public const int CALIBRATIONS_S_WARNING_REACHEDMAXITERATIONS = 25207;

        public const int CONSTANTS_S_ERRNAMEEXISTS = 25208;

        public const int CONSTANTS_S_ERRNAMEEMPTY = 25209;

        public const int CONSTANTS_S_ERRNAMEINVALID = 25210;

        public const int CONSTANTS_S_ERRVALERRORFORMAT = 25211;

        public const int CONSTANTS_S_ERRVALERRORTITLE = 25212;

        public const int CONSTANTS_S_ERRVALERROR = 25213;

        public const int PROJECTMAN_S_COPY = 25214;

        public const int IDS_NOITEMSAVAILABLE = 25215;

        public const int ID_FILE_OPEN_PROJECT = 25216;

        public const int ID_FILE_CLOSE_PROJECT = 25217;

        public const int ID_FILE_SAVE_PROJECT = 25218;

        public const int ID_FILE_SAVEAS_PROJECT = 25219;

        public const int ID_VIEW_EXPANDBRANCH = 25220;

        public const int ID_TOOLS_ESCALATIONS = 25221;

        public const int ID_VIEW_COLLAPSEBRANCH = 25222;

        public const int ID_TOOLS_OPTIONS = 25223;

        public const int ID_TOOLS_CONNECTIONS = 25224;

        public const int ID_HELP_TRUEPLANNINGONLINE = 25225;

        public const int ID_TOOLS_RUN = 25226;

        public const int ID_FILE_PROPERTIES = 25227;

        public const int ID_FILE_SHARING = 25228;

        public const int ID_VIEW_BS_START = 25230;

        public const int ID_VIEW_BS_C = 25230;

        public const int ID_VIEW_BS_CAR = 25231;

        public const int ID_VIEW_BS_GRID = 25232;

        public const int ID_VIEW_BS_END = 25232;

        public const int IDS_FILEDOESNOTEXIST = 25234;

        public const int IDS_IMPORTCATALOGDOESNOTEXIST = 25235;

        public const int IDS_DELETEITEMWARNING = 25236;

        public const int IDS_CUTITEMWARNING = 25237;

        public const int CONSTANTS_S_DELETEWARNING = 25238;

        public const int CONSTANTS_S_DELETETITLE = 25239;

        public const int ID_VIEW_MENUBAR = 25240;

        public const int IDC_B_ADDSET = 25241;

        public const int IDC_B_REMOVESET = 25242;

        public const int IDC_B_DUPLICATESET = 25243;

        public const int IDC_B_RENAMESET = 25244;

        public const int ID_TOOLS_WORKSHEETSETS = 25245;

        public const int IDS_TOOLBAR_FILE = 25246;

        public const int IDS_TOOLBAR_VIEW = 25247;

        public const int IDS_TOOLBAR_TOOLS = 25248;

        public const int IDS_TOOLBAR_HELP = 25249;

        public const int IDS_QUICKLOOK_NODATA = 25261;

        public const int IDS_QUICKLOOK_DATAERROR = 25262;

        public const int IDS_TOOLBAR_EDIT = 25263;

        public const int IDS_SAVEAS_CAPTION = 25265;

        public const int ID_FILE_PPRINT = 25266;

        public const int ID_TOOLS_DOCUMENTS_START = 25267;

        public const int ID_TOOLS_DOCUMENTS_END = 25288;

        public const int IDS_QUICKLOOK_VIEWERROR = 25291;

        public const int IDS_TREE_ITEMPROPERTIES = 25292;

        public const int IDS_TREE_EXCELEXPORT = 25293;

        public const int IDS_TREE_EXCELEXPORTWITHCHILDREN = 25294;

        public const int IDS_REPORTTEMPLATE_TYPE_01 = 25296;

        public const int IDS_REPORTTEMPLATE_TYPE_02 = 25297;

        public const int IDS_REPORTTEMPLATE_EXTSTR_01 = 25298;

        public const int IDS_REPORTTEMPLATE_EXTSTR_02 = 25299;

        public const int IDS_REPORTTEMPLATE_DESC_01 = 25300;

        public const int IDS_REPORTTEMPLATE_DESC_02 = 25301;

        public const int IDS_REPORTTEMPLATE_EXT_01 = 25302;

        public const int IDS_REPORTTEMPLATE_EXT_02 = 25303;

        public const int IDS_WORKSHEETSETS = 25304;

        public const int IDS_E_MSG_CALCULATIONFAILED = 25305;

        public const int IDS_E_MSG_MRUPROJECTOPEN = 25306;

        public const int IDS_DUPLICATEWORKSHEETSET = 25307;

        public const int IDC_S_DIRTYMESSAGE = 25308;

        public const int IDS_RISKDIRTYMESSAGE = 25309;

        public const int IDS_RISKQUERYTORUN = 25310;

        public const int IDS_RISKCALCULATING = 25311;

        public const int IDS_RISKNODATA = 25312;

        public const int IDS_RISKWRONGTYPE = 25313;

        public const int CONSTANTS_S_ERRNAMETOOLONG = 25314;

        public const int CONSTANTS_S_ERRVALUETOOLONG = 25315;

        public const int CONSTANTS_S_ERRDESCRIPTIONTOOLONG = 25316;

        public const int IDS_TREE_ITEMLOCATECATALOG = 25317;

        public const int IDS_TREE_ITEMNOTES = 25318;

        public const int IDS_PROCESSING = 25319;

        public const int IDS_EXPORT_EXT_02 = 25328;

        public const int IDS_EXPORT_EXT_03 = 25329;

        public const int IDS_EXPORT_EXT_04 = 25330;

        public const int IDS_EXPORT_EXTSTR_02 = 25332;

        public const int IDS_EXPORT_EXTSTR_03 = 25333;

        public const int IDS_EXPORT_EXTSTR_04 = 25334;

        public const int IDS_QUERY_PROJECTSHARINGSAVE = 25362;

        public const int ID_TOOLS_WORKFLOW_MANAGER = 25364;

        public const int IDS_WORKFLOWMGR_NAME = 25365;

        public const int IDS_WORKFLOWMGR_COMPLETE = 25366;

        public const int IDS_WORKFLOWMGR_USER = 25367;

        public const int IDS_WORKFLOWMGR_DATE = 25368;

        public const int ID_TOOLS_BUSINESSVALUES = 25369;

        public const int PROJECTMAN_S_CANNOTDELETEWARNING = 25370;

        public const int IDS_E_MSG_VALIDATIONFAILED = 25371;

        public const int ID_TOOLS_CALCULATE_LC_INPUTS = 25372;

        public const int ID_TOOLS_MANAGE_FAVORITES = 25373;

        public const int ID_TOOLS_MIGRATEDATA = 25374;

        public const int ID_REPORT_CUSTOMIZE = 25375;

        public const int ID_REPORT_EXPORT = 25376;

        public const int ID_REPORT_CLOSE = 25377;

        public const int PROJECTMAN_S_OPEN = 25379;

        public const int PROJECTMAN_S_CLOSE = 25380;

        public const int PROJECTMAN_S_RENAME = 25381;

        public const int PROJECTMAN_S_DELETE = 25382;

        public const int PROJECTMAN_S_DELETECONFIRMATION = 25383;

        public const int PROJECTMAN_S_SORT = 25384;

        public const int PROJECTMAN_S_SHARING = 25385;

        public const int PROJECTMAN_B_RELEASELOCK = 25386;

        public const int PROJECTMAN_B_ADVANCEDSEARCH = 25387;

        public const int PROJECTMAN_B_SHAREDPROJECTS = 25388;

        public const int PROJECTMAN_B_MYPROJECTS = 25389;

        public const int PROJECTMAN_B_NEW = 25390;

        public const int PROJECTMAN_B_CONNECTIONS = 25391;

        public const int PROJECTMAN_B_SHARING = 25392;

        public const int PROJECTMAN_B_DELETE = 25393;

        public const int PROJECTMAN_B_DUPLICATE = 25394;

        public const int PROJECTMAN_B_RENAME = 25395;

        public const int PROJECTMAN_B_OPEN = 25396;

        public const int IDC_B_ESCALATION = 25397;

        public const int IDC_B_MANAGEWORKSHEETSET = 25398;

        public const int IDC_S_WSCOUNTRY = 25399;

        public const int IDC_S_WSCURRENCYSYMBOL = 25400;

        public const int IDC_S_WSINPUTSET = 25401;

        public const int IDS_WSTABACTIVITIESANDRESOURCES = 25402;

        public const int IDS_WSTABACTIVITIES = 25403;

        public const int IDS_WSTABRESOURCES = 25404;

        public const int IDC_R_CHARTMODE = 25405;

        public const int IDC_R_RESULTSMODE = 25406;

        public const int IDC_S_CHARTTYPE = 25407;

        public const int IDC_S_CHARTSUBTYPE = 25408;

        public const int IDC_C_SHOWBUDGET = 25409;

        public const int IDC_C_INCLUDECHILDREN = 25410;

        public const int IDC_S_YAXIS = 25411;

        public const int IDC_S_XAXIS = 25412;

        public const int IDC_C_SHOWLEGEND = 25413;

        public const int IDC_S_GROUPBY = 25414;

        public const int IDC_S_TITLE = 25415;

        public const int IDC_S_GRIDDATA = 25416;

        public const int IDC_S_COLUMN = 25417;

        public const int IDC_S_ROW = 25418;

        public const int IDC_S_LOGICTYPE = 25419;

        public const int IDC_B_REMOVEROW = 25420;

        public const int IDC_B_ADDROW = 25421;

        public const int IDC_C_ENABLEFILTERING = 25422;

        public const int IDS_TABNAME_DATA = 25423;

        public const int IDS_TABNAME_FILTER = 25424;

        public const int IDC_S_LEGEND = 25425;

        public const int IDS_FILTERTAB_COLUMN_ROW = 25426;

        public const int IDS_FILTERTAB_COLUMN_ID = 25427;

        public const int IDS_FILTERTAB_COLUMN_PATH = 25428;

        public const int IDS_FILTERTAB_COLUMN_COSTOBJECT = 25429;

        public const int IDS_FILTERTAB_COLUMN_SYMBOL = 25430;

        public const int IDS_FILTERTAB_COLUMN_VALUE = 25431;

        public const int IDS_FILTERTAB_COLUMN_UNITS = 25432;

        public const int IDR_FILE_OPEN_PROJECT_HELPER = 25433;

        public const int IDC_S_NEW_PROJECTNAME = 25434;

        public const int IDC_S_NEW_OUTPUTCOUNTRY = 25435;

        public const int IDC_S_CURRENCY_SYMBOL_LABEL = 25436;

        public const int IDC_S_CURRENCY_CODE_LABEL = 25437;

        public const int IDC_S_LOCATION_LABEL = 25438;

        public const int IDC_G_DEFAULTESCALATION = 25439;

        public const int IDC_B_EDITFAVORITE = 25441;

        public const int IDC_B_REMOVEFAVORITE = 25442;

        public const int IDC_B_DUPLICATEFAVORITE = 25443;

        public const int IDC_B_RENAMEFAVORITE = 25444;

        public const int IDC_B_DELETECUSTOMS = 25445;

        public const int IDC_B_EXPORTFAVORITES = 25446;

        public const int IDC_B_IMPORTFAVORITES = 25447;

        public const int IDC_B_GROUP = 25448;

        public const int ID_PROJECT_COLUMN_NAME = 25449;

        public const int ID_PROJECT_COLUMN_PERCENTCOMPLETE = 25450;

        public const int ID_PROJECT_COLUMN_ESTIMATEDCOST = 25451;

        public const int ID_PROJECT_COLUMN_CURRENCYIN = 25452;

        public const int ID_PROJECT_COLUMN_FISCALMONTH = 25453;

        public const int ID_PROJECT_COLUMN_CATALOGS = 25454;

        public const int ID_PROJECT_COLUMN_LASTMODIFIED = 25455;

        public const int ID_PROJECT_COLUMN_INUSEBYUSER = 25456;

        public const int ID_PROJECT_COLUMN_OWNER = 25457;

        public const int ID_PROJECT_COLUMN_NOTES = 25458;

        public const int IDS_NEW_PROJECT_TITLE = 25459;

        public const int IDC_C_HIDEZEROROWSCOLUMNS = 25460;

        public const int IDC_C_AUTOMATICCALCULATIONS = 25461;

        public const int IDC_C_CALCULATECHANGESONLY = 25462;

        public const int IDC_R_VERBOSE = 25463;

        public const int IDC_R_NORMAL = 25464;

        public const int IDC_R_BRIEF = 25465;

        public const int IDC_REPORTING_LEVEL = 25466;

        public const int IDC_S_FINANCIAL_LABEL = 25467;

        public const int IDC_S_FISCAL_YEAR_LABEL = 25468;

        public const int IDC_S_SETDEFAULTMEASUREMENTTYPE = 25471;

        public const int IDS_OPTIONS = 25477;

        public const int IDS_DELETEITEWITHCALIBMWARNING = 25478;

        public const int ESCALATION_S_YEARECONOMICS = 25479;

        public const int ESCALATION_S_COUNTRY = 25480;

        public const int IDS_VALIDATION_CANCELLED = 25481;

        public const int IDS_RUN_CANCELLED = 25482;

        public const int IDS_INVALID_ELEMENT = 25483;

        public const int IDS_UNABLE_TO_CONNECT_DATABASE_SERVER = 25484;

        public const int IDS_UNABLE_TO_INITIALIZE_APPLICATION = 25485;

        public const int IDS_PROJECT_END_DATE_PRECEDE_START_DATE = 25486;

        public const int IDS_OBJECT_WITH_NAME_ALREADY_EXISTS = 25487;

        public const int IDS_PROJECT_NAME_EXISTS = 25488;

        public const int IDS_ERROR_UPLOADING_FILE = 25489;

        public const int IDS_RESULT_DATA_SENT_TO = 25490;

        public const int LINKTOEXCEL_S_LINKTOEXCEL = 25491;

        public const int LINKTOEXCEL_S_CANNOTEDITLINK = 25492;

        public const int LINKTOEXCEL_S_EDITEXCEL = 25493;

        public const int LINKTOEXCEL_S_UNABLETOCREATELINK = 25494;

        public const int LINKTOEXCEL_S_CANNOTGETCODATA = 25495;

        public const int LINKTOEXCEL_S_DELETEEXCEL = 25496;

        public const int LINKTOEXCEL_S_DIFFERENTLINKIDS = 25497;

        public const int LINKTOEXCEL_S_CANNOTGETBVDATA = 25498;

        public const int LINKTOEXCEL_S_FILEWITHSAMENAME = 25499;

        public const int IDS_FILE_ALREADY_EXISTS = 25500;

        public const int IDS_TRUE_PLANNER_CANNOT_SEND = 25502;

        public const int IDS_TRUE_PLANNER = 25503;

        public const int IDS_DATA_MIGRATION_COMPLETED_WITH_ERRORS = 25504;

        public const int IDS_DATA_MIGRATION_COMPLETED_SUCCESSFULLY = 25505;

        public const int IDS_DATA_MIGRATION = 25506;

        public const int DESIGNMODE_S_CATALOGSAVEDSUCESSFULLY = 25507;

        public const int IDS_CANNOT_OPEN_SELECTED_PROJECT = 25508;

        public const int IDS_CANNOT_SAVE_SELECTED_PROJECT = 25509;

        public const int IDS_SAVE_CHANGES_MADE_TO_CURRENT_PROJECT = 25510;

        public const int IDS_DISCONTINUED_ATTACHING_FILES = 25511;

        public const int IDS_SEND_STATUS = 25512;

        public const int IDS_COST_RISK_ANALYSIS = 25513;

        public const int DESIGNMODE_S_CANNOTSAVECATALOGDATA = 25514;

        public const int IDS_SAVE_CHANGES_MADE_TO_PROJECT_PROPERTIES = 25515;

        public const int IDS_CONFIRM_SAVE = 25516;

        public const int IDS_CATALOG_CACHE_CHANGED = 25517;

        public const int IDS_CLOSE_OPEN_WINDOW = 25518;

        public const int IDS_DELETE_ALL_NOTES_MESSAGE = 25519;

        public const int DESIGNMODE_S_CANNOTSAVECATALOGDATA_WARNING = 25520;

        public const int IDS_ESC_ECONOMICYEAROUTOFRANGE = 25521;

        public const int IDS_ESC_DELETEESCALATIONWARNING = 25522;

        public const int IDS_ESC_APPLYESCCHANGES = 25523;

        public const int IDS_ESC_LOCAL = 25524;

        public const int IDS_ESC_GLOBAL = 25525;

        public const int IDS_ESC_LOCALTITLE = 25526;

        public const int IDS_ESC_GLOBALTITLE = 25527;

        public const int IDS_USER_DEFAULT_COLUMN_MEASUREMENT_UNITS = 25528;

        public const int IDS_USER_DEFAULT_COLUMN_UNITS = 25529;

        public const int IDS_USER_DEFAULT_COLUMN_CUSTOMIZE = 25530;

        public const int IDS_USER_DEFAULT_COLUMN_ROW = 25531;

        public const int IDC_RESETTO_BTN = 25532;

        public const int IDC_CONVERTTO_LBL = 25533;

        public const int IDS_USER_UNITCONVERSION_COLUMN_CONVERSION = 25534;

        public const int IDS_USER_UNITCONVERSION_COLUMN_CONVERSIONRATE = 25535;

        public const int IDS_USER_UNITCONVERSION_COLUMN_ROW = 25536;

        public const int ESCALATION_B_NEW = 25537;

        public const int ESCALATION_B_RENAME = 25538;

        public const int ESCALATION_TITLE_NAME = 25539;

        public const int ESCALATION_TITLE_COUNTRY = 25540;

        public const int ESCALATION_TITLE_YEAROFECONOMICS = 25541;

        public const int ESCALATION_TITLE_STARTOFFISCALYEAR = 25542;

        public const int ESCALATION_TITLE_RESERVED = 25543;

        public const int ESCALATION_FIRSTROW_VALUE = 25544;

        public const int IDS_CHART_CAPACITYUNAVAILABLE = 25545;

        public const int ESCALATION_TITLE_ID = 25546;

        public const int ESCALATION_TITLE_READONLY = 25547;

        public const int ESCALATION_TITLE_ROW = 25548;

        public const int CALIBRATIONS_TITLE_ID = 25550;

        public const int CALIBRATIONS_TITLE_NAME = 25551;

        public const int CALIBRATIONS_TITLE_INPUTNAME = 25552;

        public const int CALIBRATIONS_TITLE_CALIBRATEDINPUT = 25553;

        public const int CALIBRATIONS_TITLE_OUTPUTNAME = 25554;

        public const int CALIBRATIONS_TITLE_OUTPUT = 25555;

        public const int CALIBRATIONS_TITLE_TARGET = 25556;

        public const int CALIBRATIONS_TITLE_TOLERANCE = 25557;

        public const int CALIBRATIONS_TITLE_INPUTPATH = 25558;

        public const int CALIBRATIONS_TITLE_OUTPUTPATH = 25559;

        public const int CALIBRATIONS_TITLE_ROW = 25560;

        public const int IDC_B_SENDTOEXCEL = 25562;

        public const int IDC_B_COPYXML = 25563;

        public const int IDC_B_SAVEFAVORITEAS = 25564;

        public const int IDC_B_EDITFAVORITE3 = 25565;

        public const int IDC_S_REPORTTEMPLATES = 25566;

        public const int IDC_S_IMPORTFORMATS = 25567;

        public const int IDC_S_EXPORTFORMATS = 25568;

        public const int IDC_WORKFLOWDETAILS_NAME = 25569;

        public const int IDC_WORKFLOWDETAILS_DESC = 25570;

        public const int IDC_WFVIEW_BUTTON = 25571;

        public const int IDC_S_SAVEFAVORITEAS_NAME = 25572;

        public const int IDC_S_SAVEFAVORITEAS_GROUP = 25573;

        public const int IDC_S_FAVORITEGROUPLABEL = 25574;

        public const int IDS_GROUPFAVORITES_TITLE = 25575;

        public const int IDS_SAVEFAVORITEAS_TITLE = 25576;

        public const int IDC_G_VISIBILITY = 25578;

        public const int IDC_C_PRJRESULTS = 25579;

        public const int IDC_C_PRJCHARTS = 25580;

        public const int IDC_C_CROSSPRJRESULTS = 25581;

        public const int IDC_C_CROSSPRJCHARTS = 25582;

        public const int IDS_PROJECT_PHASE = 25583;

        public const int IDS_TECHOLOGY_MATURITY = 25584;

        public const int IDC_B_ADD_BUDGET_ROW = 25585;

        public const int IDC_B_REMOVE_BUDGET_ROW = 25586;

        public const int IDC_S_NOTES = 25587;

        public const int IDC_BUDGETYEARLABEL = 25588;

        public const int IDC_SHARED_CHECK = 25589;

        public const int IDC_SHAREALL_RADIO = 25590;

        public const int IDC_SHARESELECTED_RADIO = 25591;

        public const int IDC_ADD_BUTTON = 25592;

        public const int IDC_REMOVE_BUTTON = 25593;

        public const int IDS_PROJECTSTARTDATE = 25594;

        public const int IDS_PROJECTENDDATE = 25595;

        public const int IDC_S_PROJECTNAME = 25596;

        public const int IDC_S_PROJECTNOTES = 25597;

        public const int IDC_S_PLANNERATTACHMENTLABEL = 25598;

        public const int IDC_B_BROWSEATTACHMENTS = 25599;

        public const int IDC_B_OPENATTACHMENTS = 25600;

        public const int IDC_B_DELETEATTACHMENTS = 25601;

        public const int IDC_S_OUTPUTCOUNTRY = 25602;

        public const int IDS_STATIC_LOCATION = 25603;

        public const int IDS_STATIC_CURRENCYSYMBOL = 25604;

        public const int IDS_STATIC_CURRENCYCODE = 25605;

        public const int IDC_CHECK_APPLYESCALATION = 25606;

        public const int IDC_STATIC_SHOWRESULTS_TEXT = 25607;

        public const int IDS_STATIC_ESCALATION = 25608;

        public const int IDS_STATIC_FISCALYEAR = 25609;

        public const int IDS_STATIC_DISCOUNTRATE = 25610;

        public const int IDS_STATIC_SELECT_TEXT = 25612;

        public const int IDS_SPREAD_TITLE_ROW = 25613;

        public const int IDS_SPREAD_TITLE_PERIOD = 25614;

        public const int IDS_SPREAD_TITLE_VALUE = 25615;

        public const int IDC_S_PLANNERNOTESLABEL = 25616;

        public const int IDS_INPUTSVIEW_COLUMN_BVVALUE = 25619;

        public const int IDS_INPUTSVIEW_COLUMN_BVWEIGHT = 25620;

        public const int IDS_INPUTSVIEW_COLUMN_BVSCORE = 25621;

        public const int IDC_S_COSTOBJECTNAME = 25622;

        public const int IDC_S_COSTTYPE = 25623;

        public const int IDC_S_INPUTSET_COPROPERTIES = 25624;

        public const int IDS_SEARCH = 25625;

        public const int IDS_NEWVALUE = 25626;

        public const int IDS_RESULTS = 25627;

        public const int IDC_B_REPLACE = 25628;

        public const int IDC_B_UPDATE = 25629;

        public const int IDC_S_MIGRATEFROMLABEL = 25630;

        public const int IDC_S_CONNECTIONLABEL = 25631;

        public const int IDC_S_GUIDANCE = 25632;

        public const int IDC_PROJECTRENAME = 25633;

        public const int IDS_MIGRATEDATA_TITLE = 25634;

        public const int IDS_MIGRATEDATA_GUIDANCE = 25635;

        public const int IDC_DISTRIBUITIONLABEL = 25636;

        public const int IDC_TOTALVALUELABEL = 25637;

        public const int IDC_S_MINVALUELABEL = 25638;

        public const int IDC_S_MAXVALUELABEL = 25639;

        public const int IDC_S_MINVALUEVALUE = 25640;

        public const int IDC_S_MAXVALUEVALUE = 25641;

        public const int IDC_B_ADD_SPREAD_ROW = 25642;

        public const int IDC_B_REMOVE_SPREAD_ROW = 25643;

        public const int IDC_B_ADD_SPREAD_MONTH = 25644;

        public const int IDC_B_REMOVE_SPREAD_MONTH = 25645;

        public const int IDS_NOTE_RATE = 25646;

        public const int IDC_S_NOTES_SPREADVALUES = 25647;

        public const int IDS_VALUELABEL_RATE = 25648;

        public const int IDS_NOTE_TOTAL = 25649;

        public const int IDS_SPREAD_TITLE_MONTH1 = 25650;

        public const int IDS_SPREAD_TITLE_MONTH2 = 25651;

        public const int IDS_SPREAD_TITLE_MONTH3 = 25652;

        public const int IDS_SPREAD_TITLE_MONTH4 = 25653;

        public const int IDS_SPREAD_TITLE_MONTH5 = 25654;

        public const int IDS_SPREAD_TITLE_MONTH6 = 25655;

        public const int IDS_SPREAD_TITLE_MONTH7 = 25656;

        public const int IDS_SPREAD_TITLE_MONTH8 = 25657;

        public const int IDS_SPREAD_TITLE_MONTH9 = 25658;

        public const int IDS_SPREAD_TITLE_MONTH10 = 25659;

        public const int IDS_SPREAD_TITLE_MONTH11 = 25660;

        public const int IDS_SPREAD_TITLE_MONTH12 = 25661;

        public const int IDC_S_INPUTSET = 25664;

        public const int IDC_S_CORRELATION = 25666;

        public const int IDC_B_FUNCTIONS = 25667;

        public const int IDC_B_CHECKSYNTAX = 25668;

        public const int IDC_S_CODEBLOCK = 25669;

        public const int IDC_B_SAVECACHETODB = 25670;

        public const int IDC_B_TRENDLINEEQUATION = 25671;

        public const int IDC_B_PRINTCHART = 25672;

        public const int IDC_B_COPYCHART = 25673;

        public const int IDC_S_CHART_MESSAGE = 25674;

        public const int IDC_S_RESULT_MESSAGE = 25675;

        public const int IDC_B_EDITFAVORITE2 = 25676;

        public const int IDS_FINDREPLACE_TITLE_ITEM = 25678;

        public const int IDS_FINDREPLACE_TITLE_VALUE = 25679;

        public const int IDS_FINDREPLACE_TITLE_MINVALUE = 25680;

        public const int IDS_FINDREPLACE_TITLE_MAXVALUE = 25681;

        public const int IDC_TRENDLINEEQUATIONLABEL = 25682;

        public const int IDC_TRENDLINER2 = 25683;

        public const int IDC_S_TRENDLINE_PROJECTNAME = 25684;

        public const int IDC_DEFINEXLABEL = 25685;

        public const int IDC_NEWYLABEL = 25686;

        public const int IDC_B_SOLVEFORY = 25687;

        public const int IDC_STATIC_SOLVE_TRENDLINE = 25688;

        public const int IDC_B_GRAPHPOINT = 25689;

        public const int IDC_B_CLEARPOINTS = 25690;

        public const int IDS_FINDREPLACE_TITLE = 25691;

        public const int IDS_SHARING_TITLE = 25692;

        public const int IDS_IMPORT_TITLE = 25693;

        public const int IDS_EXPORT_TITLE = 25694;

        public const int CALIBSETTINGS_S_TITLE = 25695;

        public const int IDS_REPORT_GENERATOR_TITLE = 25696;

        public const int IDS_WORKFLOWMANAGER_TITLE = 25697;

        public const int IDS_UNITCONVERSION_TITLE = 25698;

        public const int IDS_PROJECT_PROPERTIES_TITLE = 25699;

        public const int IDS_PROJECT_PROPERTIES_RISK_TITLE = 25700;

        public const int IDS_PROJECT_PROPERTIES_SHARING_TITLE = 25701;

        public const int IDS_PROJECT_PROPERTIES_BUDGET_TITLE = 25702;

        public const int IDS_PROJECT_PROPERTIES_SCHEDULE_TITLE = 25703;

        public const int IDS_PROJECT_PROPERTIES_GENERAL_TITLE = 25704;

        public const int IDS_PROJECT_PROPERTIES_CURRENCY_TITLE = 25705;

        public const int IDS_CALCULATION_OPTIONS_TITLE = 25706;

        public const int IDS_PROJECT_DEFAULTS_TITLE = 25707;

        public const int IDS_OPTIONS_GENERAL_TITLE = 25708;

        public const int IDS_NOTESDLG_TITLE = 25709;

        public const int IDS_CODEF_TITLE_STATUS = 25714;

        public const int IDS_CODEF_TITLE_VERSION = 25715;

        public const int IDS_CODEF_TITLE_FAMILYNAME = 25716;

        public const int IDS_CODEF_TITLE_AUTHOR = 25717;

        public const int IDS_CODEF_TITLE_DATE = 25718;

        public const int IDS_CODEF_TITLE_TYPE = 25719;

        public const int IDS_CODEF_TITLE_DESCRIPTION = 25720;

        public const int IDS_CODEF_TITLE_NAME = 25721;

        public const int IDS_UNTITLED = 25738;

        public const int IDS_SCHEDULE_TITLE_LAG = 25739;

        public const int IDS_SCHEDULE_TITLE_DURATION = 25740;

        public const int IDS_SCHEDULE_TITLE_CALCSTARTDATE = 25741;

        public const int IDS_SCHEDULE_TITLE_CALCENDDATE = 25742;

        public const int IDS_SCHEDULE_TITLE_PREDECESSOR = 25743;

        public const int IDS_SCHEDULE_TITLE_PREDECESSORTYPE = 25744;

        public const int IDS_ASSESSMENTRATING = 25745;

        public const int BUSINESSVALUES_S_BUSINESSVALUES = 25746;

        public const int IDS_RESULTS_TOTAL_LABEL = 25748;

        public const int IDS_GENERATOR_TABLES_CALCULATORS = 25749;

        public const int IDS_RESULTS_TITLE_LABOR = 25750;

        public const int IDS_RESULTS_TITLE_SCHEDULE = 25751;

        public const int IDS_RESULTS_TITLE_PAYBACK = 25752;

        public const int IDS_RESULTS_TITLE_METRICS = 25753;

        public const int IDS_RESULTS_TITLE_COSTS = 25754;

        public const int IDS_RESULTS_TITLE_COSTSRISKANALYSIS = 25755;

        public const int IDS_RISKANALYSIS_COLUMN_CONFIDENCE = 25756;

        public const int IDS_RISKANALYSIS_STANDARDDEVIATION = 25758;

        public const int IDS_RISKANALYSIS_MODE = 25759;

        public const int IDS_RISKANALYSIS_MEAN = 25760;

        public const int IDS_RESULTS_TITLE_EXCHANGERATES = 25761;

        public const int IDS_RESULTS_TITLE_CURRENCYDETAILS = 25762;

        public const int IDS_RESULTS_TITLE_LABORREQDETAILS = 25763;

        public const int IDS_METRICS_GRIDHEADER_VALUE = 25764;

        public const int IDS_METRICS_GRIDHEADER_UNITS = 25765;

        public const int IDS_METRICS_GRIDHEADER_NOTES = 25766;

        public const int IDS_AS_SPENT = 25768;

        public const int IDS_RESULTS_TITLE_DURATION = 25769;

        public const int IDS_WORKSHEET_TITLE_WORKSHEETSETNAME = 25770;

        public const int IDS_WORKSHEET_TITLE_ISDEFAULT = 25771;

        public const int IDS_WORKSHEET_TITLE_ORDER = 25772;

        public const int IDS_WORKSHEET_TITLE_CURRENCYNAME = 25773;

        public const int IDS_WORKSHEET_TITLE_CURRENCYSYMBOL = 25774;

        public const int IDS_WORKSHEET_TITLE_CURRENCYCODE = 25775;

        public const int IDS_CO_SUBTYPE_NONE_STR = 25776;

        public const int IDS_CO_SUBTYPE_SOFTWARE_STR = 25777;

        public const int IDS_CO_SUBTYPE_HARDWARE_STR = 25778;

        public const int IDS_CO_SUBTYPE_BOTH_STR = 25779;

        public const int IDS_INPUTTYPE_UNKNOWN = 25780;

        public const int IDS_INPUTTYPE_DETAILEDESTIMATE = 25781;

        public const int IDS_INPUTTYPE_SIMPLEESTIMATE = 25782;

        public const int IDS_INPUTTYPE_RISK = 25783;

        public const int IDS_INPUTTYPE_ACTIVITY = 25784;

        public const int IDS_INPUTTYPE_FINDREPLACE = 25785;

        public const int IDS_REPORTFAVORITE_TITLE_ROW = 25786;

        public const int IDS_REPORTFAVORITE_TITLE_ID = 25787;

        public const int IDS_REPORTFAVORITE_TITLE_ISRESERVED = 25788;

        public const int IDS_REPORTFAVORITE_TITLE_DISPLAYORDER = 25789;

        public const int IDS_REPORTFAVORITE_TITLE_NAME = 25790;

        public const int IDS_REPORTFAVORITE_TITLE_GROUP = 25791;

        public const int IDS_REPORTFAVORITE_TITLE_OWNER = 25792;

        public const int IDS_REPORTFAVORITE_TITLE_PRJCHART = 25793;

        public const int IDS_REPORTFAVORITE_TITLE_PRJRESULT = 25794;

        public const int IDS_REPORTFAVORITE_TITLE_CROSSPRJCHART = 25795;

        public const int IDS_REPORTFAVORITE_TITLE_CROSSPRJRESULT = 25796;

        public const int IDS_REPORTFAVORITE_TITLE_BASEREPORT = 25797;

        public const int IDS_REPORTFAVORITE_TITLE_ISRISK = 25798;

        public const int IDS_ITEM_INSERT_AFTER_STR = 25799;

        public const int IDS_ITEM_INSERT_CHILD_STR = 25800;

        public const int IDS_ITEM_INSERT_BEFORE_STR = 25801;

        public const int IDS_RELEASELOCK_MESSAGE_TITLE = 25802;

        public const int IDS_RELEASELOCK_MESSAGE_TEXT = 25803;

        public const int IDS_XAXISTITLE_ASSESSMENTRATING = 25804;

        public const int IDS_YAXISTITLE_RISKANALYSIS = 25805;

        public const int IDS_XAXISTITLE_RISKVSREWARD = 25806;

        public const int IDS_YAXISTITLE_ASSESSMENTRATING = 25807;

        public const int IDS_YAXISTITLE_RISKVSREWARD = 25808;

        public const int IDS_XAXISTITLE_COSTRISKANALYSIS = 25809;

        public const int IDS_RESULTS_PAYBACK_BENEFITS_LABEL = 25812;

        public const int IDS_RESULTS_PAYBACK_COSTS_LABEL = 25813;

        public const int IDS_RESULTS_NET_BENEFIT_LABEL = 25814;

        public const int IDS_RESULTS_CUMULATIVE_NET_BENEFIT_LABEL = 25815;

        public const int CALCULATORGRIDDLG_S_TITLE_SECTIONNAME = 25816;

        public const int CALCULATORGRIDDLG_S_TITLE_INPUTFIELD = 25817;

        public const int CALCULATORGRIDDLG_S_TITLE_UNITS = 25818;

        public const int CALCULATORGRIDDLG_S_TITLE_DESCRIPTION = 25819;

        ///<summary>Calculator GRID dialog</summary>
        public const int CALCULATORGRIDDLG_IDD = 25820;

        public const int IDS_SPREAD_NOTE_CUMULATIVE = 25821;

        public const int IDS_SPREAD_ROWTITLE_YEARFORMAT = 25822;

        ///<summary>Find and Replace dialog string for Economic Base Year</summary>
        public const int IDS_FANDR_ECONOMICBASEYEAR = 25823;

        ///<summary>Find and Replace dialog string for WorkSheet Sets</summary>
        public const int IDS_FANDR_WORKSHEETSET = 25824;

        ///<summary>Find and Replace dialog stringy for Start Date</summary>
        public const int IDS_FANDR_STARTDATE = 25825;

        ///<summary>"Metrics" tab name string for quick look panel</summary>
        public const int IDS_QUICKLOOK_METRICS = 25826;

        public const int IDC_S_PLANNERDESCRIPTIONLABEL = 25827;

        public const int IDS_SAVEFAVORITE_ALREADYEXISTS = 25828;

        public const int IDS_REPORTMGR_FILEDOESNOTEXIST = 25829;

        public const int IDS_REPORTMGR_FILEHASBEENSAVED = 25830;

        public const int IDS_REPORTMGR_FAILEDTOGENERATEREPORT = 25831;

        public const int LINKTOEXCEL_S_CONFIRMDELETELINK = 25832;

        public const int LINKTOEXCEL_S_CONFIRMDELETEINPLINK = 25833;

        public const int LINKTOEXCEL_S_ENTERINPUTVALUE = 25834;

        public const int LINKTOEXCEL_S_COINPUTSLINKED = 25835;

        public const int IDS_FINDREPLACE_ERRORMSG_LINKED = 25836;

        public const int IDS_FINDREPLACE_ERRORMSG_CUSTOMSPREAD = 25837;

        public const int IDS_FINDREPLACE_ERRORMSG_LOCKED = 25838;

        public const int IDS_FINDREPLACE_ERRORMSG_INVALID_DATE = 25839;

        public const int IDS_FINDREPLACE_ERRORMSG_INVALID_VALUE = 25840;

        public const int IDS_FINDREPLACE_ERRORMSG_READONLY = 25841;

        public const int LINKTOEXCEL_S_ENTERBUSINESSVALUES = 25842;

        public const int LINKTOEXCEL_S_BVCOPYOF = 25843;

        public const int LINKTOEXCEL_S_COPYOF = 25844;

        public const int LINKTOEXCEL_S_ENTERINPVALUES = 25845;

        public const int LINKTOEXCEL_S_COINPUTSCANNOTBEEMPTY = 25846;

        public const int LINKTOEXCEL_S_BUSINESSVALUESLINKED = 25848;

        ///<summary>"Schedule" tab name string for quick look panel</summary>
        public const int IDS_QUICKLOOK_SCHEDULE = 25849;

        ///<summary>"Cost risk analysis" tab name string for quick look panel</summary>
        public const int IDS_QUICKLOOK_COSTRISKANALYSIS = 25850;

        ///<summary>"Installation inputs" tab name string for quick look panel</summary>
        public const int IDS_QUICKLOOK_ACTIVITYINPUTS = 25851;

        ///<summary>"Labor inputs" tab name string for quick look panel</summary>
        public const int IDS_QUICKLOOK_RESOURCEINPUTS = 25852;

        ///<summary>"Exchange rates" tab name string for quick look panel</summary>
        public const int IDS_QUICKLOOK_EXCHANGERATES = 25853;

        public const int ID_TOOLS_REPORTFIRST = 25854;

        public const int ID_TOOLS_REPORTQLREPORTSTART = 25904;

        public const int ID_TOOLS_REPORTLAST = 25953;

        public const int IDS_XAXISTITLE_LABORRISKANALYSIS = 25954;

        ///<summary>"Installation capacity" tab name string for quick look panel</summary>
        public const int IDS_QUICKLOOK_CAPACITY = 25955;

        ///<summary>Chart Series Name: Assessment Rating chart series name</summary>
        public const int IDS_QUICKLOOK_ASSESSMENTRATING = 25956;

        ///<summary>Tools menu string for external tools Edit</summary>
        public const int ID_TOOLS_EXTERNALTOOLS_EDIT = 25957;

        ///<summary>External tool item range start and end, must be contiguous, 
        /// </summary>
        public const int ID_TOOLS_EXTERNALTOOLS_START = 25958;

        public const int ID_TOOLS_EXTERNALTOOLS_END = 25977;

        ///<summary> DIALOG_EXTERNALTOOLS sub menu caption in Tools menu</summary>
        public const int IDS_EXTERNALTOOLS = 25978;

        ///<summary>Strings on Buttons of the dialog</summary>
        public const int IDS_B_OK = 25979;

        public const int IDS_B_CANCEL = 25980;

        ///<summary>Group Box Title</summary>
        public const int IDS_S_MENUCONTENTS = 25981;

        public const int IDS_B_ADD = 25982;

        public const int IDS_B_DELETE = 25983;

        public const int IDS_B_MOVEUP = 25984;

        public const int IDS_B_MOVEDOWN = 25985;

        ///<summary>Values in list box header titles of the dialog</summary>
        public const int IDS_S_DISPLAYNAME = 25986;

        public const int IDS_S_COMMAND = 25987;

        public const int IDS_S_ARGUMENTS = 25988;

        public const int IDS_S_INITIALDIRECTORY = 25989;

        ///<summary>The default name of a new external tool in the list box of the dialog</summary>
        public const int IDS_NEWEXTERNALTOOLNAME = 25990;

        ///<summary>The onn dialog filter shown 
        ///when you click browse button in Command input field</summary>	
        public const int IDS_EXTERNALTOOLSFILEFILTERS = 25991;

        public const int IDS_EXTERNALTOOLSFILETITLE = 25992;

        ///<summary>Message title and texts when restart application 
        ///afte the change in the external tool</summary>
        public const int IDS_MSG_RESTARTTITLE = 25993;

        public const int IDS_MSG_RESTARTTRUEPLANNING = 25994;

        ///<summary>"Input analyzer" tab name string for quick look panel</summary>
        public const int IDS_QUICKLOOK_INPUTANALYZER = 25995;

        ///<summary>Quick look view tab </summary>
        public const int IDD_QUICKLOOK_INPUTANALYZER = 25996;

        public const int INPUTANALYZER_S_MINVAL = 25997;

        public const int INPUTANALYZER_S_MAXVAL = 25998;

        public const int INPUTANALYZER_S_ITERATIONSLABEL = 25999;

        public const int INPUTANALYZER_G_ANALYZESETTINGS = 26000;

        public const int IDS_INPUTANALYZERDLG_TITLE = 26001;

        public const int IDS_TABNAME_GRID = 26002;

        public const int IDC_CUMULATIVEVALUELABEL = 26003;

        public const int IDS_INPUTSENSITIVITY_COST = 26004;

        public const int IDD_INPUTANALYZER_CHARTTAB = 26005;

        public const int IDD_INPUTANALYZER_GRIDTAB = 26006;

        public const int IDS_COSTINCONSTANTYEAR = 26007;

        public const int IDS_RESULTS_TITLE_INPUTSENSITIVITY = 26008;

        public const int INPUTANALYZER_B_ANALYZE = 26009;

        public const int INPUTANALYZER_G_OUTPUTSETTINGS = 26010;

        public const int INPUTANALYZER_S_OUTPUTCOST_COSTOBJECTONLY = 26011;

        public const int INPUTANALYZER_S_OUTPUTLABOR_COSTOBJECTONLY = 26012;

        public const int INPUTANALYZER_S_OUTPUTCURRVALUE = 26013;

        public const int INPUTANALYZER_E_OUTPUTITEM = 26014;

        public const int INPUTANALYZER_S_MINLABEL = 26015;

        public const int INPUTANALYZER_S_MAXLABEL = 26016;

        public const int IDS_RESULTS_TITLE_INPUTSENSITIVITYDETAILS = 26017;

        public const int INPUTANALYZER_S_OUTPUTACTIVITYCOSTS = 26018;

        public const int INPUTANALYZER_S_OUTPUTACTIVITYLABORREQS = 26019;

        public const int INPUTANALYZER_S_OUTPUTSUBLIST_TITLENAME = 26020;

        public const int INPUTANALYZER_S_OUTPUTSUBLIST_TITLECHECKEDSTATE = 26021;

        public const int INPUTANALYZER_S_OUTPUTSUBLIST_TITLETOKEN = 26022;

        public const int INPUTANALYZER_S_OUTPUTSUBLIST_TITLEVALUE = 26023;

        public const int INPUTANALYZER_S_OUTPUTSUBLIST_TITLEUNITS = 26024;

        public const int INPUTANALYZER_S_OUTPUTACTLABEL = 26025;

        public const int INPUTANALYZER_S_OUTPUTCOLABEL = 26026;

        public const int INPUTANALYZER_S_OUTPUTMETRICSLABEL = 26027;

        public const int CALCULATORGRIDDLG_CB_SHOWDESCRIPTIONS = 26028;

        public const int CURRENCYFACTORINTAB_S_RATETYPE = 26029;

        public const int CURRENCYFACTORINTAB_B_RESTORE = 26030;

        public const int ID_TOOLS_CURRENCYFACTORS = 26031;

        public const int CURRENCYFACTOR_S_GLOBALTAB = 26032;

        public const int CURRENCYFACTOR_S_LOCALTAB = 26033;

        public const int CURRENCYFACTOR_S_TITLE = 26034;

        public const int CURRENCYFACTOR_B_OK = 26035;

        public const int CURRENCYFACTOR_B_CANCEL = 26036;

        public const int CURRENCYFACTORINTAB_S_PPP = 26037;

        public const int CURRENCYFACTORINTAB_S_EXCHANGERATES = 26038;

        public const int CURRENCYFACTORINTAB_S_COUNTRY = 26039;

        public const int CURRENCYFACTORINTAB_S_INUSE = 26040;

        public const int CURRENCYFACTORINTAB_S_NOTINUSE = 26041;

        public const int CONSTANTS_IDM_NEW = 26042;

        public const int CONSTANTS_IDM_EDIT = 26043;

        public const int FINDING_IDM_LINK = 26044;

        public const int FINDING_IDM_LINKTOEXISTING = 26045;

        public const int FINDING_IDM_REMOVELINK = 26046;

        public const int FINDING_IDM_EDITLINK = 26047;

        public const int IDC_S_SHOWCUMULATIVE = 26048;

        public const int ID_TOOLS_MANAGEFINDINGS = 26049;

        public const int CALIBSETTINGS_S_WARNING_ITERATIONVALUE = 26050;

        public const int CALIBSETTINGS_S_WARNING_TOLERANCEVALUE = 26051;

        public const int MANAGEFINDINGS_B_IMPORT = 26056;

        public const int MANAGEFINDINGS_B_RENAME = 26057;

        public const int MANAGEFINDINGS_B_DELETE = 26058;

        public const int MANAGEFINDINGS_B_MAKEGLOBALCOPY = 26059;

        public const int MANAGEFINDINGS_B_MAKELOCALCOPY = 26060;

        public const int MANAGEFINDINGS_B_MAKEACOPY = 26061;

        public const int MANAGEFINDINGS_B_LINKFINDING = 26062;

        public const int MANAGEFINDINGS_S_GLOBALTITLE = 26065;

        public const int MANAGEFINDINGS_S_LOCALTITLE = 26066;

        public const int MANAGEFINDINGS_TITLE_ID = 26067;

        public const int MANAGEFINDINGS_TITLE_NAME = 26069;

        public const int MANAGEFINDINGS_TITLE_GROUPNAME = 26070;

        public const int MANAGEFINDINGS_TITLE_VALUE = 26071;

        public const int MANAGEFINDINGS_TITLE_METHOD = 26072;

        public const int MANAGEFINDINGS_TITLE_DESCRIPTION = 26073;

        public const int MANAGEFINDINGS_S_TITLE = 26074;

        public const int MANAGEFINDINGS_B_COPYANDLINKFINDING = 26075;

        public const int MANAGEFINDINGS_B_NEW = 26076;

        public const int MANAGEFINDINGS_B_EDIT = 26077;

        public const int MANAGEFINDINGS_S_GLOBALTAB = 26078;

        public const int MANAGEFINDINGS_S_LOCALTAB = 26079;

        public const int MANAGEFINDINGS_GROUPFINDINGS_TITLE = 26080;

        public const int MANAGEFINDINGS_B_GROUP = 26081;

        public const int MANAGEFINDINGS_S_DELETEFINDINGWARNING = 26082;

        public const int FINDING_IDM_NEWLINK = 26083;

        public const int MANAGEFINDINGS_TITLE_USECOUNT = 26084;

        public const int MENUSTR_FILE = 26085;

        public const int MENUSTR_EDIT = 26086;

        public const int MENUSTR_VIEW = 26087;

        public const int MENUSTR_QUICKLOOK_TABS = 26088;

        public const int MENUSTR_TOOLBARS = 26089;

        public const int MENUSTR_TOOLS = 26090;

        public const int MENUSTR_EXTERNAL_TOOLS = 26091;

        public const int MENUSTR_DISPLAY_LANGUAGE = 26092;

        public const int MENUSTR_WINDOW = 26093;

        public const int MENUSTR_HELP = 26094;

        public const int MENUSTR_TEST_MENU = 26095;

        public const int MENUSTR_REPORTS = 26096;

        public const int MENUSTR_MICROSOFT_PROJECT = 26097;

        public const int IDS_REPORTTEMPLATE_EXTSTR_DOTX = 26098;

        public const int IDS_REPORTTEMPLATE_EXTSTR_DOTM = 26099;

        public const int IDS_REPORTTEMPLATE_EXTSTR_DOT = 26100;

        public const int IDS_REPORTTEMPLATE_EXTSTR_ALL = 26101;

        public const int IDS_NOINPUTANALYZERMESSAGE = 26102;

        public const int ID_TOOLS_REPORTGENERATOR = 26103;

        public const int BUSINESSVALUES_ERROR = 26104;

        public const int ID_FILE_OPEN_PROJECT2 = 26105;

        public const int ID_TOOLS_CROSSPROJECTREPORTS = 26106;

        public const int CROSSPROJECTREPORTING_IDD = 26107;

        public const int PROJECTMAN_B_GROUP = 26108;

        public const int ID_PROJECT_COLUMN_GROUPNAME = 26109;

        public const int PROJECTMAN_GROUPFINDINGS_TITLE = 26110;

        public const int IDS_QUICKLOOK_ATTRIBUTESVIEW = 26112;

        public const int ATTRIBUTE_IDM_ATTRIBUTES = 26113;

        public const int ATTRIBUTE_IDM_NEW = 26114;

        public const int ATTRIBUTE_IDM_REMOVE = 26115;

        public const int CONSTANTS_S_COLLINKED = 26116;

        public const int ATTRIBUTEDEFVIEW_TITLE_NAME = 26118;

        public const int ATTRIBUTEDEFVIEW_TITLE_TYPE = 26119;

        public const int ATTRIBUTEDEFVIEW_TITLE_UNITS = 26120;

        public const int ATTRIBUTEDEFVIEW_TITLE_DEFAULTVALUE = 26121;

        public const int ADDATTRIBUTE_IDD = 26122;

        public const int ADDATTRIBUTE_S_NAME = 26123;

        public const int ADDATTRIBUTE_S_DATATYPE = 26124;

        public const int ADDATTRIBUTE_S_UNITS = 26125;

        public const int ATTRIBUTE_IDM_ADDATTRIBUTE = 26126;

        public const int ATTRIBUTE_VIEWTYPE = 26127;

        public const int ID_TOOLS_MANAGEMAPPINGS = 26128;

        public const int IDS_TREE_EXCEL = 26133;

        public const int IDS_TREE_EXCELIMPORT_ASCHILD = 26134;

        public const int IDS_TREE_EXCELIMPORT_ASPREVSIBLING = 26135;

        public const int IDS_TREE_EXCELIMPORT_ASNEXTSIBLING = 26136;

        public const int MANAGEFINDINGS_B_INSERTFINDING = 26137;

        public const int MANAGEFINDINGS_B_COPYANDINSERTFINDING = 26138;

        public const int MANAGEFINDINGS_B_EXPORT = 26139;

        public const int MANAGEFINDINGS_TITLE_TYPE = 26140;

        public const int MANAGEFINDINGS_TITLE_RSQUARE = 26141;

        public const int MANAGEFINDINGS_TITLE_STANDARDERROR = 26142;

        public const int MANAGEFINDINGS_TITLE_OBSERVATIONS = 26143;

        public const int MANAGEFINDINGS_TITLE_COSTOBJECT = 26144;

        public const int MANAGEFINDINGS_TITLE_ITEMNAME = 26145;

        public const int MANAGEFINDINGS_TITLE_ITEMTYPE = 26146;

        public const int MANAGEFINDINGS_TITLE_ITEMTYPE_INPUT = 26147;

        public const int MANAGEFINDINGS_TITLE_ITEMTYPE_METRIC = 26148;

        public const int MANAGEFINDINGS_S_COSTOBJECTTAB = 26149;

        public const int IDS_RESULTS_TITLE_NOCHILDREN = 26150;

        public const int MANAGEFINDINGS_B_SENDTOEXCEL = 26151;

        public const int MANAGEFINDINGS_S_FINDINGSBYCOSTOBJECT = 26152;

        public const int MENUSTR_PASTE = 26153;

        public const int MENUSTR_PASTETOPLEVEL = 26154;

        public const int ID_EDIT_PASTETOPLEVELASPREVSIBLING = 26155;

        public const int ID_EDIT_PASTETOPLEVELASNEXTSIBLING = 26156;

        public const int ID_EDIT_PASTETOPLEVELASCHILD = 26157;

        public const int IDC_B_IMPORTSET = 26158;

        public const int IDC_B_EXPORTSET = 26159;

        public const int IDS_EXPORT_EXT_05 = 26160;

        public const int IDS_EXPORT_EXTSTR_05 = 26161;

        public const int IDS_EXPORT_EXT_06 = 26162;

        public const int IDS_EXPORT_EXTSTR_06 = 26163;

        public const int CURRENCYFACTORINTAB_B_IMPORT = 26164;

        public const int CURRENCYFACTORINTAB_B_EXPORT = 26165;

        public const int EXCEL_EXPORT_TITLE = 26166;

        public const int EXCEL_EXPORT_MSG = 26167;

        public const int ESCALATION_B_IMPORT = 26168;

        public const int ESCALATION_B_EXPORT = 26169;

        public const int ID_PROJECT_COLUMN_EXCHANGERATEYEAR = 26170;

        public const int IDS_STATIC_EXCHANGERATEYEAR = 26171;

        public const int IMPORT_VERSION_WARNING_MSG = 26172;

        public const int IMPORT_VERSION_WARNING_TITLE = 26173;

        public const int IDC_S_USETYPE = 26174;

        public const int IDC_S_EFUNITS = 2615;

        public const int IDC_S_XAXISFILTER = 26176;

        public const int IDC_S_YAXISFILTER = 26177;

        public const int IDC_S_TRENDLINES = 26178;

        public const int ID_VIEW_PROMOTEELEMENT = 26180;

        public const int ID_VIEW_DEMOTEELEMENT = 26181;

        public const int MENUSTR_ADDIN = 26182;

        public const int IDC_SELECTEDLABEL = 26190;

        public const int ID_TOOLS_ADDIN_START = 26201;

        public const int ID_TOOLS_ADDIN_END = 26220;

        public const int IDC_C_ROLLUPDATATEXT = 26221;

        public const int IDS_RISKANALYSIS_COEFFICIENTOFVARIATION = 26222;

        public const int IDC_S_SELECTIONTYPE = 26223;

        public const int IDC_B_FANDRADD = 26224;

        public const int IDC_B_FANDRREMOVE = 26225;

        public const int FROPTIONS_IDD = 26226;

        public const int FROPTIONS_S_VALUEAPPLIEDAS = 26227;

        public const int FROPTIONS_R_NUMBER = 26228;

        public const int FROPTIONS_R_SCALAR = 26229;

        public const int FROPTIONS_R_DELTA = 26230;

        public const int FROPTIONS_R_PERCENT = 26231;

        public const int FROPTIONS_B_OK = 26232;

        public const int FROPTIONS_B_CANCEL = 26233;

        public const int IDC_S_DEPTH = 26240;

        public const int IDC_C_INCLUDESELCOTEXT = 26241;

        public const int IDS_FANDR_SPECIAL_ACT_ALLTAG = 26242;

        public const int IDS_FINDREPLACE_TITLE_EBY = 26243;

        public const int IDC_CHECKLEVELDEPTHALLTEXT = 26244;

        public const int IDS_FINDREPLACE_FAILED = 26245;

        public const int IDS_FINDREPLACE_SUCCESSFUL = 26246;

        public const int IDS_FANDR_GOTOITEM = 26247;

        public const int MENUSTR_EXPORT_GLOBALDATALANGFILE = 26248;

        public const int ID_TOOLS_EXPORTGLOBALDATALANGFILE_START = 26249;

        public const int ID_TOOLS_EXPORTGLOBALDATALANGFILE_END = 26259;

        public const int ID_TOOLS_IMPORTGLOBALDATALANGFILE = 26260;

        public const int IDM_TEST_RUN10MENUITEM = 26261;

        public const int IDM_TEST_RUN100MENUITEM = 26262;

        public const int IDM_TEST_RUN1000MENUITEM = 26263;

        public const int MENUSTR_TEST_RUNMULTIPLE_MENU = 26264;

        public const int IDS_TREE_ITEMLINKGROUPFINDINGS = 26265;

        public const int IDS_RESULTS_SUBTOTAL_LABEL = 26266;

        public const int IDC_S_SUBGROUPBY = 26267;

        public const int IDC_S_PRED_ACTPROPERTIES = 26268;

        public const int IDC_S_PREDTYPE_ACTPROPERTIES = 26269;

        public const int IDC_S_ACTIVITYNAME = 26270;

        public const int IDC_S_LAG_ACTPROPERTIES = 26271;

        public const int IDC_S_UNITS_ACTPROPERTIES = 26272;

        public const int IDC_CHECK_DISABLEPENALTY = 26273;

        public const int IDC_S_SCHEDULEMULTIPLIER = 26274;

        public const int IDC_C_INCLUDEDISABLEDCOTEXT = 26275;

        public const int MANAGEFINDINGS_TITLE_EQUATION = 26276;

        public const int IDS_OPTIONS_DEVELOPER_TITLE = 26277;

        public const int ID_FILE_OPEN_FROMDATABASE = 26278;

        public const int ID_FILE_SAVEAS_DATABASE = 26279;

        public const int IDC_C_HIDEZEROROWSTEXT = 26280;

        public const int MANAGEWBSNODES_B_NEW = 26282;

        public const int MANAGEWBSNODES_B_SENDTOEXCEL = 26283;

        public const int MANAGEWBSNODES_B_EDIT = 26284;

        public const int MANAGEWBSNODES_B_RENAME = 26285;

        public const int MANAGEWBSNODES_B_MAKEACOPY = 26286;

        public const int MANAGEWBSNODES_B_DELETE = 26287;

        public const int MANAGEWBSNODES_B_IMPORT = 26288;

        public const int MANAGEWBSNODES_B_LINKFINDING = 26289;

        public const int MANAGEWBSNODES_B_GROUP = 26290;

        public const int MANAGEWBSNODES_B_EXPORT = 26291;

        public const int MANAGEWBSNODES_GROUPWBSNODES_TITLE = 26292;

        public const int MANAGEWBSNODES_B_MAKEGLOBALCOPY = 26293;

        public const int MANAGEWBSNODES_B_MAKELOCALCOPY = 26294;

        public const int MANAGEWBSNODES_S_GLOBALTAB = 26295;

        public const int MANAGEWBSNODES_S_LOCALTAB = 26296;

        public const int MANAGEWBSNODES_S_GLOBALTITLE = 26297;

        public const int MANAGEWBSNODES_S_LOCALTITLE = 26298;

        public const int MANAGEWBSNODES_TITLE_ID = 26299;

        public const int MANAGEWBSNODES_TITLE_NAME = 26300;

        public const int MANAGEWBSNODES_TITLE_ORDER = 26301;

        public const int MANAGEWBSNODES_TITLE_INDENT = 26302;

        public const int MANAGEWBSNODES_TITLE_PROVIDEDCOST = 26303;

        public const int MANAGEWBSNODES_TITLE_ISPARENT = 26304;

        public const int MANAGEWBSNODES_TITLE_USECOUNT = 26305;

        public const int MANAGEWBSNODES_S_TITLE = 26306;

        public const int MANAGEWBSNODES_S_DELETENODEWARNING = 26307;

        public const int MENUSTR_OPEN = 26308;

        public const int MENUSTR_SAVEAS = 26309;

        public const int MENUSTR_IMPORT = 26310;

        public const int MENUSTR_ACCOUNT = 26311;

        public const int MENUSTR_RECENTPROJECTS = 26312;

        public const int MENUSTR_NEW = 26313;

        public const int MENUSTR_PROJECT = 26314;

        public const int IDS_EXPORT_EXT_07 = 26315;

        public const int IDS_EXPORT_EXTSTR_07 = 26316;

        public const int ID_RECENT_TEMPLATE1 = 26317;

        public const int ID_RECENT_TEMPLATE2 = 26318;

        public const int ID_RECENT_TEMPLATE3 = 26319;

        public const int ID_RECENT_TEMPLATE4 = 26320;

        public const int ID_RECENT_TEMPLATE5 = 26321;

        public const int ID_RECENT_TEMPLATE6 = 26322;

        public const int ID_RECENT_TEMPLATE7 = 26323;

        public const int ID_RECENT_TEMPLATE8 = 26324;

        public const int ID_RECENT_TEMPLATE9 = 26325;

        public const int ID_RECENT_TEMPLATE10 = 26326;

        public const int ID_RECENT_TEMPLATE11 = 26327;

        public const int ID_RECENT_TEMPLATE12 = 26328;

        public const int ID_RECENT_TEMPLATE13 = 26329;

        public const int ID_RECENT_TEMPLATE14 = 26330;

        public const int ID_RECENT_TEMPLATE15 = 26331;

        public const int ID_RECENT_TEMPLATE16 = 26332;

        /// <summary>  
        /// ID Range for Recent Templates. 
        /// </summary>	
        public const string ID_RECENT_TEMPLATE_START = "ID_RECENT_TEMPLATE1";

        /// <summary>  
        /// ID Range for Recent Templates. 
        /// </summary> 
        public const string ID_RECENT_TEMPLATE_END = "ID_RECENT_TEMPLATE16";


        public const int IDS_EXPORT_EXTSTR_02A = 26333;

        public const int IDS_EXPORT_EXTSTR_03A = 26334;

        public const int IDS_EXPORT_EXTSTR_04A = 26335;

        public const int IDS_EXPORT_EXTSTR_05A = 26336;

        public const int IDS_EXPORT_EXTSTR_06A = 26337;

        public const int IDS_EXPORT_EXTSTR_07A = 26338;

        public const int IDS_EXPORT_EXTSTR_02B = 26339;

        public const int IDS_EXPORT_EXTSTR_03B = 26340;

        public const int IDS_EXPORT_EXTSTR_04B = 26341;

        public const int IDS_EXPORT_EXTSTR_05B = 26342;

        public const int IDS_EXPORT_EXTSTR_06B = 26343;

        public const int IDS_EXPORT_EXTSTR_07B = 26344;

        public const int IDC_S_RESALLOCATION = 26345;

        public const int IDC_S_ACTALLOCATION = 26346;

        public const int ID_FILE_OPEN_FROMPLACE1 = 26347;

        public const int ID_FILE_OPEN_FROMPLACE2 = 26348;

        public const int ID_FILE_OPEN_FROMPLACE3 = 26349;

        public const int ID_FILE_OPEN_FROMPLACE4 = 26350;

        public const int ID_FILE_OPEN_FROMPLACE5 = 26351;

        public const int ID_FILE_OPEN_FROMPLACE6 = 26352;

        public const int ID_FILE_OPEN_FROMPLACE7 = 26353;

        public const int ID_FILE_OPEN_FROMPLACE8 = 26354;

        public const string ID_FILE_OPEN_FROMPLACE_START = "ID_FILE_OPEN_FROMPLACE1";

        public const string ID_FILE_OPEN_FROMPLACE_END = "ID_FILE_OPEN_FROMPLACE8";

        public const int ID_FILE_SAVEAS_TOPLACE1 = 26355;

        public const int ID_FILE_SAVEAS_TOPLACE2 = 26356;

        public const int ID_FILE_SAVEAS_TOPLACE3 = 26357;

        public const int ID_FILE_SAVEAS_TOPLACE4 = 26358;

        public const int ID_FILE_SAVEAS_TOPLACE5 = 26359;

        public const int ID_FILE_SAVEAS_TOPLACE6 = 26360;

        public const int ID_FILE_SAVEAS_TOPLACE7 = 26361;

        public const int ID_FILE_SAVEAS_TOPLACE8 = 26362;

        public const string ID_FILE_SAVEAS_TOPLACE_START = "ID_FILE_SAVEAS_TOPLACE1";

        public const string ID_FILE_SAVEAS_TOPLACE_END = "ID_FILE_SAVEAS_TOPLACE8";

        public const int ID_PLACE_FILE = 26363;

        public const int ID_PLACE_DATABASE = 26364;

        public const int IDC_C_OPENDIRECTORY = 26365;

        public const int CROSSPROJECTREPORTING_B_ADD = 26366;

        public const int CROSSPROJECTREPORTING_B_REMOVE = 26367;

        public const int CROSSPROJECTREPORTING_B_CLOSE = 26368;

        public const int CROSSPROJECTREPORTING_COLUMN_NAME = 26369;

        public const int CROSSPROJECTREPORTING_COLUMN_OWNER = 26370;

        public const int CROSSPROJECTREPORTING_COLUMN_LOCATION = 26371;

        public const int IDS_CONNECTION_COMPUTER = 26372;

        public const int IDC_S_COPHASE = 26374;

        public const int IDC_S_PHASESTARTDATE = 26375;

        public const int IDC_S_PHASEENDDATE = 26376;

        public const int IDC_S_PHASEDISTRIBUTION = 26377;

        public const int IDC_S_PHASE_SCHEDULEPENALTY = 26378;

        public const int IDC_S_PHASESETNAME = 26379;

        public const int IDS_FILE_READONLY = 26380;

        public const int ID_TOOLS_PHASESETS = 26381;

        public const int IDS_PHASESET_TITLE_PHASESETNAME = 26382;

        public const int IDC_B_EDITPHASESET = 26383;

        public const int IDC_S_PHASESET = 26384;

        public const int MANAGEWBSNODES_B_ACTIVATE = 26385;

        public const int IDS_PROJECT_PROPERTIES_SUMMARY_TITLE = 26386;

        public const int IDC_S_SUMMARYTITLE = 26387;

        public const int IDC_S_SUMMARYSUBJECT = 26388;

        public const int IDC_S_SUMMARYAUTHOR = 26389;

        public const int IDC_S_SUMMARYMANAGER = 26390;

        public const int IDC_S_SUMMARYCOMPANY = 26391;

        public const int IDC_S_SUMMARYCATEGORY = 26392;

        public const int IDC_S_SUMMARYKEYWORDS = 26393;

        public const int IDC_S_SUMMARYTHUMBNAIL = 26394;

        public const int IDC_S_SUMMARYCOMMENTS = 26395;

        public const int IDC_S_SUMMARYTEMPLATE = 26396;

        public const int IDC_S_SUMMARYCREATED = 26397;

        public const int IDC_S_SUMMARYMODIFIED = 26398;

        public const int IDC_S_SUMMARYLASTMODIFIEDBY = 26399;

        public const int IDC_S_SUMMARYREVISION = 26400;

        public const int IDC_S_PHASEEDIT_PHASE = 26401;

        public const int IDC_S_PHASEEDIT_STARTDATE = 26402;

        public const int IDC_S_PHASEEDIT_ENDDATE = 26403;

        public const int IDC_S_PHASEEDIT_DISTRIBUTION = 26404;

        public const int IDC_S_PHASEEDIT_PENALTY = 26405;

        public const int IDC_S_PHASEEDIT_OVERRIDEACTDATES = 26406;

        public const int IDC_S_PHASEEDIT_ESCALATIONSET = 26407;

        public const int ID_FILE_NEW_TEMPLATE = 26408;

        public const int ID_FILE_MENU = 26409;

        public const int IDC_SHOWSTARTSCREENFLAG_CHECK = 26410;

        public const int IDC_USENEWFILEMENUFLAG_CHECK = 26411;

        public const int IDC_SEARCHONLINETEMPLATESFLAG_CHECK = 26412;

        public const int IDC_BTN_MILESTONES = 26413;

        public const int IDC_S_MILESTONEEDIT_NAME = 26414;

        public const int IDC_S_MILESTONEEDIT_DATE = 26415;

        public const int IDC_BTN_ADDMILESTONE = 26416;

        public const int IDC_BTN_REMOVEMILESTONE = 26417;

        public const int IDC_CHECK_SHOWCUMULATIVETOTAL = 26418;

        public const int IDC_SHOWNEWPROJECTDLG_CHECK = 26419;

        public const int IDS_RECENTFOLDERS = 26420;

        public const int IDS_ADDAPLACE = 26421;

        public const int IDS_RECENTSTR = 26422;

        public const int IDS_SUGGESTEDSEARCHES = 26423;

        public const int IDS_SEARCHONLINETEMPLATES = 26424;

        public const int IDS_NOINTERNETCONNECTION = 26425;

        public const int IDS_FEATURED = 26426;

        public const int IDS_PERSONAL = 26427;

        public const int IDS_OPENOTHERPROJECTS = 26428;

        public const int IDS_SEARCHINGONLINETEMPLATES = 26429;

        public const int IDS_COULDNOTFINDTEMPLATE = 26430;

        public const int IDS_BROADENSEARCH = 26431;

        public const int IDS_TRYANOTHERPHRASE = 26432;

        public const int IDS_CHECKSPELLING = 26433;

        public const int IDS_HOME = 26434;

        public const int IDS_CATEGORY = 26435;

        public const int IDS_PROVIDEDBY = 26436;

        public const int IDS_DOWNLOADINGTEMPLATE = 26437;

        public const int IDS_CREATE = 26438;

        public const int IDS_BROWSE = 26439;

        public const int IDS_DOWNLOADSIZE = 26440;

        public const int IDC_CHECK_MULTIPLESHEETS = 26441;

        public const int IDC_ENABLEFACETFEATURES = 26442;

        public const int WBSNODES_TITLE_ACTIVE = 26443;

        public const int MANAGEWBSNODES_TITLE_TOTALAPPLIED = 26444;

        public const int IDC_S_MILESTONEEDIT_GLOBAL = 26445;

        public const int IDS_INPUTTYPE_GLOBALS = 26446;

        public const int ID_TOOLS_GLOBALS = 26447;

        public const int IDS_RESULTSQUERYTORUN = 26448;

        public const int ID_EDITP_CUT = 26451;

        public const int ID_EDITP_COPY = 26452;

        public const int ID_EDITP_PASTE = 26453;

        public const int IDS_TEMPLATE_ALLCATEGORIES = 26454;

        public const int IDS_TEMPLATE_INCATEGORY = 26455;

        public const int IDS_TEMPLATE_KEYWORDS = 26456;

        public const int IDS_TEMPLATE_DESCRIPTION = 26457;

        public const int IDC_USEEXCELESCALATION = 26458;

        public const int IDC_CHECK_CALCULATED = 26459;

        public const int IDS_FANDR_PHASESET = 26460;

        public const int IDS_FANDR_COSTTYPE = 26461;

        public const int IDC_S_ACTIVEWBS = 26462;

        public const int IDS_OPTIONS_DIRECTORIES_TITLE = 26463;

        public const int IDS_OPTIONSDIR_USERTEMPLATES = 26464;

        public const int IDS_OPTIONSDIR_WEBTEMPLATES = 26465;

        public const int IDS_OPTIONSDIR_WORKGROUPTEMPLATES = 26466;

        public const int IDS_TEMPLATESEARCHCANCELLED = 26467;

        public const int IDC_C_ROLLUPWBSDATATEXT = 26468;

        public const int IDC_S_FORCEINHERITANCE = 26469;

        public const int IDC_S_MULTIPLE = 26470;

        public const int MANAGEFAVORITES_S_GLOBALTAB = 26471;

        public const int MANAGEFAVORITES_S_LOCALTAB = 26472;

        public const int MANAGEFAVORITES_S_GLOBALTITLE = 26473;

        public const int MANAGEFAVORITES_S_LOCALTITLE = 26474;

        public const int MANAGEFAVORITES_B_MAKEGLOBALCOPY = 26475;

        public const int MANAGEFAVORITES_B_MAKELOCALCOPY = 26476;

        public const int IDS_CANNOTGETONLINETEMPLATE = 26477;

        public const int IDS_TEMPLATEVERSION = 26480;

        public const int IDC_S_SCALING = 26481;

        public const int IDC_CHECK_SHOWCUMULATIVEDATA = 26482;

        public const int IDS_REPORT_GENERATOR_CALCULATE = 26483;

        public const int IDS_INPUTTYPE_DETAILEDESTIMATEPLUS = 26484;

        public const int INPUTANALYZER_S_MAXITERATIONS = 26485;

        public const int IDS_MICROSOFT_PROJECT_CALCULATE = 26486;

        public const int IDC_S_DECIMALS = 26487;

        public const int IDS_LIFE_CYCLE_TITLE = 26488;

        public const int IDS_LIFE_CYCLE_CALCULATE = 26489;

        public const int IDS_CALIBRATE_INPUT = 26490;

        public const int CALIBRATION_S_REMOVEFROMITEM = 26491;

        public const int CALIBRATION_IDM_ESTIMATEDCOST = 26492;

        public const int CALIBRATION_IDM_LABORREQUIREMENT = 26493;

        public const int MILESTONE_NEWNAME = 26494;

        public const int ID_EDIT_EXPORTCOINPOUTHELP = 26495;

        public const int IDS_TEMPLATEWIZARDQUERY_TITLE = 26496;

        public const int IDS_TEMPLATEWIZARD = 26497;

        public const int IDC_S_QUERY_LABEL = 26498;

        public const int IDS_TEMPLATEWIZARD_COLUMN_ROW = 26499;

        public const int IDS_TEMPLATEWIZARD_COLUMN_QUESTION = 26500;

        public const int IDS_TEMPLATEWIZARD_COLUMN_REPLY = 26501;

        public const int IDB_ABC_COSTOBJECT_16X16_PNG = 26502;

        public const int IDB_ABC_COSTOBJECT_32x32_PNG = 26503;

        public const int IDB_ABC_ACTIVITY_16X16_PNG = 26504;

        public const int IDB_ABC_ACTIVITY_32X32_PNG = 26505;

        public const int IDB_ABC_LABRESOURCE_16X16_PNG = 26506;

        public const int IDB_ABC_LABRESOURCE_32x32_PNG = 26507;

        public const int IDB_ABC_MATRESOURCE_16X16_PNG = 26508;

        public const int IDB_ABC_MATRESOURCE_32x32_PNG = 26509;

        public const int IDB_ABC_ODCRESOURCE_16X16_PNG = 26510;

        public const int IDB_ABC_ODCRESOURCE_32x32_PNG = 26511;

        public const int IDC_CHECK_RUNWIZARD = 26512;

        public const int IDS_COSTOBJECTDLG_VIEW_LICENSEDITEMS = 26513;

        public const int IDS_COSTOBJECTDLG_VIEW_ALLITEMS = 26514;

        public const int IDS_COSTOBJECTDLG_VIEW_HIDEITEM = 26515;

        public const int IDS_CODEF_TITLE_EXPIRATION = 26516;

        public const int IDS_CODEF_TITLE_EXPIRATION_EXPIRED = 26517;

        public const int IDS_CODEF_TITLE_EXPIRATION_NONE = 26518;

        public const int IDS_GROUP_LICENSED_ONLY = 26519;

        public const int IDC_S_EDITWIZARD = 26520;

        public const int IDS_TEMPLATEWIZARD_COLUMN_SHORTNAME = 26521;

        public const int IDS_TEMPLATEWIZARD_COLUMN_DEFAULTVALUE = 26522;

        public const int INPUTANALYZER_S_OUTPUTRESOURCECOSTS = 26523;

        public const int INPUTANALYZER_S_OUTPUTRESOURCELABORREQS = 26524;

        public const int INPUTANALYZER_S_OUTPUTRESLABEL = 26525;

        public const int IDS_LINKEDCALIBRATIONDIRTYMESSAGE = 26526;

        public const int IDC_S_ACTSTARTDATE = 26527;

        public const int IDC_S_ACTENDDATE = 26528;

        public const int IDS_FISCALYEAR_SHORTLABEL = 26529;

        public const int IDS_TEMPLATEWIZARD_COLUMN_MINVALUE = 26530;

        public const int IDS_TEMPLATEWIZARD_COLUMN_MAXVALUE = 26531;

        public const int IDS_TEMPLATEWIZARD_COLUMN_DATATYPE = 26532;

        public const int IDS_TEMPLATEWIZARD_COLUMN_UNITS = 26533;

        public const int IDS_WIZARDMAPPINGS_TITLE = 26534;

        public const int IDC_C_INCLUDEBENEFITCOTEXT = 26535;

        public const int ID_TOOLS_RERUNWIZARD = 26536;

        public const int IDS_REGISTRY_SHOWINCLUDEBENEFITOPTIONS = 26537;

        public const int IDC_CHECK_SAVERESULTS = 26538;

        public const int IDC_S_DEFAULT_PPP_YEAR_LABEL = 26539;

        public const int IDC_C_DEFAULT_PPP_YEAR = 26540;

        public const int IDC_G_DEFAULT_PPP_YEAR = 26541;

        public const int IDC_G_IMPORTPROJ_DEFAULT_PPP_YEAR = 26542;

        public const int IDC_STATIC_PPP_YEAR = 26543;

        public const int INPUTANALYZER_CT_OUTPUTCO = 26544;

        public const int INPUTANALYZER_CT_INPUTCO = 26545;

        public const int INPUTANALYZER_E_INPUTITEM = 26546;

        public const int INPUTANALYZER_S_INPUTSLABEL = 26547;

        public const int IDS_TEMPLATEWIZARD_COLUMN_DESCRIPTION = 26548;

        public const int IDS_TEMPLATEWIZARD_COLUMN_SELECTIONS = 26549;

        public const int IDS_TEMPLATEWIZARD_COLUMN_TEMPORAL = 26550;

        public const int IDS_EDITWITHDOTS = 26551;

        public const int IDS_PROPERTYGRID_LEGEND_NAME = 26560;

        public const int IDS_PROPERTYGRID_LEGEND_DESCRIPTION = 26561;

        public const int IDS_PROPERTYGRID_LEGEND_SHOW_NAME = 26562;

        public const int IDS_PROPERTYGRID_LEGEND_SHOW_DESCRIPTION = 26563;

        public const int IDS_PROPERTYGRID_TITLE_NAME = 26564;

        public const int IDS_PROPERTYGRID_TITLE_DESCRIPTION = 26565;

        public const int IDS_PROPERTYGRID_TITLE_FONTSIZE_NAME = 26566;

        public const int IDS_PROPERTYGRID_TITLE_FONTSIZE_DESCRIPTION = 26567;

        public const int IDS_PROPERTYGRID_TITLE_NAME_NAME = 26568;

        public const int IDS_PROPERTYGRID_TITLE_NAME_DESCRIPTION = 26569;

        public const int IDS_PROPERTYGRID_TRENDLINE_NAME = 26570;

        public const int IDS_PROPERTYGRID_TRENDLINE_DESCRIPTION = 26571;

        public const int IDS_PROPERTYGRID_TRENDLINE_DISPLAYUNCERTAINTY_NAME = 26572;

        public const int IDS_PROPERTYGRID_TRENDLINE_DISPLAYUNCERTAINTY_DESCRIPTION = 26573;

        public const int IDS_PROPERTYGRID_TRENDLINE_SHOWRSQUARE_NAME = 26574;

        public const int IDS_PROPERTYGRID_TRENDLINE_SHOWRSQUARE_DESCRIPTION = 26575;

        public const int IDS_PROPERTYGRID_TRENDLINE_SHOWTRENDLINEEQUATION_NAME = 26576;

        public const int IDS_PROPERTYGRID_TRENDLINE_SHOWTRENDLINEEQUATION_DESCRIPTION = 26577;

        public const int IDS_PROPERTYGRID_TRENDLINE_TYPE_NAME = 26578;

        public const int IDS_PROPERTYGRID_TRENDLINE_TYPE_DESCRIPTION = 26579;

        public const int IDS_PROPERTYGRID_TRENDLINE_TYPE_NONE = 26580;

        public const int IDS_PROPERTYGRID_TRENDLINE_TYPE_EXPONENTIAL = 26581;

        public const int IDS_PROPERTYGRID_TRENDLINE_TYPE_LINEAR = 26582;

        public const int IDS_PROPERTYGRID_TRENDLINE_TYPE_LOGARITHMIC = 26583;

        public const int IDS_PROPERTYGRID_TRENDLINE_TYPE_POLYNOMIAL = 26584;

        public const int IDS_PROPERTYGRID_TRENDLINE_TYPE_POWER = 26585;

        public const int IDS_PROPERTYGRID_XAXIS_NAME = 26586;

        public const int IDS_PROPERTYGRID_XAXIS_DESCRIPTION = 26587;

        public const int IDS_PROPERTYGRID_XAXIS_GRIDLINES_NAME = 26588;

        public const int IDS_PROPERTYGRID_XAXIS_GRIDLINES_DESCRIPTION = 26589;

        public const int IDS_PROPERTYGRID_XAXIS_GRIDLINES_AUTO_NAME = 26590;

        public const int IDS_PROPERTYGRID_XAXIS_GRIDLINES_AUTO_DESCRIPTION = 26591;

        public const int IDS_PROPERTYGRID_XAXIS_GRIDLINES_INTERVAL_NAME = 26592;

        public const int IDS_PROPERTYGRID_XAXIS_GRIDLINES_INTERVAL_DESCRIPTION = 26593;

        public const int IDS_PROPERTYGRID_XAXIS_VALUE_NAME = 26594;

        public const int IDS_PROPERTYGRID_XAXIS_VALUE_DESCRIPTION = 26595;

        public const int IDS_PROPERTYGRID_XAXIS_VALUE_AUTO_NAME = 26596;

        public const int IDS_PROPERTYGRID_XAXIS_VALUE_AUTO_DESCRIPTION = 26597;

        public const int IDS_PROPERTYGRID_XAXIS_VALUE_MIN_NAME = 26598;

        public const int IDS_PROPERTYGRID_XAXIS_VALUE_MIN_DESCRIPTION = 26599;

        public const int IDS_PROPERTYGRID_XAXIS_VALUE_MAX_NAME = 26600;

        public const int IDS_PROPERTYGRID_XAXIS_VALUE_MAX_DESCRIPTION = 26601;

        public const int IDS_PROPERTYGRID_YAXIS_NAME = 26602;

        public const int IDS_PROPERTYGRID_YAXIS_DESCRIPTION = 26603;

        public const int IDS_PROPERTYGRID_YAXIS_GRIDLINES_NAME = 26604;

        public const int IDS_PROPERTYGRID_YAXIS_GRIDLINES_DESCRIPTION = 26605;

        public const int IDS_PROPERTYGRID_YAXIS_GRIDLINES_AUTO_NAME = 26606;

        public const int IDS_PROPERTYGRID_YAXIS_GRIDLINES_AUTO_DESCRIPTION = 26607;

        public const int IDS_PROPERTYGRID_YAXIS_GRIDLINES_INTERVAL_NAME = 26608;

        public const int IDS_PROPERTYGRID_YAXIS_GRIDLINES_INTERVAL_DESCRIPTION = 26609;

        public const int IDS_PROPERTYGRID_YAXIS_VALUE_NAME = 26610;

        public const int IDS_PROPERTYGRID_YAXIS_VALUE_DESCRIPTION = 26611;

        public const int IDS_PROPERTYGRID_YAXIS_VALUE_AUTO_NAME = 26612;

        public const int IDS_PROPERTYGRID_YAXIS_VALUE_AUTO_DESCRIPTION = 26613;

        public const int IDS_PROPERTYGRID_YAXIS_VALUE_MIN_NAME = 26614;

        public const int IDS_PROPERTYGRID_YAXIS_VALUE_MIN_DESCRIPTION = 26615;

        public const int IDS_PROPERTYGRID_YAXIS_VALUE_MAX_NAME = 26616;

        public const int IDS_PROPERTYGRID_YAXIS_VALUE_MAX_DESCRIPTION = 26617;

        public const int IDS_PROPERTYGRID_BOOLEAN_YES = 26618;

        public const int IDS_PROPERTYGRID_BOOLEAN_NO = 26619;

        public const int IDS_PROPERTYGRID_CONTROL_TITLE = 26620;

        public const int IDS_PROPERTYGRID_MAX_SMALLERTHAN_MIN = 26621;

        public const int IDS_PROPERTYGRID_MIN_LARGERTHAN_MAX = 26622;

        public const int IDS_PROPERTYGRID_INVALIDVALUE = 26623;

        public const int ID_HELP_CHECKFORUPDATES = 26624;

        public const int IDC_S_WIZARDDESC = 26630;

        public const int IDS_WIZARDABOUT_TITLE = 26631;

        public const int IDS_WIZARDQUESTIONS_TITLE = 26632;

        public const int IDC_S_WIZARDQUESTION_TEXT = 26633;

        public const int IDC_B_WIZARDQUESTIONS_NEXT = 26634;

        public const int IDC_S_WIZARDINPUTDESC = 26635;

        public const int IDC_S_WIZARDQUESTION_DESC = 26636;

        public const int IDC_S_WIZARDQUESTION = 26637;

        public const int IDC_S_WIZARDREPLY = 26638;

        public const int IDC_B_WIZARDQUESTIONS_PREVIOUS = 26639;

        public const int IDS_CHECKFORUPDATES_UPTODATE = 26640;

        public const int IDS_CHECKFORUPDATES_NEWRELEASE = 26641;

        public const int IDS_CHECKFORUPDATES_NEWUPDATE = 26642;

        public const int IDS_CHECKFORUPDATES_RELEASEDATE = 26643;

        public const int IDS_CHECKFORUPDATES_BIT = 26644;

        public const int IDS_CHECKFORUPDATES_CONTACTPRICE = 26645;

        public const int IDS_CHECKFORUPDATES_DOWNLOADPAGE = 26646;

        public const int IDS_CHECKFORUPDATES_CHECKFORUPDATES = 26647;

        public const int IDS_CHECKFORUPDATES_COLUMN_PRODUCT = 26648;

        public const int IDS_CHECKFORUPDATES_COLUMN_RELEASEDATE = 26649;

        public const int IDS_CHECKFORUPDATES_COLUMN_BUILDNUMBER = 26650;

        public const int IDS_CHECKFORUPDATES_COLUMN_DOWNLOADPAGE = 26651;

        public const int IDS_CHECKFORUPDATES_PRICEDOWNLOADPAGE = 26652;

        public const int IDS_CHECKFORUPDATES_UPDATESAVAIABLE = 26653;

        public const int IDS_CHECKFORUPDATES_MISSINGUPDATEINFORMATION = 26654;

        public const int IDS_CHECKFORUPDATES_CANNOTGETUPDATEINFORMATION = 26655;

        public const int IDS_CHECKFORUPDATES_INVALIDVERSIONNUMBER = 26656;

        public const int IDS_CHECKFORUPDATES_INVALIDBIT = 26657;

        public const int IDS_CHECKFORUPDATES_INVALIDRELEASEINFORMATION = 26658;

        public const int IDS_CHECKFORUPDATES_INVALIDRELEASEDATE = 26659;

        public const int IDS_CHECKFORUPDATES_INVALIDUPDATEINFORMATION = 26660;

        public const int ADDATTRIBUTE_S_ATTRIBUTETYPE = 26661;

        public const int IDC_B_WIZARDMAPPINGS_FILTER = 26662;

        public const int ID_TOOLS_EDITWIZARD = 26663;

        public const int ID_TOOLS_NEWWIZARD = 26664;

        public const int CALCULATORGRIDDLG_CB_METRIC = 26665;

        public const int CALCULATORGRIDDLG_B_ADDROW = 26666;

        public const int CALCULATORGRIDDLG_B_DELETEROW = 26667;

        public const int IDS_TEMPLATEWIZARD_COLUMN_CALCULATOR = 26668;

        public const int IDC_S_MAXSTRINGLENGTH = 26669;

        public const int IDC_S_NUMBERDECIMALS = 26670;

        public const int IDC_S_MINVALUE = 26671;

        public const int IDC_S_MAXVALUE = 26672;

        public const int IDC_S_SHORTNAME = 26673;

        public const int IDC_S_UNITS = 26674;

        public const int IDC_S_DATATYPE = 26675;

        public const int IDC_S_DEFAULTVALUE = 26676;

        public const int IDC_S_WDINAME = 26677;

        public const int IDC_S_WDINOTES = 26678;

        public const int IDC_C_SEPARATOR = 26679;

        public const int IDC_C_HASSELECTIONS = 26680;

        public const int IDC_G_STRINGVALUE = 26681;

        public const int IDC_G_NUMBERVALUE = 26682;

        public const int IDC_G_CALCMAPPINGS = 26683;

        public const int IDC_S_CALCOUTPUTMAP = 26684;

        public const int IDS_TEMPLATEWIZARD_COLUMN_OUTPUTNAME = 26685;

        public const int IDC_S_WIZARDMAPPINGS = 26686;

        public const int IDB_ABC_INPUT_16X16_PNG = 26687;

        public const int IDS_TREE_ITEMDETACHCOSTOBJECTFINDINGS = 26688;

        public const int IDS_OPTIONS_PROTOTYPES_TITLE = 26689;

        public const int IDC_CHECK_DOUBLECALIBRATION = 26690;

        public const int CALIBRATIONS_TITLE_INPUTNAMEB = 26691;

        public const int CALIBRATIONS_TITLE_CALIBRATEDINPUTB = 26692;

        public const int IDC_ALLOW_ACTRESRENAME = 26693;

        public const int IDS_CODEF_TITLE_LARGEICON = 26694;

        public const int IDS_CODEF_TITLE_SMALLICON = 26695;

        public const int IDS_CODEF_TITLE_FAMILYSHORTNAME = 26696;

        public const int IDS_CODEF_TITLE_SHORTNAME = 26697;

        public const int IDS_CODEF_TITLE_WRAPPERLINK = 26698;

        public const int IDS_CODEF_TITLE_ISPARENT = 26699;

        public const int IDS_CODEF_TITLE_ISBETA = 26700;

        public const int IDS_PROPERTYGRID_TRENDLINE_DISPLAYCURRENTVALUE_NAME = 26701;

        public const int IDS_PROPERTYGRID_TRENDLINE_DISPLAYCURRENTVALUE_DESCRIPTION = 26702;

        public const int IDC_C_TEMPORAL = 26703;

        public const int IDC_C_VECTOR = 26704;

        public const int IDS_ERROR_LOADING_DLL = 26705;

        public const int IDS_UNKNOWN_ERROR_LOADING_DLL = 26706;

        public const int IDC_R_TRACEVARSONLY = 26707;

        public const int IDS_UNDOSTACKLIST_TITLE_ROW = 26708;

        public const int IDS_UNDOSTACKLIST_TITLE_DATA = 26709;

        public const int IDS_TREE_ITEMREMOVELINK = 26710;

        public const int IDS_TREE_ITEMLOCATELINK = 26711;

        public const int INPUTANALYZER_G_OUTPUTSETTINGS2 = 26712;

        public const int INPUTANALYZER_CT_OUTPUTCO2 = 26713;

        public const int INPUTANALYZER_E_OUTPUTITEM2 = 26714;

        public const int INPUTANALYZER_L_OUTPUTSUBITEMS2 = 26715;

        public const int IDM_LINKAUTOCALCON = 26716;

        public const int IDM_LINKAUTOCALCOFF = 26717;

        public const int IDS_CALCULATORWINDOWTITLEFORMAT = 26718;

        public const int IDM_CALCULATERISK = 26719;

        public const int IDC_S_FORMATTING = 26720;

        public const int IDC_S_COSELECTION = 26721;

        public const int IDC_S_CHARTING = 26722;

        public const int IDC_S_AXISCONFIG = 26723;

        public const int IDC_S_FORMATTING2 = 26724;

        public const int IDC_S_DATATYPESELECTION = 26725;

        public const int IDS_TREE_ITEMCREATELINK = 26730;

        public const int MANAGEFINDINGS_TITLE_FILENAME = 26731;

        public const int MANAGECATEGORIES_B_IMPORT = 26732;

        public const int MANAGECATEGORIES_B_RENAME = 26733;

        public const int MANAGECATEGORIES_B_DELETE = 26734;

        public const int MANAGECATEGORIES_B_MAKEGLOBALCOPY = 26735;

        public const int MANAGECATEGORIES_B_MAKELOCALCOPY = 26736;

        public const int MANAGECATEGORIES_B_MAKEACOPY = 26737;

        public const int MANAGECATEGORIES_S_GLOBALTITLE = 26738;

        public const int MANAGECATEGORIES_S_LOCALTITLE = 26739;

        public const int MANAGECATEGORIES_TITLE_ID = 26740;

        public const int MANAGECATEGORIES_TITLE_NAME = 26741;

        public const int MANAGECATEGORIES_TITLE_GROUPNAME = 26742;

        public const int MANAGECATEGORIES_TITLE_COLOR = 26743;

        public const int MANAGECATEGORIES_TITLE_DESCRIPTION = 26744;

        public const int MANAGECATEGORIES_S_TITLE = 26745;

        public const int MANAGECATEGORIES_B_NEW = 26746;

        public const int MANAGECATEGORIES_B_EDIT = 26747;

        public const int MANAGECATEGORIES_S_GLOBALTAB = 26748;

        public const int MANAGECATEGORIES_S_LOCALTAB = 26749;

        public const int MANAGECATEGORIES_GROUPCATEGORIES_TITLE = 26750;

        public const int MANAGECATEGORIES_B_GROUP = 26751;

        public const int MANAGECATEGORIES_S_DELETECATEGORYWARNING = 26752;

        public const int MANAGECATEGORIES_TITLE_USECOUNT = 26753;

        public const int MANAGECATEGORIES_B_EXPORT = 26754;

        public const int MANAGECATEGORIES_S_COSTOBJECTTAB = 26755;

        public const int MANAGECATEGORIES_B_SENDTOEXCEL = 26756;

        public const int MANAGECATEGORIES_S_CATEGORIESBYCOSTOBJECT = 26757;

        public const int ID_TOOLS_MANAGECATEGORIES = 26758;

        public const int IDD_EDITCATEGORY = 26760;

        public const int IDC_S_CATEGORYNAME = 26761;

        public const int IDC_S_CATEGORYDESCRIPTION = 26762;

        public const int IDC_B_COLORCHOICE = 26763;

        public const int IDC_S_COLORPICKER = 26764;

        public const int EDITCATEGORY_NEW_TITLE = 26765;

        public const int EDITCATEGORY_EDIT_TITLE = 26766;

        public const int ID_TOOLS_MANAGECATEGORIESTOOLBAR = 26767;

        public const int ID_TOOLS_MANAGECATEGORIESTOOLBAR_HELPER = 26768;

        public const int ID_TOOLS_MANAGECATEGORIESTOOLBAR_CLEARALL = 26769;

        public const int IDS_FANDR_CATEGORY = 26780;

        public const int IDC_CHECK_SHOWCATEGORYCOLUMNS = 26781;

        public const int IDC_CHECK_SHOWLINKCOLUMN = 26782;

        public const int MANAGEFINDINGS_TITLE_ATTACHMENTID = 26783;

        public const int IDS_EXPORT_EXT_08 = 26784;

        public const int IDS_EXPORT_EXTSTR_08A = 26785;

        public const int IDS_EXPORT_EXTSTR_08B = 26786;

        public const int IDS_TREE_CONVERTOCOMMONELEMENTS = 26787;

        public const int IDS_TREE_LINKCOSTOBJECT = 26788;

        public const int IDS_TREE_CONVERTCOSTOBJECTTO = 26789;

        public const int MANAGECATEGORIES_S_DELETECATEGORYWARNINGINUSE = 26790;

        public const int MANAGEFINDINGS_TITLE_DATASET = 26791;

        public const int IDS_SAVE_CURRENT_PROJECT_BEFORE_CECONVERSION = 26792;

        public const int IDS_FANDR_COLINK = 26793;

        public const int IDC_B_MOREVARIABLES = 26794;

        public const int IDS_INSUFFICIENTACCESSRIGHTS = 26795;

        public const int IDB_ABC_CALCULATOR_16X16_PNG = 26796;

        public const int IDB_ABC_SELLIST_16X16_PNG = 26797;

        public const int IDS_ITEM_GUIDEDINSERT_AFTER_STR = 26798;

        public const int IDS_ITEM_GUIDEDINSERT_CHILD_STR = 26799;

        public const int IDS_ITEM_GUIDEDINSERT_BEFORE_STR = 26800;

        public const int IDC_S_IGE_LOW = 26802;

        public const int IDC_S_IGE_OPTIMISTIC = 26803;

        public const int IDC_S_IGE_VALUE = 26804;

        public const int IDC_S_IGE_PESSIMISTIC = 26805;

        public const int IDC_S_IGE_HIGH = 26806;

        public const int IDC_B_IGE_NOTES = 26807;

        public const int IDC_B_IG_PREV = 26809;

        public const int IDC_B_IG_NEXT = 26810;

        public const int INPUTGUIDANCE_S_TITLE = 26811;

        public const int IGE_DESCRIPTION_IDD = 26812;

        public const int IGE_NOTES_IDD = 26813;

        public const int IGE_ATTACHMENTS_IDD = 26814;

        public const int IGE_SENSITIVITY_IDD = 26815;

        public const int IGE_STATISTICS_IDD = 26816;

        public const int IDS_TREE_ITEMINPUTGUIDANCE = 26817;

        public const int GUIDEDINSERT_S_TITLE = 26818;

        public const int IDC_S_GI_SELECTLABEL = 26819;

        public const int IDC_S_IGE_STATISTICS = 26820;

        public const int IDC_S_IGE_UNITS = 26821;

        public const int IDC_S_IG_DATASETLABEL = 26822;

        public const int IDC_S_IG_DATASET_NONE = 26823;

        public const int MANAGEFINDINGS_TITLE_LOW = 26824;

        public const int MANAGEFINDINGS_TITLE_HIGH = 26825;

        public const int MANAGEFINDINGS_TITLE_25PERCENT = 26826;

        public const int MANAGEFINDINGS_TITLE_75PERCENT = 26827;

        public const int MANAGEFINDINGS_TITLE_MEAN = 26828;

        public const int MANAGEFINDINGS_TITLE_MEDIAN = 26829;

        public const int MANAGEFINDINGS_TITLE_MODE = 26830;

        public const int MANAGEFINDINGS_TITLE_STDDEV = 26831;

        public const int MANAGEFINDINGS_TITLE_STDERR = 26832;

        public const int MANAGEFINDINGS_TITLE_COEFFVAR = 26833;

        public const int MANAGEFINDINGS_TITLE_STATISTIC = 26834;

        public const int MANAGEFINDINGS_TITLE_FINDINGDATASETID = 26835;

        public const int MANAGEFINDINGS_TITLE_OPTIMISTIC = 26836;

        public const int MANAGEFINDINGS_TITLE_PESSIMISTIC = 26837;

        public const int GUIDEDATTACH_S_TITLE = 26838;

        public const int IDC_S_IGE_OPTIMISTICREF = 26839;

        public const int IDC_S_IGE_VALUEREF = 26840;

        public const int IDC_S_IGE_PESSIMISTICREF = 26841;

        public const int IDC_B_IGE_SETTOFINDING = 26842;

        public const int IDM_ESTIMATEGUIDANCE = 26843;

        public const int IDS_PROPERTYGRID_SHOWDATAANDSTATISTICS_SHOWFINDINGDATA = 26844;

        public const int IDS_PROPERTYGRID_SHOWDATAANDSTATISTICS_SHOWFINDINGRANGE = 26845;

        public const int IDS_PROPERTYGRID_SHOWDATAANDSTATISTICS_SHOWFINDINGMEAN = 26846;

        public const int IDS_PROPERTYGRID_SHOWDATAANDSTATISTICS_SHOWFINDINGMEDIAN = 26847;

        public const int IDS_PROPERTYGRID_SHOWDATAANDSTATISTICS_SHOWINPUTCURRENTVALUE = 26848;

        public const int IDS_PROPERTYGRID_SHOWDATAANDSTATISTICS_SHOWINPUTUNCERTANINTY = 26849;

        public const int IDC_CHECK_SHOWINPUTAUDITCOLUMN = 26850;

        public const int IDC_CHECK_SHOWESTIMATEAUDITCOLUMN = 26851;

        public const int IDS_ESTIMATEAUDITBUBBLETITLE = 26852;

        public const int IDS_ESTIMATEAUDITBUBBLEFORMAT = 26853;

        public const int IDS_IGE_EXCELOPERATIONMESSAGE = 26854;

        public const int MANAGEFINDINGS_TITLE_ITEMTYPE_CO = 26858;

        public const int IDC_S_IGE_FINDING = 26859;

        public const int IDC_S_IGE_CURRENT = 26860;

        public const int MANAGEFINDINGS_TITLE_FINDINGCONTENTS = 26861;

        public const int MANAGEFINDINGS_TITLE_FINDINGCONTENTCOLUMN = 26862;

        public const int SOFTWARESIZEUNITCONVERSIONRATES_B_OK = 26863;

        public const int SOFTWARESIZEUNITCONVERSIONRATES_B_CANCEL = 26864;

        public const int SOFTWARESIZEUNITCONVERSIONRATESINTAB_B_RESTORE = 26865;

        public const int SOFTWARESIZEUNITCONVERSIONRATESINTAB_B_IMPORT = 26866;

        public const int SOFTWARESIZEUNITCONVERSIONRATESINTAB_B_EXPORT = 26867;

        public const int SOFTWARESIZEUNITCONVERSIONRATES_S_TITLE = 26868;

        public const int SOFTWARESIZEUNITCONVERSIONRATES_S_GLOBALTAB = 26869;

        public const int SOFTWARESIZEUNITCONVERSIONRATES_S_LOCALTAB = 26870;

        public const int ID_TOOLS_SOFTWARESIZEUNITCONVERSIONRATES = 26871;

        public const int IDS_OPTIONSDIR_DATASETSDIRECTORY = 26872;

        public const int MANAGEFINDINGS_B_ADD = 26873;

        public const int MANAGEFINDINGS_B_REMOVE = 26874;

        public const int MANAGEFINDINGS_S_DELETEDATASETWARNING = 26875;

        public const int IDC_S_IG_FINDINGLABEL = 26876;

        public const int IDC_S_IG_FINDING_NONE = 26877;

        public const int GRIDVIEWERINTAB_S_RATETYPE = 26878;

        public const int GRIDVIEWERINTAB_B_RESTORE = 26879;

        public const int ID_TOOLS_GRIDVIEWER = 26880;

        public const int GRIDVIEWER_S_SHAREDTAB = 26881;

        public const int GRIDVIEWER_S_PROJECTTAB = 26882;

        public const int GRIDVIEWER_S_TITLE = 26883;

        public const int GRIDVIEWER_B_OK = 26884;

        public const int GRIDVIEWER_B_CANCEL = 26885;

        public const int GRIDVIEWERINTAB_S_PPP = 26886;

        public const int GRIDVIEWERINTAB_S_EXCHANGERATES = 26887;

        public const int GRIDVIEWERINTAB_S_COUNTRY = 26888;

        public const int GRIDVIEWERINTAB_S_INUSE = 26889;

        public const int GRIDVIEWERINTAB_S_NOTINUSE = 26890;

        public const int GRIDVIEWERINTAB_B_IMPORT = 26891;

        public const int GRIDVIEWERINTAB_B_EXPORT = 26892;

        public const int MANAGEFINDINGS_TITLE_DATASETPATH = 26893;

        public const int IDS_WSTABRESOURCERATES = 26894;

        public const int IDS_QUICKLOOK_RESOURCERATES = 26896;

        public const int IDD_QUICKLOOK_RESOURCERATES = 26897;

        public const int IDS_RESRATE_TITLE_SETNAME = 26898;

        public const int IDS_RESRATE_TITLE_UNITCOST = 26899;

        public const int IDS_RESRATE_TITLE_UNITCOSTUNIT = 26900;

        public const int IDS_RESRATE_TITLE_FRINGE = 26901;

        public const int IDS_RESRATE_TITLE_OVERHEAD = 26902;

        public const int IDS_RESRATE_TITLE_OVERTIME = 26903;

        public const int IDS_RESRATE_TITLE_GA = 26904;

        public const int IDS_RESRATE_TITLE_FEEPROFIT = 26905;

        public const int IDS_RESRATE_TITLE_COSTMONEY = 26906;

        public const int IDS_RESRATE_TITLE_TIMEWORKED = 26907;

        public const int IDS_RESRATE_TITLE_AVAILABILITY = 26908;

        public const int IDS_RESRATE_TITLE_MATERIALBURDEN = 26909;

        public const int IDS_RESRATE_TITLE_ESCALATION = 26910;

        public const int ID_TOOLS_MANAGECATEGORIESTOOLBAR_START = 26911;

        public const int ID_TOOLS_MANAGECATEGORIESTOOLBAR_END = 26935;

        public const int MANAGEFINDINGS_B_VIEW = 26936;

        public const int GRIDVIEWER_S_GRIDTYPE = 26937;

        public const int IDS_RESRATE_TITLE_TIMEWORKEDUNIT = 26938;

        public const int ID_TOOLS_RATESASSIGNMENT = 26939;

        public const int RATESASSIGNMENTINTAB_B_RESTORE = 26940;

        public const int RATESASSIGNMENTINTAB_B_IMPORT = 26941;

        public const int RATESASSIGNMENTINTAB_B_EXPORT = 26942;

        public const int RATESASSIGNMENT_S_SHAREDTAB = 26943;

        public const int RATESASSIGNMENT_S_PROJECTTAB = 26944;

        public const int RATESASSIGNMENT_S_TITLE = 26945;

        public const int RATESASSIGNMENT_B_OK = 26946;

        public const int RATESASSIGNMENT_B_CANCEL = 26947;

        public const int ID_TOOLS_RATES = 26948;

        public const int RATESEDITOR_B_RESTORE = 26949;

        public const int RATESEDITOR_B_IMPORT = 26950;

        public const int RATESEDITOR_B_EXPORT = 26951;

        public const int RATESEDITOR_S_TITLE = 26952;

        public const int RATESEDITOR_B_OK = 26953;

        public const int RATESEDITOR_B_CANCEL = 26954;

        public const int IDS_FILTERPBS_TIP = 26955;

        public const int IDC_GB_APPLYFILTER = 26956;

        public const int IDC_CHK_APPLYFILTER_MATCHCASE = 26957;

        public const int IDC_CHK_APPLYFILTER_WHOLEWORD = 26958;

        public const int IDC_B_APPLYFILTER_APPLY = 26959;

        public const int APPLYFILTER_IDD = 26960;

        public const int MENUSTR_EXPORT = 26961;

        public const int ID_TOOLS_EXPORT_BIDATA = 26962;

        public const int EXPORTBIDATA_S_TITLE = 26963;

        public const int EXPORTBIDATA_S_MAPPINGNAMELABEL = 26964;

        public const int EXPORTBIDATA_S_EXPORTPATHLABEL = 26965;

        public const int LINKTOEXCEL_IDM_EXISTING = 26966;

        public const int LINKTOEXCEL_IDM_NEW = 26967;

        public const int ID_TOOLS_LINKTOEXCELNEW = 26968;

        public const int ID_TOOLS_LINKTOEXCELEXISTING = 26969;

        public const int MENUSTR_LINKTOEXCEL = 26970;

        public const int IDS_APPLYFILTER_APPLYTIP = 26971;

        public const int IDS_APPLYFILTER_OPTIONSTIP = 26972;

        public const int IDC_GB_OPTIONSDEFAULTS_OUTPUTDECIMALS = 26973;

        public const int IDC_S_OPTIONSDEFAULTS_COSTDECIMALS = 26974;

        public const int IDC_S_OPTIONSDEFAULTS_LABORDECIMALS = 26975;

        public const int IDC_S_OPTIONSDEFAULTS_DEFAULTESCALATION = 26976;

        public const int IDS_PROJECT_PROPERTIES_DISPLAY_TITLE = 26977;

        public const int IDC_S_PPAGE_DISPLAYOUTPUTDECIMALS = 26978;

        public const int IDC_S_PPAGE_DISPLAYCOSTDECIMALS = 26979;

        public const int IDC_S_PPAGE_DISPLAYLABORDECIMALS = 26980;

        public const int ID_TOOLS_LINKTOEXCEL_START = 26981;

        public const int ID_TOOLS_LINKTOEXCEL_END = 27031;

        public const int IDM_LINKAUTOCALC = 27032;

        public const int IDS_SELECTAMAPPING = 27033;

        public const int IDS_COSTDECIMALS = 27034;

        public const int IDS_LABORDECIMALS = 27035;

        public const int IDS_OVERWRITEATTACHMENT = 27036;

        public const int IDS_INPUTTYPE_RESOURCE = 27037;

        public const int IDS_INPUTTYPE_RESOURCEMAPPING = 27038;

        public const int IDS_INPUTTYPE_WBSDETAIL = 27039;
    }
}

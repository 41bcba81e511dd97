namespace EMViewerTree.LocalResources {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class EMVTreeRes {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal EMVTreeRes() {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("EMViewerTree.LocalResources.EMVTreeRes", typeof(EMVTreeRes).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        public static string ActPer_AskPercentage {
            get {
                return ResourceManager.GetString("ActPer_AskPercentage", resourceCulture);
            }
        }
        
        public static string AppMenu_Close {
            get {
                return ResourceManager.GetString("AppMenu_Close", resourceCulture);
            }
        }
        
        public static string AppMenu_Exit {
            get {
                return ResourceManager.GetString("AppMenu_Exit", resourceCulture);
            }
        }
        
        public static string AppMenu_New {
            get {
                return ResourceManager.GetString("AppMenu_New", resourceCulture);
            }
        }
        
        public static string AppMenu_Open {
            get {
                return ResourceManager.GetString("AppMenu_Open", resourceCulture);
            }
        }
        
        public static string AppMenu_Save {
            get {
                return ResourceManager.GetString("AppMenu_Save", resourceCulture);
            }
        }
        
        public static string AppMenu_SaveAs {
            get {
                return ResourceManager.GetString("AppMenu_SaveAs", resourceCulture);
            }
        }
        
        public static string Btn_Cancel_Project {
            get {
                return ResourceManager.GetString("Btn_Cancel_Project", resourceCulture);
            }
        }
        
        public static string Btn_CopyAssignment {
            get {
                return ResourceManager.GetString("Btn_CopyAssignment", resourceCulture);
            }
        }
        
        public static string Btn_Open_Project {
            get {
                return ResourceManager.GetString("Btn_Open_Project", resourceCulture);
            }
        }
        
        public static string ClearMapping_IncludeChildren {
            get {
                return ResourceManager.GetString("ClearMapping_IncludeChildren", resourceCulture);
            }
        }
        
        public static string ClearMapping_Title {
            get {
                return ResourceManager.GetString("ClearMapping_Title", resourceCulture);
            }
        }
        
        public static string ClearMapping_Verification {
            get {
                return ResourceManager.GetString("ClearMapping_Verification", resourceCulture);
            }
        }
        
        public static string CtxMenu_ActAssignmentHeader {
            get {
                return ResourceManager.GetString("CtxMenu_ActAssignmentHeader", resourceCulture);
            }
        }
        
        public static string CtxMenu_Assignments {
            get {
                return ResourceManager.GetString("CtxMenu_Assignments", resourceCulture);
            }
        }
        
        public static string CtxMenu_Cost {
            get {
                return ResourceManager.GetString("CtxMenu_Cost", resourceCulture);
            }
        }
        
        public static string CtxMenu_Hours {
            get {
                return ResourceManager.GetString("CtxMenu_Hours", resourceCulture);
            }
        }
        
        public static string CtxMenu_HoursSymbol {
            get {
                return ResourceManager.GetString("CtxMenu_HoursSymbol", resourceCulture);
            }
        }
        
        public static string CtxMenu_Labor {
            get {
                return ResourceManager.GetString("CtxMenu_Labor", resourceCulture);
            }
        }
        
        public static string CtxMenu_NonLabor {
            get {
                return ResourceManager.GetString("CtxMenu_NonLabor", resourceCulture);
            }
        }
        
        public static string CtxMenu_ResAssignmentHeader {
            get {
                return ResourceManager.GetString("CtxMenu_ResAssignmentHeader", resourceCulture);
            }
        }
        
        public static string DetailActPer_AskLaborCost {
            get {
                return ResourceManager.GetString("DetailActPer_AskLaborCost", resourceCulture);
            }
        }
        
        public static string DetailActPer_AskLaborHours {
            get {
                return ResourceManager.GetString("DetailActPer_AskLaborHours", resourceCulture);
            }
        }
        
        public static string DetailActPer_AskLaborPercetage {
            get {
                return ResourceManager.GetString("DetailActPer_AskLaborPercetage", resourceCulture);
            }
        }
        
        public static string DetailActPer_AskNonLaborPercent {
            get {
                return ResourceManager.GetString("DetailActPer_AskNonLaborPercent", resourceCulture);
            }
        }
        
        public static string DetailActPer_CkboxProvideHours {
            get {
                return ResourceManager.GetString("DetailActPer_CkboxProvideHours", resourceCulture);
            }
        }
        
        public static string DetailActPer_ResDetail {
            get {
                return ResourceManager.GetString("DetailActPer_ResDetail", resourceCulture);
            }
        }
        
        public static string DetailResPer_AskLaborPercetage {
            get {
                return ResourceManager.GetString("DetailResPer_AskLaborPercetage", resourceCulture);
            }
        }
        
        public static string DetailResPer_AskPercent {
            get {
                return ResourceManager.GetString("DetailResPer_AskPercent", resourceCulture);
            }
        }
        
        public static string Dlg_Header_Act_Pct {
            get {
                return ResourceManager.GetString("Dlg_Header_Act_Pct", resourceCulture);
            }
        }
        
        public static string Dlg_Header_SavePattern {
            get {
                return ResourceManager.GetString("Dlg_Header_SavePattern", resourceCulture);
            }
        }
        
        public static string DlgTitle_TrueMapperHelp {
            get {
                return ResourceManager.GetString("DlgTitle_TrueMapperHelp", resourceCulture);
            }
        }
        
        public static string Eds_Simple_Test_one {
            get {
                return ResourceManager.GetString("Eds_Simple_Test_one", resourceCulture);
            }
        }
        
        public static string Eds_Simple_Test_two {
            get {
                return ResourceManager.GetString("Eds_Simple_Test_two", resourceCulture);
            }
        }
        
        public static string Err_0001 {
            get {
                return ResourceManager.GetString("Err_0001", resourceCulture);
            }
        }
        
        public static string Err_0002 {
            get {
                return ResourceManager.GetString("Err_0002", resourceCulture);
            }
        }
        
        public static string Err_0003 {
            get {
                return ResourceManager.GetString("Err_0003", resourceCulture);
            }
        }
        
        public static string Err_0004 {
            get {
                return ResourceManager.GetString("Err_0004", resourceCulture);
            }
        }
        
        public static string Err_0005 {
            get {
                return ResourceManager.GetString("Err_0005", resourceCulture);
            }
        }
        
        public static string Err_0006 {
            get {
                return ResourceManager.GetString("Err_0006", resourceCulture);
            }
        }
        
        public static string Err_0007 {
            get {
                return ResourceManager.GetString("Err_0007", resourceCulture);
            }
        }
        
        public static string Err_0008 {
            get {
                return ResourceManager.GetString("Err_0008", resourceCulture);
            }
        }
        
        public static string Err_0009 {
            get {
                return ResourceManager.GetString("Err_0009", resourceCulture);
            }
        }
        
        public static string Err_0010 {
            get {
                return ResourceManager.GetString("Err_0010", resourceCulture);
            }
        }
        
        public static string Err_0011 {
            get {
                return ResourceManager.GetString("Err_0011", resourceCulture);
            }
        }
        
        public static string Err_0012 {
            get {
                return ResourceManager.GetString("Err_0012", resourceCulture);
            }
        }
        
        public static string Err_0013 {
            get {
                return ResourceManager.GetString("Err_0013", resourceCulture);
            }
        }
        
        public static string Err_0014 {
            get {
                return ResourceManager.GetString("Err_0014", resourceCulture);
            }
        }
        
        public static string Err_0015 {
            get {
                return ResourceManager.GetString("Err_0015", resourceCulture);
            }
        }
        
        public static string Err_0016 {
            get {
                return ResourceManager.GetString("Err_0016", resourceCulture);
            }
        }
        
        public static string Err_0017 {
            get {
                return ResourceManager.GetString("Err_0017", resourceCulture);
            }
        }
        
        public static string Err_0018 {
            get {
                return ResourceManager.GetString("Err_0018", resourceCulture);
            }
        }
        
        public static string Err_0019 {
            get {
                return ResourceManager.GetString("Err_0019", resourceCulture);
            }
        }
        
        public static string Err_0020 {
            get {
                return ResourceManager.GetString("Err_0020", resourceCulture);
            }
        }
        
        public static string Err_0021 {
            get {
                return ResourceManager.GetString("Err_0021", resourceCulture);
            }
        }
        
        public static string Err_0022 {
            get {
                return ResourceManager.GetString("Err_0022", resourceCulture);
            }
        }
        
        public static string Err_0023 {
            get {
                return ResourceManager.GetString("Err_0023", resourceCulture);
            }
        }
        
        public static string Err_0024 {
            get {
                return ResourceManager.GetString("Err_0024", resourceCulture);
            }
        }
        
        public static string Err_0025 {
            get {
                return ResourceManager.GetString("Err_0025", resourceCulture);
            }
        }
        
        public static string Err_0026 {
            get {
                return ResourceManager.GetString("Err_0026", resourceCulture);
            }
        }
        
        public static string Err_0027 {
            get {
                return ResourceManager.GetString("Err_0027", resourceCulture);
            }
        }
        
        public static string Err_0028 {
            get {
                return ResourceManager.GetString("Err_0028", resourceCulture);
            }
        }
        
        public static string Err_0029 {
            get {
                return ResourceManager.GetString("Err_0029", resourceCulture);
            }
        }
        
        public static string Err_0030 {
            get {
                return ResourceManager.GetString("Err_0030", resourceCulture);
            }
        }
        
        public static string Err_0031 {
            get {
                return ResourceManager.GetString("Err_0031", resourceCulture);
            }
        }
        
        public static string Err_CannotConvertObjectAtRowCol {
            get {
                return ResourceManager.GetString("Err_CannotConvertObjectAtRowCol", resourceCulture);
            }
        }
        
        public static string Err_InvalidExtProdDescriptors {
            get {
                return ResourceManager.GetString("Err_InvalidExtProdDescriptors", resourceCulture);
            }
        }
        
        public static string Err_InvalidMappingColumnName {
            get {
                return ResourceManager.GetString("Err_InvalidMappingColumnName", resourceCulture);
            }
        }
        
        public static string Err_MissingMappingWorksheet {
            get {
                return ResourceManager.GetString("Err_MissingMappingWorksheet", resourceCulture);
            }
        }
        
        public static string Err_MissingRequiredMappingColumns {
            get {
                return ResourceManager.GetString("Err_MissingRequiredMappingColumns", resourceCulture);
            }
        }
        
        public static string File_Default_TPGen_AppName {
            get {
                return ResourceManager.GetString("File_Default_TPGen_AppName", resourceCulture);
            }
        }
        
        public static string File_Default_TPGen_Extension {
            get {
                return ResourceManager.GetString("File_Default_TPGen_Extension", resourceCulture);
            }
        }
        
        public static string File_Default_TPGen_Name {
            get {
                return ResourceManager.GetString("File_Default_TPGen_Name", resourceCulture);
            }
        }
        
        public static string File_Default_TPMap_AppName {
            get {
                return ResourceManager.GetString("File_Default_TPMap_AppName", resourceCulture);
            }
        }
        
        public static string File_Default_TPMap_Extension {
            get {
                return ResourceManager.GetString("File_Default_TPMap_Extension", resourceCulture);
            }
        }
        
        public static string File_Default_TPMap_Name {
            get {
                return ResourceManager.GetString("File_Default_TPMap_Name", resourceCulture);
            }
        }
        
        public static string HelloWorld {
            get {
                return ResourceManager.GetString("HelloWorld", resourceCulture);
            }
        }
        
        public static string Junk {
            get {
                return ResourceManager.GetString("Junk", resourceCulture);
            }
        }
        
        public static string Junk2 {
            get {
                return ResourceManager.GetString("Junk2", resourceCulture);
            }
        }
        
        public static string Menu_Cancel {
            get {
                return ResourceManager.GetString("Menu_Cancel", resourceCulture);
            }
        }
        
        public static string Menu_ClearMappings {
            get {
                return ResourceManager.GetString("Menu_ClearMappings", resourceCulture);
            }
        }
        
        public static string Menu_Close {
            get {
                return ResourceManager.GetString("Menu_Close", resourceCulture);
            }
        }
        
        public static string Menu_Enter {
            get {
                return ResourceManager.GetString("Menu_Enter", resourceCulture);
            }
        }
        
        public static string Menu_Exit {
            get {
                return ResourceManager.GetString("Menu_Exit", resourceCulture);
            }
        }
        
        public static string Menu_ExportData {
            get {
                return ResourceManager.GetString("Menu_ExportData", resourceCulture);
            }
        }
        
        public static string Menu_File {
            get {
                return ResourceManager.GetString("Menu_File", resourceCulture);
            }
        }
        
        public static string Menu_Help_About {
            get {
                return ResourceManager.GetString("Menu_Help_About", resourceCulture);
            }
        }
        
        public static string Menu_Help_Top {
            get {
                return ResourceManager.GetString("Menu_Help_Top", resourceCulture);
            }
        }
        
        public static string Menu_LaunchAssignmentDlg {
            get {
                return ResourceManager.GetString("Menu_LaunchAssignmentDlg", resourceCulture);
            }
        }
        
        public static string Menu_LaunchMapper {
            get {
                return ResourceManager.GetString("Menu_LaunchMapper", resourceCulture);
            }
        }
        
        public static string Menu_LoadGenericActivities {
            get {
                return ResourceManager.GetString("Menu_LoadGenericActivities", resourceCulture);
            }
        }
        
        public static string Menu_LoadMappingFromFile {
            get {
                return ResourceManager.GetString("Menu_LoadMappingFromFile", resourceCulture);
            }
        }
        
        public static string Menu_LoadTPQDV {
            get {
                return ResourceManager.GetString("Menu_LoadTPQDV", resourceCulture);
            }
        }
        
        public static string Menu_LoadViewerFile {
            get {
                return ResourceManager.GetString("Menu_LoadViewerFile", resourceCulture);
            }
        }
        
        public static string Menu_LoadWBS {
            get {
                return ResourceManager.GetString("Menu_LoadWBS", resourceCulture);
            }
        }
        
        public static string Menu_LoadWBSFromPP {
            get {
                return ResourceManager.GetString("Menu_LoadWBSFromPP", resourceCulture);
            }
        }
        
        public static string Menu_MainTitle {
            get {
                return ResourceManager.GetString("Menu_MainTitle", resourceCulture);
            }
        }
        
        public static string Menu_OK {
            get {
                return ResourceManager.GetString("Menu_OK", resourceCulture);
            }
        }
        
        public static string Menu_Open {
            get {
                return ResourceManager.GetString("Menu_Open", resourceCulture);
            }
        }
        
        public static string Menu_SaveMappingData {
            get {
                return ResourceManager.GetString("Menu_SaveMappingData", resourceCulture);
            }
        }
        
        public static string Menu_SaveResults {
            get {
                return ResourceManager.GetString("Menu_SaveResults", resourceCulture);
            }
        }
        
        public static string Menu_SaveViewerFile {
            get {
                return ResourceManager.GetString("Menu_SaveViewerFile", resourceCulture);
            }
        }
        
        public static string Menu_WBSCopy {
            get {
                return ResourceManager.GetString("Menu_WBSCopy", resourceCulture);
            }
        }
        
        public static string Msg_AboutBoxHeader {
            get {
                return ResourceManager.GetString("Msg_AboutBoxHeader", resourceCulture);
            }
        }
        
        public static string Msg_CloseCurrentMapFile {
            get {
                return ResourceManager.GetString("Msg_CloseCurrentMapFile", resourceCulture);
            }
        }
        
        public static string Msg_CloseCurrentMapFileTitle {
            get {
                return ResourceManager.GetString("Msg_CloseCurrentMapFileTitle", resourceCulture);
            }
        }
        
        public static string Msg_ConfirmMappingOverwritten {
            get {
                return ResourceManager.GetString("Msg_ConfirmMappingOverwritten", resourceCulture);
            }
        }
        
        public static string Msg_ConfirmMappingOverwrittenTitle {
            get {
                return ResourceManager.GetString("Msg_ConfirmMappingOverwrittenTitle", resourceCulture);
            }
        }
        
        public static string Msg_DisplayMessageTitle {
            get {
                return ResourceManager.GetString("Msg_DisplayMessageTitle", resourceCulture);
            }
        }
        
        public static string Msg_DisplayMessageTitleWarning {
            get {
                return ResourceManager.GetString("Msg_DisplayMessageTitleWarning", resourceCulture);
            }
        }
        
        public static string Msg_ExcelDefaultExtension {
            get {
                return ResourceManager.GetString("Msg_ExcelDefaultExtension", resourceCulture);
            }
        }
        
        public static string Msg_ExcelFilter {
            get {
                return ResourceManager.GetString("Msg_ExcelFilter", resourceCulture);
            }
        }
        
        public static string Msg_IncludeChildrenInAssignement {
            get {
                return ResourceManager.GetString("Msg_IncludeChildrenInAssignement", resourceCulture);
            }
        }
        
        public static string Msg_IncludeChildrenInAssignmentTitle {
            get {
                return ResourceManager.GetString("Msg_IncludeChildrenInAssignmentTitle", resourceCulture);
            }
        }
        
        public static string Msg_SaveMappingFile {
            get {
                return ResourceManager.GetString("Msg_SaveMappingFile", resourceCulture);
            }
        }
        
        public static string Msg_SaveMappingFileInvalidState {
            get {
                return ResourceManager.GetString("Msg_SaveMappingFileInvalidState", resourceCulture);
            }
        }
        
        public static string Msg_SaveMappingFileTitle {
            get {
                return ResourceManager.GetString("Msg_SaveMappingFileTitle", resourceCulture);
            }
        }
        
        public static string Msg_TPMapFileExistsWarning {
            get {
                return ResourceManager.GetString("Msg_TPMapFileExistsWarning", resourceCulture);
            }
        }
        
        public static string Msg_TrueMapperFileExtension {
            get {
                return ResourceManager.GetString("Msg_TrueMapperFileExtension", resourceCulture);
            }
        }
        
        public static string Msg_TrueMapperFileFilter {
            get {
                return ResourceManager.GetString("Msg_TrueMapperFileFilter", resourceCulture);
            }
        }
        
        public static string OpenPrj_ContactPRICE_1 {
            get {
                return ResourceManager.GetString("OpenPrj_ContactPRICE_1", resourceCulture);
            }
        }
        
        public static string OpenPrj_ContactPRICE_2 {
            get {
                return ResourceManager.GetString("OpenPrj_ContactPRICE_2", resourceCulture);
            }
        }
        
        public static string OpenPrj_ContactPRICE_3 {
            get {
                return ResourceManager.GetString("OpenPrj_ContactPRICE_3", resourceCulture);
            }
        }
        
        public static string RMenu_Group_Display {
            get {
                return ResourceManager.GetString("RMenu_Group_Display", resourceCulture);
            }
        }
        
        public static string RMenu_Group_Export {
            get {
                return ResourceManager.GetString("RMenu_Group_Export", resourceCulture);
            }
        }
        
        public static string RMenu_Group_Help {
            get {
                return ResourceManager.GetString("RMenu_Group_Help", resourceCulture);
            }
        }
        
        public static string RMenu_Group_Home {
            get {
                return ResourceManager.GetString("RMenu_Group_Home", resourceCulture);
            }
        }
        
        public static string RMenu_Group_Import {
            get {
                return ResourceManager.GetString("RMenu_Group_Import", resourceCulture);
            }
        }
        
        public static string RMenu_Group_MapTools {
            get {
                return ResourceManager.GetString("RMenu_Group_MapTools", resourceCulture);
            }
        }
        
        public static string RMenu_Group_Options {
            get {
                return ResourceManager.GetString("RMenu_Group_Options", resourceCulture);
            }
        }
        
        public static string RMenu_Group_View {
            get {
                return ResourceManager.GetString("RMenu_Group_View", resourceCulture);
            }
        }
        
        public static string RMenu_Group_Windows {
            get {
                return ResourceManager.GetString("RMenu_Group_Windows", resourceCulture);
            }
        }
        
        public static string RMenu_Group_Workspace {
            get {
                return ResourceManager.GetString("RMenu_Group_Workspace", resourceCulture);
            }
        }
        
        public static string RMenu_L_About {
            get {
                return ResourceManager.GetString("RMenu_L_About", resourceCulture);
            }
        }
        
        public static string RMenu_L_ApplyPattern {
            get {
                return ResourceManager.GetString("RMenu_L_ApplyPattern", resourceCulture);
            }
        }
        
        public static string RMenu_L_BOEMax {
            get {
                return ResourceManager.GetString("RMenu_L_BOEMax", resourceCulture);
            }
        }
        
        public static string RMenu_L_CreatePattern {
            get {
                return ResourceManager.GetString("RMenu_L_CreatePattern", resourceCulture);
            }
        }
        
        public static string RMenu_L_EditMapping {
            get {
                return ResourceManager.GetString("RMenu_L_EditMapping", resourceCulture);
            }
        }
        
        public static string RMenu_L_EditMappingWin {
            get {
                return ResourceManager.GetString("RMenu_L_EditMappingWin", resourceCulture);
            }
        }
        
        public static string RMenu_L_ExportAceit {
            get {
                return ResourceManager.GetString("RMenu_L_ExportAceit", resourceCulture);
            }
        }
        
        public static string RMenu_L_ExportBOEMax {
            get {
                return ResourceManager.GetString("RMenu_L_ExportBOEMax", resourceCulture);
            }
        }
        
        public static string RMenu_L_ExportExcel {
            get {
                return ResourceManager.GetString("RMenu_L_ExportExcel", resourceCulture);
            }
        }
        
        public static string RMenu_L_ExportGen {
            get {
                return ResourceManager.GetString("RMenu_L_ExportGen", resourceCulture);
            }
        }
        
        public static string RMenu_L_ExportMappingExcel {
            get {
                return ResourceManager.GetString("RMenu_L_ExportMappingExcel", resourceCulture);
            }
        }
        
        public static string RMenu_L_ExportQDV {
            get {
                return ResourceManager.GetString("RMenu_L_ExportQDV", resourceCulture);
            }
        }
        
        public static string RMenu_L_ExportResultsExcel {
            get {
                return ResourceManager.GetString("RMenu_L_ExportResultsExcel", resourceCulture);
            }
        }
        
        public static string RMenu_L_ExportWBSExcel {
            get {
                return ResourceManager.GetString("RMenu_L_ExportWBSExcel", resourceCulture);
            }
        }
        
        public static string RMenu_L_Help {
            get {
                return ResourceManager.GetString("RMenu_L_Help", resourceCulture);
            }
        }
        
        public static string RMenu_L_ImportAceit {
            get {
                return ResourceManager.GetString("RMenu_L_ImportAceit", resourceCulture);
            }
        }
        
        public static string RMenu_L_ImportExcel {
            get {
                return ResourceManager.GetString("RMenu_L_ImportExcel", resourceCulture);
            }
        }
        
        public static string RMenu_L_ImportGen {
            get {
                return ResourceManager.GetString("RMenu_L_ImportGen", resourceCulture);
            }
        }
        
        public static string RMenu_L_ImportMappingsFromExcel {
            get {
                return ResourceManager.GetString("RMenu_L_ImportMappingsFromExcel", resourceCulture);
            }
        }
        
        public static string RMenu_L_ImportPP {
            get {
                return ResourceManager.GetString("RMenu_L_ImportPP", resourceCulture);
            }
        }
        
        public static string RMenu_L_ImportQDV {
            get {
                return ResourceManager.GetString("RMenu_L_ImportQDV", resourceCulture);
            }
        }
        
        public static string RMenu_L_ImportWBSFromExcel {
            get {
                return ResourceManager.GetString("RMenu_L_ImportWBSFromExcel", resourceCulture);
            }
        }
        
        public static string RMenu_L_MappingWin {
            get {
                return ResourceManager.GetString("RMenu_L_MappingWin", resourceCulture);
            }
        }
        
        public static string RMenu_L_OpenTPProject {
            get {
                return ResourceManager.GetString("RMenu_L_OpenTPProject", resourceCulture);
            }
        }
        
        public static string RMenu_L_ProjectWin {
            get {
                return ResourceManager.GetString("RMenu_L_ProjectWin", resourceCulture);
            }
        }
        
        public static string RMenu_L_ResetPriceWorkspace {
            get {
                return ResourceManager.GetString("RMenu_L_ResetPriceWorkspace", resourceCulture);
            }
        }
        
        public static string RMenu_L_ResultsWin {
            get {
                return ResourceManager.GetString("RMenu_L_ResultsWin", resourceCulture);
            }
        }
        
        public static string RMenu_L_SusGUp_Off {
            get {
                return ResourceManager.GetString("RMenu_L_SusGUp_Off", resourceCulture);
            }
        }
        
        public static string RMenu_L_SusGUp_On {
            get {
                return ResourceManager.GetString("RMenu_L_SusGUp_On", resourceCulture);
            }
        }
        
        public static string RMenu_TT_About {
            get {
                return ResourceManager.GetString("RMenu_TT_About", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ApplyPattern {
            get {
                return ResourceManager.GetString("RMenu_TT_ApplyPattern", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ApplyPatternNew {
            get {
                return ResourceManager.GetString("RMenu_TT_ApplyPatternNew", resourceCulture);
            }
        }
        
        public static string RMenu_TT_BOEMax {
            get {
                return ResourceManager.GetString("RMenu_TT_BOEMax", resourceCulture);
            }
        }
        
        public static string RMenu_TT_CreatePattern {
            get {
                return ResourceManager.GetString("RMenu_TT_CreatePattern", resourceCulture);
            }
        }
        
        public static string RMenu_TT_EditMapping {
            get {
                return ResourceManager.GetString("RMenu_TT_EditMapping", resourceCulture);
            }
        }
        
        public static string RMenu_TT_EditMappingWin {
            get {
                return ResourceManager.GetString("RMenu_TT_EditMappingWin", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ExportAceit {
            get {
                return ResourceManager.GetString("RMenu_TT_ExportAceit", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ExportBOEMax {
            get {
                return ResourceManager.GetString("RMenu_TT_ExportBOEMax", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ExportExcel {
            get {
                return ResourceManager.GetString("RMenu_TT_ExportExcel", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ExportGen {
            get {
                return ResourceManager.GetString("RMenu_TT_ExportGen", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ExportMappingExcel {
            get {
                return ResourceManager.GetString("RMenu_TT_ExportMappingExcel", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ExportQDV {
            get {
                return ResourceManager.GetString("RMenu_TT_ExportQDV", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ExportResultsExcel {
            get {
                return ResourceManager.GetString("RMenu_TT_ExportResultsExcel", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ExportWBSExcel {
            get {
                return ResourceManager.GetString("RMenu_TT_ExportWBSExcel", resourceCulture);
            }
        }
        
        public static string RMenu_TT_Help {
            get {
                return ResourceManager.GetString("RMenu_TT_Help", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ImportAceit {
            get {
                return ResourceManager.GetString("RMenu_TT_ImportAceit", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ImportExcel {
            get {
                return ResourceManager.GetString("RMenu_TT_ImportExcel", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ImportGen {
            get {
                return ResourceManager.GetString("RMenu_TT_ImportGen", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ImportMappingsFromExcel {
            get {
                return ResourceManager.GetString("RMenu_TT_ImportMappingsFromExcel", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ImportPP {
            get {
                return ResourceManager.GetString("RMenu_TT_ImportPP", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ImportQDV {
            get {
                return ResourceManager.GetString("RMenu_TT_ImportQDV", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ImportWBSFromExcel {
            get {
                return ResourceManager.GetString("RMenu_TT_ImportWBSFromExcel", resourceCulture);
            }
        }
        
        public static string RMenu_TT_MappingWin {
            get {
                return ResourceManager.GetString("RMenu_TT_MappingWin", resourceCulture);
            }
        }
        
        public static string RMenu_TT_MappingWorksheet {
            get {
                return ResourceManager.GetString("RMenu_TT_MappingWorksheet", resourceCulture);
            }
        }
        
        public static string RMenu_TT_OpenTPProject {
            get {
                return ResourceManager.GetString("RMenu_TT_OpenTPProject", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ProjectWin {
            get {
                return ResourceManager.GetString("RMenu_TT_ProjectWin", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ResetPRICEWorkspace {
            get {
                return ResourceManager.GetString("RMenu_TT_ResetPRICEWorkspace", resourceCulture);
            }
        }
        
        public static string RMenu_TT_ResultsWin {
            get {
                return ResourceManager.GetString("RMenu_TT_ResultsWin", resourceCulture);
            }
        }
        
        public static string RMenu_TT_SusGUp {
            get {
                return ResourceManager.GetString("RMenu_TT_SusGUp", resourceCulture);
            }
        }
        
        public static string RMenu_TT_TPMapIntoQDV {
            get {
                return ResourceManager.GetString("RMenu_TT_TPMapIntoQDV", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_About {
            get {
                return ResourceManager.GetString("RMenu_TTD_About", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ApplyPattern {
            get {
                return ResourceManager.GetString("RMenu_TTD_ApplyPattern", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ApplyPatternNew {
            get {
                return ResourceManager.GetString("RMenu_TTD_ApplyPatternNew", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_BOEMax {
            get {
                return ResourceManager.GetString("RMenu_TTD_BOEMax", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_CreatePattern {
            get {
                return ResourceManager.GetString("RMenu_TTD_CreatePattern", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_EditMapping {
            get {
                return ResourceManager.GetString("RMenu_TTD_EditMapping", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_EditMappingWin {
            get {
                return ResourceManager.GetString("RMenu_TTD_EditMappingWin", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ExportAceit {
            get {
                return ResourceManager.GetString("RMenu_TTD_ExportAceit", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ExportBOEMax {
            get {
                return ResourceManager.GetString("RMenu_TTD_ExportBOEMax", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ExportExcel {
            get {
                return ResourceManager.GetString("RMenu_TTD_ExportExcel", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ExportGen {
            get {
                return ResourceManager.GetString("RMenu_TTD_ExportGen", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ExportMappingExcel {
            get {
                return ResourceManager.GetString("RMenu_TTD_ExportMappingExcel", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ExportQDV {
            get {
                return ResourceManager.GetString("RMenu_TTD_ExportQDV", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ExportResultsExcel {
            get {
                return ResourceManager.GetString("RMenu_TTD_ExportResultsExcel", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ExportWBSExcel {
            get {
                return ResourceManager.GetString("RMenu_TTD_ExportWBSExcel", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_Help {
            get {
                return ResourceManager.GetString("RMenu_TTD_Help", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ImportAceit {
            get {
                return ResourceManager.GetString("RMenu_TTD_ImportAceit", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ImportExcel {
            get {
                return ResourceManager.GetString("RMenu_TTD_ImportExcel", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ImportGen {
            get {
                return ResourceManager.GetString("RMenu_TTD_ImportGen", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ImportMappingsFromExcel {
            get {
                return ResourceManager.GetString("RMenu_TTD_ImportMappingsFromExcel", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ImportPP {
            get {
                return ResourceManager.GetString("RMenu_TTD_ImportPP", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ImportQDV {
            get {
                return ResourceManager.GetString("RMenu_TTD_ImportQDV", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ImportWBSFromExcel {
            get {
                return ResourceManager.GetString("RMenu_TTD_ImportWBSFromExcel", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_MappingWin {
            get {
                return ResourceManager.GetString("RMenu_TTD_MappingWin", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_MappingWorksheet {
            get {
                return ResourceManager.GetString("RMenu_TTD_MappingWorksheet", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_OpenTPProject {
            get {
                return ResourceManager.GetString("RMenu_TTD_OpenTPProject", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_OptionsLogOnOffToggleDescription {
            get {
                return ResourceManager.GetString("RMenu_TTD_OptionsLogOnOffToggleDescription", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ProjectWin {
            get {
                return ResourceManager.GetString("RMenu_TTD_ProjectWin", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ResetPRICEWorkspace {
            get {
                return ResourceManager.GetString("RMenu_TTD_ResetPRICEWorkspace", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_ResultsWin {
            get {
                return ResourceManager.GetString("RMenu_TTD_ResultsWin", resourceCulture);
            }
        }
        
        public static string RMenu_TTD_SusGuUp {
            get {
                return ResourceManager.GetString("RMenu_TTD_SusGuUp", resourceCulture);
            }
        }
        
        public static string SavePattern_Button_Cancel {
            get {
                return ResourceManager.GetString("SavePattern_Button_Cancel", resourceCulture);
            }
        }
        
        public static string SavePattern_Button_OK {
            get {
                return ResourceManager.GetString("SavePattern_Button_OK", resourceCulture);
            }
        }
        
        public static string SavePattern_Name {
            get {
                return ResourceManager.GetString("SavePattern_Name", resourceCulture);
            }
        }
        
        public static string SelPrj_Cancel {
            get {
                return ResourceManager.GetString("SelPrj_Cancel", resourceCulture);
            }
        }
        
        public static string SelPrj_OpenFromDB {
            get {
                return ResourceManager.GetString("SelPrj_OpenFromDB", resourceCulture);
            }
        }
        
        public static string SelPrj_OpenFromFile {
            get {
                return ResourceManager.GetString("SelPrj_OpenFromFile", resourceCulture);
            }
        }
        
        public static string SelPrj_SelectFileMsg {
            get {
                return ResourceManager.GetString("SelPrj_SelectFileMsg", resourceCulture);
            }
        }
        
        public static string Tab_Activities_IncChildren {
            get {
                return ResourceManager.GetString("Tab_Activities_IncChildren", resourceCulture);
            }
        }
        
        public static string Tab_Activity {
            get {
                return ResourceManager.GetString("Tab_Activity", resourceCulture);
            }
        }
        
        public static string Tab_CODef {
            get {
                return ResourceManager.GetString("Tab_CODef", resourceCulture);
            }
        }
        
        public static string Tab_DragDropTest {
            get {
                return ResourceManager.GetString("Tab_DragDropTest", resourceCulture);
            }
        }
        
        public static string Tab_Header_CostObject {
            get {
                return ResourceManager.GetString("Tab_Header_CostObject", resourceCulture);
            }
        }
        
        public static string Tab_Header_DetailedActivity {
            get {
                return ResourceManager.GetString("Tab_Header_DetailedActivity", resourceCulture);
            }
        }
        
        public static string Tab_Header_Fiscal_Year {
            get {
                return ResourceManager.GetString("Tab_Header_Fiscal_Year", resourceCulture);
            }
        }
        
        public static string Tab_Header_Fiscal_Year_Dev {
            get {
                return ResourceManager.GetString("Tab_Header_Fiscal_Year_Dev", resourceCulture);
            }
        }
        
        public static string Tab_Header_Fiscal_Year_OnS {
            get {
                return ResourceManager.GetString("Tab_Header_Fiscal_Year_OnS", resourceCulture);
            }
        }
        
        public static string Tab_Header_Fiscal_Year_Prod {
            get {
                return ResourceManager.GetString("Tab_Header_Fiscal_Year_Prod", resourceCulture);
            }
        }
        
        public static string Tab_Header_GlobalActivity {
            get {
                return ResourceManager.GetString("Tab_Header_GlobalActivity", resourceCulture);
            }
        }
        
        public static string Tab_Header_Wbs_Totals {
            get {
                return ResourceManager.GetString("Tab_Header_Wbs_Totals", resourceCulture);
            }
        }
        
        public static string Tab_Inputs {
            get {
                return ResourceManager.GetString("Tab_Inputs", resourceCulture);
            }
        }
        
        public static string Tab_Inputs_HideZeroActs {
            get {
                return ResourceManager.GetString("Tab_Inputs_HideZeroActs", resourceCulture);
            }
        }
        
        public static string Tab_Inputs_LLC {
            get {
                return ResourceManager.GetString("Tab_Inputs_LLC", resourceCulture);
            }
        }
        
        public static string Tab_Map_Cost_Labor {
            get {
                return ResourceManager.GetString("Tab_Map_Cost_Labor", resourceCulture);
            }
        }
        
        public static string Tab_Map_Cost_NonLabor {
            get {
                return ResourceManager.GetString("Tab_Map_Cost_NonLabor", resourceCulture);
            }
        }
        
        public static string Tab_Map_Cost_Total {
            get {
                return ResourceManager.GetString("Tab_Map_Cost_Total", resourceCulture);
            }
        }
        
        public static string Tab_Map_Hours {
            get {
                return ResourceManager.GetString("Tab_Map_Hours", resourceCulture);
            }
        }
        
        public static string Tab_Map_Percent {
            get {
                return ResourceManager.GetString("Tab_Map_Percent", resourceCulture);
            }
        }
        
        public static string Tab_Map_Percent_NonLabor {
            get {
                return ResourceManager.GetString("Tab_Map_Percent_NonLabor", resourceCulture);
            }
        }
        
        public static string Tab_Metric_HideZeroActs {
            get {
                return ResourceManager.GetString("Tab_Metric_HideZeroActs", resourceCulture);
            }
        }
        
        public static string Tab_Metrics {
            get {
                return ResourceManager.GetString("Tab_Metrics", resourceCulture);
            }
        }
        
        public static string Tab_Metrics_LLC {
            get {
                return ResourceManager.GetString("Tab_Metrics_LLC", resourceCulture);
            }
        }
        
        public static string Tab_Notes {
            get {
                return ResourceManager.GetString("Tab_Notes", resourceCulture);
            }
        }
        
        public static string Tabl_Header_DetailedActivity {
            get {
                return ResourceManager.GetString("Tabl_Header_DetailedActivity", resourceCulture);
            }
        }
        
        public static string Value_Default_ActAssignment_Percentage {
            get {
                return ResourceManager.GetString("Value_Default_ActAssignment_Percentage", resourceCulture);
            }
        }
        
        public static string Value_Default_Assignment_Percentage {
            get {
                return ResourceManager.GetString("Value_Default_Assignment_Percentage", resourceCulture);
            }
        }
        
        public static string WkBk_Cost_Labor {
            get {
                return ResourceManager.GetString("WkBk_Cost_Labor", resourceCulture);
            }
        }
        
        public static string WkBk_Cost_Non_Labor {
            get {
                return ResourceManager.GetString("WkBk_Cost_Non_Labor", resourceCulture);
            }
        }
        
        public static string WkBk_Cost_Total {
            get {
                return ResourceManager.GetString("WkBk_Cost_Total", resourceCulture);
            }
        }
        
        public static string WkBk_Hours {
            get {
                return ResourceManager.GetString("WkBk_Hours", resourceCulture);
            }
        }
        
        public static string WkBk_Percent_Labor {
            get {
                return ResourceManager.GetString("WkBk_Percent_Labor", resourceCulture);
            }
        }
        
        public static string WkBk_Percent_Non_Labor {
            get {
                return ResourceManager.GetString("WkBk_Percent_Non_Labor", resourceCulture);
            }
        }
        
        public static string WkBk_Wbs_FiscalYear {
            get {
                return ResourceManager.GetString("WkBk_Wbs_FiscalYear", resourceCulture);
            }
        }
        
        public static string WkBk_Wbs_FY_Dev {
            get {
                return ResourceManager.GetString("WkBk_Wbs_FY_Dev", resourceCulture);
            }
        }
        
        public static string WkBk_Wbs_FY_OnS {
            get {
                return ResourceManager.GetString("WkBk_Wbs_FY_OnS", resourceCulture);
            }
        }
        
        public static string WkBk_Wbs_FY_Prod {
            get {
                return ResourceManager.GetString("WkBk_Wbs_FY_Prod", resourceCulture);
            }
        }
        
        public static string WkBk_Wbs_Totals {
            get {
                return ResourceManager.GetString("WkBk_Wbs_Totals", resourceCulture);
            }
        }
    }
}

/*
 * Turns JSON command requests into calls on the planning API and returns string replies.
 * ProcessCommand splits each request into a command name and command data and hands it to one
 * handler. Grid readers follow one path: open or reuse the project through GetProjectFromFile,
 * build GridOptions for a named data engine, fetch a DataSet, and serialise its grids of (row,
 * column, value) tuples with JsonTools. Writers run the other way: they parse the full request
 * into a tuple grid and pass it to SetGrid or CreateDataSet. All handlers share one Application,
 * one open project with its path fields, and the last fetched DataSets, so commands that only read
 * tpProj need an earlier command that opened a project by name.
 */
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using TPMidShared;
using TruePlanningApi_16_4;
using GridOptions = TruePlanningApi_16_4.GridOptions;

namespace TPMidApp
{
    public partial class TPMid
    {
        /// <summary>
        /// The one Application shared by every handler. OpenProject, GetProjectFromFile,
        /// GetDataTypes, GetCalcDefData, GetDefaultCountryEscNames and Bootstrap create it when it
        /// is null, and CreateProject replaces it. CloseProject and CloseApplication set it back to
        /// null. A handler that only reads tpApp, without creating it, throws a null reference if
        /// none of these has run; the throw is caught and answered with an Error reply.
        /// </summary>
        private TruePlanningApi_16_4.Application tpApp = null;
        /// <summary>
        /// Login session on the "(local)" connection. Only GetProject creates it; CloseProject logs
        /// it out and sets it to null.
        /// </summary>
        private TruePlanningApi_16_4.Session tpSes = null;
        /// <summary>
        /// The project every handler works on. OpenProject, GetProjectFromFile, GetProject and
        /// CreateProject set it, and CloseProject clears it. Handlers that read tpProj.Id without
        /// opening a project by name depend on an earlier command having set it.
        /// </summary>
        private TruePlanningApi_16_4.Project tpProj = null;
        /// <summary>
        /// Holds the DataSet from whichever handler assigned it last; each fetch or create
        /// overwrites it. CloseProject clears its data before closing the project, then drops the
        /// reference.
        /// </summary>
        private TruePlanningApi_16_4.DataSet tpInpDS = null;
        /// <summary>
        /// Separate holder for the metric readers and GetAllAttributeHeaders, so their DataSet does
        /// not replace tpInpDS. CloseProject clears and drops it in the same way as tpInpDS.
        /// </summary>
        private TruePlanningApi_16_4.DataSet tpMetDS = null;
        /// <summary>
        /// Holder for the findings-engine DataSet. Each findings read clears its data once the JSON
        /// is built, unless it returns early with an empty DataSet.
        /// </summary>
        private TruePlanningApi_16_4.DataSet tpFindingSheetDS = null;
        /// <summary>
        /// True from a successful open or create until CloseProject runs. The writers test it
        /// before touching tpProj. GetProjectFromFile and OpenProject test it together with tpProj
        /// to decide whether a project is held that must be reused or closed.
        /// </summary>
        private bool ProjectOpen = false;
        /// <summary>
        /// Set to true by each handler once it holds a DataSet, and reset to false by CloseProject.
        /// </summary>
        private bool DataSetAvailable = false;
        // After any successful SaveAs then projFileName or projPath must be set
        private string projFileName = null;
        /// <summary>
        /// Directory part of the last path opened, created or saved; for example "C:\Work\Plan.tpp"
        /// gives "C:\Work". SaveProject and SaveAsProject refuse to run while this field or
        /// projFileName is null or empty.
        /// </summary>
        private string projPath = null;
        // ONLY valid after the first SaveAs, or ProjectOpen is successful!
        private string projName = null;
        /// <summary>
        /// Receives every message built by LogMsg. With no subscriber the messages are simply
        /// dropped.
        /// </summary>
        public event EventHandler<TPMidMsg_EventArgs> LogMsgEvent;
        /// <summary>
        /// Starts with no project and no DataSet. The Application is not created until a handler or
        /// Bootstrap needs it.
        /// </summary>
        public TPMid()
        {
            ProjectOpen = false;
            DataSetAvailable = false;
        }
        /// <summary>
        /// Runs when the object is collected and shuts the Application down through
        /// CloseApplication. It does not close the project first.
        /// </summary>
        ~TPMid()
        {
            LogMsg("~TPMid");
            CloseApplication();
        }

        /// <summary>
        /// Routes one request to its handler and always returns a string. Handlers that parse tuple
        /// values out of the request JSON, such as the update, create and calculator-grid commands,
        /// receive the whole request; the others receive only the command data part. An exception a
        /// handler does not catch itself is logged here and turned into an Error reply.
        /// </summary>
        public string ProcessCommand(string data)
        {
            string result = string.Empty;
            string command = string.Empty;
            try
            {
                // With one part returned the command data stays empty. With no parts the command
                // also stays empty and falls through to the default case.
                List<string> parts = JsonTools.ProcessForCmdAndCmdData(data);
                string cmdData = string.Empty;
                if (parts.Count() > 0)
                {
                    command = parts.First();
                }
                if (parts.Count() > 1)
                {
                    // Only the second part is forwarded as command data; any further parts
                    // returned by the splitter are not used here.
                    cmdData = parts[1];
                }

                // Command names are matched exactly, including letter case. Some names carry a
                // "Cmd" prefix and some do not, so a new entry must use the exact name the client
                // sends.
                switch (command)
                {
                    case "OpenProject":
                        result = OpenProject(cmdData);
                        break;
                    case "IsProjectResultDirty":
                        result = this.IsProjectResultDirty(cmdData);
                        break;
                    case "GetFindingSheetData":
                        result = GetFindingSheetData(cmdData);
                        break;
                    case "GetFindingSheetDataHeader":
                        result = GetFindingSheetDataHeader(cmdData);
                        break;
                    case "GetInputData":
                        result = GetInputData(cmdData);
                        break;
                    case "GetInputSubset":
                        result = GetInputSubset(cmdData);
                        break;

                    case "UpdateProject":
                        // The whole request is passed because UpdateProject extracts the command
                        // data itself and also parses the tuple grid from the same text.
                        result = UpdateProject(data);
                        break;
                    case "UpdateProjectTemporals":
                        result = UpdateProjectTemporals(data);
                        break;
                    case "GetAllInputHeaders":
                        result = GetAllInputHeaders(cmdData);
                        break;
                    case "CmdGetMCOptimizerData":
                        result = GetMCOptimizerData(cmdData);
                        break;
                    case "CmdGetInputDiff":
                        result = GetInputDiff(cmdData);
                        break;
                    case "CmdGetCOInputDefinitionData":
                        result = GetCOInputDefinitionData(cmdData);
                        break;
                    case "CmdGetCOOutputDefinitionData":
                        result = GetCOOutputDefinitionData(cmdData);
                        break;
                    case "CmdGetCostObjects":
                        result = GetCostObjects(cmdData);
                        break;
                    case "CmdGetProjectVersionStatus":
                        result = GetProjectVersionStatus(cmdData);
                        break;
                    case "CmdGetDataUnitConversions":
                        result = GetDataUnitConversions(cmdData);
                        break;
                    case "CmdGetVisibleCalcInfo":
                        result = GetVisibleCalcInfo(cmdData);
                        break;
                    case "CmdGetSelectionLists":
                        result = GetSelectionLists(cmdData);
                        break;
                    case "CmdGetDataTypes":
                        result = GetDataTypes(cmdData);
                        break;
                    case "CmdGetGlobalCVFactors":
                        result = GetGlobalCVFactors(cmdData);
                        break;
                    case "CmdGetGlobalEscalations":
                        result = GetGlobalEscalations(cmdData);
                        break;
                    case "CmdValidateSheetIDs":
                        result = ValidateSheetIDs();
                        break;
                    case "CmdGetInputSets":
                        // The command names and method names differ here: CmdGetInputSets maps to
                        // GetInputViews and CmdGetInputSetData to GetInputViewsData.
                        result = GetInputViews(cmdData);
                        break;
                    case "CmdGetInputSetData":
                        result = GetInputViewsData(cmdData);
                        break;
                    case "CmdGetFilterNames":
                        result = GetFilterNames(cmdData);
                        break;
                    case "SaveProject":
                        // SaveProject takes no argument and saves whatever project tpProj holds,
                        // using the stored path fields.
                        result = SaveProject();
                        break;
                    case "GetAllMetricHeaders":
                        result = GetAllMetricHeaders(cmdData);
                        break;
                    case "GetMetricData":
                        result = GetMetricData(cmdData);
                        break;
                    case "GetMetricSubset":
                        result = GetMetricSubset(cmdData);
                        break;
                    case "CmdGetWorksheetSetData":
                        result = GetWorksheetSetData(cmdData);
                        break;
                    case "CmdUpdateWorksheetSetData":
                        result = UpdateWorksheetSetData(data);
                        break;
                    case "CmdGetAttributeData":
                        result = GetAttributeData(cmdData);
                        break;
                    case "CmdGetAttributeDataNoHeaders":
                        result = GetAttributeDataNoHeaders(cmdData);
                        break;
                    case "CmdGetAllAttributeHeaders":
                        result = GetAllAttributeHeaders(cmdData);
                        break;
                    case "CmdUpdateAttributeData":
                        result = UpdateAttributeData(data);
                        break;
                    case "CalculateProject":
                        result = CalculateProject(cmdData);
                        break;
                    case "CreateProject":
                        result = this.CreateProject(data);
                        break;
                    case "CmdGetAllNoteHeaders":
                        result = GetAllNoteHeaders(cmdData);
                        break;
                    case "CmdGetNotesData":
                        result = GetNoteData(cmdData);
                        break;
                    case "CmdUpdateNoteData":
                        result = UpdateNoteData(data);
                        break;
                    case "CmdSaveAsProject":
                        // Only the new target path is passed, taken from the command data.
                        result = this.SaveAsProject(cmdData);
                        break;
                    case "CmdGetActResData":
                        result = GetActResData(cmdData);
                        break;
                    case "CmdGetActResDataSubset":
                        result = GetActResDataSubset(cmdData);
                        break;
                    case "CmdSetActResDataSubSet":
                        // This command is handled by SetActivityDates, which writes the grid back
                        // rather than reading a subset.
                        result = SetActivityDates(data);
                        break;
                    case "CmdGetActivityData":
                        result = GetActivityData(cmdData);
                        break;
                    case "CmdGetResourceData":
                        result = GetResourceData(cmdData);
                        break;
                    case "CmdGetCalcDefData":
                        result = GetCalcDefData();
                        break;
                    case "CmdGetCalcInputDefinitionData":
                        result = this.GetCalculatorInputDefinitionData(cmdData);
                        break;
                    case "CmdGetCalculatorInputData":
                        // The calculator grid handlers receive the whole request because each one
                        // calls ProcessForCmdAndCmdData again to get its own command data.
                        result = GetCalculatorInputData(data);
                        break;
                    case "CmdGetCalculatorInputUnitsData":
                        result = GetCalculatorInputUnitsData(data);
                        break;
                    case "CmdGetCalculatorOutputData":
                        result = GetCalculatorOutputData(data);
                        break;
                    case "CmdGetCalculatorOutputUnitsData":
                        result = GetCalculatorOutputUnitsData(data);
                        break;
                    case "CmdUpdateCalculatorData":
                        result = UpdateCalculatorData(data);
                        break;
                    case "CmdUpdateCalculatorUnitsData":
                        result = UpdateCalculatorUnitsData(data);
                        break;
                    case "CmdGetPivotData":
                        result = GetPivotData(cmdData);
                        break;
                    case "CmdGetEscData":
                        result = GetEscalationData(cmdData);
                        break;
                    case "Bootstrap":
                        // Bootstrap returns nothing, so this command is answered with an empty
                        // string.
                        this.Bootstrap();
                        break;
                    case "CmdUpdateEscData":
                        result = UpdateEscData(data);
                        break;
                    case "CmdUpdateActivityData":
                        result = UpdateActivityData(data);
                        break;
                    case "CmdUpdateResourceData":
                        result = UpdateResourceData(data);
                        break;
                    case "CmdUpdateGlobalEsc":
                        result = UpdateGlobalEscData(data);
                        break;
                    case "CmdUpdateCalibrationData":
                        result = UpdateCalibrationData(data);
                        break;
                    case "CmdRunCalibrations":
                        result = RunCalibrations(data);
                        break;
                    case "CmdAddNewEsc":
                        result = AddNewEsc(data);
                        break;
                    case "CmdAddGlobalEsc":
                        result = AddGlobalEsc(data);
                        break;
                    case "CmdRemoveGlobalEsc":
                        // The whole command data is used as the escalation name.
                        result = RemoveGlobalEscalation(cmdData);
                        break;
                    case "CmdAddNewWorksheetSet":
                        result = AddNewWorksheetSet(cmdData);
                        break;
                    case "CmdGetDefaultCountryEscNames":
                        result = this.GetDefaultCountryEscNames(cmdData);
                        break;
                    case "CmdSetDefaultCountryEscNames":
                        result = SetDefaultCountryEscNames(cmdData);
                        break;
                    case "CmdGetProjectPropertyData":
                        result = this.GetProjectProperties(cmdData);
                        break;
                    case "CmdUpdateProjectPropertyData":
                        result = this.UpdateProjectPropertyData(data);
                        break;
                    case "CmdGetUncertaintyData":
                        result = GetUncertaintyData(cmdData);
                        break;
                    case "CmdUpdateUncertaintyData":
                        result = UpdateUncertaintyData(data);
                        break;
                    case "CmdGetInputSubsetUnits":
                        result = this.GetInputSubsetUnits(cmdData);
                        break;
                    case "CmdGetMetricSubsetUnits":
                        result = this.GetMetricSubsetUnits(cmdData);
                        break;
                    case "CmdUpdateInputUnitData":
                        result = this.UpdateInputUnits(data);
                        break;
                    case "CmdGetWizardData":
                        result = GetWizardData(cmdData);
                        break;
                    case "CmdUpdateWizardData":
                        result = UpdateWizardData(data);
                        break;
                    case "CmdGetReport":
                        result = GetReport(cmdData);
                        break;
                    case "CmdGetReportNames":
                        result = GetReportNames();
                        break;
                    default:
                        // An unknown or missing command echoes the entire request inside the Error
                        // reply.
                        result = JsonTools.GenerateSimpleJsonCmdString("Error", string.Format("Invalid or no command supplied: {0}", data));
                        break;
                }
            }
            catch (Exception ex)
            {
                // Catches what handlers let through. This includes the checks that
                // GetInputViewsData and GetUncertaintyData make before their own try blocks, the
                // unguarded bodies of UpdateProjectPropertyData and SetDefaultCountryEscNames, and
                // the JSON parsing in AddGlobalEsc.
                LogMsg(string.Format("ProcessCommand - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Returns the full text of a sample file at a fixed local path. No command in
        /// ProcessCommand reaches it, and StreamReader throws if the file does not exist.
        /// </summary>
        public string GetProjectDataFromFile()
        {
            if (DataSetAvailable)
            {
                DataSetAvailable = true;
            }

            string jsonData = string.Empty;

            using (StreamReader sr = new StreamReader(@"c:\a\jsonSample.txt"))
            {
                jsonData = sr.ReadToEnd();
            }

            return jsonData;
        }

        /// <summary>
        /// Public hook that only writes a start marker through LogMsg.
        /// </summary>
        public void LogStartOfClass()
        {
            LogMsg("LogStartOfClass Started");
        }

        /// <summary>
        /// Opens the project file named by pName and records its path fields. It returns an empty
        /// string on success, plain text for an empty name, or an Error reply. Unlike
        /// GetProjectFromFile it does not reuse a held project: an open project is closed first,
        /// even when it is the same file, and is then opened again.
        /// </summary>
        private string OpenProject(string pName)
        {
            string result = string.Empty;
            try
            {
                LogMsg("OpenProject - Getting project");
                // Every ';' is removed, so "C:\Work\Plan.tpp;" becomes "C:\Work\Plan.tpp". A name
                // made only of ';' characters then counts as empty.
                pName = pName.Replace(";", "");

                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                // CloseProject also sets tpApp to null, so after a close the next check always
                // creates a new Application.
                if (tpProj != null && ProjectOpen == true)
                {
                    // We just have to close the project, since this is either a new project or a diff one
                    this.CloseProject();
                }

                if (tpApp == null)
                {
                    tpApp = new TruePlanningApi_16_4.Application();
                }

                // After the close above, tpProj is null, so the file is opened in this branch.
                if (tpProj == null)
                {
                    LogMsg(string.Format("OpenProject - Project {0} found, about to open", pName));
                    tpProj = tpApp.OpenProject(pName);
                    ProjectOpen = true;
                    LogMsg(string.Format("OpenProject - Project {0} open", pName));
                    projName = pName;
                    // Example: "C:\Work\Plan.tpp" gives projPath "C:\Work" and projFileName
                    // "Plan". projName keeps the full path, which SaveProject later passes to
                    // File.Exists.
                    projPath = Path.GetDirectoryName(pName);
                    projFileName = Path.GetFileNameWithoutExtension(pName);
                }

                LogMsg("OpenProject - Complete");
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("OpenProject - Error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Answers the bare text "true" or "false", not JSON, from the project's
        /// IsProjectResultDirty flag after opening or reusing pName. Errors still come back as an
        /// Error reply.
        /// </summary>
        private string IsProjectResultDirty(string pName)
        {
            bool isDirty = false;
            string result = "false";
            try
            {
                LogMsg("IsProjectResultDirty - Start");

                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                // GetProjectFromFile logs and swallows its own failures and can return null. In
                // that case the flag is not read and the reply stays "false".
                this.tpProj = this.GetProjectFromFile(pName);
                if (this.tpProj != null)
                {
                    bool isDirtyDryRun = tpProj.IsProjectResultDirty;
                    isDirty = isDirtyDryRun;
                }

                if (isDirty)
                {
                    result = "true";
                }

                LogMsg("IsProjectResultDirty - Complete");
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("IsProjectResultDirty - Error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }


        /// <summary>
        /// Expects data in the form "projectPath;flag"; for example "C:\Work\Plan.tpp;true" passes
        /// "true" as IncludeActResMultipliers. Without a ';', IndexOf returns -1 and Substring(0,
        /// -1) throws, giving an Error reply. The result is the findings grid 0 as sparse-grid
        /// JSON, or an empty string when the engine returns no grids.
        /// </summary>
        private string GetFindingSheetData(string data)
        {
            string result = string.Empty;
            try
            {
                int target = data.IndexOf(";");
                string pName = data.Substring(0, target);
                string includeMultipliers = data.Substring(target + 1);

                LogMsg("GetFindingSheetData - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                // A failed open is only logged inside GetProjectFromFile. The tpProj.Id read below
                // then throws and this method's catch block answers with an Error reply.
                tpProj = GetProjectFromFile(pName);

                LogMsg("GetFindingSheetData - Getting DataSet");
                string engine = "CProjectToFindingsDataEngine";
                // Feature values are set on the options before tpApp.GetGridOptions is called with
                // them. The grid readers here use the same order before GetDataSet.
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("IncludeActResMultipliers", includeMultipliers);
                tpApp.GetGridOptions(gridopts);
                tpFindingSheetDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetFindingSheetData - Processing Data");
                // A DataSet with no grids is answered with an empty string. The early return skips
                // ClearData, so the data stays held until the next fetch or CloseProject.
                if (tpFindingSheetDS.GetDataGridCount() < 1)
                {
                    //  sheet didn't calc - aka go bang
                    return string.Empty; // early out
                }

                object[,] dataRowDesc = (object[,])tpFindingSheetDS.GetRowDescriptor(0);
                object[,] dataGrid = (object[,])tpFindingSheetDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                // The tuple count is the first dimension of grid 0, and the row count is the
                // length of grid 0's row descriptor. Both come from the same grid index.
                result = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, dataGrid, dataRowCnt, dataRowDesc.GetLength(0));

                LogMsg("GetFindingSheetData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpFindingSheetDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetFindingSheetData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Uses the same request format and engine setup as GetFindingSheetData but returns only
        /// the column descriptors of grid 0 as header JSON. Headers and data therefore come from
        /// two calls that each build their own DataSet.
        /// </summary>
        private string GetFindingSheetDataHeader(string data)
        {
            string result = string.Empty;
            try
            {
                int target = data.IndexOf(";");
                string pName = data.Substring(0, target);
                string includeMultipliers = data.Substring(target + 1);

                LogMsg("GetFindingSheetDataHeader - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                this.tpProj = this.GetProjectFromFile(pName);

                LogMsg("GetFindingSheetDataHeader - Getting DataSet");
                string engine = "CProjectToFindingsDataEngine";
                GridOptions gridopts = this.tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("IncludeActResMultipliers", includeMultipliers);
                tpApp.GetGridOptions(gridopts);

                tpFindingSheetDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetFindingSheetDataHeader - Processing Data");
                if (tpFindingSheetDS.GetDataGridCount() < 1)
                {
                    //did not calc - BANG
                    return string.Empty; // early out
                }

                object[,] columnHeader = (object[,])tpFindingSheetDS.GetColumnDescriptor(0);
                // The descriptor's first dimension is passed to GetJsonForHeaders as the number of
                // headers.
                int colHeaderCnt = columnHeader.GetLength(0);
                result = JsonTools.GetJsonForHeaders("NoCommand", string.Empty, columnHeader, colHeaderCnt);

                LogMsg("GetFindingSheetDataHeader - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpFindingSheetDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetFindingSheetDataHeader - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the unformatted Custom Units data for the open project, which is converted to
        /// live json data and returned as a sparse grid of data 
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string GetInputData(string pName)
        {
            // Builds two replies: result from the value grid 0 and resultUnits from the units grid
            // 1, returned joined in that order. On an error, result becomes the Error reply and
            // resultUnits is appended as it stands; it is empty unless the error came after it was
            // built.
            string result = string.Empty;
            string resultUnits = string.Empty;
            try
            {
                LogMsg("GetInputData - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetInputData - Getting DataSet");
                // The code reads grids 0 and 1 from this engine's DataSet, values first and units
                // second. If there is only one grid, GetRowDescriptor(1) throws and the reply
                // becomes an Error.
                string engine = "CProjectElementInputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetInputData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 ) 
                {
                    return string.Empty; // early out
                }

                // Row descriptors are read only for their lengths, which give the row counts
                // handed to JsonTools.
                object[,] inpRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] inpRowDescUnits = (object[,])tpInpDS.GetRowDescriptor(1);
                object[,] inpColDescUnits = (object[,])tpInpDS.GetColumnDescriptor(1);

                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                object[,] dataGridUnits = (object[,])tpInpDS.GetGrid(1);

                // Tuple counts are taken separately from each grid's first dimension.
                int inpRowCnt = dataGrid.GetLength(0);
                int inpRowCntUnits = dataGridUnits.GetLength(0);

                //why?? Well the deceptive reason is "its the standard" but the sensible reason is that we 
                //don't want to have to recreate this functionality, since there is no difference between
                //numbers and strings, and the json understands the difference, we don't want to recreate
                //that when we produce our build our collection of Live objects. Okay, sounds convoluted, but
                //it means we make changes in one place only - this function for all number formatting.
                ConvertToStrings(ref dataGrid);

                // Only the value grid has its array cells flattened. The units grid goes out
                // unchanged, together with its column descriptors, through the WithHeaders
                // variant.
                result = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, dataGrid, inpRowCnt, inpRowDesc.GetLength(0));
                resultUnits = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGridUnits, inpRowCntUnits, inpRowDescUnits.GetLength(0), inpColDescUnits);

                LogMsg("GetInputData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearDataButKeepThisGrid("SelectionListId");
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetInputData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result + resultUnits;
        }



        /// <summary>
        /// Returns the Monte Carlo Optimzer Data for the project/CO being used for MC Ranking
        /// Step 1 - trip MCOptimizer in project to accept it's being used by a CO
        /// Step 2 - get data for display on the Java side
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetMCOptimizerData(string data)
        {
            // Expects "projectPath;costObjectName", for example "C:\Work\Plan.tpp;CO1". The cost
            // object name is sent to the engine as "Cost Object User Name". Returns grid 0 with
            // column headers, with array cells flattened by ConvertToStrings.
            string result = string.Empty;
            try
            {
                LogMsg("GetMCOptimizerData - Getting project");

                int target = data.IndexOf(";");
                string pName = data.Substring(0, target);
                // The cost object name is everything after the first ';', so it may itself contain
                // ';'.
                string coName = data.Substring(target + 1);
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetMCOptimizerData - Getting DataSet");
                //engine = CProjectElementMCOptimizerDataEngine
                string engine = "CProjectElementMCOptimizerDataEngine";

                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("Cost Object User Name", coName);
                tpApp.GetGridOptions(gridopts);

                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetMCOptimizerData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    return string.Empty; // early out
                }

                object[,] mcRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] mcGrid = (object[,])tpInpDS.GetGrid(0);
                object[,] mcColDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                int mcRowCnt = mcGrid.GetLength(0);

                //why?? Well the deceptive reason is "its the standard" but the sensible reason is that we 
                //don't want to have to recreate this functionality, since there is no difference between
                //numbers and strings, and the json understands the difference, we don't want to recreate
                //that when we produce our build our collection of Live objects. Okay, sounds convoluted, but
                //it means we make changes in one place only - this function for all number formatting.
                ConvertToStrings(ref mcGrid);

                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, mcGrid, mcRowCnt, mcRowDesc.GetLength(0), mcColDesc);

                LogMsg("GetMCOptimizerData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetMCOptimizerData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }


        /// <summary>
        /// Gets the Cost object Diff for the intpu project
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string GetInputDiff(string pName)
        {
            // Takes only a project path and returns grid 0 of the diff engine without column
            // headers. Like GetInputData, it clears the DataSet with
            // ClearDataButKeepThisGrid("SelectionListId").
            string result = string.Empty;
            try
            {
                LogMsg("GetInputDiff - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetInputDiff - Getting DataSet");
                string engine = "CProjectElementInputDiffDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetInputDiff - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] inpRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int inpRowCnt = dataGrid.GetLength(0);

                //why?? Well the deceptive reason is "its the standard" but the sensible reason is that we 
                //don't want to have to recreate this functionality, since there is no difference between
                //numbers and strings, and the json understands the difference, we don't want to recreate
                //that when we produce our build our collection of Live objects. Okay, sounds convoluted, but
                //it means we make changes in one place only - this function for all number formatting.
                ConvertToStrings(ref dataGrid);

                result = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, dataGrid, inpRowCnt, inpRowDesc.GetLength(0));

                LogMsg("GetInputDiff - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearDataButKeepThisGrid("SelectionListId");
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetInputDiff - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the unformatted Custom Units data for the open project, which is converted to
        /// live json data and returned as a sparse grid of data 
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetInputSubset(string data)
        {
            // Expects "projectPath;columnList" and returns the value grid and units grid for those
            // columns, joined. The path is everything before the first ';' and the column list is
            // everything after it, so a column list containing ';' is passed through whole.
            string result = string.Empty;
            string resultUnits = string.Empty;
            try
            {
                LogMsg("GetInputSubset - Getting project");
                int target = data.IndexOf(";");
                string columnList = data.Substring(target + 1);
                string pName = data.Substring(0, target);
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetInputSubset - setup header subset");
                string engine = "CProjectElementInputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                // Each method here that sets ColumnInfo does so after GetGridOptions and just
                // before GetDataSet or SetGrid.
                gridopts.SetFeatureList("ColumnInfo", columnList);

                LogMsg("GetInputSubset - Getting DataSet");
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetInputSubset - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    // An empty DataSet returns before any clearing, so its data stays in tpInpDS
                    // until the next fetch or CloseProject.
                    return string.Empty; // early out
                }

                object[,] inpRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] inpRowDescUnit = (object[,])tpInpDS.GetRowDescriptor(1);
                object[,] inpColDescUnit = (object[,])tpInpDS.GetColumnDescriptor(1);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                object[,] dataGridUnits = (object[,])tpInpDS.GetGrid(1);
                int inpRowCnt = dataGrid.GetLength(0);
                int inpRowCntUnit = dataGridUnits.GetLength(0);

                //why?? Well the deceptive reason is "its the standard" but the sensible reason is that we 
                //don't want to have to recreate this functionality, since there is no difference between
                //numbers and strings, and the json understands the difference, we don't want to recreate
                //that when we produce our build our collection of Live objects. Okay, sounds convoluted, but
                //it means we make changes in one place only - this function for all number formatting.
                ConvertToStringsDecimalSafe(ref dataGrid);

                // Unlike GetInputData, this path uses ConvertToStringsDecimalSafe, so array
                // elements arrive quoted: {-0.55, 3} becomes ["-0.55","3"] rather than [-0.55,3].
                result = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, dataGrid, inpRowCnt, inpRowDesc.GetLength(0));
                resultUnits = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGridUnits, inpRowCntUnit, inpRowDescUnit.GetLength(0), inpColDescUnit);
             
                LogMsg("GetInputSubset - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearDataButKeepThisGrid("SelectionListId");
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetInputSubset - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result + resultUnits;
        }

        /// <summary>
        /// Gets the Cost Object Input Definition Grid data uses the json for the columnlist for the project
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetCOInputDefinitionData(string data)
        {
            // Reads an engine that takes no project token, so no project is opened. Only the text
            // after the first ';' is used, as the column list. With no ';' the whole string is
            // used, because IndexOf gives -1 and Substring(0) returns all of it. tpApp must
            // already exist.
            string result = string.Empty;
            try
            {
                int target = data.IndexOf(";");
                string columnList = data.Substring(target + 1);

                LogMsg("GetCOInputDefinitionData - Getting DataSet");
                string engine = "CCostObjectInputDefinitionView";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("LicensedOnly", "true");
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnList);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetCOInputDefinitionData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] colDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc);

                LogMsg("GetCOInputDefinitionData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetCOInputDefinitionData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }


        /// <summary>
        /// Gets the Cost Object Definition Grid data uses the json for the columnlist for the project
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetCOOutputDefinitionData(string data)
        {
            // Same shape as GetCOInputDefinitionData but with the output-definition engine: no
            // project, column list after the first ';', and grid 0 returned with its column
            // headers.
            string result = string.Empty;
            try
            {
                int target = data.IndexOf(";");
                string columnList = data.Substring(target + 1);

                LogMsg("GetCOOutputDefinitionData - Getting DataSet");
                string engine = "CCostObjectOutputDefinitionView";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("LicensedOnly", "true");
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnList);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetCOOutputDefinitionData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] codRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] codColDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, codRowDesc.GetLength(0), codColDesc);

                LogMsg("GetCOOutputDefinitionData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetCOOutputDefinitionData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the Cost Object Data for the project according to the provided columnlist
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetCostObjects(string data)
        {
            // Lists cost object definitions through the list engine with IncludeSystemFolder set
            // to "true". No project is opened, and the column list is the text after the first
            // ';'.
            string result = string.Empty;
            try
            {
                int target = data.IndexOf(";");
                string columnList = data.Substring(target + 1);

                LogMsg("GetCostObjects - Getting DataSet");
                string engine = "CCostObjectDefinitionListEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("IncludeSystemFolder", "true");
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnList);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetCostObjects - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    return string.Empty; // early out
                }

                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] colDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc);

                LogMsg("GetCostObjects - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetCostObjects - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }


        /// <summary>
        /// Gets the Project Version Status of the project being supplied
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        private string GetProjectVersionStatus(string path)
        {
            // Passes the raw path to the project-info engine as ProjectPath instead of opening the
            // project, so the held project and path fields are left untouched. tpApp must already
            // exist.
            string result = string.Empty;
            try
            {
                LogMsg("GetCostObjects - Getting DataSet");
                string engine = "CProjectInfoDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectPath", path);
                tpApp.GetGridOptions(gridopts);
              
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetProjectVersionStatus - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] modRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] modColDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, modRowDesc.GetLength(0), modColDesc);

                LogMsg("GetProjectVersionStatus - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetProjectVersionStatus - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }


        /// <summary>
        /// Gets the Monte Carlo Optimize Metric data for the input project (and fingers crossed 'only' the input project!)
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string GetMetricData(string pName)
        {
            // Returns grid 0 of the metric engine for pName as sparse-grid JSON without headers.
            // The DataSet is stored in tpMetDS rather than tpInpDS.
            string result = string.Empty;
            try
            {
                LogMsg("GetMetricData - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetMetricData - Getting DataSet");
                string engine = "CProjectElementMetricDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                tpMetDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetMetricData - Processing Data");
                if (tpMetDS.GetDataGridCount() < 1)
                {
                    return string.Empty; // early out
                }

                object[,] metRowDesc = (object[,])tpMetDS.GetRowDescriptor(0);
                object[,] metGrid = (object[,])tpMetDS.GetGrid(0);
                int metRowCnt = metGrid.GetLength(0);
                // Metric cells are serialised as they are; no ConvertToStrings step is applied,
                // unlike the input readers.
                result = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, metGrid, metRowCnt, metRowDesc.GetLength(0));

                LogMsg("GetMetricData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpMetDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetMetricData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the Monte Carlo Optimize Metric subset data for the input project (and fingers crossed 'only' the input project!)
        /// The subset is defined by the column name json array format input data
        /// Note: Also assumes the first pName; section of the input data is present - and is used to check the project 
        /// is already open or if we need to open it before retrieving the data subset
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetMetricSubset(string data)
        {
            // Expects "projectPath;columnList", opens or reuses the project, and returns only the
            // requested metric columns from grid 0, without headers.
            string result = string.Empty;
            try
            {
                LogMsg("GetMetricSubset - Getting project");
                int target = data.IndexOf(";");
                string columnList = data.Substring(target + 1);
                string pName = data.Substring(0, target);
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetMetricSubset - setup header subset");
                string engine = "CProjectElementMetricDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnList);

                LogMsg("GetMetricSubset - Getting DataSet");
                tpMetDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetMetricSubset - Processing Data");
                if (tpMetDS.GetDataGridCount() < 1)
                {
                    return string.Empty; // early out
                }

                object[,] metRowDesc = (object[,])tpMetDS.GetRowDescriptor(0);
                object[,] metGrid = (object[,])tpMetDS.GetGrid(0);
                int metRowCnt = metGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, metGrid, metRowCnt, metRowDesc.GetLength(0));

                LogMsg("GetMetricSubset - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpMetDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetMetricSubset - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// GetDataUnitConversions
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetDataUnitConversions(string data)
        {
            // Reads unit conversions from an engine that takes no project token. The column list
            // after the first ';' is the only input used.
            string result = string.Empty;
            try
            {
                int target = data.IndexOf(";");
                string jsonHeaders = data.Substring(target + 1);
                LogMsg("GetDataUnitConversions - Getting DataSet");
                string engine = "CDataUnitConversionView";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", jsonHeaders);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetDataUnitConversions - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] colDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc);

                LogMsg("GetDataUnitConversions - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetDataUnitConversions - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }



        /// <summary>
        /// Gets the list of acceptable dma values for the main input contexts
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetSelectionLists(string data)
        {
            // Returns the selection-list grid with column headers. The options carry no
            // ProjectToken, and the column list is the text after the first ';'.
            string result = string.Empty;
            try
            {
                int target = data.IndexOf(";");
                string columnList = data.Substring(target + 1);
                LogMsg("GetSelectionLists - Getting DataSet");
     
                string engine = "CSelectionGridViewBuilder";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnList);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetSelectionLists - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    return string.Empty; // early out
                }

                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] colDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc);

                LogMsg("GetSelectionLists - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetSelectionLists - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the list of data types for this version of TP
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetDataTypes(string data)
        {
            // Creates the Application when none exists, so, like GetCalcDefData, it can run before
            // any project has been opened.
            string result = string.Empty;
            try
            {
                if (tpApp == null)
                {
                    tpApp = new TruePlanningApi_16_4.Application();
                }
                int target = data.IndexOf(";");
                string columnList = data.Substring(target + 1);
                LogMsg("GetDataTypes - Getting DataSet");
                string engine = "CDataTypeView";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnList);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetDataTypes - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    return string.Empty; // early out
                }

                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] colDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc);

                LogMsg("GetDataTypes - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetDataTypes - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the list of Cost Volatility factors present in the current installation of TP
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetGlobalCVFactors(string data)
        {
            // Reads the global factor grid for the columns after the first ';'. No project is
            // needed, but tpApp must already exist.
            string result = string.Empty;
            try
            {
                int target = data.IndexOf(";");
                string columnList = data.Substring(target + 1);
                LogMsg("GetGlobalCVFactors - Getting DataSet");
                string engine = "CGlobalCVFactorView";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnList);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetGlobalCVFactors - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] colDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc);

                LogMsg("GetGlobalCVFactors - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetGlobalCVFactors - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the list of Global Escalations for the current installation of TP
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetGlobalEscalations(string data)
        {
            // Reads the global escalation grid for the columns after the first ';'. No project
            // token is set, and tpApp must already exist.
            string result = string.Empty;
            try
            {
                int target = data.IndexOf(";");
                string columnList = data.Substring(target + 1);
                LogMsg("GetGlobalEscalations - Getting DataSet");
                string engine = "CGlobalEscalationView";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnList);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetGlobalEscalations - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] colDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc);

                LogMsg("GetGlobalEscalations - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetGlobalEscalations - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }


        /// <summary>
        /// Gets the notes activity for the open project
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string GetNoteData(string pName)
        {
            // Returns grid 0 of the notes engine for pName without headers. GetAllNoteHeaders
            // fetches the matching column headers in a separate call.
            string result = string.Empty;
            try
            {
                LogMsg("GetNoteData - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetNoteData - Getting DataSet");
                //engine = CProjectElementNotesViewEngine
                string engine = "CProjectElementNotesViewEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetNoteData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] notRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] notGrid = (object[,])tpInpDS.GetGrid(0);
                int notRowCnt = notGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, notGrid, notRowCnt, notRowDesc.GetLength(0));

                LogMsg("GetNoteData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetNoteData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Updates Underlying GridName (i.e. the base MaxAppsLogic Data Class/Engine) with the values from Json
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateProject(string data)
        {
            // Writes client values back into the input engine's grid 0. The request is parsed
            // twice: here for "projectPath;columnList", and by JsonTools for the tuple count and
            // grid. The path part is split off, but the options are bound to the project already
            // in tpProj, so the target project must be open beforehand.
            string result = string.Empty;
            try
            {
                LogMsg("UpdateProject - Start");
                // The open check tests only the flag. The name in the request is never compared
                // with the project that is open.
                if (!this.ProjectOpen)
                {
                    throw new Exception("Project Not open");
                }

                LogMsg("UpdateProject - Getting input list from Json");
                List<string> parts = JsonTools.ProcessForCmdAndCmdData(data);
                string cmdData = string.Empty;
                string cmd = string.Empty;
                if (parts.Count() > 0)
                {
                    cmd = parts.First();
                }
                if (parts.Count() > 1)
                {
                    cmdData = parts[1];
                }

                // With no ';' in the command data, IndexOf gives -1, columnList becomes the whole
                // string, and the following Substring(0, -1) throws, ending in an Error reply.
                int target = cmdData.IndexOf(";");
                string columnList = cmdData.Substring(target + 1);
                string pName = cmdData.Substring(0, target);
                LogMsg("UdateProject - setup header subset");
                
                string engine = "CProjectElementInputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                // tpProj.Id binds the write to whichever project is open, whatever path the
                // request names.
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnList);

                LogMsg("UpdateProject - Getting TP Dataset");
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("UpdateProject - Getting RowCnt from JSON data");
                // The tuple count and the grid are both read from the whole request. The count is
                // passed to GetGridFromJson with it.
                int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("UpdateProject - {0} tuples", dataRowCnt));

                LogMsg("UpdateProject - Getting Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);

                LogMsg("UpdateProject - Updating dataset");
                // SetGrid writes grid 0 with the same options, column subset included, that
                // fetched the DataSet. The DataSet is not cleared afterwards.
                tpInpDS.SetGrid(0, gridopts, values);

                LogMsg(string.Format("UpdateProject - Successfully updated dataset"));
                result = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("UpdateProject - error: {0} - Data: {1}", ex.ToString(), data));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }


        /// <summary>
        /// Updates Underlying GridName (i.e. the base MaxAppsLogic Data Class/Engine) with the values from Json
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateProjectTemporals(string data)
        {
            // Follows the same path as UpdateProject, except that ConvertToObjectArrays turns
            // array text such as ["A","B"] back into object arrays before SetGrid.
            string result = string.Empty;
            try
            {
                LogMsg("UpdateProjectTemporals - Start");
                if (!this.ProjectOpen)
                {
                    throw new Exception("Project Not open");
                }

                LogMsg("UpdateProjectTemporals - Getting input list from Json");
                List<string> parts = JsonTools.ProcessForCmdAndCmdData(data);
                string cmdData = string.Empty;
                string cmd = string.Empty;
                if (parts.Count() > 0)
                {
                    cmd = parts.First();
                }
                if (parts.Count() > 1)
                {
                    cmdData = parts[1];
                }

                int target = cmdData.IndexOf(";");
                string columnList = cmdData.Substring(target + 1);
                string pName = cmdData.Substring(0, target);
                LogMsg("UpdateProjectTemporals - setup header subset");

                string engine = "CProjectElementInputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnList);

                LogMsg("UpdateProjectTemporals - Getting TP Dataset");
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("UpdateProjectTemporals - Getting RowCnt from JSON data");
                int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("UpdateProjectTemporals - {0} tuples", dataRowCnt));

                LogMsg("UpdateProjectTemporals - Getting Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);
                // Array cells arrive as text. This step replaces each one with an object[] of
                // strings before the write; it does not convert to numbers, unlike
                // ConvertToObjectDoubleArrays.
                ConvertToObjectArrays(ref values);

                LogMsg("UpdateProjectTemporals - Updating dataset");
                tpInpDS.SetGrid(0, gridopts, values);

                LogMsg(string.Format("UpdateProjectTemporals - Successfully updated dataset"));
                result = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("UpdateProjectTemporals - error: {0} - Data: {1}", ex.ToString(), data));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets all the input headers for the project
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string GetAllInputHeaders(string pName)
        {
            // Fetches the full input DataSet only to return the column descriptors of grid 0 as
            // header JSON. The variable named as a row count holds the number of headers.
            string result = string.Empty;
            try
            {
                LogMsg("GetAllInputHeaders - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetAllInputHeaders - Getting DataSet");
                //engine = CProjectElementInputDataEngine
                string engine = "CProjectElementInputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetAllInputHeaders - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] inpColDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                int inpRowCnt = inpColDesc.GetLength(0);
                result = JsonTools.GetJsonForHeaders("NoCommand", string.Empty, inpColDesc, inpRowCnt);

                LogMsg("GetAllInputHeaders - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearDataButKeepThisGrid("SelectionListId");
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetAllInputHeaders - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets all the metric headers for the project
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string GetAllMetricHeaders(string pName)
        {
            // Header counterpart of GetMetricData. It reads the column descriptors of the metric
            // engine's grid 0 into header JSON, holding the DataSet in tpMetDS.
            string result = string.Empty;
            try
            {
                LogMsg("GetAllMetricHeaders - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetAllMetricHeaders - Getting DataSet");
                //engine = CProjectElementMetricDataEngine
                string engine = "CProjectElementMetricDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                tpMetDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetAllMetricHeaders - Processing Data");
                if (tpMetDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] metColDesc = (object[,])tpMetDS.GetColumnDescriptor(0);
                int metRowCnt = metColDesc.GetLength(0);
                result = JsonTools.GetJsonForHeaders("NoCommand", string.Empty, metColDesc, metRowCnt);

                LogMsg("GetAllMetricHeaders - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpMetDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetAllMetricHeaders - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Looks up a project by its display name through a login session rather than by file path.
        /// A held project with the same name is reused. Any other held project is closed, which
        /// also logs out and clears the session and the Application, so both are created again
        /// below.
        /// </summary>
        private TruePlanningApi_16_4.Project GetProject(string pName)
        {
            if (tpProj != null && ProjectOpen == true)
            {
                // Names are compared exactly, including letter case, unlike the case-insensitive
                // path comparison in GetProjectFromFile.
                if (tpProj.Name == pName)
                {
                    LogMsg("GetProject - Project already open");
                    return tpProj;
                }

                this.CloseProject();
            }

            if (tpApp == null)
            {
                tpApp = new TruePlanningApi_16_4.Application();
            }

            // Step 1. login
            if (tpSes == null)
            {
                // Could check whether database, local or whatever the default is, then 
                // if needed allow a man to specify a specific connection 
                // Looks like all the magic is in the tpApp.Connections.ItemByName
                tpSes = tpApp.Login(tpApp.Connections.ItemByName("(local)"));
            }

            // Step 2. find (and open) project from the available projects
            if (tpProj == null)
            {
                // This works and produces a project object
                foreach (Project p in this.tpSes.Projects)
                {
                    // Every project with a matching name is opened in turn, and the last one stays
                    // in tpProj. With no match, tpProj stays null and null is returned.
                    if (p.Name == pName)
                    {
                        LogMsg(string.Format("GetProject - Project {0} found, about to open", pName));
                        tpProj = p;
                        tpProj.Open();
                        ProjectOpen = true;
                        LogMsg(string.Format("GetProject - Project {0} open", pName));
                    }
                }
            }

            return tpProj;
        }

        /// <summary>
        /// If the project is open already, returns that project.  Otherwise, opens the project, sets ProjectOpened to true and returns the project
        /// </summary>
        /// <param name="pName">Project Name</param>
        /// <returns>Project</returns>
        private TruePlanningApi_16_4.Project GetProjectFromFile(string pName)
        {
            // The held project is reused when its recorded path equals pName ignoring case, so
            // "c:\work\plan.tpp" matches "C:\Work\Plan.tpp". Two different spellings of the same
            // file, such as a relative and an absolute path, do not match.
            try
            {
                if (tpProj != null && ProjectOpen == true)
                {
                    if (projName.ToUpper() == pName.ToUpper())
                    {
                        LogMsg("GetProjectFromFile - Project already open");
                        return tpProj;
                    }

                    // A different path closes the current project. CloseProject also sets tpApp to
                    // null, so a new Application is created just below.
                    this.CloseProject();
                }

                if (tpApp == null)
                {
                    tpApp = new TruePlanningApi_16_4.Application();
                }

                if (tpProj == null)
                {
                    LogMsg(string.Format("GetProjectFromFile - Project {0} found, about to open", pName));
                    // The path fields are set only after OpenProject returns, so a failed open
                    // does not record the new path.
                    tpProj = tpApp.OpenProject(pName);
                    ProjectOpen = true;
                    LogMsg(string.Format("GetProjectFromFile - Project {0} open", pName));
                    projName = pName;
                    projPath = Path.GetDirectoryName(pName);
                    projFileName = Path.GetFileNameWithoutExtension(pName);
                }
            }
            catch (Exception ex)
            {
                // Failures are only logged here. The caller receives tpProj as it stands, which is
                // null after a failed open, and the caller's next tpProj.Id read throws inside the
                // caller's own try block.
                LogMsg(string.Format("GetProjectFromFile - error: {0}", ex.ToString()));
            }

            return tpProj;
        }

        /// <summary>
        /// Releases the project and resets the shared state to its start. DataSet data is cleared
        /// before the project is closed, the session is logged out, and every API reference, the
        /// Application included, is set to null. The path fields become empty strings rather than
        /// null; SaveProject and SaveAsProject treat both as "not open".
        /// </summary>
        private void CloseProject()
        {
            LogMsg("CloseProject - Start");

            // Worth clearing these huge datasets to try and force release of the file/pipe, whatever we are using
            if (tpProj != null && ProjectOpen == true)
            {
                if (tpInpDS != null)
                {
                    tpInpDS.ClearData();
                }

                if (tpMetDS != null)
                {
                    tpMetDS.ClearData();
                }

                tpProj.Close();
            }

            // These resets run even when no project was open, so any call clears the names.
            this.projName = String.Empty;
            this.projFileName = String.Empty;
            this.projPath = String.Empty;

            if (tpSes != null)
            {
                tpSes.Logout();
            }

            this.tpInpDS = null;
            this.tpMetDS = null;
            tpProj = null;
            tpSes = null;
            // The Application reference is dropped without CloseApplication being called on it.
            // The opening paths create a new Application when they next need one.
            tpApp = null;
            ProjectOpen = false;
            LogMsg(string.Format("CloseProject - ProjectOpen set to false"));

            DataSetAvailable = false;

            LogMsg("CloseProject - Start");
        }

        /// <summary>
        /// Creates the Application ahead of use if none exists. A later call only logs that it is
        /// already there.
        /// </summary>
        private void Bootstrap()
        {
            LogMsg("Bootstrap - Start");

            if (this.tpApp == null)
            {
                LogMsg("Bootstrap - tpApp null so need to bootstrap");
                this.tpApp = new TruePlanningApi_16_4.Application();
                LogMsg("Bootstrap - TP.Application bootstrapped");
            }
            else
            {
                LogMsg("Bootstrap - tpApp not null no need to bootstrap");
            }
        }

        /// <summary>
        /// Builds a message of the form "TPMidApp.TPMid.&lt;message&gt; - Thread ID: &lt;id&gt;",
        /// for example "TPMidApp.TPMid.OpenProject - Complete - Thread ID: 5". The event is raised
        /// on the calling thread before LogMsg returns.
        /// </summary>
        private void LogMsg(string inMsg)
        {
            string location = string.Format("TPMidApp.TPMid.{0}", inMsg);
            string threadId = System.Threading.Thread.CurrentThread.ManagedThreadId.ToString();
            string message = string.Format("{0} - Thread ID: {1}", location, threadId);
            // The null check skips raising the event when nobody has subscribed.
            if (LogMsgEvent != null)
                LogMsgEvent(this, new TPMidMsg_EventArgs(message));
        }

        /// <summary>
        /// Returns the ambiguous sheet id warning, we only need to call this if we get an ambiguous
        /// notification from the pre-tp-calc sheet id check.
        /// </summary>
        /// <returns></returns>
        private string ValidateSheetIDs()
        {
            // Returns the same Error reply on every call, whatever state the project is in.
            string result = string.Empty;

            result = JsonTools.GenerateSimpleJsonCmdString("Error", "Ambiguous Sheet ID warning");

            return result;
        }

        /// <summary>
        /// Saves the held project and answers Success unless an exception replaces the reply with
        /// an Error. It refuses to run when tpProj is null, ProjectOpen is false, or either path
        /// field is null or empty. A project opened from a bare file name such as "Plan.tpp" has an
        /// empty projPath and is refused for that reason.
        /// </summary>
        private string SaveProject()
        {
            string result = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);
            try
            {
                if (tpProj == null || ProjectOpen == false || string.IsNullOrEmpty(projFileName) || string.IsNullOrEmpty(projPath))
                {
                    throw new Exception("Save Project called when project not open");
                }

                // Save only when the file named by the full path exists. Otherwise SaveAs is given
                // the full path.
                if (File.Exists(this.projName))
                {
                    LogMsg(string.Format("SaveProject - File: {0} found - just save", this.projName));
                    //found it
                    tpProj.Save();
                }
                else
                {
                    LogMsg(string.Format("SaveProject - File: {0} NOT found - performing SaveAs", this.projName));
                    // SaveAs leaves projName, projPath and projFileName unchanged here, since the
                    // target is the path they already describe.
                    tpProj.SaveAs(this.projName);
                }
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("SaveProject - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Writes the held project to a new path and points the path fields at it; for example
        /// "D:\Out\Copy.tpp" gives projPath "D:\Out" and projFileName "Copy". The old values are
        /// captured first, so the catch block restores them whether the precondition check or
        /// SaveAs itself threw.
        /// </summary>
        private string SaveAsProject(string pName)
        {
            LogMsg(string.Format("SaveAsProject - Start, fileName: {0}", pName));

            string result = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);

            string currentProjectName = projName;
            string currentFilePath = projPath;
            string currentFileName = projFileName;

            try
            {
                if (tpProj == null || ProjectOpen == false || string.IsNullOrEmpty(projFileName) || string.IsNullOrEmpty(projPath))
                {
                    throw new Exception("SaveAs Project called when project not open");
                }

                // No checking for overwrite, this function is supposed to do it if already exists, right?
                tpProj.SaveAs(pName);

                // Now we can update all the names for the project
                projName = pName;
                projPath = Path.GetDirectoryName(pName);
                projFileName = Path.GetFileNameWithoutExtension(pName);

                LogMsg(string.Format("SaveAsProject - complete, fileName: {0}", pName));
            }
            catch (Exception ex)
            {
                this.projName = currentProjectName;
                this.projPath = currentFilePath;
                this.projFileName = currentFileName;

                LogMsg(string.Format("SaveAsProject - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the worksheet set data from the project
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string GetWorksheetSetData(string pName)
        {
            // Opens or reuses pName, but the worksheet engine options carry no ProjectToken.
            // Returns grid 0 with column headers.
            string result = string.Empty;
            try
            {
                LogMsg("GetWorksheetSetData - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetWorksheetSetData - Getting DataSet");
                string engine = "CWorksheetDataViewLogic";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetWorksheetSetData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] inpRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] inpColDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int inpRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, inpRowCnt, inpRowDesc.GetLength(0), inpColDesc);

                LogMsg("GetWorksheetSetData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetWorksheetSetData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Updates Worksheetset Data with the values from Json
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateWorksheetSetData(string data)
        {
            // Writes worksheet set rows from the request JSON and picks one of two paths by the
            // command data. The comparison with "True" is exact and case-sensitive, so "true"
            // takes the update path.
            string result = string.Empty;
            try
            {
                LogMsg("UpdateWorksheetSetData - Start");
                if (!this.ProjectOpen)
                {
                    throw new Exception("Project Not open");
                }

                // Process the inbound data to recover the command data.  "True" means a new worksheet set
                // is created, otherwise the existing dataset is updated.
                List<string> parts = JsonTools.ProcessForCmdAndCmdData(data);
                string cmdData = string.Empty;
                string cmd = string.Empty;
                if (parts.Count() > 0)
                {
                    cmd = parts.First();
                }
                if (parts.Count() > 1)
                {
                    cmdData = parts[1];
                }

                LogMsg("UpdateWorksheetSetData - setup grid");
                string engine = "CWorksheetDataViewLogic";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                // Only the create path binds the options to the open project. The update path
                // fetches the DataSet first and writes back with SetGrid.
                if (cmdData == "True") { gridopts.SetFeatureValue("ProjectToken", tpProj.Id); }
                tpApp.GetGridOptions(gridopts);

                LogMsg("UpdateWorksheetSetData - Getting TP Dataset");
                if (cmdData != "True")
                {
                    tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                }
                DataSetAvailable = true;

                LogMsg("UpdateWorksheetSetData - Getting RowCnt from JSON data");
                int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("UpdateWorksheetSetData - {0} tuples", dataRowCnt));

                LogMsg("UpdateWorksheetSetData - Getting Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);

                LogMsg("UpdateWorksheetSetData - Updating dataset");
                // On the create path, tpInpDS becomes the DataSet returned by CreateDataSet; on
                // that path no GetDataSet call was made.
                if (cmdData == "True")
                {
                    tpInpDS = (DataSet)tpApp.CreateDataSet(gridopts, values);
                }
                else {
                    tpInpDS.SetGrid(0, gridopts, values);
                }
                LogMsg(string.Format("UpdateWorksheetSetData - Successfully updated dataset"));

                result = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("UpdateWorksheetSetData - error: {0} - Data: {1}", ex.ToString(), data));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the Attribute data from the project
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string GetAttributeData(string pName)
        {
            // Returns the attribute grid with column headers, with Verbose set to "true" on the
            // options. GetAttributeDataNoHeaders sets IncludeUnitsAndType instead and leaves the
            // headers out.
            string result = string.Empty;
            try
            {
                LogMsg("GetAttributeData - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetAttributeData - Getting DataSet");
                string engine = "CProjectElementAttributeDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("Verbose", "true");
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetAttributeData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    return string.Empty; // early out
                }

                object[,] inpRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] inpColDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int inpRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, inpRowCnt, inpRowDesc.GetLength(0), inpColDesc);

                LogMsg("GetAttributeData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetAttributeData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the sparse grid of attribute data from the inpiut project together with row and column headers - which 
        /// is in a separate grid
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string GetAttributeDataNoHeaders(string pName)
        {
            // Returns grid 0 of the attribute engine, with IncludeUnitsAndType set, as sparse-grid
            // JSON without column descriptors. GetAllAttributeHeaders builds the same options to
            // supply the headers.
            string result = string.Empty;
            try
            {
                LogMsg("GetAttributeDataNoHeaders - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetAttributeDataNoHeaders - Getting DataSet");
                string engine = "CProjectElementAttributeDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("IncludeUnitsAndType", "true");
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetAttributeDataNoHeaders - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] inpRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int inpRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, dataGrid, inpRowCnt, inpRowDesc.GetLength(0));

                LogMsg("GetAttributeDataNoHeaders - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetAttributeDataNoHeaders - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }


        /// <summary>
        /// Gets all the attribute headers for the project
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string GetAllAttributeHeaders(string pName)
        {
            // Builds the same attribute DataSet as GetAttributeDataNoHeaders, but in tpMetDS, and
            // returns only the column descriptors of grid 0.
            string result = string.Empty;
            try
            {
                LogMsg("GetAttributeDataNoHeaders - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetAttributeDataNoHeaders - Getting DataSet");
                string engine = "CProjectElementAttributeDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("IncludeUnitsAndType", "true");
                tpApp.GetGridOptions(gridopts);
                tpMetDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetAttributeDataNoHeaders - Processing Data");
                if (tpMetDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] metColDesc = (object[,])tpMetDS.GetColumnDescriptor(0);
                int metRowCnt = metColDesc.GetLength(0);
                result = JsonTools.GetJsonForHeaders("NoCommand", string.Empty, metColDesc, metRowCnt);

                LogMsg("GetAttributeDataNoHeaders - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpMetDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetAttributeDataNoHeaders - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }


        /// <summary>
        /// Updates Attribute Data with the values from Json
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateAttributeData(string data)
        {
            // Writes attribute values back, using the whole request as the tuple source. It adds
            // IncludesHeaders to the reader's options and relies on tpProj already being open
            // rather than opening a project by name.
            string result = string.Empty;
            try
            {
                LogMsg("UpdateAttributeData - Start");
                if (!this.ProjectOpen)
                {
                    throw new Exception("Project Not open");
                }

                LogMsg("UpdateAttributeData - setup grid");
                string engine = "CProjectElementAttributeDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("Verbose", "true");
                gridopts.SetFeatureValue("IncludesHeaders", "true");
                tpApp.GetGridOptions(gridopts);

                LogMsg("UpdateAttributeData - Getting TP Dataset");
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("UpdateAttributeData - Getting RowCnt from JSON data");
                int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("UpdateAttributeData - {0} tuples", dataRowCnt));

                LogMsg("UpdateAttributeData - Getting Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);

                LogMsg("UpdateAttributeData - Updating dataset");
                tpInpDS.SetGrid(0, gridopts, values);
                LogMsg(string.Format("UpdateGridGeneric - Successfully updated dataset"));

                result = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("UpdateGridGeneric - error: {0} - Data: {1}", ex.ToString(), data));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Shared writer used by UpdateEscData, UpdateActivityData and UpdateResourceData. cmd is
        /// the engine name; the options are bound to the open project, grid 0 is fetched, and it is
        /// overwritten with the tuples parsed from data. No ColumnInfo list is set.
        /// </summary>
        string UpdateGridGeneric(string data, string cmd)
        {
            string result = string.Empty;
            try
            {
                LogMsg("UpdateGridGeneric - Start");
                if (!ProjectOpen)
                {
                    throw new Exception("Project Not open");
                }

                LogMsg("UpdateGridGeneric - setup grid");
                string engine = cmd;
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);

                LogMsg("UpdateGridGeneric - Getting TP Dataset");
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("UpdateGridGeneric - Getting RowCnt from JSON data");
                int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("UpdateGridGeneric - {0} tuples", dataRowCnt));

                LogMsg("UpdateGridGeneric - Getting Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);

                LogMsg("UpdateGridGeneric - Updating dataset");
                tpInpDS.SetGrid(0, gridopts, values);
                LogMsg(string.Format("UpdateGridGeneric - Successfully updated dataset"));

                result = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("UpdateGridGeneric - error: {0} - Data: {1}", ex.ToString(), data));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Recalculates the project
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string CalculateProject(string pName)
        {
            // Opens or reuses pName, sets TPXLRun, and runs Calculate. The Success reply with
            // "Calculation Complete" is built only after Calculate has returned.
            string result = string.Empty;
            try
            {
                LogMsg("CalculateProject - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("CalculateProject - Getting DataSet");
                // TPXLRun is set to true on every call before Calculate and is not reset
                // afterwards.
                tpProj.TPXLRun = true;
                tpProj.Calculate();
                result = JsonTools.GenerateSimpleJsonCmdString("Success", "Calculation Complete");

                LogMsg("CalculateProject - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                if (tpInpDS != null)
                {
                    // The guard covers a calculation run before any handler has fetched a DataSet.
                    tpInpDS.ClearData();
                }
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("CalculateProject - error: {0}", ex.ToString()));
                string strErrorMessage= string.Format("{0}", ex.ToString());
                result = JsonTools.GenerateSimpleJsonCmdString("Error", strErrorMessage);
            }

            return result;
        }

        /// <summary>
        /// Overwrites fileName only when the file already exists; a missing file means nothing is
        /// written. It writes one "h" line per ';'-separated name in hListIn, one "c" line per
        /// entry in the first column of headers, then the first three columns of the first tupleCnt
        /// tuples, each field quoted. Example: hListIn "A;B" gives "h","0","A" and "h","1","B".
        /// </summary>
        private void DumpDataToCSV(object[,] values, int tupleCnt, string fileName, string hListIn, object[,] headers)
        {
            if (File.Exists(fileName))
            {
                // The false argument truncates the file instead of appending to it.
                using (StreamWriter sw = new StreamWriter(fileName, false)) {
                    string[] hList = hListIn.Split(';');

                    for (int i = 0; i < hList.Count(); i++)
                    {
                        string line = string.Format("\"h\",\"{0}\",\"{1}\"", i, hList[i]);
                        sw.WriteLine(line);
                    }

                    for (int i = 0; i < headers.GetLength(0); i++)
                    {
                        string line = string.Format("\"c\",\"{0}\",\"{1}\"", i, headers[i, 0]);
                        sw.WriteLine(line);
                    }
                    
                    for (int i = 0; i < tupleCnt; i++)
                    {
                        StringBuilder strLine = new StringBuilder();
                        for (int j = 0; j < 3; j++)
                        {
                            if (strLine.Length > 0)
                            {
                                strLine.Append(",");
                            }

                            strLine.Append("\"");
                            // Null cells are written as "" so every line keeps three fields.
                            if (values[i, j] != null)
                            {
                                strLine.Append(values[i, j].ToString());
                            }
                            strLine.Append("\"");
                        }

                        sw.WriteLine(strLine.ToString());
                        sw.Flush();
                    }

                    sw.Close();
                }
            }
        }

        /// <summary>
        /// Expands a (row, column, value) tuple grid into a dense table and writes it as quoted
        /// CSV, again only into a file that already exists. Example: tuples (0,0,"x") and (2,1,"y")
        /// give a 3-by-2 table, written as "x","" then "","" then "","y".
        /// </summary>
        private void DumpDataToGrid(object[,] values, string fileName)
        {
            if (File.Exists(fileName))
            {
                using (StreamWriter sw = new StreamWriter(fileName, false))
                {
                    int tupCnt = values.GetLength(0);
                    int maxRow = 0;
                    for (int i = 0; i < tupCnt; i++) {
                        if (values[i, 0] != null && !string.IsNullOrEmpty(values[i, 0].ToString())) {
                            // Convert.ToInt32 throws on text that is not an integer, so one
                            // non-numeric index aborts the whole dump.
                            int val = Convert.ToInt32(values[i, 0]);
                            if (val > maxRow) { maxRow = val; }
                        }
                    }
                    int maxCol = 0;
                    for (int i = 0; i < tupCnt; i++)
                    {
                        if (values[i, 1] != null && !string.IsNullOrEmpty(values[i, 1].ToString()))
                        {
                            int val = Convert.ToInt32(values[i, 1]);
                            if (val > maxCol) { maxCol = val; }
                        }
                    }
                    // Indices are zero-based, so each size is the largest index plus one. With no
                    // usable indices the table is 1 by 1.
                    maxRow++;
                    maxCol++;
                    object[,] dumpData = new object[maxRow, maxCol];
                    for (int i = 0; i < tupCnt; i++) {
                        int row = (values[i, 0] != null && !string.IsNullOrEmpty(values[i, 0].ToString())) ? Convert.ToInt32(values[i, 0]) : -1;
                        int col = (values[i, 1] != null && !string.IsNullOrEmpty(values[i, 1].ToString())) ? Convert.ToInt32(values[i, 1]) : -1;
                        // Tuples missing an index or a value are skipped, leaving that cell empty.
                        // A later tuple with the same indices overwrites an earlier one.
                        if (row >= 0 && col >= 0 && values[i,2] != null) {
                            dumpData[row, col] = values[i, 2];
                        }
                    }

                    //Write Grid
                    for (int i = 0; i < maxRow; i++)
                    {
                        StringBuilder strLine = new StringBuilder();
                        for (int j = 0; j < maxCol; j++)
                        {
                            if (strLine.Length > 0)
                            {
                                strLine.Append(",");
                            }

                            strLine.Append("\"");
                            if (dumpData[i, j] != null)
                            {
                                strLine.Append(dumpData[i, j]);
                            }
                            strLine.Append("\"");
                        }

                        sw.WriteLine(strLine.ToString());
                        sw.Flush();
                    }

                    sw.Close();
                }
            }
        }

        /// <summary>
        /// Produces the same dense dump as the two-argument overload, preceded by one quoted header
        /// line built from columnHeaders. The header count is not checked against the table width.
        /// </summary>
        private void DumpDataToGrid(object[,] values, string fileName, List<string> columnHeaders)
        {
            if (File.Exists(fileName))
            {
                using (StreamWriter sw = new StreamWriter(fileName, false))
                {
                    StringBuilder strLine = new StringBuilder();
                    foreach (string col in columnHeaders)
                    {
                        if (strLine.Length > 0)
                        {
                            strLine.Append(",");
                        }
                        strLine.Append("\"" + col + "\"");
                    }
                    sw.WriteLine(strLine.ToString());

                    int tupCnt = values.GetLength(0);
                    int maxRow = 0;
                    for (int i = 0; i < tupCnt; i++)
                    {
                        if (values[i, 0] != null && !string.IsNullOrEmpty(values[i, 0].ToString()))
                        {
                            int val = Convert.ToInt32(values[i, 0]);
                            if (val > maxRow) { maxRow = val; }
                        }
                    }
                    int maxCol = 0;
                    for (int i = 0; i < tupCnt; i++)
                    {
                        if (values[i, 1] != null && !string.IsNullOrEmpty(values[i, 1].ToString()))
                        {
                            int val = Convert.ToInt32(values[i, 1]);
                            if (val > maxCol) { maxCol = val; }
                        }
                    }
                    maxRow++;
                    maxCol++;
                    object[,] dumpData = new object[maxRow, maxCol];
                    for (int i = 0; i < tupCnt; i++)
                    {
                        int row = (values[i, 0] != null && !string.IsNullOrEmpty(values[i, 0].ToString())) ? Convert.ToInt32(values[i, 0]) : -1;
                        int col = (values[i, 1] != null && !string.IsNullOrEmpty(values[i, 1].ToString())) ? Convert.ToInt32(values[i, 1]) : -1;
                        if (row >= 0 && col >= 0 && values[i, 2] != null)
                        {
                            dumpData[row, col] = values[i, 2];
                        }
                    }

                    //Write Grid
                    for (int i = 0; i < maxRow; i++)
                    {
                        // The builder used for the header line is reused, so it is cleared before
                        // each row.
                        strLine.Clear();
                        for (int j = 0; j < maxCol; j++)
                        {
                            if (strLine.Length > 0)
                            {
                                strLine.Append(",");
                            }

                            strLine.Append("\"");
                            if (dumpData[i, j] != null)
                            {
                                strLine.Append(dumpData[i, j]);
                            }
                            strLine.Append("\"");
                        }

                        sw.WriteLine(strLine.ToString());
                        sw.Flush();
                    }

                    sw.Close();
                }
            }
        }

        /// <summary>
        /// Writes the first column of each tuple as one quoted value per line, so tuples starting
        /// "a" and null give the lines "a" and "". Like the other dumps, it writes only into an
        /// existing file.
        /// </summary>
        private void DumpSingleDimensionDataToGrid(object[,] values, string fileName)
        {
            if (File.Exists(fileName))
            {
                using (StreamWriter sw = new StreamWriter(fileName, false))
                {
                    int tupCnt = values.GetLength(0);

                    //Write Grid
                    for (int i = 0; i < tupCnt; i++)
                    {
                        StringBuilder strLine = new StringBuilder();
                        if (strLine.Length > 0)
                        {
                            strLine.Append(",");
                        }

                        strLine.Append("\"");
                        if (values[i, 0] != null)
                        {
                            strLine.Append(values[i, 0]);
                        }
                        strLine.Append("\"");

                        sw.WriteLine(strLine.ToString());
                        sw.Flush();
                    }

                    sw.Close();
                }
            }
        }

        /// <summary>
        /// Create a brand new project on file system that has not yet been saved
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string CreateProject(string data)
        {
            // Builds and saves a new project from the request. The command data is
            // "path;country;escalation;year;metricFlag"; for example "C:\Work\New.tpp;A;B;Y;true"
            // gives configData ["A","B","Y","true"] and projFileName "New". The request tuples go
            // to the input engine through CreateDataSet. The new project's id is read from the
            // ReturnInfo grid, and the project is then named after the file and saved to the path.
            string result = string.Empty;

            try
            {
                LogMsg("CreateProject - Start");

                // The open project and the Application are both shut down first, so the project is
                // created in a fresh Application carrying the unit preference set below.
                if (this.ProjectOpen)
                {
                    this.CloseProject();
                }

                this.CloseApplication();

                LogMsg("CreateProject - Getting input list from Json");
                List<string> parts = JsonTools.ProcessForCmdAndCmdData(data);
                string cmdData = string.Empty;
                string cmd = string.Empty;
                if (parts.Count() > 0)
                {
                    cmd = parts.First();
                }
                if (parts.Count() > 1)
                {
                    cmdData = parts[1];
                }

                int target = cmdData.IndexOf(";");
                int zTarg = cmdData.IndexOf(";", target+1);
                // Everything after the first ';' is split again. configData needs at least four
                // entries, or reading configData[3] throws.
                string jsonHdrs =  cmdData.Substring(target+1);
                string pName = cmdData.Substring(0, target);
                string[] configData = jsonHdrs.Split(';');

                // A new Application is needed because CloseApplication above has dropped the
                // previous one.
                tpApp = new Application();

                projName = pName;
                this.projPath = Path.GetDirectoryName(pName);
                this.projFileName = Path.GetFileNameWithoutExtension(pName);

                // Convert.ToBoolean accepts "true" or "false" in any letter case and throws on
                // other text, such as the string "1". True sets the property to 1 and false to 0.
                if (Convert.ToBoolean(configData[3]))
                {
                    tpApp.Properties["Units Preference Metric"].Value = 1;
                }
                else
                {
                    tpApp.Properties["Units Preference Metric"].Value = 0;
                }

                LogMsg("CreateProject - setup header subset");

                string engine = "CProjectElementInputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("DefaultCountry", configData[0]);
                gridopts.SetFeatureValue("DefaultEscalation", configData[1]);
                gridopts.SetFeatureValue("DefaultPPPYear", configData[2]);
                // Set together with the three defaults. The loop below looks for a grid named
                // "ReturnInfo" in the created DataSet.
                gridopts.SetFeatureValue("AddReturnInfoGrid", "True");
                tpApp.GetGridOptions(gridopts);

                LogMsg("CreateProject - Getting RowCnt from JSON data");
                // The tuple grid for CreateDataSet is parsed from the whole request JSON, not from
                // the command data split above.
                int rowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("CreateProject - {0} tuples", rowCnt));

                LogMsg("CreateProject - Getting Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, rowCnt);

                LogMsg("CreateProject - Getting TP Dataset");
                tpInpDS = (DataSet)tpApp.CreateDataSet(gridopts, values);

                DataSetAvailable = true;
                ProjectOpen = true;

                string projectId = string.Empty;
                for (int i = 0; i < tpInpDS.GetDataGridCount(); ++i)
                {
                    if (tpInpDS.GetGridName(i) == "ReturnInfo")
                    {
                        Array returnInfoData = tpInpDS.GetGrid(i);
                        // Length counts every element, so for a three-column grid this holds only
                        // when there is one tuple. Its value cell [0, 2] must contain JSON object
                        // text with a "projectId" key.
                        if ((returnInfoData.Length / 3) == 1) {
                            JObject aReturnValue = JObject.Parse(returnInfoData.GetValue(0, 2).ToString());
                            if (aReturnValue.ContainsKey("projectId")) {
                                projectId = aReturnValue["projectId"].ToString();
                            }
                        }
                    }
                }

                // Without an id the method throws before tpProj is set, and the reply is an Error.
                if (projectId == string.Empty) {
                    throw new Exception("Can't get project id for the newly created project!");
                }

                // The id read from ReturnInfo is looked up in the Application's project list to
                // obtain the Project object.
                tpProj = tpApp.Projects.ItemById(projectId);
                // The display name becomes the file name without its extension, for example "New"
                // for "C:\Work\New.tpp", before the first SaveAs.
                tpProj.Name = this.projFileName;

                // After SaveAs the file exists at projName, so a later SaveProject finds it and
                // calls Save.
                tpProj.SaveAs(pName);
                LogMsg(string.Format("CreateProject - Successfully updated dataset"));

                result = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("CreateProject - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Updates Note Data with the values from Json
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateNoteData(string data)
        {
            // Writes note values back through the notes engine for the columns listed after the
            // first ';' of the command data. The path part is split off, but the options use the
            // project already held in tpProj.
            string result = string.Empty;
            try
            {
                LogMsg("UpdateNoteData - Start");
                if (!this.ProjectOpen)
                {
                    throw new Exception("Project Not open");
                }

                LogMsg("UpdateNoteData - Getting input list from Json");
                List<string> parts = JsonTools.ProcessForCmdAndCmdData(data);
                string cmdData = string.Empty;
                if (parts.Count() > 1)
                {
                    cmdData = parts[1];
                }

                int target = cmdData.IndexOf(";");
                string columnList = cmdData.Substring(target + 1);
                string pName = cmdData.Substring(0, target);
                LogMsg("UpdateNoteData - setup header subset");
                // Terminology: GridName is the underlying MaxAppsLogic Data Class/Engine 
                string engine = "CProjectElementNotesViewEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnList);

                LogMsg("UpdateNoteData - Getting TP Dataset");
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("UpdateNoteData - Getting RowCnt from JSON data");
                int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("UpdateNoteData - {0} tuples", dataRowCnt));

                LogMsg("UpdateNoteData - Getting Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);

                LogMsg("UpdateNoteData - Updating dataset");
                tpInpDS.SetGrid(0, gridopts, values);

                LogMsg(string.Format("UpdateNoteData - Successfully updated dataset"));
                result = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("UpdateNoteData - error: {0} - Data: {1}", ex.ToString(), data));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets all the Note headers for the project
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string GetAllNoteHeaders(string pName)
        {
            // Header counterpart of GetNoteData. It uses the same engine and project binding and
            // returns only the column descriptors of grid 0.
            string result = string.Empty;
            try
            {
                LogMsg("GetAllNoteHeaders - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetAllNoteHeaders - Getting DataSet");
                //engine = CProjectElementNotesViewEngine
                string engine = "CProjectElementNotesViewEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetAllNoteHeaders - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] notColDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                int notRowCnt = notColDesc.GetLength(0);
                result = JsonTools.GetJsonForHeaders("NoCommand", string.Empty, notColDesc, notRowCnt);

                LogMsg("GetAllNoteHeaders - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetAllNoteHeaders - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the Activity Resouce data for the open project
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetActResData(string data)
        {
            // Takes "projectPath;rest" and uses only the path; the request must contain a ';' or
            // Substring(0, -1) throws. Returns grid 0 of the activity-resource detail engine
            // without headers or array flattening.
            string result = string.Empty;
            try
            {
                LogMsg("GetActResData - Getting project");
                int target = data.IndexOf(";");
                string project = data.Substring(target+1);
                string pName = data.Substring(0, target);

                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetActResData - Getting DataSet");
                //engine = CProjectElementActResDetailDataEngine
                string engine = "CProjectElementActResDetailDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetActResData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] aroRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] aroGrid = (object[,])tpInpDS.GetGrid(0);
                int aroRowCnt = aroGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, aroGrid, aroRowCnt, aroRowDesc.GetLength(0));

                LogMsg("GetActResData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetActResData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Used for a breakdown of the Staring and Finishing dates, since these are calculated
        /// by TP and need to be available for a more fine grained display in the associated Gantt chart.
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetActResDataSubset(string data)
        {
            // Expects "projectPath;columnData". An empty path before the ';' is accepted and
            // leaves ProjectToken unset, so the engine is queried without a project.
            string result = string.Empty;
            try
            {
                LogMsg("GetActResDataSubset - Getting project");
                int target = data.IndexOf(";");
                string columnData = data.Substring(target + 1);
                string pName = data.Substring(0, target);
                string engine = "CProjectElementActResDetailDataEngine";
                // The options are created from tpApp before GetProjectFromFile runs. That call
                // replaces tpApp when it has to close a different project.
                GridOptions gridopts = tpApp.NewGridOptions(engine);

                // Unlike most readers here, an empty path skips opening a project instead of
                // returning the plain-text message.
                if (!String.IsNullOrEmpty(pName))
                {
                    tpProj = GetProjectFromFile(pName);
                    gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                }

                LogMsg("GetActResDataSubset - Getting DataSet");
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnData);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetActResDataSubset - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] aroRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] aroGrid = (object[,])tpInpDS.GetGrid(0);
                int aroRowCnt = aroGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, aroGrid, aroRowCnt, aroRowDesc.GetLength(0));

                LogMsg("GetActResDataSubset - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetActResDataSubset - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Sets an ActRes Dataset - to change either duration or the start and end dates
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string SetActivityDates(string data)
        {
            // Writes activity-resource detail values back, such as changed start or end dates, for
            // the columns after the first ';' of the command data. It opens or reuses the project
            // by name, as the calculator writers do, and clears the DataSet after SetGrid.
            string result = string.Empty;
            try
            {
                LogMsg("SetActivityDates - Getting project");

                List<string> parts = JsonTools.ProcessForCmdAndCmdData(data);
                string cmdData = string.Empty;
                string cmd = string.Empty;
                if (parts.Count() > 0)
                {
                    cmd = parts.First();
                }
                if (parts.Count() > 1)
                {
                    cmdData = parts[1];
                }

                int target = cmdData.IndexOf(";");

                string columnData = cmdData.Substring(target + 1);
                string pName = cmdData.Substring(0, target);
                // An empty path returns the plain-text message before any DataSet is fetched.
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("SetActivityDates - Getting DataSet");
                string engine = "CProjectElementActResDetailDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnData);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("SetActivityDates - Processing Data");
                LogMsg("SetActivityDates - Getting RowCnt from JSON data");
                // The tuples come from the whole request while the column subset comes from the
                // command data, so the client sends both describing the same columns.
                int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("SetActivityDates - {0} tuples", dataRowCnt));

                LogMsg("SetActivityDates - Getting Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);

                LogMsg("SetActivityDates - Updating dataset");
                tpInpDS.SetGrid(0, gridopts, values);
                LogMsg(string.Format("SetActivityDates - Successfully updated dataset"));
                result = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);

                LogMsg("SetActivityDates - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("SetActivityDates - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }


        /// <summary>
        /// Gets the Activity data for the open project
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetActivityData(string data)
        {
            // Takes "projectPath;…" and uses only the part before the first ';'. An empty path
            // leaves ProjectToken unset, and a missing ';' throws. Returns grid 0 with column
            // headers.
            string result = string.Empty;
            try
            {
                LogMsg("GetActivityData - Getting project");
                int target = data.IndexOf(";");
                string pName = data.Substring(0, target);
                string engine = "CProjectElementActivityDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);

                if (!String.IsNullOrEmpty(pName))
                {
                    tpProj = GetProjectFromFile(pName);
                    gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                }

                LogMsg("GetActivityData - Getting DataSet");
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetActivityData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] colDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc);

                LogMsg("GetActivityData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetActivityData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the Resource data for the open project
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetResourceData(string data)
        {
            // Resource counterpart of GetActivityData, with the same request format and the same
            // optional project binding.
            string result = string.Empty;
            try
            {
                LogMsg("GetResourceData - Getting project");
                int target = data.IndexOf(";");
                string pName = data.Substring(0, target);
                string engine = "CProjectElementResourceDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);

                if (!String.IsNullOrEmpty(pName))
                {
                    tpProj = GetProjectFromFile(pName);
                    gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                }

                LogMsg("GetResourceData - Getting DataSet");
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetResourceData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] colDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc);

                LogMsg("GetResourceData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetResourceData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        #region "AddIn Calculator Functions"

        /// <summary>
        /// Gets the Calculator Definition data
        /// </summary>
        /// <returns></returns>
        private string GetCalcDefData()
        {
            // Takes no input and creates the Application if needed, so calculator definitions can
            // be listed before any project is opened. Returns grid 0 without headers.
            string result = string.Empty;
            try
            {
                if (tpApp == null)
                {
                    tpApp = new TruePlanningApi_16_4.Application();
                }

                LogMsg("GetCalcDefData - Getting DataSet");
                string engine = "CProjectElementCalculatorDefinitionDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetCalcDefData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] inpRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                result = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, dataGrid, dataGrid.GetLength(0), inpRowDesc.GetLength(0));

                LogMsg("GetCalcDefData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetCalcDefData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Expects "calculatorName;catalogName;inputList"; for example "Calc;Cat;X;Y" gives
        /// calcName "Calc", genAloneCat "Cat" and inputList "X;Y". Only the first two ';' are split
        /// on, so the input list may contain more. Returns grids 0 and 1, each with headers,
        /// joined.
        /// </summary>
        private string GetVisibleCalcInfo(string data)
        {
            string result = string.Empty;
            string result2 = string.Empty;

            try
            {
                int target = data.IndexOf(";");
                string calcName = data.Substring(0, target);
                string cmdData = data.Substring(target + 1);

                // The remaining text is split once more at its first ';'. A request with fewer
                // than two ';' throws at Substring and returns an Error reply.
                target = cmdData.IndexOf(";");
                string genAloneCat = cmdData.Substring(0, target);
                string inputList = cmdData.Substring(target + 1);

                LogMsg("GetVisibleCalcInfo - Getting DataSet");
                string engine = "CCalculatorDynamicBehaviorView";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("CalculatorName", calcName);
                gridopts.SetFeatureValue("CatalogShortName", genAloneCat);
                gridopts.SetFeatureValue("InputList", inputList);  
                // The GridName value lists two names separated by ';'. The code below reads grid 0
                // and then grid 1.
                gridopts.SetFeatureValue("GridName", "Outputs;VisibleSelectionsLongName");
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetVisibleCalcInfo - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    return string.Empty; // early out
                }

                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] colDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc);

                // Grid 1 is read unconditionally, so a DataSet with a single grid ends in an Error
                // reply.
                object[,] rowDesc2 = (object[,])tpInpDS.GetRowDescriptor(1);
                object[,] colDesc2 = (object[,])tpInpDS.GetColumnDescriptor(1);
                object[,] dataGrid2 = (object[,])tpInpDS.GetGrid(1);
                dataRowCnt = dataGrid2.GetLength(0);
                result2 = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid2, dataRowCnt, rowDesc2.GetLength(0), colDesc2);

                LogMsg("GetVisibleCalcInfo - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetVisibleCalcInfo - error: {0}", ex.ToString()));
                // On an error, result becomes the Error reply and result2 is appended as it
                // stands; it is empty unless the error came after it was built.
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result+result2;
        }

        /// <summary>
        /// Gets the Calculator Input Definition Grid data uses the jso for the columnlist for the project
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetCalculatorInputDefinitionData(string data)
        {
            // Lists calculator input definitions for the project already in tpProj. No name is
            // read from the request, so a project must have been opened by an earlier command, or
            // tpProj.Id throws.
            string result = string.Empty;
            try
            {
                int target = data.IndexOf(";");
                string columnList = data.Substring(target + 1);

                LogMsg("GetCalculatorInputDefinitionData - Getting DataSet");
                string engine = "CCalculatorInputDefinitionListEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnList);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetCalculatorInputDefinitionData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] hdrRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] hdrColDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, hdrRowDesc.GetLength(0), hdrColDesc);

                LogMsg("GetCalculatorInputDefinitionData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetCalculatorInputDefinitionData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }


        /// <summary>
        /// Gets the Calculator Input Data of either the Inputs or Outputs for the project depending on what grid is selected
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetCalculatorInputData(string data)
        {
            // Receives the whole request and reads its command data as
            // "path;x;costObject;input;calculator". For example,
            // "C:\Work\Plan.tpp;H;CO1;In1;Calc1" gives noBasePath "C:\Work\Plan.tpp" and jsonList
            // ["H","CO1","In1","Calc1"], so cost is "CO1", input "In1" and calculator "Calc1".
            // Returns grids 0 and 1, each with headers, joined.
            string result = string.Empty;
            string result2 = string.Empty;
            try
            {
                LogMsg("GetCalculatorInputData - Getting project");

                List<string> parts = JsonTools.ProcessForCmdAndCmdData(data);
                string cmdData = string.Empty;
                string cmd = string.Empty;
                if (parts.Count() > 0)
                {
                    cmd = parts.First();
                }
                if (parts.Count() > 1)
                {
                    cmdData = parts[1];
                }

                int target = cmdData.IndexOf(";");
                // Despite its name, pName here holds everything after the path, not a project
                // name.
                string pName = cmdData.Substring(target + 1);
                string noBasePath = cmdData.Substring(0, target);
                string[] jsonList = pName.Split(';');
                // The count check runs before the empty-path check, so a malformed request fails
                // with the length message even when its path is empty.
                if (jsonList.Length != 4) {
                    throw new Exception("GetCalculatorInputData's inbound data was malformed: " + data);
                }

                string cost = jsonList[1];
                string input = jsonList[2];
                string calculator = jsonList[3];
                if (string.IsNullOrEmpty(noBasePath))
                {
                    return "Valid Project Name not provided";
                }

                // GetProjectFromFile runs only after the format checks, so a malformed request
                // never switches projects.
                tpProj = GetProjectFromFile(noBasePath);

                LogMsg("GetCalculatorInputData - Getting DataSet");
                string engine = "CProjectElementCalculatorInputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("CostObjectName", cost);    //"%un-named%");
                gridopts.SetFeatureValue("InputName", input);
                gridopts.SetFeatureValue("CalculatorName", calculator);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetCalculatorInputData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] rowDesc2 = (object[,])tpInpDS.GetRowDescriptor(1);
                object[,] colDesc1 = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] colDesc2 = (object[,])tpInpDS.GetColumnDescriptor(1);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                object[,] dataGrid2 = (object[,])tpInpDS.GetGrid(1);
                int dataRowCnt = dataGrid.GetLength(0);
                int dataRowCnt2 = dataGrid2.GetLength(0);
                //why?? Well the deceptive reason is "its the standard" but the sensible reason is that we 
                //don't want to have to recreate this functionality, since there is no difference between
                //numbers and strings, and the json understands the difference, we don't want to recreate
                //that when we produce our build our collection of Live objects. Okay, sounds convoluted, but
                //it means we make changes in one place only - this function for all number formatting.
                ConvertToStringsDecimalSafe(ref dataGrid);
                // Only grid 0's array cells were quoted by ConvertToStringsDecimalSafe; grid 1
                // goes out unchanged.
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc1);
                result2 = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid2, dataRowCnt2, rowDesc2.GetLength(0), colDesc2);
                LogMsg("GetCalculatorInputData - Complete");
                tpInpDS.ClearDataButKeepThisGrid("SelectionListId");
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetCalculatorInputData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result+result2;
        }

        /// <summary>
        /// Gets the Calculator Input Units Data for the project
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetCalculatorInputUnitsData(string data)
        {
            // Uses the same request format as GetCalculatorInputData, adds GridName "Units" to the
            // options, and returns grid 0 alone with headers, its array cells quoted by
            // ConvertToStringsDecimalSafe.
            string result = string.Empty;
            try
            {
                LogMsg("GetCalculatorInputUnitsData - Getting project");

                List<string> parts = JsonTools.ProcessForCmdAndCmdData(data);
                string cmdData = string.Empty;
                string cmd = string.Empty;
                if (parts.Count() > 0)
                {
                    cmd = parts.First();
                }
                if (parts.Count() > 1)
                {
                    cmdData = parts[1];
                }

                int target = cmdData.IndexOf(";");
                string pName = cmdData.Substring(target + 1);
                string noBasePath = cmdData.Substring(0, target);
                string[] jsonList = pName.Split(';');
                if (jsonList.Length != 4) {
                    throw new Exception("GetCalculatorInputUnitsData's inbound data was malformed: " + data);
                }
                string cost = jsonList[1];
                string input = jsonList[2];
                string calculator = jsonList[3];

                if (string.IsNullOrEmpty(noBasePath))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(noBasePath);

                LogMsg("GetCalculatorInputUnitsData - Getting DataSet");
                string engine = "CProjectElementCalculatorInputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("GridName", "Units");
                gridopts.SetFeatureValue("CostObjectName", cost);    //"%un-named%");
                gridopts.SetFeatureValue("InputName", input);
                gridopts.SetFeatureValue("CalculatorName", calculator);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetCalculatorInputUnitsData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] colDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                //why?? Well the deceptive reason is "its the standard" but the sensible reason is that we 
                //don't want to have to recreate this functionality, since there is no difference between
                //numbers and strings, and the json understands the difference, we don't want to recreate
                //that when we produce our build our collection of Live objects. Okay, sounds convoluted, but
                //it means we make changes in one place only - this function for all number formatting.
                ConvertToStringsDecimalSafe(ref dataGrid);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc);

                LogMsg("GetCalculatorInputUnitsData - Complete");
                tpInpDS.ClearDataButKeepThisGrid("SelectionListId");
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetCalculatorInputUnitsData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the Calculator Output Data for the project depending on what grid is selected
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetCalculatorOutputData(string data)
        {
            // Output counterpart of GetCalculatorInputData, with the same request format. It uses
            // the output engine, returns only grid 0, and flattens with ConvertToStrings, so array
            // elements are not quoted.
            string result = string.Empty;
            try
            {
                LogMsg("GetCalculatorOutputData - Getting project");

                List<string> parts = JsonTools.ProcessForCmdAndCmdData(data);
                string cmdData = string.Empty;
                string cmd = string.Empty;
                if (parts.Count() > 0)
                {
                    cmd = parts.First();
                }
                if (parts.Count() > 1)
                {
                    cmdData = parts[1];
                }

                int target = cmdData.IndexOf(";");
                string pName = cmdData.Substring(target + 1);
                string noBasePath = cmdData.Substring(0, target);
                string[] jsonList = pName.Split(';');
                if (jsonList.Length != 4) {
                    throw new Exception("GetCalculatorOutputData's inbound data was malformed: " + data);
                }
                string cost = jsonList[1];
                string input = jsonList[2];
                string calculator = jsonList[3];

                if (string.IsNullOrEmpty(noBasePath))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(noBasePath);

                LogMsg("GetCalculatorOutputData - Getting DataSet");
                string engine = "CProjectElementCalculatorOutputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("CostObjectName", cost);    
                gridopts.SetFeatureValue("InputName", input);
                gridopts.SetFeatureValue("CalculatorName", calculator);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetCalculatorOutputData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }
                
                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] colDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                //why?? Well the deceptive reason is "its the standard" but the sensible reason is that we 
                //don't want to have to recreate this functionality, since there is no difference between
                //numbers and strings, and the json understands the difference, we don't want to recreate
                //that when we produce our build our collection of Live objects. Okay, sounds convoluted, but
                //it means we make changes in one place only - this function for all number formatting.
                ConvertToStrings(ref dataGrid);
                
                
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc);

                LogMsg("GetCalculatorOutputData - Complete");
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetCalculatorOutputData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the Calculator Output Units Data for the project
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetCalculatorOutputUnitsData(string data)
        {
            // Output-engine version of GetCalculatorInputUnitsData. GridName "Units" is set on the
            // options, and grid 0 goes out with headers after ConvertToStrings.
            string result = string.Empty;
            try
            {
                LogMsg("GetCalculatorOutputUnitsData - Getting project");

                List<string> parts = JsonTools.ProcessForCmdAndCmdData(data);
                string cmdData = string.Empty;
                string cmd = string.Empty;
                if (parts.Count() > 0)
                {
                    cmd = parts.First();
                }
                if (parts.Count() > 1)
                {
                    cmdData = parts[1];
                }

                int target = cmdData.IndexOf(";");
                string pName = cmdData.Substring(target + 1);
                string noBasePath = cmdData.Substring(0, target);
                string[] jsonList = pName.Split(';');
                if (jsonList.Length != 4) {
                    throw new Exception("GetCalculatorOutputUnitsData's inbound data was malformed: " + data);
                }
                string cost = jsonList[1];
                string input = jsonList[2];
                string calculator = jsonList[3];

                if (string.IsNullOrEmpty(noBasePath))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(noBasePath);

                LogMsg("GetCalculatorOutputUnitsData - Getting DataSet");
                string engine = "CProjectElementCalculatorOutputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("GridName", "Units");
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("CostObjectName", cost);   
                gridopts.SetFeatureValue("InputName", input);
                gridopts.SetFeatureValue("CalculatorName", calculator);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetCalculatorOutputUnitsData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] colDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                //why?? Well the deceptive reason is "its the standard" but the sensible reason is that we 
                //don't want to have to recreate this functionality, since there is no difference between
                //numbers and strings, and the json understands the difference, we don't want to recreate
                //that when we produce our build our collection of Live objects. Okay, sounds convoluted, but
                //it means we make changes in one place only - this function for all number formatting.
                ConvertToStrings(ref dataGrid);


                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc);

                LogMsg("GetCalculatorOutputUnitsData - Complete");
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetCalculatorOutputUnitsData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Updates Underlying CProjectElementCalculatorInputData values from Json
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateCalculatorData(string data)
        {
            // Writes calculator input values back. It uses the same
            // "path;x;costObject;input;calculator" command data as the readers, fetches grid 0
            // with those options, and overwrites it with the request tuples after
            // ConvertToObjectDoubleArrays. Success is answered with an empty string.
            string result = string.Empty;
            try
            {
                LogMsg("UpdateCalculatorData - Getting project");
                List<string> parts = JsonTools.ProcessForCmdAndCmdData(data);
                string cmdData = string.Empty;
                string cmd = string.Empty;
                if (parts.Count() > 0)
                {
                    cmd = parts.First();
                }
                if (parts.Count() > 1)
                {
                    cmdData = parts[1];
                }

                int target = cmdData.IndexOf(";");
                string pName = cmdData.Substring(target + 1);
                string noBasePath = cmdData.Substring(0, target);
                string[] jsonList = pName.Split(';');
                if (jsonList.Length != 4) {
                    throw new Exception("UpdateCalculatorData's inbound data was malformed: " + data);
                }
                string cost = jsonList[1];
                string input = jsonList[2];
                string calculator = jsonList[3];

                if (string.IsNullOrEmpty(noBasePath))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(noBasePath);

                LogMsg("UpdateCalculatorData - Getting DataSet");
                //engine = CProjectElementCalculatorInputDataEngine
                string engine = "CProjectElementCalculatorInputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("CostObjectName", cost);    //"%un-named%");
                gridopts.SetFeatureValue("InputName", input);
                gridopts.SetFeatureValue("CalculatorName", calculator);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;
                LogMsg("UpdateCalculatorData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    // Returning here on an empty DataSet skips both the JSON parsing and the
                    // write.
                    return string.Empty; // early out
                }

                LogMsg("UpdateCalculatorData - Getting RowCnt from JSON data");
                int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("UpdateCalculatorData - {0} tuples", dataRowCnt));

                LogMsg("UpdateCalculatorData - Getting Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);
                // Array cells become object[] with numeric elements as double; for example
                // "[1.5,2]" becomes {1.5, 2.0}.
                ConvertToObjectDoubleArrays(ref values);

                LogMsg("UpdateCalculatorData - Updating dataset");
                tpInpDS.SetGrid(0, gridopts, values);
                LogMsg("UpdateCalculatorData - Complete");
                tpInpDS.ClearDataButKeepThisGrid("SelectionListId");
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("UpdateCalculatorData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Updates Underlying CProjectElementCalculatorInputData units values from Json
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateCalculatorUnitsData(string data)
        {
            // Units counterpart of UpdateCalculatorData, identical except for GridName "Units" on
            // the options.
            string result = string.Empty;
            try
            {
                LogMsg("UpdateCalculatorUnitsData - Getting project");
                List<string> parts = JsonTools.ProcessForCmdAndCmdData(data);
                string cmdData = string.Empty;
                string cmd = string.Empty;
                if (parts.Count() > 0)
                {
                    cmd = parts.First();
                }
                if (parts.Count() > 1)
                {
                    cmdData = parts[1];
                }

                int target = cmdData.IndexOf(";");
                string pName = cmdData.Substring(target + 1);
                string noBasePath = cmdData.Substring(0, target);
                string[] jsonList = pName.Split(';');
                if (jsonList.Length != 4) {
                    throw new Exception("UpdateCalculatorUnitsData's inbound data was malformed: " + data);
                }

                string cost = jsonList[1];
                string input = jsonList[2];
                string calculator = jsonList[3];

                if (string.IsNullOrEmpty(noBasePath))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(noBasePath);

                LogMsg("UpdateCalculatorUnitsData - Getting DataSet");
                //engine = CProjectElementCalculatorInputDataEngine
                string engine = "CProjectElementCalculatorInputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("GridName", "Units");
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("CostObjectName", cost);    //"%un-named%");
                gridopts.SetFeatureValue("InputName", input);
                gridopts.SetFeatureValue("CalculatorName", calculator);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;
                LogMsg("UpdateCalculatorUnitsData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                LogMsg("UpdateCalculatorUnitsData - Getting RowCnt from JSON data");
                int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("UpdateCalculatorUnitsData - {0} tuples", dataRowCnt));

                LogMsg("UpdateCalculatorUnitsData - Getting Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);
                ConvertToObjectDoubleArrays(ref values);
                LogMsg("UpdateCalculatorUnitsData - Updating dataset");
                tpInpDS.SetGrid(0, gridopts, values);
                LogMsg("UpdateCalculatorUnitsData - Complete");
                tpInpDS.ClearDataButKeepThisGrid("SelectionListId");
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("UpdateCalculatorUnitsData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        #endregion

        /// <summary>
        /// Gets the Pivot Table data from the project
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string GetPivotData(string pName)
        {
            // Returns the pivot table engine's grid 0 for pName with column headers, without array
            // flattening.
            string result = string.Empty;
            try
            {
                LogMsg("GetPivotData - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetPivotData - Getting DataSet");
                string engine = "CProjectElementPivotTableDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetPivotData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] pivotRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] pivotColDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, pivotRowDesc.GetLength(0), pivotColDesc);

                LogMsg("GetPivotData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetCalculatorInputData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the Project Escalation Data from the open project
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string GetEscalationData(string pName)
        {
            // Returns the project escalation grid with column headers. UpdateEscData and AddNewEsc
            // write to the same engine.
            string result = string.Empty;
            try
            {
                LogMsg("GetEscalationData - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetEscalationData - Getting DataSet");
                string engine = "CProjectEscalationDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetEscalationData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] pivotRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] pivotColDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, pivotRowDesc.GetLength(0), pivotColDesc);

                LogMsg("GetEscalationData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetEscalationData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the Project Input Data Set Selections for the open project
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string GetInputViews(string pName)
        {
            // Lists the project's input views. The options get AddSimpleView, ProjectToken and
            // Type, and GetDataSet is called without a tpApp.GetGridOptions call beforehand.
            string result = string.Empty;
            try
            {
                LogMsg("GetInputViews - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetInputViews - Getting DataSet");
                string engine = "CInputViewListViewBuilder";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("AddSimpleView", "True");
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("Type", "Project");
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetInputViews - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] pivotRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] pivotColDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, pivotRowDesc.GetLength(0), pivotColDesc);

                LogMsg("GetInputViews - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetInputViews - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the inputView set Data from the project
        /// </summary>
        /// <param name="cmdData"></param>
        /// <returns></returns>
        private string GetInputViewsData(string cmdData)
        {
            // Expects exactly "projectPath;viewName;filterName", for example
            // "C:\Work\Plan.tpp;View1;Filter1". The part check is outside the try block, so a
            // wrong part count is caught by ProcessCommand, not by this method.
            string[] parts = cmdData.Split(';');
            if (parts.Length != 3) {
                throw new Exception("GetInputViewsData failed due to an invalid parameter: " + cmdData);
            }
            string pName = parts[0];
            string datasetName = parts[1];
            string clickFilterName = parts[2];
            string result = string.Empty;
            try
            {
                LogMsg("GetInputViewData - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetInputViewData - Getting DataSet");
                string engine = "CProjectElementInputViewDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("InputViewName", datasetName);
                gridopts.SetFeatureValue("FilterName", clickFilterName);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetInputViewData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] colDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc);

                LogMsg("GetInputViewData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetEscalationData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }


        /// <summary>
        /// Lists the project's filters from the filter engine. Like GetInputViews, it calls
        /// GetDataSet without tpApp.GetGridOptions.
        /// </summary>
        private string GetFilterNames(string pName)
        {
            string result = string.Empty;
            try
            {
                LogMsg("GetFilterNames - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetInputViewData - Getting DataSet");
                string engine = "CProjectElementFilterDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetFilterNames - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] colDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc);

                LogMsg("GetFilterNames - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetFilterNames - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Updates Esc Data with the values from Json
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateEscData(string data)
        {
            // Delegates to UpdateGridGeneric with the project escalation engine, passing the whole
            // request for tuple parsing; the reply is the one UpdateGridGeneric returns.
            LogMsg("UpdateEscData - Start");
            LogMsg("UpdateEscData - Calling UpdateGridGeneric");
            string result = UpdateGridGeneric(data, "CProjectEscalationDataEngine");

            LogMsg("UpdateEscData - Complete");
            return result;
        }

        /// <summary>
        /// Updates Activity Data with the values from Json
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateActivityData(string data)
        {
            // Delegates to UpdateGridGeneric with the activity engine; the whole request is passed
            // so the tuples can be parsed from it.
            LogMsg("UpdateActivityData - Start");
            LogMsg("UpdateActivityData - Calling UpdateGridGeneric");
            string result = UpdateGridGeneric(data, "CProjectElementActivityDataEngine");

            LogMsg("UpdateActivtyData - Complete");
            return result;
        }

        /// <summary>
        /// Updates Resource Data with the values from Json
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateResourceData(string data)
        {
            // Delegates to UpdateGridGeneric with the resource engine; the whole request is passed
            // so the tuples can be parsed from it.
            LogMsg("UpdateResourceData - Start");
            LogMsg("UpdateResourceData - Calling UpdateGridGeneric");
            string result = UpdateGridGeneric(data, "CProjectElementResourceDataEngine");

            LogMsg("UpdateResourceData - Complete");
            return result;
        }

        /// <summary>
        /// Updates Global Escalation Data with the values from Json
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateGlobalEscData(string data)
        {
            // Writes global escalation rows from the request. The engine gets no ProjectToken, yet
            // a project must be open for the ProjectOpen check to pass.
            string result = string.Empty;
            try
            {
                LogMsg("TPMid.UpdateGlobalEscData - Start");
                if (!ProjectOpen)
                {
                    throw new Exception("Project Not open");
                }

                LogMsg("TPMid.UpdateGridGeneric - setup grid");
                string engine = "CGlobalEscalationDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                tpApp.GetGridOptions(gridopts);

                LogMsg("TPMid.UpdateGridGeneric - Getting TP Dataset");
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("TPMid.UpdateGridGeneric - Getting RowCnt from JSON data");
                int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("TPMid.UpdateGridGeneric - {0} tuples", dataRowCnt));

                LogMsg("TPMid.UpdateGridGeneric - Getting Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);

                LogMsg("TPMid.UpdateGridGeneric - Updating dataset");
                tpInpDS.SetGrid(0, gridopts, values);

                LogMsg(string.Format("TPMid.UpdateGlobalEscData - Successfully updated dataset"));
                result = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("TPMid.UpdateGlobalEscData - error: {0} - Data: {1}", ex.ToString(), data));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Updates Calibration Data with the values from Json
        /// First deletes the 'user' calibration data from the project, then adds in the new data provided from Json.
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateCalibrationData(string data)
        {
            // Replaces calibrations in two steps. First, every calibration whose name contains
            // "Calibration" (a case-sensitive test) is deleted. Then the request tuples are sent
            // to the calibration engine through CreateDataSet. A name such as "MyCalibration 2" is
            // deleted, while "calib 1" is kept.
            LogMsg("UpdateCalibrationData - Start");
            string result = string.Empty;
            try
            {
                //Be aware, don't cache the CalibrationData because that will close the calibrations CYA
                if (!ProjectOpen)
                {
                    throw new Exception("Project Not open");
                }

                // The deletions happen before the JSON is parsed, so a malformed request still
                // leaves the matching calibrations deleted.
                foreach (Calibration cal in tpProj.Calibrations) {
                    if (cal.Name.Contains("Calibration")) {
                        cal.Delete();
                    }
                }

                LogMsg("UpdateCalibrationData - setup grid");
                string engine = "CProjectCalibrationDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);

                LogMsg("UpdateCalibrationData - Getting RowCnt from JSON data");
                int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("UpdateCalibrationData - {0} tuples", dataRowCnt));

                LogMsg("UpdateCalibrationData - Getting Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);

                LogMsg("UpdateCalibrationData - Updating dataset");
                tpInpDS = (DataSet)tpApp.CreateDataSet(gridopts, values);
                DataSetAvailable = true;

                LogMsg("UpdateCalibrationData - Successfully updated dataset");
                result = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("UpdateCalibrationData - error: {0} - Data: {1}", ex.ToString(), data));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Runs the project calibrations
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string RunCalibrations(string data)
        {
            // Runs every calibration of the held project, then returns the calibration engine's
            // grid 0 with headers. A failure in any Run stops the loop and is answered with an
            // Error reply straight away, without a log line. No project is opened by name, so
            // tpProj must already be set.
            string result = string.Empty;

            // Run then send back the error if any, because I don't really understand what the eventually
            // consequence of a bad run is going to do for my need to collect some data afterward.
            try {
                foreach (Calibration cal in this.tpProj.Calibrations) {
                    cal.Run();
                }

            } catch (Exception ex) {
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
                return result;
            }

            try
            {
                // With no ';', IndexOf gives -1 and Substring(0) returns the whole string, so this
                // split does not throw.
                int target = data.IndexOf(";");
                string pName = data.Substring(target + 1);
                LogMsg("RunCalibrations - Getting DataSet");
                string engine = "CProjectCalibrationDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("RunCalibrations - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] colDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, rowDesc.GetLength(0), colDesc);

                LogMsg("RunCalibrations - Complete");

                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("RunCalibrations - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        private string AddNewEsc(string data)
        {
            // Adds project escalations by sending the request tuples to the escalation engine
            // through CreateDataSet. No GetGridOptions call is made, and success is answered with
            // an empty string.
            string result = string.Empty;
            try
            {
                LogMsg("AddNewEsc - Start");
                if (!this.ProjectOpen)
                {
                    throw new Exception("Project Not open");
                }

                LogMsg("AddNewEsc - Getting RowCnt from JSON data");
                int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("AddNewEsc - {0} tuples", dataRowCnt));

                LogMsg("AddNewEsc - Getting Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);

                LogMsg("AddNewEsc - Create Dataset");
                string engine = "CProjectEscalationDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.CreateDataSet(gridopts, values);
            }
            catch (Exception ex)
            {
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Adds a new Global escalation to the setup for the user
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public string AddGlobalEsc(string data) {
            // Public entry that adds global escalations through CreateDataSet on the global
            // escalation engine. The JSON is parsed before the try block, so parse failures
            // propagate to the caller; only the dataset creation is caught here.
            string result = string.Empty;

            LogMsg("TPMid.AddGlobalEsc - Getting RowCnt from JSON data");
            int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
            LogMsg(string.Format("TPMid.AddGlobalEsc - {0} tuples", dataRowCnt));

            LogMsg("TPMid.AddGlobalEsc - Getting Object array from JSON data");
            object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);
            try
            {
                LogMsg("TPMid.AddGlobalEsc");
                string engine = "CGlobalEscalationDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                tpApp.CreateDataSet(gridopts, values);
                result = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);
            }
            catch (Exception ex) {
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }
            return result;
        }

        /// <summary>
        /// Removes the selected Global escalation from the setup for the user
        /// </summary>
        /// <param name="escalName"></param>
        /// <returns></returns>
        public string RemoveGlobalEscalation(string escalName) {
            // Deletes the named global escalation when ItemByName finds one. Success is the plain
            // text "SUCCESS", not a JSON reply. When ItemByName returns null, nothing is deleted
            // and the reply is still "SUCCESS".
            string result = "SUCCESS";
            try
            {
                GlobalEscalation escalDel = tpApp.GlobalEscalations.ItemByName(escalName);
                if (escalDel != null)
                {
                    escalDel.Delete();
                }
            }
            catch (Exception ex)
            {
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }
            return result;
        }

        private string AddNewWorksheetSet(string data)
        {
            // Creates a worksheet set from "projectPath;setName;country;escalation", for example
            // "C:\Work\Plan.tpp;WS1;C1;E1". The country must exactly match an application country
            // name and the escalation a project escalation name. Success is answered with an empty
            // string.
            string result = string.Empty;
            try
            {
                LogMsg("AddNewWorksheetSet - Start");
                if (!ProjectOpen)
                {
                    throw new Exception("Project Not open");
                }

                // Exactly four parts are required, so a request with a ';' inside any field is
                // rejected.
                string[] newWSParams = Regex.Split(data, ";");
                if (newWSParams.Length != 4) {
                    throw new Exception("New Worksheet Set cannot be created due to missing data from string: " + data);
                }

                // This local projName hides the field of the same name and holds the first part of
                // the request.
                string projName = newWSParams[0];
                string wsName = newWSParams[1];
                string country = newWSParams[2];
                string esc = newWSParams[3];

                // The project is opened or reused from the first part before the other names are
                // checked against it.
                this.tpProj = this.GetProjectFromFile(projName);

                Country wsCountry = null;
                // All countries are scanned, and the last exact match is kept.
                foreach (Country cnty in tpApp.Countries) {
                    if (cnty.Name == country)
                    {
                        wsCountry = cnty;
                    }
                }
                if (wsCountry == null) {
                    throw new Exception("Country: " + country + " is not a valid country name");
                }

                Escalation wsEsc = null;
                // Escalations are searched in the project, not in the Application, so the set can
                // only use an escalation the project holds.
                foreach (Escalation escal in tpProj.Escalations) {
                    if (escal.Name == esc) {
                        wsEsc = escal;
                    }
                }

                if (wsEsc == null) {
                    throw new Exception("Escalation: " + esc + " was not found in project " + projName);
                }

                // New receives the set name plus the Country and Escalation objects found above.
                this.tpProj.WorksheetSets.New(wsName, wsCountry, wsEsc);
            }
            catch (Exception ex)
            {
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Answers the application's default country and escalation as plain "country;escalation"
        /// text, creating the Application if needed.
        /// </summary>
        private string GetDefaultCountryEscNames(string pName) {

            if (tpApp == null) {
                tpApp = new TruePlanningApi_16_4.Application();
            }

            // Each property's current value is turned into text; country C1 and escalation E1 give
            // the reply "C1;E1".
            string defaultCountry = tpApp.Properties["Default Country"].Value.ToString();
            string defaultEscal = tpApp.Properties["Default Escalation"].Value.ToString();
            string ret = defaultCountry + ";" + defaultEscal;
            return ret;
        }

        /// <summary>
        /// Sets the default country, escalation and PPP year from "country;escalation;year". Fewer
        /// than three parts, or no Application, throws; with no try block here, ProcessCommand
        /// turns that into an Error reply. Success is the plain text "Success".
        /// </summary>
        private string SetDefaultCountryEscNames(string defaults)
        {
            // Parts after the third are not read.
            string[] parts = Regex.Split(defaults, ";");
            tpApp.Properties["Default Country"].Value = parts[0];
            tpApp.Properties["Default Escalation"].Value = parts[1];
            tpApp.Properties["Default PPP Year"].Value = parts[2];
            return "Success";
        }

        /// <summary>
        /// Gets the Project Properties for the open project
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string GetProjectProperties(string pName)
        {
            // Returns project-level properties from the project engine with headers. Array cells
            // are flattened with ConvertToStrings, so they travel as bracketed text.
            string result = string.Empty;
            try
            {
                LogMsg("GetProjectProperties - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }
               
                tpProj = GetProjectFromFile(pName);

                LogMsg("GetProjectProperties - Getting DataSet");
                string engine = "CProjectDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetProjectProperties - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] pivotRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] pivotColDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                ConvertToStrings(ref dataGrid);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, pivotRowDesc.GetLength(0), pivotColDesc);

                LogMsg("GetProjectProperties - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetProjectProperties - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Updates Underlying GridName (i.e. the ...DataEngine -  MaxAppsLogic Data Class/Engine) with the values from Json
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateProjectPropertyData(string data)
        {
            // Writes project properties back to the project in tpProj. There is no try block and
            // no ProjectOpen check, so any failure, such as a null tpProj or tpApp, reaches
            // ProcessCommand's catch block. Array cells are converted with
            // ConvertToObjectDoubleArrays before SetGrid.
            LogMsg("UpdateProjectPropertyData - Start");
            string engine = "CProjectDataEngine";
            GridOptions gridopts = tpApp.NewGridOptions(engine);
            gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
            tpApp.GetGridOptions(gridopts);

            tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);

            int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
            LogMsg(string.Format("UpdateProjectPropertyData - {0} tuples", dataRowCnt));

            LogMsg("UpdateProjectPropertyData - Getting Object array from JSON data");
            object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);
            ConvertToObjectDoubleArrays(ref values);

            tpInpDS.SetGrid(0, gridopts, values);

            LogMsg("UpdateProjectPropertyData - Complete");
            return JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);
        }



        /// <summary>
        /// Fetches one named grid of the input engine and returns its raw parts instead of JSON:
        /// Item1 is the grid, Item2 the row descriptor, Item3 the column descriptor, and Item4 an
        /// Error reply or an empty string. It returns null for an empty name or a DataSet with no
        /// grids. On an exception it returns a tuple with null grids and the error text.
        /// </summary>
        private Tuple<object[,], object[,], object[,], string> GetUncertaintyRawData(string pName, string dataType)
        {
            Tuple<object[,], object[,], object[,], string> raw = null;
            string result = string.Empty;
            try
            {
                LogMsg("GetUncertaintyRawData - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return null;
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetUncertaintyRawData - Getting DataSet");
                string engine = "CProjectElementInputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                // dataType is passed straight through as the GridName that selects which grid the
                // engine returns.
                gridopts.SetFeatureValue("GridName", dataType);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetUncertaintyRawData" + dataType + "Data - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return null; // early out
                }

                object[,] infoRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] infoColDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                LogMsg("GetUncertaintyRawData" + dataType + "Data - Complete");
                raw = new Tuple<object[,], object[,], object[,], string>(dataGrid, infoRowDesc, infoColDesc, string.Empty);
                tpInpDS.ClearDataButKeepThisGrid("SelectionListId");
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetUncertaintyRawData{0}Data - error: {1}", dataType, ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
                raw = new Tuple<object[,], object[,], object[,], string>(null, null, null, result);
            }

            return raw;
        }

        /// <summary>
        /// Gets the Uncertainty Data from the project
        /// </summary>
        /// <param name="cmdData"></param>
        /// <returns></returns>
        private string GetUncertaintyData(string cmdData)
        {
            // Expects exactly "projectPath;gridName". The check is outside any try block, so a
            // wrong part count goes straight to ProcessCommand's catch block.
            string[] parts = cmdData.Split(';');
            if (parts.Length != 2) {
                throw new Exception("GetUncertaintyData failed due to an invalid parameter: " + cmdData);
            }

            string pName = parts[0];
            string dataType = parts[1];

            Tuple<object[,], object[,], object[,], string> raw = GetUncertaintyRawData(pName, dataType);
            // A null tuple, from an empty name or an empty DataSet, makes this read throw, and
            // ProcessCommand reports it as an Error reply. An empty Item4 means the grids are
            // present and are serialised below.
            string result = raw.Item4;
            if (String.IsNullOrEmpty(result))
            {
                // Counts are taken as in the other readers: the grid's first dimension for tuples
                // and the row descriptor's first dimension for rows.
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, raw.Item1, raw.Item1.GetLength(0), raw.Item2.GetLength(0), raw.Item3);
            }

            return result;
        }

        /// <summary>
        /// Updates Uncertainty Data with the values from Json
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateUncertaintyData(string data)
        {
            // Command data has the form "projectPath~!~gridName;columnList"; for example
            // "C:\Work\Plan.tpp~!~GridA;[…]" gives pName "C:\Work\Plan.tpp" and gridName "GridA".
            // The named grid is fetched with that column subset and overwritten with the request
            // tuples. Success gives an empty string, and an empty path gives null.
            string result = string.Empty;
            string gridName = string.Empty;
            try
            {
                List<string> parts = JsonTools.ProcessForCmdAndCmdData(data);
                string cmdData = string.Empty;
                string cmd = string.Empty;
                if (parts.Count() > 0)
                {
                    cmd = parts.First();
                }
                if (parts.Count() > 1)
                {
                    cmdData = parts[1];
                }

                int target = cmdData.IndexOf(";");
                string columnList = cmdData.Substring(target + 1);
                string pNameAndGridName = cmdData.Substring(0, target);
                string[] sepNameGrid = Regex.Split(pNameAndGridName, "~!~");
                string pName = sepNameGrid[0];
                // Without the "~!~" separator the split yields one part, so this index throws and
                // the reply is an Error.
                gridName = sepNameGrid[1];
                LogMsg("UpdateUncertaintyData - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return null;
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("UpdateUncertaintyData - Getting DataSet");
                string engine = "CProjectElementInputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("GridName", gridName);
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnList);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("UpdateUncertaintyData - Getting RowCnt from JSON data");
                int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("UpdateUncertaintyData - {0} tuples", dataRowCnt));

                LogMsg("UpdateUncertaintyData - Getting Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);

                tpInpDS.SetGrid(0, gridopts, values);
                LogMsg("UpdateUncertaintyData" + gridName + "Data - Complete");
                tpInpDS.ClearDataButKeepThisGrid("SelectionListId");
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("UpdateUncertaintyData{0}Data - error: {1}", gridName, ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        private void Bootstrap(string data)
        {
        }

        /// <summary>
        /// Writes each tuple as four quoted CSV fields: a constant 1 followed by the first three
        /// columns, so (2, 3, "x") becomes "1","2","3","x". Unlike the other dumps, it creates or
        /// truncates the file whether or not it already exists.
        /// </summary>
        private void DumpTupleToFile(object[,] data, string fileName) {
            int tupCnt = data.GetLength(0);
            List<string> lines = new List<string>();
            for (int i = 0; i < tupCnt; i++)
            {
                string line = string.Format("\"{0}\",\"{1}\",\"{2}\",\"{3}\"", 1, data[i, 0], data[i, 1], data[i, 2]);
                lines.Add(line);
            }

            using (StreamWriter sw = new StreamWriter(fileName, false))
            {
                foreach (string line in lines) {
                    sw.WriteLine(line);
                }

                sw.Flush();
                sw.Close();
            }
        }

        /// <summary>
        /// Gets the Units grid subset of the input data for the open project, returned as a sparse grid of data 
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetInputSubsetUnits(string data)
        {
            // Expects "projectPath;columnList" and returns only the input engine's grid selected
            // by GridName "Units" for those columns, without headers.
            string result = string.Empty;
            try
            {
                LogMsg("GetInputSubsetUnits  getting project");
                int target = data.IndexOf(";");
                string columnList = data.Substring(target + 1);
                string pName = data.Substring(0, target);
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetInputSubsetUnit- setup header subset");
                string engine = "CProjectElementInputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("GridName", "Units");
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnList);

                LogMsg("GetInputSubsetUnits - Getting DataSet");
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetInputSubsetUnits - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    return string.Empty; // early out
                }

                object[,] inpRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int inpRowCnt = dataGrid.GetLength(0);

                result = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, dataGrid, inpRowCnt, inpRowDesc.GetLength(0));

                LogMsg("GetInputSubsetUnits - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearDataButKeepThisGrid("SelectionListId");
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetInputSubsetUnits - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the Units grid subset of the metric data for the open project, returned as a sparse grid of data 
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetMetricSubsetUnits(string data)
        {
            // Metric counterpart of GetInputSubsetUnits. Its DataSet is stored in tpInpDS, not
            // tpMetDS.
            string result = string.Empty;
            try
            {
                LogMsg("GetMetricSubsetUnits getting project");
                int target = data.IndexOf(";");
                string columnList = data.Substring(target + 1);
                string pName = data.Substring(0, target);
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetMetricSubsetUnits- setup header subset");
                string engine = "CProjectElementMetricDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("GridName", "Units");
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnList);

                LogMsg("GetMetricSubsetUnits - Getting DataSet");
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetMetricSubsetUnits - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    return string.Empty; // early out
                }

                object[,] inpRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int inpRowCnt = dataGrid.GetLength(0);

                result = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, dataGrid, inpRowCnt, inpRowDesc.GetLength(0));

                LogMsg("GetMetricSubsetUnits - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetMetricSubsetUnits - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Flattens array cells of a tuple grid in place so JsonTools sends them as text. A value
        /// cell holding an object[] becomes "[a,b]", built from each element's text; for example
        /// {"a","b"} gives "[a,b]". Other cells are left untouched.
        /// </summary>
        private void ConvertToStrings(ref object[,] data)
        {
            // Only the third column of each tuple is examined; columns 0 and 1 hold the row and
            // column indices.
            int tupCnt = data.GetLength(0);
            for (int i = 0; i < tupCnt; i++)
            {
                // A null value cell is left as it is. The test matches any type
                // name containing "object", i.e. object[].
                if (data[i, 2] != null && data[i, 2].GetType().ToString().ToLower().Contains("object"))
                {
                    object[] values = data[i, 2] as object[];
                    int len = values.GetLength(0);
                    if (len > 0)
                    {
                        StringBuilder sb = new StringBuilder();
                        sb.Append("[");
                        for (int j = 0; j < len; j++)
                        {
                            // The builder holds only "[" before the first element, so a length
                            // above 1 means an element has been written and a comma is needed.
                            if (sb.Length > 1)
                            {
                                sb.Append(",");
                            }
                            sb.Append(values[j]);
                        }
                        sb.Append("]");
                        data[i, 2] = sb.ToString();
                    }
                    else {
                        // An empty array becomes an empty string, not "[]".
                        data[i, 2] = string.Empty;
                    }
                }
            }
        }


        /// <summary>
        /// Allows json to return decimals as we need them (like -0.55), where as when it gets integrated into an string
        /// (no quotes) or int (no decimal point) we don't get what we are expecting (ie. ".55!!"
        /// </summary>
        /// <param name="data"></param>
        private void ConvertToStringsDecimalSafe(ref object[,] data)
        {
            // Walks the grid the same way as ConvertToStrings, but wraps each element in double
            // quotes: {-0.55, 3} gives ["-0.55","3"], keeping the leading zero and sign as text.
            int tupCnt = data.GetLength(0);
            for (int i = 0; i < tupCnt; i++)
            {
                if (data[i, 2] != null && data[i, 2].GetType().ToString().ToLower().Contains("object"))
                {
                    object[] values = data[i, 2] as object[];
                    int len = values.GetLength(0);
                    if (len > 0)
                    {
                        StringBuilder sb = new StringBuilder();
                        sb.Append("[");
                        for (int j = 0; j < len; j++)
                        {
                            if (sb.Length > 1)
                            {
                                sb.Append(",");
                            }
                            // The null-conditional call turns a null element into "" instead of
                            // throwing.
                            sb.Append("\"" + values[j]?.ToString() + "\"");
                        }
                        sb.Append("]");
                        data[i, 2] = sb.ToString();
                    }
                    else
                    {
                        data[i, 2] = string.Empty;
                    }
                }
            }
        }


        /// <summary>
        /// Reverses the flattening for writes: a value cell whose text contains '[' is replaced by
        /// an object[] of strings. Quoted lists are split at "," between quotes, so ["1,5","2"]
        /// gives {"1,5","2"}. Unquoted lists are split at every comma, so [1,2] gives {"1","2"}.
        /// Null cells, empty cells and cells without '[' are left unchanged.
        /// </summary>
        private void ConvertToObjectArrays(ref object[,] data)
        {
            int tupCnt = data.GetLength(0);
            for (int i = 0; i < tupCnt; i++)
            {
                if (data[i, 2] != null && !string.IsNullOrEmpty(data[i, 2].ToString()))
                {
                    string tmp = data[i, 2].ToString();
                    if (tmp.Contains("["))
                    {
                        //This is a heuristic - great!!!
                        //The input data for temporals uses ["2012","2014","2015"] therefore if we find the starting "[\" and the trailing "\"]"
                        //which signifies its an array of strings - and we don't want the temporals to be treated as 2012, 2014, 2015 which is what we
                        //get if we 'blithly' use the replace. To improve on the heuristic we could look at the actual TP data type accompanying the
                        //sypciifc piece of data, that would improve the chances of it being unique - I don't know what if any other types of data have
                        //this form, or how they would be treated.
                        string[] numbers;
                        if (tmp.Contains("[\"") && tmp.Contains("\"]")) {
                            tmp = tmp.Replace("[\"", "");
                            tmp = tmp.Replace("\"]", "");
                            numbers = tmp.Split(new string[] { "\",\"" }, StringSplitOptions.RemoveEmptyEntries);
                        }
                        else {
                            tmp = tmp.Replace("[", "");
                            tmp = tmp.Replace("]", "");
                            // Regex.Split keeps empty pieces, so "[]" becomes an array holding one
                            // empty string.
                            numbers = Regex.Split(tmp, ",");
                        }
                        object[] values = new object[numbers.Length];
                        for (int j = 0; j < numbers.Length; j++)
                        {
                            values[j] = numbers[j];
                        }
                        data[i, 2] = values;
                    }
                }
            }
        }

        /// <summary>
        /// Parses the same way as ConvertToObjectArrays, but each piece that reads as a number
        /// becomes a double and the rest stay strings; for example "[1.5,abc]" gives {1.5, "abc"}.
        /// </summary>
        private void ConvertToObjectDoubleArrays(ref object[,] data)
        {
            int tupCnt = data.GetLength(0);
            for (int i = 0; i < tupCnt; i++)
            {
                if (data[i, 2] != null && !string.IsNullOrEmpty(data[i, 2].ToString()))
                {
                    string tmp = data[i, 2].ToString();
                    if (tmp.Contains("["))
                    {
                        //This is a heuristic - great!!!
                        //The input data for temporals uses ["2012","2014","2015"] therefore if we find the starting "[\" and the trailing "\"]"
                        //which signifies its an array of strings - and we don't want the temporals to be treated as 2012, 2014, 2015 which is what we
                        //get if we 'blithly' use the replace. To improve on the heuristic we could look at the actual TP data type accompanying the
                        //sypciifc piece of data, that would improve the chances of it being unique - I don't know what if any other types of data have
                        //this form, or how they would be treated.
                        string[] numbers;
                        if (tmp.Contains("[\"") && tmp.Contains("\"]"))
                        {
                            tmp = tmp.Replace("[\"", "");
                            tmp = tmp.Replace("\"]", "");
                            numbers = tmp.Split(new string[] { "\",\"" }, StringSplitOptions.RemoveEmptyEntries);
                        }
                        else
                        {
                            tmp = tmp.Replace("[", "");
                            tmp = tmp.Replace("]", "");
                            numbers = Regex.Split(tmp, ",");
                        }
                        object[] values = new object[numbers.Length];
                        for (int j = 0; j < numbers.Length; j++)
                        {
                            double temp;
                            // Uses the invariant culture to parse, so "1.5" is read with a dot
                            // decimal separator whatever the machine culture.
                            if (double.TryParse(numbers[j], NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out temp))
                            {
                                // Thousands separators are accepted, which only matters for quoted
                                // elements: ["1,000"] gives 1000.0, while the unquoted [1,000] has
                                // already been split into "1" and "000".
                                values[j] = temp;
                            }
                            else {
                                values[j] = numbers[j];
                            }
                        }
                        data[i, 2] = values;
                    }
                }
            }
        }


        /// <summary>
        /// Updates Underlying Units Data Grid with the values from Json
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateInputUnits(string data)
        {
            // Writes the input engine's units grid. It takes the same "projectPath;columnList"
            // command data as UpdateProject, adds GridName "Units", and binds to the project in
            // tpProj.
            string result = string.Empty;
            try
            {
                LogMsg("UpdateInputUnits - Start");
                if (!this.ProjectOpen)
                {
                    throw new Exception("Project Not open");
                }

                LogMsg("UpdateInputUnits - Getting input list from Json");
                List<string> parts = JsonTools.ProcessForCmdAndCmdData(data);
                string cmdData = string.Empty;
                string cmd = string.Empty;
                if (parts.Count() > 0)
                {
                    cmd = parts.First();
                }
                if (parts.Count() > 1)
                {
                    cmdData = parts[1];
                }

                int target = cmdData.IndexOf(";");
                string columnList = cmdData.Substring(target + 1);
                string pName = cmdData.Substring(0, target);
                LogMsg("UpdateInputUnits- setup header subset");
 
                string engine = "CProjectElementInputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                gridopts.SetFeatureValue("GridName", "Units");
                tpApp.GetGridOptions(gridopts);
                gridopts.SetFeatureList("ColumnInfo", columnList);

                LogMsg("UpdateInputUnits - Getting TP Dataset");
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("UpdateInputUnits - Getting RowCnt from JSON data");
                int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("UpdateInputUnits - {0} tuples", dataRowCnt));

                LogMsg("UpdateInputUnits- Getting Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);

                LogMsg("UpdateInputUnits - Updating dataset");
                tpInpDS.SetGrid(0, gridopts, values);

                LogMsg(string.Format("UpdateInputUnits - Successfully updated dataset"));
                result = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("UpdateInputUnits - error: {0} - Data: {1}", ex.ToString(), data));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Gets the Wizard Input data for the open project
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        private string GetWizardData(string pName)
        {
            // Returns the wizard input engine's grid 0 for pName with column headers.
            // UpdateWizardData writes to the same engine.
            string result = string.Empty;
            try
            {
                LogMsg("GetWizardData - Getting project");
                if (string.IsNullOrEmpty(pName))
                {
                    return "Valid Project Name not provided";
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("GetWizardData - Getting DataSet");
                string engine = "CProjectElementWizardInputDataEngine";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                LogMsg("GetWizardData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1 )
                {
                    return string.Empty; // early out
                }

                object[,] pivotRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] pivotColDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] dataGrid = (object[,])tpInpDS.GetGrid(0);
                int dataRowCnt = dataGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, dataGrid, dataRowCnt, pivotRowDesc.GetLength(0), pivotColDesc);

                LogMsg("GetWizardData - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetWizardData - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Builds the template wizard questions and replies of the open project as a sparse grid
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetWizardDataOrig(string data)
        {
            // Builds the wizard grid by hand from the project's template wizards instead of
            // reading an engine. Row 0 holds five header labels. Each template, in name order,
            // gets a row with its name in column 0. Each input then gets its own row with the
            // question in column 1 and, when the value is not empty, the reply in column 2.
            string result = string.Empty;
            try
            {
                LogMsg("GetWizardDataOrig - Start");
                if (!this.ProjectOpen)
                {
                    throw new Exception("Project Not open");
                }

                int rowCnt = 0;
                // The sorted dictionary orders templates by name. Its Add throws on a duplicate
                // template name, which ends in an Error reply.
                SortedDictionary<string, List<Tuple<string, string>>> mapTemplate2ListOfTanslationTuples = new SortedDictionary<string, List<Tuple<string, string>>>();
                foreach (TemplateWizard template in tpProj.TemplateWizards) {
                    List<Tuple<string, string>> anInputOptionList = new List<Tuple<string, string>>();
                    foreach (WizardInput input in template.Inputs) {
                        anInputOptionList.Add(new Tuple<string, string>(input.Name, input.Value.ToString()));
                        rowCnt++;
                    }
                    mapTemplate2ListOfTanslationTuples.Add(template.Name, anInputOptionList);
                    LogMsg(string.Format($"GetWizardDataOrig - Added WizardTemplate: {template.Name} rowCnt = {rowCnt}"));
                }

                //Max Tuple Count = ( rowCnt * 2 ) + sectionCount + fixedHeaderRowCount
                // where sectionCount = mapTemplate2ListOfTanslationTuples.count and fixedHeaderRowCount = 5
                int tupRowCnt = (rowCnt * 2) + mapTemplate2ListOfTanslationTuples.Keys.Count() + 5;
                LogMsg(string.Format($"GetWizardDataOrig - tupRowCnt: {tupRowCnt}"));

                // Example: one template "T" with inputs A="1" and B="" gives rowCnt 2, so 10
                // tuples are allocated. The headers use 5, T uses 1, A uses 2 and B uses 1,
                // leaving one null tuple, and secondVal ends at 4.
                object[,] values = new object[tupRowCnt, 3];

                // Write table headers
                values[0, 0] = 0;   //firstVal
                values[0, 1] = 0;   //secondVal
                values[0, 2] = "Wizard Name";    //thirdVal
                values[1, 0] = 0;
                values[1, 1] = 1;
                values[1, 2] = "Question Text";
                values[2, 0] = 0;
                values[2, 1] = 2;
                values[2, 2] = "Reply";
                values[3, 0] = 0;
                values[3, 1] = 3;
                values[3, 2] = "Units";
                values[4, 0] = 0;
                values[4, 1] = 4;
                values[4, 2] = "Description";

                //Populate the object array with the pertinent data
                int currFirstVal = 5;
                int secondVal = 1;
                foreach (var aSet in mapTemplate2ListOfTanslationTuples)
                {
                    // secondVal is the output row index: the template's name row first, then one
                    // new row per input.
                    values[currFirstVal, 0] = secondVal;
                    values[currFirstVal, 1] = 0;
                    values[currFirstVal, 2] = aSet.Key;
                    currFirstVal++;
                    secondVal++;
                    foreach (var aTuple in aSet.Value)
                    {
                            values[currFirstVal, 0] = secondVal;
                            values[currFirstVal, 1] = 1;
                            values[currFirstVal, 2] = aTuple.Item1;
                            currFirstVal++;
                        
                            if (!string.IsNullOrEmpty(aTuple.Item2))
                            {
                                values[currFirstVal, 0] = secondVal;
                                values[currFirstVal, 1] = 2;
                                values[currFirstVal, 2] = aTuple.Item2;
                                currFirstVal++;
                            }
                            secondVal++;
                    }
                }
                // secondVal is passed as the row count, since rows 0 to secondVal - 1 have been
                // written.
                result = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, values, tupRowCnt, secondVal);
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetWizardDataOrig - error: {0} - Data: {1}", ex.ToString(), data));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }


        /// <summary>
        /// Updates the wizard input data of the open project
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateWizardData(string data)
        {
            // Writes wizard input values from the request into the wizard engine's grid 0, bound
            // to the project in tpProj. The existing grid 0 is fetched before the write.
            string engine = "CProjectElementWizardInputDataEngine";
            string result = string.Empty;
            try
            {
                LogMsg("UpdateWizardData - Start");
                if (!ProjectOpen)
                {
                    throw new Exception("Project Not open");
                }

                LogMsg("UpdateWizardData - setup grid");
                string gridName = engine;
                GridOptions gridopts = tpApp.NewGridOptions(gridName);
                gridopts.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridopts);

                LogMsg("UpdateWizardData - Getting TP Dataset");
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                DataSetAvailable = true;

                object[,] tmpData = (object[,])tpInpDS.GetGrid(0);

                LogMsg("UpdateWizardData - Getting RowCnt from JSON data");
                int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("UpdateWizardData - {0} tuples", dataRowCnt));

                LogMsg("UpdateWizardData - Getting Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, dataRowCnt);

                LogMsg("UpdateWizardData - Updating dataset");
                tpInpDS.SetGrid(0, gridopts, values);

                LogMsg(string.Format("UpdateWizardData - Successfully updated dataset"));
                result = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("UpdateWizardData - error: {0} - Data: {1}", ex.ToString(), data));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Updates the template wizard inputs of the project and runs each updated wizard
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string UpdateWizardDataOrig(string data)
        {
            // Reverses GetWizardDataOrig. The request tuples are rebuilt into a dense table and
            // grouped into question-and-reply pairs under each wizard name. The pairs are applied
            // to the matching template wizards, which are then run. Of the command data
            // "projectPath;…", only the path is used, to reopen the project.
            string result = string.Empty;
            try
            {
                LogMsg("UpdateWizardDataOrig- Start");
                if (!this.ProjectOpen)
                {
                    throw new Exception("Project Not open");
                }

                LogMsg("UpdateWizardDataOrig- Getting input list from Json");
                List<string> parts = JsonTools.ProcessForCmdAndCmdData(data);
                string cmdData = string.Empty;
                string cmd = string.Empty;
                if (parts.Count() > 0)
                {
                    cmd = parts.First();
                }
                if (parts.Count() > 1)
                {
                    cmdData = parts[1];
                }

                int target = cmdData.IndexOf(";");
                string pName = cmdData.Substring(target + 1);
                string noBasePath = cmdData.Substring(0, target);

                LogMsg("UpdateWizardDataOrig - Getting RowCnt from JSON data");
                int dataRowCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg(string.Format("UpdateWizardDataOrig - {0} tuples", dataRowCnt));

                LogMsg("UpdateWizardDataOrig - Getting Object array from JSON data");
                // Find the group count and the cell count of the sparse grid, so it can be rebuilt as a dense grid.
                object[,] aGrid = JsonTools.GetGridFromJson(data, dataRowCnt);
                int tupCnt = aGrid.GetLength(0);

                // grpCnt and cellCnt end as the largest row and column index plus one; tuples with
                // rows up to 4 and columns up to 2 give a 5-by-3 table.
                int grpCnt = 0;
                int cellCnt = 0;
                for (int i = 0; i < tupCnt; i++)
                {
                    if (aGrid[i, 0] != null && !string.IsNullOrEmpty(aGrid[i, 0].ToString()))
                    {
                        // Indices go through ToString before parsing, so both numeric and text
                        // indices are accepted, but non-integer text throws.
                        int incomingGrpId = Convert.ToInt32(aGrid[i, 0].ToString());
                        if (incomingGrpId > grpCnt) {
                            grpCnt = incomingGrpId;
                        }
                    }

                    if (aGrid[i, 1] != null && !string.IsNullOrEmpty(aGrid[i, 1].ToString()))
                    {
                        int incomingCellId = Convert.ToInt32(aGrid[i, 1].ToString());
                        if (incomingCellId > cellCnt)
                        {
                            cellCnt = incomingCellId;
                        }
                    }
                }

                cellCnt++;
                grpCnt++;
    
                object[,] tmp = new object[grpCnt, cellCnt];
                for (int i = 0; i < tupCnt; i++)
                {
                    // Only tuples with a non-empty value are placed. Their row and column cells
                    // must then parse as integers, or Convert.ToInt32 throws.
                    if (aGrid[i, 2] != null && !string.IsNullOrEmpty(aGrid[i, 2].ToString())) {
                        int grpId = Convert.ToInt32(aGrid[i, 0].ToString());
                        int cellId = Convert.ToInt32(aGrid[i, 1].ToString());
                        tmp[grpId, cellId] = aGrid[i, 2];
                    }
                }

                //Convert single array data back into usable bits and pieces
                SortedList<string, List<Tuple<string, string>>> mapTemplate2ListOfTanslationTuples = new SortedList<string, List<Tuple<string, string>>>();
                string tempWizName = string.Empty; 
                tupCnt = tmp.GetLength(0);
                for (int i = 0; i < tupCnt; i++) {
                    // A row with text in column 0 starts a new wizard group; the header row
                    // "Wizard Name" counts as one too. Later rows add a (question, reply) pair to
                    // the most recent group when columns 1 and 2 both hold text.
                    if (tmp[i, 0] != null && !string.IsNullOrEmpty(tmp[i, 0].ToString()))
                    {
                        tempWizName = tmp[i, 0].ToString();
                        if (!mapTemplate2ListOfTanslationTuples.Keys.Contains(tempWizName))
                        {
                            mapTemplate2ListOfTanslationTuples.Add(tempWizName, new List<Tuple<string, string>>());
                        }
                    }
                    else {
                        string wzName = string.Empty;
                        string wzRpy = string.Empty;
                        if (tmp[i, 1] != null && !string.IsNullOrEmpty(tmp[i, 1].ToString())
                            && tmp[i, 2] != null && !string.IsNullOrEmpty(tmp[i, 2].ToString()))
                        {
                            mapTemplate2ListOfTanslationTuples[tempWizName].Add(new Tuple<string, string>(tmp[i, 1].ToString(), tmp[i, 2].ToString()));
                        }
                    }
                }

                // OpenProject closes the open project, even when it is the same file, and opens
                // noBasePath again, so the templates below come from a new project object.
                this.OpenProject(noBasePath);
                foreach (TemplateWizard template in tpProj.TemplateWizards)
                {
                    //If there is a reason to trigger always run at the end
                    bool updateWasMade = false;
                    if (mapTemplate2ListOfTanslationTuples.Keys.Contains(template.Name))
                    {
                        List<Tuple<string, string>> inputPropsToUpd = mapTemplate2ListOfTanslationTuples[template.Name];
                        foreach (var inputProps in inputPropsToUpd) {
                            // Pairs whose reply is exactly "Destroyer" are skipped and do not
                            // count as an update.
                            if (inputProps.Item2 != "Destroyer") {
                                // The input is found by the question text the client sent back in
                                // column 1.
                                template.Inputs.ItemByName(inputProps.Item1).Value = inputProps.Item2;
                                updateWasMade = true;
                            }
                        }
                    }

                    // A template runs only if at least one of its inputs was set, and it runs
                    // once, after all of them are set.
                    if (updateWasMade) {
                        template.Run();
                    } 
                }

                LogMsg(string.Format("UpdateWizardDataOrig - Successfully updated dataset"));
                result = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("UpdateWizardDataOrig - error: {0} - Data: {1}", ex.ToString(), data));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Shuts the Application down and drops the reference; with no Application it does nothing.
        /// It neither closes the project nor clears tpProj, so CreateProject closes the project
        /// before calling it.
        /// </summary>
        private void CloseApplication()
        {
            if (tpApp != null)
            {
                LogMsg("CloseApplication");
                tpApp.CloseApplication();
                tpApp = null;
            }
        }
    }
}

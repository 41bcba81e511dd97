/*
 * Sends TruePlanning project commands to a helper process over a local named pipe and turns the
 * JSON replies into lists of TPTuple or into plain strings. Most public methods are thin wrappers
 * that pass a command name to one of four private helpers: GetGenericData,
 * GetGenericDataWithSelections, SetGenericData or RunGenericCmd. Each call opens a fresh
 * connection through GetNamedPipe, which launches TPMidApp when nothing answers. The server's
 * first message must equal clientId, after which one JSON command is written and one reply read
 * before the pipe is disposed. Read helpers and RunGenericCmd throw on an error reply, while
 * SetGenericData returns the error text; StopPipeServer connects without launching and sends the
 * close request.
 */
using TruePlanningXLDomain;   // for TPTuple
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using TPMidShared;
using System.IO;
using System.IO.Pipes;
using Newtonsoft.Json;
using System.Diagnostics;
using System.Text.RegularExpressions;

namespace TruePlanningXLDAL
{
    /// <summary>
    /// Keeps no connection between calls: every command connects, exchanges one request and reply,
    /// and lets go of the pipe, so the only state shared across methods is the id and the log.
    /// </summary>
    public class TPMidClient
    {
        /// <summary>
        /// Serves three roles at once: the name of the local pipe to connect to, the string the
        /// server must send first as a handshake, and the single command-line argument given to a
        /// launched TPMidApp.
        /// </summary>
        private string clientId;
        /// <summary>
        /// Receives every diagnostic line through LogMsg, which prefixes each message with the
        /// class path before handing it on.
        /// </summary>
        private ILogManager myLog;

        /// <summary>
        /// Only stores the id and log; no pipe is opened and no process is started until the first
        /// command runs.
        /// </summary>
        public TPMidClient(string inId, ILogManager inLog)
        {
            clientId = inId;
            myLog = inLog;
        }

        /// <summary>
        /// Runs when the garbage collector finalizes the object; it holds no pipe handle of its
        /// own, because connections live only inside single method calls.
        /// </summary>
        ~TPMidClient()
        {
            clientId = string.Empty;
        }

        /// <summary>
        /// Returns the server's raw reply text unchanged; an error reply throws instead, and a
        /// handshake mismatch yields an empty string.
        /// </summary>
        public string OpenProject(string pName, IRegBridge regBridge, string tpVersion)
        {
            return RunGenericCmd(pName, regBridge, tpVersion, "OpenProject");
        }

        /// <summary>
        /// Only a reply equal to "true" in any letter case counts as dirty, so "True" gives true
        /// while "false", other text, or the empty string left by a handshake mismatch all give
        /// false.
        /// </summary>
        public bool IsProjectResultDirty(string pName, IRegBridge regBridge, string tpVersion)
        {
            string r = RunGenericCmd(pName, regBridge, tpVersion, "IsProjectResultDirty");
            if(string.Compare(r, "true", true) == 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// The flag travels as bool.ToString, so for project "P" the payload becomes "P;True" or
        /// "P;False" after GetGenericData joins the name and items with semicolons.
        /// </summary>
        public List<TPTuple> GetFindingSheetData(string pName, IRegBridge regBridge, string tpVersion, bool includeActResMultipliers)
        {
            List<string> infoList = new List<string>();
            infoList.Add(includeActResMultipliers.ToString());
            return GetGenericData(pName, regBridge, tpVersion, "GetFindingSheetData", infoList);
        }

        /// <summary>
        /// Builds the same payload as GetFindingSheetData and differs only in the command name
        /// sent.
        /// </summary>
        public List<TPTuple> GetFindingSheetDataHeader(string pName, IRegBridge regBridge, string tpVersion, bool includeActResMultipliers)
        {
            List<string> infoList = new List<string>();
            infoList.Add(includeActResMultipliers.ToString());
            return GetGenericData(pName, regBridge, tpVersion, "GetFindingSheetDataHeader", infoList);
        }

        /// <summary>
        /// With an empty selection list the payload is just the project name, with no trailing
        /// semicolon; the result is the two-list pair built by GetGenericDataWithSelections.
        /// </summary>
        public List<List<TPTuple>> GetInputData(string pName, IRegBridge regBridge, string tpVersion)
        {
            List<string> emptyList = new List<string>();
            return GetGenericDataWithSelections(pName, regBridge, tpVersion, "GetInputData", emptyList);
        }

        /// <summary>
        /// The data argument is sent unchanged in the slot the other methods use for the project
        /// name.
        /// </summary>
        public List<TPTuple> GetMCOptimizerData(string data, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(data, regBridge, tpVersion, "CmdGetMCOptimizerData");
        }

        /// <summary>
        /// Sends the name alone and returns the parsed tuples; an error reply throws.
        /// </summary>
        public List<TPTuple> GetInputDiff(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetInputDiff");
        }

        /// <summary>
        /// Headers follow the project name, so "P" with headers "H1" and "H2" is sent as "P;H1;H2",
        /// and the result holds the data list and the map list.
        /// </summary>
        public List<List<TPTuple>> GetInputSubsetData(string pName, IRegBridge regBridge, string tpVersion, List<string> headers)
        {
            return GetGenericDataWithSelections(pName, regBridge, tpVersion, "GetInputSubset", headers);
        }

        /// <summary>
        /// Sends the name and headers joined by semicolons; this and the following header-taking
        /// readers differ only in the command name.
        /// </summary>
        public List<TPTuple> GetInputDetails(string pName, IRegBridge regBridge, string tpVersion, List<string> headers)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetCOInputDefinitionData", headers);
        }

        public List<TPTuple> GetMetricDetails(string pName, IRegBridge regBridge, string tpVersion, List<string> headers)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetCOOutputDefinitionData", headers);
        }

        public List<TPTuple> GetDataUnitConversions(string pName, IRegBridge regBridge, string tpVersion, List<string> headers)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetDataUnitConversions", headers);
        }

        /// <summary>
        /// The calculator name, not a project name, leads the semicolon-joined payload, followed by
        /// each short name.
        /// </summary>
        public List<List<TPTuple>> GetVisibleCalcInfo(string calcName, IRegBridge regBridge, string tpVersion, List<string> shortNameList)
        {
            return GetGenericDataWithSelections(calcName, regBridge, tpVersion, "CmdGetVisibleCalcInfo", shortNameList);
        }

        /// <summary>
        /// Report details are appended after the name exactly like headers, one semicolon-separated
        /// item each.
        /// </summary>
        public List<TPTuple> GetReportData(string pName, IRegBridge regBridge, string tpVersion, List<string> reportInfo)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetReport", reportInfo);
        }

        public List<TPTuple> GetSelectionLists(string pName, IRegBridge regBridge, string tpVersion, List<string> headers)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetSelectionLists", headers);
        }

        public List<TPTuple> GetDataTypes(string pName, IRegBridge regBridge, string tpVersion, List<string> headers)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetDataTypes", headers);
        }

        public List<TPTuple> GetGlobalCVFactors(string pName, IRegBridge regBridge, string tpVersion, List<string> headers)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetGlobalCVFactors", headers);
        }

        public List<TPTuple> GetReportNames(string pName, IRegBridge regBridge, string tpVersion, List<string> headers)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetReportNames", headers);
        }

        public List<TPTuple> GetGlobalEscalations(string pName, IRegBridge regBridge, string tpVersion, List<string> headers)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetGlobalEscalations", headers);
        }

        public List<TPTuple> GetCostObjects(string pName, IRegBridge regBridge, string tpVersion, List<string> headers)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetCostObjects", headers);
        }

        /// <summary>
        /// The project path takes the name slot, so the server receives the path as the whole
        /// payload.
        /// </summary>
        public List<TPTuple> GetProjectVersionStatus(string projectPath, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(projectPath, regBridge, tpVersion, "CmdGetProjectVersionStatus");
        }

        /// <summary>
        /// An empty string fills the name slot, so the request carries the command with an empty
        /// payload.
        /// </summary>
        public List<TPTuple> GetCalculatorDefinitionData(IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData("", regBridge, tpVersion, "CmdGetCalcDefData");
        }

        public List<TPTuple> GetMetricData(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "GetMetricData");
        }

        public List<TPTuple> GetMetricSubsetData(string pName, IRegBridge regBridge, string tpVersion, List<string> headers)
        {
            return GetGenericData(pName, regBridge, tpVersion, "GetMetricSubset", headers);
        }

        /// <summary>
        /// Never throws; it returns the server reply, the server's error text, or exception text,
        /// as SetGenericData decides.
        /// </summary>
        public string UpdateProjectData(IRegBridge regBridge, List<TPTuple> data, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, "UpdateProject");
        }

        /// <summary>
        /// Same as UpdateProjectData but sends the temporals command.
        /// </summary>
        public string UpdateProjectDataTemporals(IRegBridge regBridge, List<TPTuple> data, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, "UpdateProjectTemporals");
        }

        public List<TPTuple> GetAllInputHeaders(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "GetAllInputHeaders");
        }

        public List<TPTuple> GetAllMetricHeaders(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "GetAllMetricHeaders");
        }

        public List<TPTuple> GetWorksheetSetData(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetWorksheetSetData");
        }

        /// <summary>
        /// Connects with a one-second timeout and never launches TPMidApp, so it can only reach an
        /// app that is already running; it sends CLOSE only after the handshake string matches
        /// clientId.
        /// </summary>
        public void StopPipeServer(IRegBridge regBridge, string tpVersion)
        {
            LogMsg("StopPipeServer - start");
            // The flag from regBridge chooses PipeOptions.Asynchronous or PipeOptions.None;
            // nothing else about the pipe differs between the two branches.
            bool myAsyncValue = regBridge.GetNamedPipeAsyncValue();

            NamedPipeClientStream pipeClient = null;
            if (myAsyncValue == true)
            {
                // "." targets the local machine, and the Impersonation level lets the server act
                // under the caller's identity.
                pipeClient = new NamedPipeClientStream(".", clientId, PipeDirection.InOut, PipeOptions.Asynchronous, System.Security.Principal.TokenImpersonationLevel.Impersonation);
            }
            else
            {
                pipeClient = new NamedPipeClientStream(".", clientId, PipeDirection.InOut, PipeOptions.None, System.Security.Principal.TokenImpersonationLevel.Impersonation);
            }
            int connectCnt = 0;
            while (pipeClient.IsConnected == false)
            {
                // The count is tested before each attempt, so four one-second tries (counts 0 to
                // 3) are made before this throws.
                if(connectCnt > 3)
                {
                    throw new Exception("Cannot get TP data, unable to connect to NamedPipe server");
                }
                try
                {
                    pipeClient.Connect(1000);
                }
                catch (Exception connE)
                {
                    // Only a failure whose message contains "TIMED OUT" in any case leads to
                    // another attempt; every other exception is logged and rethrown.
                    if (!connE.Message.ToUpper().Contains("TIMED OUT"))
                    {
                        LogMsg(string.Format("StopPipeServer - Pipe Connect error: {0}", connE.ToString()));
                        throw;
                    }
                }
                connectCnt++;
                LogMsg("StopPipeServer - Timed Out, try to connect again");
            }       // end of "while(pipeClient.IsConnected == false)"

            if (pipeClient.IsConnected == true)
            {
                LogMsg("StopPipeServer - Connected to Pipe");
                // Set the read mode of the client. 
                pipeClient.ReadMode = PipeTransmissionMode.Byte;
                StreamStringClient pipeSsClient = new StreamStringClient(pipeClient);

                // The server speaks first with its id; on a mismatch nothing is written, so the
                // server is not asked to close.
                string rdString = pipeSsClient.ReadString();
                if(rdString == clientId)
                {
                    LogMsg("StopPipeServer - Sent Stop command");
                    // CLOSE is the whole message and no reply is read afterwards.
                    pipeSsClient.WriteString("CLOSE");
                }
                else
                {
                    LogMsg("StopPipeServer - Pipe returned invalid clientID");
                }

            }       // end of "if(pipeClient.IsConnected == true)"
            LogMsg("StopPipeServer - end");
        }

        /// <summary>
        /// Sends an empty payload; the reply is dropped, but an error reply still throws through
        /// RunGenericCmd.
        /// </summary>
        public void SaveProject(IRegBridge regBridge, string tpVersion)
        {
            RunGenericCmd(string.Empty, regBridge, tpVersion, "SaveProject");
        }

        /// <summary>
        /// The target file name rides in the name slot of the simple command.
        /// </summary>
        public void SaveAsProject(string fileName, IRegBridge regBridge, string tpVersion)
        {
            RunGenericCmd(fileName, regBridge, tpVersion, "CmdSaveAsProject");
        }

        /// <summary>
        /// The caller chooses the command name here and in the other Update methods that take a cmd
        /// parameter, and all of them reduce to the same SetGenericData call.
        /// </summary>
        public string UpdateWorksheetSetDataData(IRegBridge regBridge, List<TPTuple> data, string cmd, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, cmd);
        }

        /// <summary>
        /// Sends the project name alone; parsed tuples come back, or an exception carries the
        /// server's error.
        /// </summary>
        public List<TPTuple> GetAttributeData(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetAttributeData");
        }

        public List<TPTuple> GetAttributeDataNoHeaders(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetAttributeDataNoHeaders");
        }

        public List<TPTuple> GetAllAttributeHeaders(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetAllAttributeHeaders");
        }

        public string UpdateAttributeSetDataData(IRegBridge regBridge, List<TPTuple> data, string cmd, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, cmd);
        }

        public string UpdateEscData(IRegBridge regBridge, List<TPTuple> data, string cmd, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, cmd);
        }

        public string UpdateGlobalEscData(IRegBridge regBridge, List<TPTuple> data, string cmd, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, cmd);
        }

        public string UpdateActivityData(IRegBridge regBridge, List<TPTuple> data, string cmd, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, cmd);
        }

        public string UpdateResourceData(IRegBridge regBridge, List<TPTuple> data, string cmd, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, cmd);
        }

        public string UpdateCalibrationData(IRegBridge regBridge, List<TPTuple> data, string cmd, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, cmd);
        }

        /// <summary>
        /// Runs as a read request, so calibration results arrive as parsed tuples and a server
        /// error throws.
        /// </summary>
        public List<TPTuple> RunCalibrations(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdRunCalibrations");
        }

        public string UpdateProjectPropertyData(IRegBridge regBridge, List<TPTuple> data, string cmd, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, cmd);
        }

        public string UpdateUncertaintyData(IRegBridge regBridge, List<TPTuple> data, string cmd, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, cmd);
        }

        /// <summary>
        /// The reply is dropped; only an error reply has an effect, by throwing.
        /// </summary>
        public void CalculateProject(string pName, IRegBridge regBridge, string tpVersion)
        {
            RunGenericCmd(pName, regBridge, tpVersion, "CalculateProject");
        }

        /// <summary>
        /// Takes data and command data before regBridge, unlike the Update methods, and passes them
        /// on in SetGenericData's order.
        /// </summary>
        public string CreateProject(List<TPTuple> data, string cmdData, IRegBridge regBridge, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, "CreateProject");
        }

        public List<TPTuple> GetAllNoteHeaders(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetAllNoteHeaders");
        }

        public List<TPTuple> GetNoteData(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetNotesData");
        }

        public string UpdateNoteData(IRegBridge regBridge, List<TPTuple> data, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, "CmdUpdateNoteData");
        }

        /// <summary>
        /// The activity and resource readers below send the name and headers joined by semicolons.
        /// </summary>
        public List<TPTuple> GetActResData(string pName, IRegBridge regBridge, string tpVersion, List<string> headers)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetActResData", headers);
        }

        public List<TPTuple> GetActResDataSubset(string pName, IRegBridge regBridge, string tpVersion, List<string> headers)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetActResDataSubset", headers);
        }

        /// <summary>
        /// Writes tuples with the subset command and returns status text without throwing.
        /// </summary>
        public string SetActResDataSubset(IRegBridge regBridge, List<TPTuple> data, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, "CmdSetActResDataSubSet");
        }

        public List<TPTuple> GetCalculatorInputDefinitionData(string pName, IRegBridge regBridge, string tpVersion, List<string> headers)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetCalcInputDefinitionData", headers);
        }

        /// <summary>
        /// Calculator details follow the name in the payload, and the result is the data list plus
        /// the map list.
        /// </summary>
        public List<List<TPTuple>> GetCalculatorInputData(string pName, IRegBridge regBridge, string tpVersion, List<string> calcInfo)
        {
            return GetGenericDataWithSelections(pName, regBridge, tpVersion, "CmdGetCalculatorInputData", calcInfo);
        }

        public List<TPTuple> GetCalculatorInputUnitsData(string pName, IRegBridge regBridge, string tpVersion, List<string> calcInfo)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetCalculatorInputUnitsData", calcInfo);
        }

        public List<TPTuple> GetCalculatorOutputData(string pName, IRegBridge regBridge, string tpVersion, List<string> calcInfo)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetCalculatorOutputData", calcInfo);
        }

        public List<TPTuple> GetCalculatorOutputUnitsData(string pName, IRegBridge regBridge, string tpVersion, List<string> calcInfo)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetCalculatorOutputUnitsData", calcInfo);
        }

        /// <summary>
        /// Returns status or error text from SetGenericData; nothing is thrown to the caller.
        /// </summary>
        public string UpdateSingleCalculator(IRegBridge regBridge, List<TPTuple> data, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, "CmdUpdateCalculatorData");
        }

        public string UpdateSingleCalculatorUnits(IRegBridge regBridge, List<TPTuple> data, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, "CmdUpdateCalculatorUnitsData");
        }

        public List<TPTuple> GetPivotData(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetPivotData");
        }

        public List<TPTuple> GetEscData(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetEscData");
        }

        public List<TPTuple> GetInputViews(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetInputSets");
        }

        public List<TPTuple> GetFilterNames(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetFilterNames");
        }

        public List<TPTuple> GetInputViewData(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetInputSetData");
        }

        /// <summary>
        /// Sends an empty command-data string alongside the tuples.
        /// </summary>
        public string AddNewEsc(List<TPTuple> data, IRegBridge regBridge, string tpVersion)
        {
            return SetGenericData(regBridge, data, "", tpVersion, "CmdAddNewEsc");
        }

        public string AddGlobalEsc(List<TPTuple> data, string cmdData, IRegBridge regBridge, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, "CmdAddGlobalEsc");
        }

        /// <summary>
        /// Performs the exchange inline and returns the raw reply without an error check, so a
        /// server error comes back as returned text rather than an exception; a handshake mismatch
        /// returns an empty string.
        /// </summary>
        public string RemoveGlobalEsc( string globalEscalName, IRegBridge regBridge, string tpVersion)
        {
            string returnVal = string.Empty;
            using (var pipeClient = GetNamedPipe(regBridge, tpVersion))
            {
                StreamStringClient pipeSsClient = new StreamStringClient(pipeClient);
                if (pipeSsClient.ReadString() == clientId)
                {
                    pipeSsClient.WriteString(JsonTools.GenerateSimpleJsonCmdString("CmdRemoveGlobalEsc", globalEscalName));
                    returnVal = pipeSsClient.ReadString();
                }
            }
            return returnVal;
        }

        /// <summary>
        /// The command data fills the name slot; the reply is returned and an error reply throws.
        /// </summary>
        public string AddNewWorksheetSet(string cmdData, IRegBridge regBridge, string tpVersion)
        {
            return RunGenericCmd(cmdData, regBridge, tpVersion, "CmdAddNewWorksheetSet");
        }

        /// <summary>
        /// The reply is a semicolon-separated list, so "A;B" becomes two names, an empty reply
        /// becomes one empty-string element, and a handshake mismatch leaves the list empty.
        /// </summary>
        public List<string> GetDefaultCountryEscNames(string pName, IRegBridge regBridge, string tpVersion)
        {
            List<string> returnNames = new List<string>();
            using (var pipeClient = GetNamedPipe(regBridge, tpVersion))
            {
                StreamStringClient pipeSsClient = new StreamStringClient(pipeClient);
                if (pipeSsClient.ReadString() == clientId)
                {
                    pipeSsClient.WriteString(JsonTools.GenerateSimpleJsonCmdString("CmdGetDefaultCountryEscNames", pName));
                    string rtnString = pipeSsClient.ReadString();
                    returnNames = rtnString.Split(';').ToList();
                }
            }
            return returnNames;
        }

        /// <summary>
        /// The defaults string is sent as the single payload of a simple command.
        /// </summary>
        public void SetDefaultCountryEscNames(string defaults, IRegBridge regBridge, string tpVersion)
        {
            using (var pipeClient = GetNamedPipe(regBridge, tpVersion))
            {
                StreamStringClient pipeSsClient = new StreamStringClient(pipeClient);
                if (pipeSsClient.ReadString() == clientId)
                {
                    pipeSsClient.WriteString(JsonTools.GenerateSimpleJsonCmdString("CmdSetDefaultCountryEscNames", defaults));
                    // The reply is read so the exchange completes before the pipe is disposed, but
                    // its content is not inspected.
                    string rtnString = pipeSsClient.ReadString();
                }
            }
        }

        public List<TPTuple> GetProjectPropertyData(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetProjectPropertyData");
        }

        public List<TPTuple> GetUncertaintyData(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetUncertaintyData");
        }

        public List<TPTuple> GetActivityData(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetActivityData");
        }

        public List<TPTuple> GetResourceData(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetResourceData");
        }

        /// <summary>
        /// Sends the bootstrap command with an empty payload; the connection step may itself start
        /// TPMidApp.
        /// </summary>
        public void TPBootstrap(IRegBridge regBridge, string tpVersion)
        {
            RunGenericCmd(string.Empty, regBridge, tpVersion, "Bootstrap");
        }

        public List<TPTuple> GetInputSubsetUnitsData(string pName, IRegBridge regBridge, string tpVersion, List<string> headers)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetInputSubsetUnits", headers);
        }

        public List<TPTuple> GetMetricSubsetUnitsData(string pName, IRegBridge regBridge, string tpVersion, List<string> headers)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetMetricSubsetUnits", headers);
        }

        /// <summary>
        /// Sends unit changes as tuples and returns status or error text.
        /// </summary>
        public string UpdateInputUnitData(IRegBridge regBridge, List<TPTuple> data, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, "CmdUpdateInputUnitData");
        }


        public List<TPTuple> GetWizardData(string pName, IRegBridge regBridge, string tpVersion)
        {
            return GetGenericData(pName, regBridge, tpVersion, "CmdGetWizardData");
        }

        /// <summary>
        /// Sends whatever command the caller names, with the tuples and command data.
        /// </summary>
        public string UpdateWizardData(IRegBridge regBridge, List<TPTuple> data, string cmd, string cmdData, string tpVersion)
        {
            return SetGenericData(regBridge, data, cmdData, tpVersion, cmd);
        }

        /// <summary>
        /// The caller owns the returned connected stream and must dispose it; every caller here
        /// does so with a using block. Byte read mode is set only after the loop because a pipe's
        /// read mode cannot be set before it is connected.
        /// </summary>
        private NamedPipeClientStream GetNamedPipe(IRegBridge regBridge, string tpVersion)
        {
            LogMsg("GetNamedPipe - start");
            // Reads the same async flag as StopPipeServer, so both connect with matching pipe
            // options.
            bool myAsyncValue = regBridge.GetNamedPipeAsyncValue();

            NamedPipeClientStream pipeClient = null;
            if (myAsyncValue == true)
            {
                pipeClient = new NamedPipeClientStream(".", clientId, PipeDirection.InOut, PipeOptions.Asynchronous, System.Security.Principal.TokenImpersonationLevel.Impersonation);
            }
            else
            {
                pipeClient = new NamedPipeClientStream(".", clientId, PipeDirection.InOut, PipeOptions.None, System.Security.Principal.TokenImpersonationLevel.Impersonation);
            }
            int connectCnt = 0;
            while (pipeClient.IsConnected == false)
            {
                // The count rises only after a launch, so the fifth pass throws, after four
                // timed-out five-second attempts and four launches, about twenty seconds in all.
                if(connectCnt > 3)      // if we try to open the pipe more than 3 times, something is wrong
                {
                    throw new Exception("Cannot get TP data, unable to connect to NamedPipe server");
                }
                try
                {
                    LogMsg("GetNamedPipe - attempting to connect with 5 second timeout");
                    // Blocks up to five seconds, which also gives a just-launched TPMidApp that
                    // long to create the pipe before another copy is started.
                    pipeClient.Connect(5000);
                }
                // connection attempt timed out, couldn't find a server
                catch (System.TimeoutException) { }
                // some other connection error, crash
                catch (Exception connE)
                {
                    // Any failure other than a timeout is logged with its full text and rethrown
                    // to the caller.
                    LogMsg(string.Format("GetNamedPipe - error connecting to pipe: {0}", connE.ToString()));
                    throw;
                }
                // Check to see if connection timed out/failed, and launch a TPMidapp if it did
                if (pipeClient.IsConnected == false)
                {
                    LogMsg(string.Format("GetNamedPipe - Starting new TPMidApp, attempt: {0}", connectCnt));
                    // Does not wait for the new process; the next pass's five-second connect is
                    // the only wait for it.
                    LaunchTPMidApp(regBridge, tpVersion);
                    connectCnt++;
                }
            }

            // Set the read mode of the client. 
            pipeClient.ReadMode = PipeTransmissionMode.Byte;
            LogMsg("GetNamedPipe - complete");
            return pipeClient;
        }

        /// <summary>
        /// Throws if the executable is missing from the install folder; otherwise it starts the
        /// process and returns at once without waiting for it to run.
        /// </summary>
        private void LaunchTPMidApp(IRegBridge regBridge, string tpVersion)
        {
            LogMsg("LaunchTPMidapp - start");
            // The install folder comes from regBridge, and the existence check and working
            // directory both use it.
            string installDir = regBridge.GetCleanTruePlaningXLInstallDir();
            if (!File.Exists(Path.Combine(installDir, @"TPMidApp_16_4.exe")))
            {
                throw new Exception("Installation path for TruePlanning not found, cannot process data");
            }
            LogMsg(string.Format("LaunchTPMidapp - Found TPMidApp.exe at: {0}", installDir));
            LogMsg(string.Format("LaunchTPMidapp - ClientID: {0}", clientId));

            ProcessStartInfo psi = new ProcessStartInfo();
            psi.FileName = @"TPMidApp_16_4.exe";
            // clientId is the only argument, the same name GetNamedPipe connects to and expects
            // back as the handshake.
            psi.Arguments = clientId;
            psi.WorkingDirectory = installDir;

            Process.Start(psi);
            LogMsg("LaunchTPMidapp - complete");
        }

        /// <summary>
        /// Sends only the name slot and parses the reply into tuples; an error reply throws an
        /// Exception carrying the server's text, and a handshake mismatch returns an empty list.
        /// </summary>
        private List<TPTuple> GetGenericData(string pName, IRegBridge regBridge, string tpVersion, string cmd)
        {
            List<TPTuple> myData = new List<TPTuple>();
            using (var pipeClient = GetNamedPipe(regBridge, tpVersion))
            {
                StreamStringClient pipeSsClient = new StreamStringClient(pipeClient);
                if (pipeSsClient.ReadString() == clientId)
                {
                    pipeSsClient.WriteString(JsonTools.GenerateSimpleJsonCmdString(cmd, pName));
                    string val = pipeSsClient.ReadString();
                    // Any non-empty text from GetErrorFromJson counts as failure, and it is
                    // checked before the reply is parsed.
                    string err = JsonTools.GetErrorFromJson(val);
                    if (!string.IsNullOrEmpty(err))
                    {
                        throw new Exception(err);
                    }
                    myData = JsonTools.GetTuplesFromString(val);
                }
            }
            return myData;
        }

        /// <summary>
        /// Joins the name and each item with semicolons, so "P" with items "X" and "Y" sends
        /// "P;X;Y", and an empty list sends just "P".
        /// </summary>
        private List<TPTuple> GetGenericData(string pName, IRegBridge regBridge, string tpVersion, string cmd, List<string> cmdData)
        {
            List<TPTuple> myData = new List<TPTuple>();
            StringBuilder sb = new StringBuilder();
            sb.Append(pName);
            // A null list throws NullReferenceException here, before any pipe is opened.
            foreach (string s in cmdData)
            {
                sb.Append(";");
                sb.Append(s);
            }
            using (var pipeClient = GetNamedPipe(regBridge, tpVersion))
            {
                StreamStringClient pipeSsClient = new StreamStringClient(pipeClient);
                if (pipeSsClient.ReadString() == clientId)
                {
                    pipeSsClient.WriteString(JsonTools.GenerateSimpleJsonCmdString(cmd, sb.ToString()));
                    string val = pipeSsClient.ReadString();
                    string err = JsonTools.GetErrorFromJson(val);
                    if (!string.IsNullOrEmpty(err))
                    {
                        throw new Exception(err);
                    }
                    myData = JsonTools.GetTuplesFromString(val);
                }
            }
            return myData;
        }

        /// <summary>
        /// Always returns exactly two lists, the data first and the map second; both are empty when
        /// the handshake does not match.
        /// </summary>
        private List<List<TPTuple>> GetGenericDataWithSelections(string pName, IRegBridge regBridge, string tpVersion, string cmd, List<string> cmdData)
        {
            List<TPTuple> myData = new List<TPTuple>();
            List<TPTuple> myMapData = new List<TPTuple>();
            List<List<TPTuple>> returnList = new List<List<TPTuple>>();
            StringBuilder sb = new StringBuilder();
            sb.Append(pName);
            foreach (string s in cmdData)
            {
                sb.Append(";");
                sb.Append(s);
            }

            using (var pipeClient = GetNamedPipe(regBridge, tpVersion))
            {
                StreamStringClient pipeSsClient = new StreamStringClient(pipeClient);
                if (pipeSsClient.ReadString() == clientId)
                {
                    pipeSsClient.WriteString(JsonTools.GenerateSimpleJsonCmdString(cmd, sb.ToString()));
                    string retString = pipeSsClient.ReadString();
                    // we have 2 json strings coming back that need to be separated
                    string[] retArr = Regex.Split(retString, "}{");
                    // The error check runs on the whole reply, before either piece is parsed.
                    string err = JsonTools.GetErrorFromJson(retString);
                    if (!string.IsNullOrEmpty(err))
                    {
                        throw new Exception(err);
                    }
                    // For a reply {"a":1}{"b":2} the split gives {"a":1 and "b":2}, and adding
                    // back the closing and opening braces restores both objects; only the first
                    // and last pieces are used.
                    myData = JsonTools.GetTuplesFromString(retArr.First() + "}");
                    myMapData = JsonTools.GetTuplesFromString("{" + retArr.Last());
                }
            }
            returnList.Add(myData);
            returnList.Add(myMapData);
            return returnList;
        }

        /// <summary>
        /// Never throws: the JSON is built before connecting, and any exception from building,
        /// connecting or exchanging is caught and returned as text. A server error replaces the
        /// reply with the error text, and a handshake mismatch returns an empty string.
        /// </summary>
        private string SetGenericData(IRegBridge regBridge, List<TPTuple> data, string cmdData, string tpVersion, string cmd)
        {
            string rtnStat = string.Empty;
            try
            {
                string jsonToSend = JsonTools.GenJsonForTuples(cmd, cmdData, data);
                using (var pipeClient = GetNamedPipe(regBridge, tpVersion))
                {
                    StreamStringClient pipeSsClient = new StreamStringClient(pipeClient);
                    if (pipeSsClient.ReadString() == clientId)
                    {
                        // send the json with all the TPTuples to server
                        pipeSsClient.WriteString(jsonToSend);
                        rtnStat = pipeSsClient.ReadString();
                        string err = JsonTools.GetErrorFromJson(rtnStat);
                        if (!string.IsNullOrEmpty(err))
                        {
                            rtnStat = err;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // ToString includes the exception type, message and stack trace, so callers get
                // the full diagnostic as the status string.
                rtnStat = e.ToString();
            }
            return rtnStat;
        }

        /// <summary>
        /// Returns the raw reply, throws on an error reply, and returns an empty string when the
        /// handshake does not match.
        /// </summary>
        private string RunGenericCmd(string pName, IRegBridge regBridge, string tpVersion, string cmd)
        {
            string ret = string.Empty;
            using (var pipeClient = GetNamedPipe(regBridge, tpVersion))
            {
                StreamStringClient pipeSsClient = new StreamStringClient(pipeClient);
                if (pipeSsClient.ReadString() == clientId)
                {
                    pipeSsClient.WriteString(JsonTools.GenerateSimpleJsonCmdString(cmd, pName));
                    // See if the command was successfull
                    ret = pipeSsClient.ReadString();
                    string err = JsonTools.GetErrorFromJson(ret);
                    if (!string.IsNullOrEmpty(err))
                    {
                        throw new Exception(err);
                    }
                }       // end of "if (pipeSsClient.ReadString() == clientId)"
            }       // end of "using (var pipeClient = GetNamedPipe(regBridge, tpVersion))"
            return ret;
        }

        /// <summary>
        /// Prefixes the class path, so "GetNamedPipe - start" is logged as
        /// "TruePlanningXLDAL.TPMidClient.GetNamedPipe - start".
        /// </summary>
        private void LogMsg(string msg)
        {
            string message = "TruePlanningXLDAL.TPMidClient." + msg;
            myLog.LogMsg(message);
        }
    }       // end of "public class TPMidClient"
}

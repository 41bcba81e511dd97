/*
 * Adapts the spreadsheet-facing ITPBridge calls onto a TPMidClient and reshapes its replies into
 * ExcelData sheets. Each public method creates the client the first time one is needed and keeps
 * it in myTPMidClient for the rest of the bridge's life. It then forwards the request together
 * with the registry bridge and the fixed version string, and wraps the returned TPTuple lists.
 * Reads usually pair a header request with a data request, or turn caller-supplied header names
 * into row-0 tuples, and return one ExcelData per data block. Writes forward tuples plus command
 * text and return the client's string reply. A few routines work locally: a quoted-text file
 * import, a JSON input-diff flattened through a DataTable, and a grid-options XML round trip held
 * in two keyed DataTables.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

// AA-1410: now we use TPBridge for our XLL
using System.Text;
using System.Data;
using System.Xml.Linq;
using System.Runtime.InteropServices;
using TruePlanningXLDomain;
using TPMidShared;
using System.Linq;

namespace TruePlanningXLDAL
{
    // AA-1971 renamed in order to avoid confiusion with special case bridge that doesn't talk via REST

    public class TPBridge : ITPBridge
    {
        #region [ Private Members ]
        /// <summary>
        /// Handed unchanged to every TPMidClient call as its registry argument; the bridge itself
        /// never reads from it.
        /// </summary>
        private IRegBridge myReg = null;
        /// <summary>
        /// Message dispenser behind LogMsg and SetStatus. LogMsg tolerates null here, but SetStatus
        /// and the global-escalation methods call it directly and so need it set.
        /// </summary>
        private TruePlanningXLDomain.IMsgDispenser myMsg = null;
        /// <summary>
        /// Version string fixed by the constructor and passed with every client request, so every
        /// call from one bridge targets the same version.
        /// </summary>
        private string myTPVersion;
        /// <summary>
        /// Created lazily by whichever public method runs first, then reused for every later call.
        /// StopPipeServer is the one method that does not create it.
        /// </summary>
        private TPMidClient myTPMidClient = null;
        /// <summary>
        /// Per-instance identifier written to the constructor and finalizer log lines so both ends
        /// of one bridge's life can be paired. OpenProject and CreateProject also use it as the
        /// client id when they create the client.
        /// </summary>
        private Guid TPBridgeId;
        /// <summary>
        /// Only recorded for the constructor's log line, to show which caller built this bridge.
        /// </summary>
        private string callingClass;

        // AA-1752: some helpful stuff
        private ILogManager myLog = null;

        // AA-1959
        private bool Bootstaped;

        /// <summary>
        /// Name/Value pairs of grid-option features that carry a Value attribute, keyed by Name.
        /// Stays null until SetGridOptions is first called with a non-empty string.
        /// </summary>
        DataTable _featureValues;
        /// <summary>
        /// Name/List pairs of grid-option features that carry a List attribute, keyed by Name. It
        /// is built and cleared alongside _featureValues.
        /// </summary>
        DataTable _featureList;
        #endregion

        #region [ Constructors ]
        /// <summary>
        /// Stores the collaborators and stamps the bridge with a new id; it opens no connection.
        /// Any argument may be null here, but a null inLog only suppresses the creation log line,
        /// while a null inReg is simply forwarded to the client later.
        /// </summary>
        public TPBridge(TruePlanningXLDomain.IMsgDispenser inMsg, IRegBridge inReg, ILogManager inLog, string inCallingClass)
        {
            myReg = inReg;
            myLog = inLog;
            myMsg = inMsg;

            // Every TPMidClient call made through this bridge receives this exact string as its
            // version argument.
            myTPVersion = "TruePlanning_16_4";

            TPBridgeId = Guid.NewGuid();
            callingClass = inCallingClass;

			// A new bridge always starts un-bootstrapped, so the first TPBootstrap call on each
			// instance reaches the client.
			Bootstaped = false;

			// AA-1752: log
			if (myLog != null)
            {
                // Written through the log manager rather than LogMsg, so it appears even when the
                // message dispenser is null and it lacks LogMsg's class prefix.
                myLog.LogMsg(string.Format("TruePlanningXLDAL.TPBridge.TPBridge - TPBridgeId : {0} - calling class {1}", TPBridgeId.ToString(), callingClass));
            }
        }
        /// <summary>
        /// Runs when the garbage collector finalizes the bridge and logs its id through LogMsg,
        /// which quietly does nothing if myMsg is null.
        /// </summary>
        ~TPBridge()
        {
            LogMsg( string.Format("~TPBridge -  {0}", TPBridgeId.ToString()));
        }

		#endregion

		#region [ Public Methods ]

		#region instantiate objects

		/// <summary>
		/// Opens a project through the client and returns the client's string reply unchanged. When
		/// no client exists yet, it is created with this bridge's own id rather than a fresh Guid.
		/// Every later call then reuses that client.
		/// </summary>
		public string OpenProject(string projname)
        {
            LogMsg("OpenProject - start");
            if (myTPMidClient == null)
            {
                LogMsg("OpenProject - new TPMidClient start");
                // Because the client is kept for the bridge's lifetime, its id is decided by
                // whichever method creates it first: TPBridgeId here and in CreateProject, a
                // random Guid everywhere else.
                myTPMidClient = new TPMidClient(TPBridgeId.ToString(), myLog);
                LogMsg("OpenProject - new TPMidClient end");
            }
            LogMsg("OpenProject - myTPMidClient.OpenProject start");
            string rslt = myTPMidClient.OpenProject(projname, myReg, myTPVersion);
            LogMsg("OpenProject - myTPMidClient.OpenProject complete");

            if (myTPMidClient == null)
            {
                LogMsg("OpenProject - OpenProject: myTPMidClient is null");
            }
            return rslt;
        }

        #endregion

        #region Gets

        /// <summary>
        /// Passes the project name straight to the client and returns its dirty flag without
        /// caching, so each call makes a fresh request.
        /// </summary>
        public bool IsProjectResultDirty(string projname)
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }
            return myTPMidClient.IsProjectResultDirty(projname, myReg, myTPVersion);
        }

        /// <summary>
        /// Builds an ExcelData grid from a local text file of quoted "row:col:value" entries. It
        /// takes two passes: the first finds the largest row and column indices to size the grid,
        /// and the second writes each value one row lower so that row 0 can hold the "Cost Objects"
        /// label. The file is read whole into memory, and the reader's exceptions, such as a
        /// missing file, propagate to the caller.
        /// </summary>
        public ExcelData TestFileImport(string fileName)
        {
            string fileContents = string.Empty;

            using (StreamReader sr = new StreamReader(fileName))
            {
                fileContents = sr.ReadToEnd();
                sr.Close();
            }

            ExcelData rslt = new ExcelData();

            // Splits on the three-character sequence quote-comma-quote, so the outer quotes stay
            // attached to the first and last pieces. For example, "0:1:A","1:1:B","2:0:C" yields
            // "0:1:A with a leading quote, 1:1:B, and 2:0:C with a trailing quote.
            string[] vals = System.Text.RegularExpressions.Regex.Split(fileContents, "\",\"");

            int rows = 0;
            int cols = 0;

            // Sizing pass. The order of traversal does not affect the maxima, and only pieces
            // whose row and column both parse as integers count toward them.
            for (int idx = vals.Length - 1; idx >= 0; idx--)
            {
                string[] coords = vals[idx].Split(new Char[] { ':' });
                // A piece is used only if it has exactly three colon-separated parts. A value that
                // itself contains a colon, such as 1:2:a:b, gives four parts and is skipped. A
                // piece whose first part keeps a leading quote fails int.TryParse and is skipped
                // as well.
                if (coords.Length == 3)
                {
                    int rw = 0;
                    int cl = 0;
                    if ((int.TryParse(coords[0], out rw)) && (int.TryParse(coords[1], out cl)))
                    {
                        if (rw > rows)
                        {
                            rows = rw;
                        }
                        if (cl > cols)
                        {
                            cols = cl;
                        }
                    }
                }
            }

            // Only the row count is incremented, to make room for the shifted rows. For example,
            // valid entries at rows 1 and 2 and columns 0 and 1 give rows 3 and cols 1 as the
            // sizes passed to SetDataSize.
            rows++;
            rslt.SetDataSize(rows, cols);
            // The label is written before any data, and no data lands on row 0 because every data
            // row is moved down by one.
            rslt.SetCell(0, 0, "Cost Objects");

            // Writing pass, walking backwards. When two pieces share the same row and column, the
            // one nearer the start of the file is written last and so is the one kept.
            for (int idx = vals.Length - 1; idx >= 0; idx--)
            {
                string[] coords = vals[idx].Split(new Char[] { ':' });
                if (coords.Length == 3)
                {
                    int rw = 0;
                    int cl = 0;
                    if ((int.TryParse(coords[0], out rw)) && (int.TryParse(coords[1], out cl)))
                    {
                        // The check compares the unshifted indices against the sizes the grid
                        // reports after SetDataSize. The shift happens only after this test
                        // passes.
                        if ((rw <= rslt.RowCnt) && (cl <= rslt.ColCnt))
                        {
                            // Moves the data one row down, below the header label. The value is
                            // stored as split, so a trailing quote on the file's last piece stays
                            // part of that cell.
                            rw++;
                            rslt.SetCell(rw, cl, coords[2]);
                        }
                    }
                }
            }

            return rslt;
        }

        /// <summary>
        /// Fetches the full input header list, then the input data as a list of tuple lists, and
        /// returns two sheets built from the first and last inner lists against the same headers.
        /// An empty outer list makes First() throw InvalidOperationException. With exactly one
        /// inner list, both sheets are built from the same data.
        /// </summary>
        public List<ExcelData> FindingsFullInputs(string projName)
        {

            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient( Guid.NewGuid().ToString(), myLog);
            }

            // AA-1160 - this is the fastcom version of get all inputs
            List<TPTuple> result = myTPMidClient.GetAllInputHeaders(projName, myReg, myTPVersion);

            // make sure number of cols = size of headers
            List<List<TPTuple>> data = myTPMidClient.GetInputData(projName, myReg, myTPVersion);


            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs1 = new ExcelData();
            // The first block goes in slot 0 of the result and the last block in slot 1, so
            // callers rely on that position rather than on any name.
            rs1.FillFromTupleListForFindings(data.First(), result, "Cost Objects");
            rslt.Add(rs1);

            ExcelData rs2 = new ExcelData();
            rs2.FillFromTupleListForFindings(data.Last(), result, "Cost Objects");
            rslt.Add(rs2);

            return rslt;
        }

        /// <summary>
        /// Asks for the finding-sheet headers and data with the same includeActResMultipliers flag,
        /// so the header columns and the data columns come from the same shape of request. The
        /// result is a single-sheet list.
        /// </summary>
        public List<ExcelData> GetFindingSheetData(string projName, bool includeActResMultipliers)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            // AA-1160 - this is the fastcom version of get all inputs
            List<TPTuple> result = myTPMidClient.GetFindingSheetDataHeader(projName, myReg, myTPVersion, includeActResMultipliers);

            // AA-1663: V2 version checks option values and integrates Delivery Quantity and later rows
            // REMOVED: V3 version integrates Act/Res multipliers
            List<TPTuple> data = myTPMidClient.GetFindingSheetData(projName, myReg, myTPVersion, includeActResMultipliers);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs1 = new ExcelData();
            rs1.FillFindingSheetDataFromTupleList(data, result, "Cost Objects");
            rslt.Add(rs1);

            return rslt;
        }

        /// <summary>
        /// Returns one sheet of Monte Carlo optimizer data for a single cost object in a project.
        /// </summary>
        public List<ExcelData> GetMCOptimizerData(string projName, string costObjectUserName)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<ExcelData> rslt = new List<ExcelData>();

            // The client takes one semicolon-joined key. For project Proj1 and cost object Radar
            // it receives "Proj1;Radar".
            List<TPTuple> data = myTPMidClient.GetMCOptimizerData(projName + ";" + costObjectUserName, myReg, myTPVersion);

            ExcelData rs = new ExcelData();
            // The sheet title is built from the cost object name, for example "Radar MC Optimizer
            // Data".
            rs.FillFromTupleList(data, costObjectUserName + " MC Optimizer Data");
            rslt.Add(rs);

            return rslt;
        }        

        /// <summary>
        /// Reads an input diff that the client returns as JSON text in the first tuple's Value, and
        /// flattens its inputDiffData array into an eight-column DataTable. That table becomes a
        /// single "Input Diff" sheet. When the key is absent the method returns an empty list, so
        /// callers must handle getting no sheet at all.
        /// </summary>
        public List<ExcelData> GetInputDiff(string projName)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<ExcelData> rslt = new List<ExcelData>();

            List<TPTuple> data = myTPMidClient.GetInputDiff(projName, myReg, myTPVersion);

            // Only data[0] is read. An empty reply makes this index throw
            // ArgumentOutOfRangeException, and text that is not a JSON object makes Parse throw.
            Newtonsoft.Json.Linq.JObject jObj = Newtonsoft.Json.Linq.JObject.Parse(data[0].Value.ToString());

            // A missing key is treated as having nothing to show, rather than as an error.
            if (!jObj.ContainsKey("inputDiffData"))
            {
                return rslt;
            }

            // The order of the Columns.Add calls fixes the column order of the produced sheet.
            // Each column is added untyped, so it holds strings.
            DataTable diffResult = new DataTable();
            diffResult.Columns.Add("Cost Object Name");
            diffResult.Columns.Add("Input Name");
            diffResult.Columns.Add("Default Value");
            diffResult.Columns.Add("Default Units");
            diffResult.Columns.Add("Value");
            diffResult.Columns.Add("Units");
            diffResult.Columns.Add("Category");
            diffResult.Columns.Add("Notes");

            // The cast requires the value under inputDiffData to be a JSON array; any other token
            // type throws InvalidCastException.
            Newtonsoft.Json.Linq.JArray inputDiffData = (Newtonsoft.Json.Linq.JArray)jObj["inputDiffData"];

            foreach (Newtonsoft.Json.Linq.JToken item in inputDiffData)
            {
                DataRow drw = diffResult.NewRow();

                // Each array item becomes either a cost-object row or an input row. A non-empty
                // costObjectType marks a cost-object row, and the two kinds fill different columns
                // of the same table.
                if (item["costObjectType"].ToString() != "")
                {
                    // Combines the name and type with the type in brackets. For example,
                    // costObjectName "Wing" and costObjectType "Hardware" give "Wing [Hardware]".
                    // The input columns stay empty on such rows.
                    drw["Cost Object Name"] = item["costObjectName"].ToString() + " [" + item["costObjectType"].ToString() + "]";
                    drw["Category"] = item["category"].ToString();
                    drw["Notes"] = item["notes"].ToString();
                }
                else
                {
                    // On an input row the cost-object column stays empty, so an input belongs to
                    // the nearest cost-object row above it only by order.
                    drw["Input Name"] = item["inputName"].ToString();
                    drw["Default Value"] = item["defaultValue"].ToString();
                    drw["Default Units"] = item["defaultUnits"].ToString();
                    drw["Value"] = item["value"].ToString();
                    drw["Units"] = item["units"].ToString();
                    drw["Category"] = item["category"].ToString();
                    drw["Notes"] = item["notes"].ToString();
                }

                diffResult.Rows.Add(drw);
            }

            ExcelData rs = new ExcelData();
            // FillFromDataTable turns the table into the sheet, with "Input Diff" as its title.
            rs.FillFromDataTable(diffResult, "Input Diff");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Builds row-0 header tuples from the caller's names and sends the raw names to the
        /// client. It then fills one "Input Values" sheet with the data laid out under those
        /// headers. The same pattern recurs in the other header-driven lookup methods below.
        /// </summary>
        public List<ExcelData> GetInputDetails(List<string> headers)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            // The header tuples are built locally from the names list and are never sent to the
            // client; only the plain strings in headers go over.
            List<TPTuple> headerTuples = GetHeaderTuples(headers);


            List<ExcelData> rslt = new List<ExcelData>();

            // No project name is sent for this lookup, only an empty string together with the
            // requested header names.
            List<TPTuple> data = myTPMidClient.GetInputDetails("", myReg, myTPVersion, headers);

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, headerTuples, "Input Values");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Mirrors GetInputDetails for metric details: local header tuples, an empty project
        /// argument, and one sheet.
        /// </summary>
        public List<ExcelData> GetMetricDetails(List<string> headers)
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }


            List<TPTuple> headerTuples = GetHeaderTuples(headers);

            List<ExcelData> rslt = new List<ExcelData>();
            List<TPTuple> data = myTPMidClient.GetMetricDetails("", myReg, myTPVersion, headers);

            // NOTE: we are using the same function as inputs
            ExcelData rs = new ExcelData();
            // The same "Input Values" title as the input lookups, so the caller cannot tell input
            // and metric sheets apart by their title.
            rs.FillFromTupleList(data, headerTuples, "Input Values");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Returns unit-conversion data as one "Input Values" sheet with columns taken from the
        /// caller's header names.
        /// </summary>
        public List<ExcelData> GetDataUnitConversions(List<string> headers)
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> headerTuples = GetHeaderTuples(headers);

            // make sure number of cols = size of headers
            List<TPTuple> data = myTPMidClient.GetDataUnitConversions("", myReg, myTPVersion, headers);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, headerTuples, "Input Values");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Returns two sheets for the named calculator, built from the first and last tuple lists
        /// the client returns. With a single inner list both sheets hold the same data, and with
        /// none First() throws.
        /// </summary>
        public List<ExcelData> GetVisibleCalcInfo(string calcName, List<string> shortNameList)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<List<TPTuple>> data = myTPMidClient.GetVisibleCalcInfo(calcName, myReg, myTPVersion, shortNameList);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data.First(), "Calculator");
            rslt.Add(rs);

            ExcelData trs = new ExcelData();
            trs.FillFromTupleList(data.Last(), "Calculator");
            rslt.Add(trs);

            return rslt;
        }

        /// <summary>
        /// Returns selection-list data as one "Input Values" sheet under the caller's headers.
        /// </summary>
        public List<ExcelData> GetSelectionLists(List<string> headers)
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> headerTuples = GetHeaderTuples(headers);
            
            List<TPTuple> data = myTPMidClient.GetSelectionLists("", myReg, myTPVersion, headers);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, headerTuples, "Input Values");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Returns global CV factor data as one "Input Values" sheet under the caller's headers.
        /// </summary>
        public List<ExcelData> GetGlobalCVFactors(List<string> headers)
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> headerTuples = GetHeaderTuples(headers);
            List<TPTuple> data = myTPMidClient.GetGlobalCVFactors("", myReg, myTPVersion, headers);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, headerTuples, "Input Values");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Extracts the report names from a tabular reply. It finds the column whose cell reads
        /// "Name", then collects every later tuple in that column. Order follows the client's tuple
        /// order, so the header tuple must come before the values it labels.
        /// </summary>
        public List<string> GetReportNames(string TPFileName, List<string> headers)
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            var data = myTPMidClient.GetReportNames(TPFileName, myReg, myTPVersion, headers);

            var rslt = new List<string>();

            // A value of -1 means the "Name" header has not been seen yet. If it never appears,
            // the method returns an empty list.
            int reportColumnNumber = -1;

            foreach (var datalement in data)
            {
                // look for header of "Names"
                if (reportColumnNumber == -1)
                {
                    // The match is exact and case-sensitive. For tuples (col 0 "Id"), (col 1
                    // "Name"), (col 0 "7"), (col 1 "Summary"), the header is found at the second
                    // tuple, and only "Summary" is collected.
                    if ((string) datalement.Value == "Name")
                    {
                        reportColumnNumber = datalement.Column;
                    }
                    // Every tuple up to and including the header tuple is skipped, so values that
                    // appear before the header, even in the same column, are never collected.
                    continue;
                }

                // collect all of the report names which are in the correct column
                if (reportColumnNumber == datalement.Column)
                {
                    // Duplicate names are kept, in order of arrival, because no de-duplication is
                    // done.
                    rslt.Add((string) datalement.Value);
                }
                
            }

            return rslt;
        }

        /// <summary>
        /// Returns global escalation data as one "Input Values" sheet under the caller's headers.
        /// </summary>
        public List<ExcelData> GetGlobalEscalations(List<string> headers)
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> headerTuples = GetHeaderTuples(headers);
            List<TPTuple> data = myTPMidClient.GetGlobalEscalations("", myReg, myTPVersion, headers);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, headerTuples, "Input Values");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Returns the project's input-view list as one sheet titled "Input View".
        /// </summary>
        public List<ExcelData> GetInputViews(string projName)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> data = myTPMidClient.GetInputViews(projName, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, "Input View");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Returns the filter names as one sheet that reuses the "Input View" title, so the title
        /// alone does not distinguish it from GetInputViews output.
        /// </summary>
        public List<ExcelData> GetFilterNames(string projName)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> data = myTPMidClient.GetFilterNames(projName, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, "Input View");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Returns a single ExcelData rather than a list, holding one input view's data as seen
        /// through one filter.
        /// </summary>
        public ExcelData GetInputViewData(string projName, string inputViewName, string filterName)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            // The client receives one key joining project, view and filter with semicolons, for
            // example "Proj1;Costs;All".
            List<TPTuple> data = myTPMidClient.GetInputViewData(projName + ";" + inputViewName + ";" + filterName, myReg, myTPVersion);

            ExcelData rs = new ExcelData();
            // This overload also receives a second label of filterName, a dot, then inputViewName,
            // so the example above becomes "All.Costs".
            rs.FillFromTupleList(data, "Input View", filterName + "." + inputViewName);

            return rs;
        }

        /// <summary>
        /// Returns data-type information as one "Input Values" sheet under the caller's headers.
        /// </summary>
        public List<ExcelData> GetDataTypes(List<string> headers)
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> headerTuples = GetHeaderTuples(headers);

            // make sure number of cols = size of headers
            List<TPTuple> data = myTPMidClient.GetDataTypes("", myReg, myTPVersion, headers);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, headerTuples, "Input Values");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Returns cost-object information as one "Input Values" sheet under the caller's headers.
        /// </summary>
        public List<ExcelData> GetCostObjects(List<string> headers)
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> headerTuples = GetHeaderTuples(headers);

            // make sure number of cols = size of headers
            List<TPTuple> data = myTPMidClient.GetCostObjects("", myReg, myTPVersion, headers);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, headerTuples, "Input Values");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Passes the project path straight to the client and wraps the status tuples in a single
        /// sheet.
        /// </summary>
        public List<ExcelData> GetProjectVersionStatus(string projectPath)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> data = myTPMidClient.GetProjectVersionStatus(projectPath, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, "Input Values");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Fetches calculator definitions, which need no project or header arguments, as one sheet.
        /// Any failure is logged with its full text and then rethrown.
        /// </summary>
        public List<ExcelData> GetCalculatorDefinitionData()
        {
            try
            {
                // AA-1271: test out new data flows
                if (myTPMidClient == null)
                {
                    LogMsg("GetCalculatorDefinitionData: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                List<TPTuple> data = myTPMidClient.GetCalculatorDefinitionData(myReg, myTPVersion);

                List<ExcelData> rslt = new List<ExcelData>();

                ExcelData rs = new ExcelData();
                rs.FillFromTupleList(data, "CalcDefinitionData");
                rslt.Add(rs);

                return rslt;
            }
            catch (Exception err)
            {
                // The exception text is logged, and the bare throw then rethrows the same
                // exception with its original stack trace.
                LogMsg($"GetCalculatorDefinitionData: Error: {err.ToString()}");
                throw;
            }

        }

        /// <summary>
        /// Pairs the full metric header list with the metric data and returns one "Cost Objects"
        /// sheet, using the same findings layout as the inputs.
        /// </summary>
        public List<ExcelData> FindingsFullMetrics(string projName)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            // AA-1160 - this is the fastcom version of get all inputs
            List<TPTuple> result = myTPMidClient.GetAllMetricHeaders(projName, myReg, myTPVersion);

            // make sure number of cols = size of headers
            List<TPTuple> data = myTPMidClient.GetMetricData(projName, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs1 = new ExcelData();
            rs1.FillFromTupleListForFindings(data, result, "Cost Objects");
            rslt.Add(rs1);

            return rslt;
        }

        /// <summary>
        /// Pairs the full attribute header list with attribute data fetched without headers, so the
        /// separately requested header list supplies the column labels.
        /// </summary>
        public List<ExcelData> FindingsFullAttributes(string projName)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            // AA-1160 - this is the fastcom version of get all inputs
            List<TPTuple> result = myTPMidClient.GetAllAttributeHeaders(projName, myReg, myTPVersion);

            // make sure number of cols = size of headers
            List<TPTuple> data = myTPMidClient.GetAttributeDataNoHeaders(projName, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs1 = new ExcelData();
            rs1.FillFromTupleListForFindings(data, result, "Cost Objects");
            rslt.Add(rs1);

            return rslt;
        }

        /// <summary>
        /// Same two-sheet result as FindingsFullInputs, except that the columns come from the
        /// caller's header names rather than from the full header list.
        /// </summary>
        public List<ExcelData> GetInputSubsetData(string projName, List<string> headers)
        {
            LogMsg("GetInputSubsetData - FastCOMSubsetHeaders start");

            if (myTPMidClient == null)
            {
                LogMsg("GetInputSubsetData - FastComSubsetHeaders: create new myTPMidClient");
                myTPMidClient = new TPMidClient( Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> headerTuples = GetHeaderTuples(headers);

            // The reply is a list of tuple lists. With a single inner list both sheets below are
            // identical, and with none First() throws InvalidOperationException.
            List<List<TPTuple>> data = myTPMidClient.GetInputSubsetData(projName, myReg, myTPVersion, headers);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs1 = new ExcelData();
            // Both sheets are laid out against the same locally built header tuples.
            rs1.FillFromTupleList(data.First(), headerTuples, "Cost Objects");
            rslt.Add(rs1);

            ExcelData rs2 = new ExcelData();
            rs2.FillFromTupleList(data.Last(), headerTuples, "Cost Objects");
            rslt.Add(rs2);

            if (myTPMidClient == null)
            {
                LogMsg("GetInputSubsetData - FastCOMSubsetHeaders: myTPMidClient is null");
            }
            LogMsg("GetInputSubsetData - FastCOMSubsetHeaders complete");
            return rslt;
        }

        /// <summary>
        /// Forwards the tuples and command text to the client's project update and returns its
        /// string reply unchanged.
        /// </summary>
        public string TestFastComNativeUpdate(List<TPTuple> data, string cmdData)
        {
            if (myTPMidClient == null)
            {
                LogMsg("TestFastComNativeUpdate - instantiating myTPMidClient");
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            LogMsg("TestFastComNativeUpdate - myTPMidClient.UpdatProjectData start");
            string result = myTPMidClient.UpdateProjectData(myReg, data, cmdData, myTPVersion);
            LogMsg("TestFastComNativeUpdate - myTPMidClient.UpdateProjectData complete");
            return result;
        }

        /// <summary>
        /// Like TestFastComNativeUpdate, but routes the tuples to the temporal-data update.
        /// </summary>
        public string TestFastComNativeUpdateTemporals(List<TPTuple> data, string cmdData)
        {
            if (myTPMidClient == null)
            {
                LogMsg("TestFastComNativeUpdateTemporals - instantiating myTPMidClient");
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            LogMsg("TestFastComNativeUpdateTemporals - myTPMidClient.UpdatProjectDataObjectArrays start");
            string result = myTPMidClient.UpdateProjectDataTemporals(myReg, data, cmdData, myTPVersion);
            LogMsg("TestFastComNativeUpdateTemporals - myTPMidClient.UpdateProjectDataObjectArrays complete");
            return result;
        }

        /// <summary>
        /// Does nothing when no client has been created, so calling it before any other method is a
        /// no-op rather than a creation.
        /// </summary>
        public void StopPipeServer()
        {
            // AA-1001: The XLL starts this - need to do the same here
            if (myTPMidClient != null)
            {
                myTPMidClient.StopPipeServer(myReg, myTPVersion);
            }
        }

        /// <summary>
        /// Saves through the client, creating one first if needed. A client created here has no
        /// project opened through this bridge.
        /// </summary>
        public void SaveProject()
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }
            myTPMidClient.SaveProject(myReg, myTPVersion);
        }
        /// <summary>
        /// Save-as with a new file name. Exceptions from the client propagate without being logged
        /// here.
        /// </summary>
        public void SaveAsProject(string fileName)
        {
            // AA-1271: test out new data flows
            LogMsg("SaveAsProject - start");
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            myTPMidClient.SaveAsProject(fileName, myReg, myTPVersion);
        }
        /// <summary>
        /// Returns metric data with each header value prefixed by a "Metric" marker and a "~!~"
        /// separator. For example, "Cost" becomes "Metric~!~Cost", so the consumer of the sheet can
        /// split the category from the name.
        /// </summary>
        public List<ExcelData> GetMetricData(string projName)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> result = myTPMidClient.GetAllMetricHeaders(projName, myReg, myTPVersion);
            foreach (TPTuple tup in result)
            {
                // The header tuples returned by the client are changed in place. The later
                // GetMetricData call does not use them, so the prefix affects only the sheet
                // headers.
                tup.Value = string.Format("{0}{1}{2}", "Metric", "~!~", tup.Value);
            }

            // make sure number of cols = size of headers
            List<TPTuple> data = myTPMidClient.GetMetricData(projName, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, result, string.Empty);
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Fetches a metric subset for the caller's headers and marks each built header with the
        /// "Metric~!~" prefix before laying the data out under them.
        /// </summary>
        public List<ExcelData> GetMetricSubsetData(string projName, List<string> headers)
        {
            LogMsg("GetMetricSubsetData: start");

            if (myTPMidClient == null)
            {
                LogMsg("GetMetricSubsetData: create new myTPMidClient");
                myTPMidClient = new TPMidClient( Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> headerTuples = GetHeaderTuples(headers);

            List<TPTuple> data = myTPMidClient.GetMetricSubsetData(projName, myReg, myTPVersion, headers);

            // The prefix is applied after the client call, but the client was sent the plain
            // headers list, not these tuples, so changing the order of these steps would not
            // change what is sent.
            foreach (TPTuple tup in headerTuples)
            {
                tup.Value = string.Format("{0}{1}{2}", "Metric", "~!~", tup.Value);
            }

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, headerTuples, "Cost Objects");
            rslt.Add(rs);

            if (myTPMidClient == null)
            {
                LogMsg("GetMetricSubsetData: myTPMidClient is null");
            }
            LogMsg("GetMetricSubsetData: complete");

            return rslt;
        }

        /// <summary>
        /// Returns only the input headers of the project, as one sheet, with no data rows.
        /// </summary>
        public List<ExcelData> GetAllProjectInputHeaders(string projName)
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            // this is the fastcom version of get all inputs
            List<TPTuple> result = myTPMidClient.GetAllInputHeaders(projName, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs1 = new ExcelData();
            rs1.FillFromTupleListOfHeaders(result);
            rslt.Add(rs1);

            return rslt;
        }
        /// <summary>
        /// Returns the metric headers as one sheet and then overwrites row 0 of every column with
        /// the label "Metric".
        /// </summary>
        public List<ExcelData> GetAllProjectMetricHeaders(string projName)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> res = myTPMidClient.GetAllMetricHeaders(projName, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs1 = new ExcelData();
            rs1.FillFromTupleListOfHeaders(res);
            // The loop is bounded by the sheet's ColCnt, so it covers exactly the columns that
            // FillFromTupleListOfHeaders created.
            for (int idx = 0; idx < rs1.ColCnt; idx++)
            {
                rs1.SetCell(0, idx, "Metric");
            }
            rslt.Add(rs1);

            return rslt;
        }

        /// <summary>
        /// Returns the project's worksheet-set data as one "Worksheet Sets" sheet.
        /// </summary>
        public List<ExcelData> GetWorksheetSetData(string projName)
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> data = myTPMidClient.GetWorksheetSetData(projName, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, "Worksheet Sets");
            rslt.Add(rs);

            return rslt;
        }
        /// <summary>
        /// Sends worksheet-set tuples with a fixed command name. Errors are logged with their full
        /// text and rethrown.
        /// </summary>
        public string UpdateWorksheetSetData(List<TPTuple> data, string cmdData)
        {

            try
            {
                if (myTPMidClient == null)
                {
                    LogMsg("UpdateWorksheetSetData: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                LogMsg("UpdateWorksheetSetData: myTPMidClient.UpdateWorksheetSetData start");
                // The command name is fixed here and the caller's cmdData goes in the next slot,
                // so callers supply only the extra command text.
                string result = myTPMidClient.UpdateWorksheetSetDataData(myReg, data, "CmdUpdateWorksheetSetData", cmdData, myTPVersion);
                LogMsg("UpdateWorksheetSetData: myTPMidClient.UpdateWorksheetSetData complete");
                return result;
            }
            catch (Exception err)
            {
                LogMsg($"UpdateWorksheetSetData: Error: {err.ToString()}");
                throw;
            }
        }

        /// <summary>
        /// Sends attribute tuples under a fixed command name and returns the client's reply.
        /// Failures are logged and rethrown.
        /// </summary>
        public string UpdateAttributeData(List<TPTuple> data, string cmdData)
        {
            try
            {
                if (myTPMidClient == null)
                {
                    LogMsg("UpdateAttributeData: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                LogMsg("UpdateAttributeData: myTPMidClient.UpdateAttributeData start");
                // The client receives string.Empty in the cmdData slot, so whatever the caller
                // passes as cmdData is not sent on.
                string result = myTPMidClient.UpdateAttributeSetDataData(myReg, data, "CmdUpdateAttributeData", string.Empty, myTPVersion);
                LogMsg("UpdateAttributeData: myTPMidClient.UpdateAttributeData complete");
                return result;
            }
            catch (Exception err)
            {
                LogMsg($"UpdateAttributeData: Error: {err.ToString()}");
                throw;
            }
        }
        /// <summary>
        /// Returns attribute data as one "Attributes" sheet, built without separate header tuples.
        /// </summary>
        public List<ExcelData> GetAttributeData(string projName)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> result = myTPMidClient.GetAttributeData(projName, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(result, "Attributes");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Asks the client to recalculate the named project. It returns nothing, and a failure is
        /// logged and rethrown.
        /// </summary>
        public void CalculateProject(string projName)
        {
            try
            {
                if (myTPMidClient == null)
                {
                    LogMsg("CalculateProject: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                LogMsg("CalculateProject: myTPMidClient.UpdateAttributeData start");
                myTPMidClient.CalculateProject(projName, myReg, myTPVersion);
                LogMsg("CalculateProject: myTPMidClient.UpdateAttributeData complete");
            }
            catch (Exception err)
            {
                LogMsg($"CalculateProject: Error: {err.ToString()}");
                throw;
            }
        }
        /// <summary>
        /// Creates a new project from tuples and command text and returns the client's reply. Like
        /// OpenProject, it creates the client with this bridge's own id.
        /// </summary>
        public string CreateProject(List<TPTuple> data, string cmdData)
        {
            // AA-1271: test out new data flows
            LogMsg("CreateProject - start");
            // AA-1160: FastCOM create new project
            if (myTPMidClient == null)
            {
                LogMsg("CreateProject - new TPMidClient start");
                // Uses TPBridgeId, matching OpenProject, so a client first created by either
                // method carries the bridge's id.
                myTPMidClient = new TPMidClient(TPBridgeId.ToString(), myLog);
                LogMsg("CreateProject - new TPMidClient end");
            }
            LogMsg("CreateProject - myTPMidClient.OpentProject start");
            string rslt = myTPMidClient.CreateProject(data, cmdData, myReg, myTPVersion);
            LogMsg("CreateProject - myTPMidClient.OpentProject complete");

            if (myTPMidClient == null)
            {
                LogMsg("CreateProject - OpenProject: myTPMidClient is null");
            }
            return rslt;
        }
        /// <summary>
        /// Makes two client calls, one for note headers and one for note data, and lays the data
        /// out under those headers in one "Cost Objects" sheet.
        /// </summary>
        public List<ExcelData> GetNoteData(string projName)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            // The header list is fetched first and passed alongside the data list so that each
            // note lands under its matching column.
            List<TPTuple> headerResult = myTPMidClient.GetAllNoteHeaders(projName, myReg, myTPVersion);
            List<TPTuple> result = myTPMidClient.GetNoteData(projName, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(result, headerResult, "Cost Objects");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Forwards note tuples and command text and returns the client's reply. Exceptions
        /// propagate without being logged here.
        /// </summary>
        public string UpdateNoteData(List<TPTuple> data, string cmdData)
        {
            if (myTPMidClient == null)
            {
                LogMsg("UpdateNoteData: instantiating myTPMidClient");
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            LogMsg("UpdateNoteData: myTPMidClient.UpdateNoteData start");
            string result = myTPMidClient.UpdateNoteData(myReg, data, cmdData, myTPVersion);
            LogMsg("UpdateNoteData: myTPMidClient.UpdateNoteData complete");

            return result;
        }

        /// <summary>
        /// Returns only the note headers, as one sheet with no data rows.
        /// </summary>
        public List<ExcelData> GetAllNoteHeaders(string projName)
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> result = myTPMidClient.GetAllNoteHeaders(projName, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs1 = new ExcelData();
            rs1.FillFromTupleListOfHeaders(result);
            rslt.Add(rs1);

            return rslt;
        }

        /// <summary>
        /// Returns activity/resource data for the caller's headers as one "Cost Objects" sheet.
        /// </summary>
        public List<ExcelData> GetActResData(string projName, List<string> headers)
        {
            LogMsg("GetActResData start");

            if (myTPMidClient == null)
            {
                LogMsg("GetActResData: create new myTPMidClient");
                myTPMidClient = new TPMidClient( Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> headerTuples = GetHeaderTuples(headers);

            List<TPTuple> data = myTPMidClient.GetActResData(projName, myReg, myTPVersion, headers);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, headerTuples, "Cost Objects");
            rslt.Add(rs);

            if (myTPMidClient == null)
            {
                LogMsg("GetActResData: myTPMidClient is null");
            }
            LogMsg("GetActResData complete");

            return rslt;
        }


        /// <summary>
        /// Same layout as GetActResData, but served by the client's subset request.
        /// </summary>
        public List<ExcelData> GetActResDataSubset(string projName, List<string> headers)
        {
            LogMsg("GetActResDataSubset start");

            if (myTPMidClient == null)
            {
                LogMsg("GetActResDataSubset: create new myTPMidClient");
                myTPMidClient = new TPMidClient( Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> headerTuples = GetHeaderTuples(headers);

            List<TPTuple> data = myTPMidClient.GetActResDataSubset(projName, myReg, myTPVersion, headers);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, headerTuples, "Cost Objects");
            rslt.Add(rs);

            if (myTPMidClient == null)
            {
                LogMsg("GetActResDataSubset: myTPMidClient is null");
            }
            LogMsg("GetActResDataSubset complete");

            return rslt;
        }

        /// <summary>
        /// Sends activity-date changes through the client's SetActResDataSubset and returns its
        /// reply.
        /// </summary>
        public string UpdateActivityDates(List<TPTuple> data, string cmdData)
        {
            if (myTPMidClient == null)
            {
                LogMsg("UpdateActivityDates: instantiating myTPMidClient");
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            LogMsg("UpdateActivityDates: myTPMidClient.UpdateActivityDates start");
            // Date updates travel through the subset setter, so they share their tuple layout with
            // GetActResDataSubset.
            string result = myTPMidClient.SetActResDataSubset(myReg, data, cmdData, myTPVersion);
            LogMsg("UpdateActivityDates: myTPMidClient.UpdateActivityDates complete");

            return result;
        }

        /// <summary>
        /// Returns calculator input definitions for the caller's headers as one "Input Values"
        /// sheet, with an empty project argument.
        /// </summary>
        public List<ExcelData> GetCalculatorInputDefinitionData(List<string> headers)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> headerTuples = GetHeaderTuples(headers);

            List<TPTuple> data = myTPMidClient.GetCalculatorInputDefinitionData("", myReg, myTPVersion, headers);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, headerTuples, "Input Values");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Returns three calculator sheets in a fixed order: the first data block, the last data
        /// block, then the units. Callers index the result by position.
        /// </summary>
        public List<ExcelData> GetCalculatorInputData(string projName, List<string> calcInfo)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<List<TPTuple>> data = myTPMidClient.GetCalculatorInputData(projName, myReg, myTPVersion, calcInfo);
            List<TPTuple> dataUnits = myTPMidClient.GetCalculatorInputUnitsData(projName, myReg, myTPVersion, calcInfo);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data.First(), "Calculator");
            ExcelData trs = new ExcelData();
            trs.FillFromTupleList(data.Last(), "Calculator");
            ExcelData urs = new ExcelData();
            urs.FillFromTupleList(dataUnits, "Calculator");
            // Order of addition fixes the index: 0 holds the first block, 1 the last block and 2
            // the units. With one data block, indices 0 and 1 hold the same data.
            rslt.Add(rs);
            rslt.Add(trs);
            rslt.Add(urs);

            return rslt;
        }

        /// <summary>
        /// Returns two calculator sheets, output values at index 0 and their units at index 1, each
        /// from its own client call.
        /// </summary>
        public List<ExcelData> GetCalculatorOutputData(string projName, List<string> calcInfo)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> data = myTPMidClient.GetCalculatorOutputData(projName, myReg, myTPVersion, calcInfo);
            List<TPTuple> dataUnits = myTPMidClient.GetCalculatorOutputUnitsData(projName, myReg, myTPVersion, calcInfo);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, "Calculator");
            ExcelData urs = new ExcelData();
            urs.FillFromTupleList(dataUnits, "Calculator");
            rslt.Add(rs);
            rslt.Add(urs);

            return rslt;
        }

        /// <summary>
        /// Sends one calculator's values to the client and returns its reply.
        /// </summary>
        public string UpdateSingleCalculator(List<TPTuple> data, string cmdData)
        {
            if (myTPMidClient == null)
            {
                LogMsg("UpdateSingleCalculator - instantiating myTPMidClient");
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            LogMsg("UpdateSingleCalculator start");
            string result = myTPMidClient.UpdateSingleCalculator(myReg, data, cmdData, myTPVersion);
            LogMsg("UpdateSingleCalculator complete");

            return result;
        }

        /// <summary>
        /// Sends one calculator's unit changes to the client and returns its reply.
        /// </summary>
        public string UpdateSingleCalculatorUnits(List<TPTuple> data, string cmdData)
        {
            if (myTPMidClient == null)
            {
                LogMsg("UpdateSingleCalculatorUnits - instantiating myTPMidClient");
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            LogMsg("UpdateSingleCalculatorUnits start");
            string result = myTPMidClient.UpdateSingleCalculatorUnits(myReg, data, cmdData, myTPVersion);
            LogMsg("UpdateSingleCalculatorUnits complete");

            return result;
        }

        /// <summary>
        /// Returns pivot-table data as one sheet titled "Pivot Table Data".
        /// </summary>
        public List<ExcelData> GetPivotData(string projName)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> data = myTPMidClient.GetPivotData(projName, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, "Pivot Table Data");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Returns escalation data as one "Escalations" sheet.
        /// </summary>
        public List<ExcelData> GetEscData(string projName)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> data = myTPMidClient.GetEscData(projName, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, "Escalations");
            rslt.Add(rs);

            return rslt;
        }
        /// <summary>
        /// Updates escalation data, with failures logged and rethrown.
        /// </summary>
        public string UpdateEscData(List<TPTuple> data, string cmdData)
        {
            try
            {
                if (myTPMidClient == null)
                {
                    LogMsg("UpdateEscData: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                LogMsg("UpdateEscData: myTPMidClient.UpdateEscData start");

				// Here the caller's cmdData fills the command slot and string.Empty the extra
				// slot, the reverse of methods such as UpdateWorksheetSetData that fix the command
				// name themselves.
				string result = myTPMidClient.UpdateEscData( myReg, data, cmdData, string.Empty, myTPVersion);
                LogMsg("UpdateEscData: myTPMidClient.UpdateEscData complete");
                return result;
            }
            catch (Exception err)
            {
                LogMsg($"UpdateEscData: Error: {err.ToString()}");
                throw;
            }
        }

        /// <summary>
        /// Sends activity tuples under a fixed command name. The cmdData argument is not passed on,
        /// because the extra slot receives string.Empty.
        /// </summary>
        public string UpdateActivityData(List<TPTuple> data, string cmdData)
        {
            try
            {
                if (myTPMidClient == null)
                {
                    LogMsg("UpdateActivityData: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                LogMsg("UpdateActivityData: myTPMidClient.UpdateActivityData start");
                // The fixed name occupies the command slot, so the client cannot tell callers
                // apart by their cmdData.
                string result = myTPMidClient.UpdateActivityData( myReg, data, "CmdUpdateActivityData", string.Empty, myTPVersion);
                LogMsg("UpdateActivityData: myTPMidClient.UpdateActivityData complete");
                return result;
            }
            catch (Exception err)
            {
                LogMsg($"UpdateActivityData: Error: {err.ToString()}");
                throw;
            }
        }

        /// <summary>
        /// Sends resource tuples under a fixed command name. As with activities, the client
        /// receives string.Empty instead of cmdData.
        /// </summary>
        public string UpdateResourceData(List<TPTuple> data, string cmdData)
        {
            try
            {
                if (myTPMidClient == null)
                {
                    LogMsg("UpdateResourceData: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                LogMsg("UpdateResourceData: myTPMidClient.UpdateResourceData start");
                string result = myTPMidClient.UpdateResourceData(myReg, data, "CmdUpdateResourceData", string.Empty, myTPVersion);
                LogMsg("UpdateResourceData: myTPMidClient.UpdateResourceData complete");
                return result;
            }
            catch (Exception err)
            {
                LogMsg($"UpdateResourceData: Error: {err.ToString()}");
                throw;
            }
        }


        /// <summary>
        /// Updates global escalation data. Unlike most methods it logs through myMsg directly, so
        /// it requires a non-null dispenser, and its log lines lack the class prefix that LogMsg
        /// adds.
        /// </summary>
        public string UpdateGlobalEscData(List<TPTuple> data, string cmdData)
        {
            try
            {
                if (myTPMidClient == null)
                {
                    // A direct call: with a null myMsg this line throws NullReferenceException
                    // before the client is created, and the catch block below would throw again
                    // when it tries to log.
                    myMsg.LogMsg("UpdateGlobalEscData: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                myMsg.LogMsg("UpdateGlobalEscData: myTPMidClient.UpdateEscData start");

				string result = myTPMidClient.UpdateGlobalEscData( myReg, data, cmdData, string.Empty, myTPVersion);
                myMsg.LogMsg("UpdateGlobalEscData: myTPMidClient.UpdateEscData complete");

				return result;
			}
			catch (Exception err)
			{
                myMsg.LogMsg($"UpdateGlobalEscData: Error: {err.ToString()}");
                throw;
            }
        }


        /// <summary>
        /// Sends calibration tuples under a fixed command name with string.Empty as the extra data,
        /// then logs and rethrows any failure.
        /// </summary>
        public string UpdateCalibrationData(List<TPTuple> data, string cmdData)
        {
            try
            {
                if (myTPMidClient == null)
                {
                    LogMsg("UpdateCalibrationData: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                LogMsg("UpdateCalibrationData: myTPMidClient.UpdateCalibrationData start");
                string result = myTPMidClient.UpdateCalibrationData( myReg, data, "CmdUpdateCalibrationData", string.Empty, myTPVersion);
                LogMsg("UpdatUpdateCalibrationDataeEscData: myTPMidClient.UpdateCalibrationData complete");
                return result;
            }
            catch (Exception err)
            {
                LogMsg($"UpdateCalibrationData: Error: {err.ToString()}");
                throw;
            }
        }

        /// <summary>
        /// Runs calibrations for the project and returns their result tuples as a single untitled
        /// sheet.
        /// </summary>
        public List<ExcelData> RunCalibrations(string projName)
        {
            try
            {
                List<ExcelData> rslt = new List<ExcelData>();

                if (myTPMidClient == null)
                {
                    LogMsg("RunCalibrations: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                // AA-1155 add support for run calibration
                List<TPTuple> data = myTPMidClient.RunCalibrations(projName, myReg, myTPVersion);

                ExcelData rs = new ExcelData();
                // An empty string is passed as the sheet title, so the consumer must place this
                // sheet by position rather than by name.
                rs.FillFromTupleList(data,"");
                rslt.Add(rs);

                return rslt;
            }
            catch (Exception err)
            {
                LogMsg($"RunCalibrations: Error: {err.ToString()}");
                throw;
            }
        }

        /// <summary>
        /// Adds an escalation set described by the given tuples and returns the client's reply.
        /// Errors are logged and rethrown.
        /// </summary>
        public string AddEscalationSet(List<TPTuple> data)
        {
            try
            {
                if (myTPMidClient == null)
                {
                    LogMsg("AddEscalationSet: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                // AA-1170 passin in the data to allow us to support undo
                LogMsg("AddEscalationSet: myTPMidClient.UpdateEscData start");
                // The whole tuple list is passed to AddNewEsc, which does not take the registry
                // bridge first as the update calls do; note the argument order.
                string result = myTPMidClient.AddNewEsc(data, myReg, myTPVersion);
                LogMsg("AddEscalationSet: myTPMidClient.UpdateEscData complete");

                return result;
            }
            catch (Exception err)
            {
                LogMsg($"AddEscalationSet: Error: {err.ToString()}");
                throw;
            }
        }


        /// <summary>
        /// Adds a global escalation set. Its logging goes through myMsg directly, so it requires a
        /// dispenser and writes its lines without the class prefix.
        /// </summary>
        public string AddGlobalEscalationSet(List<TPTuple> data, string cmdData)
        {
            try
            {
                if (myTPMidClient == null)
                {
                    myMsg.LogMsg("AddGlobalEscalationSet: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                // AA-1170 passin in the data to allow us to support undo
                myMsg.LogMsg("AddGlobalEscalationSet: myTPMidClient.UpdateEscData start");

				string result = myTPMidClient.AddGlobalEsc(data, cmdData, myReg, myTPVersion);
                myMsg.LogMsg("AddGlobalEscalationSet: myTPMidClient.UpdateEscData complete");

				return result;
			}
            catch (Exception err)
            {
                myMsg.LogMsg($"AddGlobalEscalationSet: Error: {err.ToString()}");
                throw;
            }
        }

        /// <summary>
        /// Removes a global escalation set by name. It needs a non-null myMsg because it logs
        /// through it directly.
        /// </summary>
        public string RemoveGlobalEscalationSet(string escalationName)
        {
            try
            {
                if (myTPMidClient == null)
                {
                    myMsg.LogMsg("RemoveGlobalEscalationSet: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                // AA-1170 passin in the data to allow us to support undo
                myMsg.LogMsg("RemoveGlobalEscalationSet: myTPMidClient.UpdateEscData start");
                string result = myTPMidClient.RemoveGlobalEsc(escalationName, myReg, myTPVersion);
                myMsg.LogMsg("RemoveGlobalEscalationSet: myTPMidClient.UpdateEscData complete");

                return result;
            }
            catch (Exception err)
            {
                myMsg.LogMsg($"RemoveGlobalEscalationSet: Error: {err.ToString()}");
                throw;
            }
        }

        /// <summary>
        /// Adds a worksheet set described by a single string instead of tuples and returns the
        /// client's reply.
        /// </summary>
        public string AddWorksheetSet(string data)
        {
            try
            {
                if (myTPMidClient == null)
                {
                    LogMsg("AddWorksheetSet: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                LogMsg("AddWorksheetSet: myTPMidClient.UpdateEscData start");
                string result = myTPMidClient.AddNewWorksheetSet(data, myReg, myTPVersion);
                LogMsg("AddWorksheetSet: myTPMidClient.UpdateEscData complete");

                return result;
            }
            catch (Exception err)
            {
                LogMsg($"AddWorksheetSet: Error: {err.ToString()}");
                throw;
            }
        }

        /// <summary>
        /// Returns the client's list of default country escalation names as received, with no
        /// ExcelData wrapping.
        /// </summary>
        public List<string> GetDefaultCountryEscNames(string projName)
        {
            try
            {
                if (myTPMidClient == null)
                {
                    LogMsg("GetDefaultCountryEscNames: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                return myTPMidClient.GetDefaultCountryEscNames(projName, myReg, myTPVersion);
            }
            catch (Exception err)
            {
                LogMsg($"GetDefaultCountryEscNames: Error: {err.ToString()}");
                throw;
            }
        }
        /// <summary>
        /// Sends the defaults string to the client. Its log and error lines carry the Get method's
        /// name, so they are indistinguishable from GetDefaultCountryEscNames in the log.
        /// </summary>
        public void SetDefaultCountryEscNames(string defaults)
        {
            try
            {
                if (myTPMidClient == null)
                {
                    LogMsg("GetDefaultCountryEscNames: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                myTPMidClient.SetDefaultCountryEscNames(defaults, myReg, myTPVersion);
            }
            catch (Exception err)
            {
                LogMsg($"GetDefaultCountryEscNames: Error: {err.ToString()}");
                throw;
            }
        }

        /// <summary>
        /// Returns project properties as one "Project Properties" sheet.
        /// </summary>
        public List<ExcelData> GetProjectPropertyData(string projName)
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> data = myTPMidClient.GetProjectPropertyData(projName, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, "Project Properties");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Sends property tuples with a fixed command name and the caller's cmdData as extra text,
        /// and returns the reply.
        /// </summary>
        public string UpdateProjectPropertyData(List<TPTuple> data, string cmdData)
        {
            try
            {
                if (myTPMidClient == null)
                {
                    LogMsg("UpdateProjectPropertyData: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                LogMsg("UpdateProjectPropertyData: myTPMidClient.UpdateEscData start");
                // The log lines around this call mention UpdateEscData, but the call made is
                // UpdateProjectPropertyData.
                string result = myTPMidClient.UpdateProjectPropertyData( myReg, data, "CmdUpdateProjectPropertyData", cmdData, myTPVersion);
                LogMsg("UpdateProjectPropertyData: myTPMidClient.UpdateEscData complete");
                return result;
            }
            catch (Exception err)
            {
                LogMsg($"UpdateProjectPropertyData: Error: {err.ToString()}");
                throw;
            }
        }

        /// <summary>
        /// Makes two uncertainty requests, one suffixed "Optimistic" and one "Pessimistic", and
        /// returns them in that order at indices 0 and 1.
        /// </summary>
        public List<ExcelData> GetUncertaintyData(string projName)
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            // ask for our two satellites
            string cmdOpt1 = projName + ";" + "Optimistic";
            // For project Proj1 the key sent is "Proj1;Optimistic".
            List<TPTuple> data = myTPMidClient.GetUncertaintyData(cmdOpt1, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, "Uncertainty Data");
            rslt.Add(rs);

            // ask for our two satellites
            string cmdOpt2 = projName + ";" + "Pessimistic";
            // The second request reuses the same client. Its sheet also carries the title
            // "Uncertainty Data", so only its position marks it as the pessimistic set.
            List<TPTuple> data2 = myTPMidClient.GetUncertaintyData(cmdOpt2, myReg, myTPVersion);

            ExcelData rs2 = new ExcelData();
            rs2.FillFromTupleList(data2, "Uncertainty Data");
            rslt.Add(rs2);

            return rslt;
        }


        /// <summary>
        /// Sends uncertainty tuples with a fixed command name and the caller's cmdData, then logs
        /// and rethrows any failure.
        /// </summary>
        public string UpdateUncertaintyData(List<TPTuple> data, string cmdData)
        {
            try
            {
                if (myTPMidClient == null)
                {
                    LogMsg("UpdateUncertaintyData: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                LogMsg("UpdateUncertaintyData: myTPMidClient.UpdateUncertaintyData start");
                string result = myTPMidClient.UpdateUncertaintyData( myReg, data, "CmdUpdateUncertaintyData", cmdData, myTPVersion);
                LogMsg("UpdateUncertaintyData: myTPMidClient.UpdateUncertaintyData complete");
                return result;
            }
            catch (Exception err)
            {
                LogMsg($"UpdateUncertaintyData: Error: {err.ToString()}");
                throw;
            }
        }


        /// <summary>
        /// Returns activity data as one "Activities" sheet.
        /// </summary>
        public List<ExcelData> GetActivityData(string projName)
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            // The key ends in a semicolon with nothing after it, so project Proj1 is sent as
            // "Proj1;".
            string cmdInp = projName + ";";
            List<TPTuple> data = myTPMidClient.GetActivityData(cmdInp, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, "Activities");
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Returns resource data as one "Resources" sheet, keyed the same way as GetActivityData.
        /// </summary>
        public List<ExcelData> GetResourceData(string projName)
        {
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            string cmdInp = projName + ";";
            List<TPTuple> data = myTPMidClient.GetResourceData(cmdInp, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, "Resources");
            rslt.Add(rs);

            return rslt;
        }

        // AA-1959: Add bootstrap method used to control when bootstrap is done
        public void TPBootstrap()
        {
            // The guard makes bootstrap happen at most once per bridge instance. Separate bridges
            // each bootstrap on their own.
            if (!Bootstaped)
            {
                if (myTPMidClient == null)
                {
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

				// If this call throws, the flag below is never set, so a later TPBootstrap call
				// tries again.
				myTPMidClient.TPBootstrap(myReg, myTPVersion);
                // The flag is set only after the client call returns without throwing.
                Bootstaped = true;
            }
        }
		#endregion

		#region findings and wizard

		#region findings - part 2 UoM

		/// <summary>
		/// Fetches unit data for an input subset and prefixes each built header with "Unit~!~". For
		/// example, "Weight" becomes "Unit~!~Weight", which keeps unit columns apart from value
		/// columns.
		/// </summary>
		public List<ExcelData> GetInputSubsetUnitsData(string projName, List<string> headers)
        {
            LogMsg("GetInputSubsetUnitsData start");

            if (myTPMidClient == null)
            {
                LogMsg("GetInputSubsetUnitsData: create new myTPMidClient");
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> headerTuples = GetHeaderTuples(headers);

            List<TPTuple> data = myTPMidClient.GetInputSubsetUnitsData(projName, myReg, myTPVersion, headers);

            foreach (TPTuple tup in headerTuples)
            {
                // Only the local header tuples are changed; the client was sent the plain header
                // names.
                tup.Value = string.Format("{0}{1}{2}", "Unit", "~!~", tup.Value);
            }

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, headerTuples, "Cost Objects");
            rslt.Add(rs);

            if (myTPMidClient == null)
            {
                LogMsg("GetInputSubsetUnitsData: myTPMidClient is null");
            }
            LogMsg("GetInputSubsetUnitsData complete");

            return rslt;
        }

        /// <summary>
        /// The metric counterpart of GetInputSubsetUnitsData, with the same "Unit~!~" header prefix
        /// and one "Cost Objects" sheet.
        /// </summary>
        public List<ExcelData> GetMetricSubsetUnitsData(string projName, List<string> headers)
        {
            LogMsg("GetMetrciSubsetUnitsData start");

            if (myTPMidClient == null)
            {
                LogMsg("GetMetrciSubsetUnitsData: create new myTPMidClient");
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> headerTuples = GetHeaderTuples(headers);

            List<TPTuple> data = myTPMidClient.GetMetricSubsetUnitsData(projName, myReg, myTPVersion, headers);

            foreach (TPTuple tup in headerTuples)
            {
                tup.Value = string.Format("{0}{1}{2}", "Unit", "~!~", tup.Value);
            }

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, headerTuples, "Cost Objects");
            rslt.Add(rs);

            if (myTPMidClient == null)
            {
                LogMsg("GetMetrciSubsetUnitsData: myTPMidClient is null");
            }
            LogMsg("GetMetrciSubsetUnitsData complete");

            return rslt;
        }

        #endregion

        #region findings - part 3 update

        /// <summary>
        /// Forwards unit changes for inputs to the client's UpdateInputUnitData and returns its
        /// reply. Exceptions are not caught here.
        /// </summary>
        public string UpdateInputUnits(List<TPTuple> data, string cmdData)
        {
            if (myTPMidClient == null)
            {
                LogMsg("UpdateInputUnits - instantiating myTPMidClient");
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            LogMsg("UpdateInputUnits - myTPMidClient.UpdatInputUnits start");
            string result = myTPMidClient.UpdateInputUnitData(myReg, data, cmdData, myTPVersion);
            LogMsg("UpdateInputUnits - myTPMidClient.UpdateInputUnits complete");
            return result;
        }
        #endregion

        #region wizard

        /// <summary>
        /// Returns one report sheet. reportInfo must hold at least two entries, since index 1
        /// supplies the report name and index 0 the trailing part of the title. A shorter list
        /// throws ArgumentOutOfRangeException after the client call has already been made.
        /// </summary>
        public List<ExcelData> GetReportData(string projName, List<string> reportInfo)
        {
            // AA-1271: test out new data flows
            if (myTPMidClient == null)
            {
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> data = myTPMidClient.GetReportData(projName, myReg, myTPVersion, reportInfo);

            // For reportInfo ["Q1", "Summary"] the sheet title becomes "Report : Summary : Q1".
            string rptName = reportInfo[1];

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, "Report : " + rptName + " : " + reportInfo[0]);
            rslt.Add(rs);

            return rslt;
        }

        /// <summary>
        /// Returns wizard data for the project as one "Wizard" sheet.
        /// </summary>
        public List<ExcelData> GetWizardData(string projName)
        {
            LogMsg("GetWizardData - start");

            if (myTPMidClient == null)
            {
                LogMsg("GetWizardData - create new myTPMidClient");
                myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
            }

            List<TPTuple> data = myTPMidClient.GetWizardData(projName, myReg, myTPVersion);

            List<ExcelData> rslt = new List<ExcelData>();

            ExcelData rs = new ExcelData();
            rs.FillFromTupleList(data, "Wizard");
            rslt.Add(rs);

            if (myTPMidClient == null)
            {
                LogMsg("GetWizardData - myTPMidClient is null");
            }
            LogMsg("GetWizardData - complete");

            return rslt;
        }

        /// <summary>
        /// Sends wizard tuples with a fixed command name and the caller's cmdData, and returns the
        /// reply.
        /// </summary>
        public string UpdateWizardData(List<TPTuple> data, string cmdData)
        {
            try
            {
                if (myTPMidClient == null)
                {
                    LogMsg("UpdateWizardData: instantiating myTPMidClient");
                    myTPMidClient = new TPMidClient(Guid.NewGuid().ToString(), myLog);
                }

                LogMsg("UpdateWizardData: myTPMidClient.UpdateWizardData start");
                string result = myTPMidClient.UpdateWizardData(myReg, data, "CmdUpdateWizardData", cmdData, myTPVersion);
                LogMsg("UpdateWizardData: myTPMidClient.UpdateWorksheetSetData complete");
                return result;
            }
            catch (Exception err)
            {
                LogMsg($"UpdateWizardData: Error: {err.ToString()}");
                throw;
            }
        }

        #endregion
        #endregion
        #endregion

        #region [ Private Methods ]

        #region [ Message/Status Reporting ]
        /// <summary>
        /// Forwards a status message with no prefix and no null check, so it needs myMsg to be set.
        /// </summary>
        private void SetStatus(string msg)
        {
            myMsg.SendStatus(msg);
        }

        /// <summary>
        /// Prefixes every message with "TruePlanningXLDAL.TPBridge." and drops it when no dispenser
        /// was supplied, so logging never throws for a null myMsg.
        /// </summary>
        private void LogMsg(string msg)
        {
            string mymsg = "TruePlanningXLDAL.TPBridge." + msg;

            // This is the only guard, which is why the methods that call myMsg.LogMsg directly
            // depend on a dispenser while those using LogMsg do not.
            if (myMsg != null)
            {
                myMsg.LogMsg(mymsg);
            }
        }


        #endregion [ Message/Status Reporting ]
        // AA-1010 returns a List Of Tuples for the header row
        private List<TPTuple> GetHeaderTuples(List<string> headers)
        {
            // Turns header names into row-0 tuples whose column equals the list index, so ["Cost",
            // "Mass"] becomes (col 0, "Cost") and (col 1, "Mass"). Fresh tuples are built on each
            // call, so callers may change their Value without touching the headers list, and a
            // null headers list throws.
            var headerLst = new List<TPTuple>();

            // convert string to tuple
            for (int idx = 0; idx < headers.Count(); idx++)
            {
                var tup = new TPTuple()
                {
                    Column = idx,
                    Row = 0,
                    Value = headers[idx]
                };

                headerLst.Add(tup);
            }
            return headerLst;
        }

		#region study routines

		/// <summary>
		/// Returns a new list on every call, so callers may change it freely. Several names appear
		/// more than once, so it suits membership tests rather than counting distinct inputs.
		/// </summary>
		private List<string> GetListOfRiskInvertedInputs()
        {
            return new List<string>            {
                "Percent of Design Repeat for Structure",
                "Percent of Design Repeat for Electronics",
                "Mean Time Between Failures",
                "Percent of Design Repeat for Structure",
                "Percent of Design Repeat for Electronics",
                "Mean Time Between Failures",
                "Degree of Technology",
                "Inventory",
                "Unit Lifetime",
                "Time Between Software Upgrades",
                "Time Between Hardware Upgrades",
                "Patches and Upgrades performed by Database Administrator",
                "Total Number of Production Units Produced",
                "Percent of Design Repeat",
                "CAD Factor",
                "Wafer Size",
                "Minimum Feature Size",
                "Circuit Probe Yield",
                "Assembly Yield",
                "Overall Yield",
                "Manufacturing Automation",
                "Manufacturing Maturity",
                "Design Constraints",
                "Percent of Design Repeat",
                "CAD Factor",
                "Total Number of Production Units Produced",
                "Manufacturing Automation",
                "Manufacturing Maturity",
                "Percent of Design Repeat",
                "Organizational Productivity",
                "Maintenance Size Non-executable",
                "New Size Non-executable",
                "Adapted Size Non-executable",
                "Design Repeat",
                "Reused Size Non-executable",
                "Auto Gen Size Non-executable",
                "Auto Trans Size Non-executable",
                "Quality Multiplier",
                "Lifecycle Organizational Productivity",
                "Repair Level Multiplier",
                "Off the Shelf Operating Specification",
                "Organizational Productivity",
                "Quality Multiplier",
                "Lifecycle Organizational Productivity",
                "Defect Detection Multiplier",
                "System Engineering Organizational Productivity",
                "Management Organizational Productivity",
                "Mean Time Between Overhauls",
                "Degree of Technology",
                "Percent High End Servers",
                "Percent Blade Servers",
                "Inventory",
                "Unit Lifetime",
                "Inventory",
                "Unit Lifetime",
                "Inventory",
                "Unit Lifetime",
                "Time Between Software Upgrades",
                "Time Between Hardware Upgrades",
                "Patches and Upgrades performed by Database Administrator",
                "Inventory",
                "Unit Lifetime"
            };
        }

		#endregion

		/// <summary>
		/// There are three different feature types:
		/// 1. Columns - We add / remove this columns from the huge array of columns
		/// 2. Limits - We do not add / remove any actual cells, we just tell the cells not to update. No cells are removed, and
		/// no columns are removed
		/// 3. Other - we tell TP.dll to do the action. TP.dll may add / remove columns.
		/// As a result of this situation, all method calls to update the cells
		/// must wait until after the grid has been filled and only 1 cost object grid fill should occur
		/// in order for the "Limits" feature to have any effect. 
		/// </summary>
		private bool SetGridOptions(string gridOptions)
        {
            // A null or empty string returns false before either table is touched, so the previous
            // feature values survive such a call.
            if (string.IsNullOrEmpty(gridOptions)) return false;

            // The table is created on first use with Name as its primary key, so two features with
            // the same Name cannot both be stored.
            if (_featureValues == null)
            {
                _featureValues = new DataTable();
                _featureValues.Columns.Add("Name", typeof(string));
                _featureValues.Columns.Add("Value", typeof(string));
                // Because of this key, a repeated Name in the input makes Rows.Add throw
                // ConstraintException partway through the loop, leaving the rows already added in
                // place.
                _featureValues.PrimaryKey = new DataColumn[] { _featureValues.Columns["Name"] };
            }
            else
            {
                // Later calls empty the tables instead of merging, so the tables always reflect
                // only the most recent options string.
                _featureValues.Clear();
            }

            if (_featureList == null)
            {
                _featureList = new DataTable();
                _featureList.Columns.Add("Name", typeof(string));
                _featureList.Columns.Add("List", typeof(string));
                _featureList.PrimaryKey = new DataColumn[] { _featureList.Columns["Name"] };
            }
            else
            {
                _featureList.Clear();
            }

            // Malformed XML makes Parse throw. By this point both tables have already been
            // cleared.
            XElement xDoc = XElement.Parse(gridOptions);

            if (xDoc == null) return false;

            // Looks for a Features child directly under the root. If it is missing the method
            // returns false, leaving both tables empty.
            XElement ftrs = xDoc.Element("Features");
            if (ftrs == null) return false;

            foreach (XElement feature in ftrs.Elements("Feature"))
            {
                // Every Feature must carry a Name attribute. Without one, Attribute returns null
                // and reading Value throws NullReferenceException.
                string name = feature.Attribute("Name").Value;
                string value = null;
                string list = null;

                // Value and List are both optional. A feature with neither is ignored.
                if (feature.Attribute("Value") != null)
                    value = feature.Attribute("Value").Value;
                if (feature.Attribute("List") != null)
                    list = feature.Attribute("List").Value;

                // List takes precedence: a feature carrying both attributes is stored only in
                // _featureList. For Name="A" Value="1" and Name="B" List="x,y", A goes to
                // _featureValues and B to _featureList.
                if (list != null)
                {
                    // workaround for environments when adding cannot be done
                    _featureList.Rows.Add(new object[] { name, list });
                }
                else if (value != null)
                {
                    // workaround for environments when adding cannot be done
                    _featureValues.Rows.Add(new object[] { name, value });
                }
            }

            // True means the Features element was found and processed, even if it held no Feature
            // elements.
            return true;
        }

        /// <summary>
        /// Serializes the two feature tables back into GridOptions/Features XML. It needs
        /// SetGridOptions to have run past table creation first, because null tables make the loops
        /// throw NullReferenceException.
        /// </summary>
        private string GetGridOptionsXML()
        {
            string xml;

            using (System.IO.MemoryStream stream = new System.IO.MemoryStream())
            {
                using (System.Xml.XmlWriter xmlWriter = System.Xml.XmlWriter.Create(stream, new System.Xml.XmlWriterSettings() { Indent = true }))
                {
                    xmlWriter.WriteStartElement("GridOptions");
                    xmlWriter.WriteStartElement("Features");
                    // All Value features are written before all List features, so the order of the
                    // output can differ from the order of the parsed input.
                    foreach (DataRow dr in _featureValues.Rows)
                    {
                        xmlWriter.WriteStartElement("Feature");
                        xmlWriter.WriteAttributeString("Name", dr["Name"].ToString());
                        xmlWriter.WriteAttributeString("Value", dr["Value"].ToString());
                        xmlWriter.WriteEndElement();
                    }

                    // List features reuse the Feature element name and carry a List attribute in
                    // place of Value.
                    foreach (DataRow dr in _featureList.Rows)
                    {
                        xmlWriter.WriteStartElement("Feature");
                        xmlWriter.WriteAttributeString("Name", dr["Name"].ToString());
                        xmlWriter.WriteAttributeString("List", dr["List"].ToString());
                        xmlWriter.WriteEndElement();
                    }

                    // The two calls close Features and then GridOptions. Disposing the writer at
                    // the end of the inner using flushes it before the stream is read.
                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndElement();
                }

                // The bytes are read only after the writer's using block ends. The default writer
                // settings emit an XML declaration and a UTF-8 byte order mark, and GetString
                // keeps that mark as a leading U+FEFF character in the returned string.
                xml = System.Text.Encoding.UTF8.GetString(stream.ToArray());
            }

            return xml;
        }

        #endregion [ Private Methods ]
    }

}

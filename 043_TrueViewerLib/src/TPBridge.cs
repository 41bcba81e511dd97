/*
 * Bridges callers to the TP planning API. It opens project files, reads their input, metric,
 * attribute and worksheet-set grids, and returns them either as JSON strings through
 * ProcessCommand or as ExcelData tables for findings files and per-project cost summaries. The
 * methods share one application, session, project and set of datasets held in instance fields.
 * GetProjectFromFile reuses the open project when the requested path matches projName; otherwise
 * it closes that project, then opens and calculates the new file. CloseProject drops the project,
 * session, datasets and the application object itself, so the batch methods open each project
 * afresh and close it after reading. The update commands write into whichever project is already
 * open, so an open or read command must come first, and SaveProject exports the result.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.IO;
using System.Text;
using Newtonsoft.Json;

using TruePlanningApi_16_4;
using TrueViewerDomain;

using CPLicenseManager_CS = LicenseManager.CPLicenseManager;

namespace TrueViewerLib
{
    /// <summary>
    /// Public batch methods take DirFileElement lists and open and close one project per entry.
    /// ProcessCommand instead leaves the project open between calls, so later commands can reuse or
    /// update it.
    /// </summary>
    public class TPBridge : ITPBridge
    {
        /// <summary>
        /// Static, so every TPBridge instance shares it. Each IsLicensed call whose construction
        /// succeeds replaces it with a new license manager.
        /// </summary>
        private static LicenseManager.CPLicenseManager m_licenseManager;

        //////////////////////////////////////////////////////////////////////////
        //Variables for holding TP project objects
        //////////////////////////////////////////////////////////////////////////
        private TruePlanningApi_16_4.Application tpApp = null;
        /// <summary>
        /// Session from logging in to the "(local)" connection. Only GetProject creates it;
        /// CloseProject logs it out and clears it.
        /// </summary>
        private TruePlanningApi_16_4.Session tpSes = null;
        /// <summary>
        /// The single project currently held. It counts as open only together with ProjectOpen.
        /// GetProjectFromFile, OpenProject and GetProject fill it, and CloseProject clears it.
        /// </summary>
        private TruePlanningApi_16_4.Project tpProj = null;
        /// <summary>
        /// Most reads and writes store their dataset here, not only the input grids: the
        /// worksheet-set readers, the grid updates, and the ToExcel metric and attribute readers
        /// all use it.
        /// </summary>
        private TruePlanningApi_16_4.DataSet tpInpDS = null;
        /// <summary>
        /// Metric dataset for the JSON metric commands GetMetricData, GetMetricSubset and
        /// GetAllMetricHeaders.
        /// </summary>
        private TruePlanningApi_16_4.DataSet tpMetDS = null;
        /// <summary>
        /// Attribute dataset, set only by GetAttributeData. CloseProject clears its data when a
        /// project is open.
        /// </summary>
        private TruePlanningApi_16_4.DataSet tpAttrDS = null;
        /// <summary>
        /// Set after a successful open and reset by CloseProject or by a failed GetProjectFromFile.
        /// The update commands throw while it is false, before touching tpApp or tpProj.
        /// </summary>
        private bool ProjectOpen = false;
        /// <summary>
        /// File name without extension. SaveProject passes it to Export together with projPath.
        /// </summary>
        private string projFileName;
        /// <summary>
        /// Folder of the open project file, from Path.GetDirectoryName. SaveProject trims one
        /// trailing backslash from it before exporting.
        /// </summary>
        private string projPath;
        /// <summary>
        /// Full path exactly as it was passed in. GetProjectFromFile compares it case-insensitively
        /// with a requested path to decide whether the open project can be reused.
        /// </summary>
        private string projName;


        /// <summary>
        /// Starts with no project open. The TP application is created on demand by the first open.
        /// </summary>
        public TPBridge()
        {
            ProjectOpen = false;
        }

        /// <summary>
        /// Constructs a TP application object and discards it immediately. It is not stored in
        /// tpApp, so later opens still create their own instance.
        /// </summary>
        public void ConfigureEnvironment()
        {
            _ = new TruePlanningApi_16_4.Application(); //CP_16_4+ (the coclass of CLSID 3BAE8E9D-BB27-4EEB-A41F-E9C4D5D06612)
        }

        /// <summary>
        /// Returns true unless the license manager constructor throws or the manager reports a
        /// non-empty error message.
        /// </summary>
        public bool IsLicensed()
        {
            bool retVal = true;

            try
            {
                m_licenseManager = new CPLicenseManager_CS(CPLicenseManager_CS.FRAMEWORK_ENTITY_TYPE_TRUEEXPLORER_M, 1033);
                if (string.IsNullOrEmpty(m_licenseManager.GetErrorMessage()) == false)
                {
                    retVal = false;
                }
            }
            catch (Exception ex)
            {
                retVal = false;
                ex.ToString();
            }

            return retVal;
        }


        /// <summary>
        /// Builds one findings table across all projects. For each file it reads the full input
        /// grid, relabels and inserts identity columns, and appends the metric and attribute grids.
        /// It can cut the rows down to highlighted subtrees, then closes the project and merges the
        /// result into eData. The three readers for one file share one open project, because
        /// GetProjectFromFile reuses it when the path matches.
        /// </summary>
        public ExcelData GenerateFindingsFile(List<DirFileElement> projects)
        {
            ExcelData eData = new ExcelData();
            try
            {
                List<string> propList = new List<string>();

                foreach (DirFileElement dataToUse in projects)
                {
                    // Path.Combine joins the folder and name, then the extension is appended as
                    // is, so it must carry its own dot. For example, Path "data", FileName "proj1"
                    // and Extension ".xml" give data\proj1.xml.
                    string projPath = System.IO.Path.Combine(dataToUse.Path, dataToUse.FileName);
                    projPath += dataToUse.Extension;

                    //Get Input Data
                    ExcelData tData = GetInputDataToExcel(projPath, null);
                    // A null grid means the project has no data grid. The catch below closes the
                    // project and rethrows this exception, which ends the whole batch.
                    if (tData == null)
                    {
                        throw new Exception("TPBridge.GenerateFindingsFile: InputData not found");
                    }


                    //convert headers to v6.2 findings file version.
                    tData.Data[0, 3] = "Definition Name";
                    // Column 6 gets a Date label here. The later header typing only rewrites
                    // labels containing "(Text;;", so it leaves this column alone.
                    tData.Data[0, 6] = "Start Date (Date;;Input)";
                    // Room is made at column 4 for the source file. The loop then stamps every
                    // data row with the file name and extension, such as proj1.xml, so rows from
                    // different projects can be told apart after merging.
                    tData.AddColumn(4);
                    tData.Data[0, 4] = "Source File";
                    for (int rowInd = 1; rowInd < tData.RowCnt; rowInd++)
                    {
                        tData.Data[rowInd, 4] = $"{dataToUse.FileName}{dataToUse.Extension}";
                    }
                    


                    //Get Metrics
                    ExcelData mData = GetMetricDataToExcel(projPath, null);
                    // mData is null when the metric grid is empty. It is passed to AppendEData
                    // either way, because the test checks tData.
                    if (tData != null)
                    {
                        tData.AppendEData(mData, 4);
                    }

                    //Get Attributes
                    ExcelData aData = GetAttributeDataToExcel(projPath, null);
                    if (tData != null)
                    {
                        tData.AppendEData(aData, 4);
                    }

                    // Pruning runs only when highlight rows are given and none of them is 0. Each
                    // entry s is shifted by one past the header row, and rows s+1 up to the row
                    // returned by GetNextParentOrSibling are kept, along with header row 0. For
                    // example, entry 2 with levels 1, 2, 2, 1 in rows 3 to 6 keeps rows 0, 3, 4
                    // and 5.
                    if (dataToUse.rowsToHighlight != null && 
                        dataToUse.rowsToHighlight.Count() > 0 && 
                        dataToUse.rowsToHighlight.Contains(0) == false)
                    {
                        List<int> highlightIndexList = new List<int>();
                        highlightIndexList.Add(0);

                        foreach (int startInd in dataToUse.rowsToHighlight)
                        {
                            int callerStart = startInd + 1;

                            int callerEnd = GetNextParentOrSibling(tData, callerStart);
                            for (int newInd = callerStart; newInd < callerEnd; newInd++)
                            {
                                // Overlapping subtrees would add the same row twice. This check
                                // keeps each row once, at the cost of a linear search per row.
                                if (highlightIndexList.Contains(newInd) == false)
                                {
                                    highlightIndexList.Add(newInd);
                                }
                            }
                        }

                        // PruneRows receives the header row plus every highlighted subtree row, in
                        // first-seen order.
                        tData.PruneRows(highlightIndexList);
                    }


                    // Releases this project before the next file is opened. CloseProject also
                    // discards tpApp, so the next file gets a new application object.
                    CloseProject();

                    if (tData != null)
                    { 
                        // eData starts empty and grows with each project's grid through
                        // MergeTwoGrids.
                        eData.MergeTwoGrids(tData);
                    }

                    
                    
                }

                // Brackets are stripped before header typing. That way a single value wrapped by
                // ConvertToStrings, such as "[12]" becoming "12", can count as a number in the
                // next step.
                UpdateTemporalValuesWithBrackets(ref eData);
                UpdateFindingsHeadersForNumericalCols(ref eData);
            }
            catch (Exception inEx) 
            {
                // Any failure, including one thrown by the readers, closes the open project before
                // the exception is rethrown with its original stack.
                CloseProject();
                throw;
            }
            return eData;

        }


        /// <summary>
        /// Same per-project loop as GenerateFindingsFile, but the columns come from a template
        /// header list. Input, metric and attribute names are extracted from the headers and passed
        /// as ColumnInfo lists. Metric and attribute grids are read only when their lists are
        /// non-empty, and they are appended with 0 instead of 4. No column is relabelled or
        /// inserted, and bracketed values are not stripped; only header typing runs at the end.
        /// </summary>
        public ExcelData GenerateFindingsFileFromTemplate(List<string> providedHeaders, List<DirFileElement> projects)
        {
            ExcelData eData = new ExcelData();
            try
            {
                List<string> propList = new List<string>();

                // The input list is never empty. It starts with the Level;Row;Name;... base and
                // ends with ";" when there are no input headers, which GetInputDataToExcel needs
                // to rewrite the base into engine column names.
                var inputNames = GetInputNamesFromTFHeaders(providedHeaders);
                var metricNames = GetMetriNamesFromTFHeaders(providedHeaders);

                var attrNames = GetAttributeNamesFromTFHeaders(providedHeaders);
                
                foreach (DirFileElement dataToUse in projects)
                {
                    string projPath = System.IO.Path.Combine(dataToUse.Path, dataToUse.FileName);
                    projPath += dataToUse.Extension;

                    //Get Input Data
                    ExcelData tData = GetInputDataToExcel(projPath, inputNames);
                    if (tData == null)
                    {
                        throw new Exception("TPBridge.GenerateFindingsFile: InputData not found");
                    }

                    //Get Metrics
                    if (metricNames.Count() > 0)
                    {
                        // Count() on a string counts characters, so this grid is read only when at
                        // least one metric name was found.
                        ExcelData mData = GetMetricDataToExcel(projPath, metricNames);
                        if (tData != null)
                        {
                            tData.AppendEData(mData, 0);
                        }
                    }

                    //Get Attributes
                    if (attrNames.Count() > 0)
                    { 
                        ExcelData aData = GetAttributeDataToExcel(projPath, attrNames);
                        if (tData != null)
                        {
                            tData.AppendEData(aData, 0);
                        }
                    }

                    // Same highlight pruning as in GenerateFindingsFile. It relies on column 0
                    // holding integer levels, which the template layout also places first.
                    if (dataToUse.rowsToHighlight != null &&
                        dataToUse.rowsToHighlight.Count() > 0 &&
                        dataToUse.rowsToHighlight.Contains(0) == false)
                    {
                        List<int> highlightIndexList = new List<int>();
                        highlightIndexList.Add(0);

                        foreach (int startInd in dataToUse.rowsToHighlight)
                        {
                            int callerStart = startInd + 1;

                            int callerEnd = GetNextParentOrSibling(tData, callerStart);
                            for (int newInd = callerStart; newInd < callerEnd; newInd++)
                            {
                                if (highlightIndexList.Contains(newInd) == false)
                                {
                                    highlightIndexList.Add(newInd);
                                }
                            }
                        }

                        tData.PruneRows(highlightIndexList);
                    }


                    CloseProject();

                    if (tData != null)
                    {
                        eData.MergeTwoGrids(tData);
                    }
                }

                UpdateFindingsHeadersForNumericalCols(ref eData);

            }
            catch (Exception inEx)
            {
                CloseProject();
                throw;
            }
            return eData;
        }


        /// <summary>
        /// Sums each project's activity EstimatedCost by activity type over all cost objects into
        /// one row: project name, development, production, and operation and support. Activities of
        /// any other type are not counted. The table is sized to projects + 1 rows, including a
        /// header row.
        /// </summary>
        public ExcelData GetCostByPhase(List<DirFileElement> projects)
        {
            ExcelData eData = new ExcelData();

            eData.SetDataSize(projects.Count() + 1, 4);
            eData.SetCell(0, 0, "Cost");
            eData.SetCell(0, 1, "Development");
            eData.SetCell(0, 2, "Production");
            eData.SetCell(0, 3, "Operation and Support");

            int row = 1;
            foreach (DirFileElement dirProp in projects)
            {
                // GetProjectFromFile calculates a project when it opens it, so these costs come
                // from a calculated project. The row is labelled with tpProj.Name, not the file
                // name.
                tpProj = GetProjectFromFile(dirProp.GetFullPath());
                eData.SetCell(row, 0, tpProj.Name);

                double devCost = 0;
                double prodCost = 0;
                double operCost = 0;

                foreach (TruePlanningApi_16_4.CostObject costObject in tpProj.CostObjects)
                {
                    foreach(TruePlanningApi_16_4.Activity activity in costObject.Activities)
                    {
                        if (activity.Definition.ActivityType == ActivityTypeEnum.Development)
                        {
                            devCost = devCost + Convert.ToDouble(activity.EstimatedCost);
                        }
                        else if (activity.Definition.ActivityType == ActivityTypeEnum.Production)
                        {
                            prodCost = prodCost + Convert.ToDouble(activity.EstimatedCost);
                        }
                        else if (activity.Definition.ActivityType == ActivityTypeEnum.OperationAndSupport)
                        {
                            operCost = operCost + Convert.ToDouble(activity.EstimatedCost);
                        }
                    }
                }

                eData.SetCell(row, 1, devCost);
                eData.SetCell(row, 2, prodCost);
                eData.SetCell(row, 3, operCost);


                // Closing here means each project is opened and calculated afresh. It also
                // discards tpApp, so the next iteration creates a new application object.
                CloseProject();
                row = row + 1;
            }

            return eData;
        }


        /// <summary>
        /// Fills a two-column table with each file name and its Estimated Cost metric. The metric
        /// grid is requested with ColumnInfo limited to that one metric, and cell (1, 0) is read as
        /// the value: the first row after the header row, first column. The row counter moves only
        /// when a grid came back, so projects without one leave empty rows at the end of the
        /// projects + 1 table.
        /// </summary>
        public ExcelData GetProjectEstimatedCost(List<DirFileElement> projects)
        {
            ExcelData eData = new ExcelData();

            try
            { 
                string metricPrefix = "Estimated Cost";
                eData.SetDataSize(projects.Count() + 1, 2);
                eData.SetCell(0, 0, "Project Name");
                eData.SetCell(0, 1, "Estimated Cost");

                int row = 1;
                foreach (DirFileElement dirProp in projects)
                {
                    string projPath = System.IO.Path.Combine(dirProp.Path, dirProp.FileName);
                    projPath += dirProp.Extension;

                    ExcelData metData = GetMetricDataToExcel(projPath, metricPrefix);
                    if (metData != null)
                    {
                        double EC = Convert.ToDouble(metData.GetCell(1, 0));
                        eData.SetCell(row, 0, dirProp.FileName);
                        eData.SetCell(row, 1, EC);

                        row = row + 1;
                    }

                    CloseProject();
                }
            }
            catch (Exception inEx)
            {
                CloseProject();
                throw;
            }

            return eData;
        }


        /// <summary>
        /// Same as GetProjectEstimatedCost but for the Labor Requirement metric. Any failure closes
        /// the project and stops the batch.
        /// </summary>
        public ExcelData GetProjectLaborRequirement(List<DirFileElement> projects)
        {
            ExcelData eData = new ExcelData();

            try
            {
                string metricPrefix = "Labor Requirement";
                eData.SetDataSize(projects.Count() + 1, 2);
                eData.SetCell(0, 0, "Project Name");
                eData.SetCell(0, 1, "Labor Requirment");

                int row = 1;
                foreach (DirFileElement dirProp in projects)
                {
                    string projPath = System.IO.Path.Combine(dirProp.Path, dirProp.FileName);
                    projPath += dirProp.Extension;

                    ExcelData metData = GetMetricDataToExcel(projPath, metricPrefix);
                    if (metData != null)
                    {
                        double LR = Convert.ToDouble(metData.GetCell(1, 0));
                        eData.SetCell(row, 0, dirProp.FileName);
                        eData.SetCell(row, 1, LR);

                        row = row + 1;
                    }

                    CloseProject();
                }
            }
            catch (Exception inEx)
            {
                CloseProject();
                throw;
            }
            return eData;
        }


        /// <summary>
        /// Requests both metrics as one semicolon-separated ColumnInfo list and reads them from
        /// cells (1, 0) and (1, 1) of the first data row. Unlike the single-metric versions, each
        /// project runs in its own try. A failure leaves that project without a row and does not
        /// stop the batch, and finally still closes the project.
        /// </summary>
        public ExcelData GetProjectECandLR(List<DirFileElement> projects)
        {
            ExcelData eData = new ExcelData();

            try
            {
                string metricPrefix = "Estimated Cost;Labor Requirement";
                eData.SetDataSize(projects.Count() + 1, 3);
                eData.SetCell(0, 0, "Project Name");
                eData.SetCell(0, 1, "Estimated Cost");
                eData.SetCell(0, 2, "Labor Requirment");

                int row = 1;
                foreach (DirFileElement dirProp in projects)
                {
                    try
                    {
                        string projPath = System.IO.Path.Combine(dirProp.Path, dirProp.FileName);
                        projPath += dirProp.Extension;

                        ExcelData metData = GetMetricDataToExcel(projPath, metricPrefix);
                        if (metData != null)
                        {
                            double EC = Convert.ToDouble(metData.GetCell(1, 0));
                            double LR = Convert.ToDouble(metData.GetCell(1, 1));

                            eData.SetCell(row, 0, dirProp.FileName);
                            eData.SetCell(row, 1, EC);
                            eData.SetCell(row, 2, LR);

                            row = row + 1;
                        }

                    }
                    catch(Exception inEx)
                    {
                        inEx.ToString();
                    }
                    finally
                    {
                        CloseProject();
                    }

                }
            }
            catch (Exception inEx)
            {
                CloseProject();
                throw;
            }

            return eData;
        }


        /// <summary>
        /// Raised by LogMsg with each progress or error line. With no handler attached, messages
        /// are dropped.
        /// </summary>
        public event EventHandler<TPBridgeMsg_EventArgs> LogMsgEvent;

        /// <summary>
        /// Parses the JSON into a command name and its data string, then dispatches on the name.
        /// Read commands get only the data string. UpdateProject, CmdUpdateWorksheetSetData and
        /// CmdUpdateAttributeData get the whole JSON, because they also read the grid payload from
        /// it. Replies are JSON built by JsonTools, with three exceptions: handlers return plain
        /// text for a missing project name, an empty string when the project has no grid, and
        /// OpenProject returns an empty string on success.
        /// </summary>
        public string ProcessCommand(string data)
        {
            string retVal = string.Empty;
            try
            {
                List<string> pList = JsonTools.ProcessForCmdAndCmdData(data);


                string cmdVal = string.Empty;
                string cmdData = string.Empty;

                // A missing command name falls to the default branch. A missing data part leaves
                // cmdData empty, which the single-path read handlers reject as a missing project
                // name.
                if (pList.Count() > 0)
                {
                    cmdVal = pList.First();
                }

                if (pList.Count() > 1)
                {
                    cmdData = pList[1];
                }

                switch (cmdVal)
                {
                    case "OpenProject":
                        retVal = OpenProject(cmdData);
                        break;

                    case "GetInputData":
                        retVal = GetInputData(cmdData);
                        break;

                    case "GetInputSubset":
                        retVal = GetInputSubset(cmdData);
                        break;

                    // The update commands need the raw JSON, so they receive data rather than
                    // cmdData.
                    case "UpdateProject":
                        retVal = UpdateProject(data);
                        break;

                    case "GetAllInputHeaders":
                        retVal = GetAllInputHeaders(cmdData);
                        break;

                    case "SaveProject":
                        retVal = SaveProject();
                        break;

                    case "GetAllMetricHeaders":
                        retVal = GetAllMetricHeaders(cmdData);
                        break;


                    case "GetMetricData":
                        retVal = GetMetricData(cmdData);
                        break;

                    case "GetMetricSubset":
                        retVal = GetMetricSubset(cmdData);
                        break;


                    case "CmdGetWorksheetSetData":
                        retVal = GetWorksheetSetData(cmdData);
                        break;

                    case "CmdUpdateWorksheetSetData":
                        retVal = UpdateWorksheetSetData(data);
                        break;

                    case "CmdGetAttributeData":
                        retVal = GetAttributeData(cmdData);
                        break;

                    case "CmdUpdateAttributeData":
                        retVal = UpdateAttributeData(data);
                        break;

                    case "CalculateProject":
                        retVal = CalculateProject(cmdData);
                        break;


                    // Unknown names are echoed back, together with the full input, in an Error
                    // reply.
                    default:
                        retVal = JsonTools.GenerateSimpleJsonCmdString("Error", string.Format("Invalid or no command supplied: {0}", data));
                        break;
                }


            }
            catch (Exception inEx)
            {
                // Any exception raised inside the try becomes an Error reply carrying the
                // exception text, so callers get a string instead of a throw.
                retVal = JsonTools.GenerateSimpleJsonCmdString("Error", inEx.ToString());
            }

            return retVal;
            
        }


        /// <summary>
        /// Returns the whole text of a fixed local sample file. If the file is missing,
        /// StreamReader throws, and nothing here catches it.
        /// </summary>
        public string GetProjectDataFromFile()
        {
            string jsonData = string.Empty;


            using (StreamReader sr = new StreamReader(@"c:\a\jsonSample.txt"))
            {
                jsonData = sr.ReadToEnd();
            }

            return jsonData;
        }


        //Functions that tie into TP mechanics.
        private string OpenProject(string pName)
        {
            // Opens a project file for the command interface without calculating it, unlike
            // GetProjectFromFile. Every ';' is removed first, so "proj.xml;" and "proj.xml" open
            // the same file. A project already open is closed, which also drops tpApp, so a new
            // application object is created before the open. The full path, folder and bare file
            // name are recorded for later reuse checks and for SaveProject.
            string retVal = string.Empty;

            try
            {

                LogMsg("TPBridge.OpenProject - Getting project");

                pName = pName.Replace(";", "");

                if (string.IsNullOrEmpty(pName) == true)
                {
                    retVal = "Valid Project Name not provided";
                    return retVal;
                }

                if ((tpProj != null) && (ProjectOpen == true))
                {
                    CloseProject();
                }

                if (tpApp == null)
                {
                    tpApp = new TruePlanningApi_16_4.Application(); //CP_16_4+
                }

                if (tpProj == null)
                {
                    LogMsg($"Project {pName} found, about to open");
                    tpProj = tpApp.OpenProject(pName);

                    ProjectOpen = true;
                    LogMsg($"Project {pName} open");
                    projName = pName;
                    projPath = Path.GetDirectoryName(pName);
                    projFileName = Path.GetFileNameWithoutExtension(pName);
                }


                LogMsg("TPBridge.OpenProject - Complete");
            }
            catch (Exception inEx)
            {
                retVal = JsonTools.GenerateSimpleJsonCmdString("Error", inEx.ToString());
            }


            return retVal;
        }

        /// <summary>
        /// Reads the full input grid of a project as JSON. The grid options are created for the
        /// input engine, tied to the project through its Id, and passed to GetGridOptions before
        /// the dataset is fetched. Values arrive as sparse (row, column, value) tuples, and
        /// ConvertToStrings flattens array values. The dataset is cleared after serialising, but
        /// the project stays open for later commands.
        /// </summary>
        private string GetInputData(string pName)
        {
            string retVal = string.Empty;

            try
            {

                LogMsg("TPBridge.GetInputData - Getting project");
                if (string.IsNullOrEmpty(pName) == true)
                {
                    retVal = "Valid Project Name not provided";
                    return retVal;
                }

                // Reuses the open project when the path matches ignoring case; otherwise opens and
                // calculates the file.
                tpProj = GetProjectFromFile(pName);

                LogMsg("TPBridge.GetInputData - Getting DataSet");
                string dataGridName = "CProjectElementInputDataEngine";
                TruePlanningApi_16_4.GridOptions gridOpt = tpApp.NewGridOptions(dataGridName);
                //This is groupChildIndex (token) not Index - tpProj
                gridOpt.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridOpt);


                tpInpDS = tpApp.GetDataSet(gridOpt);


                LogMsg("TPBridge.GetInputData - Processing Data");
                // A project with no data grid yields an empty string rather than an error.
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    return string.Empty;
                }

                var rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] values = (object[,])tpInpDS.GetGrid(0);

                ConvertToStrings(ref values);


                int tupleCnt = values.GetLength(0);


                // The tuple count and the row-descriptor length are passed to JsonTools
                // separately. The tuple count covers only cells that carry data, so it differs
                // from the row count.
                retVal = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, values, tupleCnt, rowDesc.GetLength(0) );


                LogMsg("TPBridge.GetProjectData - Complete");

                tpInpDS.ClearData();

            }
            catch (Exception inEx)
            {
                retVal = JsonTools.GenerateSimpleJsonCmdString("Error", inEx.ToString());
            }


            return retVal;

        }


        /// <summary>
        /// Reads the input grid into an ExcelData table with a header row, optionally limited to a
        /// ColumnInfo list. Returns null for an empty path or when there is no data grid, and logs
        /// and then rethrows any exception. Every grid header gets the suffix " (Text;;Input)", and
        /// the leading four or five headers are then overwritten with fixed labels.
        /// </summary>
        private ExcelData GetInputDataToExcel(string pName, string targetHeaders)
        {
            ExcelData retVal = null;
            try
            {
                LogMsg("TPBridge.GetInputData - Getting project");
                if (string.IsNullOrEmpty(pName) == true)
                {
                    return null;
                }

                Boolean wRS = false;
                // The worksheet-set base from GetInputNamesFromTFHeaders contains "Worksheet
                // Set;". The test ignores case.
                if (string.IsNullOrEmpty(targetHeaders) == false &&
                    targetHeaders.ToUpper().Contains("WORKSHEET SET;") == true)
                {
                    wRS = true;
                }

                // Both branches rewrite the template base into the engine's own column names, and
                // both request WorksheetSetName. For example, "Level;Row;Name;Definition
                // Name;Mass" becomes "Indent;Row;Name;WorksheetSetName;Cost Object Name;Mass". The
                // match needs the trailing ";", which is why the name builder appends one when
                // there are no inputs.
                if (wRS == true)
                {
                    //for new column naming convension used when providing new commnads
                    targetHeaders = targetHeaders.Replace("Level;Row;Name;Worksheet Set;Definition Name;", "Indent;Row;Name;WorksheetSetName;Cost Object Name;");
                }
                else if (string.IsNullOrEmpty(targetHeaders) == false)
                {
                    //for new column naming convension used when providing new commnads
                    targetHeaders = targetHeaders.Replace("Level;Row;Name;Definition Name;", "Indent;Row;Name;WorksheetSetName;Cost Object Name;");
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("TPBridge.GetInputData - Getting DataSet");
                string dataGridName = "CProjectElementInputDataEngine";
                TruePlanningApi_16_4.GridOptions gridOpt = tpApp.NewGridOptions(dataGridName);
                gridOpt.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridOpt);
                // Without a list, ColumnInfo is not set and the grid carries every input column;
                // GenerateFindingsFile uses this.
                if (targetHeaders != null && targetHeaders.Length > 0)
                {
                    gridOpt.SetFeatureList("ColumnInfo", targetHeaders);
                }

                tpInpDS = tpApp.GetDataSet(gridOpt);


                LogMsg("TPBridge.GetInputData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    return null;
                }

                object[,] rowObject = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] headerObject = (object[,])tpInpDS.GetColumnDescriptor(0);


                //uses TP definition names
                //yields headers Level, Row, <Definition name>, Values
                int hCnt = headerObject.GetLength(0);
                // Each non-null header gets the type suffix, so "Mass" becomes "Mass
                // (Text;;Input)". UpdateFindingsHeadersForNumericalCols may later change Text to
                // Number or Date.
                for (int tInd = 0; tInd < hCnt; tInd++)
                {
                    if (headerObject[tInd, 0] != null)
                    {
                        string header = headerObject[tInd, 0].ToString();
                        header = header + " (Text;;Input)";
                        headerObject[tInd, 0] = header;
                    }
                }



                object[,] values = (object[,])tpInpDS.GetGrid(0);

                ConvertToStrings(ref values);

                // The table has one row more than the row descriptor, because row 0 holds the
                // headers.
                retVal = GetExcelDataAndHeadersFromTPData(rowObject, headerObject, values);
                // Without a worksheet-set list, column 4 is removed. This includes the case where
                // no list was given at all.
                if (wRS == false)
                {
                    retVal.RemoveColumn(4);
                }

                // The leading headers are replaced with fixed labels whatever the engine called
                // them. Only the row column is typed, as a number.
                retVal.SetCell(0, 0, "Level");
                retVal.SetCell(0, 1, "Row (Number;;Input)");
                retVal.SetCell(0, 2, "Name");

                if (wRS == true)
                {
                    retVal.SetCell(0, 3, "Cost Object Name");
                    retVal.SetCell(0, 4, "Worksheet Set");
                }
                else
                {
                    retVal.SetCell(0, 3, "Cost Object Name");
                }

                LogMsg("TPBridge.GetProjectData - Complete");

                // Clears the dataset's data once it has been copied into retVal. The project stays
                // open for the metric and attribute reads that follow.
                tpInpDS.ClearData();


            }
            catch (Exception inEx)
            {
                LogMsg($"{inEx.ToString()}");
                throw;
            }

            return retVal;

        }


        /// <summary>
        /// Reads selected input columns as JSON. The data string is the project path followed by a
        /// semicolon-separated column list, split at the first ';'. For example,
        /// "proj.xml;Mass;Cost" gives the path "proj.xml" and the columns "Mass;Cost". With no ';'
        /// at all, IndexOf returns -1 and Substring(0, -1) throws, which ends as an Error reply.
        /// </summary>
        private string GetInputSubset(string data)
        {
            string retVal = string.Empty;

            try
            {

                LogMsg("TPBridge.GetInputSubset - Getting project");
                int indEndRowAndNames = data.IndexOf(";");
                string targetHeaders = data.Substring(indEndRowAndNames + 1);
                
                string pName = data.Substring(0, indEndRowAndNames);

                if (string.IsNullOrEmpty(pName) == true)
                {
                    retVal = "Valid Project Name not provided";
                    return retVal;
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("TPBridge.GetInputSubset - setup header subset");
                string dataGridName = "CProjectElementInputDataEngine";
                TruePlanningApi_16_4.GridOptions gridOpt = tpApp.NewGridOptions(dataGridName);
                gridOpt.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridOpt);

                // The column list limits the dataset to those columns before it is fetched.
                gridOpt.SetFeatureList("ColumnInfo", targetHeaders);

                tpInpDS = tpApp.GetDataSet(gridOpt);

                LogMsg("TPBridge.GetInputSubset - Getting DataSet");

                tpInpDS = tpApp.GetDataSet(gridOpt);


                LogMsg("TPBridge.GetInputSubset - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    return string.Empty;
                }

                var rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] values = (object[,])tpInpDS.GetGrid(0);

                ConvertToStrings(ref values);

                int tupleCnt = values.GetLength(0);
                retVal = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, values, tupleCnt, rowDesc.GetLength(0));

                LogMsg("TPBridge.GetInputSubset - Complete");

                tpInpDS.ClearData();

            }
            catch (Exception inEx)
            {
                retVal = JsonTools.GenerateSimpleJsonCmdString("Error", inEx.ToString());
            }


            return retVal;

        }


        /// <summary>
        /// Same flow as GetInputData but on the metric engine, keeping the dataset in tpMetDS.
        /// </summary>
        private string GetMetricData(string pName)
        {
            string retVal = string.Empty;

            try
            {

                LogMsg("TPBridge.GetMetricData - Getting project");
                if (string.IsNullOrEmpty(pName) == true)
                {
                    retVal = "Valid Project Name not provided";
                    return retVal;
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("TPBridge.GetMetricData - Getting DataSet");
                string dataGridName = "CProjectElementMetricDataEngine";
                TruePlanningApi_16_4.GridOptions gridOpt = tpApp.NewGridOptions(dataGridName);
                //This is groupChildIndex (token) not Index - tpProj
                gridOpt.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridOpt);


                tpMetDS = tpApp.GetDataSet(gridOpt);


                LogMsg("TPBridge.GetMetricData - Processing Data");
                if (tpMetDS.GetDataGridCount() < 1)
                {
                    return string.Empty;
                }

                var rowDesc = (object[,])tpMetDS.GetRowDescriptor(0);
                object[,] values = (object[,])tpMetDS.GetGrid(0);

                ConvertToStrings(ref values);


                int tupleCnt = values.GetLength(0);

                retVal = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, values, tupleCnt, rowDesc.GetLength(0));



                LogMsg("TPBridge.GetMetricData - Complete");

                tpMetDS.ClearData();

            }
            catch (Exception inEx)
            {
                retVal = JsonTools.GenerateSimpleJsonCmdString("Error", inEx.ToString());
            }

            return retVal;

        }


        /// <summary>
        /// Reads the metric grid into an ExcelData table with a header row. Headers get "
        /// (Text;;Metric)" and are not relabelled. A list such as "Estimated Cost;Labor
        /// Requirement" limits the columns. Returns null for an empty path or no grid, and logs and
        /// rethrows exceptions.
        /// </summary>
        private ExcelData GetMetricDataToExcel(string pName, string targetHeaders)
        {
            ExcelData retVal = null;
            try
            {

                LogMsg("TPBridge.GetMetricDataToExcel - Getting project");
                if (string.IsNullOrEmpty(pName) == true)
                {
                    return null;
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("TPBridge.GetInputData - Getting DataSet");
                string dataGridName = "CProjectElementMetricDataEngine";
                TruePlanningApi_16_4.GridOptions gridOpt = tpApp.NewGridOptions(dataGridName);
                gridOpt.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridOpt);
                if (targetHeaders != null && targetHeaders.Length > 0)
                {
                    gridOpt.SetFeatureList("ColumnInfo", targetHeaders);
                }

                // The dataset is held in tpInpDS, not tpMetDS, so it replaces any input dataset
                // held there.
                tpInpDS = tpApp.GetDataSet(gridOpt);


                LogMsg("TPBridge.GetMetricDataToExcel - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    return null;
                }

                object[,] rowObject = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] headerObject = (object[,])tpInpDS.GetColumnDescriptor(0);

                //uses TP definition names
                //yields headers Level, Row, <Definition name>, Values
                int hCnt = headerObject.GetLength(0);
                for (int tInd = 0; tInd < hCnt; tInd++)
                {
                    if (headerObject[tInd, 0] != null)
                    {
                        string header = headerObject[tInd, 0].ToString();
                        header = header + " (Text;;Metric)";
                        headerObject[tInd, 0] = header;
                    }
                }


                object[,] values = (object[,])tpInpDS.GetGrid(0);

                ConvertToStrings(ref values);

                retVal = GetExcelDataAndHeadersFromTPData(rowObject, headerObject, values);

                LogMsg("TPBridge.GetMetricDataToExcel - Complete");

                tpInpDS.ClearData();

            }
            catch (Exception inEx)
            {
                LogMsg($"{inEx.ToString()}");
                throw;
            }

            return retVal;

        }


        /// <summary>
        /// Metric counterpart of GetInputSubset. It uses the same "path;columns" split at the first
        /// ';' and fails the same way when no ';' is present.
        /// </summary>
        private string GetMetricSubset(string data)
        {
            string retVal = string.Empty;

            try
            {

                LogMsg("TPBridge.GetMetricSubset - Getting project");
                int indEndRowAndNames = data.IndexOf(";");
                string targetHeaders = data.Substring(indEndRowAndNames + 1);

                string pName = data.Substring(0, indEndRowAndNames);

                if (string.IsNullOrEmpty(pName) == true)
                {
                    retVal = "Valid Project Name not provided";
                    return retVal;
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("TPBridge.GetMetricSubset - setup header subset");
                string dataGridName = "CProjectElementMetricDataEngine";
                TruePlanningApi_16_4.GridOptions gridOpt = tpApp.NewGridOptions(dataGridName);
                gridOpt.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridOpt);

                gridOpt.SetFeatureList("ColumnInfo", targetHeaders);


                LogMsg("TPBridge.GetMetricSubset - Getting DataSet");

                tpMetDS = tpApp.GetDataSet(gridOpt);


                LogMsg("TPBridge.GetMetricSubset - Processing Data");
                if (tpMetDS.GetDataGridCount() < 1)
                {
                    return string.Empty;
                }

                var rowDesc = (object[,])tpMetDS.GetRowDescriptor(0);
                object[,] values = (object[,])tpMetDS.GetGrid(0);

                ConvertToStrings(ref values);

                int tupleCnt = values.GetLength(0);

                retVal = JsonTools.GetJsonForSparseGrid("NoCommand", string.Empty, values, tupleCnt, rowDesc.GetLength(0));

                LogMsg("TPBridge.GetMetricSubset - Complete");

                tpMetDS.ClearData();

            }
            catch (Exception inEx)
            {
                retVal = JsonTools.GenerateSimpleJsonCmdString("Error", inEx.ToString());
            }

            return retVal;

        }


        /// <summary>
        /// Writes a grid from the JSON into the input engine of the project already open. It
        /// throws, ending as an Error reply, while ProjectOpen is false, and it does not open the
        /// path it is given. The command data is "path;columns", split at the first ';', and the
        /// columns become the ColumnInfo list of the dataset that SetGrid writes into. Nothing is
        /// saved here; SaveProject exports the change.
        /// </summary>
        private string UpdateProject(string data)
        {
            string retVal = string.Empty;

            try
            {
                LogMsg("TPBridge.UpdateProject - Start");

                if (ProjectOpen == false)
                {
                    throw (new Exception("Project Not open"));
                }


                LogMsg("TPBridge.UpdateProject - Getting input list from Json");
                var inList = JsonTools.ProcessForCmdAndCmdData(data);
                string cmd = string.Empty;
                string cmdData = string.Empty;

                if (inList.Count() > 0)
                {
                    cmd = inList.First();
                }

                if (inList.Count() > 1)
                {
                    cmdData = inList[1];
                }

                // If cmdData has no ';', Substring(0, -1) throws and the update ends as an Error
                // reply.
                int indEndRowAndNames = cmdData.IndexOf(";");
                string targetHeaders = cmdData.Substring(indEndRowAndNames + 1);

                string pName = cmdData.Substring(0, indEndRowAndNames);



                LogMsg("TPBridge.GetInputSubset - setup header subset");
                string dataGridName = "CProjectElementInputDataEngine";
                TruePlanningApi_16_4.GridOptions gridOpt = tpApp.NewGridOptions(dataGridName);
                gridOpt.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridOpt);

                gridOpt.SetFeatureList("ColumnInfo", targetHeaders);

                LogMsg("TPBridge.UpdateProject - Getting TP Dataset");
                tpInpDS = tpApp.GetDataSet(gridOpt);


                LogMsg("TPBridge.UpdateProject - Getting RowCnt from JSON data");
                // Both the tuple count and the tuple grid are read from the full JSON, not from
                // cmdData.
                int tupleCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg($"TPBridge.UpdateProject - {tupleCnt} tuples");

                LogMsg("TPBridge.UpdateProject - Gettong Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, tupleCnt);

                // Array values in the incoming tuples are flattened to "[a,b]" text before
                // writing, in the same form the read commands send out.
                ConvertToStrings(ref values);


                LogMsg("TPBridge.UpdateProject - Updating dataset");
                // Grid 0 is written with the same options that were used to fetch the dataset.
                tpInpDS.SetGrid(0, gridOpt, values);

                LogMsg("TPBridge.UpdateProject - Successfully updated dataset");
                retVal = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);

            }
            catch (Exception inEx)
            {
                LogMsg($"TPBridge.UpdateProject - error: {inEx.ToString()}");
                retVal = JsonTools.GenerateSimpleJsonCmdString("Error", inEx.ToString());
            }


            return retVal;
        }


        /// <summary>
        /// Returns the input grid's column descriptor as JSON, one entry per descriptor row.
        /// ConvertToStrings also runs on the descriptor, flattening any array in its column 2.
        /// </summary>
        private string GetAllInputHeaders(string pName)
        {
            string retVal = string.Empty;

            try
            {

                LogMsg("TPBridge.GetAllInputHeaders - Getting project");
                if (string.IsNullOrEmpty(pName) == true)
                {
                    retVal = "Valid Project Name not provided";
                    return retVal;
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("TPBridge.GetAllInputHeaders - Getting DataSet");
                string dataGridName = "CProjectElementInputDataEngine";
                TruePlanningApi_16_4.GridOptions gridOpt = tpApp.NewGridOptions(dataGridName);
                //This is groupChildIndex (token) not Index - tpProj
                gridOpt.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridOpt);


                tpInpDS = tpApp.GetDataSet(gridOpt);


                LogMsg("TPBridge.GetAllInputHeaders - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    return string.Empty;
                }


                object[,] headerVals = (object[,])tpInpDS.GetColumnDescriptor(0);

                ConvertToStrings(ref headerVals);

                int tupleCnt = headerVals.GetLength(0);

                retVal = JsonTools.GetJsonForHeaders("NoCommand", string.Empty, headerVals, tupleCnt);

                LogMsg("TPBridge.GetAllInputHeaders - Complete");


                tpInpDS.ClearData();

            }
            catch (Exception inEx)
            {
                retVal = JsonTools.GenerateSimpleJsonCmdString("Error", inEx.ToString());
            }


            return retVal;

        }


        /// <summary>
        /// Turns the input column descriptor into an ExcelData table through
        /// GetExcelDataFromTPData, treating descriptor rows as (row, column, value) tuples. Returns
        /// null for an empty path or no grid, and logs and rethrows exceptions.
        /// </summary>
        private ExcelData GetAllInputHeadersToExcel(string pName)
        {
            ExcelData retVal = null;
            try
            {

                LogMsg("TPBridge.GetAllInputHeaders - Getting project");
                if (string.IsNullOrEmpty(pName) == true)
                {
                    return null;
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("TPBridge.GetAllInputHeaders - Getting DataSet");
                string dataGridName = "CProjectElementInputDataEngine";
                TruePlanningApi_16_4.GridOptions gridOpt = tpApp.NewGridOptions(dataGridName);
                //This is groupChildIndex (token) not Index - tpProj
                gridOpt.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridOpt);


                tpInpDS = tpApp.GetDataSet(gridOpt);


                LogMsg("TPBridge.GetAllInputHeaders - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    return null;
                }


                object[,] headerVals = (object[,])tpInpDS.GetColumnDescriptor(0);

                ConvertToStrings(ref headerVals);



                retVal = GetExcelDataFromTPData(headerVals);



                LogMsg("TPBridge.GetAllInputHeaders - Complete");


                tpInpDS.ClearData();

            }
            catch (Exception inEx)
            {
                LogMsg($"{inEx.ToString()}");
                throw;
            }


            return retVal;

        }


        /// <summary>
        /// Metric counterpart of GetAllInputHeaders, using tpMetDS. The descriptor goes to
        /// JsonTools without ConvertToStrings.
        /// </summary>
        private string GetAllMetricHeaders(string pName)
        {
            string retVal = string.Empty;

            try
            {
                LogMsg("TPBridge.GetAllMetricHeaders - Getting project");
                if (string.IsNullOrEmpty(pName) == true)
                {
                    retVal = "Valid Project Name not provided";
                    return retVal;
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("TPBridge.GetAllMetricHeaders - Getting DataSet");
                string dataGridName = "CProjectElementMetricDataEngine";
                TruePlanningApi_16_4.GridOptions gridOpt = tpApp.NewGridOptions(dataGridName);
                //This is groupChildIndex (token) not Index - tpProj
                gridOpt.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridOpt);


                tpMetDS = tpApp.GetDataSet(gridOpt);


                LogMsg("TPBridge.GetAllMetricHeaders - Processing Data");
                if (tpMetDS.GetDataGridCount() < 1)
                {
                    return string.Empty;
                }


                object[,] headerVals = (object[,])tpMetDS.GetColumnDescriptor(0);

                int tupleCnt = headerVals.GetLength(0);

                retVal = JsonTools.GetJsonForHeaders("NoCommand", string.Empty, headerVals, tupleCnt);


                LogMsg("TPBridge.GetAllMetricHeaders - Complete");


                tpMetDS.ClearData();

            }
            catch (Exception inEx)
            {
                retVal = JsonTools.GenerateSimpleJsonCmdString("Error", inEx.ToString());
            }

            return retVal;

        }


        //Primary nuts and bolts of tp management.
        private TruePlanningApi_16_4.Project GetProject(string pName)
        {
            // Opens a project by name from the local connection's project list rather than from a
            // file. An open project whose Name equals pName exactly is returned as it is. Any
            // other open project is closed first, which drops tpApp and tpSes, so both are
            // recreated below.
            if ((tpProj != null) && (ProjectOpen == true))
            {
                if (tpProj.Name == pName)
                {
                    LogMsg("Project already open");
                    return tpProj;
                }
                CloseProject();
            }

            if (tpApp == null)
            {
                tpApp = new TruePlanningApi_16_4.Application(); //CP_16_4+
            }

            if (tpSes == null)
            {
                tpSes = tpApp.Login(tpApp.Connections.ItemByName("(local)"));
            }

            if (tpProj == null)
            {
                // Each project whose Name matches is opened in turn, and the last one stays in
                // tpProj. With no match, null is returned and ProjectOpen stays false.
                foreach (TruePlanningApi_16_4.Project testProp in tpSes.Projects)
                {
                    if (testProp.Name == pName)
                    {
                        LogMsg($"Project {pName} found, about to open");
                        tpProj = testProp;
                        tpProj.Open();

                        ProjectOpen = true;
                        LogMsg($"Project {pName} open");
                    }
                }
            }
            return tpProj;
        }


        /// <summary>
        /// Central open routine for file paths. It reuses the open project when projName equals
        /// pName ignoring case, so Data\A.xml and data\a.XML count as the same file; otherwise it
        /// closes the open project and opens the file. A fresh open is calculated immediately, but
        /// a reused project is not recalculated.
        /// </summary>
        private TruePlanningApi_16_4.Project GetProjectFromFile(string pName)
        {
            try
            { 
                if ((tpProj != null) && (ProjectOpen == true))
                {
                    if (projName.ToUpper() == pName.ToUpper())
                    {
                        LogMsg("Project already open");
                        return tpProj;
                    }
                    CloseProject();
                }

                if (tpApp == null)
                {
                    LogMsg("Creating new instance of TP.Application");
                    tpApp = new TruePlanningApi_16_4.Application(); //CP_16_4+
                }
                if (tpProj == null)
                {
                    LogMsg($"Project {pName} found, about to open");
                    tpProj = tpApp.OpenProject(pName);
                    // Calculating right after opening means grids and costs read afterwards come
                    // from a calculated project.
                    tpProj.Calculate();

                    ProjectOpen = true;
                    LogMsg($"Project {pName} open");

                    projName = pName;
                    projPath = Path.GetDirectoryName(pName);
                    projFileName = Path.GetFileNameWithoutExtension(pName);
                }
            }
            catch (Exception inException)
            {
                // On any failure the application is closed and all project state is reset before
                // rethrowing, so the next call starts with a new application.
                LogMsg(inException.ToString());
                if (tpApp != null)
                {
                    LogMsg($"Closing TP.Application");
                    tpApp.CloseApplication();
                    LogMsg($"Closed TP.Application");
                }

                tpProj = null;
                tpSes = null;
                tpApp = null;
                ProjectOpen = false;
                throw;
            }

            return tpProj;
        }


        /// <summary>
        /// Clears the held datasets and closes the project only when one is open. It then always
        /// resets the path fields, logs out any session, and drops the application, project,
        /// session, and input and metric dataset references. Because tpApp is dropped too, the next
        /// open creates a new application object. Called with nothing open, it only resets the
        /// fields.
        /// </summary>
        private void CloseProject()
        {
            if ((tpProj != null) && (ProjectOpen == true))
            {
                if (tpInpDS != null)
                {
                    tpInpDS.ClearData();
                }

                if (tpMetDS != null)
                {
                    tpMetDS.ClearData();
                }

                if (tpAttrDS != null)
                {
                    tpAttrDS.ClearData();
                }

                tpProj.Close();
            }

            projName = string.Empty;
            projFileName = string.Empty;
            projPath = string.Empty;

            if (tpSes != null)
            {
                tpSes.Logout();
            }

            tpInpDS = null;
            tpMetDS = null;
            tpProj = null;
            tpSes = null;
            tpApp = null;
            ProjectOpen = false;
        }

        /// <summary>
        /// Appends the managed thread id, for example "TPBridge.OpenProject - Complete - Thread ID:
        /// 7", and raises LogMsgEvent only when a handler is attached.
        /// </summary>
        private void LogMsg(string inMsg)
        {
            string strThreadId = Thread.CurrentThread.ManagedThreadId.ToString();
            string dataMsg = inMsg + " - Thread ID: " + strThreadId;

            if (LogMsgEvent != null)
            {
                LogMsgEvent(this, new TPBridgeMsg_EventArgs(dataMsg));
            }
        }

        /// <summary>
        /// Exports the open project into its own folder, under its file name without extension.
        /// Returns Success unless the project or either name is missing or Export throws; both of
        /// those become an Error reply.
        /// </summary>
        private string SaveProject()
        {
            string retVal = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);
            try
            {
                if (tpProj == null || ProjectOpen == false || 
                    string.IsNullOrEmpty(projFileName) == true || string.IsNullOrEmpty(projPath) == true)
                {
                    throw new Exception("Save Project called when project not open");
                }

                // Drops one trailing backslash, which Path.GetDirectoryName leaves on a drive
                // root: a file at C:\a.xml gives C:\, which is exported as C:.
                if (projPath[projPath.Count() - 1] == '\\')
                {
                    projPath = projPath.Remove(projPath.Count() - 1);
                }
                
                tpProj.Export(projFileName, projPath);

            }
            catch (Exception inEx)
            {
                retVal = JsonTools.GenerateSimpleJsonCmdString("Error", inEx.ToString());
            }

            return retVal;
        }

        /// <summary>
        /// Reads the worksheet-set grid as JSON. The column descriptor is sent along with the
        /// sparse values, so the reply also carries header names.
        /// </summary>
        private string GetWorksheetSetData(string pName)
        {
            string retVal = string.Empty;

            try
            {

                LogMsg("TPBridge.GetWorksheetSetData - Getting project");
                if (string.IsNullOrEmpty(pName) == true)
                {
                    retVal = "Valid Project Name not provided";
                    return retVal;
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("TPBridge.GetWorksheetSetData - Getting DataSet");
                string dataGridName = "CWorksheetDataViewLogic";
                TruePlanningApi_16_4.GridOptions gridOpt = tpApp.NewGridOptions(dataGridName);
                //This is groupChildIndex (token) not Index - tpProj
                gridOpt.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridOpt);


                tpInpDS = tpApp.GetDataSet(gridOpt);


                LogMsg("TPBridge.GetWorksheetSetData - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    return string.Empty;
                }

                var rowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] headerVals = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] values = (object[,])tpInpDS.GetGrid(0);

                ConvertToStrings(ref values);


                int tupleCnt = values.GetLength(0);

                retVal = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, values, tupleCnt, rowDesc.GetLength(0), headerVals);

                LogMsg("TPBridge.GetWorksheetSetData - Complete");

                tpInpDS.ClearData();

            }
            catch (Exception inEx)
            {
                retVal = JsonTools.GenerateSimpleJsonCmdString("Error", inEx.ToString());
            }

            return retVal;

        }


        /// <summary>
        /// Writes a worksheet-set grid from the JSON into the open project. Unlike UpdateProject,
        /// it sets no ColumnInfo list, and the incoming tuples reach SetGrid without
        /// ConvertToStrings. It throws, ending as an Error reply, while ProjectOpen is false.
        /// </summary>
        private string UpdateWorksheetSetData(string data)
        {
            string retVal = string.Empty;

            try
            {
                LogMsg("TPBridge.UpdateWorksheetSetData - Start");

                if (ProjectOpen == false)
                {
                    throw (new Exception("Project Not open"));
                }

                LogMsg("TPBridge.UpdateWorksheetSetData - setup grid");
                string dataGridName = "CWorksheetDataViewLogic";
                TruePlanningApi_16_4.GridOptions gridOpt = tpApp.NewGridOptions(dataGridName);
                gridOpt.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridOpt);
                

                tpInpDS = tpApp.GetDataSet(gridOpt);

                LogMsg("TPBridge.UpdateWorksheetSetData - Getting TP Dataset");
                tpInpDS = tpApp.GetDataSet(gridOpt);


                LogMsg("TPBridge.UpdateWorksheetSetData - Getting RowCnt from JSON data");
                int tupleCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg($"TPBridge.UpdateWorksheetSetData - {tupleCnt} tuples");

                LogMsg("TPBridge.UpdateWorksheetSetData - Gettong Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, tupleCnt);


                LogMsg("TPBridge.UpdateWorksheetSetData - Updating dataset");
                tpInpDS.SetGrid(0, gridOpt, values);

                LogMsg("TPBridge.UpdateWorksheetSetData - Successfully updated dataset");
                retVal = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);

            }
            catch (Exception inEx)
            {
                LogMsg($"TPBridge.UpdateWorksheetSetData - error: {inEx.ToString()}");
                retVal = JsonTools.GenerateSimpleJsonCmdString("Error", inEx.ToString());
            }


            return retVal;
        }

        /// <summary>
        /// Attribute counterpart of GetWorksheetSetData. It keeps the dataset in tpAttrDS and
        /// returns headers together with the values.
        /// </summary>
        private string GetAttributeData(string pName)
        {
            string retVal = string.Empty;

            try
            {

                LogMsg("TPBridge.GetAttributeData - Getting project");
                if (string.IsNullOrEmpty(pName) == true)
                {
                    retVal = "Valid Project Name not provided";
                    return retVal;
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("TPBridge.GetAttributeData - Getting DataSet");
                string dataGridName = "CProjectElementAttributeDataEngine";
                TruePlanningApi_16_4.GridOptions gridOpt = tpApp.NewGridOptions(dataGridName);
                //This is groupChildIndex (token) not Index - tpProj
                gridOpt.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridOpt);

                
                tpAttrDS = tpApp.GetDataSet(gridOpt);


                LogMsg("TPBridge.GetAttributeData - Processing Data");
                if (tpAttrDS.GetDataGridCount() < 1)
                {
                    return string.Empty;
                }

                var rowDesc = (object[,])tpAttrDS.GetRowDescriptor(0);
                object[,] colDesc = (object[,])tpAttrDS.GetColumnDescriptor(0);

                object[,] values = (object[,])tpAttrDS.GetGrid(0);

                ConvertToStrings(ref values);


                int tupleCnt = values.GetLength(0);

                retVal = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, values, tupleCnt, rowDesc.GetLength(0), colDesc);


                LogMsg("TPBridge.GetAttributeData - Complete");

                tpAttrDS.ClearData();

            }
            catch (Exception inEx)
            {
                retVal = JsonTools.GenerateSimpleJsonCmdString("Error", inEx.ToString());
            }

            return retVal;

        }


        /// <summary>
        /// Reads the attribute grid into an ExcelData table, optionally limited to a ColumnInfo
        /// list. Returns null for an empty path or no grid, and logs and rethrows exceptions.
        /// </summary>
        private ExcelData GetAttributeDataToExcel(string pName, string targetHeaders)
        {
            ExcelData retVal = null;
            try
            {

                LogMsg("TPBridge.GetAttributeDataToExcel - Getting project");
                if (string.IsNullOrEmpty(pName) == true)
                {
                    return null;
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("TPBridge.GetAttributeDataToExcel - Getting DataSet");
                string dataGridName = "CProjectElementAttributeDataEngine";
                TruePlanningApi_16_4.GridOptions gridOpt = tpApp.NewGridOptions(dataGridName);
                //This is groupChildIndex (token) not Index - tpProj
                gridOpt.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridOpt);
                if (targetHeaders != null && targetHeaders.Length > 0)
                {
                    gridOpt.SetFeatureList("ColumnInfo", targetHeaders);
                }

                tpInpDS = tpApp.GetDataSet(gridOpt);


                LogMsg("TPBridge.GetAttributeDataToExcel - Processing Data");
                if (tpInpDS.GetDataGridCount() < 1)
                {
                    return null;
                }

                object[,] rowObject = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] headerObject = (object[,])tpInpDS.GetColumnDescriptor(0);

                //uses TP definition names
                //yields headers Level, Row, <Definition name>, Values
                int hCnt = headerObject.GetLength(0);
                for (int tInd = 0; tInd < hCnt; tInd++)
                {
                    if (headerObject[tInd, 0] != null)
                    {
                        string header = headerObject[tInd, 0].ToString();
                        // The suffix has no ";;" part. UpdateFindingsHeadersForNumericalCols only
                        // rewrites "(Text;;", so attribute columns always keep their Text label.
                        header = header + " (Text)";
                        headerObject[tInd, 0] = header;
                    }
                }


                object[,] values = (object[,])tpInpDS.GetGrid(0);

                ConvertToStrings(ref values);

                retVal = GetExcelDataAndHeadersFromTPData(rowObject, headerObject, values);



                LogMsg("TPBridge.GetAttributeDataToExcel - Complete");

                tpInpDS.ClearData();

            }
            catch (Exception inEx)
            {
                LogMsg($"{inEx.ToString()}");
                throw;
            }

            return retVal;

        }

        private string UpdateAttributeData(string data)
        {
            LogMsg("TPBridge.UpdateAttributeData - Start");

            LogMsg("TPBridge.UpdateAttributeData - Calling UpdateGridGeneric");
            // The whole JSON and the attribute engine name go to UpdateGridGeneric, and its reply
            // is returned unchanged.
            string retVal = UpdateGridGeneric(data, "CProjectElementAttributeDataEngine");

            LogMsg("TPBridge.UpdateAttributeData - Complete");

            return retVal;
        }

        /// <summary>
        /// Writes a grid from the JSON into the open project's engine named by cmd, which goes
        /// straight to NewGridOptions. It throws, ending as an Error reply, while ProjectOpen is
        /// false. It sets no ColumnInfo list, and the parsed tuples reach SetGrid without
        /// ConvertToStrings.
        /// </summary>
        private string UpdateGridGeneric(string data, string cmd)
        {
            string retVal = string.Empty;

            try
            {
                LogMsg("TPBridge.UpdateGridGeneric - Start");

                if (ProjectOpen == false)
                {
                    throw (new Exception("Project Not open"));
                }

                LogMsg("TPBridge.UpdateGridGeneric - setup grid");
                string dataGridName = cmd;
                TruePlanningApi_16_4.GridOptions gridOpt = tpApp.NewGridOptions(dataGridName);
                gridOpt.SetFeatureValue("ProjectToken", tpProj.Id);
                tpApp.GetGridOptions(gridOpt);


                tpInpDS = tpApp.GetDataSet(gridOpt);

                LogMsg("TPBridge.UpdateGridGeneric - Getting TP Dataset");
                tpInpDS = tpApp.GetDataSet(gridOpt);


                LogMsg("TPBridge.UpdateGridGeneric - Getting RowCnt from JSON data");
                int tupleCnt = JsonTools.GetTupleCntFromJson(data);
                LogMsg($"TPBridge.UpdateGridGeneric - {tupleCnt} tuples");

                LogMsg("TPBridge.UpdateGridGeneric - Gettong Object array from JSON data");
                object[,] values = JsonTools.GetGridFromJson(data, tupleCnt);


                LogMsg("TPBridge.UpdateGridGeneric - Updating dataset");
                tpInpDS.SetGrid(0, gridOpt, values);

                LogMsg("TPBridge.UpdateGridGeneric - Successfully updated dataset");
                retVal = JsonTools.GenerateSimpleJsonCmdString("Success", string.Empty);

            }
            catch (Exception inEx)
            {
                LogMsg($"TPBridge.UpdateGridGeneric - error: {inEx.ToString()}");
                retVal = JsonTools.GenerateSimpleJsonCmdString("Error", inEx.ToString());
            }


            return retVal;
        }

        /// <summary>
        /// Calculates a project given by path and reports Success. The explicit Calculate matters
        /// when GetProjectFromFile reuses an already open project, because that path does not
        /// recalculate.
        /// </summary>
        private string CalculateProject(string pName)
        {
            string retVal = string.Empty;

            try
            {

                LogMsg("TPBridge.CalculateProject - Getting project");
                if (string.IsNullOrEmpty(pName) == true)
                {
                    retVal = "Valid Project Name not provided";
                    return retVal;
                }

                tpProj = GetProjectFromFile(pName);

                LogMsg("TPBridge.CalculateProject - Getting DataSet");

                tpProj.Calculate();

                retVal = JsonTools.GenerateSimpleJsonCmdString("Success", "Calculation Complete");

                LogMsg("TPBridge.CalculateProject - Complete");

                // Clears the held input dataset, if any, after calculating. The project itself
                // stays open for later commands.
                if (tpInpDS != null)
                {
                    tpInpDS.ClearData();
                }

            }
            catch (Exception inEx)
            {
                string errInfo = string.Format("{0}", inEx.ToString());
                retVal = JsonTools.GenerateSimpleJsonCmdString("Error", errInfo);
            }


            return retVal;

        }

        /// <summary>
        /// Writes the first tupleCnt tuples as CSV lines of three quoted fields. For example, the
        /// tuple (3, 5, "abc") becomes "3","5","abc", and a null cell becomes "". It writes only
        /// when the file already exists, replacing its contents. tupleCnt must not exceed the
        /// array's row count.
        /// </summary>
        private void DumpDataToGrid(object[,] values, int tupleCnt, string fileName)
        {
            if (File.Exists(fileName))
            {
                using (StreamWriter outputFile = new StreamWriter(fileName, false))
                {
                    for (int tInd = 0; tInd < tupleCnt; tInd++)
                    {
                        System.Text.StringBuilder rowData = new System.Text.StringBuilder();

                        for (int cInd = 0; cInd < 3; cInd++)
                        {
                            if (rowData.Length > 0)
                            {
                                rowData.Append(",");
                            }


                            rowData.Append("\"");
                            if(values[tInd, cInd] != null)
                            {
                                rowData.Append(values[tInd, cInd].ToString());
                            }
                            rowData.Append("\"");
                        }

                        outputFile.WriteLine(rowData.ToString());
                        outputFile.Flush();
                    }
                    outputFile.Close();
                }
            }
        }

        /// <summary>
        /// Sparse grids hold one (row, column, value) tuple per array row. A tuple is usable only
        /// when all three are non-null, so the table builders skip cells without a value.
        /// </summary>
        private bool TupleGood(object[,] values, int row)
        {
            bool retVal = false;

            if (values[row, 0] != null &&
                values[row, 1] != null &&
                values[row, 2] != null)
            {
                retVal = true;
            }

            return retVal;
        }

        private ExcelData GetExcelDataFromTPData(object[,] values)
        {
            // The column count is the largest integer found in column 2 of any tuple. Nulls and
            // non-integers are skipped, and it stays 0 when none parse. For example, column-2
            // values "3", "x" and "7" give 7.
            int tupleCnt = values.GetLength(0);

            int colCnt = 0;
            for (int tInd = 0; tInd < tupleCnt; tInd++)
            {
                if(values[tInd, 2] != null)
                { 
                    int valInt = -1;
                    if(Int32.TryParse(values[tInd, 2].ToString(), out valInt))
                    {
                        if(valInt > colCnt)
                        {
                            colCnt = valInt;
                        }
                    }
                }
            }

            int rowCnt = 1;
            ExcelData retVal = new ExcelData();
            retVal.SetDataSize(rowCnt, colCnt);

            for (int tInd = 0; tInd < rowCnt; tInd++)
            {
                if (TupleGood(values, tInd))
                {
                    int eDataRow = Convert.ToInt32(values[tInd, 0].ToString());
                    int eDataCol = Convert.ToInt32(values[tInd, 1].ToString());
                    retVal.SetCell(eDataRow, eDataCol, values[tInd, 2]);
                }
            }


            return retVal;
        }

        /// <summary>
        /// Builds a table with one row per row-descriptor entry plus a header row, and one column
        /// per column-descriptor entry.
        /// </summary>
        private ExcelData GetExcelDataAndHeadersFromTPData(object[,] rows, object[,] headers, object[,] values)
        {
            int rowCntFromRows = rows.GetLength(0);

            int colCntFromHeaders = headers.GetLength(0);

            int tupleCnt = values.GetLength(0);


            int rowCnt = rowCntFromRows + 1;
            ExcelData retVal = new ExcelData();
            retVal.SetDataSize(rowCnt, colCntFromHeaders);

            for (int tInd = 0; tInd < colCntFromHeaders; tInd++)
            {
                if(headers[tInd, 0] != null)
                { 
                    // Null header entries leave their header cell unset.
                    retVal.SetCell(0, tInd, headers[tInd, 0]);
                }
            }

            for (int tInd = 0; tInd < tupleCnt; tInd++)
            {
                if (TupleGood(values, tInd))
                {
                    // Tuple rows are zero-based data rows, so each one moves down past the header
                    // row: tuple (0, 2, "5") lands in row 1, column 2. Convert.ToInt32 throws on a
                    // non-numeric index.
                    int eDataRow = Convert.ToInt32(values[tInd, 0].ToString()) + 1;
                    int eDataCol = Convert.ToInt32(values[tInd, 1].ToString());
                    retVal.SetCell(eDataRow, eDataCol, values[tInd, 2]);
                }
            }


            return retVal;
        }


        /// <summary>
        /// Removes enclosing brackets from cells, header row included, but only in columns that
        /// have a header. Only values that start with '[' and end with ']' are touched, so "[2020]"
        /// becomes "2020". TrimStart and TrimEnd remove every leading '[' and every trailing ']',
        /// so "[[a]]" becomes "a".
        /// </summary>
        private void UpdateTemporalValuesWithBrackets(ref ExcelData inData)
        {
            object[,] dataArray = inData.Data;
            for (int tColInd = 0; tColInd < inData.ColCnt; tColInd++)
            {
                if (dataArray[0, tColInd] != null)
                {
                    for (int tRowInd = 0; tRowInd < inData.RowCnt; tRowInd++)
                    {
                        if (dataArray[tRowInd, tColInd] != null)
                        {
                            string currData = dataArray[tRowInd, tColInd].ToString();

                            if (currData.StartsWith("[") == true &&
                                currData.EndsWith("]") == true)
                            {
                                currData = currData.TrimStart('[');
                                currData = currData.TrimEnd(']');
                                dataArray[tRowInd, tColInd] = currData;
                            }


                        }
                    }

                }
            }
        }

        /// <summary>
        /// Changes header labels from Text to Number or Date based on the column's data rows. A
        /// column whose non-null cells all parse as numbers becomes Number, and one whose cells all
        /// parse as dates becomes Date. A column that parses both ways becomes Date only when its
        /// header mentions Date or, ignoring case, Year of. Only labels containing "(Text;;"
        /// change.
        /// </summary>
        private void UpdateFindingsHeadersForNumericalCols(ref ExcelData inData)
        {
            object[,] dataArray = inData.Data;
            // Starts at column 4, skipping the first four columns, whose labels the findings
            // builders set directly.
            for (int tColInd = 4; tColInd < inData.ColCnt; tColInd++)
            {
                //If header
                if (dataArray[0, tColInd] != null)
                {
                    string currHeader = dataArray[0, tColInd].ToString();

                    // This header keeps its Text label whatever values the column holds.
                    if (currHeader.Contains("Number of System Deployments (Text;;") == false)
                    {



                        bool potentialNum = true;
                        bool potentialDate = true;
                        for (int tRowInd = 1; tRowInd < inData.RowCnt; tRowInd++)
                        {
                            if (dataArray[tRowInd, tColInd] != null)
                            {
                                double tDub = 0;
                                // Both parses use the current culture, so the same column can be
                                // typed differently on machines with different regional settings.
                                if (Double.TryParse(dataArray[tRowInd, tColInd].ToString(), out tDub) == false)
                                {
                                    potentialNum = false;
                                }
                                DateTime tDT = DateTime.MinValue;
                                if (DateTime.TryParse(dataArray[tRowInd, tColInd].ToString(), out tDT) == false)
                                {
                                    potentialDate = false;
                                }

                                // Scanning stops once neither type is possible, and the header
                                // keeps its Text label.
                                if (potentialNum == false && potentialDate == false)
                                {
                                    break;
                                }
                            }
                        }

                        // A column with no values passes both tests. For example, "Year of
                        // Inflation (Text;;Input)" then becomes "Year of Inflation (Date;;Input)",
                        // while "Mass (Text;;Input)" becomes "Mass (Number;;Input)".
                        if (potentialNum == true && potentialDate == true)
                        {
                            if (currHeader.Contains("Date") == true)
                            {
                                currHeader = currHeader.Replace("(Text;;", "(Date;;");
                                dataArray[0, tColInd] = currHeader;
                            }
                            else if (currHeader.ToUpper().Contains("YEAR OF") == true)
                            {
                                currHeader = currHeader.Replace("(Text;;", "(Date;;");
                                dataArray[0, tColInd] = currHeader;
                            }
                            else
                            {
                                currHeader = currHeader.Replace("(Text;;", "(Number;;");
                                dataArray[0, tColInd] = currHeader;
                            }
                        }
                        else if (potentialNum == true)
                        {
                            currHeader = currHeader.Replace("(Text;;", "(Number;;");
                            dataArray[0, tColInd] = currHeader;
                        }
                        else if (potentialDate == true)
                        {
                            currHeader = currHeader.Replace("(Text;;", "(Date;;");
                            dataArray[0, tColInd] = currHeader;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Builds the input ColumnInfo list from template headers: a fixed base, followed by the
        /// name part of each header that carries ";Input)". For example, "Level", "Row", "Name",
        /// "Definition Name", "Mass (Number;;Input)" and "Cost (Number;;Metric)" give
        /// "Level;Row;Name;Definition Name;Mass".
        /// </summary>
        private string GetInputNamesFromTFHeaders(List<string> ph)
        {
            StringBuilder retVal = new StringBuilder();

            // The worksheet-set base is used when any header contains one of the three spellings,
            // ignoring case. The first test already matches WORKSHEETSETNAME headers.
            bool workSheetSetPresent = ph.Where(z => z.ToUpper().Contains("WORKSHEETSET")).Any();
            if (workSheetSetPresent == false)
            {
                workSheetSetPresent = ph.Where(z => z.ToUpper().Contains("WORKSHEET SET")).Any();
            }
            if (workSheetSetPresent == false)
            {
                workSheetSetPresent = ph.Where(z => z.ToUpper().Contains("WORKSHEETSETNAME")).Any();
            }

            if (workSheetSetPresent == true)
            {
                retVal.Append("Level;Row;Name;Worksheet Set;Definition Name");
            }
            else
            {
                retVal.Append("Level;Row;Name;Definition Name");
            }
            int baseLen = retVal.Length;

            // These exact names, compared in upper case, are already covered by the base. "Row
            // (Number;;Input)", the label GetInputDataToExcel writes, is listed because it carries
            // ";Input)" and would otherwise be added a second time.
            List<string> doNotReplist = new List<string>() { "LEVEL", "ROW", "NAME", "DEFINITION NAME", "ROW (NUMBER;;INPUT)" };
            if (workSheetSetPresent)
            {
                doNotReplist.Add("WORKSHEET SET");
                doNotReplist.Add("WORKSHEETSET");
                doNotReplist.Add("WORKSHEETSETNAME");

            }

            for (int tInd = 0; tInd < ph.Count(); tInd++)
            {
                if(string.IsNullOrEmpty(ph[tInd]) == false)
                {
                    if (doNotReplist.Contains(ph[tInd].ToUpper()) == false)
                    {
                        if (ph[tInd].Contains(";Input)"))
                        {
                            string parsedVal = ph[tInd];

                            // The name is the trimmed text before the first '(', so "Mass
                            // (Number;;Input)" gives "Mass". A header without '(' is kept whole.
                            int indStart = ph[tInd].IndexOf('(');
                            if (indStart > -1)
                            {
                                parsedVal = ph[tInd].Substring(0, indStart);
                                parsedVal = parsedVal.Trim();

                            }

                            if (retVal.Length > 0)
                            {
                                retVal.Append(";");
                            }
                            retVal.Append(parsedVal);
                        }

                    }
                }

            }

            // With no input names, the list would be the bare base. The trailing ";" lets
            // GetInputDataToExcel's prefix rewrite, which matches the base followed by ';', still
            // apply.
            if (retVal.Length == baseLen)
            {
                retVal.Append(";");
            }

            return retVal.ToString();
        }

        private string GetMetriNamesFromTFHeaders(List<string> ph)
        {
            // Collects, as a semicolon list, the names of headers carrying ";Metric)", leaving out
            // the excluded identity names, which are compared in upper case. An empty string means
            // there are no metric columns, and the template path then skips the metric grid.
            List<string> doNotReplist = new List<string>() { "NAME", "COST OBJECT NAME", "WORKSHEET SET", "WORKHSEETSET", "WORKSHEETSETNAME", "LEVEL", "ROW", "DEFINITION NAME", "PHASE SET", "INDENT" };


            StringBuilder retVal = new StringBuilder();


            for (int tInd = 0; tInd < ph.Count(); tInd++)
            {
                if(string.IsNullOrEmpty(ph[tInd]) == false)
                {
                    if (ph[tInd].Contains(";Metric)") && doNotReplist.Contains(ph[tInd].ToUpper()) == false)
                    {
                        string parsedVal = ph[tInd];

                        int indStart = ph[tInd].IndexOf('(');
                        if (indStart > -1)
                        {
                            // Cuts one character before '(' to drop the separating space, so
                            // "Estimated Cost (Number;;Metric)" gives "Estimated Cost".
                            parsedVal = ph[tInd].Substring(0, indStart - 1);
                        }

                        if (retVal.Length > 0)
                        {
                            retVal.Append(";");
                        }
                        retVal.Append(parsedVal);
                    }
                }
            }

            return retVal.ToString();
        }

        private string GetAttributeNamesFromTFHeaders(List<string> ph)
        {
            // Collects every non-empty header that is neither a metric nor an input header and is
            // not an excluded identity name. It uses the same cut as the metric list, so "Color
            // (Text)" gives "Color", and a header without '(' is kept whole.
            List<string> doNotReplist = new List<string>() { "NAME", "COST OBJECT NAME", "WORKSHEET SET", "WORKHSEETSET", "WORKSHEETSETNAME", "LEVEL", "ROW", "DEFINITION NAME", "PHASE SET", "INDENT" };


            StringBuilder retVal = new StringBuilder();


            for (int tInd = 0; tInd < ph.Count(); tInd++)
            {
                if (string.IsNullOrEmpty(ph[tInd]) == false)
                {
                    // The metric test here has no closing ')', so any header containing ";Metric"
                    // is excluded. The input test requires ";Input)".
                    if (ph[tInd].Contains(";Metric") == false &&
                        ph[tInd].Contains(";Input)") == false && 
                        doNotReplist.Contains(ph[tInd].ToUpper()) == false)
                    {
                        string parsedVal = ph[tInd];

                        int indStart = ph[tInd].IndexOf('(');
                        if (indStart > -1)
                        {
                            parsedVal = ph[tInd].Substring(0, indStart - 1);
                        }

                        if (retVal.Length > 0)
                        {
                            retVal.Append(";");
                        }
                        retVal.Append(parsedVal);
                    }
                }

            }

            return retVal.ToString();
        }

        private int GetNextParentOrSibling(ExcelData eData, int startRow)
        {
            // Finds where the subtree starting at startRow ends, using the integer level in column
            // 0; retVal serves as that column index. It returns the first later row whose level is
            // at most the start row's level. If none is found, it returns one past the last row
            // checked; the scan also stops at a null or non-integer level. For example, levels 1,
            // 2, 2, 1 from row 3 give 6, so rows 3 to 5 form the subtree.
            int retVal = 0;
            int currRow = startRow;
            // A start row without an integer level returns startRow itself, so the caller's range
            // from startRow up to the result is empty.
            if (eData.Data[startRow, retVal] == null)
            {
                return currRow;
            }

            int parsedVal = -1;
            if (Int32.TryParse(eData.Data[startRow, retVal].ToString(), out parsedVal) == false)
            {
                return currRow;
            }

            int currInt = parsedVal;
            bool parentOrSiblingFound = false;
            currRow = startRow + 1;
            for (int tInd = currRow; tInd < eData.RowCnt; tInd++)
            {
                if (eData.Data[tInd, retVal] == null)
                {
                    break;
                }
                if(Int32.TryParse(eData.Data[tInd, retVal].ToString(), out parsedVal) == false)
                {
                    break;
                }

                currRow = tInd;
                // A level equal to the start row's level marks a sibling, and a smaller one marks
                // a parent; either ends the subtree just before this row.
                if (parsedVal <= currInt)
                {
                    parentOrSiblingFound = true;
                    break;
                }
            }

            // With no parent or sibling found, the range extends one row past the last row
            // scanned. For example, if rows 4 and 5 are deeper than row 3 and row 5 is the last of
            // six rows, currRow 5 becomes 6, the row count.
            if (parentOrSiblingFound == false)
            {
                if (currRow < eData.RowCnt)
                {
                    currRow = currRow + 1;
                }
            }

            return currRow;
        }

        /// <summary>
        /// Flattens array values in column 2 into "[a,b,c]" text, and empty arrays into "". Cells
        /// whose value is null are left as they are.
        /// </summary>
        private void ConvertToStrings(ref object[,] data)
        {
            
            // The type-name test catches object arrays such as System.Object[]. Column 2 is the
            // value slot of each (row, column, value) tuple, so the indices in slots 0 and 1 are
            // never changed.
            int rowCnt = data.GetLength(0);
            for (int tInd = 0; tInd < rowCnt; tInd++ )
            {
                //convert object to string in JSON datatype is string
                if (data[tInd, 2] != null && data[tInd, 2].GetType().ToString().ToLower().Contains("object"))
                {
                    object[] valObject = data[tInd, 2] as object[];
                    int valCnt = valObject.GetLength(0);

                    if (valCnt > 0)
                    {
                        StringBuilder sb = new StringBuilder();
                        sb.Append("[");
                        for (int rInd = 0; rInd < valCnt; rInd++)
                        {
                            // A comma goes before every element except the first, because "["
                            // alone has length 1. So {1, 2, 3} becomes "[1,2,3]", and a null
                            // element adds nothing, giving "[1,,3]".
                            if (sb.Length > 1)
                            {
                                sb.Append(",");
                            }
                            sb.Append(valObject[rInd]);
                        }
                        sb.Append("]");
                        data[tInd, 2] = sb.ToString();
                    }
                    else
                    {
                        data[tInd, 2] = string.Empty;
                    }
                }

            }

        }
    }
}

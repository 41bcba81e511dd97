/*
 * Wraps the TruePlanning API so the rest of the library can open a session and a project, then
 * read the project's cost-object structure into domain trees. A caller first opens the application
 * with OpenTruePlanning or OpenTruePlanningNoSession, then opens a project from the session or
 * from a file. The application, session and project are kept in fields, and every later read
 * depends on them. FillPbsTreeList builds the PBS tree in one of two ways: by direct SQL queries
 * against the project database, when a UseDB.txt marker exists and a test query succeeds, or by
 * walking the API object model. The SQL path loads five result sets into one DataSet and groups
 * flat rows into cost objects, activities and resources, summing colon-separated period strings;
 * the API path reads the same figures from API properties and vectors. Private helpers map API and
 * database type values to domain enums and build the SQL connection string from the named
 * connection.
 */
using EMViewerLib.Domain;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using TruePlanningApi_16_4;
using LaunchPadUtility;
using System.Threading;
using System.Data;
using System.Data.SqlClient;
using System.Text.RegularExpressions;
using System.Globalization;
using System.IO;
using DataSet = System.Data.DataSet;
using Utility = EMViewerLib.Domain.Utility;

namespace EMViewerLib.DAL
{
    /// <summary>
    /// One instance tracks a single application, session and open project. Most read methods
    /// dereference _tpProj directly, so a project must be opened before any tree, name or SQL
    /// method runs.
    /// </summary>
    public class TPBridge : ITruePlanningBridge
    {
        /// <summary>
        /// Set by OpenTruePlanning or OpenTruePlanningNoSession and cleared by CloseTruePlanning.
        /// GetConnectionString and the API fill path read connections and activity types from it.
        /// </summary>
        private TruePlanningApi_16_4.IApplication _tpApp = null;
        /// <summary>
        /// Null when login failed, when no connection exists or when the no-session open was used.
        /// OpenProject and GetProjectList then do nothing.
        /// </summary>
        private TruePlanningApi_16_4.Session _tpSes = null;
        /// <summary>
        /// The current project. It is set by OpenProject or OpenProjectFromFile and cleared only by
        /// CloseProject.
        /// </summary>
        private TruePlanningApi_16_4.Project _tpProj = null;
        /// <summary>
        /// Name of the connection that GetConnectionString looks up. It must be set through
        /// SetConnectionName before any SQL method runs.
        /// </summary>
        private string ConnectionName;

        /// <summary>
        /// Several methods call log.AddMessage directly rather than through LogMsg. SetLog must
        /// therefore be called before FillPbsTreeList, CanConnectDB, GetConnectionString or any SQL
        /// query method.
        /// </summary>
        private IEMVLog log = null;
        /// <summary>
        /// Passed to each PBSTreeAct built by either fill path.
        /// </summary>
        private IStringMapper myStringMapper = null;
        /// <summary>
        /// Static, so the most recent license check is shared by all instances of the bridge.
        /// </summary>
        private static LicenseManager.CPLicenseManager m_licenseManager;


        #region constructor
        /// <summary>
        /// Uses the mapper the factory returns at construction time; later changes to the factory's
        /// current mapper are not picked up.
        /// </summary>
        public TPBridge()
        {
            myStringMapper = LaunchPadUtility.StringMapperFactory.GetCurrentMapper();
        }

        /// <summary>
        /// Lets the caller supply the mapper that activities receive.
        /// </summary>
        public TPBridge(IStringMapper sm)
        {
            myStringMapper = sm;
        }
        public void SetLog(IEMVLog inLog)
        {
            log = inLog;
        }
        #endregion

        #region public
        /// <summary>
        /// Creates a new application object and logs in through the first configured connection.
        /// Only a login failure whose message contains Unable to connect is tolerated: the session
        /// stays null and the error is logged. Any other login error propagates.
        /// </summary>
        public void OpenTruePlanning()
        {
            // Get object instance from the TruePlanningApi
            _tpApp = new TruePlanningApi_16_4.Application() as TruePlanningApi_16_4.IApplication;

            // Login to TruePlanning
            if (_tpApp.Connections.Count > 0)//first connection is master database 
            {
                try
                {
                    _tpSes = _tpApp.Login(_tpApp.Connections[0]);
                }
                catch (Exception e)
                {
                    // The match is on message text, so any other wording of a connection error is
                    // rethrown to the caller.
                    if (e.Message.Contains("Unable to connect"))
                    {
                        _tpSes = null;
                        LogMsg(string.Format("TPBridge: TP Login Error: {0}", e.ToString()), "Normal");
                    }
                    else
                        throw;
                }
            }
            else
            {
                // With no configured connections there is nothing to log into, so session-based
                // opening and project listing will return nothing.
                _tpSes = null;
            }
        }

        /// <summary>
        /// For projects opened from files: OpenProjectFromFile needs only the application, and
        /// GetProjectList returns an empty list without a session.
        /// </summary>
        public void OpenTruePlanningNoSession()
        {
            // Get object instance from TruePlanningApi
            _tpApp = new TruePlanningApi_16_4.Application() as TruePlanningApi_16_4.IApplication;
            _tpSes = null;
        }

        /// <summary>
        /// Looks for the session project whose Name and OwnerName both equal the given details.
        /// Unless exactly one project matches, the method returns without changing _tpProj or
        /// raising an error.
        /// </summary>
        public void OpenProject(TPProjectDetails td)
        {
            if (_tpSes == null) return;
            var matches = from q in _tpSes.Projects.Cast<TruePlanningApi_16_4.Project>()
                          where q.Name == td.Name && q.OwnerName == td.Owner
                          select q;

            if (matches.Count() == 1)
            {
                // _tpProj is assigned before the lock check, so after a Project Locked exception
                // the field still refers to the matched project.
                _tpProj = matches.First();
                if (!_tpProj.LockState)
                {
                    try
                    {
                        _tpProj.Open();
                    }
                    catch (Exception e)
                    {
                        // An open error whose message contains NoneType is replaced with a restart
                        // instruction. Any other open error keeps its original exception and
                        // stack.
                        if (e.Message.Contains("NoneType"))
                        {
                            throw new Exception("Please restart TrueMapper: an error occured connecting to TruePlanning via the API.");
                        }
                        else
                            throw;
                    }
                    // Every successful open is followed by a calculation of the project.
                    _tpProj.Calculate();
                }
                else
                {
                    throw new Exception("Project Locked");
                }
            }
        }

        /// <summary>
        /// Opens a project file through the application object, passing Type.Missing for the two
        /// optional arguments, and then calculates it. Returns without effect when no application
        /// is open.
        /// </summary>
        public void OpenProjectFromFile(TPProjectDetails td)
        {
            if (_tpApp == null) return;

            if (_tpApp == null) return;
            try
            {
                _tpProj = _tpApp.OpenProject(td.FileName, Type.Missing, Type.Missing);
            }
            catch (Exception e)
            {
                // Same NoneType translation as OpenProject; other errors propagate unchanged and
                // the project is not calculated.
                if (e.Message.Contains("NoneType"))
                {
                    throw new Exception("Please restart TrueMapper: an error occured connecting to TruePlanning via the API.");
                }
                else
                    throw;
            }
            _tpProj.Calculate();
        }

        /// <summary>
        /// Builds the global cost-object tree with one child per distinct cost-object definition
        /// name. The System Folder object supplies only the root node's name and internal name.
        /// </summary>
        public void FillGlobalCOTree(ref GCOTreeCostObject gcoNode)
        {
            //Load Global CostObject Tree
            Dictionary<string, string> defLst = new Dictionary<string, string>();
            // Ordering by definition name makes the children alphabetical. Because OrderBy is
            // stable, when several objects share a definition, the first of them supplies that
            // child's activities and resources.
            foreach (TruePlanningApi_16_4.CostObject c in _tpProj.CostObjects.Cast<TruePlanningApi_16_4.CostObject>().OrderBy(x => x.Definition.Name))
            {
                if (c.Definition.InternalName == "System Folder")
                {
                    gcoNode.Name = c.Name;
                    gcoNode.InternalName = c.Definition.InternalName;
                }
                else
                {
                    // For example, objects with definitions Hardware, Hardware and Software yield
                    // two children, and Hardware's activities come from the first Hardware object.
                    if (!defLst.Keys.Contains(c.Definition.Name))
                    {
                        defLst.Add(c.Definition.Name, c.Definition.Name);

                        GCOTreeCostObject cNode = new GCOTreeCostObject();
                        cNode.Name = c.Definition.Name;
                        cNode.InternalName = c.Definition.InternalName;

                        foreach (TruePlanningApi_16_4.Activity a in c.Activities)
                        {
                            GCOTreeActivity aNode = new GCOTreeActivity();
                            aNode.Name = a.Definition.Name;
                            aNode.InternalName = a.Definition.InternalName;

                            foreach (TruePlanningApi_16_4.Resource r in a.Resources)
                            {
                                GCOTreeResource rNode = new GCOTreeResource();
                                rNode.Name = r.Definition.Name;
                                rNode.InternalName = r.Definition.InternalName;
                                // Labor, Material and OtherCost map to their tree values; any
                                // other resource type becomes Undefined.
                                if (r.Definition.ResourceType == TruePlanningApi_16_4.ResourceTypes.Labor)
                                    rNode.Type = GCOTreeResource.ResourceType.Labor;
                                else if (r.Definition.ResourceType == TruePlanningApi_16_4.ResourceTypes.Material)
                                    rNode.Type = GCOTreeResource.ResourceType.Material;
                                else if (r.Definition.ResourceType == TruePlanningApi_16_4.ResourceTypes.OtherCost)
                                    rNode.Type = GCOTreeResource.ResourceType.Other;
                                else
                                    rNode.Type = GCOTreeResource.ResourceType.Undefined;

                                aNode.AddResource(rNode);
                            }
                            cNode.AddActivity(aNode);
                        }
                        gcoNode.AddChild(cNode);
                    }
                }
            }
        }

        /// <summary>
        /// Requires an open project. Afterwards GetOpenProjectName returns an empty string and
        /// GetOpenProjectdId returns Guid.Empty.
        /// </summary>
        public void CloseProject()
        {
            _tpProj.Close();
            _tpProj = null;
        }

        /// <summary>
        /// Logs out only when a session exists. The project field is not cleared here, so
        /// CloseProject is the call that releases it.
        /// </summary>
        public void CloseTruePlanning()
        {
            // Logoff from TruePlanning
            if (_tpSes != null)
                _tpSes.Logout();

            _tpSes = null;
            _tpApp = null;
        }

        /// <summary>
        /// Looks the cost object up by its Guid in the default hyphenated string form. Lookup
        /// errors reach the caller unchanged.
        /// </summary>
        public string GetCOName(Guid Id)
        {
            TruePlanningApi_16_4.CostObject co = null;

            try
            {
                co = _tpProj.CostObjects.ItemById(Id.ToString());
            }
            catch
            {
                throw;
            }
            return co.Name;
        }

        /// <summary>
        /// Same lookup as GetCOName, returning the cost object's note text.
        /// </summary>
        public string GetNoteInfoFromCO(Guid Id)
        {
            TruePlanningApi_16_4.CostObject co = _tpProj.CostObjects.ItemById(Id.ToString());
            return co.Note;
        }

        /// <summary>
        /// Returns an empty string when no project is open.
        /// </summary>
        public string GetOpenProjectName()
        {
            string outP = string.Empty;
            if (_tpProj != null)
                outP = _tpProj.Name;

            return outP;
        }

        /// <summary>
        /// Parses the API's string id into a Guid; returns Guid.Empty when no project is open.
        /// </summary>
        public Guid GetOpenProjectdId()
        {
            Guid outP = Guid.Empty;

            if (_tpProj != null)
                outP = new Guid(_tpProj.Id);

            return outP;
        }

        /// <summary>
        /// Chooses the fill path: the SQL path when CanConnectDB succeeds for appPath, otherwise
        /// the API object walk. Both append to pbsTreeList.coList and do not clear it first.
        /// </summary>
        public void FillPbsTreeList(ref PBSTreeList pbsTreeList, string appPath, LaunchPadUtility.LifeCylcleList lcList)
        {
            // first check to see if we can even connect via database calls
            if (CanConnectDB(appPath))
            {
                log.AddMessage("TPBridge.FillPbsTreeList: using DB");
                FillPbsTreeListFromDB(ref pbsTreeList, lcList);
            }
            else
            {
                log.AddMessage("TPBridge.FillPbsTreeList: Not using DB");
                FillPbsTreeListOrig(ref pbsTreeList, lcList);
            }
        }

        /// <summary>
        /// Returns an empty string when no project is open; otherwise returns the currency symbol
        /// of the project's country.
        /// </summary>
        public string GetOpenProjectCurrencySymbol()
        {
            string msymbol = string.Empty;
            if (_tpProj != null)
            {
                TruePlanningApi_16_4.Country country = _tpProj.Country;
                msymbol = country.CurrencySymbol;
            }

            return msymbol;
        }

        public void CalculateOpenProject()
        {
            if (_tpProj != null)
            {
                _tpProj.Calculate();
            }
        }

        /// <summary>
        /// Lists session projects alphabetically by name. Cost is formatted as the currency symbol
        /// plus a rounded whole number, and the last-modified value as a short date. Returns an
        /// empty list when the application or session is missing.
        /// </summary>
        public List<TPProjectDetails> GetProjectList()
        {
            List<TPProjectDetails> outList = new List<TPProjectDetails>();

            if (_tpApp != null && _tpSes != null)
            {
                //order the projects alpha
                var projSet = from z in _tpSes.Projects.Cast<TruePlanningApi_16_4.Project>().OrderBy(z => z.Name)
                              select z;
                foreach (TruePlanningApi_16_4.Project p in projSet)
                {
                    TPProjectDetails pDetail = new TPProjectDetails();
                    pDetail.Name = p.Name;
                    pDetail.Owner = p.OwnerName;
                    string mysymbol = p.Country.CurrencySymbol;
                    // Math.Round rounds half to even, so 12345.5 becomes 12346 and 2.5 becomes 2.
                    // With symbol $ and a comma group separator in the current culture, the first
                    // shows as $12,346.
                    pDetail.EstimatedCost = string.Format("{0}{1:N0}", mysymbol, Math.Round(p.EstimatedCost));
                    // A last-modified year before 1900 is shown as -- rather than as a date.
                    if (System.Convert.ToDateTime(p.LastModified).Year < 1900)
                        pDetail.Calculated = "--";
                    else
                        pDetail.Calculated = System.Convert.ToDateTime(p.LastModified).ToShortDateString();

                    outList.Add(pDetail);
                }
            }
            return outList;
        }

        /// <summary>
        /// Returns an empty string when no application is open. Otherwise it reads the first
        /// connection, which requires at least one connection to exist.
        /// </summary>
        public string GetFirstConnectionName()
        {
            string outStr = string.Empty;
            if (_tpApp != null)
            {
                //first connection is master database created during install 
                outStr = _tpApp.Connections[0].Name;

            }
            return outStr;
        }
        #endregion

        #region local

        /// <summary>
        /// SQL fill path. It loads five tables, then walks cost-object rows in tree order. A new
        /// PBSTreeCO starts whenever the cost-object id changes, and within it a new PBSTreeAct
        /// starts whenever the activity id changes. Each activity-resource row adds one resource.
        /// </summary>
        public void FillPbsTreeListFromDB(ref PBSTreeList pbsTreeList, LaunchPadUtility.LifeCylcleList lcList)
        {
            // The project's FiscalYear value is copied into every resource's FiscalMonth below.
            int currFM = _tpProj.FiscalYear;

            // All five queries share one DataSet, and each fills its own mapped table name; the
            // names must match those read just below.
            DataSet ds = new DataSet();
            GetCOTreeData(ref ds);
            GetCOData(ref ds);
            GetResourcePeriodData(ref ds);
            GetInputData(ref ds);
            GetMetricData(ref ds);

            DataTable dt_coTreeData = ds.Tables["coTreeData"];
            DataTable dt_coData = ds.Tables["coData"];
            DataTable resourcePeriodData = ds.Tables["resourcePeriodData"];
            DataTable inputData = ds.Tables["inputData"];
            DataTable metricData = ds.Tables["metricData"];

            // An empty period table is treated as an uncalculated project rather than as an empty
            // tree.
            if (resourcePeriodData.Rows.Count < 1)
                throw new Exception("Project not calculated");

            // Each anonymous row carries every selected column, so Distinct below collapses only
            // rows whose values all match.
            var toiterate = from cod in dt_coTreeData.AsEnumerable().OrderBy(cod => cod.Field<int>("COOrder"))
                            select new
                            {
                                Id = cod.Field<Guid>("CostObjectId"),
                                COName = cod.Field<string>("COName"),
                                CODefName = cod.Field<string>("CODefName"),
                                COIntName = cod.Field<string>("COIntName"),
                                COOrder = cod.Field<int>("COOrder"),
                                Indent = cod.Field<int>("COIndent"),
                                EstCost = cod.Field<double>("EstCost")
                            };
            var toiterate1 = (from f in toiterate select f).Distinct();


            // With no cost-object rows, pbsTreeList is left unchanged.
            if (toiterate1 == null || toiterate1.Count() < 1)
                return;

            // Counts cost objects from 1. It advances only when a finished cost object is added,
            // so the Nth cost object gets Order N.
            int iResOrder = 1;
            // Starting the tracked ids at Guid.Empty makes the first row with a non-empty id open
            // a new cost object and a new activity.
            Guid costObjectId = Guid.Empty;
            Guid costActivityId = Guid.Empty;
            Guid costResourceId = Guid.Empty;

            PBSTreeCO treeCO = null;
            PBSTreeAct treeAct = null;
            PBSTreeResource treeRes = null;

            // Activities of the current cost object. They are handed to it when the next cost
            // object starts or after the loop ends.
            List<PBSTreeAct> l_actList = null;
            // Running sums for the current activity. They are written to it when the next activity
            // begins or after the loop ends.
            double dblResEstCost = 0;
            double dblResEstCostLabor = 0;
            double dblResLRLabor = 0;
            foreach (var c in toiterate1)
            {
                // A change of id closes the previous cost object: its activity list is attached
                // and it is added to the output before the new one is built.
                if (costObjectId != c.Id)//next CO
                {
                    if (treeCO != null)
                    {
                        treeCO.SetActList(l_actList);
                        pbsTreeList.coList.Add(treeCO);
                        iResOrder++;
                    }
                    costObjectId = c.Id;
                    treeCO = new PBSTreeCO(log);
                    treeCO.Id = c.Id;
                    treeCO.Name = c.COName;
                    treeCO.DefinitionName = c.CODefName;
                    treeCO.InternalName = c.COIntName;
                    treeCO.Indent = c.Indent;
                    treeCO.Order = iResOrder;

                    l_actList = new List<PBSTreeAct>();

                    //filll inputs 
                    var inList = from u in inputData.AsEnumerable().Where(cod => cod.Field<Guid>("COId") == treeCO.Id).OrderBy(cod => cod.Field<int>("DisplayOrder"))
                                 select new
                                 {
                                     Name = u.Field<string>("Name"),
                                     Id = u.Field<Guid>("Id"),
                                     Note = u.Field<string>("Notes"),
                                     Value = u.Field<string>("Value"),
                                     Unit = u.Field<string>("Units"),
                                     Type = u.Field<string>("DataType")
                                 };

                    List<PBSTreeInput> l_inList = new List<PBSTreeInput>();
                    foreach (var i in inList)
                    {
                        PBSTreeInput treei = new PBSTreeInput();
                        treei.Id = i.Id;
                        // The flags come from the DataTypes short-name string through the string
                        // overloads of the type checks.
                        treei.IsCurrencyType = IsInputCurrency(i.Type);
                        treei.IsHoursType = IsInputHoursBased(i.Type);
                        treei.Name = i.Name;
                        // The query returns only a display name, so Name, DefinitionName and
                        // InternalName all receive it. The life-cycle lookup then uses that name
                        // together with the cost object's internal name.
                        treei.DefinitionName = i.Name;
                        treei.InternalName = i.Name;
                        treei.Note = i.Note;
                        treei.Value = i.Value;
                        treei.Unit = i.Unit;
                        treei.IsLifeCycle = lcList.IsInputLifeCycle(treeCO.InternalName, treei.InternalName);

                        l_inList.Add(treei);
                    }
                    treeCO.SetInputsList(l_inList);

                    //fill metrics
                    var mList = from t in metricData.AsEnumerable().Where(cod => cod.Field<Guid>("COId") == treeCO.Id).OrderBy(cod => cod.Field<int>("DisplayOrder"))
                                select new
                                {
                                    Name = t.Field<string>("Name"),
                                    Id = t.Field<Guid>("Id"),
                                    Value = t.Field<string>("Value"),
                                    Units = t.Field<string>("Units"),
                                    Type = t.Field<string>("DataType")
                                };

                    List<PBSTreeMetric> l_mList = new List<PBSTreeMetric>();
                    foreach (var mtr in mList)
                    {
                        PBSTreeMetric treem = new PBSTreeMetric();
                        treem.Id = mtr.Id;
                        treem.IsCurrencyType = IsInputCurrency(mtr.Type);
                        treem.IsHoursType = IsInputHoursBased(mtr.Type);
                        treem.Name = mtr.Name;
                        treem.DefinitionName = mtr.Name;
                        treem.InternalName = mtr.Name;
                        treem.Value = mtr.Value;
                        treem.Unit = mtr.Units;
                        treem.IsLifeCycle = lcList.IsMetricLifeCycle(treeCO.InternalName, treem.InternalName);

                        l_mList.Add(treem);
                    }
                    treeCO.SetMetrics(l_mList);

                }//last CO

                //check vs current loop
                var rows = from cod in dt_coData.AsEnumerable().Where(cod => cod.Field<Guid>("CostObjectId") == treeCO.Id).OrderBy(cod => cod.Field<int>("ActOrder")).ThenBy(cod => cod.Field<int>("ResOrder"))
                           select new
                           {
                               ActId = cod.Field<Guid>("Actid"),
                               ActName = cod.Field<string>("ActName"),
                               ActDefName = cod.Field<string>("ActDefName"),
                               ActIntName = cod.Field<string>("ActIntName"),
                               ActType = cod.Field<string>("ActType"),
                               ActOrder = cod.Field<int>("ActOrder"),
                               ActSD = cod.Field<DateTime?>("ActSD"),
                               ActED = cod.Field<DateTime?>("ActED"),
                               ResId = cod.Field<Guid>("ResId"),
                               ResName = cod.Field<string>("ResName"),
                               ResDefName = cod.Field<string>("ResDefName"),
                               ResIntName = cod.Field<string>("ResIntName"),
                               ResOrder = cod.Field<int>("ResOrder"),
                               ResType = cod.Field<string>("ResType")
                           };
                var toiterate2 = (from b in rows select b).Distinct();

                foreach (var b in toiterate2)
                {
                    // A new activity id first writes the accumulated sums to the previous
                    // activity, which may belong to the previous cost object, and then resets
                    // them.
                    if (costActivityId != b.ActId)//next activity
                    {
                        //new sum for process mat and prod
                        if (treeAct != null)
                        {
                            // For example, resources costing 100 (Labor) and 50 (Material) give
                            // EstimatedCost 150 and EstimatedCostLabor 100.
                            treeAct.EstimatedCost = dblResEstCost;
                            treeAct.EstimatedCostLabor = dblResEstCostLabor;//this is the sum of labor 
                            treeAct.LaborRequirement = dblResLRLabor;
                        }

                        dblResEstCost = 0;
                        dblResEstCostLabor = 0;
                        dblResLRLabor = 0;
                        treeAct = new PBSTreeAct(myStringMapper, log);
                        treeAct.Id = b.ActId;
                        treeAct.Name = b.ActName;
                        treeAct.DefinitionName = b.ActDefName;
                        treeAct.InternalName = b.ActIntName;
                        treeAct.Order = b.ActOrder;
                        treeAct.ParentId = treeCO.Id;
                        treeAct.TypeStr = b.ActType;
                        costActivityId = b.ActId;

                        l_actList.Add(treeAct);
                    }

                    treeRes = new PBSTreeResource(log);
                    treeRes.Id = b.ResId;
                    treeRes.Name = b.ResName;
                    treeRes.DefinitionName = b.ResDefName;
                    treeRes.InternalName = b.ResIntName;

                    // A missing activity start date becomes DateTime.MinValue.
                    if (b.ActSD.HasValue)
                        treeRes.StartDate = Convert.ToDateTime(b.ActSD);
                    else
                        treeRes.StartDate = System.DateTime.MinValue;

                    // Only the exact string Labor counts as labor for the sums below.
                    bool blIsLabType = false;
                    if (b.ResType == "Labor")
                        blIsLabType = true;


                    // Period strings for this resource. A resource with no row gets zero totals
                    // and empty month lists.
                    var eclrList = from ecl in resourcePeriodData.AsEnumerable().Where(cod => cod.Field<Guid>("ResourceId") == treeRes.Id)
                                   select new
                                   {
                                       EC = ecl.Field<string>("ResEC"),
                                       LR = ecl.Field<string>("ResLR")
                                   };
                    double res_EstCost = 0;
                    double res_EstCostLabor = 0;
                    double res_LabReq = 0;

                    List<double> l_dblResourceMonthEstCost = new List<double>();
                    List<double> l_dblResourceMonthLabReq = new List<double>();
                    List<string> l_strLine = new List<string>();
                    List<string> l_strLabReqLine = new List<string>();
                    // Parsing uses en-US rules that allow a decimal point, thousands separators
                    // and a currency symbol. Signs and surrounding spaces are not allowed, so such
                    // entries count as 0.
                    NumberStyles style = NumberStyles.AllowDecimalPoint | NumberStyles.AllowThousands | NumberStyles.AllowCurrencySymbol;
                    CultureInfo provider = CultureInfo.CreateSpecificCulture("en-US");
                    //just one record;
                    foreach (var ecl in eclrList)
                    {
                        try
                        {
                            // Each string holds colon-separated period values. For example,
                            // 1,200.50:300 gives months 1200.5 and 300 and a total of 1500.5.
                            l_strLine = Regex.Split(ecl.EC, ":").ToList();

                            l_strLabReqLine = Regex.Split(ecl.LR, ":").ToList();

                            // The labor list is indexed with the cost list's positions, so the
                            // labor string needs at least as many periods as the cost string.
                            if (l_strLine.Count > 0 && l_strLabReqLine.Count > 0)
                            {
                                for (int i = 0; i < l_strLine.Count; i++)
                                {
                                    double res_MonthEstCostTry = 0;
                                    // An entry that does not parse, including an empty entry
                                    // between two colons, counts as 0 but still occupies a month
                                    // position.
                                    if (!double.TryParse(l_strLine[i], style, provider, out res_MonthEstCostTry))
                                        res_MonthEstCostTry = 0;

                                    double res_MonthLabReqTry = 0;
                                    if (!double.TryParse(l_strLabReqLine[i], style, provider, out res_MonthLabReqTry))
                                        res_MonthLabReqTry = 0;

                                    res_EstCost += res_MonthEstCostTry;
                                    l_dblResourceMonthEstCost.Add(res_MonthEstCostTry);
                                    // Only labor resources accumulate labor cost and requirement,
                                    // and only they add values to the labor-requirement month
                                    // list.
                                    if (blIsLabType)
                                    {
                                        res_EstCostLabor += res_MonthEstCostTry;
                                        res_LabReq += res_MonthLabReqTry;
                                        l_dblResourceMonthLabReq.Add(res_MonthLabReqTry);
                                    }
                                }
                            }
                        }
                        catch (Exception e)
                        {
                            string ess = e.Message;
                            throw;
                        }
                    }
                    treeRes.EstimatedCost = res_EstCost;

                    // Non-labor resources keep their default LaborRequirement.
                    if (blIsLabType)
                        treeRes.LaborRequirement = res_LabReq;

                    treeRes.FillEstimatedCostMonths(l_dblResourceMonthEstCost);

                    // For non-labor resources this list is empty.
                    treeRes.FillLaborRateMonths(l_dblResourceMonthLabReq);
                    
                    // Resource type strings map through GetPbsTreeResourceType(string), where only
                    // Labor, Material and Other Cost are recognized.
                    treeRes.SetResourceType(GetPbsTreeResourceType(b.ResType));

                    treeRes.FiscalMonth = currFM;

                    treeAct.myRes.Add(treeRes);
                    // Adds this resource's totals to the current activity's running sums.
                    dblResEstCost += res_EstCost;
                    dblResEstCostLabor += res_EstCostLabor;
                    dblResLRLabor += res_LabReq;
                }
            }//end fot
            // The last activity never sees a following id change, so its sums are written here.
            if (treeAct != null)
            {
                treeAct.EstimatedCost = dblResEstCost;
                treeAct.EstimatedCostLabor = dblResEstCostLabor;
                treeAct.LaborRequirement = dblResLRLabor;
            }
            // Likewise, the last cost object is attached and added here.
            if (l_actList != null && treeCO != null)
            { //add last data to treeview
                treeCO.SetActList(l_actList);
                pbsTreeList.coList.Add(treeCO);
            }
        }

        /// <summary>
        /// Reads one row per cost object of the open project: tree order, indent, the project's
        /// estimated cost and the definition name in the language chosen by GetLCID.
        /// </summary>
        public void GetCOTreeData(ref DataSet ds)
        {
            // The project is matched by name and owner user name. The comma-separated FROM list
            // with WHERE conditions acts as inner joins, so a cost object with no definition
            // string in that language is left out.
            string sql_select = @"  SELECT co.CostObjectId,
       co.Name as COName,
       cod.ShortName as COIntName,
      tk.TreeKeyOrder as COOrder,
      tk.Indent as COIndent,
      p.EstimatedCost as EstCost, 
      cods.Name as CODefName
  FROM Projects p,
      Users u,
      CostObjects co,
      TreeKey tk, 
      CostObjectDefinitions cod, 
      CostObjectDefinitionStrings cods
WHERE p.Name = @ProjectName
   AND p.Owner = u.UserId
   AND u.UserName = @Owner
   AND co.ProjectId = p.ProjectId
  AND co.CostObjectId = tk.CostObjectId
  AND co.CostObjectDefinitionId = cod.CostObjectDefinitionId
   AND co.CostObjectDefinitionId = cods.CostObjectDefinitionId
   AND cods.LanguageCode = @langCode ";


            string lcID = GetLCID();
            string connstr = GetConnectionString();

            // SqlDataAdapter.Fill opens the connection itself when it is closed and closes it
            // again afterwards.
            SqlConnection conn = new SqlConnection(connstr);
            SqlCommand cmd = new SqlCommand(sql_select, conn);
            cmd.Parameters.AddWithValue("@ProjectName", _tpProj.Name);
            cmd.Parameters.AddWithValue("@Owner", _tpProj.OwnerName);
            cmd.Parameters.AddWithValue("@langCode", lcID);//"1033" "1042" "2052"

            SqlDataAdapter da = new SqlDataAdapter();
            da.SelectCommand = cmd;
            // The adapter names its first result set Table; this mapping stores it as coTreeData,
            // the name FillPbsTreeListFromDB reads.
            da.TableMappings.Add("Table", "coTreeData");

            da.Fill(ds);
        }

        /// <summary>
        /// Reads one row per resource: its activity, cost-object and definition names, activity
        /// type, dates and tree orders. Cost objects without activities, or activities without
        /// resources, produce no rows.
        /// </summary>
        public void GetCOData(ref DataSet ds)
        {
            string langCode = GetLCID();
            string sql_select = @"  SELECT co.CostObjectId,
       co.Name as COName,
       cod.ShortName as COIntName,
      a.ActivityId as ActId,
      a.Name as ActName,
      ad.ShortName as ActIntName,
      ads.Name as ActDefName, 
      at.Value as ActType,
      aad.TreeOrder as ActOrder,
      a.CalculatedStartDate ActSD,
      a.CalculatedEndDate as ActED,
      r.ResourceId as ResId,
      r.Name as ResName, 
      rpd.ShortName as ResIntName, 
      rpds.Name as ResDefName, 
      rpad.TreeOrder as ResOrder, 
      rt.Value as ResType,
      tk.TreeKeyOrder as COOrder,
      tk.Indent as COIndent
  FROM Projects p,
      Users u,
      CostObjects co,
      Activities a,
      Resources r, 
      ActivityDefinitions ad, 
      ActivityAssignmentDefinitions aad, 
      ActivityDefinitionStrings ads, 
      ActivityTypes at, 
      ResourcePoolDefinitions rpd, 
      ResourcePoolAssignmentDefinitions rpad, 
      ResourcePoolDefinitionStrings rpds, 
      ResourceTypes rt, 
      TreeKey tk, 
      CostObjectDefinitions cod
WHERE p.Name = @ProjectName
   AND p.Owner = u.UserId
   AND u.UserName = @Owner
   AND co.ProjectId = p.ProjectId
  AND co.CostObjectId = a.CostObjectId
  AND co.CostObjectId = tk.CostObjectId
  AND co.CostObjectDefinitionId = cod.CostObjectDefinitionId
  AND a.ActivityId = r.ActivityId
  AND a.ActivityAssignmentDefinitionId = aad.ActivityAssignmentDefinitionId 
   AND ad.ActivityDefinitionId = aad.ActivityDefinitionId
  AND ad.ActivityDefinitionId = ads.ActivityDefinitionId
  AND ads.LanguageCode = @langCode1 
   AND ad.Type = at.Id
  AND r.ResourcePoolAssignmentDefinitionId = rpad.ResourcePoolAssignmentDefinitionId
  AND rpd.ResourcePoolDefinitionId = rpad.ResourcePoolDefinitionId
  AND rpd.ResourcePoolDefinitionId = rpds.ResourcePoolDefinitionId 
   AND rpds.LanguageCode = @langCode2 
   AND rpd.Type = rt.Id";

            string connstr = GetConnectionString();

            SqlConnection conn = new SqlConnection(connstr);
            SqlCommand cmd = new SqlCommand(sql_select, conn);
            cmd.Parameters.AddWithValue("@ProjectName", _tpProj.Name);
            cmd.Parameters.AddWithValue("@Owner", _tpProj.OwnerName);
            // The same language code is bound twice, once for activity definition strings and once
            // for resource definition strings.
            cmd.Parameters.AddWithValue("@langCode1", langCode);//"1033" "1042" "2052"
            cmd.Parameters.AddWithValue("@langCode2", langCode);//"1033" "1042" "2052"

            SqlDataAdapter da = new SqlDataAdapter();
            da.SelectCommand = cmd;
            // Stored as coData.
            da.TableMappings.Add("Table", "coData");

            da.Fill(ds);
        }

        /// <summary>
        /// Reads each resource's cost and requirement period strings. No language filter is
        /// applied, since no definition names are selected.
        /// </summary>
        public void GetResourcePeriodData(ref DataSet ds)
        {
            string sql_select = @"SELECT r.ResourceId,
       r.EstimatedCostPeriodData as ResEC,
       r.RequirementsPeriodData as ResLR
  FROM Projects p,
      Users u,
      CostObjects co,
      Activities a,
      Resources r
WHERE p.Name = @ProjectName
   AND p.Owner = u.UserId
  AND u.UserName = @Owner
   AND co.ProjectId = p.ProjectId
  AND co.CostObjectId = a.CostObjectId
  AND a.ActivityId = r.ActivityId";

            string connstr = GetConnectionString();

            SqlConnection conn = new SqlConnection(connstr);
            SqlCommand cmd = new SqlCommand(sql_select, conn);
            cmd.Parameters.AddWithValue("@ProjectName", _tpProj.Name);
            cmd.Parameters.AddWithValue("@Owner", _tpProj.OwnerName);

            SqlDataAdapter da = new SqlDataAdapter();
            da.SelectCommand = cmd;
            // Stored as resourcePeriodData, whose row count decides the Project not calculated
            // check.
            da.TableMappings.Add("Table", "resourcePeriodData");

            da.Fill(ds);
        }

        /// <summary>
        /// Reads each cost object's inputs with value, units, notes, display order and data-type
        /// short name. Names use the language stored in DBProperties, not the one from GetLCID.
        /// </summary>
        public void GetInputData(ref DataSet ds)
        {
            string sql_select = @"SELECT co.CostObjectId as COId,
       coi.CostObjectInputId as Id,
       coi.NoteText as Notes,
       coi.Units as Units,
       coi.Value as Value,
       coids.Name as Name,
       coid.DisplayOrder,
       dt.ShortName as DataType
 FROM Projects p,
      Users u,
      CostObjects co,
      CostObjectInputs coi,
      CostObjectInputDefinitions coid,
      CostObjectInputDefinitionStrings coids, 
      DataTypes dt, 
      DBProperties dbp
WHERE p.Name = @ProjectName
   AND p.Owner = u.UserId
  AND u.UserName = @Owner
   AND co.ProjectId = p.ProjectId
  AND coi.CostObjectId = co.CostObjectId
  AND coid.CostObjectInputDefinitionId = coi.CostObjectInputDefinitionId 
   AND coid.CostObjectInputDefinitionId = coids.CostObjectInputDefinitionId 
   AND coids.LanguageCode = dbp.LanguageCode 
   AND coid.Type = dt.ValueType ";

            string connstr = GetConnectionString();

            SqlConnection conn = new SqlConnection(connstr);
            SqlCommand cmd = new SqlCommand(sql_select, conn);
            cmd.Parameters.AddWithValue("@ProjectName", _tpProj.Name);
            cmd.Parameters.AddWithValue("@Owner", _tpProj.OwnerName);

            SqlDataAdapter da = new SqlDataAdapter();
            da.SelectCommand = cmd;
            da.TableMappings.Add("Table", "inputData");

            da.Fill(ds);
        }

        /// <summary>
        /// Same shape as GetInputData for cost-object outputs, stored as metricData.
        /// </summary>
        public void GetMetricData(ref DataSet ds)
        {
            string sql_select = @"SELECT co.CostObjectId as COId,
       coo.CostObjectOutputId as Id,
       coo.Units,
       coo.Value,
       coods.Name,
       cood.DisplayOrder,
       dt.ShortName as DataType
 FROM Projects p,
      Users u,
      CostObjects co,
      CostObjectOutputs coo,
      CostObjectOutputDefinitions cood,
      CostObjectOutputDefinitionStrings coods, 
      DataTypes dt, 
      DBProperties dbp
WHERE p.Name = @ProjectName
   AND p.Owner = u.UserId
  AND u.UserName = @Owner
  AND co.ProjectId = p.ProjectId
  AND co.CostObjectId = coo.CostObjectId
  AND coo.CostObjectOutputDefinitionId = cood.CostObjectOutputDefinitionId 
   AND cood.CostObjectOutputDefinitionId = coods.CostObjectOutputDefinitionId 
   AND coods.LanguageCode = dbp.LanguageCode 
   AND cood.Type = dt.ValueType";

            string connstr = GetConnectionString();

            SqlConnection conn = new SqlConnection(connstr);
            SqlCommand cmd = new SqlCommand(sql_select, conn);
            cmd.Parameters.AddWithValue("@ProjectName", _tpProj.Name);
            cmd.Parameters.AddWithValue("@Owner", _tpProj.OwnerName);

            SqlDataAdapter da = new SqlDataAdapter();
            da.SelectCommand = cmd;
            da.TableMappings.Add("Table", "metricData");

            da.Fill(ds);
        }

        /// <summary>
        /// Must run before any SQL-based method, since GetConnectionString resolves this name.
        /// </summary>
        public void SetConnectionName(string conName)
        {
            ConnectionName = conName;
        }

        /// <summary>
        /// Returns true only when a UseDB.txt file exists in the given folder and a count query
        /// against DBProperties succeeds. Any exception while building the connection or running
        /// the query yields false.
        /// </summary>
        public bool CanConnectDB(string path)
        {
            bool blOut = true;
            
            string strPath = path;
            // For example, C:\App becomes C:\App\UseDB.txt. Last() throws on an empty path,
            // outside the try block below.
            if (strPath.Last() != '\\')
                strPath += "\\";
            strPath += "UseDB.txt";

            if (!File.Exists(strPath))
                return false;

            try
            {
                string sql_select = @"SELECT count(*) from DBProperties ";
                string connstr = GetConnectionString();
                // The logged string has its password masked by HidePassword.
                log.AddMessage(string.Format("TPBridge.CanConnectDB: connection string: {0}", HidePassword(connstr)));
                SqlConnection conn = new SqlConnection(connstr);
                SqlCommand cmd = new SqlCommand(sql_select, conn);
                conn.Open();
                SqlDataReader rd = cmd.ExecuteReader();
                // The rows are read and discarded; only the absence of an exception matters.
                while (rd.Read())//just one result
                {
                }

                conn.Close();
            }
            catch
            {
                blOut = false;
            }

            return blOut;
        }

        public void ConfigureEnvironment()
        {
        }
        /// <summary>
        /// Creates a license manager for a fixed entity type and language id. It reports success
        /// when the manager returns no error message, and any exception also yields false.
        /// </summary>
        public bool IsTPLicensed()
        {
            bool blOk = true;

            try
            {
                LogMsg("TPBridge:IsTPLicensed start", "Normal");
                // Stored in the static field, replacing any earlier instance.
                m_licenseManager = new LicenseManager.CPLicenseManager(LicenseManager.CPLicenseManager.FRAMEWORK_ENTITY_TYPE_TRUEMAPPER_M,
                                                         1033u);
                LogMsg("TPBridge:IsTPLicensed Initialized license checked out", "Verbose");
                if (!string.IsNullOrEmpty(m_licenseManager.GetErrorMessage()))
                {
                    blOk = false;
                    LogMsg("TPBridge:IsTPLicensed Error: " + m_licenseManager.GetErrorMessage(), "Normal");
                }
                else
                {
                    LogMsg("TPBridge:IsTPLicensed Initialized license Checked in", "Verbose");
                }
            }
            catch (Exception e)
            {
                LogMsg("TPBridge:IsTPLicensed Error: " + e.ToString(), "Normal");
                blOk = false;
            }

            return blOk;
        }
        /// <summary>
        /// Saves each cost-object definition's small icon through the handler, keyed by the
        /// definition's internal name, using a separate application object that is closed
        /// afterwards.
        /// </summary>
        public void UpdateImages(IImageHandler imgH)
        {
            LogMsg("TPBridge.UpdateImages start", "Normal");
            try
            {
                // This local variable hides the _tpApp field, so the bridge's own application is
                // neither used nor replaced.
                TruePlanningApi_16_4.Application _tpApp = new TruePlanningApi_16_4.Application();

                TruePlanningApi_16_4.CostObjectDefinitions cds = _tpApp.CostObjectDefinitions;
                foreach (TruePlanningApi_16_4.CostObjectDefinition cd in cds)
                {
                    var img = cd.SmallIcon;
                    LogMsg(string.Format("TPBridge.UpdateImages Add: {0}", cd.InternalName), "Verbose");
                    // The icon value is cast to a byte array; any other type throws and ends the
                    // loop.
                    imgH.SaveImage((byte[])img, cd.InternalName);
                }

                _tpApp.CloseApplication();
            }
            catch (Exception e)
            {
                // Exceptions are caught and not rethrown. Icons saved before a failure remain, and
                // the completion message is still logged.
                string ess = e.Message;
            }
            LogMsg("TPBridge.UpdateImages Complete", "Normal");
        }
        #endregion

        #region helpers
        /// <summary>
        /// Maps the API activity enum: OperationAndSupport becomes Maintenance, and values without
        /// a case stay Undefined.
        /// </summary>
        private PBSTreeAct.ActivityType GetActType(TruePlanningApi_16_4.ActivityTypeEnum inType)
        {
            PBSTreeAct.ActivityType outType = PBSTreeAct.ActivityType.Undefined;
            switch (inType)
            {
                case TruePlanningApi_16_4.ActivityTypeEnum.Development:
                    outType = PBSTreeAct.ActivityType.Development;
                    break;
                case TruePlanningApi_16_4.ActivityTypeEnum.Production:
                    outType = PBSTreeAct.ActivityType.Production;
                    break;
                case TruePlanningApi_16_4.ActivityTypeEnum.OperationAndSupport:
                    outType = PBSTreeAct.ActivityType.Maintenance;
                    break;

            }
            return outType;
        }

        /// <summary>
        /// String form of the same mapping; names must match exactly, otherwise the result is
        /// Undefined.
        /// </summary>
        private PBSTreeAct.ActivityType GetActType(string inType)
        {
            PBSTreeAct.ActivityType outType = PBSTreeAct.ActivityType.Undefined;

            switch (inType)
            {
                case "Development":
                    outType = PBSTreeAct.ActivityType.Development;
                    break;
                case "Production":
                    outType = PBSTreeAct.ActivityType.Production;
                    break;
                case "Maintenance":
                    outType = PBSTreeAct.ActivityType.Maintenance;
                    break;

            }
            return outType;
        }

        /// <summary>
        /// API fill path. It walks the project's cost objects in collection order, numbering them
        /// from 1, and reads costs, resources, month vectors, inputs and metrics from the object
        /// model.
        /// </summary>
        private void FillPbsTreeListOrig(ref PBSTreeList pbsTreeList, LaunchPadUtility.LifeCylcleList lcList)
        {
            int currFM = _tpProj.FiscalYear;

            //Load Tree
            int iCOOrder = 1;
            foreach (TruePlanningApi_16_4.CostObject co in _tpProj.CostObjects)
            {
                PBSTreeCO treeCO = new PBSTreeCO(log);

                treeCO.Order = iCOOrder;
                treeCO.DefinitionName = co.Definition.Name;
                treeCO.InternalName = co.Definition.InternalName;

                treeCO.Id = new Guid(co.Id);
                // A new random UniqueId is generated on every fill, so it differs between runs for
                // the same cost object.
                treeCO.UniqueId = Guid.NewGuid();
                // The API's Level serves as the indent.
                treeCO.Indent = co.Level;
                treeCO.Name = co.Name;
                treeCO.EstimatedCost = Convert.ToDouble(co.EstimatedCost);
                treeCO.LaborRequirement = Convert.ToDouble(co.LaborRequirement);
                treeCO.Note = co.Note;
                treeCO.isParent = false;

                List<PBSTreeAct> actList = new List<PBSTreeAct>();
                double actTotal = 0;

                int actListCount = 1;

                foreach (TruePlanningApi_16_4.Activity a in co.Activities)
                {

                    PBSTreeAct act = new PBSTreeAct(myStringMapper, log);
                    act.Id = new Guid(a.Id);
                    act.Name = a.Name;
                    act.DefinitionName = a.Definition.Name;
                    act.InternalName = a.Definition.InternalName;
                    // The type string is the internal name of the application's activity type
                    // whose id the definition holds, which requires _tpApp to be open.
                    act.TypeStr = _tpApp.ActivityTypes.ItemById(a.Definition.ActivityType).InternalName;
                    // Activities are numbered from 1 within each cost object, in collection order.
                    act.Order = actListCount;
                    act.EstimatedCost = Convert.ToDouble(a.EstimatedCost);
                    act.LaborRequirement = a.LaborRequirement;

                    act.ParentId = new Guid(co.Id);
                    double actLabSum = 0;
                    // Each labor resource's cost is added to actLabSum. For example, labor
                    // resources of 40 and 60 plus a material of 25 give EstimatedCostLabor 100.
                    foreach (TruePlanningApi_16_4.Resource r in a.Resources)
                    {
                        //calculate sum of Labor for each activity
                        if (r.Definition.ResourceType == TruePlanningApi_16_4.ResourceTypes.Labor)
                            actLabSum += Convert.ToDouble(r.EstimatedCost);

                        PBSTreeResource res = new PBSTreeResource(log);
                        res.Name = r.Name;
                        res.DefinitionName = r.Definition.Name;
                        res.InternalName = r.Definition.InternalName;
                        res.Id = new Guid(r.Id);
                        res.EstimatedCost = Convert.ToDouble(r.EstimatedCost);

                        if (r.Definition.ResourceType == TruePlanningApi_16_4.ResourceTypes.Labor)
                            res.LaborRequirement = r.LaborRequirement;

                        res.SetResourceType(GetPbsTreeResourceType(r.Definition.ResourceType));

                        // Every resource takes its activity's calculated start date.
                        res.StartDate = a.CalculatedStartDate;
                        res.FiscalMonth = currFM;
                        List<double> vecMonths = new List<double>();
                        // Each vector element is converted to double, giving one entry per period.
                        foreach (object d in r.EstimatedCostVector)
                        {
                            vecMonths.Add(Convert.ToDouble(d));
                        }

                        res.FillEstimatedCostMonths(vecMonths);

                        vecMonths.Clear();
                        foreach (object d in r.LaborRequirementVector)
                        {
                            vecMonths.Add(Convert.ToDouble(d));
                        }

                        res.FillLaborRateMonths(vecMonths);

                        act.myRes.Add(res);
                    }
                    act.EstimatedCostLabor = actLabSum;
                    // actTotal sums labor cost over all activities and becomes the cost object's
                    // EstimatedCostLabor.
                    actTotal += actLabSum;

                    actList.Add(act);
                    actListCount++;
                }
                treeCO.SetActList(actList);
                treeCO.EstimatedCostLabor = actTotal;

                //fill inputs List
                List<PBSTreeInput> inList = new List<PBSTreeInput>();
                foreach (TruePlanningApi_16_4.Input i in co.Inputs)
                {

                    PBSTreeInput interi = new PBSTreeInput();
                    interi.Id = new Guid(i.Id);
                    interi.Name = i.Name;
                    interi.DefinitionName = i.Definition.Name;
                    interi.InternalName = i.Definition.InternalName;
                    interi.Unit = i.Unit;
                    // A null value leaves the input's Value unassigned.
                    if (i.Value != null)
                    {
                        interi.Value = Utility.GetStr(i.Value);
                    }
                    interi.Note = i.Note;
                    // Here the flags come from the API definition's DataType and from the input's
                    // unit.
                    interi.IsCurrencyType = IsInputCurrency(i);
                    interi.IsHoursType = IsInputHoursBased(i);
                    interi.IsLifeCycle = lcList.IsInputLifeCycle(treeCO.InternalName, interi.InternalName);

                    inList.Add(interi);
                }
                treeCO.SetInputsList(inList);

                //fill metrics
                List<PBSTreeMetric> metList = new List<PBSTreeMetric>();
                foreach (TruePlanningApi_16_4.Metric m in co.Metrics)
                {

                    PBSTreeMetric mettr = new PBSTreeMetric();
                    mettr.Id = new Guid(m.Id);
                    mettr.Name = m.Name;
                    mettr.DefinitionName = m.Definition.Name;
                    mettr.InternalName = m.Definition.InternalName;
                    mettr.Unit = m.Unit;
                    if (m.Value != null)
                    {
                        mettr.Value = Utility.GetStr(m.Value);
                    }
                    // Metric flags use IsMetricCurrency and IsMetricHourBased, whose unit test
                    // looks only for HOUR.
                    mettr.IsCurrencyType = IsMetricCurrency(m);
                    mettr.IsHoursType = IsMetricHourBased(m);
                    mettr.IsLifeCycle = lcList.IsMetricLifeCycle(treeCO.InternalName, mettr.InternalName);

                    metList.Add(mettr);
                }
                treeCO.SetMetrics(metList);

                pbsTreeList.coList.Add(treeCO);
                iCOOrder++;
            }
        }

        /// <summary>
        /// True for the five currency data types.
        /// </summary>
        private bool IsMetricCurrency(TruePlanningApi_16_4.Metric m)
        {
            bool blIsCurr = false;
            TruePlanningApi_16_4.MetricDefinition def = m.Definition;
            if (def.DataType == TruePlanningApi_16_4.DataTypes.Currency
                || def.DataType == TruePlanningApi_16_4.DataTypes.CurrencyPerArea
                || def.DataType == TruePlanningApi_16_4.DataTypes.CurrencyPerSoftwareSize
                || def.DataType == TruePlanningApi_16_4.DataTypes.CurrencyPerUnitWeight
                || def.DataType == TruePlanningApi_16_4.DataTypes.CurrencyRate)
            {
                blIsCurr = true;
            }
            return blIsCurr;
        }

        /// <summary>
        /// True for the five time data types, or when the unit contains HOUR in any case; for
        /// example, a unit of Labor Hours counts.
        /// </summary>
        private bool IsMetricHourBased(TruePlanningApi_16_4.Metric m)
        {
            bool blIsHoursType = false;
            TruePlanningApi_16_4.MetricDefinition def = m.Definition;
            if (def.DataType == TruePlanningApi_16_4.DataTypes.HoursPerSoftwareSize
                || def.DataType == TruePlanningApi_16_4.DataTypes.Availability
                || def.DataType == TruePlanningApi_16_4.DataTypes.Duration
                || def.DataType == TruePlanningApi_16_4.DataTypes.TimeWorked
                || def.DataType == TruePlanningApi_16_4.DataTypes.Work)
            {
                blIsHoursType = true;
            }
            if (m.Unit.ToUpper().Contains("HOUR"))
                blIsHoursType = true;

            return blIsHoursType;
        }

        /// <summary>
        /// Like IsMetricHourBased, but a unit containing DAY also counts, so Work Days is
        /// hours-based.
        /// </summary>
        private bool IsInputHoursBased(TruePlanningApi_16_4.Input inI)
        {
            bool blIsHoursType = false;
            TruePlanningApi_16_4.InputDefinition def = inI.Definition;
            if (def.DataType == TruePlanningApi_16_4.DataTypes.Availability
                || def.DataType == TruePlanningApi_16_4.DataTypes.Duration
                || def.DataType == TruePlanningApi_16_4.DataTypes.HoursPerSoftwareSize
                || def.DataType == TruePlanningApi_16_4.DataTypes.TimeWorked
                || def.DataType == TruePlanningApi_16_4.DataTypes.Work)
            {
                blIsHoursType = true;
            }
            if (inI.Unit.ToUpper().Contains("HOUR") || inI.Unit.ToUpper().Contains("DAY"))
                blIsHoursType = true;

            return blIsHoursType;
        }

        /// <summary>
        /// Checks the same five currency data types as IsMetricCurrency.
        /// </summary>
        private bool IsInputCurrency(TruePlanningApi_16_4.Input inI)
        {

            bool blIsCurr = false;
            TruePlanningApi_16_4.InputDefinition def = inI.Definition;
            if (def.DataType == TruePlanningApi_16_4.DataTypes.Currency
                || def.DataType == TruePlanningApi_16_4.DataTypes.CurrencyPerArea
                || def.DataType == TruePlanningApi_16_4.DataTypes.CurrencyPerSoftwareSize
                || def.DataType == TruePlanningApi_16_4.DataTypes.CurrencyPerUnitWeight
                || def.DataType == TruePlanningApi_16_4.DataTypes.CurrencyRate)
            {
                blIsCurr = true;
            }
            return blIsCurr;
        }

        /// <summary>
        /// Labor, Material and OtherCost map to their domain values; everything else is Undefined.
        /// </summary>
        private PBSTreeResource.PBSTreeResourceType GetPbsTreeResourceType(TruePlanningApi_16_4.ResourceTypes rType)
        {
            PBSTreeResource.PBSTreeResourceType pbsType = PBSTreeResource.PBSTreeResourceType.Undefined;

            switch (rType)
            {

                case TruePlanningApi_16_4.ResourceTypes.Labor:
                    pbsType = PBSTreeResource.PBSTreeResourceType.Labor;
                    break;
                case TruePlanningApi_16_4.ResourceTypes.Material:
                    pbsType = PBSTreeResource.PBSTreeResourceType.Material;
                    break;
                case TruePlanningApi_16_4.ResourceTypes.OtherCost:
                    pbsType = PBSTreeResource.PBSTreeResourceType.OtherCost;
                    break;
                default:
                    pbsType = PBSTreeResource.PBSTreeResourceType.Undefined;
                    break;

            }
            return pbsType;
        }

        /// <summary>
        /// Returns the current thread culture's LCID as a string when it is 1033, 1042 or 2052, and
        /// 1033 otherwise. The result is the language code used in the definition-string queries.
        /// </summary>
        private string GetLCID()
        {
            string lcID = System.Threading.Thread.CurrentThread.CurrentCulture.LCID.ToString();

            string lcIDret = lcID;

            switch (lcID)
            {
                case "1033":
                    break;
                case "1042":
                    break;
                case "2052":
                    break;
                default:
                    lcIDret = "1033";
                    break;
            }
            return lcIDret;
        }

        /// <summary>
        /// Builds a SQL Server connection string from the named connection's server and database.
        /// It uses integrated security when the API's own connection string contains Integrated
        /// Security=SSPI, and otherwise a SQL login with fixed credentials. Both forms set a
        /// 30-second timeout.
        /// </summary>
        private string GetConnectionString()
        {
            // ConnectionName must already be set through SetConnectionName.
            TruePlanningApi_16_4.Connection con = _tpApp.Connections.ItemByName(ConnectionName);
            string serv = con.DataServer;
            string bname = con.DataBase;
            string secLevel = con._GetConnectionString();

            string sss = string.Empty;
            if (secLevel.Contains("Integrated Security=SSPI"))
            {
                sss = "Data Source=" + serv + ";Initial Catalog=" + bname + ";Integrated Security=SSPI;Connection Timeout=30";
            }
            else {
                sss = "Data Source=" + serv + ";Initial Catalog=" + bname + ";User Id=TruePlanningAdmin;Password=PASSWORD_PLACEHOLDER;Connection Timeout=30";
            }

            // The logged copy has its password masked.
            string outMsg = string.Format("Connection Name: {0}, Server: {1}, dbName: {2}, Full string: {3}", ConnectionName, serv, bname, HidePassword(sss));
            log.AddMessage(outMsg);
            return sss;
        }

        /// <summary>
        /// Replaces everything from Password= up to the next semicolon. For example, User
        /// Id=a;Password=abc;Connection Timeout=30 becomes User Id=a;Password=*****;Connection
        /// Timeout=30.
        /// </summary>
        private string HidePassword(string connStr)
        {
            return Regex.Replace(connStr, "Password=[^;]*", "Password=*****");
        }

        /// <summary>
        /// String overload used by the SQL path with DataTypes short names. Besides the five exact
        /// names, any name containing HOUR or DAY in any case counts, so HoursPerSoftwareSize
        /// matches both tests.
        /// </summary>
        private bool IsInputHoursBased(string type)
        {
            bool blIsHoursType = false;
            if (type == "Availability" ||
                type == "Duration" || 
                type == "HoursPerSoftwareSize" || 
                type == "TimeWorked" || 
                type == "Work")
            {
                blIsHoursType = true;
            }
            if (type.ToUpper().Contains("HOUR") || type.ToUpper().Contains("DAY"))
                blIsHoursType = true;

            return blIsHoursType;
        }

        /// <summary>
        /// True for any short name containing Currency, compared case-sensitively; CurrencyRate is
        /// true, while lowercase currency is false.
        /// </summary>
        private bool IsInputCurrency(string type)
        {

            bool blIsCurr = false;
            if (type.Contains("Currency"))
            {
                blIsCurr = true;
            }
            return blIsCurr;
        }

        /// <summary>
        /// Matches resource type strings from the SQL path exactly. Other Cost needs its space, so
        /// OtherCost maps to Undefined.
        /// </summary>
        private PBSTreeResource.PBSTreeResourceType GetPbsTreeResourceType(string rType)
        {
            PBSTreeResource.PBSTreeResourceType pbsType = PBSTreeResource.PBSTreeResourceType.Undefined;

            switch (rType)
            {

                case "Labor":
                    pbsType = PBSTreeResource.PBSTreeResourceType.Labor;
                    break;
                case "Material":
                    pbsType = PBSTreeResource.PBSTreeResourceType.Material;
                    break;
                case "Other Cost":
                    pbsType = PBSTreeResource.PBSTreeResourceType.OtherCost;
                    break;
                default:
                    pbsType = PBSTreeResource.PBSTreeResourceType.Undefined;
                    break;

            }
            return pbsType;
        }
        /// <summary>
        /// Gives the same mapping as GetActType(string), with an explicit default case.
        /// </summary>
        private PBSTreeAct.ActivityType GetPbsTreeActivityType(string aType)
        {
            PBSTreeAct.ActivityType pbsType = PBSTreeAct.ActivityType.Undefined;

            switch (aType)
            {

                case "Development":
                    pbsType = PBSTreeAct.ActivityType.Development;
                    break;
                case "Production":
                    pbsType = PBSTreeAct.ActivityType.Production;
                    break;
                case "Maintenance":
                    pbsType = PBSTreeAct.ActivityType.Maintenance;
                    break;
                default:
                    pbsType = PBSTreeAct.ActivityType.Undefined;
                    break;

            }
            return pbsType;
        }

        /// <summary>
        /// Logging that does nothing until SetLog has supplied a log; detail carries a level string
        /// such as Normal or Verbose.
        /// </summary>
        private void LogMsg(string msg, string detail)
        {
            if (log != null)
                log.AddMessage(msg, detail);
        }

        #endregion
    }
}

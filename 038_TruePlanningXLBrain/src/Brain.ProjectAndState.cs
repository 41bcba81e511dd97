/*
 * Builds the cost-object catalog from input and metric definitions, drives a full project
 * calculation, and holds the project, message and save state around it. FillCOListFromDB merges
 * the results of GetInputData, GetMetricData and GetActResDataInternal into one list sorted by
 * name. GetCatalogTreeData groups that list into families for a tree. CalculateProject validates
 * the workbook, pushes each sheet's data through the Update* calls, recalculates, and fills Excel
 * back, with AutoCalc switched off for the duration. Save, SaveAs and Stop keep TPFileName and
 * TPProjectDirty consistent, and CheckSheetIsSetUpForCalibration returns a resource key naming the
 * first calibration setup problem.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Text;
using TruePlanningXLDomain;
using TruePlanningXLDAL;

namespace TruePlanningXLBrain
{
    public partial class Brain : IBrain
    {
        /// <summary>
        /// Returns a new list on each call, sorted by Name. Inputs are grouped first, then metrics,
        /// then activities, resources and notes are added. Inputs match a cost object on both Name
        /// and FamilyName, while metrics match on Name alone and take the first hit. A cost object
        /// that appears only in the metric data therefore has no family name and none of the
        /// worksheet-set, link or include inputs.
        /// </summary>
        public List<CostObjectDef> FillCOListFromDB()
        {
            var costObjectListDB = new List<CostObjectDef>();
            
            //Inputs first because the inputs determine what the valid metrics defs will be.
            foreach (var id in GetInputData())
            {
                // Inputs whose IsTemporal is 1 are skipped entirely, so they never create a cost
                // object or a unit input.
                if (id.IsTemporal != 1)
                {
                    CostObjectDef cd = null;

                    // The same COType under two different family names yields two separate cost
                    // objects.
                    IEnumerable<CostObjectDef> coDef = costObjectListDB.Where(z => (z.Name == id.COType && z.FamilyName == id.FamilyName));
                    if (coDef.Count() > 0)
                    {
                        CostObjectDef currCostObj = coDef.First();
                        if (currCostObj != null)
                        {
                            // A separator row still locates or creates its cost object, but it is
                            // never added as an input.
                            if (id.IsSeperator == 0)
                            {
                                currCostObj.AddInput(id);
                            }
                            cd = currCostObj;
                        }
                    }
                    else
                    {
                        //not found so create it and add it
                        CostObjectDef newCo = new CostObjectDef() { Name = id.COType, FamilyName = id.FamilyName };
                        cd = newCo;
                        if (id.IsSeperator == 0)
                        {
                            // The first input is added before the three shared attribute inputs
                            // below, so it comes first in the new object's input list.
                            newCo.AddInput(id);//metrics defs will be added after the inputs are all read in.
                        }

                        //Add in worksheet set, link, and include attributes

                        newCo.AddInput(GetWorksheetSetInput());
                        newCo.AddInput(GetLinkInput());
                        newCo.AddInput(GetIncludeInput());
                        costObjectListDB.Add(newCo);
                    }
                    //add a unit that goes with each input
                    if (id.Units.Count() > 0)
                    {
                        if (id.IsSeperator == 0)
                        {
                            var inputName = id.Name + ".Unit";
                            var internalInputName = id.InternalName + ".Unit";
                            // The unit input starts as a copy of the source input and only its two
                            // names are changed, so it keeps the source's other properties.
                            var i2 = new InputDef(id);
                            i2.Name = inputName;
                            i2.InternalName = internalInputName;
                            cd.AddInput(i2);
                           
                        }
                    }
                }
            }
            //now add in the Metrics and do the work-back for global vars.
            foreach (var md in GetMetricData())
            {
                // Only the name is compared here, so with two families sharing a COType, metrics
                // go to whichever of them was created first.
                IEnumerable<CostObjectDef> coDef = costObjectListDB.Where(z => (z.Name == md.COType));
                if (coDef.Count() > 0)
                {
                    CostObjectDef currCostObj = coDef.First();
                    if (currCostObj != null)
                    {
                        
                        // As with inputs, a separator metric still creates a missing cost object
                        // but adds no metric.
                        if (md.IsSeparator == 0)
                        {
                            currCostObj.AddMetric(md);
                        }
                    }
                }
                else
                {
                    //not found so create it and add it
                    CostObjectDef newCo = new CostObjectDef() { Name = md.COType};
                    if (md.IsSeparator == 0)
                    {
                        newCo.AddMetric(md);
                    }
                    costObjectListDB.Add(newCo);
                }
            }
            // Passed by ref, so the call can add to or replace the list; the sort below covers
            // whatever it adds.
            GetActResDataInternal(ref costObjectListDB);//put the activities, resources, and note objects in the CostObject list
            // OrderBy is stable, so cost objects with equal names keep their creation order.
            costObjectListDB = costObjectListDB.OrderBy(z => z.Name).ToList();
            return costObjectListDB;
        }

        /// <summary>
        /// Get the metric details and match them against the cost objects
        /// </summary>
        /// <returns></returns>
        public List<MetricDef> GetMetricData()
        {
            // Computed once and cached in myMetricList. Later calls return the same list, even if
            // the underlying cost-object data changes.
            if (myMetricList == null)
            {
                // Must run before the GetDataTypeStringValue calls below, which look up the
                // strings it loads.
                GetDataTypeStrings();
                List<CostObjectDef> costObjectList = GetCostObjects();

                List<MetricDef> myMetrics = GetMetricDetails();

                SortedDictionary<string, MetricDef> partialMetricList = new SortedDictionary<string, MetricDef>();

                foreach (CostObjectDef co in costObjectList)
                {
                    // A metric belongs to a cost object when its COType equals either the object's
                    // Name or its FamilyName. Each match is copied, so every cost object owns its
                    // own MetricDef instance.
                    foreach (MetricDef m in myMetrics.Where(ir => (ir.COType == co.Name || ir.COType == co.FamilyName)))
                    {
                        MetricDef md = new MetricDef(m);
                        co.myMetrics.Add(md);
                    }

                    // Every cost object gets its own estimated-cost and labor-requirement metric,
                    // tied to it through ParentId.
                    MetricDef emd = GetEstCostMetricDef();
                    emd.ParentId = co.Id;
                    emd.DataTypeString = GetDataTypeStringValue(emd.DataType);
                    co.myMetrics.Add(emd);

                    MetricDef lrmd = GetLaborRequirementMetricDef();
                    lrmd.ParentId = co.Id;
                    lrmd.DataTypeString = GetDataTypeStringValue(lrmd.DataType);
                    co.myMetrics.Add(lrmd);
                }


                //handle global metrics by adding them to all co objects that have a correlative base co name

                foreach (CostObjectDef co in costObjectList.Where(z => z.HasBaseCostObjectName == true))
                {
                    var currCO = co;
                    var baseCO = costObjectList.Where(it => it.Name == currCO.Name.Substring(0, currCO.Name.Length - 2) + "_#");
                    if (baseCO.Count() > 0)
                    {
                        // A global metric applies when its GlobalSiblingName is either the exact
                        // cost-object name or the derived "_#" base name.
                        foreach (MetricDef globalMet in myMetrics.Where(iv => iv.GlobalSiblingName == currCO.Name || iv.GlobalSiblingName == currCO.Name.Substring(0, currCO.Name.Length - 2) + "_#"))
                        {
                            MetricDef md = new MetricDef(globalMet);
                            //add it into the cost object, not the metrics list, since we will alter the type and name to suit this cost object.
                            md.IsVisible = 1;
                            currCO.myMetrics.Add(md);
                        }
                    }
                }

                //add the back reference to the cost
                foreach (CostObjectDef co in costObjectList)
                {
                    foreach (MetricDef md in co.myMetrics)
                    {
                        // Overwrites COType with the owning object's Name, replacing the family or
                        // sibling name that was used for matching above.
                        md.COType = co.Name;

                        //Building a partial parallel list so we can check for co.metric validity as defined in source file versus co.metric validity in the DB
                        String myMetricDefName = co.ShortName + "~!~" + md.ShortName;

                        if (!partialMetricList.ContainsKey(myMetricDefName))
                        {
                            partialMetricList.Add(myMetricDefName, md);
                        }
                    }
                }

                // Built from a SortedDictionary, so the cached list is ordered by the "~!~" key
                // rather than by cost object.
                myMetricList = partialMetricList.Values.ToList();
            }
            return myMetricList;
        }

        /// <summary>
        /// Get the structure for the tree view in the cat viewer
        /// </summary>
        /// <param name="sortAlpha">true to sort the tree by alphabetical order, false to sort by
        /// order in the file given by the excel source file.</param>
        /// <returns></returns>
        public List<CatalogDef> GetCatalogTreeData(bool sortAlpha)
        {
            // Only cost objects with a family name appear in the tree; those without one are
            // dropped here.
            List<CatalogDef> costObjectFamilyList = new List<CatalogDef>();

            //Let's get the Cost Object data.
            //There are families of cost objects that will fall under a CatalogDef
            //Those that do not have a family name will not appear in this catalog

            //Adding cost objects to a catalogdef object. The catalogdef
            //will ultimately be the top node of the tree. Cost objects
            //will fall underneath, inputs will fall under each cost object.

            foreach (var cd in FillCOListFromDB())
            {
                //sort the inputs and metrics
                if (sortAlpha)
                    cd.SortInputsMetricsByName();
                else
                    cd.SortInputsMetricsByDisplayOrder();

                //check to see if the cost object has a family name
                if (!string.IsNullOrEmpty(cd.FamilyName))
                {
                    //does this family already exist?
                    IEnumerable<CatalogDef> coFamDef = costObjectFamilyList.Where(z => z.Name == cd.FamilyName);
                    // The first cost object seen for a family creates the CatalogDef; later ones
                    // are appended to it in FillCOListFromDB's name order.
                    if (coFamDef.Count() == 0)
                    {
                        CatalogDef cf = new CatalogDef() { Name = cd.FamilyName };
                        cf.myCOs.Add(cd);
                        //add the new family to the parent container
                        costObjectFamilyList.Add(cf);
                    }
                    else
                    {
                        //Add the cost object into the family
                        CatalogDef currFamilyDef = coFamDef.First();
                        if (currFamilyDef != null)
                        {
                            currFamilyDef.myCOs.Add(cd);
                        }
                    }
                }
            }

            //this will put the family list in alphabetical order
            SortedDictionary<string, CatalogDef> alphabeticList = new SortedDictionary<string, CatalogDef>();
            // Rebuilding through a SortedDictionary orders the families by name. For any repeated
            // family name, only the first entry is kept.
            foreach (CatalogDef cd in costObjectFamilyList)
            {
                
                    if (!alphabeticList.ContainsKey(cd.Name))
                {
                    alphabeticList.Add(cd.Name, cd);
                }
            }
            costObjectFamilyList = alphabeticList.Values.ToList();
            return costObjectFamilyList;
        }

        /// <summary>
        /// Used by API, set the Excel Data property
        /// </summary>
        /// <param name="inData"></param>
        public void SetExcelData(List<ExcelData> inData)
        {
            // Stores the caller's list reference itself, not a copy, and sets esiSet alongside it.
            myEDList = inData;
            esiSet = true;
        }


        /// <summary>
        /// Used by API to set the TrueplanningFileName property
        /// </summary>
        /// <param name="fileName"></param>
        public void SetTPFileName(string fileName)
        {
            this.TPFileName = fileName;
        }

        /// <summary>
        /// Used by API to get the TruePlanningFileName property
        /// </summary>
        /// <returns>string</returns>
        public string GetTPFileName()
        {
            return this.TPFileName;
        }

        /// <summary>
        /// Set to true by CalculateProject, and back to false by a successful save, save-as or
        /// StopTruePlanning.
        /// </summary>
        public bool GetProjectDirty()
        {
            return TPProjectDirty;
        }

        /// <summary>
        /// The dirty state lives in excelDirtyManager; CalculateProject clears most of it when it
        /// finishes successfully.
        /// </summary>
        public bool GetExcelDirty()
        {
            return excelDirtyManager.IsDirty();
        }

        public string GetOriginalWorkBookName()
        {
            return originalWorkbookName;
        }

        public void SetOriginalWorkbookName(string workbook)
        {
            originalWorkbookName = workbook;
        }
        public void SetDecimalSeparator(string separator)
        {
            decimalSeparator = separator;
        }

        public void SetIsAPI(bool isAPI)
        {
            this.isAPI = isAPI;
        }

        public bool GetIsAPI()
        {
            return isAPI;
        }

        public void SetAPIMessage(string apiMessage)
        {
            APIMessage = apiMessage;
        }

        /// <summary>
        /// Read-and-clear: the message is returned once, and later calls return an empty string
        /// until SetAPIMessage stores a new one. Only the most recent message is held.
        /// </summary>
        public string GetAPIMessage()
        {
            string msg = APIMessage;
            APIMessage = "";
            return msg;
        }

        /// <summary>
        /// In API mode the message is stored for GetAPIMessage instead of being shown, replacing
        /// any unread one. Otherwise it is forwarded when eb.myMsg is set and dropped when it is
        /// null.
        /// </summary>
        public void SendMsg(string msg)
        {
            if (GetIsAPI() == true)
            {
                SetAPIMessage(msg);
                return;
            }
            if (eb.myMsg != null)
            {
                eb.myMsg.SendMsg(msg);
            }
        }

        /// <summary>
        /// Unlike SendMsg, status text is not redirected in API mode.
        /// </summary>
        public void SendStatus(string msg)
        {
            if (eb.myMsg != null)
            {
                eb.myMsg.SendStatus(msg);
            }
        }

        public void LogMsg(string msg)
        {
            // Prefixes the class path, so "CalculateProject - start" is logged as
            // "TruePlanningXLBrain.Brain.CalculateProject - start".
            string message = "TruePlanningXLBrain.Brain." + msg;
            if (eb.myMsg != null)
            {
                eb.myMsg.LogMsg(message);
            }
        }

        public void SendErrMsg(string msg, string details)
        {
            // In API mode only msg is kept; details are discarded.
            if (GetIsAPI() == true)
            {
                SetAPIMessage(msg);
                return;
            }
            if (eb.myMsg != null)
            {
                eb.myMsg.SendErrMsg(msg, details);
            }
        }

        /// <summary>
        /// Calculate the TruePlanning project and AutoCalc.
        /// </summary>
        /// <param name="fillCalculators">Set to true to fill the calculator worksheets with current TruePlanning interface calculation values.</param>
        /// <param name="newWorksheetAndEscalation">Set to true so that the worksheet set and escalation worksheet is filled with what is in memory,
        /// set to false to ignore the changes in these sheets.</param>
        /// <param name="worksheetSetsSheetChanged">Set to true when the worksheet sets sheet has been changed, defaults to true.
        /// Set to false when the cost model has not been changed.</param>
        /// <remarks>\param[in] fillCalculators Set to true to fill the calculator worksheets with current TruePlanning interface values.
        /// \param[in] newWorksheetAndEscalation Set to true so that the worksheet set and escalation worksheets are filled with what is in memory. Set to false to ignore the changes in these sheets.
        /// \param[in] worksheetSetsSheetChanged Set to true when the worksheet sets sheet has been changed, otherwise the update of the worksheet sets is skipped.</remarks>
        public void CalculateProject(bool fillCalculators, bool newWorksheetAndEscalation, bool worksheetSetsSheetChanged = true)
        {
            // Reloaded first so the AutoCalc value saved below reflects the current preferences.
            LoadPreferences(); //just to cover an unlikely event

            // Saved before the try so the finally block can restore it after an early return or an
            // exception.
            bool autoCalcStore = GetPreferences().AutoCalc;

            try
            {
                LogMsg("CalculateProject - start");
                // Returning here still passes through the finally block, which restores AutoCalc.
                if (string.IsNullOrEmpty(TPFileName))
                {
                    SendMsg("Please open a project before calculating");
                    return;
                }

                //simple check of structure of Excel to see if the structure is valid or project
                string pbsVerificationResult = VerifyPbsStructure();
                // A non-empty result is the mismatch description and becomes the exception
                // message.
                if (pbsVerificationResult != "")
                {
                    LogMsg("PBS Structure mismatch.");
                    throw new Exception(pbsVerificationResult);
                }

                if (eb.myTP == null)
                {
                    LogMsg("CalculateProject - myTP is null - throw exception");
                    throw new Exception(LRS("Err_TruePlanningObjectNotInstantiated"));
                }
                else
                {
                    LogMsg("CalculateProject - myTP instantiated");
                }


                //turn off autocalc to speed up this routine.
                // will be reset in finally
                GetPreferences().AutoCalc = false;

                // Set before any data is pushed, so the project stays marked dirty even if a later
                // step throws.
                TPProjectDirty = true;
                LogMsg("CalculateProject - TPProjectDirty flag set to true");
                List<string> executionTimes = new List<string>();
                executionTimes.Add("Execution times");

                Stopwatch swtch = new Stopwatch();
                swtch.Start();

                Stopwatch callTimer = new Stopwatch();
                callTimer.Start();

                List<Tuple<int, int>> numericCellLocations = new List<Tuple<int, int>>();

                // ValidateInputs fills numericCellLocations through the ref parameter and returns
                // an empty or null string when the inputs are valid.
                string metricsValidationErrorMsg = ValidateInputs(ref numericCellLocations);
                if (!string.IsNullOrEmpty(metricsValidationErrorMsg))
                {
                    LogMsg("CalculateProject - Validation results:" + metricsValidationErrorMsg);
                    SendMsg(metricsValidationErrorMsg);
                    // The message is shown first and then thrown, so the caller receives it both
                    // ways.
                    throw new InputValidationException(metricsValidationErrorMsg);
                }

                // When curOp is OK, this block and the attribute block below are skipped. Only the
                // PBS update, the calculation and the PBS sheet fill run in that case.
                if (curOp != CurrentOperation.OK)
                {
                    List<string> temporalSheetValidationResults = ValidateTemporalInputSheets();
                    if (temporalSheetValidationResults.Count() > 0)
                    {
                        StringBuilder SB = new StringBuilder();
                        foreach (string str in temporalSheetValidationResults)
                        {
                            SB.AppendLine(str);
                        }
                        LogMsg("CalculateProject - Temporal sheet Validation results:" + SB.ToString());
                        SendMsg(SB.ToString());
                        throw new InputValidationException(SB.ToString());
                    }

                    metricsValidationErrorMsg = ValidateCalculatorSheets();
                    if (!string.IsNullOrEmpty(metricsValidationErrorMsg))
                    {
                        LogMsg("CalculateProject - Calculator sheet Validation results:" + metricsValidationErrorMsg);
                        SendMsg(metricsValidationErrorMsg);
                        throw new InputValidationException(metricsValidationErrorMsg);
                    }

                    // The escalation through input-view updates are timed here, but that elapsed
                    // time is never added to executionTimes.
                    swtch.Reset();
                    swtch.Start();

                    SendStatus("CalculateProject - Updating Escalations data");
                    LogMsg("CalculateProject - Updating Escalation data");
                    UpdateEscalationData(newWorksheetAndEscalation);
                
                    SendStatus("CalculateProject - Updating Activity data");
                    LogMsg("CalculateProject - Updating Activity data");
                    UpdateActivityData();

                    SendStatus("CalculateProject - Updating Resource data");
                    LogMsg("CalculateProject - Updating Resource data");
                    UpdateResourceData();

                    SendStatus("CalculateProject - Updating Input View data");
                    LogMsg("CalculateProject - Updating Input View data");
                    UpdateInputViewData();

                    swtch.Stop();

                    swtch.Reset();
                    swtch.Start();


                    SendStatus("CalculateProject - Updating Worksheet Set data");
                    LogMsg("CalculateProject - Updating Worksheet Set data");
                    // Skipping this leaves the project's worksheet sets as they were, regardless
                    // of newWorksheetAndEscalation.
                    if (worksheetSetsSheetChanged == true)
                    {
                        UpdateWorksheetData(newWorksheetAndEscalation);
                    }

                    swtch.Stop();

                    executionTimes.Add(string.Format("WS: {0}", swtch.Elapsed.TotalSeconds));

                }

                //PBS needs to be updated always in case units have been changed.

                swtch.Reset();
                swtch.Start();


                SendStatus("CalculateProject - Updating PBS data");
                LogMsg("CalculateProject - Updating PBS data");
                // Runs for every operation, including OK, because unit changes are carried through
                // the PBS data.
                UpdatePBSData();

                swtch.Stop();
                executionTimes.Add(string.Format("Update PBS: {0}", swtch.Elapsed.TotalSeconds));

                if (curOp != CurrentOperation.OK)
                {
                    //if autocalc, an escalation operation, or a worksheets and escalation operations, do not update root attributes
                    // since root worksheet sets sheet wasn't read in.
                    swtch.Reset();
                    swtch.Start();


                    SendStatus("CalculateProject - Updating Attribute data");
                    LogMsg("CalculateProject - Updating Attribute data");
                    UpdateAttributeData();

                    swtch.Stop();
                    executionTimes.Add(string.Format("Attributes: {0}", swtch.Elapsed.TotalSeconds));

                    swtch.Reset();
                    swtch.Start();

                    SendStatus("CalculateProject - Updating Temporal data");
                    LogMsg("CalculateProject - Updating Temporal data");
                    UpdateTemporalData();

                    swtch.Stop();
                    executionTimes.Add(string.Format("Temporals: {0}", swtch.Elapsed.TotalSeconds));

                    swtch.Reset();
                    swtch.Start();

                    SendStatus("CalculateProject - Updating Attribute data");
                    LogMsg("CalculateProject - Updating Attribute data");
                    UpdateNoteData();

                    swtch.Stop();
                    executionTimes.Add(string.Format("Attributes: {0}", swtch.Elapsed.TotalSeconds));

                    swtch.Reset();
                    swtch.Start();

                    SendStatus("UpdateProjectPropertyData - Updating Project Property data");
                    LogMsg("UpdateProjectPropertyData - Updating Project Property data");
                    UpdateProjectPropertyData();

                    swtch.Stop();

                    swtch.Reset();
                    swtch.Start();

                    SendStatus("CalculateProject - Updating Uncertainty data");
                    LogMsg("CalculateProject - Updating Uncertainty data");
                    UpdateUncertaintyData();

                    swtch.Stop();
                }

                swtch.Reset();
                swtch.Start();

                SendStatus("CalculateProject - Calculating Project");
                LogMsg("CalculateProject - Called CalculateProjectInternal");
                // The recalculation runs only after all sheet data has been pushed into the
                // project.
                CalculateProjectInternal();

                swtch.Stop();
                executionTimes.Add(string.Format("Calculate: {0}", swtch.Elapsed.TotalSeconds));

                swtch.Reset();
                swtch.Start();

                SendStatus("CalculateProject Filling Excel with project data");
                // Only the PBS sheet is refilled for an OK operation, or for a CALCULATE operation
                // when OnlyUpdateOutputsOnCalculate is set. Every other case refills the whole
                // workbook and reruns each input view sheet.
                if ((this.GetPreferences().OnlyUpdateOutputsOnCalculate == true && curOp == CurrentOperation.CALCULATE) || (curOp == CurrentOperation.OK))
                {
                    FillPBSSheetInternal();
                }
                else
                {
                    FillExcelFromProject(fillCalculators, true);
                    RerunInputViewSheets();
                }

                SendStatus("CalculateProject Project Data Loaded");

                swtch.Stop();
                executionTimes.Add(string.Format("Fill Excel from Project in Memory: {0}", swtch.Elapsed.TotalSeconds));

                callTimer.Stop();
                executionTimes.Add(string.Format("Total: {0}", callTimer.Elapsed.TotalSeconds));

                // Each entry is followed by " - ", for example "Execution times - WS: 1.5 - ... -
                // Total: 4.2 - ".
                StringBuilder SB1 = new StringBuilder();
                foreach (string str in executionTimes)
                {
                    SB1.Append(str + " - ");
                }
                SendStatus(SB1.ToString());

                // Reached only when every step succeeds. After an exception, the Excel dirty state
                // is left as it was.
                excelDirtyManager.CleanExceptCalcsAndNotes();

                LogMsg("CalculateProject - complete");

            }
            finally
            {
                //restore
                GetPreferences().AutoCalc = autoCalcStore;
            }

        }

        /// <summary>
        /// Writes "filter.view" into CmdData, for example "All.Mass". RerunInputViewSheet later
        /// reads this two-part form back from the sheet to rebuild it.
        /// </summary>
        public void CreateInputViewPbsSheet(string inputViewName, string filterName)
        {
            ExcelSheetInfo excelData = CreateInputViewPbs(filterName, inputViewName);


            ExcelData myEData = eb.myTP.GetInputViewData(TPFileName, inputViewName, filterName);
            excelData.EData = myEData;
            excelData.CmdData = filterName + "." + inputViewName;
            excelData.Command = "ExcelCmd_FillSheetByTwoPartSheetId";
            eb.myCmd.ExcelCmd(excelData);
        }

        public void RerunInputViewSheet(string sheetName)
        {
            // Cell [0,1] of the sheet is expected to hold the "filter.view" text written when the
            // sheet was created.
            object[,] myData = (object[,])GetSheetDataByName(sheetName, false).Data;
            string sheetData = (string)myData[0, 1];
            // The split happens at the first '.', so "All.Mass.Total" gives filter "All" and view
            // "Mass.Total". The text must contain a '.', since a -1 index makes the Substring call
            // throw.
            var breaker = sheetData.IndexOf('.');
            string myFilter = sheetData.Substring(0, breaker);
            string myView = sheetData.Substring(breaker+1);
            if (myView == null || myFilter == null)
            {
                return;
            }
            ExcelSheetInfo excelData = new ExcelSheetInfo(myPrefs);

            ExcelData myEData = eb.myTP.GetInputViewData(TPFileName, myView, myFilter);
            excelData.EData = myEData;

            //last data row is empty, no rows to update
            if (myEData.Data == null)
            {
                ClearSheetBySheetName(sheetName);
                return;
            }

            // This id is what RerunInputViewSheets looks up through GetSheetNamesById, so every
            // refilled sheet stays findable on later reruns.
            excelData.SheetId = "Input View";
            excelData.CmdData = myFilter + "." + myView;
            excelData.Command = "ExcelCmd_FillSheetByTwoPartSheetId";
            eb.myCmd.ExcelCmd(excelData);
        }

        public void RerunInputViewSheets()
        {
            // Reruns each sheet registered under "Input View", one at a time in the order
            // returned.
            List<string> sheetNames = this.GetSheetNamesById("Input View");
            foreach (string sheetName in sheetNames)
            {
                RerunInputViewSheet(sheetName);
            }
        }

        public void SetAreSheetIDsValid(bool areSheetIDsValid)
        {
            this.areSheetIDsValid = areSheetIDsValid;
        }

        public void SetRepeatedSheetIDs(List<string> sheetIDs)
        {
            repeatedSheetIDs = sheetIDs;
        }

        public void SetRepeatedCompoundSheetIDs(Dictionary<string, List<string>> sheetIDs)
        {
            repeatedCompoundSheetIDs = sheetIDs;
        }

        /// <summary>
        /// Requires SetRepeatedSheetIDs and SetRepeatedCompoundSheetIDs to have been called, since
        /// both collections are read without a null check.
        /// </summary>
        public string GetSheetIDsInvalidMsg ()
        {
            string sheetsMsg = "";
            for (var i = 0; i < repeatedSheetIDs.Count; i++)
            {
                // Each entry is prefixed with ", ", and the leading separator is removed at the
                // end.
                sheetsMsg += ", " + repeatedSheetIDs[i];
            }

            foreach (var pair in repeatedCompoundSheetIDs)
            {
                foreach (var Value in pair.Value)
                {
                    // A compound id is reported as the A1 value and the B1 value together, for
                    // example ", A1:Inputs B1:Mass".
                    sheetsMsg += ", A1:" + pair.Key + " B1:" + Value;
                }
            }

            sheetsMsg = sheetsMsg + ".";
            // For ["Costs"] plus {"Inputs":["Mass"]}, the text ", Costs, A1:Inputs B1:Mass."
            // becomes "Costs, A1:Inputs B1:Mass.". With both collections empty, the text is just
            // "." (length 1), which is left untouched.
            if (sheetsMsg.Length >= 2)
            {
                sheetsMsg = sheetsMsg.Substring(2);
            }

            return "Duplicate Sheet ID Warning. The following Sheet ID(s) are used by more than one sheet: " + sheetsMsg + "\nThe value in cell A1 of each sheet is used by TPXL as a Sheet ID.";
        }

   
        public void SaveTruePlanningProject()
        {
            ExcelSheetInfo excelData = new ExcelSheetInfo(myPrefs);
            // The validity check reads areSheetIDsValid right after this command, so it depends on
            // that flag having been updated through SetAreSheetIDsValid by the time ExcelCmd
            // returns.
            excelData.Command = "ExcelCmd_ValidateSheetIDs";
            excelData.SheetId = "Worksheet Sets";
            eb.myCmd.ExcelCmd(excelData);

            // Duplicate sheet ids only trigger a warning; the save continues either way.
            if (areSheetIDsValid == false)
            {
                this.SendMsg(GetSheetIDsInvalidMsg());
            }

            eb.myTP.SaveProject();
            // Cleared only after SaveProject returns; if SaveProject throws, the project stays
            // dirty.
            TPProjectDirty = false;
            LogMsg("SaveTruePlanningProject - TPProjectDirty flag set to false");
            LogMsg("SaveTruePlanningProject - Complete");
        }



        public bool SaveAsTruePlanningProject(string saveAsFileName)
        {
            LogMsg("SaveAsTrueplanningProject - start");

            // Kept so the previous file name can be restored on cancel or on failure.
            string tpfilenameStore = TPFileName;

            try
            {
                if (eb.myTP == null)
                {
                    LogMsg("SaveAsTrueplanningProject - myTP is null - throw exception");
                    throw new Exception(LRS("Err_TruePlanningObjectNotInstantiated"));
                }
                else
                {
                    LogMsg("SaveAsTrueplanningProject - myTP instantiated");
                }

                if (string.IsNullOrEmpty(saveAsFileName))
                {
                    if (string.IsNullOrEmpty(TPFileName))
                    {
                        // When no project name exists yet, this default only supplies a starting
                        // directory, "c:\", for the file dialog.
                        TPFileName = "c:\\untitled.tpprj";
                    }
                    
                    string directory = Path.GetDirectoryName(TPFileName);

                    // The result may be empty, which the check below treats as a cancelled dialog.
                    TPFileName = eb.myFB.GetSaveAsFileName(directory);
                }
                else
                {
                    TPFileName = saveAsFileName;
                }

                // Restores the previous name and reports false instead of throwing.
                if (string.IsNullOrEmpty(TPFileName))
                {
                    TPFileName = tpfilenameStore;
                    SendMsg("Project fileName not supplied, SaveAs operation not completed");
                    return false;
                }

                // On success TPFileName keeps the new name, so later plain saves write to it.
                eb.myTP.SaveAsProject(TPFileName);

                //Reset flags

                TPProjectDirty = false;
                LogMsg("SaveAsTrueplanningProject - TPProjectDirty flag set to false");

                LogMsg("SaveAsTrueplanningProject - complete");


                return true;
            }
            catch
            {
                TPFileName = tpfilenameStore;
                throw;
            }
        }

        /// <summary>
        /// Stops TruePlanning and clears the project state.
        /// </summary>
        /// <returns>true</returns>
        public bool StopTruePlanning(string wbName)
        {
            //clear the flags
            TPProjectDirty = false;
            // Both flags are cleared before the pipe server is stopped, so they stay cleared even
            // if StopPipeServer throws.
            TPFileName = string.Empty;

            eb.myTP.StopPipeServer();
            return true;
        }

        /// <summary>
        /// Returns a resource key for the first problem found, "DoubleCalibSetupValid" for a valid
        /// two-input setup, or an empty string otherwise. It throws when the TruePlanning object or
        /// the header data is missing.
        /// </summary>
        public string CheckSheetIsSetUpForCalibration()
        {
            LogMsg("CheckSheetIsSetUpForCalibration - Start");
            SendStatus("Calculating before starting calibration");
            LoadPreferences(); //just to cover an unlikely event

            if (string.IsNullOrEmpty(TPFileName))
            {
                // Returns the key itself rather than localized text, the same as the other returns
                // in this method.
                return "Err_TruePlanningProjectNotOpen";
            }
            
            if (eb.myTP == null)
            {
                LogMsg("CheckSheetIsSetUpForCalibration - myTP is null - throw exception");
                throw new Exception(LRS("Err_TruePlanningObjectNotInstantiated"));
            }
            else
            {
                LogMsg("CheckSheetIsSetUpForCalibration - myTP instantiated");
            }

            ExcelData headerData = GetSingleSheetData("ExcelCmd_GetHeadersFromSheet", "Cost Objects");

            if (headerData == null || headerData.Data == null)
            {
                LogMsg("CheckSheetIsSetUpForCalibration - Error getting headers");
                throw new Exception("Call to get headers failed to return data");
            }
            LogMsg("CheckSheetIsSetUpForCalibration - Obtained header data");

            string orderHeader = LRS("XLHeader_Order");
            string levelHeader = LRS("XLHeader_Level");
            string costObjectTypeHeader = LRS("XLHeader_CostObjectType");
            string costObjectNameHeader = LRS("XLHeader_COName");

            // The first four columns must be exactly Order, Level, cost-object name and
            // cost-object type, at positions 0 to 3.
            if (headerData.GetColNumForInput(orderHeader) != 0 ||
                headerData.GetColNumForInput(levelHeader) != 1  ||
                headerData.GetColNumForInput(costObjectNameHeader) != 2  ||
                headerData.GetColNumForInput(costObjectTypeHeader) != 3)
            {
                LogMsg(string.Format("CheckSheetIsSetUpForCalibration - {0}", LRS("Err_RequiredInputColumnsNotFound")));
                return "Err_RequiredInputColumnsNotFound";
            }

            int calibrationValueCol = headerData.GetColNumForCalibration("Calibration Value");
            int calibrationTolCol = headerData.GetColNumForCalibration("Calibration Tolerance");
            int calibrationMaxTriesCol = headerData.GetColNumForCalibration("Calibration Max Tries");
            int calibrationInputACol = headerData.GetColNumForCalibration("Calibration Input A");
            int calibrationInputBCol = headerData.GetColNumForCalibration("Calibration Input B");
            int calibrationTargetCol = headerData.GetColNumForCalibration("Calibration Target");

            // A negative column means the header was not found. Calibration Input B is optional
            // and is not checked here.
            if (calibrationTolCol < 0 || calibrationMaxTriesCol < 0 || calibrationInputACol < 0 || calibrationTargetCol < 0 || calibrationValueCol < 0)
            {
                LogMsg("CheckSheetIsSetUpForCalibration - Required headers not found, cannot calibrate");
                return "Err_NoCalibrationHeaders";
            }

            // The header data is fetched a second time, and the row-1 cells below are read from
            // this second result.
            headerData = GetSingleSheetData("ExcelCmd_GetHeadersFromSheet", "Cost Objects");

            if (headerData == null || headerData.Data == null)
            {
                LogMsg("CheckSheetIsSetUpForCalibration - Error getting headers");
                throw new Exception("Call to get headers failed to return data");
            }

            CO2D(headerData.GetCell(1, calibrationTolCol));
            CO2I(headerData.GetCell(1, calibrationMaxTriesCol));

            // Row 1 holds the calibration settings beneath their headers.
            string calClioInputA = CO2S(headerData.GetCell(1, calibrationInputACol));
            string calClioInputB = string.Empty;
            // Input B is read only when its column index is above 0.
            if (calibrationInputBCol > 0)
            {
                calClioInputB = CO2S(headerData.GetCell(1, calibrationInputBCol));
            }

            if (string.IsNullOrEmpty(calClioInputA))
            {
                string errMsg = string.Format("SheetUpForCalibration - Calibration cannot be run because the required input name is not supplied under the header: {0}. Please supply a valid input name below this header.", "Calibration Input A");
                LogMsg(errMsg);
                return "Err_SetupCalibrationInPreferences";
            }

            if (!string.IsNullOrEmpty(calClioInputB) && string.IsNullOrEmpty(calClioInputB))
            {
                string errHdr = string.Format("SheetUpForCalibration - Calibration cannot be run because the required input name is not supplied under the header: {0}. Please supply a valid input name below this header.", "Calibration Input B");
                LogMsg(errHdr);
                return "Err_SetupCalibrationInPreferences";
            }

            //test for the calibration input in the project
            List<string> requestedInputs = new List<string>();
            requestedInputs.Add(calClioInputA);
            if (calibrationInputBCol > 0)
            {
                requestedInputs.Add(calClioInputB);
            }
            // The returned map goes from column number to input name, so presence is checked
            // against its values.
            SortedDictionary<int, string> inputs = headerData.GetColNumForInputsInverted(requestedInputs);

            // The named calibration input must also exist as an input column on the sheet.
            if (!inputs.ContainsValue(calClioInputA))
            {
                return "Err_Calibration_CalibrationInputNotSelected";
            }

            if (calibrationInputBCol > 0)
            {
                if (!inputs.ContainsValue(calClioInputB))
                {
                    return "Err_Calibration_CalibrationInputNotSelected";
                }
            }


            // An empty target cell means no calibration metric was chosen.
            if (string.IsNullOrEmpty(CO2S(headerData.GetCell(1, calibrationTargetCol))))
            {
                //there is no calibration target within the project
                return "Err_Calibration_CalibrationMetricNotSelected";
            }

            // A double calibration is reported only when A is exactly "Manufacturing Complexity
            // for Structure", B is exactly "Manufacturing Complexity for Electronics", and B
            // exists as an input column.
            if (calibrationInputBCol > 0)
            {
                bool showDoubleCalibWarning = true;
                //next test if project contains double calibration inputs
                if (calClioInputA != "Manufacturing Complexity for Structure")
                {
                    showDoubleCalibWarning = false;
                }

                string calInputBForDoubleCalTest = CO2S(headerData.GetCell(1, calibrationInputBCol));
                if (calInputBForDoubleCalTest != "Manufacturing Complexity for Electronics")
                {
                    showDoubleCalibWarning = false;
                }

                if (!inputs.ContainsValue(calInputBForDoubleCalTest))
                {
                    showDoubleCalibWarning = false;
                }

                if (showDoubleCalibWarning == true)
                {
                    return "DoubleCalibSetupValid";
                }
            }

            // An empty string means the sheet is set up for single-input calibration, or for a
            // two-input setup other than the pair checked above.
            return string.Empty;
        }
    }
}

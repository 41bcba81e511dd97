/*
 * Represents one activity that owns a list of resources. Nearly every operation fans out over that
 * list and either forwards the call or sums the results. Assignments to WBS elements are pushed
 * down to the resources. Cost queries merge the resources' CostBuckets and turn the totals into
 * percentages against this activity's own EstimatedCost and EstimatedCostLabor. GetUsageInfo
 * assembles a five-column table from header rows, the per-WBS blocks of GetWBSContextMenuData and
 * the per-resource rows of GetResourceContextMenuData.
 */
using LaunchPadUtility;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;


namespace EMViewerLib.Domain
{
    public class PBSTreeAct
    {
        /// <summary>
        /// Every aggregate below iterates this list. When it is empty, sums come out as zero,
        /// lookups return null or false, and tables hold only their header rows.
        /// </summary>
        public List<PBSTreeResource> myRes;
        public string Name { get; set; }
        public string DefinitionName { get; set; }
        public string InternalName { get; set; }
        public Guid Id { get; set; }
        public int Order { get; set; }
        /// <summary>
        /// Used only by GetUsageInfo to fetch header labels, and dereferenced there without a null
        /// check, so it must be set before that method is called.
        /// </summary>
        private IStringMapper myStringMapper;
        /// <summary>
        /// May be null; LogMsg then drops the message.
        /// </summary>
        private IEMVLog myLog;
        public string TypeStr { get; set; }
        public Guid ParentId { get; set; }

        /// <summary>
        /// The non-labor estimate is never stored; the percentage methods derive it as
        /// EstimatedCost minus EstimatedCostLabor.
        /// </summary>
        public double EstimatedCost { get; set; }
        public double EstimatedCostLabor { get; set; }
        public double LaborRequirement { get; set; }

        /// <summary>
        /// SetActivityType stores any string, so TypeStr is not limited to these values.
        /// </summary>
        public const string ActTypeStr_Undefined = "Undefined";
        public const string ActTypeStr_Development = "Development";
        public const string ActTypeStr_Production = "Production";
        public const string ActTypeStr_Maintenance = "Maintenance";
        public enum ActivityType { Development, Production, Maintenance, Undefined }

        public PBSTreeAct(IStringMapper sm, IEMVLog inLog)
        {
            myRes = new List<PBSTreeResource>();
            myStringMapper = sm;
            myLog = inLog;
            LogMsg("PBSTreeAct::ctor", "Super Verbose");
        }

        public void ClearAssignments()
        {
            foreach (PBSTreeResource res in myRes)
            {
                res.ClearAssignments();
            }
        }

        /// <summary>
        /// Returns true only for exactly one match, so a list holding two resources with the same
        /// Id reports false.
        /// </summary>
        public bool DoesResourceExist(Guid ResId)
        {
            bool output = false;
            var tempData = from x in myRes where x.Id == ResId select x;
            int tempcnt = tempData.Count();
            if (tempcnt == 1) output = true;
            return output;
        }

        /// <summary>
        /// Hands the caller's type and single percent to every resource, not to one chosen
        /// resource.
        /// </summary>
        public void AddAssignment(Guid wbsId, int wbsOrder, double percent, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType type ,string wbsName)
        {
            foreach (PBSTreeResource res in myRes) res.AddAssignment(wbsId, wbsOrder, percent, type, wbsName);

        }

        /// <summary>
        /// Applies an ActivityInstance assignment with separate labor and non-labor shares to every
        /// resource.
        /// </summary>
        public void AddAssignment(Guid wbsId, int wbsOrder, double percentLabor, double percentNonLabor, bool hoursSpecified, double hours, string wbsName)
        {
            foreach (PBSTreeResource res in myRes) res.AddAssignment(wbsId, wbsOrder, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance, percentLabor, percentNonLabor, hoursSpecified, hours, wbsName);

        }

        /// <summary>
        /// Applies a ResourceInstance assignment only to resources whose Id matches; an unknown
        /// ResId changes nothing and raises no error.
        /// </summary>
        public void AddAssignment(Guid ResId, Guid wbsId, int wbsOrder, double percentLabor, double percentNonLabor, bool hoursSpecified, double hours, string wbsName)
        {
            foreach (PBSTreeResource res in myRes)
            {
                if (res.Id == ResId) res.AddAssignment(wbsId, wbsOrder, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ResourceInstance, percentLabor, percentNonLabor, hoursSpecified, hours, wbsName);
            }
        }

        /// <summary>
        /// Sums each resource's share for the element, so resources holding 30 and 20 give 50.
        /// </summary>
        public double GetPercentLaborForWbsElement(Guid wbsId)
        {
            double percent = 0.0;
            foreach (PBSTreeResource res in myRes)
            {
                percent += res.GetPercentLaborForWbsElement(wbsId);
            }
            return percent;
        }

        public double GetPercentNonLaborForWbsElement(Guid wbsId)
        {
            double percent = 0.0;
            foreach (PBSTreeResource res in myRes)
            {
                percent += res.GetPercentNonLaborForWbsElement(wbsId);
            }
            return percent;
        }

        public void CalcPercentAssigned()
        {
            LogMsg("PBSTreeAct::CalcPercentAssigned", "Super Verbose");
            foreach (PBSTreeResource res in myRes) res.CalcPercentAssigned();
        }

        /// <summary>
        /// Two modes. If TargetId is this activity's own Id, the result is true as soon as any
        /// resource allows the drop, and false when the list is empty. Otherwise TargetId must name
        /// one of the resources: only the first match is asked, and no match throws.
        /// </summary>
        public bool DropAllowedByHierarchy(System.Guid TargetId, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType type, Guid WbsId)
        {
            bool output = false;
            if (this.Id != TargetId)
            {
                var tempVals = from x in myRes where x.Id == TargetId select x;
                int cnt = tempVals.Count();
                if (cnt > 0)
                {
                    PBSTreeResource res = tempVals.First();
                    if (res != null) output = res.DropAllowedByHierarchy(type, WbsId);
                }
                else { 
			//if none found, then not valid for adding 
			throw new Exception("Resource not found when evaluating if drop allowed"); 
			}
            }
            else
            {
                foreach (PBSTreeResource res in myRes)
                {
                    output = res.DropAllowedByHierarchy(type, WbsId);
                    if (output)
                    {
                        break;
                    }
                }
            }
            return output;

        }

        /// <summary>
        /// Merges the resource-level cost of every resource. The percentages here are fractions
        /// rather than ×100 values: LaborCost 250 against TPLaborCost 1000 gives 0.25. A zero or
        /// negative total yields 0 instead of dividing.
        /// </summary>
        public CostBucket GetCostDataForWBSElement(Guid WbsId)
        {
            CostBucket cb = new CostBucket();
            foreach (PBSTreeResource res in myRes)
            {
                cb.AddCostFromOtherBucket(res.GetResourceLevelCostDataForWbsElement(WbsId, true));
            }
            if (cb.TPLaborCost > 0)
            {
                cb.LaborPercent = cb.LaborCost / cb.TPLaborCost;
            }
            else cb.LaborPercent = 0;
            if (cb.TPNonLaborCost > 0)
            {
                cb.NonLaborPercent = cb.NonLaborCost / cb.TPNonLaborCost;
            }
            else cb.NonLaborPercent = 0;
            return cb;
        }

        /// <summary>
        /// Returns null both when no resource has the name and when several share it.
        /// </summary>
        public PBSTreeResource GetResourceByName(string name)
        {
            var tempVar = from x in myRes where x.Name == name select x;
            PBSTreeResource output = null;
            if (tempVar.Count() == 1) output = tempVar.First();
            return output;
        }

        /// <summary>
        /// Same uniqueness rule as GetResourceByName, matched on DefinitionName.
        /// </summary>
        public PBSTreeResource GetResourceByDefinitionName(string defName)
        {
            var tempVar = from x in myRes where x.DefinitionName == defName select x;
            PBSTreeResource output = null;
            if (tempVar.Count() == 1) output = tempVar.First();
            return output;
        }

        /// <summary>
        /// Each resource tooltip is followed by a newline, including the last one.
        /// </summary>
        public string GetToolTip()
        {
            System.Text.StringBuilder output = new System.Text.StringBuilder();
            foreach (PBSTreeResource res in myRes)
            {
                output.Append(res.GetToolTip());
                output.Append("\n");
            }
            return output.ToString();
        }

        /// <summary>
        /// Percentages are scaled to 100 against this activity's estimates: LaborCost 300 against
        /// EstimatedCostLabor 1200 gives 25. For non-labor, EstimatedCost 2000 minus labor 1200
        /// leaves a denominator of 800.
        /// </summary>
        public CostBucket GetTotalAndAppliedCost()
        {
            CostBucket cb = new CostBucket();
            foreach (PBSTreeResource res in myRes)
            {
                cb.AddCostFromOtherBucket(res.GetTotalAndAppliedCost());
            }
            if (EstimatedCostLabor > 0)
                cb.LaborPercent = (cb.LaborCost / EstimatedCostLabor) * 100.0;
            else
                cb.LaborPercent = 0.0;

            if ((EstimatedCost - EstimatedCostLabor) > 0)
                cb.NonLaborPercent = (cb.NonLaborCost / (EstimatedCost - EstimatedCostLabor)) * 100.0;
            else
                cb.NonLaborPercent = 0.0;

            return cb;
        }

        /// <summary>
        /// The dictionary acts as a set, so an element assigned through several resources appears
        /// once. The list comes back in Guid sort order, not WBS order.
        /// </summary>
        public List<Guid> GetWbsIdsAssigned()
        {
            SortedDictionary<Guid, int> output = new SortedDictionary<Guid, int>();
            foreach (PBSTreeResource res in myRes)
            {

                foreach (Guid id in res.GetWbsIds())
                    if (!output.ContainsKey(id)) output.Add(id, 0);
            }
            return output.Keys.ToList();
        }

        /// <summary>
        /// Every requested id gets an entry, left empty when no resource knows the name. A
        /// non-empty name from a later resource replaces one found earlier.
        /// </summary>
        public SortedDictionary<Guid, String> GetWbsNames(List<Guid> gList)
        {
            SortedDictionary<Guid, String> output = new SortedDictionary<Guid, String>();
            foreach (Guid id in gList)
            {
                output[id] = string.Empty;
                foreach (PBSTreeResource res in myRes)
                {
                    string TempName = res.GetWbsElementName(id);
                    if (TempName != string.Empty) output[id] = TempName;
                }
            }
            return output;
        }

        /// <summary>
        /// The rows read: three header rows, then the WBS blocks, a resource header row and one row
        /// per resource. Columns two to five carry name, labor cost, hours and non-labor cost.
        /// </summary>
        public DataTable GetUsageInfo()
        {
            DataTable dt = new DataTable();
            dt.Columns.Add("One");
            dt.Columns.Add("Two");
            dt.Columns.Add("Three");
            dt.Columns.Add("Four");
            dt.Columns.Add("Five");
            string[] colHeader3 = { "", "", myStringMapper.GetValue("CtxMenu_Labor"), "", myStringMapper.GetValue("CtxMenu_NonLabor") };
            string[] colHeader4 = { "", "", myStringMapper.GetValue("CtxMenu_Cost"), myStringMapper.GetValue("CtxMenu_Hours"), myStringMapper.GetValue("CtxMenu_Cost"), };
            string[] colHeader5 = { myStringMapper.GetValue("CtxMenu_Assignments"), "", "", "", "" };
            dt.Rows.Add(colHeader3);
            dt.Rows.Add(colHeader4);
            dt.Rows.Add(colHeader5);
            List<List<string>> wbsData = GetWBSContextMenuData();
            foreach (List<string> el in wbsData)
            {
                dt.Rows.Add(el.ToArray());
            }
            string[] resHeader = { myStringMapper.GetValue("CtxMenu_ResAssignmentHeader"), "", "", "", "" };
            dt.Rows.Add(resHeader);

            List<List<string>> resData = GetResourceContextMenuData();
            foreach (List<string> el in resData)
            {
                dt.Rows.Add(el.ToArray());
            }
            return dt;
        }

        /// <summary>
        /// WBS elements are ordered by the order value a resource reports for them. The first id
        /// seen for an order keeps it, and elements with order zero or below are left out entirely.
        /// Each block is a totals row, the indented resource rows and a blank separator row.
        /// </summary>
        public List<List<string>> GetWBSContextMenuData()
        {
            List<Guid> wbsIds = GetWbsIdsAssigned();
            var wbsNames = GetWbsNames(wbsIds);
            List<List<String>> output = new List<List<string>>();
            SortedDictionary<int, Guid> sortWbsIds = new SortedDictionary<int, Guid>();
            foreach (Guid id in wbsIds)
                foreach (PBSTreeResource res in myRes)
                {
                    int tempOrder = res.GetWbsElementOrder(id);
                    if (!sortWbsIds.Keys.Contains(tempOrder) && tempOrder > 0) sortWbsIds.Add(tempOrder, id);
                }

            foreach (KeyValuePair<int, Guid> wbsElement in sortWbsIds)
            {
                // Resource rows are buffered here so the totals row, computed after the loop, can
                // be emitted ahead of them.
                List<List<String>> tempList = new List<List<string>>();
                List<string> wbsRow = new List<string>() { "", "", "", "", "" };
                Guid tempGuid = wbsElement.Value;
                CostBucket totals = new CostBucket();
                tempList.Clear();
                foreach (PBSTreeResource res in myRes)
                {

                    CostBucket resCost = res.GetResourceLevelCostDataForWbsElement(tempGuid, true);
                    // Resource rows show the bucket's own percentages, whereas the totals row
                    // below measures against this activity's estimates.
                    string laborCost = Math.Round(resCost.LaborCost, 0).ToString("N0") + " (" + Math.Round(resCost.LaborPercent, 2).ToString("N2") + "%)";
                    string NonLaborCost = Math.Round(resCost.NonLaborCost, 0).ToString("N0") + " (" + Math.Round(resCost.NonLaborPercent, 2).ToString("N2") + "%)";
                    string resHours = resCost.Hours.ToString("N4");
                    string resName = "   " + res.Name;
                    List<string> resRow = new List<string>() { "", resName, laborCost, resHours, NonLaborCost };
                    tempList.Add(resRow);
                    resCost = null;
                    totals.AddCostFromOtherBucket(res.GetResourceLevelCostDataForWbsElement(tempGuid, true));

                }
                double lp = 0.0;
                if (this.EstimatedCostLabor > 0) lp = (totals.LaborCost / this.EstimatedCostLabor) * 100.0;
                double np = 0.0;
                if ((this.EstimatedCost - this.EstimatedCostLabor) > 0) np = (totals.NonLaborCost / (this.EstimatedCost - this.EstimatedCostLabor)) * 100.0;
                string colThree = Math.Round(totals.LaborCost, 0).ToString("N0") + " (" + Math.Round(lp, 2).ToString("N2") + "%)";
                string colFive = Math.Round(totals.NonLaborCost, 0).ToString("N0") + " (" + Math.Round(np, 2).ToString("N2") + "%)";
                // The name lookup cannot miss, because GetWbsNames was filled for every id in
                // wbsIds and each sorted id comes from that list.
                List<string> wbsTotals = new List<string>() { "", wbsNames[tempGuid], colThree, totals.Hours.ToString("N4"), colFive };
                output.Add(wbsTotals);
                foreach (var el in tempList) output.Add(el);
                output.Add(wbsRow);
            }
            return output;
        }

        /// <summary>
        /// Uses the resource's TP totals and formats hours to six decimals, against four in the WBS
        /// blocks. Percentages are taken against this activity's estimates, or 0 when an estimate
        /// is not positive.
        /// </summary>
        public List<List<string>> GetResourceContextMenuData()
        {
            List<List<string>> data = new List<List<string>>();
            foreach (PBSTreeResource res in myRes)
            {
                CostBucket tempCostBucket = res.GetTotalAndAppliedCost();
                double totalLabor = tempCostBucket.TPLaborCost;
                double laborPercent = 0.0;
                if (EstimatedCostLabor > 0) laborPercent = (totalLabor / this.EstimatedCostLabor) * 100.0;
                string LaborCost = Math.Round(totalLabor, 0).ToString("N0") + " (" + Math.Round(laborPercent, 2).ToString("N2") + "%)";
                double totalNonLabor = tempCostBucket.TPNonLaborCost;
                double nonLaborPercent = 0.0;
                double nonLaborTotal = EstimatedCost - EstimatedCostLabor;
                if (nonLaborTotal > 0) nonLaborPercent = (totalNonLabor / nonLaborTotal) * 100;
                string NonLaborCost = Math.Round(totalNonLabor, 0).ToString("N0") + " (" + Math.Round(nonLaborPercent, 2).ToString("N2") + "%)";
                List<string> rows = new List<string>() { "", res.Name, LaborCost, tempCostBucket.TPHours.ToString("N6"), NonLaborCost };
                data.Add(rows);
            }
            return data;
        }

        /// <summary>
        /// Prefixes the key path with this activity's Name, joined by the shared delimiter, and
        /// each resource adds its entries into the same caller-owned dictionary.
        /// </summary>
        public void GetGenericAssignments(ref SortedDictionary<string, PbsTreeWbsAssignmentElement> data, string parentDefType)
        {
            string mName = parentDefType + Utility.GetDelimiter() + Name;
            foreach (PBSTreeResource res in myRes)
            {
                res.GetGenericAssignments(ref data, mName);
            }
        }

        /// <summary>
        /// Matches resources by Name against the key, and every resource with that name receives
        /// the assignment.
        /// </summary>
        public void AddGenericAssignmentFromBatch(string key, PbsTreeWbsAssignmentElement e)
        {
            foreach (PBSTreeResource res in myRes)
            {
                if (res.Name== key) {
                res.AddAssignment(e.WbsElementId, e.WbsElementOrder, e.Type, e.PercentLabor, e.PercentNonLabor, e.HourValueSpecified, e.Hours, e.WbsElementName);
                }
            }
        }

        /// <summary>
        /// Resources add into one shared order-to-id map owned by the caller.
        /// </summary>
        public void BuildWbsMap(ref SortedDictionary<int, Guid> data)
        {
            foreach (PBSTreeResource res in myRes)
            {
                res.BuildWbsMap(ref data);
            }
        }

        /// <summary>
        /// Passes this activity's Id and Name so each resource's entries can be attributed to it.
        /// </summary>
        public void WbsCopyGetPbsAssignments(ref WbsCopyBucket bucket)
        {
            foreach (PBSTreeResource res in myRes)
            {
                res.WbsCopyGetPbsAssignments(Id, Name, ref bucket);
            }

        }

        private void LogMsg(string msg, string detailLevel)
        {
            if (myLog != null) myLog.AddMessage(msg, detailLevel);
        }

        public List<String> GetListResourceInternalNames()
        {
            List<String> output = new List<System.String>();
            foreach (PBSTreeResource res in myRes) output.Add(res.InternalName);
            return output;
        }

        /// <summary>
        /// Scans the whole list without stopping, so the last match wins and duplicates go
        /// unreported, unlike the uniqueness check in GetResourceByName.
        /// </summary>
        public PBSTreeResource GetResourceByInternalName(string name)
        {
            PBSTreeResource output = null;
            foreach(PBSTreeResource res in myRes)
            {
                if (res.InternalName == name) output = res;
            }
            return output;
        }


        public String GetActivityTypeStr()
        {
            return TypeStr;
        }

        public void SetActivityType(string val)
        {
            this.TypeStr = val;
        }

        /// <summary>
        /// Derived from the labor-type resources' own estimates and independent of the
        /// EstimatedCostLabor property.
        /// </summary>
        public double GetEstimatedLaborCost()
        {
            double output = 0;
            foreach (PBSTreeResource res in myRes)
            {
                if (res.Type == PBSTreeResource.PBSTreeResourceType.Labor) output += res.EstimatedCost;
            }
            return output;
        }
    }
}

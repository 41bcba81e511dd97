/*
 * Holds one tree node's row data along with its activities, inputs and metrics, and answers the
 * per-node queries that PBSTreeBase makes. Activities are kept twice: ActList maps Id to activity
 * for lookup, and ActOrder holds the Ids in display order; methods that loop over ActOrder index
 * ActList directly, so every ordered Id must be present there. The cost fields start at -1 so
 * PBSTreeBase.SetCOCostAndLabor can tell which values still need computing. Most cost queries
 * merge per-activity CostBuckets into a new bucket.
 */
using System.Collections.Generic;
using System;
using System.Linq;

namespace EMViewerLib.Domain {
    public class PBSTreeCO {
        //Fields matching columns in the CommandObject RDA with members ready for the OO paradigm
        private SortedDictionary<Guid, PBSTreeAct> ActList;
        /// <summary>
        /// Activity Ids in display order; used by the ordered getters and GetActGuids.
        /// </summary>
        private List<Guid> ActOrder;
        private List<PBSTreeInput> Inputs;
        private List<PBSTreeMetric> Metrics;
        private IEMVLog myLog;
        public Guid Id { get; set; }
        public Guid UniqueId { get; set; }
        public string Name { get; set; }
        public int Order { get; set; }
        public int Indent { get; set; }
        public string DefinitionName { get; set; }
        public string InternalName { get; set; }
        public double EstimatedCost { get; set; }
        public double EstimatedCostLabor { get; set; }
        public double LaborRequirement { get; set; }
        public double LRAssigned { get; set; }
        public string Note { get; set; }
        public bool isParent { get; set; }  //Not an SQL field but used to store the value from
                                            //pbstree if this is a parent.

        public PBSTreeCO(IEMVLog inLog) {
            ActList = new SortedDictionary<Guid, PBSTreeAct>();
            ActOrder = new List<Guid>();
            Inputs = new List<PBSTreeInput>();
            Metrics = new List<PBSTreeMetric>();
            // -1 means not yet computed; PBSTreeBase.SetCOCostAndLabor fills only negative values.
            EstimatedCost = -1;
            EstimatedCostLabor = -1;
            LaborRequirement = -1;
            myLog = inLog;
            LogMsg("PBSTreeCOCreated", "Verbose");
        }

        #region Setters
        /// <summary>
        /// Copies the entries but leaves ActOrder untouched, so SetActOrder must supply matching
        /// Ids before any ordered iteration.
        /// </summary>
        public void SetActList(SortedDictionary<Guid, PBSTreeAct> inActList) {
            ActList.Clear();
            foreach (var item in inActList) ActList.Add(item.Key, item.Value);
        }

        public void SetActOrder(List<Guid> inActOrder) {
            ActOrder.Clear();
            foreach (var item in inActOrder) ActOrder.Add(item);
        }

        /// <summary>
        /// Replaces both collections together, in list order; a duplicate Id makes
        /// SortedDictionary.Add throw after the earlier items were already added.
        /// </summary>
        public void SetActList(List<PBSTreeAct> aList) {
            ActList.Clear();
            ActOrder.Clear();
            foreach (var item in aList) {
                ActList.Add(item.Id, item);
                ActOrder.Add(item.Id);
            }
        }

        public void SetInputsList(List<PBSTreeInput> iList) {
            Inputs.Clear();
            foreach (var item in iList) Inputs.Add(item);
        }

        public void SetMetrics(List<PBSTreeMetric> mList) {
            Metrics.Clear();
            foreach (var item in mList) Metrics.Add(item);
        }
        #endregion

        #region utility
        /// <summary>
        /// Throws instead of returning an empty name when the Id is unknown.
        /// </summary>
        public string GetActivityNameById(Guid Id) {
            string name = string.Empty;
            if (ActList.Keys.Contains(Id)) name = ActList[Id].Name;
            else throw new Exception("Activity Id not found");
            return name;
        }

        public bool DoesActivityExist(Guid Id) {
            bool retVal = false;
            if (ActList.Keys.Contains(Id)) retVal = true;
            return retVal;
        }

        /// <summary>
        /// True when any activity owns a resource with this Id.
        /// </summary>
        public bool DoesResourceExist(Guid Id) {
            bool foundResource = false;
            var realAct = ActList.Values.Where(y => y.DoesResourceExist(Id));
            if (realAct.Count() > 0) foundResource = true;
            return foundResource;
        }

        /// <summary>
        /// Accepts an activity Id or a resource Id: when no activity has the Id, it falls back to
        /// an activity owning that resource, keeping the last such match in Guid order. Throws when
        /// neither is found.
        /// </summary>
        public PBSTreeAct GetActivity(Guid Id) {
            PBSTreeAct outAct = null;
            if (ActList.Keys.Contains(Id)) {
                outAct = ActList[Id];
            }
            if (outAct == null) {
                foreach (var item in ActList) {
                    if (item.Value.DoesResourceExist(Id)) {
                        outAct = item.Value;
                    }
                }
            }
            if (outAct == null) throw new Exception("Activity Id not found");
            return outAct;
        }

        /// <summary>
        /// Returns the resource from the first activity, in Guid order, that has it; returns null
        /// when none does.
        /// </summary>
        public PBSTreeResource GetResource(Guid Id) {
            PBSTreeResource foundResource = null;
            var realAct = ActList.Values.Where(y => y.DoesResourceExist(Id));
            if (realAct.Count() > 0) {
                foundResource = realAct.First().myRes.Where(z => z.Id == Id).First();
            }
            return foundResource;
        }

        /// <summary>
        /// Uses the first activity with a matching name, then the first resource with a matching
        /// name in it; returns null if either is missing.
        /// </summary>
        public PBSTreeResource GetResourceByName(string ActName, string ResName) {
            PBSTreeResource retVal = null;
            var ac = ActList.Values.Where(y => y.Name == ActName);
            if (ac.Count() > 0) {
                var res = ac.First().myRes.Where(a => a.Name == ResName);
                if (res.Count() > 0) retVal = res.First();
            }
            return retVal;
        }

        /// <summary>
        /// The loop does not stop early, so with duplicate names the last match in Guid order is
        /// returned; returns null when there is none.
        /// </summary>
        public PBSTreeAct GetActivityByDefName(string name) {
            PBSTreeAct outAct = null;
            foreach (var item in ActList) {
                if (item.Value.DefinitionName == name) outAct = item.Value;
            }
            return outAct;
        }

        public PBSTreeAct GetActivityByInternalName(string name) {
            PBSTreeAct outAct = null;
            foreach (var item in ActList) {
                if (item.Value.InternalName == name) outAct = item.Value;
            }
            return outAct;
        }

        public void ClearAssignments() {
            foreach (var ac in ActList) {
                ac.Value.ClearAssignments();
            }
        }

        public List<string> GetActivityNames() {
            List<string> outList = new List<string>();
            // Throws KeyNotFoundException if ActOrder holds an Id that is absent from ActList.
            foreach (var order in ActOrder) outList.Add(ActList[order].Name);
            return outList;
        }

        /// <summary>
        /// Appends to the caller's list without clearing it.
        /// </summary>
        public void GetActGuids(ref List<Guid> aList) {
            LogMsg("PBSTreeCO::GetActGuids", "Verbose");
            foreach (var item in ActOrder) aList.Add(item);
        }

        public void CalcActPercentAssigned() {
            LogMsg("PBSTreeCO::CalcActPercentAssigned", "Super Verbose");
            foreach (var item in ActList) item.Value.CalcPercentAssigned();
        }

        public CostBucket GetCostDataForWBSElement(Guid wbsId, string actType) {
            LogMsg("PBSTreeCO::GetCostDataForWbsElement (ActivityType sensitive)", "Super Verbose");
            CostBucket retVal = new CostBucket();
            foreach (var item in ActList) {
                // "Undefined" matches every activity; any other value keeps only activities whose
                // TypeStr equals it.
                if (actType == "Undefined" || item.Value.TypeStr == actType) retVal.AddCostFromOtherBucket(item.Value.GetCostDataForWBSElement(wbsId));
            }
            return retVal;
        }

        public CostBucket GetTotalAppliedCostForCO() {
            LogMsg("PBSTreeCO::GetTotalAppliedCostForCO", "Super Verbose");
            CostBucket retVal = new CostBucket();
            foreach (var item in ActList) retVal.AddCostFromOtherBucket(item.Value.GetTotalAndAppliedCost());
            // Percentages are set only when the denominator is positive, which avoids division by
            // zero; a LaborCost of 25 against a TPLaborCost of 100 gives 0.25.
            if (retVal.TPLaborCost > 0) retVal.LaborPercent = retVal.LaborCost / retVal.TPLaborCost;
            if (retVal.TPNonLaborCost > 0) retVal.NonLaborPercent = retVal.NonLaborCost / retVal.TPNonLaborCost;
            return retVal;
        }

        public CostBucket GetTotalCostForActivity(Guid ActId) {
            LogMsg("PBSTreeCO::GetTotalCostForActivity", "Super Verbose");
            CostBucket retVal = new CostBucket();
            // ActList is keyed by Id, so at most one activity matches; an unknown Id gives an
            // empty bucket.
            foreach (var item in from x in ActList where x.Value.Id == ActId select x) {
                retVal.AddCostFromOtherBucket(item.Value.GetTotalAndAppliedCost());
            }
            if (retVal.TPLaborCost > 0) retVal.LaborPercent = retVal.LaborCost / retVal.TPLaborCost;
            if (retVal.TPNonLaborCost > 0) retVal.NonLaborPercent = retVal.NonLaborCost / retVal.TPNonLaborCost;
            return retVal;
        }

        public List<PBSTreeAct> GetAllActivitiesInOrder() {
            LogMsg("PBSTreeCO::GetAllActivitiesInOrder", "Super Verbose");
            List<PBSTreeAct> outList = new List<PBSTreeAct>();
            foreach(var guid in ActOrder) {
                outList.Add(ActList[guid]);
            }
            return outList;
        }

        public List<PBSTreeAct> GetActivitiesInOrder(bool includeZeroCostActs) {
            List<PBSTreeAct> outList = new List<PBSTreeAct>();
            foreach (var guid in ActOrder) {
                PBSTreeAct act = ActList[guid];
                // Math.Round drops activities whose cost rounds to 0, such as 0.4, unless
                // includeZeroCostActs is true; the single | evaluates both sides but gives the
                // same result as ||.
                if (Math.Round(act.EstimatedCost) > 0 | includeZeroCostActs) outList.Add(ActList[guid]);
            }
            return outList;
        }

        public bool DropAllowedByHierarchy(PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType type, Guid TargetId, Guid WbsId) {
            // TargetId may be an activity or resource Id, since GetActivity falls back to
            // resources.
            return GetActivity(TargetId).DropAllowedByHierarchy(TargetId, type, WbsId);
        }

        /// <summary>
        /// Returns the stored list itself rather than a copy.
        /// </summary>
        public List<PBSTreeInput> GetInputs() {
            return Inputs;
        }

        public List<PBSTreeMetric> GetMetrics() {
            return Metrics;
        }

        public List<Guid> GetWbsIdsAssigned() {
            // Used as a set: Ids are deduplicated across activities and come back in Guid sort
            // order.
            SortedDictionary<Guid, int> dataStore = new SortedDictionary<Guid, int>();
            foreach(var act in ActList) {
                var ids = act.Value.GetWbsIdsAssigned();
                foreach(var id in ids)if(!dataStore.ContainsKey(id)) dataStore.Add(id, 0);
            }
            return dataStore.Keys.ToList();
        }
        
        public void BuildWbsMap(ref SortedDictionary<int, Guid> data) {
            foreach(var act in ActList) {
                act.Value.BuildWbsMap(ref data);
            }
        }

        public void WbsCopyGetPbsAssignments(ref WbsCopyBucket bucket) {
            foreach (var act in ActList) {
                act.Value.WbsCopyGetPbsAssignments(ref bucket);
            }
        }

        public void GetGenericAssignments(ref SortedDictionary<string, PbsTreeWbsAssignmentElement> data) {
            // DefinitionName is passed so each activity can prefix its keys with it.
            foreach (var act in ActList) act.Value.GetGenericAssignments(ref data, DefinitionName);
        }

        public void AddGenericAssignmentFromBatch(SortedDictionary<string, PbsTreeWbsAssignmentElement> data) {
            foreach (var item in data) {
                // Each key must have at least three parts: a definition name that must equal this
                // CO's, an activity name, and a part passed on to every activity with that name.
                string[] parts = System.Text.RegularExpressions.Regex.Split(item.Key, Utility.GetDelimiter());
                if (parts[0] != DefinitionName) continue;
                foreach(var act in ActList) {
                    if(act.Value.Name == parts[1]) {
                        act.Value.AddGenericAssignmentFromBatch(parts[2], item.Value);
                    }
                }
            }
        }

        public void AddAssignmentByWbsCostBucketAssignmentElement(WbsCopyBucketAssignmentElement element, Guid Id, string Name, int order) {
            // Elements whose activity and resource names find no resource are skipped silently.
            PBSTreeResource resource = GetResourceByName(element.ActivyName, element.ResourceName);
            if (resource != null) resource.AddAssignmentByWbsCostBucketAssignmentElement(element, Id, Name, order);
        }

        public void BuildActivityOrderList(ref SortedDictionary<string, int> data) {
            // New names are numbered with the dictionary's current count, so numbering carries on
            // across nodes; an empty dictionary and activities A, B, A give A=0, B=1.
            var acts = GetActivitiesInOrder(true);
            foreach(var a in acts) {
                if(!data.Keys.Contains(a.Name)) {
                    data.Add(a.Name, data.Count());                    
                }
            }
        }

        /// <summary>
        /// Builds one dotted path per resource from the CO, activity and resource internal names;
        /// activities without resources add nothing.
        /// </summary>
        public List<string> GetInternalNamePaths() {
            List<string> data = new List<string>();
            string root = InternalName;
            foreach (var a in ActList) {
                var res = a.Value.GetListResourceInternalNames();
                foreach (var r in res) {
                    string path = root + "." + a.Value.InternalName + "." + r;
                    data.Add(path);
                }
            }
            return data;
        }

        /// <summary>
        /// Sums only this node's activities; PBSTreeBase.TPEstimatedLaborCost adds the children.
        /// </summary>
        public double GetEstimatedCostLabor() {
            double TotalLabor = 0;
            foreach (var act in ActList) {
                TotalLabor += act.Value.GetEstimatedLaborCost();
            }
            return TotalLabor;
        }
        #endregion

        /// <summary>
        /// Does nothing when no log was supplied.
        /// </summary>
        private void LogMsg(string msg, string detailLevel) {
            if (myLog != null) myLog.AddMessage(msg, detailLevel);
        }

    }
}

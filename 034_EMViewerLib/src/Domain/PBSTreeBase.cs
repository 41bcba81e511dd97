/*
 * Wraps one PBSTreeCO node in a tree whose shape comes from the abstract GetChildren, and provides
 * depth-first operations over that tree. Most methods either delegate to this node's PBSTreeCO, or
 * visit this node and then each child in GetChildren order, accumulating into a CostBucket, list
 * or dictionary that the caller passes by ref. Searches by Id return the first match in pre-order,
 * or null when nothing in the subtree matches. SetCOCostAndLabor stores computed totals back onto
 * each PBSTreeCO, using the -1 that the PBSTreeCO constructor sets to mean "not yet computed".
 * BuildBranchMap and CompareBrancheMap must walk two trees in the same pre-order so that source
 * and target nodes pair up by index.
 */
using System.Collections.Generic;
using System;
using System.Linq;
using System.Text.RegularExpressions;
using TPDotNetDll;


namespace EMViewerLib.Domain {
    public abstract class PBSTreeBase {
        /// <summary>
        /// Node data that every wrapper property and per-node operation reads; only IsElementParent
        /// and CalcPercentUsedForActivities check it for null.
        /// </summary>
        protected PBSTreeCO myCO;
        /// <summary>
        /// May be null, in which case LogMsg does nothing.
        /// </summary>
        private IEMVLog myLog;

        /// <summary>
        /// Direct child nodes; every recursive method here descends only through this list and
        /// calls it again on each walk.
        /// </summary>
        public abstract List<PBSTreeBase> GetChildren();
        public abstract string GetPath(Guid Id, bool escapeDot);

        public PBSTreeBase(PBSTreeCO co, IEMVLog inLog) {
            myCO = co;
            myLog = inLog;
            LogMsg("PBSTreeBase::ctor", "Super Verbose");
        }

        #region Wrappers and frequently used
        /// <summary>
        /// These read-only properties pass straight through to myCO, so they show later changes to
        /// it, such as values filled in by SetCOCostAndLabor.
        /// </summary>
        public Guid Id {
            get => myCO.Id;
        }

        public string Name {
            get => myCO.Name;
        }

        public string InternalName {
            get => myCO.InternalName;
        }

        public double EstimatedCost {
            get => myCO.EstimatedCost; 
        }

        public double LaborRequirement {
            get => myCO.LaborRequirement;
        }

        public string Note {
            get => myCO.Note;
        }


        public PBSTreeCO GetCO() {
            return myCO;
        }

        private string GetActName(Guid ActId) {
            return myCO.GetActivityNameById(ActId);
        }

        //Estimated cost does not take the children into consideration.
        public double TPEstimatedCost() {
            return myCO.EstimatedCost;
        }

        /// <summary>
        /// Rolls cost up from the bottom: while this node's EstimatedCostLabor is still negative,
        /// it recurses into each child with a fresh bucket, merges those buckets and this node's
        /// activity totals into cb, writes any still-negative CO fields, then adds cb to the
        /// caller's bucket. Once EstimatedCostLabor is set, nothing is added to inCB, so a repeated
        /// call adds nothing to the caller's total.
        /// </summary>
        public void SetCOCostAndLabor(ref CostBucket inCB) {
            if (myCO.EstimatedCostLabor < 0) {
                CostBucket cb = new CostBucket();
                foreach (PBSTreeBase child in GetChildren()) {
                    CostBucket kidCB = new CostBucket();
                    child.SetCOCostAndLabor(ref kidCB);
                    cb.AddCostFromOtherBucket(kidCB);
                }
                foreach (PBSTreeAct act in myCO.GetAllActivitiesInOrder()) {
                    cb.AddCostFromOtherBucket(act.GetTotalAndAppliedCost());
                }
                //For labor we don't want to use the above total.  We should walk
                //the CO tree and add up all the PBS activity labor costs.
                CostBucket laborCB = new CostBucket();
                foreach (PBSTreeAct act in myCO.GetAllActivitiesInOrder()) {
                    laborCB.AddCostFromOtherBucket(act.GetTotalAndAppliedCost());
                }
                // Each field is overwritten only while it is negative, so loaded values survive;
                // for example, a LaborRequirement of 12 stays 12 even when cb.TPHours is 40.
                if (myCO.LaborRequirement < 0) myCO.LaborRequirement = cb.TPHours;
                if (myCO.EstimatedCost < 0) myCO.EstimatedCost = cb.TPTotalCost;
                if (myCO.EstimatedCostLabor < 0) myCO.EstimatedCostLabor = laborCB.TPLaborCost;
                inCB.AddCostFromOtherBucket(cb);
            }
        }

        /// <summary>
        /// Adds this CO's activity labor estimates to each child's recursive total, so the result
        /// covers the whole subtree, unlike TPEstimatedCost, which reads only this node.
        /// </summary>
        public double TPEstimatedLaborCost() {
            double TotalLabor = myCO.GetEstimatedCostLabor();
            foreach (PBSTreeBase child in GetChildren()) {
                TotalLabor += child.TPEstimatedLaborCost();
            }
            return TotalLabor;
        }

        public double TPLaborRequirement() {
            return myCO.LaborRequirement;
        }

        /// <summary>
        /// This and the other NoChildren sums read only this node's activities in ActOrder order
        /// and never visit children.
        /// </summary>
        public double TPEstimatedCostNoChildren() {
            double totalEstimatedCost = 0;
            foreach(PBSTreeAct act in myCO.GetAllActivitiesInOrder()) {
                totalEstimatedCost += act.EstimatedCost;
            }
            return totalEstimatedCost;
        }

        public double TPEstimatedLaborCostNoChildren() {
            double totalEstimatedLaborCost = 0;
            foreach (PBSTreeAct act in myCO.GetAllActivitiesInOrder()) {
                totalEstimatedLaborCost += act.EstimatedCostLabor;
            }
            return totalEstimatedLaborCost;
        }

        public double TPEstimatedNonLaborCostNoChildren() {
            double totalEstimatedNonLaborCost = 0;
            foreach (PBSTreeAct act in myCO.GetAllActivitiesInOrder()) {
                // Non-labor is cost minus labor per activity; an activity estimated at 100 with 30
                // labor adds 70.
                totalEstimatedNonLaborCost += act.EstimatedCost - act.EstimatedCostLabor;
            }
            return totalEstimatedNonLaborCost;
        }

        public double TPLaborRequirementNoChildren() {
            double totalLaborReq = 0;
            foreach (PBSTreeAct act in myCO.GetAllActivitiesInOrder()) {
                totalLaborReq += act.LaborRequirement;
            }
            return totalLaborReq;
        }

        /// <summary>
        /// Finds the activity anywhere in this subtree through GetActivity, which throws when no
        /// node holds ActId, then hands the assignment to that activity.
        /// </summary>
        public void AddAssignment(Guid ActId, Guid WbsId, int WbsOrder, double percent, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType type,
                                                string wbsName) {
            PBSTreeAct tAct = GetActivity(ActId);
            tAct.AddAssignment(WbsId, WbsOrder, percent, type, wbsName);
        }

        /// <summary>
        /// Finds the owning node by resource Id anywhere in the subtree, and throws when none holds
        /// it.
        /// </summary>
        public void AddResourceAssignment(Guid ResId, Guid WbsId, int WbsOrder, double Percent, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType type,
                                        string wbsName) {
            PBSTreeResource tRes = GetResource(ResId);
            tRes.AddAssignment(WbsId, WbsOrder, Percent, type, wbsName);
        }

        /// <summary>
        /// This overload resolves the activity by ActId and passes ResId on to it.
        /// </summary>
        public void AddAssignment(Guid ResId, Guid ActId, Guid WbsId, int WbsOrder, double percentLabor, double percentNonLabor, bool hoursSpecified, double hours, string wbsName) {
            PBSTreeAct tAct = GetActivity(ActId);
            tAct.AddAssignment(ResId, WbsId, WbsOrder, percentLabor, percentNonLabor, hoursSpecified, hours, wbsName);
        }

        public void AddAssignment(Guid ActId, Guid WbsId, int WbsOrder, double percentLabor, double percentNonLabor, bool hoursSpecified, double hours, string wbsName) {
            PBSTreeAct tAct = GetActivity(ActId);
            tAct.AddAssignment(WbsId, WbsOrder, percentLabor, percentNonLabor, hoursSpecified, hours, wbsName);
        }

        /// <summary>
        /// The first node in pre-order whose CO contains ActId supplies the activity; throws rather
        /// than returning null when nothing matches.
        /// </summary>
        public PBSTreeAct GetActivity(Guid ActId) {
            PBSTreeBase pbsBase = GetNodeWithTargetActivity(ActId);
            if (pbsBase == null) throw new Exception("Activity Id not found when trying to add an assignment");
            return pbsBase.myCO.GetActivity(ActId);
        }

        public PBSTreeResource GetResource(Guid ResId) {
            PBSTreeBase pbsBase = GetNodeWithTargetResource(ResId);
            if (pbsBase == null) throw new Exception("Resource Id not found when trying to add an assignment");
            return pbsBase.myCO.GetResource(ResId);
        }

        /// <summary>
        /// This node wins if its CO holds the activity; otherwise the first child subtree that
        /// returns a non-null node wins. Returns null when none does.
        /// </summary>
        public PBSTreeBase GetNodeWithTargetActivity(Guid ActId) {
            if (myCO.DoesActivityExist(ActId)) return this;
            PBSTreeBase realBase = null;
            foreach (var child in GetChildren()) {
                realBase = child.GetNodeWithTargetActivity(ActId);
                if (realBase != null) return realBase;
            }
            return realBase;
        }

        /// <summary>
        /// Same pre-order search, but a node matches when any of its activities owns a resource
        /// with this Id.
        /// </summary>
        public PBSTreeBase GetNodeWithTargetResource(Guid ResId) {
            if (myCO.DoesResourceExist(ResId)) return this;
            PBSTreeBase realBase = null;
            foreach (var child in GetChildren()) {
                realBase = child.GetNodeWithTargetResource(ResId);
                if (realBase != null) return realBase;
            }
            return realBase;
        }

        /// <summary>
        /// Returns false instead of throwing when no CO is attached.
        /// </summary>
        public bool IsElementParent() {
            if (myCO == null) return false;
            return myCO.isParent;
        }

        /// <summary>
        /// Pre-order search by CO Id that stops at the first child subtree returning a match;
        /// returns null when no node has that Id.
        /// </summary>
        public PBSTreeBase GetBaseForCO(Guid COId) {
            if (myCO.Id == COId) return this;
            PBSTreeBase tBase = null;
            foreach (var child in GetChildren()) {
                tBase = child.GetBaseForCO(COId);
                if (tBase != null) {
                    break;
                }
            }
            return tBase;
        }

        /// <summary>
        /// Clears assignments on every activity in this node and in all descendants.
        /// </summary>
        public void ClearAssignments() {
            myCO.ClearAssignments();
            foreach (var child in GetChildren()) {
                child.ClearAssignments();
            }
        }

        /// <summary>
        /// Same search as GetBaseForCO; Id reads myCO.Id.
        /// </summary>
        public PBSTreeBase GetCObyId(Guid coId) {
            if (this.Id == coId) return this;
            PBSTreeBase foundBase = null;
            foreach (var kid in GetChildren()) {
                foundBase = kid.GetCObyId(coId);
                if (foundBase != null) {
                    break;
                }
            }
            return foundBase;
        }

        /// <summary>
        /// Appends activity Ids in ActOrder order for this node, then for each descendant in
        /// pre-order; the list is never cleared, so a second call with the same list adds
        /// duplicates.
        /// </summary>
        public void GetAllActsForCOAndChildrenCOs(ref List<Guid> aList) {
            myCO.GetActGuids(ref aList);
            foreach (var co in GetChildren()) {
                co.GetAllActsForCOAndChildrenCOs(ref aList);
            }
        }

        public void GetAllActsForCO(ref List<Guid> aList) {
            myCO.GetActGuids(ref aList);
        }

        /// <summary>
        /// Returns the largest of maxIndent and every Indent in the subtree; called with 0 on a
        /// root of Indent 1 whose children have Indent 2 and 3, it returns 3.
        /// </summary>
        public int GetMaxIndenture(int maxIndent) {
            int cIndent = (maxIndent > myCO.Indent ? maxIndent : myCO.Indent);
            foreach (var child in GetChildren()) {
                int curr = child.GetMaxIndenture(cIndent);
                if (curr > cIndent) cIndent = curr;
            }
            return cIndent;
        }

        /// <summary>
        /// Recomputes assignment percentages for this node's activities, then recurses into each
        /// child.
        /// </summary>
        public void CalcPercentUsedForActivities() {
            LogMsg("PBSTreeBase::CalcPercentUsedForActivities", "Super Verbose");
            if (myCO != null) myCO.CalcActPercentAssigned();
            foreach (var child in GetChildren()) child.CalcPercentUsedForActivities();
        }

        public CostBucket GetCostDataForWBSElement(Guid WbsId, string actType) {
            CostBucket retVal;
            retVal = myCO.GetCostDataForWBSElement(WbsId, actType);
            return retVal;
        }

        /// <summary>
        /// "Undefined" makes PBSTreeCO count every activity type; the costs of the whole subtree
        /// pile up in inCB.
        /// </summary>
        public void GetTotalWBSElementCost(Guid WbsId, ref CostBucket inCB) {
            inCB.AddCostFromOtherBucket(GetCostDataForWBSElement(WbsId, "Undefined"));
            foreach (var child in GetChildren()) child.GetTotalWBSElementCost(WbsId, ref inCB);
        }

        public CostBucket GetTotalAppliedCostForCO() {
            return myCO.GetTotalAppliedCostForCO();
        }

        public CostBucket GetTotalCostForActivity(Guid ActId) {
            return myCO.GetTotalCostForActivity(ActId);
        }

        /// <summary>
        /// Adds each node's applied cost in pre-order; the percentages that each per-node bucket
        /// carries are not recomputed for the sum.
        /// </summary>
        public void GetTotalAppliedCostForProject(ref CostBucket cb) {
            cb.AddCostFromOtherBucket(GetTotalAppliedCostForCO());
            foreach(var child in GetChildren()) child.GetTotalAppliedCostForProject(ref cb);
        }

        public List<PBSTreeAct> GetPbsActivities() {
            return myCO.GetAllActivitiesInOrder();
        }

        public List<string> GetActivtyNames() {
            return myCO.GetActivityNames();
        }

        /// <summary>
        /// Checks only this node's CO, which throws if TargetId matches neither an activity nor a
        /// resource there.
        /// </summary>
        public bool DropAllowedByHierarchy(PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType type, Guid TargetId, Guid WbsId) {
            return myCO.DropAllowedByHierarchy(type, TargetId, WbsId);
        }

        /// <summary>
        /// Returns the Inputs list held by the matching node, found in pre-order, so changes the
        /// caller makes reach the CO; returns null when no node matches.
        /// </summary>
        public List<PBSTreeInput> GetInputsForBase(Guid targetId) {
            if (this.Id == targetId) {
                return myCO.GetInputs();
            }
            List<PBSTreeInput> foundInputs = null;
            foreach (var item in this.GetChildren()) {
                foundInputs = item.GetInputsForBase(targetId);
                if (foundInputs != null) return foundInputs;
            }
            return foundInputs;
        }

        /// <summary>
        /// Same search as GetInputsForBase, returning the node's Metrics list.
        /// </summary>
        public List<PBSTreeMetric> GetMetricsForBase(Guid targetId) {
            if (this.Id == targetId) {
                return myCO.GetMetrics();
            }
            List<PBSTreeMetric> foundMetrics = null;
            foreach (var item in this.GetChildren()) {
                foundMetrics = item.GetMetricsForBase(targetId);
                if (foundMetrics != null) return foundMetrics;
            }
            return foundMetrics;
        }

        /// <summary>
        /// Same search, but the result is a new list built from ActOrder.
        /// </summary>
        public List<PBSTreeAct> GetActivitiesForBase(Guid targetId) {
            if (this.Id == targetId) {
                return myCO.GetAllActivitiesInOrder();
            }
            List<PBSTreeAct> foundActivitiesList = null;
            foreach (var item in this.GetChildren()) {
                foundActivitiesList = item.GetActivitiesForBase(targetId);
                if (foundActivitiesList != null) return foundActivitiesList;
            }
            return foundActivitiesList;
        }

        /// <summary>
        /// Adds COs in pre-order, starting with this node.
        /// </summary>
        public void FillPBSTreeList(ref PBSTreeList list) {
            list.coList.Add(myCO);
            foreach (var item in GetChildren()) item.FillPBSTreeList(ref list);
        }

        /// <summary>
        /// Collects every descendant Id in pre-order, but not this node's own Id.
        /// </summary>
        public void GetChildCOGuids(ref List<Guid> gList) {
            foreach(var item in GetChildren()) {
                gList.Add(item.Id);
                item.GetChildCOGuids(ref gList);
            }
        }

        /// <summary>
        /// Populates a dictionary, keyed by WBS.Id showing the values for labor
        /// non-labor and total aggregated over the entire project under us.  This overload assumes
        /// we are currently under all activities.
        /// </summary>
        /// <param name="data"></param>
        public void GetFullWbsData(ref SortedDictionary<Guid, CostBucket> data, string actType) {
            // Each WBS Id assigned here is either added with this node's bucket or merged into the
            // existing entry, so a WBS shared by several nodes ends up with their summed cost.
            var IdList = GetCO().GetWbsIdsAssigned();
            foreach(var id in IdList) {
                var cb = GetCO().GetCostDataForWBSElement(id, actType);
                if (!data.Keys.Contains(id)) data.Add(id, cb);
                else {
                    data[id].AddCostFromOtherBucket(cb);
                }
            }
            foreach (var child in GetChildren()) child.GetFullWbsData(ref data, actType);
        }

        /// <summary>
        /// Will return a string -> Element list with all the assignments for all activities under us
        /// </summary>
        /// <param name="data"></param>
        public void GetGenericAssignments(ref SortedDictionary<string, PbsTreeWbsAssignmentElement> data) {
            // Each activity adds its entries under this CO's DefinitionName, and the dictionary is
            // shared across the whole subtree.
            GetCO().GetGenericAssignments(ref data);
            foreach (var child in GetChildren()) child.GetGenericAssignments(ref data);
        }

        /// <summary>
        /// The full batch goes to every node; each CO keeps only the entries whose key starts with
        /// its DefinitionName.
        /// </summary>
        public void AddGenericAssignments(SortedDictionary<string, PbsTreeWbsAssignmentElement> data) {
            myCO.AddGenericAssignmentFromBatch(data);
            foreach(var child in GetChildren()) child.AddGenericAssignments(data);
        }

        /// <summary>
        /// Build a wbs copy bucket for all children that fills in the names and ids of pbs element.  They
        /// must be filled from the source and target pbs trees independently, and then compared to ensure matching
        /// pbs elements.  The list will be sized to match the pbs tree that you are moving assignments in
        /// </summary>
        /// <param name="order"></param>
        /// <param name="indent"></param>
        /// <param name="map"></param>
        public int BuildBranchMap(int order, int indent, ref List<WbsCopyBucket> map, bool includeKids) {
            // The key joins InternalName, order and indent with Utility.GetDelimiter;
            // CompareBrancheMap rebuilds the same string on the target tree to check that the
            // entries line up.
            string pbsInfoString = string.Format("{0}{1}{2}{3}{4}", InternalName, Utility.GetDelimiter(), order.ToString(),
                Utility.GetDelimiter(), indent);
            WbsCopyBucket newBucket = new WbsCopyBucket();
            newBucket.PbsOrder = order;
            newBucket.PbsSourceIdString = pbsInfoString;
            newBucket.PbsSourceId = myCO.Id;
            myCO.WbsCopyGetPbsAssignments(ref newBucket);
            map.Add(newBucket);
            // Orders follow pre-order: each child gets one more than the last order used, and the
            // last order in the subtree is returned. A root at 0 with child A (which has one
            // child) and child B gives root 0, A 1, A's child 2, B 3, and returns 3.
            int newOrder = order;
            if (includeKids) {
                newOrder = order;
                foreach (var child in GetChildren()) {
                    newOrder++;
                    newOrder = child.BuildBranchMap(newOrder, indent + 1, ref map, includeKids);
                }
            }
            return newOrder;
        }

        /// <summary>
        /// Walks the target tree in the same pre-order and indexes map by order, so the map must
        /// have come from BuildBranchMap with the same starting order. With includeKids the whole
        /// key must match; without it only the name part is checked. On success this node's Id is
        /// stored as PbsTargetId.
        /// </summary>
        public int CompareBrancheMap(int order, int indent, ref List<WbsCopyBucket> map, bool includeKids) {
            int kidsCount;
            if (includeKids) {
                string pbsInfoString = string.Format("{0}{1}{2}{3}{4}", InternalName, Utility.GetDelimiter(), order.ToString(),
                    Utility.GetDelimiter(), indent);
                if (map[order].PbsSourceIdString != pbsInfoString) {
                    throw new Exception(string.Format("CompareBranchMap: mapEntry: {0} did not match map entry {1} at order: {2}",
                        pbsInfoString, map[order], order.ToString()));
                }
            }
            else {
                // Regex.Split treats the delimiter as a regular-expression pattern; at least three
                // parts are required.
                var parts = Regex.Split(map[order].PbsSourceIdString, Utility.GetDelimiter());
                if (parts.Length < 3) throw new Exception(string.Format("WbsCopy map contains a malformed entry: {0} for order number: {1}",
                    map[order].PbsSourceIdString, order));
                if (parts[0] != InternalName) {
                    string pbsInfoString = string.Format("{0}{1}{2}{3}{4}", InternalName, Utility.GetDelimiter(), order.ToString(),
                        Utility.GetDelimiter(), indent);
                    throw new Exception(string.Format("CompareBranchMap: mapEntry: {0} did not match map entry {1} at order: {2}",
                        pbsInfoString, map[order], order.ToString()));
                }
            }
            map[order].PbsTargetId = myCO.Id;
            kidsCount = order;
            if (includeKids) {
                foreach (var child in GetChildren()) {
                    // A child is visited only while another map entry exists, so extra target
                    // nodes beyond the map are left unmatched instead of indexing past its end.
                    if (kidsCount + 1 < map.Count()) {
                        kidsCount++;
                        kidsCount = child.CompareBrancheMap(kidsCount, indent + 1, ref map, includeKids);
                    }
                }
            }
            return kidsCount;
        }

        /// <summary>
        /// Each activity in the subtree adds its entries to one shared dictionary, in pre-order.
        /// </summary>
        public void BuildWbsMap(ref SortedDictionary<int, Guid> data) {
            myCO.BuildWbsMap(ref data);
            foreach(var child in GetChildren()) {
                child.BuildWbsMap(ref data);
            }
        }

        /// <summary>
        /// Acts on this node only; PBSTreeCO skips the element when no resource matches its
        /// activity and resource names.
        /// </summary>
        public void AddAssignmentByWbsCostBucketAssignmentElement(WbsCopyBucketAssignmentElement element, Guid Id, string Name, int order) {
            myCO.AddAssignmentByWbsCostBucketAssignmentElement(element, Id, Name, order);
        }

        /// <summary>
        /// Names get numbers in the order they are first seen in pre-order across the subtree, so a
        /// name that appears again in a later node keeps its first number.
        /// </summary>
        public void BuildActivityOrderList(ref SortedDictionary<string, int> data) {
            GetCO().BuildActivityOrderList(ref data);
            foreach (var child in GetChildren()) child.BuildActivityOrderList(ref data);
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

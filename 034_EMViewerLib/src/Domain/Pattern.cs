/*
 * Builds a pattern from a WbsTreeNode by collecting WBS elements into a contiguous block under a
 * common indent level and numbering that level with dynamic WBS numbers. Each collected element is
 * mirrored as a PatternWbsElement keyed by the source element's UniqueId. PBS paths of the form
 * coName.actName.resName are then attached with percentages, and each CO name is recorded once in
 * COTypesList. Lookups by path or dynamic number read those records. Create yields a new identity
 * with copied contents, while Copy also keeps Id and Name; both place the same PatternWbsElement
 * objects into the new dictionaries.
 */
using LaunchPadUtility;
using System;
using System.Collections.Generic;
using System.Linq;
namespace EMViewerLib.Domain
{
    public class Pattern
    {
        /// <summary>
        /// COTypesList returns this list itself, so callers can change it directly, as Create and
        /// Copy do.
        /// </summary>
        private List<string> _coTypesList;
        public string Name { get; set; }
        public System.Guid Id { get; set; }
        public int Order { get; set; }
        public System.Guid TopWbsNodeId { get; private set; }
        public List<string> COTypesList { get => _coTypesList; }

        /// <summary>
        /// Keyed by the integer keys the WbsTreeNode lookups fill in. A key already present is
        /// never replaced.
        /// </summary>
        private SortedDictionary<int, WbsTreeBase> wbsElements;
        /// <summary>
        /// Keyed by the source WBS element's UniqueId, not by PatternWbsElement.UniqueId.
        /// </summary>
        private SortedDictionary<System.Guid, PatternWbsElement> patternWbselements;

        private IEMVLog _myLog;

        public Pattern(string inName, int inOrder, Guid topWBSId)
        {
            this.Name = inName; Order = inOrder;
            this.Id = System.Guid.NewGuid();
            wbsElements = new SortedDictionary<int, WbsTreeBase>();
            patternWbselements = new SortedDictionary<System.Guid, PatternWbsElement>();
            TopWbsNodeId = topWBSId;
            _coTypesList = new List<string>();
        }

        /// <summary>
        /// Without a supplied name, the new Guid's string is used as the Name.
        /// </summary>
        public Pattern(System.Guid topWBSId)
        {
            this.Order = 0;
            this.Id = System.Guid.NewGuid();
            this.Name = Id.ToString();
            wbsElements = new SortedDictionary<int, WbsTreeBase>();
            patternWbselements = new SortedDictionary<System.Guid, PatternWbsElement>();
            TopWbsNodeId = topWBSId;
            _coTypesList = new List<string>();
        }

        /// <summary>
        /// Empties all state, including the Id, but keeps the log.
        /// </summary>
        public void Clear()
        {
            Order = 0;
            Id = System.Guid.Empty;
            Name = string.Empty;
            wbsElements.Clear();
            patternWbselements.Clear();
            TopWbsNodeId = System.Guid.Empty;
            _coTypesList.Clear();
        }

        /// <summary>
        /// Gets a fresh Id and a Guid-based Name from the constructor and copies only Order and the
        /// collections.
        /// </summary>
        public Pattern Create()
        {
            Pattern newPattern = new Pattern(TopWbsNodeId);
            newPattern.Order = Order;
            foreach (KeyValuePair<int, WbsTreeBase> element in wbsElements) newPattern.wbsElements.Add(element.Key, element.Value);
            foreach (KeyValuePair<System.Guid,PatternWbsElement>element in patternWbselements) newPattern.patternWbselements.Add(element.Key, element.Value);
            foreach (string coTypeName in COTypesList) newPattern.COTypesList.Add(coTypeName);
            return newPattern;
        }

        public Pattern Copy()
        {
            Pattern newPattern = new Pattern(TopWbsNodeId);
            newPattern.Id = Id;
            newPattern.Name = Name;
            newPattern.Order = Order;
            foreach (KeyValuePair<int, WbsTreeBase> element in wbsElements) newPattern.wbsElements.Add(element.Key, element.Value);
            foreach (KeyValuePair<System.Guid, PatternWbsElement> element in patternWbselements) newPattern.patternWbselements.Add(element.Key, element.Value);
            foreach (string coTypeName in COTypesList) newPattern.COTypesList.Add(coTypeName);
            return newPattern;
        }

        /// <summary>
        /// Expands the pattern to include the element wbsId. An element with indent -1 leaves the
        /// pattern unchanged. The working level starts one above the element and drops to the
        /// shallowest indent already held: a new element at indent 3 gives 2, lowered to 1 if the
        /// pattern already holds an indent-1 element. Ancestors and earlier siblings at that level
        /// are then gathered for the new element and every deeper existing element.
        /// </summary>
        public void AddAssignement(WbsTreeNode wbsList, System.Guid wbsId)
        {
            WbsTreeBase wbsTemp = wbsList.GetWbsElement(wbsId);
            int parentIndentLevel = wbsTemp.Indent - 1;
            if (parentIndentLevel == -2) return;

            LogMsg("Patter::AddPattern::wbsElement Cnt: " + wbsElements.Count().ToString());

            foreach (KeyValuePair<int,WbsTreeBase> element in wbsElements)
            {
                if (element.Value.Indent < parentIndentLevel) parentIndentLevel = element.Value.Indent;
            }
            SortedDictionary<int, WbsTreeBase> newwbsElements = new SortedDictionary<int, WbsTreeBase>();
            wbsList.GetParentAtIndentLevelAndPreviousSiblings(parentIndentLevel, wbsId, ref newwbsElements);
            LogMsg("Pattern::AddPattern Calling wbsList::GetParentAtIndentLevelAndPreviousSiblings");
            foreach (KeyValuePair<int, WbsTreeBase> element in wbsElements)
            {
                if (element.Value.Indent > parentIndentLevel)
                {
                    LogMsg("Pattern::AddPattern Calling wbsList::GetParentAtIndentLevelAndPreviousSiblings");
                    wbsList.GetParentAtIndentLevelAndPreviousSiblings(parentIndentLevel, element.Value.UniqueId, ref newwbsElements);
                }
            }
            foreach (KeyValuePair<int, WbsTreeBase> element in newwbsElements)
            {
                if (!wbsElements.Keys.Contains(element.Key))
                {
                    LogMsg("Pattern::AddPattern Adding wbsElement: " + element.Value.Name);
                    wbsElements.Add(element.Key, element.Value);
                }
            }
            newwbsElements.Clear();
            //with the new wbselements create a new patternWbsElements collection

            int minOrderAtSameIndentLevel = wbsElements.First().Value.Order;
            int maxOrderAtSameIndentLevel = minOrderAtSameIndentLevel;
            foreach (KeyValuePair<int, WbsTreeBase> element in wbsElements) if (element.Value.Indent == parentIndentLevel && element.Value.Order > maxOrderAtSameIndentLevel) maxOrderAtSameIndentLevel = element.Value.Order;
            LogMsg("Pattern::AddPattern calling: wbsList.GetWbsElementAtIndentbetweenMinMaxOrder");
            // Fills any gap so every element at the working level between the two orders joins the
            // pattern.
            wbsList.GetWbsElementAtIndentbetweenMinMaxOrder(parentIndentLevel, minOrderAtSameIndentLevel, maxOrderAtSameIndentLevel, ref newwbsElements);
            foreach (KeyValuePair<int, WbsTreeBase> element in newwbsElements)
            {
                if (!wbsElements.Keys.Contains(element.Key))
                {
                    LogMsg("Pattern::AddPattern Adding wbsElement: " + element.Value.Name);
                    wbsElements.Add(element.Key, element.Value);
                }
            }
            newwbsElements.Clear();
            int cnt = 0;
            foreach (KeyValuePair<int, WbsTreeBase> element in wbsElements) {
                if (element.Value.Indent == parentIndentLevel) cnt++;
            }
            // Several roots at one level are grouped under the first element's parent one level
            // up, and numbering then applies to that higher level.
            if (cnt > 1)
            {
                parentIndentLevel--;
                WbsTreeBase test = wbsElements.First().Value;
                wbsList.GetParentAtIndentLevel(parentIndentLevel, wbsElements.First().Value.UniqueId, ref newwbsElements);
                LogMsg("Pattern::AddPattern newwbsElements cnt: " + newwbsElements.Count().ToString());
                foreach (KeyValuePair<int, WbsTreeBase> element in newwbsElements)
                {
                    if (!wbsElements.Keys.Contains(element.Key))
                    {
                        LogMsg("Pattern::AddPattern Adding wbsElement: " + element.Value.Name);
                        wbsElements.Add(element.Key, element.Value);
                    }
                }
            }

            // Numbers the elements at the final level 1, 2, 3 in key order; with one root it
            // simply gets 1.
            int indexNum = 0;
            foreach(KeyValuePair<int,WbsTreeBase> element in wbsElements)
            {
                if (element.Value.Indent == parentIndentLevel)
                {
                    indexNum++;
                    element.Value.AssignDynamicWbsNumber(indexNum.ToString());
                }
            }

            foreach (KeyValuePair<int, WbsTreeBase> element in wbsElements)
            {
                // Elements already mirrored keep their PBS assignments and only receive the
                // refreshed dynamic number.
                if (!patternWbselements.Keys.Contains(element.Value.UniqueId))
                {
                    PatternWbsElement pElement = new PatternWbsElement() { Description = element.Value.Name, DynamicWbsId = element.Value.DynamicWbsId, Id = element.Value.Id, Indent = element.Value.Indent, Order = element.Value.Order, OrigWbsUniqueId = element.Value.UniqueId };
                    LogMsg("Pattern::AddPattern Adding element patternWbsElements " + element.Value.Name);
                    patternWbselements.Add(element.Value.UniqueId, pElement);
                }
                else
                {
                    LogMsg("Pattern::AddPattern Assigning Dynamic WBS: " + element.Value.DynamicWbsId);
                    patternWbselements[element.Value.UniqueId].DynamicWbsId = element.Value.DynamicWbsId;
                }
            }
        }

       
        /// <summary>
        /// wbsId must be a source UniqueId already in the pattern, or the method throws. Repeating
        /// a path replaces its earlier percent rather than adding to it.
        /// </summary>
        public void UpdateAssignmentWithPbsInfo(System.Guid wbsId, string coName, string actName, string resName, double percent)
        {
            string path = coName + "." + actName + "." + resName;
            if (!patternWbselements.Keys.Contains(wbsId)) throw new Exception("Pattern does not contain targeted WBS element");
            patternWbselements[wbsId].AddWbsAssignment(path, percent);
            if (!PatternContainsCOType(coName)) AddCOType(coName);
        }

        /// <summary>
        /// Returns the internal dictionary, so changes made by the caller alter this pattern.
        /// </summary>
        public System.Collections.Generic.SortedDictionary<System.Guid,PatternWbsElement> GetPatternElements()
        {
            return patternWbselements;
        }
      

        /// <summary>
        /// Only percentages above zero count, and a dynamic number shared by two elements would
        /// appear twice.
        /// </summary>
        public List<string> GetDynamicWbsIdForPath(string path)
        {
            List<string> output = new List<string>();
            foreach (KeyValuePair<System.Guid,PatternWbsElement> element in patternWbselements)
            {
                double percent = element.Value.GetPercentForPbsElement(path);
                if (percent > 0) output.Add(element.Value.DynamicWbsId);
            }
            return output;
        }

        /// <summary>
        /// Returns 0 for an unknown number or path. If several elements share the number, the last
        /// in Guid order decides.
        /// </summary>
        public double GetPercentByDynamicWbsId(string dynamicWbsId, string path)
        {
            double output = 0.0;
            foreach (KeyValuePair<System.Guid,PatternWbsElement> element in patternWbselements)
            {
                if(element.Value.DynamicWbsId == dynamicWbsId)
                {
                    output = element.Value.GetPercentForPbsElement(path);
                }
            }
            return output;
        }

        public bool PatternContainsCOType(string cotype)
        {
            return _coTypesList.Contains(cotype);
        }

        public void AddCOType(string coTypeName)
        {
            if (!_coTypesList.Contains(coTypeName)) _coTypesList.Add(coTypeName);
        }

        public void SetLog(IEMVLog inLog)
        {
            _myLog = inLog;
        }

        private void LogMsg(string msg)
        {
            if (_myLog != null)
            {
                _myLog.AddMessage(msg, "Verbose");
            }
        }
    }

    /// <summary>
    /// Snapshot of one WBS element's descriptive fields plus a map from PBS path to percent.
    /// </summary>
    public class PatternWbsElement
    {
        private System.Collections.Generic.SortedDictionary<string,double> _wbsAssignmentElements;
        public System.Collections.Generic.SortedDictionary<string,double> WbsAssignmentElements { get => _wbsAssignmentElements; }
        /// <summary>
        /// A fresh identity for each instance; OrigWbsUniqueId links back to the source element.
        /// </summary>
        public System.Guid UniqueId { get; set; }
        public System.Guid OrigWbsUniqueId { get; set; }
        public string Id { get; set; }
        public string Description { get; set; }
        public int Order { get; set; }
        public int Indent { get; set; }
        public string DynamicWbsId { get; set; }

        public PatternWbsElement()
        {
            _wbsAssignmentElements = new SortedDictionary<string, double>();
            this.UniqueId = System.Guid.NewGuid();
        }

        /// <summary>
        /// Inserts or overwrites, so each path holds a single percent.
        /// </summary>
        public void AddWbsAssignment(string PbsIdString, double percent)
        {
            if (!_wbsAssignmentElements.Keys.Contains(PbsIdString)) _wbsAssignmentElements.Add(PbsIdString, percent);
            else _wbsAssignmentElements[PbsIdString] = percent;
        }

        /// <summary>
        /// Yields 0 for a path never assigned.
        /// </summary>
        public double GetPercentForPbsElement(string pbsId)
        {
            double output = 0.0;
            if(_wbsAssignmentElements.Keys.Contains(pbsId)) output = _wbsAssignmentElements[pbsId];
            return output;
        }

    }
}

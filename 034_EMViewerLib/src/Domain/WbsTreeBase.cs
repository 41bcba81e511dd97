using System;
using System.Collections.Generic;
using System.Linq;
using LaunchPadUtility.XMLSchemaV1_4;

namespace EMViewerLib.Domain
{
    /// <summary>
    /// Node of the WBS tree wrapping one WbsTreeElement; subclasses supply the children. Walks are
    /// depth first, parent before children, so they follow Order. An element is found by its
    /// UniqueId; its full name is "Id Name", as the tree shows it.
    /// </summary>
    public abstract class WbsTreeBase
    {
        protected WbsTreeElement myEle;

        public abstract List<WbsTreeBase> GetChildren();

        public WbsTreeBase(WbsTreeElement ele)
        {
            myEle = ele;
        }

        public string Id { get => myEle.WbsId; }
        public string Name { get => myEle.Name; }
        public Guid UniqueId { get => myEle.UniqueId; }
        public int Order { get => myEle.Order; }
        public int Indent { get => myEle.Indent; }
        public double BottomsUpCost { get => myEle.BottomsUpCost; }
        public List<Tuple<string, WbsAttribute>> Attributes { get => myEle.Attributes; }

        /// <summary>
        /// Position-based id ("1", "1.2", ...) set by AssignDynamicWbsNumber, so two branches of
        /// the same shape can be matched element by element.
        /// </summary>
        public string DynamicWbsId { get; set; }

        /// <summary>
        /// Clears what a mapping left on the tree: the dynamic ids of the last pattern.
        /// </summary>
        public void Clear()
        {
            foreach (WbsTreeBase wbs in GetWbsBasesInOrder()) wbs.DynamicWbsId = null;
        }

        public bool IsElementParnet()
        {
            return GetChildren().Count > 0;
        }

        public List<WbsTreeBase> GetWbsBasesInOrder()
        {
            List<WbsTreeBase> list = new List<WbsTreeBase>() { this };
            foreach (WbsTreeBase child in GetChildren()) list.AddRange(child.GetWbsBasesInOrder());
            return list;
        }

        public WbsTreeBase GetWbsElement(Guid uniqueId)
        {
            return GetWbsBasesInOrder().FirstOrDefault(w => w.UniqueId == uniqueId);
        }

        public WbsTreeBase Get(Guid uniqueId)
        {
            return GetWbsElement(uniqueId);
        }

        public WbsTreeBase GetWbsElementByOrder(int order)
        {
            return GetWbsBasesInOrder().FirstOrDefault(w => w.Order == order);
        }

        /// <summary>
        /// The element that holds uniqueId among its children, or null.
        /// </summary>
        public WbsTreeBase GetWbsElementParent(Guid uniqueId)
        {
            return GetWbsBasesInOrder().FirstOrDefault(w => w.GetChildren().Any(c => c.UniqueId == uniqueId));
        }

        /// <summary>
        /// Order of the element, or -1 when it is not in this tree.
        /// </summary>
        public int GetWbsOrder(Guid uniqueId)
        {
            WbsTreeBase wbs = GetWbsElement(uniqueId);
            return wbs == null ? -1 : wbs.Order;
        }

        public string GetWbsFullNameById(Guid uniqueId)
        {
            WbsTreeBase wbs = GetWbsElement(uniqueId);
            return wbs == null ? string.Empty : wbs.Id + " " + wbs.Name;
        }

        public Dictionary<string, WbsTreeBase> GetWbsElementFullNameDict()
        {
            Dictionary<string, WbsTreeBase> dict = new Dictionary<string, WbsTreeBase>();
            foreach (WbsTreeBase wbs in GetWbsBasesInOrder()) dict[wbs.Id + " " + wbs.Name] = wbs;
            return dict;
        }

        /// <summary>
        /// The dotted name path from this element down to uniqueId, or an empty string.
        /// </summary>
        public string GetPath(Guid uniqueId)
        {
            if (UniqueId == uniqueId) return Name;
            foreach (WbsTreeBase child in GetChildren())
            {
                string path = child.GetPath(uniqueId);
                if (path != string.Empty) return Name + "." + path;
            }
            return string.Empty;
        }

        public Guid GetFirstChildsUniqueId()
        {
            return GetChildren().Count > 0 ? GetChildren()[0].UniqueId : Guid.Empty;
        }

        public List<int> GetChildrensOrder()
        {
            return GetChildren().Select(c => c.Order).ToList();
        }

        /// <summary>
        /// Adds the UniqueIds of all descendants.
        /// </summary>
        public void GetAllChildren(ref List<Guid> guids)
        {
            foreach (WbsTreeBase child in GetChildren())
            {
                guids.Add(child.UniqueId);
                child.GetAllChildren(ref guids);
            }
        }

        public void GetWbsElementInFlatList(ref SortedDictionary<int, WbsTreeBase> data)
        {
            foreach (WbsTreeBase wbs in GetWbsBasesInOrder()) data[wbs.Order] = wbs;
        }

        public void FillWBSTreeList(ref WbsTreeList list)
        {
            foreach (WbsTreeBase wbs in GetWbsBasesInOrder()) list.eleList.Add(wbs.myEle);
        }

        /// <summary>
        /// Numbers this element num and its children num.1, num.2, ... down the whole branch.
        /// </summary>
        public void AssignDynamicWbsNumber(string num)
        {
            DynamicWbsId = num;
            int i = 0;
            foreach (WbsTreeBase child in GetChildren()) child.AssignDynamicWbsNumber(num + "." + (++i).ToString());
        }

        public WbsTreeBase GetWbsElementByDynamicWbsId(string dynamicWbsId)
        {
            return GetWbsBasesInOrder().FirstOrDefault(w => w.DynamicWbsId == dynamicWbsId);
        }

        public bool DynamicWbsIdFound(string dynamicWbsId)
        {
            return GetWbsElementByDynamicWbsId(dynamicWbsId) != null;
        }

        /// <summary>
        /// Order -> { DynamicWbsId, Id } for every element of the branch.
        /// </summary>
        public void GetDynamicWbsMap(ref SortedDictionary<int, List<string>> map)
        {
            foreach (WbsTreeBase wbs in GetWbsBasesInOrder()) map[wbs.Order] = new List<string>() { wbs.DynamicWbsId, wbs.Id };
        }

        /// <summary>
        /// Adds the ancestor of uniqueId that sits at indentLevel (keyed by Order).
        /// </summary>
        public void GetParentAtIndentLevel(int indentLevel, Guid uniqueId, ref SortedDictionary<int, WbsTreeBase> data)
        {
            for (WbsTreeBase wbs = GetWbsElement(uniqueId); wbs != null; wbs = GetWbsElementParent(wbs.UniqueId))
            {
                if (wbs.Indent == indentLevel)
                {
                    data[wbs.Order] = wbs;
                    return;
                }
            }
        }

        /// <summary>
        /// Adds uniqueId's element and, up to its ancestor at indentLevel, every element on the way
        /// together with the siblings before it, so the branch numbers as in the whole tree.
        /// </summary>
        public void GetParentAtIndentLevelAndPreviousSiblings(int indentLevel, Guid uniqueId, ref SortedDictionary<int, WbsTreeBase> data)
        {
            for (WbsTreeBase wbs = GetWbsElement(uniqueId); wbs != null && wbs.Indent >= indentLevel; wbs = GetWbsElementParent(wbs.UniqueId))
            {
                data[wbs.Order] = wbs;
                WbsTreeBase parent = GetWbsElementParent(wbs.UniqueId);
                if (wbs.Indent == indentLevel || parent == null) return;
                foreach (WbsTreeBase sibling in parent.GetChildren().TakeWhile(s => s.UniqueId != wbs.UniqueId)) data[sibling.Order] = sibling;
            }
        }

        public void GetWbsElementAtIndentbetweenMinMaxOrder(int indentLevel, int minOrder, int maxOrder, ref SortedDictionary<int, WbsTreeBase> data)
        {
            foreach (WbsTreeBase wbs in GetWbsBasesInOrder())
                if (wbs.Indent == indentLevel && wbs.Order >= minOrder && wbs.Order <= maxOrder) data[wbs.Order] = wbs;
        }

        /// <summary>
        /// Points generic assignments read from a map file at this tree's elements, matched by full
        /// name; assignments whose element is not found keep their ids.
        /// </summary>
        public void UpdateWbsIdsInGenericAssigmentsBatch(ref SortedDictionary<string, PbsTreeWbsAssignmentElement> data)
        {
            Dictionary<string, WbsTreeBase> names = GetWbsElementFullNameDict();
            foreach (PbsTreeWbsAssignmentElement ele in data.Values)
            {
                WbsTreeBase wbs;
                if (ele.WbsElementName != null && names.TryGetValue(ele.WbsElementName, out wbs))
                {
                    ele.WbsElementId = wbs.UniqueId;
                    ele.WbsElementOrder = wbs.Order;
                }
            }
        }
    }
}

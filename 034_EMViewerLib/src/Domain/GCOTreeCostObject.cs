/*
 * Node of a cost object tree: each node holds child cost objects and activities, both kept in
 * insertion order and returned as the live internal lists.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace EMViewerLib.Domain
{
    public class GCOTreeCostObject
    {
        private List<GCOTreeActivity> actList;
        private List<GCOTreeCostObject> children;
        public string Name { get; set; }
        public string InternalName { get; set; }

        public GCOTreeCostObject()
        {
            actList = new List<GCOTreeActivity>();
            children = new List<GCOTreeCostObject>();
            Name = string.Empty;
        }

        public List<GCOTreeCostObject> GetChildNodes()
        {
            return children;
        }

        public List<GCOTreeActivity> GetActs()
        {
            return actList;
        }

        public void AddChild(GCOTreeCostObject node)
        {
            children.Add(node);
        }

        public void AddActivity(GCOTreeActivity act)
        {
            actList.Add(act);
        }

        /// <summary>
        /// Walks this node and its subtree depth first, adding each InternalName not already
        /// present, so a type found at several nodes is listed once, in the order first met. The
        /// caller's list is extended in place and may already hold entries, which are also skipped.
        /// </summary>
        public void GetListOfCOTypes(ref List<string> coTypeList)
        {
            if (!coTypeList.Contains(this.InternalName)) coTypeList.Add(this.InternalName);

            foreach (GCOTreeCostObject child in this.children)
                child.GetListOfCOTypes(ref coTypeList);
        }
    }
}

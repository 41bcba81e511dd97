/*
 * Represents a cost object that has children, building its subtree from the flat PBSTreeList and
 * resolving dotted name paths through it. BuildTree recurses into a new node for each entry
 * flagged isParent and adds a leaf for the rest, so SetParentStatus must run first. GetPath walks
 * the same children depth-first.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace EMViewerLib.Domain
{
    public class PBSTreeNode : PBSTreeBase
    {
        private List<PBSTreeBase> children;

        public PBSTreeNode(PBSTreeCO co, IEMVLog log) : base(co, log)
        {
            children = new List<PBSTreeBase>();
        }

        public override List<PBSTreeBase> GetChildren()
        {
            return children;
        }

        /// <summary>
        /// Returns this node's name when id is its own. Otherwise it returns the first non-empty
        /// child path, prefixed with this name and a dot, such as "A.B.C". An empty string means id
        /// is not in this subtree. With escapeDot, a "." inside a name becomes "\.", so "A" over
        /// "B.C" gives "A.B\.C".
        /// </summary>
        public override string GetPath(Guid id, bool escapeDot)
        {
            string retPath = string.Empty;
            string myName = myCO.Name;

            if (escapeDot) myName = (myCO.Name).Replace(".", @"\.");

            if (id == myCO.Id)
            {
                return (myName);
            }
            else
            {
                foreach (PBSTreeBase child in GetChildren())
                {
                    retPath = child.GetPath(id, escapeDot);
                    if (retPath != string.Empty)
                    {
                        retPath = myName + "." + retPath;
                        return retPath;
                    }
                }
                return retPath;
            }
        }

        /// <summary>
        /// Consumes entries with consecutive Order values that are indented deeper than this node,
        /// and returns the last Order used. Example: node Order 1 Indent 0, entries 2 (Indent 1,
        /// parent), 3 (Indent 2), 4 (Indent 1), 5 (Indent 0). The child at 2 takes 3 and returns 3.
        /// This node then takes 4 as a leaf and stops at 5, returning 4.
        /// </summary>
        public int BuildTree(PBSTreeList pbsList, IEMVLog log)
        {
            log.AddMessage(String.Format("Adding to Tree: {0} is Parent? {1}", Name, IsElementParent().ToString()));

            PBSTreeBase item = this;

            bool moreRecords = true;
            int lastOrder = myCO.Order;
            int nextOrder;

            while (moreRecords)
            {
                nextOrder = lastOrder + 1;
                // Stops at the first gap in Order or at an entry that is not deeper than this
                // node; after a gap, later deeper entries are not reached.
                var items = pbsList.coList.Where(q => q.Order == nextOrder && q.Indent > myCO.Indent);
                if (items.Count() == 0)
                {
                    moreRecords = false;
                }
                else
                {
                    PBSTreeCO co = items.First();

                    if (co == null) throw new Exception("BuildTree unable to cast TPWbsElement");

                    if (co.isParent)
                    {
                        item = new PBSTreeNode(co, log);
                        // Resuming from the child's returned Order skips the entries already
                        // placed inside its subtree.
                        lastOrder = ((PBSTreeNode)item).BuildTree(pbsList, log);
                        children.Add(item);
                    }
                    else
                    {
                        item = new PBSTreeLeaf(co,log);
                        children.Add(item);
                        lastOrder++;
                    }
                }
            }

            return lastOrder;
        }
    }
}

using System.Collections.Generic;
using System.Linq;

namespace EMViewerLib.Domain
{
    public class WbsTreeNode : WbsTreeBase
    {
        private List<WbsTreeBase> children;

        public WbsTreeNode(WbsTreeElement ele) : base(ele)
        {
            children = new List<WbsTreeBase>();
        }

        public override List<WbsTreeBase> GetChildren()
        {
            return children;
        }

        /// <summary>
        /// As PBSTreeNode.BuildTree: takes the rows that follow this one in Order while they sit
        /// deeper, a row followed by a deeper row becoming a node with its own subtree; returns the
        /// last Order consumed.
        /// </summary>
        public int BuildTree(WbsTreeList wbsList)
        {
            int lastOrder = myEle.Order;
            while (true)
            {
                int nextOrder = lastOrder + 1;
                WbsTreeElement ele = wbsList.eleList.FirstOrDefault(q => q.Order == nextOrder && q.Indent > myEle.Indent);
                if (ele == null) return lastOrder;

                if (wbsList.eleList.Any(q => q.Order == nextOrder + 1 && q.Indent > ele.Indent))
                {
                    WbsTreeNode node = new WbsTreeNode(ele);
                    lastOrder = node.BuildTree(wbsList);
                    children.Add(node);
                }
                else
                {
                    children.Add(new WbsTreeLeaf(ele));
                    lastOrder++;
                }
            }
        }
    }
}

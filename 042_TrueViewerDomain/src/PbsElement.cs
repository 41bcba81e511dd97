using System.Collections.Generic;
using System.Linq;

namespace TrueViewerDomain
{
    /// <summary>
    /// One cost object of a project's PBS as the index and the tree use it: Order is its 0-based
    /// row in the project, Indent its depth.
    /// </summary>
    public class PbsElement
    {
        public string Name { get; set; }
        public string DefinitionName { get; set; }
        public string Note { get; set; }
        public string Version { get; set; }
        public int Order { get; set; }
        public int Indent { get; set; }
        public bool isParent { get; set; }
        public bool IsHighlight { get; set; }
        public List<string> tags { get; private set; } = new List<string>();

        /// <summary>
        /// Characters this element adds to the index, used to size the insert batches.
        /// </summary>
        public int GetElementLenght()
        {
            return (Name ?? "").Length + (DefinitionName ?? "").Length + (Note ?? "").Length + tags.Sum(t => t.Length);
        }
    }

    /// <summary>
    /// A project's elements in PBS order.
    /// </summary>
    public class PbsElementList
    {
        public List<PbsElement> eleList { get; private set; } = new List<PbsElement>();

        /// <summary>
        /// An element is a parent when the next element in order sits one level deeper.
        /// </summary>
        public void SetIsParent()
        {
            foreach (PbsElement ele in eleList)
            {
                ele.isParent = eleList.Any(q => q.Order == ele.Order + 1 && q.Indent == ele.Indent + 1);
            }
        }

        /// <summary>
        /// Marks the elements at the given positions of the list.
        /// </summary>
        public void SetHighlight(List<int> rows)
        {
            foreach (int row in rows)
            {
                eleList[row].IsHighlight = true;
            }
        }
    }

    /// <summary>
    /// A node of the PBS tree built from a PbsElementList.
    /// </summary>
    public abstract class PbsTreeBase
    {
        protected PbsElement myEle;

        public PbsTreeBase(PbsElement inEle)
        {
            myEle = inEle;
        }

        public string Name => myEle.Name;
        public string DefinitionName => myEle.DefinitionName;
        public bool IsHighlight => myEle.IsHighlight;

        public abstract List<PbsTreeBase> GetChildren();
    }

    public class PbsTreeNode : PbsTreeBase
    {
        private List<PbsTreeBase> children = new List<PbsTreeBase>();

        public PbsTreeNode(PbsElement inEle) : base(inEle)
        {
        }

        public override List<PbsTreeBase> GetChildren()
        {
            return children;
        }

        /// <summary>
        /// Takes the elements that follow this one in Order while they sit deeper, and returns the
        /// last Order it consumed, so a parent resumes after its child's subtree.
        /// </summary>
        public int BuildTree(PbsElementList pbsList)
        {
            int lastOrder = myEle.Order;
            while (true)
            {
                PbsElement ele = pbsList.eleList.FirstOrDefault(q => q.Order == lastOrder + 1 && q.Indent > myEle.Indent);
                if (ele == null)
                {
                    return lastOrder;
                }

                PbsTreeNode item = new PbsTreeNode(ele);
                children.Add(item);
                lastOrder = ele.isParent ? item.BuildTree(pbsList) : lastOrder + 1;
            }
        }
    }
}

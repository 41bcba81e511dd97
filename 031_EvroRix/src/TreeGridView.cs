using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace EvroRix
{
    /// <summary>A grid whose rows are nodes; each node holds its child nodes.</summary>
    public class TreeGridView : DataGridView
    {
        public List<TreeGridNode> Nodes { get; } = new List<TreeGridNode>();
    }

    public class TreeGridNode : DataGridViewRow
    {
        public List<TreeGridNode> Nodes { get; } = new List<TreeGridNode>();
        public bool HasChildren { get { return Nodes.Count > 0; } }
    }

    public class TreeGridNodeEventArgs : System.EventArgs
    {
        public TreeGridNodeEventArgs(TreeGridNode node) { Node = node; }
        public TreeGridNode Node { get; private set; }
    }

    public class CollapsedEventArgs : TreeGridNodeEventArgs
    {
        public CollapsedEventArgs(TreeGridNode node) : base(node) { }
    }

    public class ExpandedEventArgs : TreeGridNodeEventArgs
    {
        public ExpandedEventArgs(TreeGridNode node) : base(node) { }
    }

    public class CollapsingEventArgs : CancelEventArgs
    {
        public CollapsingEventArgs(TreeGridNode node) { Node = node; }
        public TreeGridNode Node { get; private set; }
    }

    public class ExpandingEventArgs : CancelEventArgs
    {
        public ExpandingEventArgs(TreeGridNode node) { Node = node; }
        public TreeGridNode Node { get; private set; }
    }
}

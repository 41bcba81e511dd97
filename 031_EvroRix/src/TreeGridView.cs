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

    /// <summary>The arguments of the tree events that FieldMetaData.cs declares; nothing raises or reads them.</summary>
    public class CollapsedEventArgs : System.EventArgs { }
    public class ExpandedEventArgs : System.EventArgs { }
    public class CollapsingEventArgs : CancelEventArgs { }
    public class ExpandingEventArgs : CancelEventArgs { }
}

using System;
using System.Collections.Generic;
using LaunchPadUtility.XMLSchemaV1_4;

namespace EMViewerLib.Domain
{
    /// <summary>
    /// One WBS row: its id ("1.2"), name, place in the tree (Order is the row, Indent the depth,
    /// -1 for the root), provided cost and the extra attribute columns of the WBS sheet. The tree
    /// nodes and the flat WbsTreeList share these objects.
    /// </summary>
    public class WbsTreeElement
    {
        public string WbsId { get; set; }
        public string Name { get; set; }
        public Guid UniqueId { get; set; }
        public int Order { get; set; }
        public int Indent { get; set; }
        public double BottomsUpCost { get; set; }
        public List<Tuple<string, WbsAttribute>> Attributes { get; set; }

        public WbsTreeElement()
        {
            WbsId = string.Empty;
            Name = string.Empty;
            Attributes = new List<Tuple<string, WbsAttribute>>();
        }
    }
}

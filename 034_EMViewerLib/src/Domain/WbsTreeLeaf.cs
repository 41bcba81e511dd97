using System.Collections.Generic;

namespace EMViewerLib.Domain
{
    public class WbsTreeLeaf : WbsTreeBase
    {
        public WbsTreeLeaf(WbsTreeElement ele) : base(ele)
        {
        }

        public override List<WbsTreeBase> GetChildren()
        {
            return new List<WbsTreeBase>();
        }
    }
}

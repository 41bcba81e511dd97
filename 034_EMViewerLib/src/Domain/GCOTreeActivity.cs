/*
 * Activity node of the cost object tree, holding its resources in insertion order. GetResources
 * returns the live internal list, so changes through it alter the node.
 */
using System.Collections.Generic;

namespace EMViewerLib.Domain
{
    public class GCOTreeActivity
    {
        private List<GCOTreeResource> _children;
        public string Name { get; set; }
        public string InternalName { get; set; }

        public GCOTreeActivity()
        {
            _children = new List<GCOTreeResource>();
        }

        public List<GCOTreeResource> GetResources()
        {
            return _children;
        }

        public void AddResource(GCOTreeResource res)
        {
            _children.Add(res);
        }
    }
}

/*
 * Resource of the cost object tree: display and internal names plus a labor, material, other or
 * undefined type.
 */
using System;

namespace EMViewerLib.Domain
{
    public class GCOTreeResource
    {
        public string Name { get; set; }
        public string InternalName { get; set; }
        public enum ResourceType { Labor, Material, Other, Undefined };
        public ResourceType Type { get; set; }
    }
}

/*
 * Plain containers for a template's cost-object tree: COTreeItems holds a list, created empty, of
 * COTreeItem entries, each with an order, level, names and a description path.
 */
using System.Collections.Generic;

namespace TPDotNetDll.Templates
{
    public class COTreeItems
    {
        public List<COTreeItem> costObjects { get; set; }

        public COTreeItems()
        {
            costObjects = new List<COTreeItem>();
        }
    }
    public class COTreeItem
    {
        public int order { get; set; }
        public int level { get; set; }
        public string name { get; set; }
        public string defName { get; set; }
        public string descPath { get; set; }
    }
}

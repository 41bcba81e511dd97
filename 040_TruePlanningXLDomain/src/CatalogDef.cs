/*
 * Pairs a catalog name with its cost object definitions, starting myCOs as an empty list rather
 * than null.
 */
using System.Collections.Generic;

namespace TruePlanningXLDomain
{
    public class CatalogDef
    {

        public CatalogDef()
        {
            myCOs = new List<CostObjectDef>();
        }

        public string Name { get; set; }
        public List<CostObjectDef> myCOs { get; set; }
    }
}

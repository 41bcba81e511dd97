using System;
using System.Collections.Generic;
using System.Linq;
using LaunchPadUtility.XMLSchemaV1_4;

namespace EMViewerLib.Domain
{
    /// <summary>
    /// Flat list of WBS elements in tree order; the first element is the root.
    /// </summary>
    public class WbsTreeList
    {
        public List<WbsTreeElement> eleList { get; set; }

        public WbsTreeList()
        {
            eleList = new List<WbsTreeElement>();
        }

        /// <summary>
        /// Fills the list from the rows of a WBS sheet: a root named wbsName at Indent -1, then one
        /// element per row, its Indent the number of dots in its KeyId ("1.2.3" gives 2). The
        /// ProvidedCost column becomes the provided cost; other columns become attributes.
        /// </summary>
        public void FillList(List<Dictionary<string, WbsAttribute>> wbsRows, string wbsName)
        {
            eleList.Clear();
            eleList.Add(new WbsTreeElement() { Name = string.IsNullOrEmpty(wbsName) ? "Wbs" : wbsName, UniqueId = Guid.NewGuid(), Order = 0, Indent = -1 });
            foreach (Dictionary<string, WbsAttribute> row in wbsRows)
            {
                WbsTreeElement ele = new WbsTreeElement() { UniqueId = Guid.NewGuid(), Order = eleList.Count };
                foreach (KeyValuePair<string, WbsAttribute> cell in row)
                {
                    string value = cell.Value.Value == null ? string.Empty : cell.Value.Value.ToString().Trim();
                    if (cell.Key == TPProject.ReservedColumn_KeyId)
                    {
                        ele.WbsId = value;
                        ele.Indent = value.Count(c => c == '.');
                    }
                    else if (cell.Key == TPProject.ReservedColumn_Name)
                        ele.Name = value;
                    else if (cell.Key == TPProject.ReservedColumn_ProvidedCost)
                    {
                        double cost;
                        if (double.TryParse(value, out cost)) ele.BottomsUpCost = cost;
                    }
                    else
                        ele.Attributes.Add(new Tuple<string, WbsAttribute>(cell.Key, cell.Value));
                }
                eleList.Add(ele);
            }
        }

        /// <summary>
        /// The first element whose WbsId matches, or null.
        /// </summary>
        public WbsTreeElement GetWbsTreeElement(string wbsId)
        {
            return eleList.FirstOrDefault(e => e.WbsId == wbsId);
        }
    }
}

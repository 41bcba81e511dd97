/*
 * Nests and flattens version 1.1 WBS elements. BuildTreeV1_1 scans Order values one after another
 * and places each element indented deeper than the current parent beneath it, recursing because
 * IsParentV1_1 returns true for every element. GetWBSMapV1_1 flattens a built tree, depth first,
 * into a map from order to element details.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace LaunchPadUtility
{
    public static class TPWbsElementExtensionV1_1
    {
        /// <summary>
        /// Gives back the last Order used within e's subtree. For orders 1 to 4 with indents 0, 1,
        /// 2 and 1, element 2 claims 3 and returns 3, since 4 is not deeper than 2. Element 1 then
        /// claims 4 and returns 4, with children 2 and 4.
        /// </summary>
        public static int BuildTreeV1_1(this XMLSchemaV1_1.TPWbsElement e, List<XMLSchemaV1_1.TPWbsElement> inList)
        {
            if (!e.IsParentV1_1())
                throw new Exception("Should not call BuildTreeV1_1 on elements that are not parents");

            int curIndent = e.Indent;
            List<XMLSchemaV1_1.TPWbsElement> children = new List<XMLSchemaV1_1.TPWbsElement>();
            bool working = true;
            int curOrder = e.Order;
            while (working)
            {
                int nextOrder = curOrder + 1;
                // The query is deferred and runs twice, once for Count and once for First. When
                // Order values repeat, the earliest match in the list is taken.
                var t = from q in inList
                        where q.Order == nextOrder
                        && q.Indent > curIndent
                        select q;

                if (t.Count() == 0)
                    working = false;
                else
                {
                    XMLSchemaV1_1.TPWbsElement tc = t.First() as XMLSchemaV1_1.TPWbsElement;
                    if (tc == null)
                        throw new Exception("BuildTreeV1_1 unable to cast TPWbsElement");

                    if (tc.IsParentV1_1())
                    {
                        // Continuing from the child's returned Order skips everything already
                        // nested under it.
                        curOrder = tc.BuildTreeV1_1(inList);
                        children.Add(tc);
                    }
                    else
                    {
                        children.Add(tc);
                        curOrder++;
                    }
                }
            }

            if (children.Count() > 0)
            {
                // If nothing was found, the existing WbsElements value stays as it was.
                if (e.WbsElements == null)
                    e.WbsElements = new XMLSchemaV1_1.TPWbsElements();
                e.WbsElements.WbsElement = children.ToArray();
            }

            return curOrder;
        }

        public static void GetWBSMapV1_1(
            this XMLSchemaV1_1.TPWbsElement e,
            ref SortedDictionary<int, List<string>> data)
        {
            if (data.Keys.Contains(e.Order))
                throw new Exception("Data already contains element with this WBS elements order... no dups!!!");

            // A malformed UniqueId makes the Guid constructor throw. A valid one is stored in the
            // lowercase hyphenated format.
            List<string> newData = new List<string> { e.Id.Trim(), e.Name.Trim(), new Guid(e.UniqueId.Trim()).ToString() };
            data.Add(e.Order, newData);

            if (e.WbsElements != null)
                if (e.WbsElements.WbsElement != null)
                    foreach (var q in e.WbsElements.WbsElement)
                        q.GetWBSMapV1_1(ref data);
        }

        public static void GetWBSMapWithResultsV1_1(
            this XMLSchemaV1_1.TPWbsElement e,
            ref SortedDictionary<Guid, List<double>> data)
        {
            throw new NotSupportedException("GetWBSMapWithResultsV1_1 should not be called on older versions of the XMl schemas");
        }

        public static bool IsParentV1_1(this XMLSchemaV1_1.TPWbsElement e)
        {
            return true;
        }
    }
}

/*
 * Builds and flattens trees of version 1.0 WBS elements. BuildTreeV1_0 nests a flat list by
 * walking consecutive Order values and attaching deeper-indented elements under the current
 * parent, recursing through IsParentV1_0, which returns true for every element. GetWBSMapV1_0
 * walks a finished tree depth first into a map keyed by order.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace LaunchPadUtility
{
    public static class TPWbsElementExtensionV1_0
    {
        /// <summary>
        /// Returns the last Order consumed by e's subtree. With orders 1 to 4 at indents 0, 1, 2
        /// and 1, a call on 1 recurses into 2. Element 2 takes 3 and returns 3, because 4 is not
        /// deeper than 2. Element 1 then takes 4, ends with children 2 and 4, and returns 4.
        /// </summary>
        public static int BuildTreeV1_0(this XMLSchemaV1_0.TPWbsElement e, List<XMLSchemaV1_0.TPWbsElement> inList)
        {
            if (!e.IsParentV1_0())
                throw new Exception("Should not call BuildTree on elements that are not parents");

            int curIndent = e.Indent;
            List<XMLSchemaV1_0.TPWbsElement> children = new List<XMLSchemaV1_0.TPWbsElement>();
            bool working = true;
            int curOrder = e.Order;
            while (working)
            {
                int nextOrder = curOrder + 1;
                // This is a deferred query, enumerated again by Count and by First. If several
                // elements share nextOrder, the first one in list order wins.
                var t = from q in inList
                        where q.Order == nextOrder
                        && q.Indent > curIndent
                        select q;

                if (t.Count() == 0)
                    working = false;
                else
                {
                    XMLSchemaV1_0.TPWbsElement tc = t.First() as XMLSchemaV1_0.TPWbsElement;
                    if (tc == null)
                        throw new Exception("BuildTree unable to cast TPWbsElement");

                    if (tc.IsParentV1_0())
                    {
                        // The child's return value moves the cursor past its whole subtree.
                        curOrder = tc.BuildTreeV1_0(inList);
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
                // When no children are found, any existing WbsElements are left unchanged.
                if (e.WbsElements == null)
                    e.WbsElements = new XMLSchemaV1_0.TPWbsElements();
                e.WbsElements.WbsElement = children.ToArray();
            }

            return curOrder;
        }

        public static void GetWBSMapV1_0(
            this XMLSchemaV1_0.TPWbsElement e,
            ref SortedDictionary<int, List<string>> data)
        {
            if (data.Keys.Contains(e.Order))
                throw new Exception("Data already contains element with this WBS elements order... no dups!!!");

            // Parsing UniqueId as a Guid throws on malformed text, and otherwise yields the
            // standard lowercase hyphenated form.
            List<string> newData = new List<string> { e.Id.Trim(), e.Name.Trim(), new Guid(e.UniqueId.Trim()).ToString() };
            data.Add(e.Order, newData);

            if (e.WbsElements != null)
                if (e.WbsElements.WbsElement != null)
                    foreach (var q in e.WbsElements.WbsElement)
                        q.GetWBSMapV1_0(ref data);
        }

        public static void GetWBSMapWithResultsV1_0(
            this XMLSchemaV1_0.TPWbsElement e,
            ref SortedDictionary<Guid, List<double>> data)
        {
            throw new NotSupportedException("GetWBSMapWithResultsV1_0 should not be called on older versions of the XMl schemas");
        }

        public static bool IsParentV1_0(this XMLSchemaV1_0.TPWbsElement e)
        {
            return true;
        }
    }
}

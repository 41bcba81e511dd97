namespace LaunchPadUtility {
    using LaunchPadUtility.XMLSchemaV1_4;
    using System;
	using System.Collections.Generic;
	using System.Data;
	using System.IO.Compression;
    using System.Linq;
    using System.Xml;
    using System.Xml.Serialization;

    public static class TPWbsElementExtensionV1_4 {

        /// <summary>
        /// Rebuilds this parent's child array from a flat list ordered by Order and Indent, and
        /// returns the highest order it consumed.
        /// </summary>
        public static int BuildTreeV1_4(this TPWbsElement e, List<TPWbsElement> inList) {
            if (e.IsParent == false) {
                throw new Exception("Should not call BuildTree on elements that are not parents");
            }
            int curIndent = e.Indent;
            List<TPWbsElement> c = new List<TPWbsElement>();
            bool areWeDone = false;
            int prevOrder = e.Order;
            while (areWeDone == false) {
                int nextOrder = prevOrder + 1;
                // Only the element at exactly the next order is considered, and it must be
                // indented deeper than this parent; the first shallower or missing order ends the
                // parent's children, so inList must be contiguous in order with no gaps.
                var e1 = inList.Where(q => q.Order == nextOrder && q.Indent > curIndent);
                if (e1.Count() == 0) {
                    areWeDone = true;
                } else {
                    TPWbsElement n = e1.First();
                    if (n == null) {
                        throw new Exception("BuildTree unable to cast TPWbsElement");
                    }
                    if (n.IsParent) {
                        // Recursion returns the last order consumed by the nested subtree, so
                        // scanning resumes right after that subtree's final descendant rather than
                        // at its first child.
                        prevOrder = BuildTreeV1_4(n, inList);
                        c.Add(n);
                    } else {
                        c.Add(n);
                        // A leaf consumes exactly one order, so the next candidate is the
                        // following order.
                        prevOrder++;   // the child's order
                    }
                }
            }
            // When no children are found, WbsElements is left untouched, so a parent with no
            // deeper successors keeps whatever it already held.
            if (c.Count() > 0) {
                if (e.WbsElements == null) {
					e.WbsElements = new TPWbsElements();
				}
                e.WbsElements.WbsElement = c.ToArray();
            }

            // Example: a parent at order 3 with children at 4 (leaf) and 5 (parent of 6 and 7)
            // returns 7, which the caller uses as its own prevOrder.
            return prevOrder;  // return the last increment of this element's order
        }

        /// <summary>
        /// Walks the tree depth first, keyed by Order; an Order seen twice throws instead of
        /// overwriting.
        /// </summary>
        public static void GetWBSMapV1_4(this TPWbsElement e, ref SortedDictionary<int, List<string>> data) {
            if (data.Keys.Contains(e.Order) == true) {
                throw new Exception("Data already contains element with this WBS elements order... no dups!!!");
            }
            // The Guid round trip makes UniqueId parse as a Guid or throw, and stores it in the
            // standard hyphenated form.
            List<string> v = new List<string> { e.Id.Trim(), e.Name.Trim(), new Guid(e.UniqueId.Trim()).ToString() };
            data.Add(e.Order, v);
            if (e.WbsElements != null && e.WbsElements.WbsElement != null) {
                foreach (TPWbsElement t in e.WbsElements.WbsElement) {
                    GetWBSMapV1_4(t, ref data);
                }
            }
        }

        /// <summary>
        /// Maps each element's UniqueId to its Order over the whole subtree; a repeated UniqueId
        /// throws.
        /// </summary>
        public static void GetWbsIdsV1_4(this TPWbsElement e, ref SortedDictionary<Guid, int> data) {
            Guid g = new Guid(e.UniqueId);
            if (data.Keys.Contains(g) == true) {
                throw new Exception("Data already contains element with this WBS element Id... no dups!!!");
            }
            data.Add(g, e.Order);
            if (e.WbsElements != null && e.WbsElements.WbsElement != null) {
                foreach (TPWbsElement t in e.WbsElements.WbsElement) {
                    GetWbsIdsV1_4(t, ref data);
                }
            }
        }

        /// <summary>
        /// Each value list is fixed at ten entries: requirement, labor cost, non-labor cost, total
        /// cost, id, name, then the three fiscal-year strings and order.
        /// </summary>
        public static void GetWBSMapWithResultsV1_4(this TPWbsElement e, ref SortedDictionary<Guid, List<string>> data) {
            Guid g = new Guid(e.UniqueId);
            if (data.Keys.Contains(g) == true) {
                throw new Exception("Data already contains element with this WBS elements order... no dups!!!");
            }
            double cost = 0.0;
            double req = 0.0;
            double lc = 0.0;
            double nlc = 0.0;
            string wbsId = string.Empty;
            string name = string.Empty;
            string ss = string.Empty;
            string s = string.Empty;
            string s2 = string.Empty;
            string order = string.Empty;
            // Only the first result is used. An element without results still gets an entry, with
            // zeros and empty strings, including an empty id, name and order.
            if (e.WbsResults != null && e.WbsResults.WbsResult != null && e.WbsResults.WbsResult.Count() > 0) {
                cost = e.WbsResults.WbsResult.First().TotalCost;
                req = e.WbsResults.WbsResult.First().LaborRequirement;
                lc = e.WbsResults.WbsResult.First().LaborCost;
                nlc = e.WbsResults.WbsResult.First().NonLaborCost;
                wbsId = e.Id;
                name = e.Name;
                ss = e.WbsResults.WbsResult.First().LaborRequirementFiscalYear;
                s = e.WbsResults.WbsResult.First().LaborCostFiscalYear;
                s2 = e.WbsResults.WbsResult.First().NonLaborCostFiscalYear;
                order = e.Order.ToString();
            }
            List<string> v = new List<string> { req.ToString(), lc.ToString(), nlc.ToString(), cost.ToString(),  wbsId, name, ss, s, s2, order };
            data.Add(g, v);
            if (e.WbsElements != null && e.WbsElements.WbsElement != null) {
                foreach (TPWbsElement t in e.WbsElements.WbsElement) {
                    GetWBSMapWithResultsV1_4(t, ref data);
                }
            }
        }

        /// <summary>
        /// The value holds three fiscal-year strings in the order labor requirement, labor cost,
        /// non-labor cost, and they are empty when there are no results.
        /// </summary>
        public static void GetWBSMappingFYWithResultsV1_4(this TPWbsElement e, ref SortedDictionary<Guid, List<string>> data) {
            Guid g = new Guid(e.UniqueId);
            if (data.Keys.Contains(g) == true) {
                throw new Exception("Data already contains element with this WBS elements order... no dups!!!");
            }
            string ss = string.Empty;
            string s = string.Empty;
            string s2 = string.Empty;
            if (e.WbsResults != null && e.WbsResults.WbsResult != null && e.WbsResults.WbsResult.Count() > 0) {
                ss = e.WbsResults.WbsResult.First().LaborRequirementFiscalYear;
                s = e.WbsResults.WbsResult.First().LaborCostFiscalYear;
                s2 = e.WbsResults.WbsResult.First().NonLaborCostFiscalYear;
            }
            List<string> v = new List<string> { ss, s, s2 };
            data.Add(g, v);
            if (e.WbsElements != null && e.WbsElements.WbsElement != null) {
                foreach (TPWbsElement t in e.WbsElements.WbsElement) {
                    GetWBSMappingFYWithResultsV1_4(t, ref data);
                }
            }
        }

        /// <summary>
        /// Adds, for every resource assigned to wbsId with a positive percentage in this cost
        /// object and its nested ones, a row of the resource's start date followed by its monthly
        /// hours scaled by that percentage.
        /// </summary>
        public static void GetLaborReqirementByMonthPerResourceForWbsElementV1_4(this TPPbsCostObject e, Guid wbsId, ref SortedDictionary<Guid, List<List<string>>> data) {
            if (e.Activities != null && e.Activities.Activity != null) {
                foreach (TPPbsActivity ta in e.Activities.Activity) {
                    if (ta.Resources != null && ta.Resources.Resource != null) {
                        foreach (TPPbsResource r in ta.Resources.Resource) {
                            if (r.AssignmentElementList != null && r.AssignmentElementList.WbsAssignmentElement != null) {
                                foreach (TPWbsAssignmentElement wae in r.AssignmentElementList.WbsAssignmentElement) {
                                    if (new Guid(wae.WbsElementId) == wbsId && string.IsNullOrEmpty(r.LaborRequirementMonths) == false && wae.PercentLabor > 0.0) {
                                        List<string> w = r.LaborRequirementMonths.Split(new char[] { ';' }).ToList();
                                        List<string> w2 = new List<string>();
                                        foreach (string s in w) {
                                            double dd = 0;
                                            // A month that does not parse counts as zero, which
                                            // keeps the month positions aligned.
                                            if (double.TryParse(s, out dd) == false) {
                                                dd = 0;
                                            }
                                            // Example: a month of 160 at 25 percent becomes 40.
                                            dd *= (wae.PercentLabor / 100.0);
                                            w2.Add(dd.ToString());
                                        }
                                        // The start date is placed first so that position 0
                                        // anchors the months that follow.
                                        w2.Insert(0, r.StartDate);
                                        if (data.Keys.Contains(wbsId) == false) {
                                            data.Add(wbsId, new List<List<string>>());
                                        }
                                        data[wbsId].Add(w2);
                                    }
                                }
                            }
                        }
                    }
                }
            }

            if (e.CostObjects != null && e.CostObjects.CostObject != null) {
                foreach (TPPbsCostObject tpc in e.CostObjects.CostObject) {
                    GetLaborReqirementByMonthPerResourceForWbsElementV1_4(tpc, wbsId, ref data);
                }
            }
        }
    }
}

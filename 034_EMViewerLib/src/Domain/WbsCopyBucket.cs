using System;
using System.Collections.Generic;
using System.Linq;

namespace EMViewerLib.Domain
{
    /// <summary>
    /// The WBS assignments of one PBS element in a WBS copy, with the element of the target
    /// branch (PbsTargetId) they are copied to.
    /// </summary>
    public class WbsCopyBucket
    {
        public int PbsOrder { get; set; }
        public string PbsSourceIdString { get; set; }
        public Guid PbsSourceId { get; set; }
        public Guid PbsTargetId { get; set; }
        public List<WbsCopyBucketAssignmentElement> elementList = new List<WbsCopyBucketAssignmentElement>();

        /// <summary>
        /// Moves each assignment by its distance from the first source element: NewOrder is the
        /// first source order plus offset plus that distance.
        /// </summary>
        public void UpdateOrder(SortedDictionary<int, int> orderDistanceList, int offset)
        {
            int first = orderDistanceList.First().Key;
            foreach (WbsCopyBucketAssignmentElement e in elementList)
                e.NewOrder = first + offset + orderDistanceList[e.element.WbsElementOrder];
        }
    }

    public class WbsCopyBucketAssignmentElement
    {
        public Guid ActivityId { get; set; }
        public string ActivyName { get; set; }
        public Guid ResourceId { get; set; }
        public string ResourceName { get; set; }
        public PbsTreeWbsAssignmentElement element { get; set; }
        public int NewOrder { get; set; }
    }
}

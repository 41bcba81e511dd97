/*
 * A WBS element with its resources kept in a dictionary sorted by resource Id.
 */
using System.Collections.Generic;

namespace BOEMaxInt.Domain
{
    public class WbsElement
    {
        public string Id { get; set; }
        public string Desc { get; set; }
        /// <summary>
        /// Created in the constructor and not reassigned afterwards, so it is not null.
        /// </summary>
        public SortedDictionary<string, Resource> resList { get; private set; }

        public WbsElement()
        {
            resList = new SortedDictionary<string, Resource>();
        }

        /// <summary>
        /// A resource whose Id is already present replaces the earlier one, so the last one added
        /// wins.
        /// </summary>
        public void AddRes(Resource res) 
        {
            if (!resList.ContainsKey(res.Id))
            {
                resList.Add(res.Id, res);
            }
            else
            {
                resList[res.Id] = res;
            }
        }

        public bool ResExists(string resId) 
        {
            return resList.ContainsKey(resId);
        }
    }
}

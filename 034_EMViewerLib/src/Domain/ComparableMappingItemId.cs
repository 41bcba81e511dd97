using System;
using System.Collections.Generic;
using System.Linq;

namespace EMViewerLib.Domain
{
    /// <summary>
    /// Orders dotted numeric ids such as "2.1.10" part by part as integers, so "2.10" sorts after
    /// "2.9", unlike plain string order.
    /// </summary>
    public class ComparableMappingItemId : IComparable<ComparableMappingItemId>
    {
        private string _id;                             // dot-separated string representations of integers
        private List<int> _partList;

        public string Id
        {
            get { return _id; }
        }

        public List<int> PartList
        {
            get { return _partList; }
        }

        public bool IsComparable()
        {
            return _partList.Count > 0;
        }

        /// <summary>
        /// Any part that is not an integer empties the whole list. For example, "2.a.1" and "2..1"
        /// both give an empty list, and IsComparable then returns false. A null or empty id also
        /// gives an empty list.
        /// </summary>
        private void GenerateList()
        {
            _partList = new List<int>();
            if (string.IsNullOrEmpty(_id)) return;

            List<string> parts = _id.Split('.').ToList<string>();
            foreach (var pStr in parts)
            {
                int val = 0;
                if (Int32.TryParse(pStr, out val))
                {
                    _partList.Add(val);
                }
                else //  'found a rogue string'
                {
                    _partList.Clear();
                    return;
                }
            }
        }

        public ComparableMappingItemId(string mappingItemId)
        {
            _id = mappingItemId;

            GenerateList();
        }

        /// <summary>
        /// A shorter id that matches the start of a longer one sorts first: "2.1" &lt; "2.1.1". Two
        /// ids with empty part lists compare as 0. An empty list sorts before any non-empty one.
        /// Passing null throws.
        /// </summary>
        public int CompareTo(ComparableMappingItemId other)
        {
            for (int i = 0; i < _partList.Count; ++i)
            {
                // other list has less entries, so the other one is less
                // for example, if this one is '2.1.1' and the other one is '2.1'
                // it doesn't matter what's beyond the equal matches, so exit
                if (other.PartList.Count > i)
                {
                    if (_partList[i] < other.PartList[i]) return -1;
                    if (_partList[i] > other.PartList[i]) return 1;
                }
                else
                {
                    return 1;
                }
            }
            if (other.PartList.Count > _partList.Count) return -1;
            return 0;
        }
    }
}

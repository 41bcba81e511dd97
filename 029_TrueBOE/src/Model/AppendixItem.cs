/*
 * Holds predefined appendix content as three lists: inputs, activities and resources.
 */
using System.Collections.Generic;

namespace TrueBOE.Model
{
    /// <summary>
    /// Appendix includes pre-defined limited Activities and Resources
    /// </summary>
    public class AppendixItem
    {
        public List<InputItem> InputItems { get; set; }
        public List<ActItem> ActItems { get; set; }
        public List<ResItem> ResItems { get; set; }

        /// <summary>
        /// Each list starts empty rather than null, so callers can add items without checks.
        /// </summary>
        public AppendixItem()
        {
            InputItems = new List<InputItem>();
            ActItems = new List<ActItem>();
            ResItems = new List<ResItem>();
        }
    }
}

using SpreadsheetGear;
using System;
using System.Collections.Generic;

namespace TrueBOE.Model
{
    /// <summary>
    /// This class encapsulates the required information to generate activity description report
    /// </summary>
    public class ActivityReport
    {
        /// <summary>
        /// Each report row is filled from one activity of one cost object.
        /// </summary>
        public string ActivityId { get; set; }
        public DateTime StartPeriod { get; set; }
        public DateTime EndPeriod { get; set; }
        public string CostObjectName { get; set; }
        public string ActivityName { get; set; }
        public string ActivityDescription { get; set; }
        public string InputName { get; set; }
        public Object InputValue { get; set; }
        // The row index of each resource on worksheet        
        /// <summary>
        /// Resource dictionary that the key is resource type + resource name,
        /// the value is the row index of the resource
        /// </summary>
        public Dictionary<Tuple<Global.ResourceType, string>, int> ResourceToRowIndexDict { get; set; }
        
        /// <summary>
        /// Constructor
        /// </summary>
        public ActivityReport()
        {
            ActivityId = string.Empty;
            // StartPeriod starts at MaxValue and EndPeriod at MinValue, so the first real date
            // taken with min and max replaces both. If both are still at these extremes, no period
            // was found.
            StartPeriod = DateTime.MaxValue;
            EndPeriod = DateTime.MinValue;
            CostObjectName = string.Empty;
            ActivityName = string.Empty;
            ActivityDescription = string.Empty;
            InputName = string.Empty;
            // InputValue is an object because input values can be numbers or text.
            InputValue = null;
            // The key pairs resource type with name, so a labor resource and a material resource
            // that share a name get separate rows.
            ResourceToRowIndexDict = new Dictionary<Tuple<Global.ResourceType, string>, int>();
        }
    }
}

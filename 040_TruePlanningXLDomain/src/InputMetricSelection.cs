using System;

namespace TruePlanningXLDomain
{
    /// <summary>
    /// Class to show input metrics.
    /// </summary>
    public class InputMetricSelection
    {
        /// <summary> 
        /// Gets or sets the order.
        /// </summary>
        /// <value>The order.</value>
        public int Order
        { get; set; }

        /// <summary>
        /// Gets or sets the type.
        /// </summary>
        /// <value>The type.</value>
        public string Type
        { get; set; }

        /// <summary>
        /// Gets or sets the full path.
        /// </summary>
        /// <value>The full path.</value>
        public string FullPath
        { get; set; }

        /// <summary>
        /// The name
        /// </summary>
        public string Name;
    }
}

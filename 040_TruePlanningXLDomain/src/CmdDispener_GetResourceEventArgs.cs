using System;

namespace TruePlanningXLDomain
{
    /// <summary>
    /// Handles the CmdDispener_GetResourceEventArgs event.
    /// </summary>
    public class CmdDispener_GetResourceEventArgs : EventArgs
    {
        /// <summary>
        /// The resource identifier
        /// </summary>
        public string resourceId;

        /// <summary>
        /// Initializes a new instance of the <see cref="CmdDispener_GetResourceEventArgs"/> class.
        /// </summary>
        /// <param name="resId">The resource identifier.</param>
        public CmdDispener_GetResourceEventArgs(string resId)
        {
            // The value is stored as given, including null; a handler receives it unchanged.
            resourceId = resId;
        }
    }
}

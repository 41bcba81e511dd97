using System;

namespace TruePlanningXLDomain
{
    /// <summary>
    /// Handles the Message Dispencer display two part message event.
    /// </summary>
    public class MsgDispencer_DisplayTwoPartMsgEventArgs : EventArgs
    {
        /// <summary>
        /// The MSG
        /// </summary>
        public string Msg;

        /// <summary>
        /// The details
        /// </summary>
        public string Details;

        /// <summary>
        /// Initializes a new instance of the <see cref="MsgDispencer_DisplayTwoPartMsgEventArgs"/> class.
        /// </summary>
        /// <param name="inMsg">The in MSG.</param>
        /// <param name="inDetails">The in details.</param>
        public MsgDispencer_DisplayTwoPartMsgEventArgs(string inMsg, string inDetails)
        {
            // Details may be null or empty; handlers must not assume a second part exists.
            Msg = inMsg;
            // The two parts are kept apart so the user interface can show the message and its
            // detail separately.
            Details = inDetails;
        }
    }
}

using System;

namespace TruePlanningXLDomain
{
    /// <summary>
    /// Handles the MsgDispencerDisplayMsgEventArgs event.
    /// </summary>
    public class MsgDispenser_DisplayMsgEventArgs:EventArgs
    {
        /// <summary>
        /// The MSG
        /// </summary>
        public string msg;

        /// <summary>
        /// Initializes a new instance of the <see cref="MsgDispenser_DisplayMsgEventArgs"/> class.
        /// </summary>
        /// <param name="inMsg">The in MSG.</param>
        public MsgDispenser_DisplayMsgEventArgs(string inMsg)
        {
            // One event args type carries message, status and log text alike; the event raised
            // tells which kind it is.
            msg = inMsg;
        }
    }
}

/*
 * Wraps one text message, set once at construction, for passing with an event.
 */
using System;

namespace TrueViewerLib
{
    public class TPBridgeMsg_EventArgs : EventArgs
    {
        public string Msg { get; private set; }
        public TPBridgeMsg_EventArgs(string inMsg)
        {
            Msg = inMsg;
        }
    }
}

/*
 * Carries one log message string for the LogMsgEvent that PipeServer handles.
 */
using System;

namespace TPMidApp
{
    public class TPMidMsg_EventArgs : EventArgs
    {
        public TPMidMsg_EventArgs(string inMsg)
        {
            Msg = inMsg;
        }

        public string Msg { get; private set; }
    }
}

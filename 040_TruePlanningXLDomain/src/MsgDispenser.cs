using System;

namespace TruePlanningXLDomain
{
    /// <summary>
    /// Class to dispense messages.
    /// </summary>
    public class MsgDispenser : IMsgDispenser
    {
        /// <summary>
        /// Occurs when [Send message event].
        /// </summary>
        public event EventHandler<MsgDispenser_DisplayMsgEventArgs> SendMsgEvent;

        /// <summary>
        /// Occurs when [Send status event].
        /// </summary>
        public event EventHandler<MsgDispenser_DisplayMsgEventArgs> SendStatusEvent;

        /// <summary>
        /// Occurs when [Log message event].
        /// </summary>
        public event EventHandler<MsgDispenser_DisplayMsgEventArgs> LogMsgEvent;

        /// <summary>
        /// Occurs when [Error message event].
        /// </summary>
        public event EventHandler<MsgDispencer_DisplayTwoPartMsgEventArgs> ErrorMsgEvent;

        /// <summary>
        /// Occurs when [Ask yes no event].
        /// </summary>
        public event EventHandler<MsgDispencer_DisplayTitledMsgEventArgs> AskYesNoEvent;

        /// <summary>
        /// Sends the message.
        /// </summary>
        /// <param name="msg">The MSG.</param>
        public void SendMsg(string msg)
        {
            // Each method raises its event only when a handler is attached; with none, the message
            // is silently dropped.
            if (SendMsgEvent != null)
            { SendMsgEvent(this, new MsgDispenser_DisplayMsgEventArgs(msg)); }
        }

        /// <summary>
        /// Send  a status message.
        /// </summary>
        /// <param name="inStatus">The in status.</param>
        public void SendStatus(string inStatus)
        {
            // Status text uses the same args type as messages; only the event tells them apart.
            if (SendStatusEvent != null)
            { SendStatusEvent(this, new MsgDispenser_DisplayMsgEventArgs(inStatus)); }
        }

        /// <summary>
        /// Send a log message.
        /// </summary>
        /// <param name="msg">The MSG.</param>
        public void LogMsg(string msg)
        {
            if (LogMsgEvent != null)
            { LogMsgEvent(this, new MsgDispenser_DisplayMsgEventArgs(msg)); }
        }

        /// <summary>
        /// Sends the error message.
        /// </summary>
        /// <param name="inMsg">The in MSG.</param>
        /// <param name="inDetail">The in detail.</param>
        public void SendErrMsg(string inMsg, string inDetail)
        {
            // Error text comes in two parts so the user interface can show a short message with
            // optional details.
            if (ErrorMsgEvent != null)
            { ErrorMsgEvent(this, new MsgDispencer_DisplayTwoPartMsgEventArgs(inMsg, inDetail)); }
        }

        /// <summary>
        /// Asks yes no.
        /// </summary>
        /// <param name="title">The title.</param>
        /// <param name="msg">The MSG.</param>
        public void AskYesNo(string title, string msg)
        {
            // Nothing is returned to the caller; any answer must be handled by the subscriber.
            if (AskYesNoEvent != null)
            { AskYesNoEvent(this, new MsgDispencer_DisplayTitledMsgEventArgs(title, msg)); }
        }
    }
}

/*
 * Carries the title and message text that MsgDispenser.AskYesNo passes to AskYesNoEvent handlers.
 */
using System;

namespace TruePlanningXLDomain
{
	public class MsgDispencer_DisplayTitledMsgEventArgs : EventArgs
	{
		public string title;
		public string msg;

        public MsgDispencer_DisplayTitledMsgEventArgs(string title, string msg)
        { 
            this.title = title;
            this.msg = msg;
        }
	}
}

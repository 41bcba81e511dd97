/*
 * Contract for routing text to a user or log: five methods sit alongside five events, and the
 * events' argument types carry plain, two-part or titled text.
 */
using System;

namespace TruePlanningXLDomain
{
	public interface IMsgDispenser
	{
		event EventHandler<MsgDispenser_DisplayMsgEventArgs> SendMsgEvent;
		event EventHandler<MsgDispenser_DisplayMsgEventArgs> SendStatusEvent;
		event EventHandler<MsgDispenser_DisplayMsgEventArgs> LogMsgEvent;
		event EventHandler<MsgDispencer_DisplayTwoPartMsgEventArgs> ErrorMsgEvent;
		event EventHandler<MsgDispencer_DisplayTitledMsgEventArgs> AskYesNoEvent;		
		void SendMsg(string inMsg);
		void SendStatus(string inStatus);
		void LogMsg(string msg);
		void SendErrMsg(string inMsg, string inDetail);
		void AskYesNo(string title, string msg);
	}
}

/*
 * Contract pairing two request methods, ExcelCmd and GetResource, with two events that subscribers
 * can handle.
 */
using System;

namespace TruePlanningXLDomain
{
	public interface ICmdDispenser
	{
		event EventHandler<CmdDispenser_ExcelCmdEventArgs> ExcelCmdEvent;
		event EventHandler<CmdDispener_GetResourceEventArgs> GetResEvent;
		void ExcelCmd(ExcelSheetInfo si);
		void GetResource(string resId);
	}
}

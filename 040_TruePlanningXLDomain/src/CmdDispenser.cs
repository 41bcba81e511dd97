/*
 * Turns method calls into events: ExcelCmd and GetResource wrap their argument in event args and
 * raise the matching event, doing nothing when no handler is subscribed.
 */
using System;
using TruePlanningXLDomain;

namespace TruePlanningXLDomain
{
    public class CmdDispenser : ICmdDispenser
    {
        public event EventHandler<CmdDispenser_ExcelCmdEventArgs> ExcelCmdEvent;

        public event EventHandler<CmdDispener_GetResourceEventArgs> GetResEvent;

        public void ExcelCmd(ExcelSheetInfo si)
        {
            ExcelCmdEvent?.Invoke(this, new CmdDispenser_ExcelCmdEventArgs(si));
        }

        public void GetResource(string resId)
        {
            GetResEvent?.Invoke(this, new CmdDispener_GetResourceEventArgs(resId));
        }

    }
}

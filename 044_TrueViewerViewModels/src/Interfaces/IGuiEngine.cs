/*
 * Defines the calls view models make for user-facing work: showing and logging messages, opening
 * projects with rows to highlight, copying text to the clipboard, and showing file details or
 * statistics. Two EventArgs classes carry a status message, and a completion flag with its
 * message, for the status and task-complete events that listeners subscribe to.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace TrueViewerViewModels.Interfaces
{
    public class IGuiEngine_SetStatus : EventArgs
    {
        public string Msg { get; private set; }

        public IGuiEngine_SetStatus(string inMsg)
        {
            Msg = inMsg;
        }
    }

    public class IGuiEngine_SetTaskComplete : EventArgs
    {
        public bool TaskComplete { get; private set; }
        public string TaskMsg { get; private set; }

        public IGuiEngine_SetTaskComplete(bool inTaskComplete, string msg)
        {
            TaskComplete = inTaskComplete;
            TaskMsg = msg;
        }
    }

    public interface IGuiEngine
    {
        void LaunchFileInfo(DirectoryTreeViewModel dvm);
        void DisplayMsg(string inMsg);
        void LogMsg(string msg);

        void OpenProject(List<string> paths, List<List<int>> highlightRows);

        void SetStatusMsg(string msg);
        void SetTaskComplete(bool taskComplete, string msg);
        void CopyToClipboard(string data);
        void LaunchFileStats(DataTable dt);

        event EventHandler<IGuiEngine_SetStatus> SetStatusEvent;
        event EventHandler<IGuiEngine_SetTaskComplete> TaskCompleteEvent;

    }
}

using System;
using System.Collections.Generic;
using System.Data;
using System.Threading;
using TrueViewerViewModels;
using TrueViewerViewModels.Interfaces;
using Xunit;

namespace TrueViewerLib.Tests
{
    /// <summary>
    /// Does the main window's part for the tests: opens each project into a PbsTreeViewModel as
    /// MainWindow.OpenProject does, and records what the engine shows.
    /// </summary>
    internal class TestEngine : IGuiEngine, IPbsTree
    {
        public List<string> Messages = new List<string>();
        public List<PbsTreeViewModel> Trees = new List<PbsTreeViewModel>();
        public DirectoryTreeViewModel FileInfo;
        public DataTable FileStats;
        public string Clipboard;
        public string TaskMsg;
        readonly AutoResetEvent taskDone = new AutoResetEvent(false);

        public void LaunchFileInfo(DirectoryTreeViewModel dvm) { FileInfo = dvm; }
        public void DisplayMsg(string inMsg) { Messages.Add(inMsg); }
        public void LogMsg(string msg) { }

        public void OpenProject(List<string> paths, List<List<int>> highlightRows)
        {
            for (int i = 0; i < paths.Count; i++)
            {
                var pbsVM = new PbsTreeViewModel();
                pbsVM.SetGuiEngine(this);
                pbsVM.SetPbsTreeInterface(this);
                if (pbsVM.FillFromProject(paths[i], highlightRows[i])) Trees.Add(pbsVM);
            }
        }

        public void SetStatusMsg(string msg) { }
        public void SetTaskComplete(bool taskComplete, string msg) { TaskMsg = msg; taskDone.Set(); }
        public void CopyToClipboard(string data) { Clipboard = data; }
        public void LaunchFileStats(DataTable dt) { FileStats = dt; }
        public void EnableLaunchTruePlanning(bool enable) { }

        /// <summary>Waits for the background task the view model started and gives its closing message.</summary>
        public string WaitForTask()
        {
            Assert.True(taskDone.WaitOne(60000), "task did not complete");
            return TaskMsg;
        }

        public event EventHandler<IGuiEngine_SetStatus> SetStatusEvent;
        public event EventHandler<IGuiEngine_SetTaskComplete> TaskCompleteEvent;
    }
}

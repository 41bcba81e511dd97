/*
 * Carries out GUI requests from view models: it opens modal dialogs for file info, messages and
 * file statistics, and passes project-open requests to the main window given at construction. It
 * also raises status and task-complete events for any subscribers, copies text to the clipboard
 * and appends timestamped lines to a log file.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using TrueViewerViewModels;
using TrueViewerViewModels.Interfaces;
using System.Collections.Generic;

namespace TrueViewerMain 
{
	public class GuiEngine : IGuiEngine
	{
		IMainWindow myMW;

		public GuiEngine (IMainWindow inMW)
		{
			myMW = inMW;
		}

		public void LaunchFileInfo (DirectoryTreeViewModel dvm)
		{
			var fd = new FileDataInfo () { DataContext = dvm };
			fd.ShowDialog ();
		}

		public void DisplayMsg (string inMsg)
		{
			var msgBox = new MsgBox ();
			msgBox.SetMsg (inMsg);
			msgBox.ShowDialog ();
		}

		public void LogMsg (string msg)
		{
            string filePath = @"TrueExplorerLog.txt";

			// Logging happens only when the log file already exists in the current working
			// directory. The file is reopened in append mode for each message.
			if (File.Exists (filePath)) {
				var now = DateTime.Now;
				// The fields are not zero-padded, so a time of 09:04:07.050 is written as
				// 9:4:7:50.
				var msgWithDateAndTime = String.Format ("{0}.{1}.{2}-{3}:{4}:{5}:{6} - {7}", now.Year, now.Month, now.Day, now.Hour, now.Minute, now.Second, now.Millisecond, msg);
				
				using(StreamWriter writetext = new StreamWriter (filePath, true)) {
					writetext.WriteLine (msgWithDateAndTime);
				}
			}
		}

		public  void OpenProject (List<string> paths, List<List<int>> highlightRows)
		{
			for (int i = 0; i < paths.Count (); i++) {
					// Paths and highlight rows are paired by index, so highlightRows needs at
					// least as many entries as paths.
					myMW.OpenProjectForEngine (paths [i], highlightRows [i]);
			}
		}

        public void SetStatusMsg (string msg)
        {
			if (SetStatusEvent != null) {
                SetStatusEvent.Invoke (this, new IGuiEngine_SetStatus (msg));
            }
        }

        public void SetTaskComplete (bool taskComplete, string msg)
        {
			if (TaskCompleteEvent != null) {
                TaskCompleteEvent.Invoke (this, new IGuiEngine_SetTaskComplete (taskComplete, msg));
            }
        }

        public event EventHandler<IGuiEngine_SetStatus> SetStatusEvent;
        public event EventHandler<IGuiEngine_SetTaskComplete> TaskCompleteEvent;

        public void CopyToClipboard (String data)
        {
            System.Windows.Forms.Clipboard.SetText (data);
        }

        public void LaunchFileStats(DataTable dt)
        {
            var fs = new FileStats();
            fs.SetGridDataContext(dt);
            fs.ShowDialog();
        }
	}
}

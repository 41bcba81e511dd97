using System;
using System.IO;
using TruePlanningXLDomain;

namespace TruePlanningXLDAL
{
    /// <summary>
    /// Appends time-stamped lines to TruePlanningXLLog.txt in the add-in's AppData folder. As with
    /// TPMidApp's log, the file is only appended to: logging is on while the file exists.
    /// </summary>
    public class LogManager : ILogManager
    {
        private string logFile;
        private object syncLock = new object();

        public LogManager(string tpVersion)
        {
            logFile = Path.Combine(new RegBridge(tpVersion).GetTPAppDataDirectory(), Constants.LogFile);
        }

        public void LogMsg(string msg)
        {
            lock (syncLock)
            {
                if (File.Exists(logFile))
                {
                    File.AppendAllText(logFile, string.Format("\"{0:MM/dd/yyyy}\",\"{0:HH:mm:ss:fff}\",\"{1}\"{2}", DateTime.Now, msg.Replace('\"', '~'), Environment.NewLine));
                }
            }
        }
    }
}

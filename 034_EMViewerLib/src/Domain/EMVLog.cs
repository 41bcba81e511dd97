/*
 * Single process-wide logger, reached through Instance, that appends timestamped messages to a
 * file in a log folder under the user's Personal folder. The file name is fixed once, at
 * construction, from the date and time then, and the detail threshold is read from the current
 * user's registry at the same moment; construction throws if that registry key is missing.
 * Messages are dropped until LogEnabled is set, and each is written only when its level is no
 * higher than the configured one. Each write runs on a background task inside a LogMsgMutex given
 * 5000 ms.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.IO;
using Microsoft.Win32;

namespace EMViewerLib.Domain
{
    public class EMVLog : IEMVLog
    {
        private readonly List<string> detailLevels = new List<string>() { "Brief", "Normal", "Verbose" };
        private const string logFileLocation = "TrueMapperLogFile";
        public const string LogFileNotSet = "NoLog";
        private const string logFileDetail = "TrueMapperLogFileDetail";
        public const string LogFileDetailDefault = "Normal";
        private string _fileName;
        private string _logDetail;
        public bool LogEnabled { get; set; }
        private static readonly EMVLog instance = new EMVLog();

        /// <summary>
        /// An explicit static constructor keeps the type from being marked beforefieldinit, so the
        /// instance is created at the type's first use, not earlier.
        /// </summary>
        static EMVLog() { }

        private EMVLog()
        {
            SetLogFileFolderAndName();
            SetLogDetail();
            // Logging starts off, so nothing is written until a caller sets LogEnabled.
            LogEnabled = false;
        }

        public static EMVLog Instance
        {
            get
            {
                return instance;
            }
        }

        private void CreateLogFileFolderIfNecessary()
        {
            string logFilePath = GetCurrentLogFileFolderPath();
            if (!Directory.Exists(logFilePath))
                Directory.CreateDirectory(logFilePath);
        }

        private string GetCurrentLogFileFolderPath()
        {
            string userFolderPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);

            string logFilePath = System.IO.Path.Combine(userFolderPath, "TrueMapperLog");
            return logFilePath;
        }

        private string GetCurrentLogFileName()
        {
            // Name follows year.month.day-hour.minute.second.log without zero padding; colons
            // become dots because Windows file names cannot contain colons.
            return GetCurrentDetailedTime(false).Replace(':', '.') + ".log";
        }

        private string GetCurrentLogFileFullPath()
        {
            return Path.Combine(GetCurrentLogFileFolderPath(), GetCurrentLogFileName());
        }


        private void SetLogFileFolderAndName()
        {
            // find FilePath for log: if it does not exist, create it
            string logFilePath = GetCurrentLogFileFolderPath();
            if (!Directory.Exists(logFilePath))
                Directory.CreateDirectory(logFilePath);

            // set fully qualified log file name
            _fileName = GetCurrentLogFileFullPath();
        }

        private void SetLogDetail()
        {
            // Opened read-only; the detail value falls back to "Normal" when the key has no such
            // entry.
            RegistryKey priceSysKey = Registry.CurrentUser.OpenSubKey(@"Software\PRICE Systems", false);
            if (priceSysKey == null) throw new Exception("Couldn't find PRICE registry entry in Current User");

            _logDetail = priceSysKey.GetValue(logFileDetail, LogFileDetailDefault).ToString();
        }

        public void AddMessage(string message)
        {
            AddMessage(message, EMVLog.LogFileDetailDefault);
        }

        public void AddMessage(string message, string inDetailLevel)
        {
            if (!LogEnabled) return;

            // Lower numbers are briefer: with "Normal" (2) configured, a "Verbose" (3) message is
            // skipped and a "Brief" (1) one is written. Unknown names count as 1, so a message
            // with an unknown level is always written when enabled, and an unknown configured
            // level lets only level-1 messages through.
            if (GetLogDetailLevel(inDetailLevel) <= GetLogDetailLevel(_logDetail))
                LogMsgShell(message);
        }
        private int GetLogDetailLevel(string logDetail)
        {
            int ret;
            switch (logDetail)
            {
                case "Brief":
                    ret = 1;
                    break;
                case LogFileDetailDefault:
                    ret = 2;
                    break;
                case "Verbose":
                    ret = 3;
                    break;
                case "Super Verbose":
                    ret = 4;
                    break;
                default:
                    ret = 1;            // filter it
                    break;
            }
            return ret;
        }

        private string GetCurrentDetailedTime(bool addMilliSecond)
        {
            DateTime now = DateTime.Now;
            string timeString = string.Empty;

            if (addMilliSecond)
                timeString = string.Format("{0}.{1}.{2}-{3}:{4}:{5}:{6}", now.Year, now.Month, now.Day, now.Hour, now.Minute, now.Second, now.Millisecond);
            else
                timeString = string.Format("{0}.{1}.{2}-{3}:{4}:{5}", now.Year, now.Month, now.Day, now.Hour, now.Minute, now.Second);

            return timeString;
        }

        /// <summary>
        /// async void means AddMessage returns without waiting for the write, and the result string
        /// from LogMsgAsync goes nowhere.
        /// </summary>
        private async void LogMsgShell(string msg)
        {
            await this.LogMsgAsync(msg);
        }

        /// <summary>
        /// Failures are turned into the returned string instead of propagating, so logging never
        /// throws to the caller.
        /// </summary>
        private async Task<string> LogMsgAsync(string msg)
        {
            string retStr = string.Empty;

            try
            {
                retStr = await Task<string>.Run(() =>
                {
                    string iRet = "Success";

                    try
                    {
                        // A TimeoutException while taking the mutex skips the write and is caught
                        // below.
                        using (LogMsgMutex m = new LogMsgMutex(5000))       // try to get globalMutex in 5 secs
                        {
                            string updatedMsg = GetCurrentDetailedTime(true);
                            updatedMsg += " -> " + msg;
                            // The true argument opens the file for appending and creates it if it
                            // does not yet exist.
                            using (System.IO.StreamWriter fs = new System.IO.StreamWriter(_fileName, true))
                            {
                                fs.WriteLine(updatedMsg);
                                fs.Flush();
                                fs.Close();
                            }
                        }
                    }
                    catch (TimeoutException e)
                    {
                        iRet = e.ToString();
                    }
                    return iRet;
                });
            }
            catch (Exception err)
            {
                retStr = err.ToString();
            }
            finally
            { }
            return retStr;
        }
    }
}

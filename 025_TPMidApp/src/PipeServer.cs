/*
 * Runs a named-pipe server that handles one request per client connection until a CLOSE request
 * arrives. Run reads the async-pipe registry setting once, then loops over RunPipe, which starts
 * LaunchServer on its own thread and blocks until it ends. Each LaunchServer pass waits for a
 * client, sends it the pipe id, reads one string, and either clears keepRunning on CLOSE or passes
 * the string to a lazily created TPMid and writes back its result. Before closing the served
 * instance it stores the next one in nextPipe for the following pass. LogMsg formats every message
 * as a quoted comma-separated line and appends it to an existing log file on a pool thread.
 */
using System;
using System.Collections.Generic;
using System.Collections.Concurrent;
using System.IO.Pipes;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Win32;
using System.IO;

namespace TPMidApp
{
    /// <summary>
    /// Serves one client connection at a time on the pipe, making its next instance before
    /// closing the current one, until a CLOSE command arrives.
    /// </summary>
    public class PipeServer
    {
        /// <summary>
        /// Cleared on the LaunchServer thread when CLOSE arrives; Run checks it only after RunPipe
        /// returns, so the loop ends once that connection is finished.
        /// </summary>
        private bool keepRunning;
        private Form1 myForm;
        private string pipeId;
        /// <summary>
        /// Created on the first request that is not CLOSE and reused for every later connection, so
        /// its state persists across clients.
        /// </summary>
        private TPMid myTP;
        /// <summary>
        /// Random for each instance and used only in the log line written at the start of each
        /// pass.
        /// </summary>
        private Guid myClassId;
        /// <summary>
        /// Selects both registry key paths and the folder under the app data directory.
        /// </summary>
        private string curTPVersion = "TruePlanning_16_4";
        /// <summary>
        /// Run overwrites this from the registry before any pipe instance is created.
        /// </summary>
        private bool _namedPipeAsync = true;
        /// <summary>
        /// Handed from one LaunchServer pass to the next; it is null on the first pass and after a
        /// pass that ended before creating it, and then a fresh instance is made.
        /// </summary>
        private NamedPipeServerStream nextPipe;

        public PipeServer()
        {
            myTP = null;
            myClassId = Guid.NewGuid();
        }

        public void Run(string inPipeId)
        {
            keepRunning = true;
            int i = 1;
            pipeId = inPipeId;
            // Read once, so the setting applies to every pipe instance this run creates.
            _namedPipeAsync = GetNamedPipeAsyncValue();
            try
            {
                // Each iteration serves exactly one connection.
                while (keepRunning)
                {
                    LogMsg(string.Format("Run - TPMidApp started with pipeID: {0} - ClassId: {1}", pipeId, myClassId.ToString()), false);
                    RunPipe();
                    i++;
                }
            }
            catch (Exception x)
            {
                LogMsg("Run - " + x.ToString(), false);
            }
        }

        /// <summary>
        /// A value of "1", or no value or key at all, gives asynchronous pipes; any other value
        /// gives synchronous ones.
        /// </summary>
        private bool GetNamedPipeAsyncValue()
        {
            string keyName = @"SOFTWARE\PRICE Systems\" + curTPVersion + @"\Client\TruePlanner";
            string memVal = GetCURegValue(keyName, "NamedPipeAsync", "1");
            bool retVal = memVal == "1";
            return retVal;
        }

        /// <summary>
        /// Blocks until the LaunchServer thread ends, rejoining in 15-second waits, so one
        /// connection is fully handled before Run starts the next pass.
        /// </summary>
        private void RunPipe()
        {
            bool keepGoing = true;
            int counter = 0;
            Thread t = new Thread(LaunchServer);
            t.Start();
            Thread.Sleep(500);
            while (keepGoing)
            {
                if (t.Join(15000))
                {
                    keepGoing = false;
                }
                else
                {
                    if (counter > 2)
                    {
                        counter = 0;
                    }
                }
                counter += 1;
            }
        }

        private void LaunchServer(object data)
        {
            // The instance made before the previous connection closed, so that a client connecting
            // in between waits for this one and isn't refused.
            NamedPipeServerStream pipeServer = nextPipe ?? CreatePipe();
            // Cleared so that a later pass never picks up the instance this pass is about to
            // close.
            nextPipe = null;
            LogMsg("LaunchServer - Starting Pipe");
            if (myTP == null)
            {
                LogMsg("LaunchServer - myTP is null at Pipe start");
            }
            // Waits with no timeout, so this thread and RunPipe stay blocked until a client
            // connects.
            pipeServer.WaitForConnection();
            try
            {
                LogMsg("LaunchServer - Connection Made");
                if (myTP == null)
                {
                    LogMsg("LaunchServer - myTP is null at Pipe Connection Start");
                }
                StreamStringServer ss = new StreamStringServer(pipeServer);
                // The protocol is fixed: the client first receives the pipe id, then sends one
                // request string and reads one reply.
                ss.WriteString(pipeId);
                string inString = ss.ReadString();
                // ToUpper makes the match case-insensitive, so "close" also stops; no nextPipe is
                // created, and Run exits after RunPipe returns.
                if (inString.ToUpper() == "CLOSE")
                {
                    LogMsg("LaunchServer - Closing App");
                    keepRunning = false;
                    pipeServer.Close();
                    LogMsg("LaunchServer - Pipe closed, app should close now");
                    return;
                }

                // The parsed parts serve only the log line; with fewer than two items the raw
                // input is logged instead.
                List<string> cmdContainer = TPMidShared.JsonTools.ProcessForCmdAndCmdData(inString);
                if (cmdContainer.Count <= 1)
                {
                    LogMsg(string.Format("LaunchServer - Data: {0}", inString));
                }
                else
                {
                    LogMsg(string.Format("LaunchServer - Command: {0} - Data: {1}", cmdContainer[0], cmdContainer[1]));
                }

                // A CLOSE sent as the very first request therefore never constructs a TPMid.
                if (myTP == null)
                {
                    LogMsg("LaunchServer - Creating new TPMid class");
                    myTP = new TPMid();
                    // Messages from TPMid go through LogMsg without the class prefix.
                    myTP.LogMsgEvent += LogMsgFromTP;
                    myTP.LogStartOfClass();
                }

                LogMsg("LaunchServer - Processing command");
                string retVal = myTP.ProcessCommand(inString);
                LogMsg("LaunchServer - Processing Complete");
                LogMsg("LaunchServer - Send Results Start");
                ss.WriteString(retVal);
                LogMsg("LaunchServer - Send Results End");
                // Must come after the reply is written and before Close, so that a listening
                // instance exists at every moment between connections.
                nextPipe = CreatePipe();
                LogMsg("LaunchServer - Closing Pipe");
                pipeServer.Close();
                return;
            }
            catch (Exception exp)
            {
                LogMsg("LaunchServer - " + exp.ToString());
                return;
            }
            finally
            {
                // Closes the served instance on every exit path, including after an exception; a
                // second Close after the explicit one has no further effect.
                if (pipeServer != null)
                {
                    pipeServer.Close();
                }
            }
        }

        /// <summary>
        /// At most two instances: the one serving a client and the next one, waiting.
        /// </summary>
        private NamedPipeServerStream CreatePipe()
        {
            NamedPipeServerStream pipeServer = null;
            // Only the options differ: the registry setting chooses whether the instance is opened
            // for asynchronous I/O.
            if (_namedPipeAsync)
            {
                pipeServer = new NamedPipeServerStream(pipeId,
                    PipeDirection.InOut, 2, PipeTransmissionMode.Byte, PipeOptions.Asynchronous);
            }
            else
            {
                pipeServer = new NamedPipeServerStream(pipeId,
                    PipeDirection.InOut, 2, PipeTransmissionMode.Byte, PipeOptions.None);
            }
            return pipeServer;
        }

        /// <summary>
        /// LogMsg returns to its caller at the first await, so callers continue before the line is
        /// written, and every error is swallowed.
        /// </summary>
        private async void LogMsg(string msg, bool noPreamble = false)
        {
            string message = "TPMidApp.PipeServer." + msg;
            if (noPreamble)
            {
                message = msg;
            }
            string threadID = System.Threading.Thread.CurrentThread.ManagedThreadId.ToString();
            string fullMsg = message + " - Thread ID: " + threadID;
            try
            {
                List<string> ts = GetTimeStamp();
                // Builds four quoted fields: pipe id, date, time and message; double quotes in the
                // message become '~' so the quoting stays intact, e.g. say "hi" becomes say ~hi~.
                string msgToSend = string.Format("\"{0}\",\"{1}\",\"{2}\",\"{3}\"", pipeId, ts[0], ts[1], fullMsg.Replace('\"','~'));
                string x = await LogMsgAsync(msgToSend);
            }
            catch
            {
                // don't worry about catching these logging errors.
            }
        }

        /// <summary>
        /// Returns "Success", the text of a TimeoutException from the write block, or the text of
        /// any other exception raised inside the task.
        /// </summary>
        private async Task<string> LogMsgAsync(string msg)
        {
            string retFullPath = string.Empty;
            try
            {
                retFullPath = await Task.Run(() =>
                {
                    string retVal = "Success";
                    if (myForm != null)
                    {
                        myForm.SetMessage(msg);
                    }
                    // Write to Log file.
                    string appDir4LogFiles = GetTPAppDataDirectory();
                    appDir4LogFiles = Path.Combine(appDir4LogFiles, "TPMidAppLog_16_2.txt");
                    // Lines are appended only when the log file already exists; nothing here
                    // creates it.
                    if (File.Exists(appDir4LogFiles) == true)
                    {
                        try
                        {
                            // A TimeoutException raised in this block skips the line and becomes
                            // the returned text; other exceptions reach the outer catch.
                            using (TPMidAppMutex tPMidAppMutex = new TPMidAppMutex(5000))
                            {
                                using (StreamWriter sw = new StreamWriter(appDir4LogFiles, true))
                                {
                                    sw.WriteLine(msg);
                                    sw.Flush();
                                    sw.Close();
                                }
                            }
                        }
                        catch (TimeoutException e)
                        {
                            retVal = e.ToString();
                        }
                    }
                    return retVal;
                });
            }
            catch (Exception exp)
            {
                retFullPath = exp.ToString();
            }
            return retFullPath;
        }

        private void LogMsgFromTP(object sender, TPMidMsg_EventArgs e)
        {
            LogMsg(e.Msg, true);
        }

        /// <summary>
        /// Returns local date as MM/dd/yyyy and 24-hour time as HH:mm:ss:fff, zero-padded by hand;
        /// 9:05:07 and 42 ms gives "09:05:07:042".
        /// </summary>
        private List<string> GetTimeStamp()
        {
            DateTime dt = DateTime.Now;
            string month = dt.Month.ToString();
            if (month.Length < 2)
            {
                month = "0" + month;
            }
            string day = dt.Day.ToString();
            if (day.Length < 2)
            {
                day = "0" + day;
            }
            string year = dt.Year.ToString();
            string hour = dt.Hour.ToString();
            if (hour.Length < 2)
            {
                hour = "0" + hour;
            }
            string minute = dt.Minute.ToString();
            if (minute.Length < 2)
            {
                minute = "0" + minute;
            }
            string second = dt.Second.ToString();
            if (second.Length < 2)
            {
                second = "0" + second;
            }
            string millisecond = dt.Millisecond.ToString();
            int msl = millisecond.Length;
            // Pads to three digits: 42 has length 2, so one pass gives "042"; 7 takes two passes
            // and gives "007".
            for (int zeroCounter = msl; zeroCounter < 3; zeroCounter++)
            {
                millisecond = "0" + millisecond;
            }
            List<string> retVal = new List<string>();
            string addVal = string.Format("{0}/{1}/{2}", month, day, year);
            retVal.Add(addVal);
            addVal = string.Format("{0}:{1}:{2}:{3}", hour, minute, second, millisecond);
            retVal.Add(addVal);
            return retVal;
        }

        /// <summary>
        /// The result is base\curTPVersion\TPXL, where base is the roaming AppData folder unless
        /// the AppDataPath registry value replaces it.
        /// </summary>
        private string GetTPAppDataDirectory()
        {
            string retVal = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            if (!string.IsNullOrEmpty(retVal) && !string.IsNullOrEmpty(curTPVersion))
            {
                retVal = Path.Combine(retVal, curTPVersion);
                retVal = Path.Combine(retVal, "TPXL");
            }
            else
            {
                // Inside LogMsgAsync this lands in the outer catch, so the line is dropped and the
                // exception text returned.
                throw new Exception("RegBridge.GetTPAppDataDirectory - Could not get AppData directory from environment class " +
                    "or curTPVersion is null");
            }
            string keyName = @"SOFTWARE\PRICE Systems\" + curTPVersion;
            string memVal = GetCURegValue(keyName, "AppDataPath", "NoVal");
            // "NoVal" marks an absent value, keeping the AppData-based path.
            if (memVal != "NoVal") 
            {
                retVal = memVal;
                retVal = Path.Combine(retVal, curTPVersion);
                retVal = Path.Combine(retVal, "TPXL");
            }
            return retVal;
        }

        /// <summary>
        /// Reads under HKEY_CURRENT_USER; the default comes back when the value is missing, and
        /// also when the key is missing, where GetValue returns null.
        /// </summary>
        private string GetCURegValue(string keyName, string keyId, string defaultValue)
        {
            var memval = Registry.GetValue(@"HKEY_CURRENT_USER\" + keyName, keyId, defaultValue);
            if (memval == null)
            {
                return defaultValue;
            }
            return memval.ToString();
        }

    }
}

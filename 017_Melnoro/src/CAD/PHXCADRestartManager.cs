using System;
using System.Threading;
using System.ComponentModel;

namespace Melnoro.CAD
{
    /// <summary>
    /// Manages restarting the CAD tool. Allows binding of the restart to a number of operations, or manual
    /// by the user.
    /// </summary>
    [Serializable()]
    public class PHXCADRestartManager
    {
        private PHXCADSession _cadSession;
        private PHXCADPlugInSettings _settings;
        private int _numRunsSinceRestart;
        private BackgroundWorker _timer;
        private Boolean _runInProgress;

        /// <summary>
        /// If using remote session.
        /// </summary>
        public bool useRemote
        {
            get { return _settings.useRemote; }
            set { _settings.useRemote = value; }
        }

        /// <summary>
        /// The remote server to connect to IPC SERVER or NAMED SERVER.
        /// </summary>
        public string remoteServer
        {
            get { return _settings.remoteServer; }
            set { _settings.remoteServer = value; }
        }

        /// <summary>
        /// The port to connect to IPC SERVER Port.
        /// </summary>
        public int remotePort
        {
            get { return _settings.remotePort; }
            set { _settings.remotePort = value; }
        }

        private DateTime _timeLastUsed = DateTime.Now;
        private bool _keepTimerAlive = true;
        
        /// <summary>
        /// Constructor. Takes a session object and listens for events from that object to manage the restarting.
        /// </summary>
        public PHXCADRestartManager(PHXCADSession cadSession, PHXCADPlugInSettings settings)
        {
            _cadSession = cadSession;
            _settings = settings;
            _settings.LANVEMEXRestartSettingsChangedEvent += new PHXCADPlugInSettings.LANVEMEXRestartSettingsChangedHandler(_checkTimerSettings);
            _cadSession.status += new PHXCADStatusHandler(onStatusUpdate);
        }

        /// <summary>
        /// The event handler for events. When the session establishes, it check the restart settings.
        /// When the session closes, the timer thread is also shut down.
        /// </summary>
        /// <param name="src"></param>
        /// <param name="e"></param>
        public void onStatusUpdate(object src, PHXCADStatusEventArgs e)
        {
            switch (e.type)
            {
                case PHXCADStatusEventType.CONNECTED:
                    // Each new connection restarts the idle clock, so a freshly reopened session
                    // is not stopped at once for stale idle time.
                    _timeLastUsed = DateTime.Now;
                    _checkTimerSettings();
                    break;
                case PHXCADStatusEventType.CLOSED:
                    // A closed session stops the polling loop. The next CONNECTED event starts it
                    // again through the settings check.
                    _keepTimerAlive = false;
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// The session this object manages.
        /// </summary>
        public PHXCADSession cadSession 
        {
            get { return _cadSession; }
            set { _cadSession = value; }
        }

        /// <summary>
        /// Checks the setting values for the timer and sets the state of the thread accordingly. Spins up/shuts 
        /// down the thread.
        /// </summary>
        private void _checkTimerSettings()
        {
            //if the thread is "alive" but we want it to die
            if (_settings.licRelease <= 0 && _timer != null)
            {
                _keepTimerAlive = false;
            }

            //if the thread "isn't alive" but we want to start it
            if (_settings.licRelease > 0 && _timer == null)
            {
                _keepTimerAlive = true;

                //create the worker thread and callbacks
                _timer = new BackgroundWorker();
                _timer.DoWork += new DoWorkEventHandler(_timerDoWork);
                _timer.RunWorkerCompleted += new RunWorkerCompletedEventHandler(_timerCompleted);

                //start the thread
                _timer.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Polling function, which pauses for alloted time interval, then checks to see if the state
        /// needs to change (e.g. too much time has passed.)
        /// </summary>
        private void _timerDoWork(object sender, DoWorkEventArgs e)
        {
            //run continuously
            while (_keepTimerAlive)
            {
                // The idle timeout is never applied while a run is in progress. runStarted and
                // runFinished set and clear this flag.
                if (!_runInProgress)
                 {
                    if (_needsStopDueToTimeout())
                    {
                        _stopCADSession();
                    }
                }
                Thread.Sleep(1000);
            }
        }

        /// <summary>
        /// Thread cleanup function. Deallocate the timer, preparing for GC.
        /// </summary>
        private void _timerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            _timer = null;
        }

        /// <summary>
        /// Callback notification that a run is starting to execute.
        /// </summary>
        public void runStarted()
        {
            _runInProgress = true;
        }

        /// <summary>
        /// Callback notification that a run has finished executing. Responsible for incrementing run count and deciding
        /// if a need for shutdown due to timeout or run count exists.
        /// </summary>
        public void runFinished()
        {
            _timeLastUsed = DateTime.Now;
            _runInProgress = false;
            // The count grows only here and goes back to 0 only when the session is stopped by
            // this manager.
            _numRunsSinceRestart++;
            _checkTimerSettings();

            if (_needsStopDueToRuns())
            {
                _stopCADSession();
            }
        }

        /// <summary>
        /// Clean shutdown of the CAD session, cleaning up the thread and resetting state.
        /// </summary>
        private void _stopCADSession()
        {
            // Clearing the flag ends the polling loop. The timer is set to null only when the
            // worker completes, so a restart asked for before then does not create a second timer.
            _keepTimerAlive = false;
            _numRunsSinceRestart = 0;
            _cadSession.connected = false;          
        }

        /// <summary>
        /// Checks the restart settings to see if a restart is needed based on number of runs.
        /// </summary>
        private bool _needsStopDueToRuns()
        {
            bool needsStop = false;
            // A licRelease of exactly 0 releases the session after every run. Negative values turn
            // off both this check and the idle timer.
            if (_settings.licRelease == 0)
                needsStop = true;

             // A restart value of -1 turns off the run-count limit. With restart 3, the session
             // stops after the third finished run and the count goes back to 0.
             if (_settings.restart != -1 && _numRunsSinceRestart >= _settings.restart)
                needsStop = true;

            return needsStop;
        }

        /// <summary>
        /// Checks the restart settings to see if a restart is needed based on timeout.
        /// </summary>
        private bool _needsStopDueToTimeout()
        {
            // licRelease counts minutes of idle time. With licRelease 5 and last use at 10:00, the
            // session stops on the first check at or after 10:05, within about one extra second.
            if (_settings.licRelease <= 0) return false; //can't have a minute restart, restart count 0 has been speced
            if ((DateTime.Now - _timeLastUsed).TotalMinutes >= _settings.licRelease)
                return true;
            return false;
        }
    }
}

/*
 * Wraps a CAD tool session as a ModelCenter component plug-in. construct ties the host wrapper,
 * restart manager and settings version to the ModelCenter objects, so it must run before run,
 * show, fromString or toString, all of which use the host or the restart manager. run checks out a
 * license, pushes changed inputs into the CAD session, executes the session on a background worker
 * while pumping UI messages, then copies outputs back to the host. fromString and toString save
 * and restore the settings and variable list as XML. show opens one non-modal form that shares the
 * session, host and settings with the plug-in.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using System.Xml;

using Melnoro.PlugIn;
using Melnoro.PlugIn.Hosts;
using Melnoro.Util;

namespace Melnoro.CAD
{
    /// <summary>
    /// Provides a generic wrapper to allow CAD objects to export a model center PlugIn Interface
    /// </summary>
    public class PHXCADPlugIn : ComponentPlugIn.IComponentPlugIn
    {
        public delegate void Execute();

        private const string XML_VERSION_ATT = "Version";
        private const string XML_VARIABLES_NODE = "Variables";
        private const string XML_SETTINGS_NODE = "Settings";
        private const string XML_VAR_NODE = "Variable";
        private const string XML_NAME_ATT = "Name";
        private const string XML_IS_INPUT_ATT = "IsInput";
        private const string XML_USER_DATA_ATT = "UserData";

        private string _featureName;
        private PlugInMetaData.IPlugInMetaData _pluginMetadata;
        private readonly LoggerWrapper _logger;
        protected PHXCADSession _cadSession;
        protected PHXCADPlugInSettings _settings;
        private PHXCADRestartManager _restartManager;
        private PHXCADPlugInForm _form;
        LANVEMEXModelCenterHost _host;
        ModelCenter.IFeature _feature;
        

        public PHXCADPlugIn(PHXCADPlugInSettings s, IPHXCADTool ct, string fn)
                          : this(s, ct, null, fn) { }

        /// <summary>
        /// The session is built from the tool with this plug-in's logger. The metadata may be null,
        /// as the shorter constructor passes, and is only handed on to the form.
        /// </summary>
        public PHXCADPlugIn(PHXCADPlugInSettings s, IPHXCADTool ct, PlugInMetaData.IPlugInMetaData md, string fn)
        {
            _logger = new LoggerWrapper();
            _pluginMetadata = md;
            _settings = s;
            _cadSession = new PHXCADSession(ct, _logger);
            _featureName = fn;
        }

        public PHXCADSession cadSession
        {
            get { return _cadSession; }
            // The old session is disconnected before it is replaced, and an open form is switched
            // to the new session.
            set 
            {
                if (_cadSession.connected)
                    _cadSession.connected = false;
                _cadSession = value;
                if (_form != null)
                    _form.cadSession = _cadSession;
            }
        }
        /// <summary>
        /// Both arguments are cast directly, so objects of any other type throw
        /// InvalidCastException. The restart manager subscribes to the session's status events and
        /// the settings' restart events when it is created here.
        /// </summary>
        public void construct(object modelCenter, object addToModel, object dataCollector)
        {
            var mcc = (ModelCenter.IModelCenter)modelCenter;
            var atm = (ModelCenter.IAddToModel)addToModel;
            _logger.initializeLogger(mcc);
            _host = new LANVEMEXModelCenterHost(mcc, atm);
            _restartManager = new PHXCADRestartManager(_cadSession, _settings);
            _settings.version.setHost(_host);
        }
        /// <summary>
        /// The license is checked in only if run checked one out. The form is disposed after the
        /// session disconnects.
        /// </summary>
        public virtual void onEnd()
        {
            //check in our license if we have one.
            if (_cadSession.supportsLicense && _feature != null)
                _feature.checkin();
            if (_cadSession.connected)
                _cadSession.connected = false;
            if (_form != null)
                _form.Dispose();
        }
        public void run()
        {
            //check out our license if supported
            try
            {
                // The feature is checked out at most once and kept across runs until onEnd. Any
                // checkout failure is logged and rethrown with a message that includes the tool
                // name.
                if (_host != null && _cadSession.supportsLicense && _feature == null)
                    _feature = (ModelCenter.IFeature)_host.mc.checkout(_featureName);
            }
            catch (Exception ex)
            {
                string message = new PHXCADStrings(_cadSession.toolName).form(Melnoro.Resources.PHXCADStrings.ERR_NO_LICENSE);
                _logger.error(message);
                throw new Exception(message, ex);
            }

            // At least one variable must be defined before a run.
            if (_host.vars.Count == 0)
            {
                string message = Melnoro.Resources.PHXCADStrings.ERR_NO_VAR_SPECIFIED;
                _logger.error(message);
                throw new Exception(message);
            }

            if (_settings.fileName == null)
            {
                string message = new PHXCADStrings(_cadSession.toolName).form(Melnoro.Resources.PHXCADStrings.ERR_NO_FILE_SPECIFIED);
                _logger.error(message);
                throw new Exception(message);
            }

            try
            {
                if (_form != null && !_form.IsDisposed)
                    _form.busy = true;

                // The restart manager may have disconnected the session after a timeout or run
                // count, so it is reconnected here.
                if (!_cadSession.connected)
                    _cadSession.connected = true;

                _cadSession.loadFile(_settings.fileName);
                // While a run is in progress, the restart manager's timer does not stop the
                // session for idle time. The finally block always reports the end of the run, even
                // after a failure, so the run is counted and may trigger a stop.
                _restartManager.runStarted();

                _setCADInputs();

                //execute the model in the background, keeping the UI responsive
                var result = new LANVEMEXResultHolder();
                // The worker runs the session while this thread polls every 50 ms and calls
                // DoEvents, so the host UI keeps processing messages. The form's busy flag is set
                // beforehand.
                var worker = new BackgroundWorker();
                worker.DoWork += new DoWorkEventHandler(bw_DoWork);
                worker.RunWorkerAsync(result);
                while (worker.IsBusy)
                {
                    Application.DoEvents();
                    Thread.Sleep(50);
                }

                // Outputs are read back before a stored run exception is rethrown, so even a
                // failed run copies whatever values the session returns.
                _setMCResults();

                if (result.e != null)
                    throw result.e;
            }
            finally
            {
                if (_form != null && !_form.IsDisposed)
                    _form.busy = false;
                _restartManager.runFinished();
            }
        }

        /// <summary>
        /// Exceptions are caught on the worker thread and stored in the holder passed as the
        /// argument, because no completion handler is attached to report them.
        /// </summary>
        private void bw_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                _cadSession.run();
            }
            catch (Exception ex)
            {
                ((LANVEMEXResultHolder)e.Argument).e = ex;
            }
        }

        /// <summary>
        /// An input is sent only if the host marks it changed, or for every input after the tool
        /// restarted. Group entries are skipped, and each value is written through its userData.
        /// Clearing the changed flag and the restarted flag means the next run sends only new
        /// changes. With 3 inputs sent in 1500 ticks, Time/Operation is 500. With none sent, the
        /// double division gives NaN or infinity, and this value is only traced.
        /// </summary>
        private void _setCADInputs()
        {
            Trace.Write("Executing for: ");
            long startTicks = DateTime.Now.Ticks;
            int operations = 0;

            bool restarted = false;
            if (_cadSession.cadTool is IPHXRestartingTool)
                restarted = ((IPHXRestartingTool)_cadSession.cadTool).restarted;

            //push changed inputs (or all of them after a restart) to the CAD tool
            foreach (LANVEMEXVarInfo info in _host.vars)
            {
                if (info.isInput && info.state != LANVEMEXState.GROUP && (_host.hasChanged(info.name) | restarted))
                {
                    string value = _host.getValue(info.name).ToString();
                    _cadSession.setValue(info.userData, value);
                    _host.clearHasChanged(info.name);
                    operations++;
                }
            }

            if (restarted && _cadSession.cadTool is IPHXRestartingTool)
                ((IPHXRestartingTool)_cadSession.cadTool).restarted = false;

            long endTicks = DateTime.Now.Ticks;
            double ticksPerOperation = (double)(endTicks - startTicks) / operations;
            long totalTicks = endTicks - startTicks;
            Trace.WriteLine("");
            Trace.WriteLine("Total Time: " + totalTicks + " ticks");
            Trace.WriteLine("Total Operations: " + operations);
            Trace.WriteLine("Time/Operation: " + ticksPerOperation);
        }

        /// <summary>
        /// Each non-group output is read from the session by its userData and stored in the host.
        /// In TEMPORARY mode, a file-type output is deleted right after its path is handed to the
        /// host.
        /// </summary>
        private void _setMCResults()
        {
            foreach (LANVEMEXVarInfo info in _host.vars)
            {
                if (!info.isInput && info.state != LANVEMEXState.GROUP)
                {
                    string value = _cadSession.getValue(info.userData);
                    _host.setValue(info, value);
                    if (_settings.outputWriteMode == LANVEMEXOutputWriteMode.TEMPORARY && info.type == LANVEMEXType.FILE)
                        new FileInfo(value).Delete();
                }
            }
        }

        /// <summary>
        /// A live form is only focused, so at most one form exists at a time. The method always
        /// returns false.
        /// </summary>
        public bool show()
        {
            if (_form == null || _form.IsDisposed)
            {
                _form = new PHXCADPlugInForm(_cadSession, _host, _settings, _pluginMetadata);
                _form.Show(new LANVEMEXOwnerWnd(_host.hWnd));
            }
            else
                _form.Focus();

            return false;
        }

        /// <summary>
        /// Settings and Variable nodes are read back as toString writes them. IsInput must parse as
        /// a boolean, or bool.Parse throws. Unknown nodes are only logged.
        /// </summary>
        public void fromString(string setupString)
        {
            _logger.info("Restoring plug-in state");
            var setup = new PHXXMLDocument();
            setup.xml = setupString;

            foreach (PHXXMLElement child in setup.rootNode.elements)
            {
                if (child.name == XML_SETTINGS_NODE)
                    _settings.fromXML((XmlElement)child);
                else if (child.name == XML_VARIABLES_NODE)
                {
                    foreach (PHXXMLElement variable in child.elements)
                    {
                        string name = variable.getAttribute(XML_NAME_ATT);
                        bool isInput = bool.Parse(variable.getAttribute(XML_IS_INPUT_ATT));
                        string userData = variable.getAttribute(XML_USER_DATA_ATT);
                        _host.restoreVar(name, isInput, userData);
                    }
                }
                else
                    _logger.debug("Unexpected XML node");
            }

            // Macro and visibility settings are copied into the session only when the tool
            // supports them.
            if (_cadSession.supportsMacros)
            {
                _cadSession.openMacro = _settings.openMacro;
                _cadSession.beforeRunMacro = _settings.beforeRunMacro;
                _cadSession.afterRunMacro = _settings.afterRunMacro;
                _cadSession.closeMacro = _settings.closeMacro;
            }

            if (_cadSession.supportsVisibility)
                _cadSession.visibleAtStart = _settings.visibleAtStart;

            //use the file associated with the component, relative paths are based on the model directory
            try
            {
                string associatedFile = _host.getAssociatedFile();
                // A value equal to the default text of a string array is treated as no file. A
                // relative path is resolved against the model directory. Any exception leaves the
                // file name from the settings unchanged.
                if (!string.IsNullOrEmpty(associatedFile) && !associatedFile.Equals("System.String[]"))
                {
                    if (!Path.IsPathRooted(associatedFile))
                        associatedFile = Path.Combine(_host.getModelDirectory(), associatedFile);
                    _settings.fileName = associatedFile;
                }
            }
            catch (Exception)
            {
            }
        }

        public string toString()
        {
            _logger.info("Saving plug-in state");
            // The root element is named after the tool name with slashes removed plus "PlugIn", so
            // "X/Y" gives "XYPlugIn".
            var setup = new PHXXMLDocument(_cadSession.toolName.Replace("/", "") + "PlugIn");
            PHXXMLElement rootNode = setup.rootNode;
            rootNode.setAttribute(XML_VERSION_ATT, _settings.version.fullVersionString);

            PHXXMLElement node = rootNode.createNode(XML_SETTINGS_NODE);
            _settings.toXML((XmlElement)node);

            node = rootNode.createNode(XML_VARIABLES_NODE);
            // Group entries are skipped. IsInput is written as "True" or "False", which bool.Parse
            // in fromString reads back.
            foreach (LANVEMEXVarInfo info in _host.vars)
            {
                if (info.state != LANVEMEXState.GROUP)
                {
                    PHXXMLElement varNode = node.createNode(XML_VAR_NODE);
                    varNode.setAttribute(XML_NAME_ATT, info.name);
                    varNode.setAttribute(XML_IS_INPUT_ATT, info.isInput.ToString());
                    varNode.setAttribute(XML_USER_DATA_ATT, info.userData);
                }
            }
            return setup.xml;
        }

        /// <summary>
        /// Carries an exception from the worker thread back to run.
        /// </summary>
        private class LANVEMEXResultHolder
        {
            public Exception e;
        }

        /// <summary>
        /// Presents the host's raw window handle as an owner, so the form stays tied to the host
        /// window.
        /// </summary>
        public class LANVEMEXOwnerWnd : IWin32Window
        {
            private IntPtr _hWnd;

            public LANVEMEXOwnerWnd(IntPtr hWnd)
            {
                _hWnd = hWnd;
            }

            public IntPtr Handle
            {
                get { return _hWnd; }
            }
        }
    }
}

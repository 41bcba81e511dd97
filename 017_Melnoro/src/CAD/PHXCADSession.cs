/*
 * Wraps one CAD tool object in a session that connects on demand, remembers which file should be
 * open, and runs optional macros around opening, running and closing. getValue, setValue, listVars
 * and run first go through _assureConnection, which starts the tool and reloads the remembered
 * file when the connection has dropped or a different file is loaded. Operations raise the status
 * event as they start and finish. Most failures are logged when a logger exists and rethrown as a
 * new Exception with a message built by PHXCADStrings. Optional features are detected by testing
 * which extra interfaces the tool implements.
 */
using System;
using System.Collections.Generic;
using Melnoro.Resources;
using Melnoro.Util;
using Melnoro.PlugIn;
using System.IO;
using System.Reflection;
using System.Net.Sockets;
using System.Windows.Forms;

namespace Melnoro.CAD
{
    [Serializable]
    public class PHXCADSession
    {
        /// <summary>
        /// Raised synchronously for each stage of connecting, loading, listing, reading, writing,
        /// running and calling macros; a handler that throws stops the operation that raised the
        /// event.
        /// </summary>
        public event PHXCADStatusHandler status;
        /// <summary>
        /// Suffixes appended to the tool name in warnings when an optional interface is missing.
        /// </summary>
        private const string visibilityNotSupported = " does not support visibility";
        private const string macrosNotSupported     = " does not support macros";
        private const string threadedProxiesNotSupported = " does not support threaded proxies";

        /// <summary>
        /// Every operation forwards to this object, and no member checks it for null.
        /// </summary>
        private IPHXCADTool    _cadTool;
        private IPHXLogger     _logger;
        /// <summary>
        /// Path the session wants open. It is set when a load succeeds or is skipped, and cleared
        /// only by closeFile. _assureConnection uses it to reload the file after reconnecting.
        /// </summary>
        private string         _fileName;

        // ========================================================================
        // CAD session object
        // ========================================================================

        public PHXCADSession(IPHXCADTool cadTool) : this(cadTool, null)
        {}
        /// <summary>
        /// Macro names run around file and run operations; an empty string means that no macro is
        /// run.
        /// </summary>
        public string _openMacro = "";
        public string _beforeRunMacro = "";
        public string _afterRunMacro = "";
        public string _closeMacro = "";

        /// <summary>
        /// The logger may be null, and each log call below checks for that first.
        /// </summary>
        public PHXCADSession(IPHXCADTool cadTool, IPHXLogger logger)
        {
            _cadTool = cadTool;
            _logger = logger;
        }
        // _cadTool

        public IPHXCADTool cadTool
        {
            get { return _cadTool; }
        }
        // supportsMacros

        public bool supportsMacros
        {
            // Feature checks are plain type tests on the tool, so they never start or contact it.
            get { return _cadTool is IPHXCADMacroSupport; }
        }
        // supportsVisibility

        public bool supportsVisibility
        {
            get { return _cadTool is IPHXVisibleSupport; }
        }
        // supportsLicense

        public bool supportsLicense
        {
            get { return _cadTool is IPHXLicensedTool;   }
        }
        // supportsThreadedProxies

        public bool supportsThreadedProxies
        {
            get { return _cadTool is IPHXThreadedProxy; }
        }
        // hideUserVarFilter

        public bool hideUserVarFilter
        {
            // True when the tool lacks user-variable support, so the filter can be hidden.
            get { return (!(_cadTool is IPHXCADUserVarSupport)); }
        }
        // toolName

        public string toolName
        {
            get {
			try {
                // Socket errors are rethrown to the caller; any other failure yields a placeholder
                // name instead.
                return _cadTool.toolName;
			}
			catch (System.Net.Sockets.SocketException e) {
			throw e;
            }
			
			catch (Exception) {
                return "[CAD Name]";
            }

}
        }

        

        // companyName

        public string companyName
        {
            get {
                try {
                    return _cadTool.companyName;
                }
                catch (Exception) {
                    return "[Company Name]";
                }
            }
        }

        // toolFileFilter

        public string toolFileFilter
        {
            get {
                try {
                    return _cadTool.toolFileFilter;
                }
                catch (Exception ) {
                    // Any failure falls back to a filter that matches all files, turned into its
                    // string form by the filter type's cast.
                    LANVEMEXFileFilter allFilter = new LANVEMEXFileFilter();
                    allFilter.add("All Files", "*");
                    return (string)allFilter;
                }
            }
        }
        // toolAboutInfo

        public string toolAboutInfo
        {
            get {
                // Only tools implementing IPHXCADTool2 supply about text; any other tool gives an
                // empty string.
                if (_cadTool is IPHXCADTool2)
                    return (_cadTool as IPHXCADTool2).toolAboutInfo;
                return "";
            }
        }
        // macroFileFilter

        public LANVEMEXFileFilter macroFileFilter()
        {
            // Missing macro support only logs a warning. The cast below then fails, and the catch
            // returns an all-files filter.
            if (!supportsMacros && _logger != null)
                _logger.warn(_cadTool.toolName + PHXCADSession.macrosNotSupported);
            try {
                return ((IPHXCADMacroSupport)_cadTool).macroFileFilter;
            }
            catch (Exception) {
                LANVEMEXFileFilter allFilter = new LANVEMEXFileFilter();
                allFilter.add("All Files", "*");
                return allFilter;
            }
        }
        // visible

        /// <returns> if the CAD tool is visible or not.
        /// <br/><br/>
        /// <b>NOTE</b> does not start the CAD tool, if it is not already running.
        /// </returns>
        public bool visible
        {
            get
            {
                checkVisibilitySupported();
                try
                {
                    var visibleSupport = (IPHXVisibleSupport)_cadTool;
                    // A disconnected tool reports false without being started. Any failure,
                    // including a tool without IPHXVisibleSupport, also yields false.
                    return ((_cadTool.connected) ? visibleSupport.visible : false);
                }
                catch (System.Exception)
                {
                    return false;
                }
            }
            // Unlike the getter, the setter lets a cast failure or tool failure propagate.
            set
            { checkVisibilitySupported(); ((IPHXVisibleSupport)_cadTool).visible = value; }
        }
        /// <summary>
        /// Only warns and never throws, so callers still attempt the cast that follows.
        /// </summary>
        private void checkVisibilitySupported()
        {
            if (!supportsVisibility && _logger != null)
                _logger.warn(_cadTool.toolName + PHXCADSession.visibilityNotSupported);
        }
        // visibleAtStart

        public bool visibleAtStart
        {
            get
            { checkVisibilitySupported(); return ((IPHXVisibleSupport)_cadTool).visibleAtStart; }
            set
            { checkVisibilitySupported(); ((IPHXVisibleSupport)_cadTool).visibleAtStart = value; }
        }
        // invocationTarget

        public Control invocationTarget
        {
            set
            {
                // After the warning the cast is still attempted, so a tool without
                // IPHXThreadedProxy raises an InvalidCastException here.
                if (!supportsThreadedProxies && _logger != null)
                    _logger.warn(_cadTool.toolName + PHXCADSession.threadedProxiesNotSupported);
                ((IPHXThreadedProxy)_cadTool).invocationTarget = value;
            }
        }
        // _fireStatusEvent

        private void _fireStatusEvent(PHXCADStatusEventType type)
        {
            PHXCADStatusEventArgs args = new PHXCADStatusEventArgs(type);
            this._fireStatusEvent(args);
        }
        /// <summary>
        /// Skips raising when nobody has subscribed, since invoking a null event would throw.
        /// </summary>
        private void _fireStatusEvent(PHXCADStatusEventArgs e)
        {
            if (status == null)
                return;
            status(this, e);
        }
        // getCADToolAssembly

        public System.Reflection.Assembly getCADToolAssembly()
        {
            // Returns the assembly that defines the tool's runtime type, not this session's
            // assembly.
            return System.Reflection.Assembly.GetAssembly(this.cadTool.GetType());
        }
        // loadFile

        public void loadFile(string fileName)
        {
            // This is only a debug note; the actual refusal comes from the connected check further
            // down.
            if (!connected && _logger != null)
                _logger.debug("Cannot load file without a connection to " + _cadTool.toolName);
            try {

                // If the tool already has this file open, only the remembered name is updated: no
                // events fire and the open macro does not run.
                string loadedFile = _cadTool.getLoadedFile();
                if (loadedFile != null && LANVEMEXUtil.sameFile(fileName, loadedFile)) {
                    // no need to re-load the same file
                    _fileName = fileName;
                    return;
                }
                var e = new PHXCADStatusEventArgs(PHXCADStatusEventType.FILE_LOADING);
                e.fileName = fileName;
                _fireStatusEvent(e);

                FileInfo info = new FileInfo(fileName);
                // The existence check is skipped for LANVEMEXRemoteCADClient tools, so their paths
                // are not checked against the local file system.
                if (!info.Exists && ! (_cadTool is LANVEMEXRemoteCADClient)) {
                    string msg = Melnoro.Resources.PHXCADStrings.NO_FILE;
                    if (_logger != null)
                        _logger.error(msg);
                    throw new Exception(msg);
                }

                if (!connected) {
                    string msg = Melnoro.Resources.PHXCADStrings.ERR_NOT_CONNECTED;
                    msg += " " + _cadTool.toolName;
                    if (_logger != null)
                        _logger.error(msg);
                    throw new Exception(msg);
                }
                if (_logger != null)
                    _logger.info("Loading file: " + fileName);
                // The remembered name and FILE_LOADED follow only a successful tool load. A
                // failing open macro afterwards still reports FILE_LOAD_ERR, and the file is left
                // loaded in the tool.
                _cadTool.loadFile(fileName);
                _fileName = fileName;
                _fireStatusEvent(PHXCADStatusEventType.FILE_LOADED);
                if (this.openMacro != "") {
                    this.runMacro(this.openMacro);
                }

            }
            catch (Exception ex) {
                // Every failure in the try ends up here, including the two exceptions thrown
                // above, so their text is wrapped again. For a missing file, the result is
                // ERR_LOAD_FILE filled with the path, then ": " and the NO_FILE text.
                var e = new PHXCADStatusEventArgs(PHXCADStatusEventType.FILE_LOAD_ERR);
                e.fileName = fileName;
                _fireStatusEvent(e);
                PHXCADStrings cs = new PHXCADStrings(toolName);
                string msg = Melnoro.Resources.PHXCADStrings.ERR_LOAD_FILE;
                msg = cs.form(msg, fileName) + ": " + ex.Message;
                if (_logger != null)
                    _logger.error(msg);
                throw new Exception(msg);
            }
        }
        // closeFile

        public void closeFile()
        {
            // The nested finally blocks close the tool's file even when the close macro throws,
            // and clear the remembered name even when closing throws; the exception still reaches
            // the caller.
            try {
                if (_logger != null) {
                    _logger.info("Closing file");
                }
                try {
                    if (this.closeMacro != "") {
                        this.runMacro(this.closeMacro);
                    }
                }
                finally {
                    _cadTool.closeFile();
                }
            }
            finally {
                _fileName = null;
            }
        }
        // getLoadedFile

        public string getLoadedFile()
        {
            try {
                return _cadTool.getLoadedFile();
            }
            catch (Exception) {
                return null;
            }
        }
        // _assureConnection
        // connect if disconnected at any point

        private void _assureConnection()
        {
            // When disconnected, the session can recover only if a file was remembered; otherwise
            // it throws ERR_NO_FILE_LOADED without connecting.
            if (!connected) {
                if (_fileName == null) {
                    PHXCADStrings pcs = new PHXCADStrings(_cadTool.toolName);
                    string msg = pcs.form(Melnoro.Resources.PHXCADStrings.ERR_NO_FILE_LOADED);
                    if (_logger != null) {
                        _logger.error(msg);
                    }
                    throw new Exception(msg);
                }
                _connect();
                if (_fileName != null) {
                    // Reloading goes through loadFile, so status events, the open macro and error
                    // wrapping all apply again.
                    this.loadFile(_fileName);
                }
            }
            else if (_fileName != null) {
                // While connected, a file in the tool that LANVEMEXUtil.sameFile finds different
                // from the remembered path is replaced by the remembered one.
                string s1 = _fileName;
                string s2 = _cadTool.getLoadedFile();
                if (!LANVEMEXUtil.sameFile(s1, s2)) {
                    this.loadFile(_fileName);
                }
            }
        }

        // _connect
        // connect to the CAD tool if it isn't already

        protected void _connect()
        {
            // A second connect attempt only logs at debug level and returns without raising
            // events.
            if (connected) {
                string msg2 = "Already connected";
                if (_logger != null)
                    _logger.debug(msg2);
                return;
            }
            _fireStatusEvent(PHXCADStatusEventType.CONNECTING);
            try {
                if (_logger != null) {
                    _logger.info("Starting " + _cadTool.toolName);
                }
                // Setting connected on the tool is the connect step. A failure raises CONNECT_ERR
                // and is rethrown with the ERR_START text.
                _cadTool.connected = true;
                _fireStatusEvent(PHXCADStatusEventType.CONNECTED);
            }
            catch (Exception ex) {
                _fireStatusEvent(PHXCADStatusEventType.CONNECT_ERR);
                var pcs = new PHXCADStrings(this.toolName);
                string msg = Melnoro.Resources.PHXCADStrings.ERR_START;
                msg = pcs.form(msg) + ": " + ex.Message;
                if (_logger != null)
                    _logger.error(msg);
                throw new Exception(msg);
            }
        }

        // _disconnect
        // close down the CAD connection

        private void _disconnect()
        {
            // Disconnecting while not connected only logs at debug level and fires no events.
            if (!connected) {
                string msg = "Not currently connected";
                if (_logger != null) {
                    _logger.debug(msg);
                }
            }
            if (!connected) {
                return;
            }
            _fireStatusEvent(PHXCADStatusEventType.CLOSING);
            try {
                // The close macro and the file close run only when a file is remembered. Macro
                // errors are ignored here so that the tool still closes.
                if (_fileName != null) {
                    if (this.closeMacro != "") {
                        try {
                            this.runMacro(this.closeMacro);
                        }
                        catch (Exception) {
                            // runMacro has already logged the failure; closing carries on.
                        }
                    }
                    _cadTool.closeFile();
                }
                // _fileName is left set, so a later _assureConnection reconnects and reloads the
                // same file.
                _cadTool.connected = false;
            }
            catch (Exception) {
                // Close failures are lowered to a warning, and CLOSED is raised in every case from
                // the finally block.
                string msg = "Cannot close " + _cadTool.toolName;
                if (_logger != null)
                    _logger.warn(msg);
            }
            finally {
                _fireStatusEvent(PHXCADStatusEventType.CLOSED);
            }
        }
        // connected

        public bool connected
        {
            get {
                {
                    try {
                        // Any failure while reading the tool's state counts as disconnected.
                        return _cadTool.connected;
                    }
                    catch (Exception ) {
                        return false;
                    }
                }
            }
            set {
                // Assigning true or false is the public way to connect or disconnect.
                if (value)
                    _connect();
                else
                    _disconnect();
            }
        }

        // listVars

        public List<PHXCADVarInfo> listVars()
        {
            // Connection errors from this call propagate unwrapped, unlike failures of the listing
            // itself.
            _assureConnection();
            _fireStatusEvent(PHXCADStatusEventType.VARS_LISTING);
            List<PHXCADVarInfo> list;
            try {
                if (_logger != null) {
                    _logger.info("Listing variables");
                }
                // The tool calls back once for each variable it finds, and each callback raises
                // VAR_FOUND with that variable's name.
                list = _cadTool.listVars(new PHXCADVarFoundEvent(_fireVarFoundEvent));
            }
            catch (Exception ex) {
                _fireStatusEvent(PHXCADStatusEventType.VARS_LIST_ERR);
                PHXCADStrings pcs = new PHXCADStrings(toolName);
                string msg = Melnoro.Resources.PHXCADStrings.ERR_QUERY;
                msg = pcs.form(msg) + ": " + ex.Message;
                if (_logger != null)
                    _logger.error(msg);
                throw new Exception(msg);
            }
            // A non-null warning from the tool is logged and replaces VARS_LISTED with
            // VARS_LISTED_WARNING, which carries the warning text.
            string warning = _cadTool.getWarningMessage();
            if (warning == null)
                _fireStatusEvent(PHXCADStatusEventType.VARS_LISTED);
            else {
                var e = new PHXCADStatusEventArgs(PHXCADStatusEventType.VARS_LISTED_WARNING);
                e.message = warning;
                if (_logger != null)
                    _logger.warn(warning);
                _fireStatusEvent(e);
            }
            return list;
        }
        private void _fireVarFoundEvent(LANVEMEXVarInfo vi)
        {
            var e = new PHXCADStatusEventArgs(PHXCADStatusEventType.VAR_FOUND);
            e.varName = vi.name;
            _fireStatusEvent(e);
        }
        // getValue

        public string getValue(string cadName)
        {
            try
            {
                // Unlike listVars and run, connection failures here are caught and wrapped as
                // well.
                _assureConnection();
                var e = new PHXCADStatusEventArgs(PHXCADStatusEventType.VALUE_GET);
                e.varName = cadName;
                _fireStatusEvent(e);
                return _cadTool.getValue(cadName);
            }
            catch (Exception ex)
            {
                PHXCADStrings pcs = new PHXCADStrings(this.toolName);
                string msg = Melnoro.Resources.PHXCADStrings.ERR_GET_VALUE;
                // The error text fills ERR_GET_VALUE's first %s and the variable name its second.
                msg = pcs.form(msg, ex.Message, cadName);
                if (_logger != null) _logger.error(msg);
                throw new Exception(msg);
            }
        }
        // setValue

        public void setValue(string cadName, string value)
        {
            try {
                _assureConnection();
                var e = new PHXCADStatusEventArgs(PHXCADStatusEventType.VALUE_SET);
                e.varName = cadName;
                e.varValue = value;
                _fireStatusEvent(e);
                _cadTool.setValue(cadName, value);
            } catch (Exception ex) {
                PHXCADStrings pcs = new PHXCADStrings(this.toolName);
                string msg = Melnoro.Resources.PHXCADStrings.ERR_SET_VALUE;
                // Placeholders are filled in order: error text, variable name, then the value
                // being written.
                msg = pcs.form(msg, ex.Message, cadName, value);
                if (_logger != null) 
                    _logger.error(msg);
                throw new Exception(msg);
            }
        }
        // run

        public void run()
        {
            // The order is fixed: ensure connection, before-run macro, REGENERATING, tool run,
            // REGENERATED, after-run macro. A failing before-run macro stops the run before any
            // regenerate event fires.
            _assureConnection();
            if (this.beforeRunMacro != "") {
                this.runMacro(this.beforeRunMacro);
            }
            _fireStatusEvent(PHXCADStatusEventType.REGENERATING);
            try {
                _cadTool.run();
            }
            catch (Exception ex) {
                // Only the tool's own run is wrapped with ERR_REGENERATE; macro failures surface
                // with runMacro's own message.
                _fireStatusEvent(PHXCADStatusEventType.REGENERATE_ERR);
                PHXCADStrings pcs = new PHXCADStrings(this.toolName);
                string msg = Melnoro.Resources.PHXCADStrings.ERR_REGENERATE;
                msg = pcs.form(msg) + ": " + ex.Message;
                if (_logger != null) 
                    _logger.error(msg);
                throw new Exception(msg);
            }
            _fireStatusEvent(PHXCADStatusEventType.REGENERATED);
            // A failure in the after-run macro is thrown after REGENERATED has already been
            // raised.
            if (this.afterRunMacro != "") {
                this.runMacro(this.afterRunMacro);
            }
        }
        // runMacro

        public void runMacro(string fullMacroName)
        {
            // Without macro support this throws before any RUN_MACRO event, with the macro name on
            // its own line of the message.
            if (!this.supportsMacros) {
                PHXCADStrings pcs = new PHXCADStrings(this.toolName);
                string reason = pcs.form(Melnoro.Resources.PHXCADStrings.ERR_MACRO_REASON);
                string msg = Melnoro.Resources.PHXCADStrings.ERR_MACRO + "\n" +
                        Melnoro.Resources.PHXCADStrings.MACRO + " " + fullMacroName + "\n" + reason;
                if (_logger != null) _logger.error(msg);
                throw new Exception(msg);
            }
            try {
                var e = new PHXCADStatusEventArgs(PHXCADStatusEventType.RUN_MACRO);
                e.macroName = fullMacroName;
                _fireStatusEvent(e);
                ((IPHXCADMacroSupport)_cadTool).runMacro(fullMacroName);
            }
            catch (Exception ex) {
                // RUN_MACRO_ERR carries no macro name; the name appears only in the thrown
                // message.
                _fireStatusEvent(PHXCADStatusEventType.RUN_MACRO_ERR);
                PHXCADStrings pcs = new PHXCADStrings(this.toolName);
                string msg = Melnoro.Resources.PHXCADStrings.ERR_RUN_MACRO;
                msg = pcs.form(msg, fullMacroName) + ": " + ex.Message;
                if (_logger != null)
                    _logger.error(msg);
                throw new Exception(msg);
            }
        }
        /// <summary>
        /// Properties over the public macro fields; an empty value means skip, and no name is
        /// checked here.
        /// </summary>
        public string openMacro
        {
            get {
                return _openMacro;
            }
            set {
                this._openMacro = value;
            }
        }
        public string closeMacro
        {
            get {
                return _closeMacro;
            }
            set {
                _closeMacro = value;
            }
        }
        public string beforeRunMacro
        {
            get {
                return _beforeRunMacro;
            }
            set {
                _beforeRunMacro = value;
            }
        }
        public string afterRunMacro
        {
            get {
                return _afterRunMacro;
            }
            set {
                _afterRunMacro = value;
            }
        }
    }
}

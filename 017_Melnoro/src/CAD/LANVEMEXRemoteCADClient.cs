/*
 * Stands in for a CAD tool on another machine, forwarding each IPHXCADTool call over a .NET
 * Remoting TCP channel to a remote IPHXRemoteCADTool. The first call that needs the service goes
 * through _checkConnection, which registers a channel, gets the proxy, has the server create the
 * CAD system with a remote copy of the settings, marks it connected and loads the configured file.
 * A heartbeat then pings the service each minute, and settings changes are pushed to it while it
 * is connected.
 */
using System;
using System.Reflection;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using System.Collections.Generic;
using System.Threading;
using System.ComponentModel;
using System.Net.Sockets;
using Melnoro.Util;
using Melnoro.PlugIn;
using Melnoro.Resources;

namespace Melnoro.CAD {
	/// <summary>
	/// Client-side implementation of remote CAD support
	/// </summary>
	public class LANVEMEXRemoteCADClient : IPHXCADTool {
		#region Interacting with Remote CAD instances

		private LANVEMEXRemoteHeartBeatThread _heartBeatThread = null;

		/// <summary>
		/// Pings the given proxy on a BackgroundWorker thread once a minute until stop is called or
		/// a ping throws.
		/// </summary>
		[Serializable]
		private class LANVEMEXRemoteHeartBeatThread {
			private IPHXRemoteCADTool _cadTool;
			private BackgroundWorker _heartBeat;
			private bool _keepAlive = true;

			/// <summary>
			/// The field takes the reference the caller's variable holds at this moment, so later
			/// changes to that variable, such as _cleanup setting it to null, do not reach the
			/// heartbeat.
			/// </summary>
			public LANVEMEXRemoteHeartBeatThread(ref IPHXRemoteCADTool cadTool) {
				_cadTool = cadTool;
			}

			public void start() {
				_heartBeat = new BackgroundWorker();
				_heartBeat.DoWork += new DoWorkEventHandler(_heartBeatDoWork);
				_heartBeat.RunWorkerAsync();
			}

			public void stop() {
				_keepAlive = false;
			}

			private void _heartBeatDoWork(object sender, DoWorkEventArgs e) {
				while(_keepAlive) {
					try {
						_cadTool.ping();
					} catch(Exception) {
						// Any failure ends the heartbeat for good; only a new connection starts
						// another one.
						break;
					}
					Thread.Sleep(TimeSpan.FromMinutes(1));
				}
			}
		}

		private void _createRemoteCADConnection() {
			// The static counter gives each channel its own name, such as lanvemex_remote_0 then
			// lanvemex_remote_1, because Remoting refuses to register two channels with the same
			// name.
			_channel = new TcpClientChannel("lanvemex_remote_" + _tcpName++, null);
			ChannelServices.RegisterChannel(_channel, false);
			IPHXRemoteCADTool cadService = (IPHXRemoteCADTool)Activator.GetObject(typeof(IPHXRemoteCADTool), "tcp://" + _settings.remoteServer + ":" + _settings.remotePort + "/PHXCADService");
			PHXCADPlugInSettings _clientSettings = _settings.cloneForRemote();
			try {
				cadService.create((int)_cadSystem, _clientSettings);
			} catch(Exception) {
				// The service is kept only once it is created, so the next call connects again.
				_cleanup();
				throw;
			}
			_cadService = cadService;
			_heartBeatThread = new LANVEMEXRemoteHeartBeatThread(ref _cadService);
			_heartBeatThread.start();
		}

		~LANVEMEXRemoteCADClient() {
			// The service or its proxy may be gone by now, and a finalizer must not throw.
			try {
				_cleanup();
			} catch(Exception) {
			}
		}

		/// <summary>
		/// Undoes what a connection set up; with _cadService null, the next call through
		/// _checkConnection connects again.
		/// </summary>
		private void _cleanup() {
			if(_channel != null) {
				ChannelServices.UnregisterChannel(_channel);
				_channel = null;
			}
			if(_cadService != null) {
				_cadService.connected = false;
				_cadService = null;
			}
		}

		#endregion

		#region IPHXCADTool interface

		/// <summary>
		/// Passed to the server as an int; CADSystem below names its values.
		/// </summary>
		private int _cadSystem = -1;
		private static int _tcpName = 0;
		private TcpClientChannel _channel;
		private IPHXRemoteCADTool _cadService;
		private PHXCADPlugInSettings _settings;

		public LANVEMEXRemoteCADClient(int cadSystem, PHXCADPlugInSettings settings) {
			AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(MyResolveEventHandler);

			_cadSystem = cadSystem;
			_settings = settings;
			_settings.LANVEMEXAnySettingsChangedEvent += new PHXCADPlugInSettings.LANVEMEXAnySettingsChangedHandler(_updateRemoteSettings);
		}

		private void _updateRemoteSettings() {
			try {
				// Only a live connection receives a fresh clone; a SocketException from a vanished
				// server is ignored so that editing settings does not fail.
				if(_cadService != null && _cadService.connected) {
					_cadService.settings = _settings.cloneForRemote();
				}
			} catch(SocketException) {
			}
		}

		public List<PHXCADVarInfo> listVars(PHXCADVarFoundEvent function) {
			// Ignore function, since variables will be sent all at once
			_checkConnection();
			return _cadService.listVars();
		}

		private void _checkConnection() {
			// Connects only on first use or after _cleanup; if connecting throws, nothing is kept
			// and the exception reaches the caller.
			if(_cadService == null) {
				_createRemoteCADConnection();
				if(!_cadService.connected) {
					_cadService.connected = true;
				}
				// Loads the file named in the settings into the new session when one is set.
				if(_settings.fileName != null) {
					string name = _settings.fileName;
					_cadService.loadFile(name);
				}
			}
		}

		public string getWarningMessage() {
			_checkConnection();
			return _cadService.getWarningMessage();
		}

		public void loadFile(string fileName) {
			_checkConnection();
			_cadService.loadFile(fileName);
		}

		public void closeFile() {
			_checkConnection();
			_cadService.closeFile();
		}

		public string getLoadedFile() {
			_checkConnection();
			return _cadService.getLoadedFile();
		}

		public bool connected {
			get {
				// Reading does not connect, so before the first call this reports false.
				if(_cadService == null) {
					return false;
				} else {
					return _cadService.connected;
				}
			}
			set {
				// Setting connects first, so even assigning false on an unconnected client opens a
				// connection.
				_checkConnection();
				try {
					_cadService.connected = value;
				} catch(Exception e) {
					// A server error whose message points to customErrors becomes a
					// LANVEMEXException with a localized title and a text naming the remote
					// server.
					if(e.Message.Contains("turn off customErrors")) {
						string startCADExceptionTitle = Resources.PHXCADStrings.ERR_START;
						string startCADExceptionText = Resources.PHXCADStrings.ERR_REMOTE_SERVICE;
						PHXCADStrings translator = new PHXCADStrings(toolName);
						startCADExceptionTitle = translator.form(startCADExceptionTitle);
						startCADExceptionText = translator.form(startCADExceptionText, _settings.remoteServer);
						throw new LANVEMEXException(startCADExceptionTitle, startCADExceptionText);
					} else {
						throw e;
					}
				}
			}
		}

		public PHXCADPlugInSettings settings {
			set {
				_checkConnection();
				// Only the remote copy changes; the local _settings, used by reconnects and change
				// pushes, stays the one given to the constructor.
				_cadService.settings = value.cloneForRemote();
			}
		}

		public void run() {
			_checkConnection();
			_cadService.run();
		}

		public string getValue(string cadName) {
			_checkConnection();
			return _cadService.getValue(cadName);
		}
		public void setValue(string cadName, string value) {
			_checkConnection();
			_cadService.setValue(cadName, value);
		}

		private string _toolName = null;
		public string toolName {
			get {
				_checkConnection();
				// Fetched from the server once, then served from this cache.
				if(_toolName == null) {
					_toolName = _cadService.toolName;
				}
				return _toolName;
			}
		}

		public string toolFileFilter {
			get {
				_checkConnection();
				return _cadService.toolFileFilter;
			}
		}

		public string companyName {
			get {
				_checkConnection();
				return _cadService.companyName;
			}
		}

		#endregion

		#region CADSystem Enum

		public enum CADSystem {
			CATIA = 0,
			NX,
			PROE,
			GEODUCK
		}

		#endregion CADSystem Enum

		#region Version compatibility

		static LANVEMEXRemoteCADClient() {
			/*
			 * Assembly name isn't the same as namespace, so a local assembly resolve function to properly resolve cross version/platform communication
			 */
		}

		private static Assembly MyResolveEventHandler(object sender, ResolveEventArgs args) {
			Assembly myAssembly = null;
			//the only dll we care about
			string last = "melnoro";
			// Any requested assembly whose name contains the text melnoro is loaded as melnoro.dll
			// from the plug-in assembly folder; every other request returns null and is left to
			// other handlers.
			if(args.Name.IndexOf(last) != -1) {
				string dllName = last + ".dll";
				myAssembly = Assembly.UnsafeLoadFrom(LANVEMEXPlugInUtilities.getAssemblyPath() + @"\" + dllName);
			}
			return myAssembly;
		}

		#endregion
	}
}

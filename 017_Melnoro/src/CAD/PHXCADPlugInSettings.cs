/*
 * Holds a CAD plug-in's settings, writes them to and reads them from XML, and makes copies to send
 * to a remote CAD server. Values behind properties raise change events when set: license release
 * and restart raise the restart event, the remote server, port and use flag raise the remote event
 * only when their value actually changes, and every one of them raises the any-change event that
 * the remote client listens to. Public fields change without any event. getFileName turns the
 * output modes into a path for a result file.
 */
using System;
using System.IO;
using System.Xml;
using Melnoro.Util;
using Melnoro.PlugIn;

namespace Melnoro.CAD {
	/// <summary>
	/// Serializable so a copy can travel to the remote server; the copies made by cloneForRemote
	/// carry no event subscribers.
	/// </summary>
	[Serializable]
	public class PHXCADPlugInSettings : LANVEMEXPlugInSettingsBase, IPHXPlugInSettings {
		/// <summary>
		/// In getFileName, CAD puts output beside the CAD file and USER puts it in
		/// userOutputFolder.
		/// </summary>
		public enum OutputFileMode {
			CAD = 0,
			USER
		}

		/// <summary>
		/// In getFileName, OVERWRITE reuses one name built from the CAD file's name, while NONE and
		/// ACCUMULATE both ask for a new temporary name.
		/// </summary>
		public enum OutputWriteMode {
			NONE = 0,
			OVERWRITE,
			ACCUMULATE
		}

		/// <summary>
		/// Plain fields: assigning them raises no event, so listeners such as the remote client are
		/// not told.
		/// </summary>
		public string fileName;
		public bool visibleAtStart;
		public OutputFileMode outputFileMode;
		public OutputWriteMode outputWriteMode;

		private bool _useRemote = false;

		public delegate void LANVEMEXRestartSettingsChangedHandler();

		public event LANVEMEXRestartSettingsChangedHandler LANVEMEXRestartSettingsChangedEvent;

		public delegate void LANVEMEXRemoteSettingsChangedHandler();

		public event LANVEMEXRemoteSettingsChangedHandler LANVEMEXRemoteSettingsChangedEvent;

		public delegate void LANVEMEXAnySettingsChangedHandler();

		public event LANVEMEXAnySettingsChangedHandler LANVEMEXAnySettingsChangedEvent;

		public string openMacro = "";
		public string closeMacro = "";
		public string afterRunMacro = "";
		public string beforeRunMacro = "";

		public string startCmd = "";

		public string userOutputFolder = "";

		private const string XML_FILENAME_NODE = "Filename";
		private const string XML_LIC_RELEASE_NODE = "LicenseRelease";
		private const string XML_RESTART_NODE = "Restart";
		private const string XML_OPEN_MACRO_NODE = "OpenMacro";
		private const string XML_CLOSE_MACRO_NODE = "CloseMacro";
		private const string XML_AFTER_RUN_MACRO_NODE = "AfterRunMacro";
		private const string XML_BEFORE_RUN_MACRO_NODE = "BeforeRunMacro";
		private const string XML_REMOTE_SERVER_NODE = "RemoteServer";
		private const string XML_REMOTE_PORT_NODE = "RemotePort";
		private const string XML_USE_REMOTE_NODE = "UseRemote";
		private const string XML_START_CMD_NODE = "StartCmd";
		private const string XML_VISIBLE_AT_START_NODE = "VisibleAtStart";
		private const string XML_OUTPUT_FILE_MODE_NODE = "OutputFileMode";
		private const string XML_OUTPUT_WRITE_MODE_NODE = "WriteFileMode";
		private const string XML_USER_FOLDER_NODE = "UserOutputFolder";

		public PHXCADPlugInSettings(string name, LANVEMEXVersion v)
			: base(name, v) {
		}

		/// <summary>
		/// Raises the remote event, then the any-change event, and only when the value differs.
		/// </summary>
		public bool useRemote {
			get { return _useRemote; }
			set {
				bool oldUseRemote = _useRemote;
				_useRemote = value;
				if(oldUseRemote != _useRemote) {
					_postRemoteSettingsChangedEvent();
					_postAnySettingsChangedEvent();
				}
			}
		}

		private string _remoteServer = "localhost";

		public string remoteServer {
			get { return _remoteServer; }
			set {
				string oldServer = _remoteServer;
				_remoteServer = value;
				if(oldServer != _remoteServer) {
					_postRemoteSettingsChangedEvent();
					_postAnySettingsChangedEvent();
				}
			}
		}

		/// <summary>
		/// Default port for the remote CAD service.
		/// </summary>
		private int _remotePort = 5814;

		public int remotePort {
			get { return _remotePort; }
			set {
				int oldServer = _remotePort;
				_remotePort = value;
				if(oldServer != _remotePort) {
					_postRemoteSettingsChangedEvent();
					_postAnySettingsChangedEvent();
				}
			}
		}

		/// <summary>
		/// Text form used in XML; unrecognized text sets CAD, and the setter raises the any-change
		/// event even when the mode stays the same.
		/// </summary>
		public string outputFileModeStr {
			get {
				switch(outputFileMode) {
				case OutputFileMode.CAD: return "cad";
				case OutputFileMode.USER: return "user";
				default: return "unknown";
				}
			}
			set {
				switch(value) {
				case "cad": this.outputFileMode = OutputFileMode.CAD; break;
				case "user": this.outputFileMode = OutputFileMode.USER; break;
				default: this.outputFileMode = OutputFileMode.CAD; break;
				}
				_postAnySettingsChangedEvent();
			}
		}

		/// <summary>
		/// Same pattern as outputFileModeStr, with NONE as the fallback for unrecognized text.
		/// </summary>
		public string outputWriteModeStr {
			get {
				switch(outputWriteMode) {
				case OutputWriteMode.NONE: return "none";
				case OutputWriteMode.ACCUMULATE: return "accumulate";
				case OutputWriteMode.OVERWRITE: return "overwrite";
				default: return "unknown";
				}
			}
			set {
				switch(value) {
				case "none":
					this.outputWriteMode = OutputWriteMode.NONE; break;
				case "accumulate":
					this.outputWriteMode = OutputWriteMode.ACCUMULATE; break;
				case "overwrite":
					this.outputWriteMode = OutputWriteMode.OVERWRITE; break;
				default:
					this.outputWriteMode = OutputWriteMode.NONE; break;
				}
				_postAnySettingsChangedEvent();
			}
		}

		private void _postRestartSettingsChangedEvent() {
			// An event with no subscribers is null, so each poster checks before invoking.
			if(LANVEMEXRestartSettingsChangedEvent != null) {
				LANVEMEXRestartSettingsChangedEvent();
			}
		}

		private void _postRemoteSettingsChangedEvent() {
			if(LANVEMEXRemoteSettingsChangedEvent != null) {
				LANVEMEXRemoteSettingsChangedEvent();
			}
		}

		private void _postAnySettingsChangedEvent() {
			if(LANVEMEXAnySettingsChangedEvent != null) {
				LANVEMEXAnySettingsChangedEvent();
			}
		}

		private int _licRelease = -1;

		/// <summary>
		/// rank of LANVEMEX license to check out
		/// </summary>
		public int licRelease {
			get { return _licRelease; }
			set {
				// Unlike the remote properties, this raises both events on every assignment, even
				// of the same value.
				_licRelease = value;
				_postRestartSettingsChangedEvent();
				_postAnySettingsChangedEvent();
			}
		}

		private int _restart = -1;

		/// <summary>
		/// Interval at which to stop and restart the link with database
		/// </summary>
		public int restart {
			get { return _restart; }
			set {
				_restart = value;
				_postRestartSettingsChangedEvent();
				_postAnySettingsChangedEvent();
			}
		}

		/// <summary>
		/// Determine output filename based on fileName and outputMode
		/// </summary>
		/// <param name="extension">File extension to use for new file</param>
		/// <returns>Full path to new output filename</returns>
		public string getFileName(string extension) {
			// Example: fileName C:\parts\bracket.prt in CAD mode with OVERWRITE and extension stl
			// gives C:\parts\bracket.stl; the extension is passed without its dot.
			string directory = null;

			// Determine output filename
			switch(outputFileMode) {
			case OutputFileMode.CAD:
				// In CAD mode the folder comes from fileName, so fileName must be set for a usable
				// path; the temp-path default is reached only by a mode value outside the enum.
				directory = Path.GetDirectoryName(fileName);
				break;
			case OutputFileMode.USER:
				directory = userOutputFolder;
				break;
			default:
				directory = Path.GetTempPath();
				break;
			}

			switch(outputWriteMode) {
			case OutputWriteMode.NONE:
				// A new name from createTempFileName in the chosen folder, with prefix
				// lanvemex_cad and the dotted extension.
				return LANVEMEXPlugInUtilities.createTempFileName(new DirectoryInfo(directory), "lanvemex_cad", "." + extension).FullName;
			case OutputWriteMode.OVERWRITE:
				// Joined with a backslash, so the same path comes back on every call for a given
				// fileName and extension.
				return directory + @"\" + Path.GetFileNameWithoutExtension(fileName) + "." + extension;
			case OutputWriteMode.ACCUMULATE:
				return LANVEMEXPlugInUtilities.createTempFileName(new DirectoryInfo(directory), "lanvemex_cad", "." + extension).FullName;
			default:
				return LANVEMEXPlugInUtilities.createTempFileName(new DirectoryInfo(directory), "lanvemex_cad", "." + extension).FullName;
			}
		}

		/// <summary>
		/// Serialize plugin settings to XML
		/// </summary>
		/// <param name="parent">Parent xml node</param>
		public override void toXML(XmlElement parent) {
			// Writes one child node per setting, with booleans as true or false, numbers as
			// decimal text and the modes through their text properties.
			PHXXMLElement root = new PHXXMLElement(parent);
			root.createNode(XML_FILENAME_NODE, fileName);
			root.createNode(XML_LIC_RELEASE_NODE, licRelease.ToString());
			root.createNode(XML_RESTART_NODE, restart.ToString());
			root.createNode(XML_OPEN_MACRO_NODE, openMacro);
			root.createNode(XML_CLOSE_MACRO_NODE, closeMacro);
			root.createNode(XML_AFTER_RUN_MACRO_NODE, afterRunMacro);
			root.createNode(XML_BEFORE_RUN_MACRO_NODE, beforeRunMacro);
			root.createNode(XML_REMOTE_SERVER_NODE, remoteServer);
			root.createNode(XML_REMOTE_PORT_NODE, remotePort.ToString());
			root.createNode(XML_USE_REMOTE_NODE, (useRemote ? "true" : "false"));
			root.createNode(XML_START_CMD_NODE, startCmd);
			root.createNode(XML_VISIBLE_AT_START_NODE, (visibleAtStart ? "true" : "false"));
			root.createNode(XML_OUTPUT_FILE_MODE_NODE, outputFileModeStr);
			root.createNode(XML_OUTPUT_WRITE_MODE_NODE, outputWriteModeStr);
			root.createNode(XML_USER_FOLDER_NODE, userOutputFolder);
		}

		/// <summary>
		/// Deserialize plugin settings from XML
		/// </summary>
		/// <param name="parent">Parent xml node</param>
		public override void fromXML(XmlElement parent) {
			PHXXMLElement root = new PHXXMLElement(parent);
			// Collected here and applied once after the loop, so a missing UseRemote node leaves
			// it false; the local name hides the property, hence this.useRemote below.
			bool useRemote = false;
			foreach(PHXXMLElement node in root.elements) {
				if(node.name == XML_FILENAME_NODE) {
					fileName = node.text;
				} else if(node.name == XML_LIC_RELEASE_NODE) {
					// Assigning through properties raises their change events while loading.
					licRelease = node.intVal;
				} else if(node.name == XML_RESTART_NODE) {
					restart = node.intVal;
				} else if(node.name == XML_OPEN_MACRO_NODE) {
					openMacro = node.text;
				} else if(node.name == XML_CLOSE_MACRO_NODE) {
					closeMacro = node.text;
				} else if(node.name == XML_AFTER_RUN_MACRO_NODE) {
					afterRunMacro = node.text;
				} else if(node.name == XML_BEFORE_RUN_MACRO_NODE) {
					beforeRunMacro = node.text;
				} else if(node.name == XML_REMOTE_SERVER_NODE) {
					remoteServer = node.text;
				} else if(node.name == XML_REMOTE_PORT_NODE) {
					remotePort = node.intVal;
				} else if(node.name == XML_USE_REMOTE_NODE) {
					// Only the exact text true counts as true.
					useRemote = node.text == "true";
				} else if(node.name == XML_START_CMD_NODE) {
					startCmd = node.text;
				} else if(node.name == XML_VISIBLE_AT_START_NODE) {
					visibleAtStart = node.text == "true";
				} else if(node.name == XML_OUTPUT_FILE_MODE_NODE) {
					outputFileModeStr = node.text;
				} else if(node.name == XML_OUTPUT_WRITE_MODE_NODE) {
					outputWriteModeStr = node.text;
				} else if(node.name == XML_USER_FOLDER_NODE) {
					userOutputFolder = node.text;
				}
			}
			this.useRemote = useRemote;
		}

		/// <summary>
		/// Clone the current settings for use by a remote CAD server
		/// </summary>
		/// <returns>Clone</returns>
		public PHXCADPlugInSettings cloneForRemote() {
			// Built with the same name and version the base class holds; handlers on this object
			// are not carried over.
			PHXCADPlugInSettings clone = new PHXCADPlugInSettings(_wrappedApp, _version);

			// Properties...
			clone.fileName = fileName;
			clone.openMacro = openMacro;
			clone.closeMacro = closeMacro;
			clone.afterRunMacro = afterRunMacro;
			clone.beforeRunMacro = beforeRunMacro;
			clone.startCmd = startCmd;
			// Hidden on the remote side whatever the local value.
			clone.visibleAtStart = false;
			clone.outputFileMode = outputFileMode;
			clone.outputWriteMode = outputWriteMode;
			clone.userOutputFolder = userOutputFolder;

			// Fields...
			clone._licRelease = _licRelease;
			clone._restart = _restart;
			clone._useRemote = _useRemote;
			clone._remoteServer = _remoteServer;
			clone._remotePort = _remotePort;

			return clone;
		}
	}
}

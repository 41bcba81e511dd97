using System;
using System.Xml;

namespace Melnoro.PlugIn {
	/// <summary>
	/// Settings every plug-in keeps: the name of the application it wraps and its version. The
	/// plug-in's own settings are written to and read from XML by the subclass.
	/// </summary>
	[Serializable]
	public abstract class LANVEMEXPlugInSettingsBase {
		protected string _wrappedApp;
		protected LANVEMEXVersion _version;

		protected LANVEMEXPlugInSettingsBase(string wrappedApp, LANVEMEXVersion version) {
			_wrappedApp = wrappedApp;
			_version = version;
		}

		public LANVEMEXVersion version {
			get { return _version; }
		}

		public string plugInName {
			get { return _wrappedApp; }
		}

		public abstract void toXML(XmlElement parent);
		public abstract void fromXML(XmlElement parent);
	}
}

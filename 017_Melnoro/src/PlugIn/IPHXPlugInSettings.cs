/*
 * Settings that report plug-in name and version and round-trip through XML.
 */
using System.Xml;

namespace Melnoro.PlugIn {
	public interface IPHXPlugInSettings {
		LANVEMEXVersion version { get; }

		string plugInName { get; }

		void toXML(XmlElement parent);
		void fromXML(XmlElement parent);
	}
}

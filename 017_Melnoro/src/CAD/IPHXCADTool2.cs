/*
 * Extends the CAD tool contract with a read-only text about the tool.
 */
using Melnoro.PlugIn;

namespace Melnoro.CAD {
	public interface IPHXCADTool2 : IPHXCADTool {
		string toolAboutInfo { get; }
	}
}

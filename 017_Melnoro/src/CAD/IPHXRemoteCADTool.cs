using System.Collections.Generic;
using Melnoro.PlugIn;

namespace Melnoro.CAD {
	/// <summary>
	/// Interface for remote CAD tool
	/// </summary>
	public interface IPHXRemoteCADTool : IPHXCADTool {
		void create(int cadSystem, PHXCADPlugInSettings settings);
		void ping();
		List<PHXCADVarInfo> listVars();
	}
}

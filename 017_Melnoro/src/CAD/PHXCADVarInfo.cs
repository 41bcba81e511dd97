using System;
using Melnoro.PlugIn;

namespace Melnoro.CAD {
	/// <summary>A variable found in a CAD file; userVar marks one the user made in the file.</summary>
	[Serializable]
	public class PHXCADVarInfo : LANVEMEXVarInfo {
		public bool userVar;

		public PHXCADVarInfo(string name, LANVEMEXState state) : base(name, state) {
		}
	}

	/// <summary>A CAD tool whose use needs a licence checked out from the host.</summary>
	public interface IPHXLicensedTool {
	}

	/// <summary>A CAD tool that tells user-made variables apart from the others.</summary>
	public interface IPHXCADUserVarSupport {
	}

	/// <summary>Output write modes by their plug-in names: temporary files are those of NONE.</summary>
	public static class LANVEMEXOutputWriteMode {
		public const PHXCADPlugInSettings.OutputWriteMode TEMPORARY = PHXCADPlugInSettings.OutputWriteMode.NONE;
	}

	/// <summary>Turns CAD names into valid variable names.</summary>
	public class LANVEMEXNames {
		public LANVEMEXNames(System.Reflection.Assembly toolAssembly) {
		}

		public string replace(string name) {
			return PHXMCUtil.mcName(name);
		}
	}
}

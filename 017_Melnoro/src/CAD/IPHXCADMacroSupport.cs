using Melnoro.Util;

namespace Melnoro.CAD {
	/// <summary>
	/// Interface for tools that have macro support
	/// </summary>
	public interface IPHXCADMacroSupport {
		/// <summary>
		/// Run named macro
		/// </summary>
		/// <param name="name">File name of macro to run</param>
		void runMacro(string name);

		/// <summary>
		/// The file filter for macros supported by this tool
		/// </summary>
		LANVEMEXFileFilter macroFileFilter { get; }
	}
}

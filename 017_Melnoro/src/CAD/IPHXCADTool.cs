using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using Melnoro.PlugIn;

namespace Melnoro.CAD {
	/// <summary>
	/// Interface for CAD tools
	/// </summary>
	[ComVisible(false)]
	public interface IPHXCADTool : IPHXTool {
		/// <summary>
		/// List all variables found in the current CAD file
		/// </summary>
		/// <param name="func">Optional callback function to execute when a variable is found</param>
		/// <returns>List of names of all variables found, empty if no variables exist or no file loaded</returns>
		List<PHXCADVarInfo> listVars(PHXCADVarFoundEvent func);

		/// <summary>
		/// Load the specified CAD file (.CATPart, .prt, etc.)
		/// </summary>
		/// <param name="name">Absolute path to file to load</param>
		void loadFile(String name);

		/// <summary>
		/// Close the currently loaded file
		/// </summary>
		void closeFile();

		/// <summary>
		/// Get the currently loaded file
		/// </summary>
		string getLoadedFile();

		/// <summary>
		/// Regenerate CAD part/assembly
		/// </summary>
		void run();

		/// <summary>
		/// Get value of the variable with given variable name from the current CAD file
		/// </summary>
		/// <param name="cadName">CAD name of the variable</param>
		/// <returns>String value of the variable, empty string if no variable of that name exists</returns>
		String getValue(String cadName);

		/// <summary>
		/// Set value of the variable with given variable name in the current CAD file
		/// </summary>
		/// <param name="cadName">CAD name of the variable</param>
		/// <param name="value">Value to set it to</param>
		void setValue(String cadName, String value);

		/// <summary>
		/// Contains warning message set by a tool to be fetched by the caller
		/// </summary>
		string getWarningMessage();

		/// <summary>
		/// Connected property
		/// </summary>
		bool connected { get; set; }

		/// <summary>
		/// Tool configuration settings
		/// </summary>
		PHXCADPlugInSettings settings { set; }
	}
}

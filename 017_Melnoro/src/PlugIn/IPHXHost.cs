using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using System.Windows.Forms;
using Melnoro.Util;

namespace Melnoro.PlugIn {
	/// <summary>
	/// Interface for plugin hosts
	/// </summary>
	[ComVisible(false)]
	public interface IPHXHost : IDisposable {
		/// <summary>
		/// Get value of variable with given name
		/// </summary>
		/// <param name="name">Variable name</param>
		/// <returns>value as an object of appropriate type, null if not found in map</returns>
		object getValue(string name);

		/// <summary>
		/// Set value of variable v
		/// </summary>
		/// <param name="v">Variable</param>
		void setValue(LANVEMEXVarInfo v, object value);

		/// <summary>
		/// Check whether variable specified by given name has changed
		/// since the last time it was read via getValue by opening it in a database or setting via setValue
		/// </summary>
		/// <param name="name">Variable name</param>
		/// <returns>true if variable has changed, false if not or not found</returns>
		bool hasChanged(string name);

		void clearHasChanged(string name);

		/// <summary>
		/// Implementation of the native IPHXCompHost interface
		/// </summary>
		object nativeHost { get; }

		/// <summary>
		/// Get the list of variables from the host
		/// </summary>
		List<LANVEMEXVarInfo> vars { get; set; }

		/// <summary>
		/// Given an input variable/output variable, and userdata, restore all fields in the variable.
		/// </summary>
		/// <param name="isInput">True if pushing input variables</param>
		/// <param name="name">Name of the variable</param>
		/// <param name="userData">Custom user string</param>
		LANVEMEXVarInfo restoreVar(string name, bool isInput, string userData);

		/// <summary>
		/// Force a refresh of the variables
		/// </summary>
		void updateVars();

		/// <summary>
		/// Set associated file
		/// </summary>
		void setAssociatedFile(string associatedFile);

		/// <summary>
		/// Get associated file
		/// </summary>
		/// <returns>Associated file</returns>
		string getAssociatedFile();

		/// <summary>
		/// Get the window handle for the main window
		/// </summary>
		IntPtr hWnd { get; }

		/// <summary>
		/// Get the window for the main window
		/// </summary>
		IWin32Window Window { get; }

		string getRootName();
	}
}

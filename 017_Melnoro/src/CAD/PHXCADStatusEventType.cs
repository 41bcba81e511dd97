/*
 * Names the status events a CAD tool reports, grouped by connection, closing, file loading, value
 * access, regeneration, variable listing and macros, and declares the status and found-variable
 * delegates.
 */
using Melnoro.PlugIn;
using Melnoro.Util;

namespace Melnoro.CAD {
	public enum PHXCADStatusEventType {
		CONNECTING,
		CONNECTED,
		CONNECT_ERR,

		CLOSING,
		CLOSED,

		FILE_LOADING,
		FILE_LOADED,
		FILE_LOAD_ERR,

		VALUE_SET,
		VALUE_GET,

		REGENERATING,
		REGENERATED,
		REGENERATE_ERR,

		VARS_LISTING,
		VARS_LISTED,
		VARS_LISTED_WARNING,
		VARS_LIST_ERR,

		VAR_FOUND,

		RUN_MACRO,
		RUN_MACRO_ERR
	}

	public delegate void PHXCADStatusHandler(object sender, PHXCADStatusEventArgs e);
	public delegate void PHXCADVarFoundEvent(PHXCADVarInfo vi);
}

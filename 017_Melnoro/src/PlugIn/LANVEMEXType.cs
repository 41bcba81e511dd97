using System;

namespace Melnoro.PlugIn {
	public enum LANVEMEXType {
		DOUBLE,
		INT,
		STRING,
		BOOLEAN,
		FILE, //String, but needs to be operated upon w/file dialogs
		DOUBLE_ARRAY,
		INT_ARRAY,
		STRING_ARRAY,
		BOOLEAN_ARRAY,
		FILE_ARRAY, //String array, but needs to be operate upon w/file dialogs
		NONE, //Groups won't have types
		INTEGER = INT
	}
}

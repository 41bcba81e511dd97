using System;

namespace Melnoro.PlugIn {
	public enum LANVEMEXVarInfoAction {
		ADD,
		DELETE,
		CHANGE,
		SELECTED
	}

	public enum LANVEMEXVarInfoItem {
		NAME,
		TYPE,
		STATE,
		DESCRIPTION,
		UNITS,
		LOWER_BOUND,
		UPPER_BOUND,
		ENUM_VALUES,
		ENUM_ALIASES,
		FORMAT,
		USERDATA,
		NONE //Not related to a single item (won't be used as an Action, only as an Item)
	}

	public delegate void VarInfoEventHandler(object sender, LANVEMEXVarInfoEventArgs e);
}

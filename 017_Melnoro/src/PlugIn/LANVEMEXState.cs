/*
 * Three states, INPUT, OUTPUT and GROUP, numbered 0 to 2 by default.
 */
namespace Melnoro.PlugIn {
	public enum LANVEMEXState {
		INPUT,
		OUTPUT,
		GROUP
	}
}

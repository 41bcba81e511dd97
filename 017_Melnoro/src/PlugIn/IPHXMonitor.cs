using System.Windows.Forms;
using Melnoro.Util;

namespace Melnoro.PlugIn {
	/// <summary>
	/// Interface for Monitors
	/// </summary>
	public interface IPHXMonitor {
		string name { get; }
		string description { get; }
	}
}

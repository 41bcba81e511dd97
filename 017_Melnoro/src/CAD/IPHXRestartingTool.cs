using Melnoro.PlugIn;

namespace Melnoro.CAD {
	/// <summary>
	/// Interface for tools that have a connection or some other resource that can become corrupted and need cleaning up.
	/// </summary>
	public interface IPHXRestartingTool : IPHXTool {
		/// <summary>
		/// Notification that the plugin has been restarted.  Set this value appropriately, don't set it twice
		/// in a row (true/true, false/false)
		/// </summary>
		bool restarted { get; set; }
	}
}

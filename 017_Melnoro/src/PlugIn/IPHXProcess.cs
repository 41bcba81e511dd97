namespace Melnoro.PlugIn {
	/// <summary>
	/// Interface for processes (these have monitors, respond to halt)
	/// </summary>
	public interface IPHXProcess {
		/// <summary>
		/// Stop the underlying plug-in run.
		/// </summary>
		void halt();
		void waitForCompletion();
	}
}

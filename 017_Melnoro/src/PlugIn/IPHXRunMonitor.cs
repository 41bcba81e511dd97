namespace Melnoro.PlugIn {
	/// <summary>
	/// Interface for run monitors
	/// </summary>
	public interface IPHXRunMonitor {
		IPHXProcess[] processes { get; }
		IPHXMonitor[] monitors { get; }

		string getStatus();
		double getPercentCompleted();

		/// <summary>
		/// Convenience function for stopping execution of all processes
		/// </summary>
		void halt();

		void waitForCompletion();
	}
}

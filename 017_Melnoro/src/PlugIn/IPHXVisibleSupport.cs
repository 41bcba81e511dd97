namespace Melnoro.PlugIn {
	/// <summary>
	/// Interface for visibility support
	/// </summary>
	public interface IPHXVisibleSupport {
		/// <summary>
		/// Visibility for this tool
		/// </summary>
		bool visible { get; set; }

		/// <summary>
		/// Visibility of the tool after the tool is first launched (prior to the first call of <see cref="visible"/>)
		/// </summary>
		bool visibleAtStart { get; set; }
	}
}

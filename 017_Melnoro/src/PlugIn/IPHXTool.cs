using Melnoro.Resources;

namespace Melnoro.PlugIn {
	/// <summary>
	/// Interface for tools
	/// </summary>
	public interface IPHXTool {
		/// <summary>
		/// Name of the tool
		/// </summary>
		string toolName { get; }

		/// <summary>
		/// File filter used when choosing file to open; set to null, empty string, or throw exception to
		/// disable opening a file from within the tool
		/// </summary>
		string toolFileFilter { get; }

		/// <summary>
		/// Company who created the tool
		/// </summary>
		string companyName { get; }
	}
}

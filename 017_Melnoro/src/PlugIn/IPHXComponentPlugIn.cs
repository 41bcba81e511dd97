using System.Windows.Forms;
using Melnoro.Util;

namespace Melnoro.PlugIn {
	/// <summary>
	/// Interface for component plugins
	/// </summary>
	public interface IPHXComponentPlugIn {
		void construct(IPHXHost host);
		void show();

		void fromString(string setup);
		string toString();

		IPHXRunMonitor run();

		void end();
	}
}

using System.Windows.Forms;

namespace Melnoro.CAD {
	/// <summary>
	/// Interface for threaded proxy objects
	/// </summary>
	public interface IPHXThreadedProxy {
		/// <summary>
		/// An object that implements ISynchronizeInvoke (usually a control), or null for default
		/// implementation.
		/// </summary>
		Control invocationTarget { set; }
	}
}

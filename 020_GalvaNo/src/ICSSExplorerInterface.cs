using System;
using System.Runtime.InteropServices;

namespace GalvaNo
{
	/// <summary>
	/// What the native client calls on MasterControl, which has no class interface of its own.
	/// </summary>
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface ICSSExplorerInterface
	{
		void SetAdapterDllPtr(IntPtr adapterDllPtr);
		void SetResourceDllPtr(IntPtr resourceDllPtr);
		void SetStartingControl(string controlName);
		void AddCOTreeIcon(string defName, IntPtr hBitmap);
		void SetAllowDBConnections(bool allow);
		void SetProjectState(string projectStateString);
		void SetProductName(string productName);
		void SetProductVersion(string productVersion);
		void EnterKeyPressed();
		void EscKeyPressed();
	}
}

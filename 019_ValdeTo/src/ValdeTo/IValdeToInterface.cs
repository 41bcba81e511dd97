/*
 * A COM dual interface lets a host pass native library pointers, forward Enter presses, reset with
 * a data-set path, and close databases.
 */
using System;
using System.Runtime.InteropServices;

namespace ValdeTo
{
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IValdeToInterface
	{
		void SetAdapterDllPtr(IntPtr adapterDllPtr);
		void SetResourceDllPtr(IntPtr resourceDllPtr);
		void EnterKeyPressed();

		void SetDefaultValues(string findingDataSetDBFilePath, string findingDataSetSearchString);

        void DisconnectAllDatabases();
	}
}

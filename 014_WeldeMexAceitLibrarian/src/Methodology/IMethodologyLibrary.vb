' Declares the COM view of a methodology library: its libraries and whether it has been modified.
Imports System.Runtime.InteropServices

Namespace Methodology
<ComVisible(True)> <Guid("BF30D03F-FA77-4853-92FE-05C1E9BCABF7")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IMethodologyLibrary

	ReadOnly Property Libraries As LibraryCollection
	
	ReadOnly Property IsModified As Boolean
	
End Interface
End Namespace

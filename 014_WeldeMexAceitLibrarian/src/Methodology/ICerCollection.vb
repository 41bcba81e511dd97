' Declares a COM dual interface that exposes only the count of a cer collection.
Imports System.Runtime.InteropServices

Namespace Methodology
<ComVisible(True)> <Guid("E2A57E33-581A-4880-9497-45350B787F43")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface ICerCollection
		
	ReadOnly Property Count() As Integer
	
End Interface
End Namespace

' Declares COM access to expansion sets through a default property keyed by a string Id.
Imports System.Runtime.InteropServices

Namespace Wbs
<ComVisible(True)> <Guid("2D41C5B3-1B9E-4833-B70F-CEAD236A4C30")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IExpansionSetCollection
	
	Default Property Item(ByVal Id as String) As ExpansionSet

End Interface
End Namespace

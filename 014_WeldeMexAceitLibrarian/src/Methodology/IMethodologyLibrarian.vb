' Declares the COM entry point for methodology data: one function that takes a libraries provider,
' a depth and an ancestor-search flag and returns a LibraryCollection.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Librarian.Aceit

Namespace Methodology
<ComVisible(True)> <Guid("AAC08786-6FF5-48D9-BE5F-EB50813E31D9")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IMethodologyLibrarian
	Function GetLibraries(ByVal LibrariesProvider as ILibrariesProvider, _
	  ByVal ToDepth as Integer, ByVal SearchAncestors as Boolean) As LibraryCollection
End Interface
End Namespace

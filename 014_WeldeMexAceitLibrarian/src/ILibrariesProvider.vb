Imports System.Runtime.InteropServices

''' <summary>
''' Anything that hands out a list of libraries to search: the librarian, a library or a library collection.
''' </summary>
<ComVisible(True)>
Public Interface ILibrariesProvider
	ReadOnly Property Libraries() As LibraryCollection
End Interface

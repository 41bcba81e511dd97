' Declares a COM-visible named library that has an owner, nested child libraries, one Definition,
' and read-only system and modified flags.
Imports System.Runtime.InteropServices
Imports ADODB

''' <summary>
''' Represents a <see cref="Library">Library</see>.
''' </summary>
<Guid("8DF634BE-E14A-41FC-8552-EFDDAE020B51"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface ILibrary

	Property Name() As String
	''' <summary>
	''' Owner is typed as Object, so callers must cast it.
	''' </summary>
	ReadOnly Property Owner() As Object
	ReadOnly Property Libraries() As LibraryCollection
	ReadOnly Property Definition() As Definition
	ReadOnly Property IsSystem() As Boolean
	ReadOnly Property IsModified() As Boolean

End Interface

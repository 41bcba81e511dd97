' Declares the COM view of an expansion set: a settable Id, its expansions and a modified flag.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Librarian.Aceit

Namespace Wbs
<ComVisible(True)> <Guid("7C9DEB3B-A981-4FD9-81E6-358030374B2C")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IExpansionSet
	
  Property Id() As String
  
  ReadOnly Property Expansions() As ExpansionCollection
	  
	ReadOnly Property IsModified() As Boolean
	
End Interface
End Namespace

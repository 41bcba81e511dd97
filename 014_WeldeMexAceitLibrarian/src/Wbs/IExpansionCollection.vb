' Declares read-only COM access to expansions, by integer index, together with their count.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Librarian.Aceit

Namespace Wbs
<ComVisible(True)> <Guid("9640A658-45FC-44CE-B528-1808EDC706F7")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IExpansionCollection
	
	Default ReadOnly Property Item(ByVal Index as Integer) As Expansion
  
  ReadOnly Property Count() As integer
	
End Interface
End Namespace

' Declares read-only COM access to phases. Each phase description is looked up by its code string,
' and GetCodes lists the codes. Count gives how many phases there are.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Librarian.Aceit

Namespace Wbs
<ComVisible(True)> <Guid("5306CDB1-CF75-4439-B151-27A59E248234")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IPhaseCollection
	
	ReadOnly Property Count() As Integer
	
	Default ReadOnly Property Description(ByVal Code As String) As String

	Function GetCodes() As System.Collections.IList
  
End Interface
End Namespace

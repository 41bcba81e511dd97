' Declares read-only COM access to subjects. Each subject description is looked up by its keyword
' string, and GetKeywords lists the keywords. Count gives how many subjects there are.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Librarian.Aceit

Namespace Wbs
<ComVisible(True)> <Guid("1DB59483-C768-4E78-8E9C-C8AD08482E7B")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface ISubjectCollection
	
	ReadOnly Property Count() As Integer
	
	Default ReadOnly Property Description(ByVal Keyword As String) As String

	Function GetKeywords() As System.Collections.IList
  
End Interface
End Namespace

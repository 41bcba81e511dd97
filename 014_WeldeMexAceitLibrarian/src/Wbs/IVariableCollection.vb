' Declares read-only COM access to variables, by integer index or by name through Find, with a
' count.
Imports System.Runtime.InteropServices

Namespace Wbs
<ComVisible(True)> <Guid("30FD69BF-FF3F-4A2B-ACE0-0215015EA355")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IVariableCollection
	
	Default ReadOnly Property Item(ByVal Index As Integer) As Variable
	
	ReadOnly Property Count() As Integer
	
	Function Find(ByVal VariableName As String) As Variable
	
End Interface
End Namespace

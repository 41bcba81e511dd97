' Declares the COM contract for shared cer properties; in CerBase, IndentureLevel is the parent's
' level plus one, or zero without a parent.
Imports System.Runtime.InteropServices

Namespace Methodology
<ComVisible(True)> <Guid("295F55D3-1DD7-4A5E-99A8-9A6A6B5E7D2A")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface ICerBase
		
	ReadOnly Property Library() As Library
	
	ReadOnly Property IndentureLevel() As Integer
	
	Property Description() As String
	
	Property DefinitionKeyword() As String
	
End Interface
End Namespace

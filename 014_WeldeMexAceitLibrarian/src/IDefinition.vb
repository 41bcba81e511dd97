' Declares a COM-visible dual interface for keyword-keyed text content with a modification flag.
Imports System.Runtime.InteropServices

<Guid("9B627C1F-CDA1-4A50-BA86-1031C8348E1D"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IDefinition

	Property Keyword() As String
	Property Content() As String
	ReadOnly Property IsModified() As Boolean

End Interface

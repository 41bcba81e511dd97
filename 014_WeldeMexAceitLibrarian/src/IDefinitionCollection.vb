' Declares COM-visible, read-only access to Definition objects, either by integer position through
' the default indexer or by keyword through Find.
Imports System.Runtime.InteropServices
Imports ADODB

''' <exclude />
<Guid("2E813E50-112A-4445-B5B4-5119755BE360"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IDefinitionCollection

#Region "Properties"
	Default ReadOnly Property Item(ByVal Index As Integer) As Definition
	ReadOnly Property Count() As Integer
	Function Find(ByVal Keyword As String) As Definition
#End Region

End Interface

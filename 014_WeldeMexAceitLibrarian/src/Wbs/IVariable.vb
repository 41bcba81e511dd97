' Declares the COM contract for a WBS variable. It provides its owning library, a name, a
' description, a definition keyword, string fields indexed by FieldIdEnum, and a read-only
' modified flag.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Methodology

Namespace Wbs
<ComVisible(True)> <Guid("5BE95D55-8E3C-4603-A86C-7D292DA38E89")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IVariable

	ReadOnly Property Library() As Library
	
	Property Name() As String
		
	Property Description() As String
	
	Property DefinitionKeyword() As String
	
	Default Property Field(ByVal FieldId As FieldIdEnum) As String
	
	ReadOnly Property IsModified() As Boolean
	
End Interface
End Namespace

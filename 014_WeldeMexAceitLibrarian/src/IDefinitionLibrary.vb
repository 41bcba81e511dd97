' Exposes to COM the read-only DefinitionCollection that a definition library holds.
Imports System.Runtime.InteropServices
Imports ADODB

''' <exclude />
<Guid("47B9A62E-F5A3-49E0-B5CA-235E0797CE64"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IDefinitionLibrary

	ReadOnly Property Definitions() As DefinitionCollection

End Interface

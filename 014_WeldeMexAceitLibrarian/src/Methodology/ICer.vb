' Declares the COM contract for a cer's equation and fields; Cer's Field setter removes a field
' when given Nothing or an empty string.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Methodology

Namespace Methodology
<ComVisible(True)> <Guid("1105C52E-FE09-446C-8C40-5D9D98D074AD")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface ICer

	ReadOnly Property Equation As Equation
	
	Default Property Field(ByVal FieldId As FieldIdEnum) As String
	
End Interface
End Namespace

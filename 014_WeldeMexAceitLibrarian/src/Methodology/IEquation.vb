' Declares the parse, text and clear operations on an equation. It also declares IEquationString,
' whose Value Cer reads through the equation's ToString and writes through Parse.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Methodology

Namespace Methodology
<ComVisible(True)> <Guid("C59BAB5D-3C71-4119-A342-F6E7BDEDB2EC")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IEquation
	
	Sub Parse(ByVal Equation As String)
	
	Overloads Function ToString() As String
	
	Sub Clear()
	
End Interface

Public Interface IEquationString 
	
	Property Value As String
	
End Interface

End Namespace

Imports System.Runtime.InteropServices

Namespace Inflation

''' <summary>
''' Determines how an appropriation is found.
''' </summary>
''' <seealso cref="Inflation.Appropriation">Appropriation</seealso>
<ComVisible(True)>
Public Enum AppropriationTypeEnum

	''' <summary>
	''' As value 0, Unknown is the default of any unassigned AppropriationTypeEnum. A ByRef Type
	''' passed without being set reads as Unknown, so keep it at 0.
	''' </summary>
	Unknown = 0

	''' <summary>
	''' Find the appropriation based upon its term.
	''' </summary>
	''' <remarks>This method may be prone to error, since mispellings are possible.
	''' However, appropriation terms may be more meaningful in a user interface than
	''' appropriation codes.</remarks>
	Term = 1

	''' <summary>
	''' Find the appropriation based upon its code.
	''' </summary>
	''' <remarks>The use of codes is much less prone to error and is more efficient than
	''' obtaining an appropriation by term, since strings need not be compared.</remarks>
	Code = 2

End Enum

End Namespace

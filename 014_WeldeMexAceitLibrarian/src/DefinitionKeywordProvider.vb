' Yields an item's keyword when it is an IDefinitionKeyword, passes strings through unchanged, and
' returns Nothing for any other item.
Option Explicit On
Option Strict On


Public Class DefinitionKeywordProvider
	Implements Util.Filtering.IItemValueProvider

	#Region " Methods "

	Public Function GetValue( ByVal item As Object ) As Object Implements Util.Filtering.IItemValueProvider.GetValue
		If TypeOf item Is IDefinitionKeyword Then
			Return CType( item, IDefinitionKeyword ).Value

		ElseIf TypeOf item Is String Then
			Return item

		End If
	End Function

	#End Region

End Class

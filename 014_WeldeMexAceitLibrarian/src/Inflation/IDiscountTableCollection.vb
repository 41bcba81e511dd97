' Declares a COM-visible, ICollection-based list of DiscountTable objects with add, remove, clear,
' index lookup and a lookup by year. In Find, ClosestMatch defaults to False, so a caller that
' passes only the year asks for an exact year.
Imports System.Collections
Imports System.Runtime.InteropServices

Namespace Inflation

<Guid("4E67E735-9694-4CCE-975B-93574584A06C"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IDiscountTableCollection
	Inherits ICollection

#Region "Properties"

#Region "Implicit Index"

	' Member: any
	ReadOnly Property Count() As Integer

#End Region

#Region "Explicit Index"

	' Member: any
	Default ReadOnly Property Item(Index As Integer) As DiscountTable

#End Region

#End Region

#Region "Methods"

	' Member: method
	Function Add(DiscountTable As DiscountTable) As Integer

	' Member: method
	Function Remove(DiscountTable As DiscountTable) As Integer

	' Member: method
	Function RemoveAt(Index As Integer) As DiscountTable

	' Member none
	Sub Clear()

	' Member: method
	Function Find(Year As Short, Optional ClosestMatch As Boolean = False) As DiscountTable

	''' <summary>
	''' Returns an Integer position, which callers can pass to Item or RemoveAt.
	''' </summary>
	Function IndexOf(DiscountTable As DiscountTable) As Integer

#End Region

End Interface

End Namespace

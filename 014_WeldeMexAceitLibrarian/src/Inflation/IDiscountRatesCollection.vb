Imports System.Collections
Imports System.Runtime.InteropServices

Namespace Inflation

''' <summary>
''' IndexOf matches on Years, not on the object reference. A different DiscountRates object with the
''' same Years returns the stored entry's index, and -1 is returned when there is no match. The
''' search is a linear scan.
''' </summary>
<Guid("0C122AF8-7BC1-443E-BF0B-EB932D3E655D"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IDiscountRatesCollection
	Inherits ICollection

#Region "Properties"

#Region "Implicit Index"

	' Member: any
	ReadOnly Property Count() As Integer

#End Region

#Region "Explicit Index"

	' Member: any
	Default ReadOnly Property Item(Index As Integer) As DiscountRates

#End Region

#End Region

#Region "Methods"

	' Member: method
	Function Add(Rates As DiscountRates) As Integer

	' Member: method
	Function Remove(Rates As DiscountRates) As Integer

	' Member: method
	Function RemoveAt(Index As Integer) As DiscountRates

	' Member none
	Sub Clear()

	' Member: method
	Function Find(Years As Short) As DiscountRates

	' Member: method
	''' <summary>
	''' Searches the collection for a match for the rate by testing equality
	''' between the years and returns the index of an item that is equal to the
	''' item passed in. If the item is not found in the list, -1 is returned.
	''' </summary>
	''' <param name="Rates">The rate to find in the collection.</param>
	''' <returns>The index of an item in the list that matches the one passed in or -1 otherwise.</returns>
	''' <remarks>This is an O(n) operation.</remarks>
	Function IndexOf(Rates As DiscountRates) As Integer

#End Region

End Interface

End Namespace

Imports System.Collections
Imports System.Runtime.InteropServices

Namespace Inflation

''' <summary>
''' IndexOf compares years, not references, so a new InflationRates with a stored year returns that
''' entry's index. It returns -1 when nothing matches. Count is declared again here, so implementers
''' must map it to ICollection.Count as well.
''' </summary>
<Guid("2D037F58-8933-4ABD-8F59-E2448CAEE718"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IInflationRatesCollection
	Inherits ICollection

#Region "Properties"

#Region "Implicit Index"

	' Member: any
	ReadOnly Property Count() As Integer

#End Region

#Region "Explicit Index"

	' Member: any
	Default ReadOnly Property Item(Index As Integer) As InflationRates

#End Region

#End Region

#Region "Methods"

	' Member: method
	Function Add(Rates As InflationRates) As Integer

	' Member: method
	Function Remove(Rates As InflationRates) As Integer

	' Member: method
	Function RemoveAt(Index As Integer) As InflationRates

	' Member none
	Sub Clear()

	' Member: method
	Function Find(Year As Short) As InflationRates

	' Member: method
	''' <summary>
	''' Searches the collection for a match for the rate by testing equality
	''' between the years and returns the index of an item that is equal to the
	''' item passed in. If the item is not found in the list, -1 is returned.
	''' </summary>
	''' <param name="Rates">The rate to find in the collection.</param>
	''' <returns>The index of an item in the list that matches the one passed in or -1 otherwise.</returns>
	''' <remarks>This is an O(n) operation.</remarks>
	Function IndexOf(Rates As InflationRates) As Integer

#End Region

End Interface

End Namespace

Imports System.Collections
Imports System.Runtime.InteropServices

Namespace Inflation

''' <summary>
''' Members take the InflationSet class, not IInflationSet. A COM client must therefore pass objects
''' created by this library, because another implementation of the interface will not convert.
''' </summary>
<Guid("D347FA5E-D95E-44CB-943D-5793161F6B06"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IInflationSetCollection
	Inherits ICollection

#Region "Properties"

#Region "Implicit Index"

	' Member: any
	ReadOnly Property Count() As Integer

#End Region

#Region "Explicit Index"

	' Member: any
	Default ReadOnly Property Item(Index As Integer) As InflationSet

#End Region

#End Region

#Region "Methods"

	' Member: method
	Function Add(ByVal InflationSet As InflationSet) As Integer

	' Member: method
	Function Remove(ByVal InflationSet As InflationSet) As Integer

	' Member: method
	Function RemoveAt(ByVal Index As Integer) As InflationSet

	' Member: none
	Sub Clear()

	''' <summary>
	''' Searches for an inflation set and returns the index at which the set occurs in the collection.
	''' </summary>
	''' <param name="InflationSet">The Inflation Set to search.</param>
	Function IndexOf(InflationSet As InflationSet) As Integer

#End Region

End Interface

End Namespace

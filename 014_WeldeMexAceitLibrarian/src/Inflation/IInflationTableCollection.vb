Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Namespace Inflation

''' <summary>
''' Position is part of this collection's state, since it has Insert and Move. Insert reports
''' failure through its Boolean result instead of returning an index. Move places an existing table
''' at a zero-based Index. Find looks up by Name, and a table's in-memory name can be replaced when
''' the library rebuilds its tables.
''' </summary>
<Guid("1F04E9F1-139E-4D03-9329-37CC58F1DE43"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(True)>
Public Interface IInflationTableCollection
	Inherits ICollection

#Region "Properties"

#Region "Implicit Index"

	' Member: any
	ReadOnly Property Count() As Integer

#End Region

#Region "Explicit Index"

	' Member: any
	Default ReadOnly Property Item(Index As Integer) As InflationTable

#End Region

#End Region

#Region "Methods"

	' Member: method
	Function Add(ByVal InflationTable As InflationTable) As Integer

	''' <summary>
	''' Adds a range of items to the collection.
	''' </summary>
	''' <param name="Items">The collection of tables to add.</param>
	Sub AddRange(ByVal Items As IEnumerable)

	''' <summary>
	''' Inserts an item at the desired position in the collection.
	''' </summary>
	''' <param name="Index">The zero-based index at which to insert the item.</param>
	''' <param name="InflationTable">The table to insert.</param>
	''' <returns>True if the table is inserted successfully; false otherwise.</returns>
	Function Insert(ByVal Index As Integer, ByVal InflationTable As InflationTable) As Boolean

	''' <summary>
	''' Moves a table within the InflationTableCollection.
	''' </summary>
	''' <param name="Index">The zero-based index at which to insert the item.</param>
	''' <param name="InflationTable">The table to move.</param>
	Sub Move(ByVal Index As Integer, ByVal InflationTable As InflationTable)

	' Member: method
	Function Remove(ByVal InflationTable As InflationTable) As Integer

	' Member: method
	Function RemoveAt(ByVal Index As Integer) As InflationTable

	' Member none
	Sub Clear()

	' Member: method
	Function Find(ByVal Name As String) As InflationTable

	''' <summary>
	''' Searches for a table and returns the index at which the table occurs in the collection.
	''' </summary>
	''' <param name="InflationTable">The table to search.</param>
	Function IndexOf(ByVal InflationTable As InflationTable) As Integer

#End Region

End Interface

End Namespace

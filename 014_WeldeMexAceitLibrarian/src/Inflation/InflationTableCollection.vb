' Typed collection of InflationTable objects exposed to COM through IInflationTableCollection.
' Most members only forward to GenericCollection so that each can implement its interface member.
' The constructors that start from libraries build an InflationSetCollection, turn it into tables
' with GetInflationTables, and mark the items as owned by the collection. Find looks tables up by
' name.
Option Compare Text

Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util.Collections

Namespace Inflation

    <Guid("2378148B-2230-4309-8106-7717114A981A")> _
    <ComVisible(True)> _
    Public Class InflationTableCollection
        Inherits GenericCollection(Of InflationTable)
        Implements IInflationTableCollection

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal items As IEnumerable)
            MyBase.New(items)
        End Sub

        ''' <summary>
        ''' Tables made here are created for this collection, so CanDisposeItems is turned on; the
        ''' IEnumerable constructor leaves it as the base sets it, for tables owned elsewhere.
        ''' </summary>
        Public Sub New(ByVal appropriationSets As InflationSetCollection)
            MyBase.New(appropriationSets.GetInflationTables)
            MyBase.CanDisposeItems = True
        End Sub

        ''' <summary>
        ''' These overloads pass their search options to InflationSetCollection and then chain to
        ''' the constructor above.
        ''' </summary>
        Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal searchAncestors As Boolean)
            Me.New(New InflationSetCollection(librariesProvider, searchAncestors))
        End Sub

        Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer)
            Me.New(New InflationSetCollection(librariesProvider, toDepth))
        End Sub

        Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean)
            Me.New(New InflationSetCollection(librariesProvider, toDepth, searchAncestors))
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' The overrides exist only to bind the base members to the interface; their behavior is
        ''' GenericCollection's.
        ''' </summary>
        Default Public Overrides ReadOnly Property Item(ByVal index As Integer) As InflationTable Implements IInflationTableCollection.Item
            Get
                Return MyBase.Item(index)
            End Get
        End Property

        Public Overrides ReadOnly Property Count() As Integer Implements IInflationTableCollection.Count
            Get
                Return MyBase.Count
            End Get
        End Property

#End Region

#Region " Methods "

        Public Overloads Overrides Function Add(ByVal inflationTable As InflationTable) As Integer Implements IInflationTableCollection.Add
            Return MyBase.Add(inflationTable)
        End Function

        Public Overloads Overrides Sub AddRange(ByVal items As IEnumerable) Implements IInflationTableCollection.AddRange
            MyBase.AddRange(items)
        End Sub

        Public Overloads Overrides Function Insert(ByVal index As Integer, ByVal inflationTable As InflationTable) As Boolean Implements IInflationTableCollection.Insert
            Return MyBase.Insert(index, inflationTable)
        End Function

        Public Overloads Overrides Sub Move(ByVal index As Integer, ByVal inflationTable As InflationTable) Implements IInflationTableCollection.Move
            MyBase.Move(index, inflationTable)
        End Sub

        Public Overloads Overrides Function Remove(ByVal inflationTable As InflationTable) As Integer Implements IInflationTableCollection.Remove
            Return MyBase.Remove(inflationTable)
        End Function

        Public Overloads Overrides Function RemoveAt(ByVal index As Integer) As InflationTable Implements IInflationTableCollection.RemoveAt
            Return MyBase.RemoveAt(index)
        End Function

        Public Overrides Sub Clear() Implements IInflationTableCollection.Clear
            MyBase.Clear()
        End Sub

        ''' <summary>
        ''' Option Compare Text makes the name match case-insensitive. The first match wins among
        ''' duplicates, and no match returns Nothing.
        ''' </summary>
        Public Function Find(ByVal name As String) As InflationTable Implements IInflationTableCollection.Find
            For Each table As InflationTable In Me
                If table.Name = name Then
                    Return table
                End If
            Next
        End Function

        Public Overloads Overrides Function IndexOf(ByVal inflationTable As InflationTable) As Integer Implements IInflationTableCollection.IndexOf
            Return MyBase.IndexOf(inflationTable)
        End Function

#End Region

    End Class

End Namespace

' A COM-visible, typed collection of inflation sets that can also be filled by walking a library
' hierarchy. The constructors that take a libraries provider pass two callbacks to
' Library.GetItems: one decides which libraries qualify, and the other supplies the sets each
' library holds. The overriding members only forward to the generic base so that they can
' implement IInflationSetCollection. GetInflationTables groups the sets by table name into
' InflationTable objects dated by their latest revision.
Imports System.Runtime.InteropServices

Imports Util = WeldeMex.Aceit.Util
Imports Generic = System.Collections.Generic


Namespace Inflation

    <Guid("8BE6AC88-7A94-46AF-B94C-F31D0F905BFA"), _
     ComVisible(True)> _
    Public Class InflationSetCollection
        Inherits Util.Collections.GenericCollection(Of InflationSet)
        Implements IInflationSetCollection


#Region "Private Shared Methods"

        Private Shared Function IsInflationLibrary(ByVal candidate As Library) As Boolean
            ' Accepts InflationLibrary instances and whatever Library.IsBaseLibrary accepts. A
            ' base library passes this check, but GetInflationSets returns Nothing for it unless
            ' it is also an InflationLibrary.
            Return (TypeOf candidate Is InflationLibrary) OrElse Library.IsBaseLibrary(candidate)
        End Function


        Private Shared Function GetInflationSets(ByVal candidate As Library) As Collections.ICollection
            ' For any other library type the function ends without a Return and so yields Nothing.
            If (TypeOf candidate Is InflationLibrary) Then
                Return CType(candidate, InflationLibrary).InflationSets
            End If
        End Function


#End Region


#Region "Public Properties"

        Public Overrides ReadOnly Property Item(ByVal index As Integer) As InflationSet Implements IInflationSetCollection.Item
            Get
                Return MyBase.Item(index)
            End Get
        End Property


        Public Overrides ReadOnly Property Count() As Integer Implements IInflationSetCollection.Count
            Get
                Return MyBase.Count
            End Get
        End Property

#End Region


#Region "Public Methods"

#Region "Add Methods"

        Public Overrides Function Add(ByVal inflationSet As InflationSet) As Integer Implements IInflationSetCollection.Add

            Return MyBase.Add(inflationSet)

        End Function

#End Region


#Region "Remove Methods"

        Public Overrides Function Remove(ByVal inflationSet As InflationSet) As Integer Implements IInflationSetCollection.Remove

            Return MyBase.Remove(inflationSet)

        End Function


        Public Overrides Function RemoveAt(ByVal index As Integer) As InflationSet Implements IInflationSetCollection.RemoveAt

            Return MyBase.RemoveAt(index)

        End Function

#End Region


#Region "Clear Methods"

        Public Overrides Sub Clear() Implements IInflationSetCollection.Clear

            MyBase.Clear()

        End Sub

#End Region


#Region "IndexOf Methods"

        Public Overrides Function IndexOf(ByVal inflationSet As InflationSet) As Integer Implements IInflationSetCollection.IndexOf

            Return MyBase.IndexOf(inflationSet)

        End Function

#End Region


#Region "Get Methods"

        ''' <summary>
        ''' Example: sets whose tables are A, A and B give two tables, A holding two sets and B
        ''' holding one. Each AsOfDate is the most recent of that table's Revisions. Grouping uses
        ''' InflationTableNameProvider, and a Nothing result from grouping yields an empty list.
        ''' </summary>
        Public Function GetInflationTables() As Generic.List(Of InflationTable)

            Dim list As Generic.List(Of InflationTable) = New Generic.List(Of InflationTable)
            Dim groups As Collections.ICollection = Util.Filtering.FilterDistinct.GetGroups(Me, New InflationTableNameProvider)

            If Not (groups Is Nothing) Then
                For Each group As Util.Filtering.DistinctItemGroup In groups
                    Dim table As InflationTable = New InflationTable(CStr(group.DistinctValue))

                    table.InflationSets.AddRange(group)
                    table.AsOfDate = Util.Filtering.DateTimeFilterNode.GetDateTime(table.Revisions, Util.Filtering.TemporalSelectionMethodEnum.MostRecent)

                    list.Add(table)
                Next
            End If

            Return list

        End Function

#End Region

#End Region


#Region "Construction"

        Public Sub New()

            MyBase.New()

        End Sub

        Public Sub New(ByVal items As Collections.IEnumerable)

            MyBase.New(items)

        End Sub


        ''' <summary>
        ''' Overloads without toDepth pass -1, and those without searchAncestors pass False, to
        ''' Library.GetItems.
        ''' </summary>
        Public Sub New(ByVal librariesProvider As ILibrariesProvider)

            MyBase.New(Library.GetItems(librariesProvider, -1, False, AddressOf GetInflationSets, AddressOf IsInflationLibrary))

        End Sub


        Public Sub New(ByVal librariesProvider As ILibrariesProvider, _
                       ByVal searchAncestors As Boolean)

            MyBase.New(Library.GetItems(librariesProvider, -1, searchAncestors, AddressOf GetInflationSets, AddressOf IsInflationLibrary))

        End Sub


        Public Sub New(ByVal librariesProvider As ILibrariesProvider, _
                       ByVal toDepth As Integer)

            MyBase.new(Library.GetItems(librariesProvider, toDepth, False, AddressOf GetInflationSets, AddressOf IsInflationLibrary))

        End Sub


        Public Sub New(ByVal librariesProvider As ILibrariesProvider, _
                       ByVal toDepth As Integer, _
                       ByVal searchAncestors As Boolean)

            MyBase.new(Library.GetItems(librariesProvider, toDepth, searchAncestors, AddressOf GetInflationSets, AddressOf IsInflationLibrary))

        End Sub

#End Region

    End Class
End Namespace

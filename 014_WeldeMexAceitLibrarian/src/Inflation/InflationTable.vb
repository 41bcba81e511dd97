' Merges several inflation sets into one read-only view of appropriations, discount tables and
' shared settings, as of a chosen revision date. Data is built lazily by KeepCurrent: Partial
' state fills the settings and the revision list, and Full state also fills Appropriations and
' DiscountTables. From each group of sets, GetDistinctInflationSets keeps only the most recent
' revision that passes mRevisionFilter. Changing AsOfDate drops the loaded state, so the next
' property read rebuilds everything. Dispose releases the built collections and the owned
' InflationSets collection.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util.Filtering

Namespace Inflation

    <Guid("39FE9ECC-EFF2-49B3-9057-FF78CCADE0F7")> _
    <ComVisible(True)> _
    Public Class InflationTable
        Implements IInflationTable, IDisposable

#Region " Constructors "

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String)
            mName = name
        End Sub

        ''' <summary>
        ''' System tables start with IsSystem set to this value, and it stays as the fallback
        ''' KeepCurrent restores on each rebuild.
        ''' </summary>
        Friend Sub New(ByVal name As String, ByVal isSystem As Boolean)
            Me.New(name)
            mIsSystem = isSystem
            mDefaultIsSystem = isSystem
        End Sub

#End Region

#Region " Fields "

        Private mName As String
        ''' <summary>
        ''' Date.MaxValue with After inverted lets every revision pass until AsOfDate is set, so
        ''' the newest revision of each set wins.
        ''' </summary>
        Private mRevisionFilter As New RevisionFilter(Date.MaxValue, TemporalRelationshipEnum.After, True)
        Private mInflationSets As New InflationSetCollection
        Private mAppropriations As AppropriationCollection
        Private mDiscountTables As DiscountTableCollection
        ''' <summary>
        ''' Starts at None; raised by KeepCurrent and lowered only by AsOfDate and Dispose.
        ''' </summary>
        Private mLoadedState As DataStateEnum

#Region " Lazy Evaluation: Partial Values "

        ''' <summary>
        ''' Held as Object so Nothing can mean unknown or inconsistent across sets; the properties
        ''' then report TriState.Default or 0.
        ''' </summary>
        Private mIsSystem As Object
        Private mDefaultIsSystem As Object
        Private mIsFiscal As Object
        Private mStartMonth As Object
        Private mRevisions As System.Collections.ICollection

#End Region

#End Region

#Region " Properties "

        Public Property Name() As String Implements IInflationTable.Name
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                mName = value
            End Set
        End Property

        Public Overridable Property AsOfDate() As Date Implements IInflationTable.AsOfDate
            Get
                Return mRevisionFilter.DateTime
            End Get
            Set(ByVal value As Date)
                ' Only a real change resets the state, so setting the same date keeps the loaded
                ' data.
                If mRevisionFilter.DateTime <> value Then
                    mRevisionFilter.DateTime = value
                    mLoadedState = DataStateEnum.None
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returned without loading. Sets added here are picked up only on the next rebuild, which
        ''' needs the loaded state to be lower than the one asked for.
        ''' </summary>
        Public Overridable ReadOnly Property InflationSets() As InflationSetCollection Implements IInflationTable.InflationSets
            Get
                Return mInflationSets
            End Get
        End Property

        Public ReadOnly Property IsSystem() As Util.TriState Implements IInflationTable.IsSystem
            Get
                KeepCurrent(DataStateEnum.Partial)
                If TypeOf mIsSystem Is Boolean Then
                    Return Util.Convert.ToTriState(DirectCast(mIsSystem, Boolean))
                Else
                    Return Util.TriState.Default
                End If
            End Get
        End Property

        Public Overridable ReadOnly Property IsFiscal() As Util.TriState Implements IInflationTable.IsFiscal
            Get
                KeepCurrent(DataStateEnum.Partial)
                If TypeOf mIsFiscal Is Boolean Then
                    Return Util.Convert.ToTriState(DirectCast(mIsFiscal, Boolean))
                Else
                    Return Util.TriState.Default
                End If
            End Get
        End Property

        Public Overridable ReadOnly Property StartMonth() As Short Implements IInflationTable.StartMonth
            Get
                KeepCurrent(DataStateEnum.Partial)
                If TypeOf mStartMonth Is Short Then
                    Return DirectCast(mStartMonth, Short)
                Else
                    Return CShort(0)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Distinct revisions across every set, built from mInflationSets without the date filter.
        ''' </summary>
        Public Overridable ReadOnly Property Revisions() As System.Collections.ICollection Implements IInflationTable.Revisions
            Get
                KeepCurrent(DataStateEnum.Partial)
                Return mRevisions
            End Get
        End Property

        Public Overridable ReadOnly Property Appropriations() As AppropriationCollection Implements IInflationTable.Appropriations
            Get
                KeepCurrent(DataStateEnum.Full)
                Return mAppropriations
            End Get
        End Property

        Public Overridable ReadOnly Property DiscountTables() As DiscountTableCollection Implements IInflationTable.DiscountTables
            Get
                KeepCurrent(DataStateEnum.Full)
                Return mDiscountTables
            End Get
        End Property

#End Region

#Region " Methods "

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub

#End Region

#Region " Methods: Non-Public "

        ''' <summary>
        ''' Rebuilds only when the loaded state is below the one asked for, so reading a Full
        ''' property after a Partial one rebuilds from scratch. The state is raised before the work,
        ''' so a property read during the rebuild does not start another one.
        ''' </summary>
        Private Sub KeepCurrent(ByVal desiredState As DataStateEnum)

            If mLoadedState < desiredState Then
                mLoadedState = desiredState

                'Dispose of existing collections
                If Not mAppropriations Is Nothing Then
                    mAppropriations.Dispose()
                End If
                If Not mDiscountTables Is Nothing Then
                    mDiscountTables.Dispose()
                End If

                'Recreate existing collections
                mRevisions = FilterDistinct.GetValues(mInflationSets, New RevisionProvider)
                mAppropriations = New AppropriationCollection(Me)
                mDiscountTables = New DiscountTableCollection(Me)
                ' Resets the settings so a set removed since the last load cannot leave stale
                ' values.
                mIsSystem = mDefaultIsSystem
                mIsFiscal = Nothing
                mStartMonth = Nothing

                If desiredState > DataStateEnum.None Then
                    Dim isFirst As Boolean = True
                    For Each currentSet As InflationSet In GetDistinctInflationSets()
                        If TypeOf currentSet Is AppropriationSet Then
                            Dim currentAppropriationSet As AppropriationSet = DirectCast(currentSet, AppropriationSet)
                            If desiredState >= DataStateEnum.Full Then
                                mAppropriations.AddRange(currentAppropriationSet.Appropriations)
                            End If
                            ' The first appropriation set seeds the settings; each later one
                            ' clears a setting to Nothing when it differs. Example: start months
                            ' 1, 1, 4 leave Nothing, so StartMonth reports 0. Discount sets never
                            ' affect the settings.
                            If isFirst Then
                                isFirst = False
                                mIsSystem = currentAppropriationSet.IsSystem
                                mIsFiscal = currentAppropriationSet.IsFiscal
                                mStartMonth = currentAppropriationSet.StartMonth
                            Else
                                If Not AreValuesConsistent(mIsSystem, currentAppropriationSet.IsSystem) Then
                                    mIsSystem = Nothing
                                End If
                                If Not AreValuesConsistent(mIsFiscal, currentAppropriationSet.IsFiscal) Then
                                    mIsFiscal = Nothing
                                End If
                                If Not AreValuesConsistent(mStartMonth, currentAppropriationSet.StartMonth) Then
                                    mStartMonth = Nothing
                                End If
                            End If
                        ElseIf TypeOf currentSet Is DiscountSet Then
                            Dim currentDiscountSet As DiscountSet = DirectCast(currentSet, DiscountSet)
                            If desiredState >= DataStateEnum.Full Then
                                mDiscountTables.AddRange(currentDiscountSet.DiscountTables)
                            End If
                        End If
                    Next
                End If
            End If

        End Sub

        ''' <summary>
        ''' Returns False unless x is IComparable, so a setting that became Nothing stays Nothing
        ''' for the rest of the loop.
        ''' </summary>
        Private Function AreValuesConsistent(ByVal x As Object, ByVal y As Object) As Boolean
            If TypeOf x Is IComparable Then
                AreValuesConsistent = DirectCast(x, IComparable).CompareTo(y) = 0
            End If
        End Function

        ''' <summary>
        ''' Groups sets by DescriptionProvider, keeps those that pass mRevisionFilter, and takes the
        ''' most recent revision by RevisionProvider from each group. Groups with no result are
        ''' skipped, and a Nothing group list gives an empty result.
        ''' </summary>
        Private Function GetDistinctInflationSets() As System.Collections.ICollection
            Dim distinctSets As New ArrayList
            Dim groups As System.Collections.ICollection = FilterDistinct.GetGroups(mInflationSets, mRevisionFilter, New DescriptionProvider)
            If Not groups Is Nothing Then
                Dim provider As New RevisionProvider
                For Each group As DistinctItemGroup In groups
                    Dim revision As Object = DateTimeFilterNode.GetItem(group, TemporalSelectionMethodEnum.MostRecent, provider)
                    If Not revision Is Nothing Then
                        distinctSets.Add(revision)
                    End If
                Next
            End If
            Return distinctSets
        End Function

        ''' <summary>
        ''' Releases the built collections and mInflationSets, which this table owns, and drops the
        ''' state so a later read would rebuild.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                mLoadedState = DataStateEnum.None
                If Not mAppropriations Is Nothing Then
                    mAppropriations.Dispose()
                End If
                mAppropriations = Nothing
                If Not mDiscountTables Is Nothing Then
                    mDiscountTables.Dispose()
                End If
                mDiscountTables = Nothing
                mInflationSets.Dispose()
                mRevisions = Nothing
            End If
        End Sub

#End Region

#Region " Enumerations "

        Private Enum DataStateEnum
            None
            [Partial]
            Full
        End Enum

#End Region

    End Class

End Namespace

' Holds one year's list of outlay factors with change tracking, plus a collection of such yearly
' lists that can be searched by year. OutlayRates keeps the year in a PropertiesTracker and the
' factors in a plain array. IsModified therefore combines the tracker's state with a separate flag
' that each list edit sets before calling OnModified. The attributes constructor and GetAttributes
' form a round trip: the year is stored as a bounded short and the values as one space-separated
' string. OutlayRatesCollection forwards its members to GenericCollection and adds only a lookup
' by year.
Imports System.Runtime.InteropServices
Imports System.Collections
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Util.Xml
Imports WeldeMex.Aceit.Util.Events
Imports WeldeMex.Aceit.Util

Namespace Inflation

    ''' <exclude />
    <ComVisible(True), Guid("B2724E3A-507B-40BB-8654-26578B84DCC9")> _
    Public Class OutlayRates
        Inherits ModifiedObjectBase
        Implements IOutlayRates, ICollection

#Region "Construction"

        Public Sub New(ByVal year As Short)
            mYear = year
        End Sub

        ''' <summary>
        ''' The ParamArray array is stored as is, not copied, so when a caller passes an existing
        ''' array, Value sets and the in-place shifts of RemoveAt write into that array until a
        ''' ReDim replaces it.
        ''' </summary>
        Public Sub New(ByVal year As Short, ByVal ParamArray factors() As Double)
            mYear = year
            mValues = factors
        End Sub

        Public Sub New(ByVal attributes As AttributesCollection)
            ' The year is read through the collection's bounded indexer with 0 as the default.
            mYear = attributes("year", 0S, Short.MinValue, Short.MaxValue)
            Dim s As String = CType(attributes, Specialized.NameValueCollection)("values")
            ' The values are read as one string through the NameValueCollection view and split on
            ' single spaces, the form GetAttributes writes. Without a values entry the array keeps
            ' its empty initial value, so Count is 0.
            If s IsNot Nothing Then mValues = Convert.ToDoubleArray(s.Split(" "c))
        End Sub

#End Region

#Region "Data"

        Private mYear As Short
        ''' <summary>
        ''' Starts as an empty array rather than Nothing, so Count, Value and RemoveAt can read
        ''' Length directly.
        ''' </summary>
        Private mValues() As Double = {}

        ''' <summary>
        ''' Only Year goes through this tracker, which is given OnModified as its callback. Edits to
        ''' the factor array bypass it and are recorded in mAreYearlyValuesChanged instead.
        ''' </summary>
        Private mPropertiesTracker As New PropertiesTracker(Me, AddressOf OnModified)
        Protected Overrides ReadOnly Property PropertiesTracker() As PropertiesTracker
            Get
                Return mPropertiesTracker
            End Get
        End Property

        ''' <summary>
        ''' Set by every change to the factor list and not cleared anywhere in this class; it lets
        ''' IsModified report list edits the tracker cannot see.
        ''' </summary>
        Private mAreYearlyValuesChanged As Boolean

#End Region

#Region "Properties"

        Public Property Year() As Short Implements IOutlayRates.Year
            Get
                Return mYear
            End Get
            Set(ByVal value As Short)
                mPropertiesTracker.SetValue(mYear, value)
            End Set
        End Property

        Public ReadOnly Property Count() As Integer Implements ICollection.Count, IOutlayRates.Count
            Get
                Return mValues.Length
            End Get
        End Property

        Public Property Value(ByVal index As Integer) As Double Implements IOutlayRates.Value
            Get
                ' Valid indexes run from 0 to Count - 1; an empty list rejects every index.
                If index < 0 OrElse mValues.Length <= index Then Throw New ArgumentOutOfRangeException("index")
                Return mValues(index)
            End Get
            Set(ByVal Value As Double)
                If index < 0 OrElse mValues.Length <= index Then Throw New ArgumentOutOfRangeException("index")

                mValues(index) = Value

                ' The flag is set without comparing to the old value, so writing the same number
                ' still counts as a modification.
                mAreYearlyValuesChanged = True
                MyBase.OnModified()
            End Set
        End Property

        Public Overrides ReadOnly Property IsModified() As Boolean Implements IOutlayRates.IsModified
            Get
                Return mAreYearlyValuesChanged OrElse mPropertiesTracker.HasModifiedValues
            End Get
        End Property

#End Region

#Region "ICollection"

        Private ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
            Get
                Return mValues.IsSynchronized
            End Get
        End Property

        ''' <summary>
        ''' Array.SyncRoot is the array itself, and Add, RemoveAt and Clear replace mValues with a
        ''' new array, so the lock object differs after each of those calls.
        ''' </summary>
        Private ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
            Get
                Return mValues.SyncRoot
            End Get
        End Property

#End Region

#Region "Methods"

        Public Sub Add(ByVal factor As Double) Implements IOutlayRates.Add
            ' Negative factors are rejected before any state changes, so a failed call leaves both
            ' the flag and the array untouched.
            If factor < 0 Then Throw New ArgumentOutOfRangeException("factor")
            mAreYearlyValuesChanged = True

            If mValues IsNot Nothing Then
                ' Using the current length as the new upper bound grows the array by one: length 3
                ' gives upper bound 3, so length 4, and the factor goes into index 3.
                ReDim Preserve mValues(mValues.Length)
            Else
                ' Covers a Nothing array by creating a one-element array for the factor.
                ReDim mValues(0)
            End If
            mValues(mValues.Length - 1) = factor

            MyBase.OnModified()
        End Sub

        Public Sub RemoveAt(ByVal index As Integer) Implements IOutlayRates.RemoveAt
            If index < 0 OrElse mValues.Length <= index Then Throw New ArgumentOutOfRangeException("index")
            mAreYearlyValuesChanged = True

            ' Shifts later elements left by one, and the ReDim then drops the duplicated last
            ' slot: {5, 6, 7} with index 0 becomes {6, 7, 7}, then {6, 7}. Removing the only
            ' element reduces the upper bound to -1, which gives an empty array.
            For i As Integer = index To mValues.Length - 2
                mValues(i) = mValues(i + 1)
            Next

            ReDim Preserve mValues(mValues.Length - 2)

            MyBase.OnModified()
        End Sub

        Public Sub Clear() Implements IOutlayRates.Clear
            mAreYearlyValuesChanged = True
            ' An upper bound of -1 creates a zero-length array, so mValues stays non-Nothing for
            ' Count and the index checks.
            ReDim mValues(-1)
            MyBase.OnModified()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mValues.GetEnumerator
        End Function

        Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements ICollection.CopyTo
            mValues.CopyTo(array, index)
        End Sub

#End Region

#Region "Private"

        ''' <summary>
        ''' The inverse of the attributes constructor: the factors are joined with single spaces to
        ''' match the Split there, and the year is written with the same Short bounds.
        ''' </summary>
        Friend Function GetAttributes() As AttributesCollection
            Dim result As New AttributesCollection
            result.Set("year", mYear, False, Short.MinValue, Short.MaxValue)
            result.Set("values", String.Join(" ", Convert.ToStringArray(mValues)), False)
            Return result
        End Function

#End Region

    End Class

    ''' <exclude />
    <ComVisible(True), Guid("0DE1BCA7-0814-41FE-B386-0C6327CD9EB6")> _
     Public Class OutlayRatesCollection
        Inherits GenericCollection(Of OutlayRates)
        Implements IOutlayRatesCollection


#Region "Construction"

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal items As IEnumerable)
            MyBase.New(items)
        End Sub

#End Region

        ''' <summary>
        ''' This member and those below only forward to GenericCollection; their Implements clauses
        ''' bind the base behaviour to IOutlayRatesCollection.
        ''' </summary>
        Overloads Overrides ReadOnly Property Item(ByVal index As Integer) As OutlayRates Implements IOutlayRatesCollection.Item
            Get
                Return MyBase.Item(index)
            End Get
        End Property

        Overloads Overrides ReadOnly Property Count() As Integer Implements IOutlayRatesCollection.Count
            Get
                Return MyBase.Count
            End Get
        End Property

        Public Overrides Function Add(ByVal rates As OutlayRates) As Integer Implements IOutlayRatesCollection.Add
            Return MyBase.Add(rates)
        End Function

        Public Overrides Function Remove(ByVal rates As OutlayRates) As Integer Implements IOutlayRatesCollection.Remove
            Return MyBase.Remove(rates)
        End Function

        Public Overrides Function RemoveAt(ByVal index As Integer) As OutlayRates Implements IOutlayRatesCollection.RemoveAt
            Return MyBase.RemoveAt(index)
        End Function

        Public Overrides Sub Clear() Implements IOutlayRatesCollection.Clear
            MyBase.Clear()
        End Sub

        Public Overrides Function IndexOf(ByVal rates As OutlayRates) As Integer Implements IOutlayRatesCollection.IndexOf
            Return MyBase.IndexOf(rates)
        End Function

        ''' <summary>
        ''' A linear scan that returns the first entry whose Year matches, or Nothing. Add does not
        ''' block duplicate years, so later entries with the same year are never returned here.
        ''' </summary>
        Public Function Find(ByVal year As Short) As Inflation.OutlayRates
            For Each rates As OutlayRates In Me
                If rates.Year = year Then
                    Return rates
                End If
            Next
            Return Nothing
        End Function

    End Class

End Namespace

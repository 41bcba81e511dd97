Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util.Collections

Namespace Inflation

    ''' <summary>
    ''' A typed collection of InflationRates. Each member exposes the GenericCollection behavior
    ''' through IInflationRatesCollection.
    ''' </summary>
    <Guid("605F344C-4366-42BB-84F1-ACA283A1E52A")> _
    <ComVisible(True)> _
    Public Class InflationRatesCollection
        Inherits GenericCollection(Of InflationRates)
        Implements IInflationRatesCollection

#Region " Constructors "

        ''' <summary>
        ''' Wraps GenericCollection(Of InflationRates) and exposes it through
        ''' IInflationRatesCollection for COM callers. Every member forwards straight to the base
        ''' class, except Find, which adds a linear search by Year.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Seeds the collection from any enumerable, and the base constructor alone decides how the
        ''' items are taken in.
        ''' </summary>
        Public Sub New(ByVal items As System.Collections.IEnumerable)
            MyBase.New(items)
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Bounds checks and the stored values come entirely from the base class, and the
        ''' Implements clause binds these overrides to the interface members.
        ''' </summary>
        Default Public Overrides ReadOnly Property Item(ByVal index As Integer) As InflationRates Implements IInflationRatesCollection.Item
            Get
                Return MyBase.Item(index)
            End Get
        End Property

        Public Overrides ReadOnly Property Count() As Integer Implements IInflationRatesCollection.Count
            Get
                Return MyBase.Count
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Add, Remove and RemoveAt return whatever the base returns, and no Year check is made
        ''' here, so several entries can share a Year.
        ''' </summary>
        Public Overloads Overrides Function Add(ByVal rates As InflationRates) As Integer Implements IInflationRatesCollection.Add
            Return MyBase.Add(rates)
        End Function

        Public Overloads Overrides Function Remove(ByVal rates As InflationRates) As Integer Implements IInflationRatesCollection.Remove
            Return MyBase.Remove(rates)
        End Function

        Public Overloads Overrides Function RemoveAt(ByVal index As Integer) As InflationRates Implements IInflationRatesCollection.RemoveAt
            Return MyBase.RemoveAt(index)
        End Function

        Public Overrides Sub Clear() Implements IInflationRatesCollection.Clear
            MyBase.Clear()
        End Sub

        Public Overrides Function IndexOf(ByVal rates As InflationRates) As Integer Implements IInflationRatesCollection.IndexOf
            Return MyBase.IndexOf(rates)
        End Function

        ''' <summary>
        ''' Scans in collection order and returns the first entry with the matching Year, so later
        ''' duplicates are never returned. Returns Nothing when no entry matches.
        ''' </summary>
        Public Function Find(ByVal year As Short) As InflationRates Implements IInflationRatesCollection.Find
            ' The cost of this scan grows with Count. For entries with years 1999, 2000 and 2000,
            ' Find(2000) stops at the second entry. On an empty collection the loop never runs,
            ' and the function falls through to its default of Nothing.
            For Each rates As InflationRates In Me
                If rates.Year = year Then
                    Return rates
                End If
            Next
        End Function

#End Region

    End Class

End Namespace

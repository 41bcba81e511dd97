' Exposes the protected add, remove and clear operations of a comparer-based read-only base
' collection as public members, so values can be changed from outside; the positions Add and
' Remove return are what CheckedObjectCollection uses to place its objects.
Imports System.Collections.Generic
Namespace Collections

    Public Class SortedValueCollection(Of T) : Inherits GenericReadOnlyCollection(Of T)

        Public Sub New()
            ' The cast picks the IComparer constructor over the ICollection one, since a bare
            ' Nothing would match both.
            Me.New(DirectCast(Nothing, IComparer))
        End Sub

        Public Sub New(ByVal comparer As IComparer)
            MyBase.New(comparer)
        End Sub

        Public Sub New(ByVal collection As ICollection)
            Me.New()
            _AddRange(collection)
        End Sub

        Public Sub New(ByVal comparer As IComparer, ByVal collection As ICollection)
            Me.New(comparer)
            _AddRange(collection)
        End Sub

        Public Shadows Function Add(ByVal value As T) As Integer
            Return _Add(value)
        End Function

        Public Shadows Function RemoveAt(ByVal index As Integer) As T
            Return _RemoveAt(index)
        End Function

        Public Shadows Function Remove(ByVal value As T) As Integer
            Return _Remove(value)
        End Function

        Public Shadows Sub Clear()
            _Clear()
        End Sub

    End Class

End Namespace

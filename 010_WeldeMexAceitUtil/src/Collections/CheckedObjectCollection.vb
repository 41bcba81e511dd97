' Keeps a collection of indexed objects free of duplicates, optionally mirrored by a sorted list
' of the objects' Index values. When that list is present, the position it returns for an index
' decides where the object is inserted, so items stay in the order of the sorted indices and every
' add, remove and clear updates both lists in step. Without the list, duplicates are turned away
' by Contains instead.
Imports System.Collections.Generic
Namespace Collections

    Public Class CheckedObjectCollection : Inherits GenericCollection(Of IndexedObjectBase)
        Public Sub New()
            MyBase.New()
            mLinkedIndices = New SortedValueCollection(Of Integer)()
        End Sub


        Public Sub New(ByVal linkedIndices As SortedValueCollection(Of Integer))
            MyBase.New()
            ' The given list is stored as is, not copied, so it must already match the objects
            ' added later; passing Nothing selects the Contains-based path.
            mLinkedIndices = linkedIndices
        End Sub


        Private mLinkedIndices As SortedValueCollection(Of Integer)

        Public Overrides Function Remove(ByVal item As IndexedObjectBase) As Integer
            If mLinkedIndices IsNot Nothing Then

                Dim dIndex As Integer = mLinkedIndices.Remove(item.Index)
                If dIndex >= 0 Then
                    ' Calls the base _RemoveAt directly because the index is already gone from the
                    ' sorted list; going through the override would remove a second entry from it.
                    MyBase._RemoveAt(dIndex)
                End If
                Return dIndex
            Else
                Return _Remove(item)
            End If
        End Function

        Protected Overrides Function _Add(ByVal item As IndexedObjectBase) As Integer
            If mLinkedIndices IsNot Nothing Then
                Dim dIndex As Integer = mLinkedIndices.Add(item.Index)
                ' A negative position from the sorted list means the index was not taken, so the
                ' object is not inserted and -1 is returned.
                If dIndex >= 0 Then
                    _Insert(dIndex, item)
                    Return dIndex
                Else
                    Return -1
                End If
            ElseIf Not Contains(item) Then
                Return MyBase._Add(item)
            Else
                Return -1
            End If
        End Function

        Protected Overrides Function _RemoveAt(ByVal index As Integer) As IndexedObjectBase
            If mLinkedIndices IsNot Nothing Then
                mLinkedIndices.RemoveAt(index)
            End If
            Return MyBase._RemoveAt(index)
        End Function

        Protected Overrides Sub _Clear()
            If mLinkedIndices IsNot Nothing Then
                mLinkedIndices.Clear()
            End If
            MyBase._Clear()
        End Sub

    End Class

End Namespace

' Ordered list of ViewGroup objects backed by an ArrayList. Add, Insert and AddRange keep the
' order given. Merge places each incoming group before the first group of higher Priority, or,
' when combining, folds its views into an existing group of the same name found by Find. Names
' compare case-insensitively under Option Compare Text.
Option Compare Text

Namespace Forms.Views

    Public Class ViewGroupCollection
        Implements ICollection

        ' Members
        Private mInnerList As New ArrayList


        ' Constructors
        Public Sub New()
        End Sub

        Public Sub New(ByVal items As ICollection)
            AddRange(items)
        End Sub

        ''' <summary>
        ''' With combine set, same-named groups in items are folded together and ordered by
        ''' Priority; otherwise they are appended as given.
        ''' </summary>
        Public Sub New(ByVal items As ICollection, ByVal combine As Boolean)
            If combine Then
                Merge(items, combine)
            Else
                AddRange(items)
            End If
        End Sub


        ' Indexers
        Default Public ReadOnly Property Item(ByVal index As Integer) As ViewGroup
            Get
                Return mInnerList.Item(index)
            End Get
        End Property


        ' ICollection Properties
        Public ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                Return mInnerList.Count
            End Get
        End Property

        ''' <summary>
        ''' Private interface members stay reachable only through an ICollection reference.
        ''' </summary>
        Private ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                Return mInnerList.IsSynchronized
            End Get
        End Property

        Private ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
            Get
                Return mInnerList.SyncRoot
            End Get
        End Property


        ' Methods
        Public Sub Add(ByVal viewGroup As ViewGroup)
            mInnerList.Add(viewGroup)
        End Sub

        Public Sub AddRange(ByVal items As ICollection)
            If items Is Nothing Then Return

            For Each entry In items
                ' Entries that are not ViewGroup are skipped without error.
                If TypeOf entry Is ViewGroup Then Add(entry)
            Next entry
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal viewGroup As ViewGroup)
            mInnerList.Insert(index, viewGroup)
        End Sub

        Public Function IndexOf(ByVal viewGroup As ViewGroup) As Integer
            Return mInnerList.IndexOf(viewGroup)
        End Function

        Public Function Find(ByVal name As String) As Integer
            For index = 0 To mInnerList.Count - 1
                Dim current = Item(index)
                ' Returns the first match, or -1 when no group has that name.
                If name = current.Name Then Return index
            Next index

            Return -1
        End Function

        Public Sub Clear()
            mInnerList.Clear()
        End Sub

        Public Sub Merge(ByVal items As ICollection, ByVal combine As Boolean)
            If items Is Nothing Then Return

            For Each entry In items
                If TypeOf entry Is ViewGroup Then
                    Dim source = DirectCast(entry, ViewGroup)

                    If Not combine Then
                        ' The caller's group object itself is stored, and a same-named group may
                        ' already be present.
                        Insert(GetMergePosition(source.Priority), source)
                    Else
                        Dim index = Find(source.Name)
                        If index >= 0 Then
                            ' The existing group keeps its own Priority and position; only its
                            ' views grow.
                            Item(index).Views.AddRange(source.Views)
                        Else
                            ' A new group is stored instead of the caller's object.
                            Dim copy = New ViewGroup(source.Name, source.Priority, source.Views)
                            Insert(GetMergePosition(copy.Priority), copy)
                        End If
                    End If
                End If
            Next entry
        End Sub

        ' IEnumerable Methods
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mInnerList.GetEnumerator()
        End Function

        ' ICollection Methods
        Private Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements ICollection.CopyTo
            mInnerList.CopyTo(array, index)
        End Sub

        ''' <summary>
        ''' Returns the index of the first group with strictly higher priority, so equal priorities
        ''' keep arrival order. With priorities 1, 2, 2, 5, a new 2 goes at index 3, and an empty
        ''' list gives 0.
        ''' </summary>
        Private Function GetMergePosition(ByVal priority As Decimal) As Integer
            For index = 0 To mInnerList.Count - 1
                Dim current = Item(index)
                If priority < current.Priority Then Return index
            Next index

            Return mInnerList.Count
        End Function

    End Class

End Namespace

' Stores items of type T in an ArrayList, optionally in sorted order under a comparer. Lookup,
' search, sort and enumeration are public, while every mutation goes through protected underscore
' methods meant for subclasses such as GenericCollection. Each add path passes through the
' overridable QueryAdding gate and then SortedAdd, which binary-searches the insertion point while
' IsSorted holds and appends otherwise; removals pass through QueryRemoving. Successful changes
' are reported to NotifyAdded and NotifyRemoved, which do nothing here. RaisesErrors chooses
' between throwing and returning Nothing, False or a negative index on bad input.
Imports System.Collections
Imports System.Collections.Generic

Namespace Collections

    Public Class GenericReadOnlyCollection(Of T)
        Implements ICollection, IEnumerable(Of T), IDisposable

        ' Events
        Public Event Sorted(ByVal sender As Object, ByVal e As EventArgs)

        Private mInnerList As New ArrayList
        Private mComparer As IComparer
        ''' <summary>
        ''' This is True only while the list order is known to match mComparer. A non-Nothing
        ''' comparer in the constructor and Sort set it, Insert and Move clear it, and Find and
        ''' SortedAdd rely on it for binary search.
        ''' </summary>
        Private mIsSorted As Boolean
        Private mRaisesErrors As Boolean = False
        ''' <summary>
        ''' This is enforced only by SortedAdd on a sorted list; unsorted appends and _Insert never
        ''' check for duplicates.
        ''' </summary>
        Private mAllowsDuplicates As Boolean = False
        Private mOwner As Object
        Private _CanDisposeItems As Boolean = False

        Public Sub New()
        End Sub

        Public Sub New(ByVal owner As Object)
            Me.New(owner, CType(Nothing, IComparer))
        End Sub

        Public Sub New(ByVal comparer As IComparer)
            Me.New(Nothing, comparer)
        End Sub

        Public Sub New(ByVal owner As Object, ByVal comparer As IComparer)
            Me.mOwner = owner
            ' It is perfectly valid to pass Nothing for the comparer param.
            Me.mComparer = comparer
            ' An empty list is trivially ordered, so a supplied comparer marks it sorted from the
            ' start, and later adds go to their binary-search positions.
            Me.mIsSorted = comparer IsNot Nothing
        End Sub

        Public Sub New(ByVal ParamArray items As T())
            Me.New(Nothing, CType(items, IEnumerable))
        End Sub

        Public Sub New(ByVal owner As Object, ByVal ParamArray items As T())
            Me.New(owner, CType(items, IEnumerable))
        End Sub

        ''' <summary>
        ''' The item-based constructors leave the list unsorted, so items are appended in
        ''' enumeration order. The overridable QueryAdding and NotifyAdded run here, before any
        ''' subclass constructor body.
        ''' </summary>
        Public Sub New(ByVal items As IEnumerable)
            Me._AddRange(items)
        End Sub

        Public Sub New(ByVal owner As Object, ByVal items As IEnumerable)
            Me.mOwner = owner
            Me._AddRange(items)
        End Sub

        Public Property CanDisposeItems() As Boolean
            Get
                Return Me._CanDisposeItems
            End Get
            Set(ByVal value As Boolean)
                Me._CanDisposeItems = value
            End Set
        End Property

        Public Overridable ReadOnly Property Count() As Integer Implements ICollection.Count
            Get
                Return Me.mInnerList.Count
            End Get
        End Property

        Default Public Overridable ReadOnly Property Item(ByVal index As Integer) As T
            Get
                ' Out-of-range indexes return Nothing unless RaisesErrors is set; on an empty list
                ' this applies to every index.
                If index >= 0 AndAlso index < Me.mInnerList.Count Then
                    Return CType(Me.mInnerList(index), T)
                Else
                    If Me.mRaisesErrors Then
                        Throw New ArgumentOutOfRangeException("index", index, String.Format("index must be between 0 and {0}", Me.mInnerList.Count - 1))
                    Else
                        Return Nothing
                    End If
                End If
            End Get
        End Property

        Default Public Overridable ReadOnly Property Item(ByVal key As String) As T
            Get
                ' Find receives no comparer, so it binary-searches only when the list was sorted
                ' with no comparer and T is String. Otherwise it compares the key with each item's
                ' IComparable.CompareTo, and any negative result counts as not found.
                Dim idx As Integer = Me.Find(key)

                If idx >= 0 Then
                    Return Me.Item(idx)
                Else
                    If Me.RaisesErrors Then
                        Throw New KeyNotFoundException("key", key, idx)
                    Else
                        Return Nothing
                    End If
                End If
            End Get
        End Property

        Public ReadOnly Property IsSorted() As Boolean
            Get
                Return Me.mIsSorted
            End Get
        End Property

        Public Property RaisesErrors() As Boolean
            Get
                Return Me.mRaisesErrors
            End Get
            Set(ByVal value As Boolean)
                Me.mRaisesErrors = value
            End Set
        End Property

        Public Property AllowsDuplicates() As Boolean
            Get
                Return Me.mAllowsDuplicates
            End Get
            Set(ByVal value As Boolean)
                Me.mAllowsDuplicates = value
            End Set
        End Property

        Public ReadOnly Property Owner() As Object
            Get
                Return Me.mOwner
            End Get
        End Property

        Public Function ToArray() As T()
            Return CType(Me.mInnerList.ToArray(GetType(T)), T())
        End Function

        Public Function ToList() As List(Of T)
            Return Me.ToList(Of T)()
        End Function

        ''' <summary>
        ''' Keeps only the items whose runtime type is d; the cast goes through Object so that it is
        ''' checked at run time.
        ''' </summary>
        Public Function ToList(Of d As T)() As List(Of d)
            Dim results As New List(Of d)

            For Each itm As T In Me.mInnerList
                If GetType(d).IsInstanceOfType(itm) Then
                    results.Add(CType(CObj(itm), d))
                End If
            Next

            Return results
        End Function

        ''' <summary>
        ''' Contains and IndexOf use the ArrayList's Equals-based search, not the sort comparer, and
        ''' ignore IsSorted.
        ''' </summary>
        Public Function Contains(ByVal item As T) As Boolean
            Return Me.mInnerList.Contains(item)
        End Function

        Public Overridable Function IndexOf(ByVal item As T) As Integer
            Return Me.mInnerList.IndexOf(item)
        End Function

        Public Overridable Function IndexOf(ByVal item As T, ByVal startIndex As Integer) As Integer
            Return Me.mInnerList.IndexOf(item, startIndex)
        End Function

        Public Overridable Function IndexOf(ByVal item As T, ByVal startIndex As Integer, ByVal count As Integer) As Integer
            Return Me.mInnerList.IndexOf(item, startIndex, count)
        End Function

        Public Function Find(ByVal value As Object) As Integer
            Return Me.Find(value, 0, Nothing)
        End Function

        Public Function Find(ByVal value As Object, ByVal start As Integer) As Integer
            Return Me.Find(value, start, Nothing)
        End Function

        Public Function Find(ByVal value As Object, ByVal start As Integer, ByVal comparer As IComparer) As Integer
            ' An empty list returns -1 before the start check, so any start value is accepted in
            ' that case.
            If Me.mInnerList.Count = 0 Then
                Return -1
            End If
            If start < 0 OrElse start >= Me.mInnerList.Count Then
                Throw New ArgumentOutOfRangeException()
            End If
            ' The identity test also passes when both comparers are Nothing, and
            ' ArrayList.BinarySearch then uses the default comparer, matching a list sorted with
            ' Sort(). A miss returns the complement of the insertion point, for example -3 for
            ' position 2.
            If (Me.mIsSorted) AndAlso (CObj(comparer) Is Me.mComparer) AndAlso (TypeOf (value) Is T) Then
                ' Because different comparers could produce diferent results, we only will
                ' allow using a binary search if we are going to use the same comparer as
                ' the inner list is sorted with.
                Return Me.mInnerList.BinarySearch(start, Me.mInnerList.Count - start, CType(value, T), Me.mComparer)
            Else
                ' If we have got the comparer object as a parameter, we will use it.
                If comparer IsNot Nothing Then
                    ' The first item from start onward that compares equal wins; the comparer
                    ' receives the list item first and the value second.
                    For idx As Integer = start To Me.mInnerList.Count - 1
                        If comparer.Compare(Me.mInnerList.Item(idx), value) = 0 Then
                            Return idx
                        End If
                    Next
                End If

                ' Otherwise, we will assume that the items are IComparable.
                If comparer Is Nothing Then
                    ' This path is used only when no comparer was given. A miss falls through to
                    ' Not Count, for example -6 for five items, which is always negative.
                    For idx As Integer = start To Me.mInnerList.Count - 1
                        Dim other As Object = Me.mInnerList.Item(idx)

                        ' Items that are not IComparable are skipped instead of failing the
                        ' search.
                        If (TypeOf (other) Is IComparable) AndAlso CType(other, IComparable).CompareTo(value) = 0 Then
                            Return idx
                        End If
                    Next
                End If

                ' If they were different, then we cannot say if two instances are the
                ' same. In thta case, we will allways say that the value is > than any
                ' other, as a ListView or GridView would do.
                Return (Not Me.mInnerList.Count)
            End If
        End Function

        ' Use the standard comparer!
        Public Sub Sort()
            Me.Sort(Nothing)
        End Sub

        Public Sub Sort(ByVal comparer As IComparer)
            ' Sorted state is cleared before sorting so that, if the comparer throws partway
            ' through, the list is not left marked as ordered.
            Me.mIsSorted = False
            Me.mComparer = Nothing
            Me.mInnerList.Sort(comparer)
            Me.mComparer = comparer
            Me.mIsSorted = True
            RaiseEvent Sorted(Me, New EventArgs)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
        End Sub

        ''' <summary>
        ''' A rejected item returns Not Count. SortedAdd also returns a negative value for a refused
        ''' duplicate, and in both cases NotifyAdded is not called.
        ''' </summary>
        Protected Overridable Function _Add(ByVal item As T) As Integer
            If Me.QueryAdding(item) Then
                Dim index As Integer = Me.SortedAdd(item)
                If index >= 0 Then Me.NotifyAdded(index, New T() {item})
                Return index
            Else
                Return Not Me.mInnerList.Count
            End If
        End Function

        ''' <summary>
        ''' A Nothing array is ignored unless RaisesErrors is set.
        ''' </summary>
        Protected Sub _AddRange(ByVal ParamArray items As T())
            If items IsNot Nothing Then
                Me._AddRange(CType(items, IEnumerable))
            Else
                If Me.mRaisesErrors AndAlso items Is Nothing Then Throw New ArgumentNullException("items")
            End If
        End Sub

        Protected Overridable Sub _AddRange(ByVal items As IEnumerable)
            If items IsNot Nothing Then
                Dim accepted As New List(Of T)
                ' start begins at the pre-add Count and drops to the lowest position at which any
                ' item was inserted. For example, adding 25 and then 5 to sorted [10, 20, 30]
                ' inserts them at 2 and then 0, giving start 0. Positions of items accepted
                ' earlier can shift as later ones are inserted.
                Dim start As Integer = Me.Count

                For Each value As Object In items
                    ' Elements that are not a T, including Nothing, are skipped silently even when
                    ' RaisesErrors is set.
                    If GetType(T).IsInstanceOfType(value) Then
                        Dim item As T = CType(value, T)

                        If Me.QueryAdding(item) Then
                            Dim index As Integer = Me.SortedAdd(item)

                            If index >= 0 Then
                                If start > index Then start = index
                                accepted.Add(item)
                            End If
                        End If
                    End If
                Next

                ' This is called even when nothing was accepted, with an empty array.
                Me.NotifyAdded(start, accepted.ToArray())
            Else
                If Me.mRaisesErrors AndAlso items Is Nothing Then Throw New ArgumentNullException("items")
            End If
        End Sub

        Protected Overridable Function _Insert(ByVal index As Integer, ByVal item As T) As Boolean
            ' index may equal Count, which appends the item; duplicates are not checked on this
            ' path.
            If index >= 0 AndAlso index <= Me.mInnerList.Count Then
                If Me.QueryAdding(item) Then
                    ' An item placed at an arbitrary index breaks any known order, so later adds
                    ' append and Find stops using binary search until Sort is called again.
                    Me.mIsSorted = False
                    Me.mInnerList.Insert(index, item)
                    Me.NotifyAdded(index, New T() {item})
                    Return True
                Else
                    Return False
                End If
            Else
                If Me.mRaisesErrors Then
                    Throw New ArgumentOutOfRangeException("index", index, String.Format("index must be between 0 and {0}", Me.mInnerList.Count))
                Else
                    Return False
                End If
            End If
        End Function

        Protected Overridable Function _Move(ByVal index As Integer, ByVal item As T) As Boolean
            ' Only the first occurrence found by Equals is moved, without QueryAdding,
            ' QueryRemoving or the notify hooks. The item is removed first and then inserted at
            ' index, so it ends at index in the final list; for example, moving c to 0 in [a, b,
            ' c] gives [c, a, b].
            If index >= 0 AndAlso index < Me.mInnerList.Count Then
                Dim pos As Integer = Me.mInnerList.IndexOf(item)

                ' If the item is absent or already at index, the result is False with no error.
                If pos >= 0 AndAlso pos <> index Then
                    Me.mIsSorted = False
                    Me.mInnerList.RemoveAt(pos)
                    Me.mInnerList.Insert(index, item)
                    Return True
                Else
                    Return False
                End If
            Else
                If Me.mRaisesErrors Then
                    Throw New ArgumentOutOfRangeException("index", index, String.Format("index must be between 0 and {0}", Me.mInnerList.Count - 1))
                Else
                    Return False
                End If
            End If
        End Function

        Protected Overridable Function _RemoveAt(ByVal index As Integer) As T
            If index >= 0 AndAlso index < Me.mInnerList.Count Then
                Dim item As T = Me.Item(index)

                ' A Nothing entry is removed without QueryRemoving or NotifyRemoved. A vetoed
                ' removal leaves the list unchanged and returns Nothing, the same result as an
                ' out-of-range index when RaisesErrors is off.
                If item IsNot Nothing Then
                    If Me.QueryRemoving(item) Then
                        Me.mInnerList.RemoveAt(index)
                        Me.NotifyRemoved(index, New T() {item})
                    Else
                        Return Nothing
                    End If
                Else
                    Me.mInnerList.RemoveAt(index)
                End If

                Return item
            Else
                If Me.mRaisesErrors Then
                    Throw New ArgumentOutOfRangeException("index", index, String.Format("index must be between 0 and {0}", Me.mInnerList.Count - 1))
                Else
                    Return Nothing
                End If
            End If
        End Function

        Protected Overridable Function _Remove(ByVal item As T) As Integer
            ' The found index is returned whether or not QueryRemoving let _RemoveAt remove the
            ' item; -1 means the item is absent.
            Dim idx As Integer = Me.IndexOf(item)

            If idx >= 0 Then
                Me._RemoveAt(idx)
            End If

            Return idx
        End Function

        Protected Overridable Sub _Clear()
            Dim removed As New List(Of T)

            Dim pos As Integer = 0
            ' pos advances only past items a handler kept, because RemoveAt shifts the next item
            ' into pos. For example, with [a, b, c] and b vetoed, a and c are removed and [b]
            ' remains.
            While pos < Me.mInnerList.Count
                Dim item As T = Me.Item(pos)

                If Me.QueryRemoving(item) Then
                    Me.mInnerList.RemoveAt(pos)
                    removed.Add(item)
                Else
                    If item Is Nothing Then
                        Me.mInnerList.RemoveAt(pos)
                    Else
                        pos += 1
                    End If
                End If
            End While

            ' The removed items need not have been contiguous, so 0 is passed instead of their
            ' positions; the array is empty when nothing was removed.
            Me.NotifyRemoved(0, removed.ToArray)
        End Sub

        Private Sub ICollection_CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements ICollection.CopyTo
            Me.mInnerList.CopyTo(array, index)
        End Sub

        Private ReadOnly Property ICollection_IsSynchronized() As Boolean Implements ICollection.IsSynchronized
            Get
                Return Me.mInnerList.IsSynchronized
            End Get
        End Property

        Private ReadOnly Property ICollection_SyncRoot() As Object Implements ICollection.SyncRoot
            Get
                Return Me.mInnerList.SyncRoot
            End Get
        End Property

        Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.mInnerList.GetEnumerator()
        End Function

        ''' <summary>
        ''' The generic enumerator wraps the ArrayList enumerator in GenericEnumeratorAdapter so
        ''' that elements come back typed as T, while the non-generic one returns the ArrayList
        ''' enumerator unchanged.
        ''' </summary>
        Private Function IEnumerable_T_GetEnumerator() As System.Collections.Generic.IEnumerator(Of T) Implements System.Collections.Generic.IEnumerable(Of T).GetEnumerator
            Return New GenericEnumeratorAdapter(Of T)(Me.mInnerList.GetEnumerator)
        End Function

        ''' <summary>
        ''' This is the default gate that every add path passes through; subclasses override it to
        ''' add vetoes.
        ''' </summary>
        Protected Overridable Function QueryAdding(ByVal item As T) As Boolean
            ' Solo aceptamos objetos no nulos
            If item IsNot Nothing Then
                Return True
            Else
                If Me.mRaisesErrors Then
                    Throw New ArgumentNullException("item")
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Every removal is allowed by default; returning False keeps the item in place in
        ''' _RemoveAt and _Clear.
        ''' </summary>
        Protected Overridable Function QueryRemoving(ByVal item As T) As Boolean
            Return True
        End Function

        Protected Overridable Sub NotifyAdded(ByVal index As Integer, ByVal items As T())
            ' Nothing happens, but Sub classes can do whatever they want.
        End Sub

        Protected Overridable Sub NotifyRemoved(ByVal index As Integer, ByVal items As T())
            ' Nothing happens, but Sub classes can do whatever they want.
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Me.CanDisposeItems Then
                    ' Items are disposed before _Clear, which still asks QueryRemoving, so a
                    ' subclass that vetoes removal can keep already-disposed items in the list.
                    For Each itm As T In CType(Me, IEnumerable(Of T))
                        If TypeOf (itm) Is IDisposable Then
                            CType(itm, IDisposable).Dispose()
                        End If
                    Next
                End If

                Me._Clear()
                Me.mOwner = Nothing
            End If
        End Sub

        Private Function SortedAdd(ByVal item As T) As Integer
            Dim index As Integer

            If Me.mIsSorted Then
                ' BinarySearch returns the index of a match or the complement of the insertion
                ' point; for example, adding 25 to [10, 20, 30] gives -3, which is complemented to
                ' 2.
                index = Me.mInnerList.BinarySearch(item, Me.mComparer)

                If index >= 0 Then
                    ' A match is refused with a negative result (for example, 20 found at 1
                    ' returns -2), so callers skip notification. When duplicates are allowed, the
                    ' new item is inserted at the match's index.
                    If Not Me.mAllowsDuplicates Then
                        If Me.mRaisesErrors Then
                            Throw New InvalidOperationException("duplicate item")
                        Else
                            Return Not index
                        End If
                    End If
                Else
                    index = Not index
                End If

                Me.mInnerList.Insert(index, item)
            Else
                ' An unsorted list simply appends, and the new last index is returned.
                index = Me.mInnerList.Add(item)
            End If

            Return index
        End Function

    End Class

End Namespace

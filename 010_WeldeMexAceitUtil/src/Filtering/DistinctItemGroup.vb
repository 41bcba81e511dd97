' Keeps an ordered list of items together with one grouping value and an optional value provider,
' and exposes it to COM and as an ICollection. Every list operation is forwarded to one inner
' ArrayList, so indexing, search and enumeration follow ArrayList rules. The group never checks
' that added items relate to its value; whoever fills it must keep them consistent. The value and
' provider are plain settable references and may stay Nothing.
Namespace Filtering

    ''' <summary>
    ''' The fixed GUID is the class identity COM clients see. If it changes, those clients must be
    ''' registered again.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("7E5BAA30-7262-4F95-8327-2F8D20175F61")> _
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Class DistinctItemGroup : Implements IDistinctItemGroup

        ' --- FIELDS ---

        Private mDistinctValue As Object
        Private mDistinctValueProvider As IItemValueProvider
        ''' <summary>
        ''' Protected so subclasses can work on the list directly, bypassing the forwarding methods.
        ''' </summary>
        Protected mInnerList As New ArrayList

        ' --- CONSTRUCTOR ---

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal distinctValue As Object)
            ' Chains to the parameterless constructor. The provider stays Nothing unless it is set
            ' later.
            Me.New()
            mDistinctValue = distinctValue
        End Sub

        Public Sub New(ByVal distinctValue As Object, ByVal distinctValueProvider As IItemValueProvider)
            Me.New()
            mDistinctValue = distinctValue
            mDistinctValueProvider = distinctValueProvider
        End Sub

        ' --- PROPERTIES ---

        Public Property DistinctValue() As Object Implements IDistinctItemGroup.DistinctValue
            Get
                Return mDistinctValue
            End Get
            Set(ByVal value As Object)
                mDistinctValue = value
            End Set
        End Property

        Public Property DistinctValueProvider() As IItemValueProvider Implements IDistinctItemGroup.DistinctValueProvider
            Get
                Return mDistinctValueProvider
            End Get
            Set(ByVal value As IItemValueProvider)
                mDistinctValueProvider = value
            End Set
        End Property

        Public ReadOnly Property Item(ByVal index As Integer) As Object
            Get
                ' Throws ArgumentOutOfRangeException for an index below zero or not less than
                ' Count.
                Return mInnerList.Item(index)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                Return mInnerList.Count
            End Get
        End Property

        Private ReadOnly Property System_ICollection_IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                ' A plain ArrayList reports False here; the group adds no locking of its own.
                Return mInnerList.IsSynchronized
            End Get
        End Property

        Private ReadOnly Property System_ICollection_SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                Return mInnerList.SyncRoot
            End Get
        End Property

        ' --- METHODS ---

        Public Sub Add(ByVal item As Object) Implements IDistinctItemGroup.Add
            mInnerList.Add(item)
        End Sub

        Public Sub AddRange(ByVal items As System.Collections.ICollection) Implements IDistinctItemGroup.AddRange
            mInnerList.AddRange(items)
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal item As Object) Implements IDistinctItemGroup.Insert
            ' The index may equal Count, which appends the item; any larger index throws.
            mInnerList.Insert(index, item)
        End Sub

        Public Sub Remove(ByVal item As Object) Implements IDistinctItemGroup.Remove
            ' Removes only the first equal item and does nothing when the item is absent.
            mInnerList.Remove(item)
        End Sub

        Public Sub RemoveAt(ByVal index As Integer) Implements IDistinctItemGroup.RemoveAt
            mInnerList.RemoveAt(index)
        End Sub

        Public Sub Clear() Implements IDistinctItemGroup.Clear
            mInnerList.Clear()
        End Sub

        Public Function IndexOf(ByVal item As Object) As Integer Implements IDistinctItemGroup.IndexOf
            Return mInnerList.IndexOf(item)
        End Function

        Public Function BinarySearch(ByVal value As Object) As Integer
            ' Correct only if the list is already sorted in the same ordering. When the value is
            ' missing, the result is the bitwise complement of its insertion point; searching 4 in
            ' 1, 3, 5 gives -3.
            Return mInnerList.BinarySearch(value)
        End Function

        Public Function BinarySearch(ByVal value As Object, ByVal comparer As System.Collections.IComparer) As Integer
            Return mInnerList.BinarySearch(value, comparer)
        End Function

        Public Function BinarySearch(ByVal index As Integer, ByVal count As Integer, ByVal value As Object, ByVal comparer As System.Collections.IComparer) As Integer Implements IDistinctItemGroup.BinarySearch
            Return mInnerList.BinarySearch(index, count, value, comparer)
        End Function

        Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
            mInnerList.CopyTo(array, index)
        End Sub

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' The enumerator throws on its next step if the list is changed during iteration.
            Return mInnerList.GetEnumerator
        End Function

    End Class

End Namespace

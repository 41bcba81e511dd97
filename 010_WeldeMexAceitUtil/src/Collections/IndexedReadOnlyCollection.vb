Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Generic
Imports Microsoft.VisualBasic

Namespace Collections

	''' <summary>
	''' Read-only collection of items that can be indexed.
	''' </summary>
	''' <typeparam name="T"></typeparam>
	''' <remarks></remarks>
	Public Class IndexedReadOnlyCollection(Of T As IndexedObjectBase)
		Inherits GenericReadOnlyCollection(Of T)

		''' <summary>
		''' Adding is raised only for items that will actually be inserted.
		''' </summary>
		Public Event Adding(ByVal item As T)

		Public Event Added(ByVal item As T)

		Public Event Removed(ByVal item As T)

		Public Event Changed(ByVal item As T)

		''' <summary>
		''' While True, every add, insert, remove and clear throws InvalidOperationException.
		''' </summary>
		Protected mIsLocked As Boolean

		''' <summary>
		''' Initializes a new instance of the <see cref="IndexedReadOnlyCollection(Of T)" /> class that is empty and does not have an assigned owner.
		''' </summary>
		''' <remarks></remarks>
		Public Sub New()
			MyBase.new()
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="IndexedReadOnlyCollection(Of T)" /> class that is empty and has the specified <paramref name="owner" />.
		''' </summary>
		''' <param name="owner">The owner of <paramref name="owner" />.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal owner As Object)
			MyBase.New(owner)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="IndexedReadOnlyCollection(Of T)" /> class that contains values copied from the specified list and has sufficient capacity to accommodate the number of elements copied.
		''' </summary>
		''' <param name="items">The list to copy elements from.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal ParamArray items As T())
			MyBase.new(items)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="IndexedReadOnlyCollection(Of T)" /> class that has the specified <paramref name="owner" /> and contains values copied from the specified list and has sufficient capacity to accommodate the number of elements copied.
		''' </summary>
		''' <param name="owner">The owner of <paramref name="owner" />.</param>
		''' <param name="items">The list to copy elements from.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal owner As Object, ByVal ParamArray items As T())
			MyBase.New(owner, items)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="IndexedReadOnlyCollection(Of T)" /> class that contains values copied from the specified list and has sufficient capacity to accommodate the number of elements copied.
		''' </summary>
		''' <param name="items">The list to copy elements from.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal items As ICollection)
			MyBase.New(items)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="IndexedReadOnlyCollection(Of T)" /> class that has the specified <paramref name="owner" /> and contains values copied from the specified list and has sufficient capacity to accommodate the number of elements copied.
		''' </summary>
		''' <param name="owner">The owner of <paramref name="owner" />.</param>
		''' <param name="items">The list to copy elements from.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal owner As Object, ByVal items As ICollection)
			MyBase.New(owner, items)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="IndexedReadOnlyCollection(Of T)" /> class that contains values copied from the specified list and has sufficient capacity to accommodate the number of elements copied.
		''' </summary>
		''' <param name="items">The list to copy elements from.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal items As IEnumerable)
			MyBase.New(items)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="IndexedReadOnlyCollection(Of T)" /> class that has the specified <paramref name="owner" /> and contains values copied from the specified list and has sufficient capacity to accommodate the number of elements copied.
		''' </summary>
		''' <param name="owner">The owner of <paramref name="owner" />.</param>
		''' <param name="items">The list to copy elements from.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal owner As Object, ByVal items As IEnumerable)
			MyBase.New(owner, items)
		End Sub

		''' <summary>
		''' Sorting moves items, so every stored index is rewritten. A count of 0 means through the
		''' end.
		''' </summary>
		Private Sub OnCollectionSorted(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Sorted
			Me.Reindex(0, 0)
		End Sub

		Protected Overrides Function _Add(ByVal Item As T) As Integer
			If Me.CheckLock Then
				Return MyBase._Add(Item)
			End If
		End Function

		Protected Overrides Function _Insert(ByVal index As Integer, ByVal Item As T) As Boolean
			If Me.CheckLock Then
				Return MyBase._Insert(index, Item)
			End If
		End Function

		Protected Overrides Function _RemoveAt(ByVal index As Integer) As T
			If Me.CheckLock Then
				Return MyBase._RemoveAt(index)
			End If
		End Function

		''' <summary>
		''' Looks the key up with Find and returns the removed position, or -1 with nothing removed.
		''' </summary>
		Protected Overridable Overloads Function _Remove(ByVal key As String) As Integer
			Dim nIndex As Integer = Me.Find(CObj(key))

			If 0 <= nIndex Then
				Call Me._RemoveAt(nIndex)
			End If

			Return nIndex
		End Function

		Protected Overrides Sub _Clear()
			If Me.CheckLock Then
				MyBase._Clear()
			End If
		End Sub

		''' <summary>
		''' Changes from items that are not a T raise no event.
		''' </summary>
		Private Sub OnItemChanged(ByVal Item As IndexedObjectBase)
			If GetType(T).IsInstanceOfType(Item) Then
				RaiseEvent Changed(CType(Item, T))
			End If
		End Sub

		''' <summary>
		''' Unowned items are accepted. Nothing and items already in this collection are silently
		''' skipped, so duplicate adds are no-ops. Items owned by another collection throw.
		''' </summary>
		Protected Overrides Function QueryAdding(ByVal Item As T) As Boolean
			If (Item IsNot Nothing) AndAlso (Item.Collection Is Nothing) Then
				RaiseEvent Adding(Item)
				Return True
			ElseIf (Item Is Nothing) OrElse (Item.Collection Is Me) Then
				Return False
			Else
				Throw New ArgumentException("item is already associated with a collection")
			End If
		End Function

		''' <summary>
		''' Detaching first resets the item's index to -1 and frees it to join another collection.
		''' </summary>
		Protected Overrides Function QueryRemoving(ByVal Item As T) As Boolean
			' Don't stop someone removing an item but disassociate it
			If Item IsNot Nothing Then
				Item.Disassociate()
			End If
			Return True
		End Function

		''' <summary>
		''' New items get consecutive indexes from index, then everything after is renumbered.
		''' Example: inserting 2 items at 3 into 5 gives the new items 3 and 4, and the old items 3
		''' and 4 become 5 and 6.
		''' </summary>
		Protected Overrides Sub NotifyAdded(ByVal index As Integer, ByVal items As T())
			Dim nIndex As Integer = index

			For Each oItem As T In items
				oItem.Associate(Me, AddressOf Me.OnItemChanged, nIndex)
				nIndex = nIndex + 1
				RaiseEvent Added(oItem)
			Next
			Me.Reindex(index)
		End Sub

		Protected Overrides Sub NotifyRemoved(ByVal index As Integer, ByVal items As T())
			' Items after the removal point have shifted down, so their indexes are renumbered
			' before Removed fires.
			Me.Reindex(index)

			For Each oItem As T In items
				RaiseEvent Removed(oItem)
			Next
		End Sub

		''' <summary>
		''' An nCount of 0 means through the end. Example: Count 7, start 3, nCount 0 renumbers 3 to
		''' 6. start = Count is allowed and does nothing.
		''' </summary>
		Protected Sub Reindex(Optional ByVal start As Integer = 0, Optional ByVal nCount As Integer = 0)
			If (start < 0) OrElse (Me.Count < start) Then
				Throw New ArgumentOutOfRangeException("start is out of range")
			End If

			If Me.Count <> start Then
				If (nCount < 0) OrElse (Me.Count - start < nCount) Then
					Throw New ArgumentOutOfRangeException("count")
				End If

				If nCount = 0 Then
					nCount = Me.Count - start
				End If

				For nIndex As Integer = start To start + nCount - 1
					Dim oItem As T = Me.Item(nIndex)

					' Nothing entries are skipped.
					If Not oItem Is Nothing Then
						oItem.SetIndex(nIndex)
					End If
				Next
			End If
		End Sub

		''' <summary>
		''' Throws instead of returning False, so callers never see a False result.
		''' </summary>
		Private Function CheckLock() As Boolean
			If Me.mIsLocked Then
				Throw New InvalidOperationException(String.Format("{0} collection is locked", GetType(T).Name))
			Else
				Return True
			End If
		End Function

	End Class

End Namespace

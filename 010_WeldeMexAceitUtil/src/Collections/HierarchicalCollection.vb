' Keeps typed hierarchical items and searches them and their nested children by key. Option
' Compare Text makes the key test in FindDescendent case-insensitive. The mutators forward to the
' protected base methods, so a locked collection throws, and the interface members adapt typed
' items to IHierarchicalObject.
Option Compare Text
Option Strict On
Option Explicit On
Option Infer Off


Namespace Collections

	''' <summary>
	''' Represents a strongly typed collection of hierarchical objects that can be accessed by key.
	''' </summary>
	''' <typeparam name="T"></typeparam>
	''' <remarks></remarks>
	Public Class HierarchicalCollection(Of T As HierarchicalObjectBase)
		Inherits IndexedReadOnlyCollection(Of T)
		Implements IHierarchicalCollection

		Public Sub New()
			MyBase.New()
		End Sub

		Private ReadOnly Property HierarchicalObject_Item(ByVal Index As Integer) As IHierarchicalObject Implements IHierarchicalCollection.Item
			Get
				Return Me.Item(Index)
			End Get
		End Property

		''' <summary>
		''' The hierarchical object that owns this collection, if any.
		''' </summary>
		Private ReadOnly Property HierarchicalObject_Parent() As IHierarchicalObject Implements IHierarchicalCollection.Parent
			Get
				' Nothing when there is no owner or the owner is not a hierarchical object.
				Return TryCast(Me.Owner, IHierarchicalObject)
			End Get
		End Property

		Public Overloads Function Add(ByVal item As T) As Integer
			Return Me._Add(item)
		End Function

		Public Overloads Sub RemoveAt(ByVal index As Integer)
			Call Me._RemoveAt(index)
		End Sub

		Public Overloads Function Remove(ByVal key As String) As Integer
			Return Me._Remove(key)
		End Function

		Public Overloads Sub Clear()
			Call Me._Clear()
		End Sub

		''' <summary>
		''' Items that are not of type T give -1 at once, without any search.
		''' </summary>
		Public Overloads Function IndexOf(ByVal Item As IHierarchicalObject) As Integer Implements IHierarchicalCollection.IndexOf
			If TypeOf Item Is T Then
				Return Me.IndexOf(CType(Item, T))
			Else
				Return -1
			End If
		End Function

		''' <summary>
		''' Returns Nothing when no item has the key or the matching item is not a T.
		''' </summary>
		Public Function Descendent(ByVal key As String) As T
			Dim oDependent As IHierarchicalObject = FindDescendent(Me, key)

			If TypeOf oDependent Is T Then
				Return CType(oDependent, T)
			End If
		End Function

		''' <summary>
		''' Searches depth-first in pre-order: each item's key is tested before its Children are
		''' searched, so the first match in tree order wins. Reading Children may build them through
		''' the object's factory. Items not derived from HierarchicalObjectBase are skipped together
		''' with their subtrees.
		''' </summary>
		Private Function FindDescendent(ByVal collection As IHierarchicalCollection, ByVal key As String) As IHierarchicalObject
			For Each oItem As IHierarchicalObject In collection
				If TypeOf oItem Is HierarchicalObjectBase Then
					Dim hierarchicalObject As HierarchicalObjectBase = CType(oItem, HierarchicalObjectBase)

					If hierarchicalObject.Key = key Then
						Return hierarchicalObject
					Else
						Dim oDescendent As IHierarchicalObject = Me.FindDescendent(oItem.Children, key)

						If oDescendent IsNot Nothing Then
							Return oDescendent
						End If
					End If
				End If
			Next
		End Function

	End Class

End Namespace

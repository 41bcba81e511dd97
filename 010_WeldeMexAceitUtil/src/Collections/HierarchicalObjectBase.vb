Option Strict On
Option Explicit On
Option Infer Off

Namespace Collections

	''' <summary>
	''' Represents a hierarchical object.
	''' </summary>
	Public MustInherit Class HierarchicalObjectBase
		Inherits IndexedObjectBase
		Implements IHierarchicalObject

		''' <summary>
		''' Parent and children are loaded lazily through mObjectFactory. Each flag records that its
		''' slot is final, so it is never reloaded or replaced.
		''' </summary>
		Private mParent As HierarchicalObjectBase
		Private mChildren As IHierarchicalCollection

		Private mHasExpandedParent As Boolean
		Private mHasExpandedChildren As Boolean

		Private mObjectFactory As IHierarchicalObjectFactory

		''' <summary>
		''' Returns the object that follows the given object in document/tree order.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function GetNextObject(ByVal o As HierarchicalObjectBase) As HierarchicalObjectBase
			' With no root, the search climbs to the top of the tree.
			Return GetNextObject(o, Nothing)
		End Function

		''' <summary>
		''' Returns the object that follows the given object in the given root collection in document/tree order.
		''' </summary>
		''' <param name="o"></param>
		''' <param name="root"></param>
		''' <returns></returns>
		''' <remarks>If <paramref name="root" /> is not given then function expands the tree until it finds object that could follow the given object</remarks>
		Public Shared Function GetNextObject(ByVal o As HierarchicalObjectBase, ByVal root As IHierarchicalCollection) As HierarchicalObjectBase
			' Pre-order successor: first child, else next sibling, else the next sibling of the
			' nearest ancestor that has one. Example: for A(A1, A2) followed by B, the successor
			' of A2 is B.
			If o IsNot Nothing Then
				'First traverse down a level
				If o.Children.Count > 0 Then
					' Reading Children here may call the factory to load them.
					Dim oDown As IHierarchicalObject = o.Children.Item(0)

					If TypeOf oDown Is HierarchicalObjectBase Then
						Return CType(oDown, HierarchicalObjectBase)
					End If
				End If

				'Then try traverse across a level
				Do
					' Relies on Index being the position in Collection. GetSibling returns Nothing
					' past the last item.
					Dim oAcross As HierarchicalObjectBase = o.GetSibling(o.Index + 1)

					If oAcross IsNot Nothing Then
						Return oAcross
					End If

					'Then try traverse up a level
					If (root Is Nothing) OrElse (o.Collection IsNot root) Then
						o = o.Parent
					Else
						o = Nothing
					End If

				Loop While o IsNot Nothing
			End If
		End Function

		''' <summary>
		''' Returns the object that precedes the given object in document/tree order.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function GetPreviousObject(ByVal o As HierarchicalObjectBase) As HierarchicalObjectBase
			Return GetPreviousObject(o, Nothing)
		End Function

		''' <summary>
		''' Returns the object that precedes the given object in the given root collection in document/tree order.
		''' </summary>
		''' <param name="o"></param>
		''' <param name="root"></param>
		''' <returns>Parent object can be returned only if <paramref name="o" /> is a direct member of <paramref name="root" /> collection</returns>
		''' <remarks></remarks>
		Public Shared Function GetPreviousObject(ByVal o As HierarchicalObjectBase, ByVal root As IHierarchicalCollection) As HierarchicalObjectBase
			' Pre-order predecessor: the parent for a first child, otherwise the deepest last
			' descendant of the previous sibling. Example: for A(A1, A2) followed by B, the
			' predecessor of B is A2.
			If o IsNot Nothing Then
				' An unassociated object has Index -1 and matches neither branch, so the result is
				' Nothing.
				If o.Index = 0 Then
					'first index here
					If (root Is Nothing) OrElse (o.Collection IsNot root) Then
						Return o.Parent
					Else
						Return Nothing
					End If
				ElseIf o.Index > 0 Then
					Dim oAcross As IHierarchicalObject = o.GetSibling(o.Index - 1)

					Do While (oAcross IsNot Nothing) AndAlso (oAcross.Children.Count > 0)
						oAcross = oAcross.Children.Item(oAcross.Children.Count - 1)
					Loop

					If TypeOf oAcross Is HierarchicalObjectBase Then
						Return CType(oAcross, HierarchicalObjectBase)
					End If
				End If
			End If
		End Function

		''' <summary>
		''' With no factory, Parent stays Nothing and Children becomes an empty collection on first
		''' read.
		''' </summary>
		Protected Sub New()
			Me.New(Nothing)
		End Sub

		''' <summary>
		''' Creates a new object which is not associated with a parent or children collection.
		''' </summary>
		''' <param name="objectFactory"></param>
		''' <remarks></remarks>
		Protected Sub New(ByVal objectFactory As IHierarchicalObjectFactory)
			'Does not associate with parent or children so automatically expand them
			Me.mObjectFactory = objectFactory
		End Sub

		''' <summary>
		''' Creates a new object which is associated with the given parent and a new children collection.
		''' </summary>
		''' <param name="objectFactory"></param>
		''' <param name="parent"></param>
		''' <remarks></remarks>
		Protected Sub New(ByVal objectFactory As IHierarchicalObjectFactory, ByVal parent As HierarchicalObjectBase)
			Me.New(objectFactory)

			'Should not expand parent in this case or will end up in infinite recursion with factory
			Me.mHasExpandedParent = True
			Me.mParent = parent
		End Sub

		''' <summary>
		''' Creates a new object which is associated with a new parent collection and the given children collection.
		''' </summary>
		''' <param name="objectFactory"></param>
		''' <param name="children"></param>
		''' <remarks></remarks>
		Protected Sub New(ByVal objectFactory As IHierarchicalObjectFactory, ByVal children As IHierarchicalCollection)
			Me.New(objectFactory)

			' Marking children as expanded keeps the Children getter from ever calling the factory
			' for them.
			Me.mHasExpandedChildren = True

			If children IsNot Nothing Then
				' Assign to given collection
				Me.mChildren = children
			Else
				' Create empty collection
				Me.mChildren = New HierarchicalCollection(Of HierarchicalObjectBase)()
			End If
		End Sub

		''' <summary>
		''' Creates a new object which is associated with the given parent and the given children collection.
		''' </summary>
		''' <param name="objectFactory"></param>
		''' <param name="parent"></param>
		''' <param name="children"></param>
		''' <remarks></remarks>
		Protected Sub New(ByVal objectFactory As IHierarchicalObjectFactory, ByVal parent As HierarchicalObjectBase, ByVal children As IHierarchicalCollection)
			Me.New(objectFactory)

			Me.mHasExpandedParent = True
			Me.mParent = parent

			Me.mHasExpandedChildren = True

			If children IsNot Nothing Then
				' Assign to given collection
				Me.mChildren = children
			Else
				' Create empty collection
				Me.mChildren = New HierarchicalCollection(Of HierarchicalObjectBase)()
			End If
		End Sub

		''' <summary>
		''' Gets or sets this object's parent.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property Parent() As HierarchicalObjectBase
			Get
				' The flag is set before the factory call so that a factory reading Parent again
				' does not recurse. A Nothing result is never retried.
				If Not Me.mHasExpandedParent Then
					Me.mHasExpandedParent = True

					If Not Me.mObjectFactory Is Nothing Then
						Dim oParent As IHierarchicalObject = Me.mObjectFactory.GetParentObject(Me)

						' A result that is not HierarchicalObjectBase is ignored and Parent stays
						' Nothing.
						If TypeOf oParent Is HierarchicalObjectBase Then
							Me.mParent = CType(oParent, HierarchicalObjectBase)
						End If
					End If
				End If

				Return Me.mParent
			End Get
			Set(ByVal value As HierarchicalObjectBase)
				' The parent can be set only once, and only if the getter has not run yet.
				If Me.mHasExpandedParent Then
					Throw New InvalidOperationException("Parent cannot be changed once expanded or set.")
				End If

				Me.mHasExpandedParent = True
				Me.mParent = value
			End Set
		End Property

		''' <summary>
		''' Gets the hierarchy of this objects parents.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public ReadOnly Property Ancestors() As System.Collections.ICollection
			Get
				' The list runs from the nearest parent to the root. Each step may call the
				' factory.
				Dim oAncestors As New ArrayList()
				Dim oParent As HierarchicalObjectBase = Me.Parent

				Do While oParent IsNot Nothing
					oAncestors.Add(oParent)
					oParent = oParent.Parent
				Loop

				Return oAncestors
			End Get
		End Property

		''' <summary>
		''' Gets or sets the collection of objects that are children to this object.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property Children() As IHierarchicalCollection
			Get
				' The flag is set before loading, so the factory is asked at most once.
				If Not Me.mHasExpandedChildren Then
					Me.mHasExpandedChildren = True

					If Me.mObjectFactory IsNot Nothing Then
						Me.mChildren = Me.mObjectFactory.GetChildObjects(Me)
					Else
						Me.mChildren = New HierarchicalCollection(Of HierarchicalObjectBase)()
					End If
				End If

				Return Me.mChildren
			End Get
			Set(value As IHierarchicalCollection)
				If Me.mHasExpandedChildren Then
					Throw New InvalidOperationException("Children cannot be changed once expanded or set.")
				End If

				' Assigning Nothing is ignored and leaves the children unexpanded, so the getter
				' still loads them lazily.
				If value IsNot Nothing Then
					Me.mHasExpandedChildren = True
					Me.mChildren = value
				End If
			End Set
		End Property

		''' <summary>
		''' This is the collection holding this object, not a list built from the parent. It is
		''' Nothing when the holder is not an IHierarchicalCollection.
		''' </summary>
		Public ReadOnly Property Siblings() As IHierarchicalCollection
			Get
				Dim oParent As IHierarchicalObject = Me.Parent
				Dim oCollection As Object = Me.Collection

				If TypeOf oCollection Is IHierarchicalCollection Then
					Return CType(oCollection, IHierarchicalCollection)
				End If
			End Get
		End Property

		''' <summary>
		''' Returns whether this object is an ancestor to the given object.
		''' </summary>
		''' <param name="o"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function IsAncestor(ByVal o As HierarchicalObjectBase) As Boolean
			' The check is strict, so an object is never its own ancestor. The result is False
			' when the parent chain ends.
			Dim oParent As HierarchicalObjectBase = o

			Do While oParent IsNot Nothing
				oParent = oParent.Parent

				If Me Is oParent Then
					Return True
				End If
			Loop
		End Function

		''' <summary>
		''' Gets the object at the given index that shares a parent with this object.
		''' </summary>
		''' <param name="index"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Function GetSibling(ByVal index As Integer) As HierarchicalObjectBase
			' This object must belong to an IHierarchicalCollection. An out-of-range index yields
			' Nothing.
			Dim oCollection As IHierarchicalCollection = Me.Siblings

			If (0 <= index) AndAlso (index < oCollection.Count) Then
				Dim oSibling As IHierarchicalObject = oCollection(index)

				If TypeOf oSibling Is HierarchicalObjectBase Then
					Return CType(oSibling, HierarchicalObjectBase)
				End If
			End If
		End Function

		''' <summary>
		''' Gets or sets the collection of objects that are children to this object.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Private ReadOnly Property HierarchicalObject_Children() As IHierarchicalCollection Implements IHierarchicalObject.Children
			Get
				Return Me.Children
			End Get
		End Property

		''' <summary>
		''' Gets or sets this object's parent.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Private ReadOnly Property HierarchicalObject_Parent() As IHierarchicalObject Implements IHierarchicalObject.Parent
			Get
				Return Me.Parent
			End Get
		End Property

		Private ReadOnly Property HierarchicalObject_Siblings() As IHierarchicalCollection Implements IHierarchicalObject.Siblings
			Get
				Return Me.Siblings
			End Get
		End Property

	End Class

End Namespace

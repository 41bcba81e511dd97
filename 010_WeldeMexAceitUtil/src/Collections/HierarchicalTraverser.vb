Option Strict On
Option Explicit On
Option Infer Off

Namespace Collections

	''' <summary>
	''' Provides a mechanism for iteration over hierarchical models.
	''' </summary>
	''' <remarks></remarks>
	Public Class HierarchicalTraverser
		Implements IEnumerator, IEnumerable

		Private mRoot As IHierarchicalCollection
		Private mCurrentObject As IHierarchicalObject
		Private mIsBeforeFirst As Boolean = True
		Private mPattern As HierarchicalPatternEnum

		''' <summary>
		''' Traverses the hierarchy of objects contained in a given object hierarchy in a given traversal pattern.
		''' </summary>
		''' <param name="root"></param>
		''' <remarks>Traversals begin by enumerating the root object in <paramref name="root"/>. The root object is only enumerated if <paramref name="root"/> contains the
		''' object.</remarks>
		Public Sub New(ByVal root As IHierarchicalCollection)
			Me.New(root, HierarchicalPatternEnum.PreOrder)
		End Sub

		''' <summary>
		''' Traverses the hierarchy of objects contained in a given object hierarchy in a given pattern.
		''' </summary>
		''' <param name="root"></param>
		''' <param name="pattern">The traversal pattern to be applied.</param>
		''' <remarks>Traversals begin by enumerating root object in <paramref name="root"/>. The root object
		''' only enumerated if <paramref name="root"/> contains the object.</remarks>
		Public Sub New(ByVal root As IHierarchicalCollection, ByVal pattern As HierarchicalPatternEnum)
			' Only PreOrder is accepted. The other patterns fail with different exception types
			' depending on whether they are unsupported, unimplemented or unknown.
			If root Is Nothing Then
				Throw New ArgumentNullException("root")
			ElseIf pattern = HierarchicalPatternEnum.InOrder Then
				Throw New NotSupportedException("In-order traversals can only be used with binary trees")
			ElseIf pattern = HierarchicalPatternEnum.PostOrder Then
				Throw New NotImplementedException("Post-order traversal is not implemented")
			ElseIf pattern = HierarchicalPatternEnum.DepthOrder Then
				Throw New NotImplementedException("Depth-order traversal is not implemented")
			ElseIf pattern <> HierarchicalPatternEnum.PreOrder Then
				Throw New ArgumentException("Invalid traversal pattern")
			End If

			mRoot = root
			mPattern = pattern
		End Sub

		''' <summary>
		''' Gets the current object.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
			Get
				' Per the IEnumerator contract, Current throws before the first MoveNext and after
				' the end.
				If mCurrentObject Is Nothing Then
					Throw New InvalidOperationException
				Else
					Return CObj(mCurrentObject)
				End If
			End Get
		End Property

		''' <summary>
		''' Moves to the next object.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
			' The first call starts at root(0). Later calls step in pre-order from the current
			' object, and an empty root yields False.
			If mCurrentObject Is Nothing Then
				If mIsBeforeFirst AndAlso (mRoot IsNot Nothing) Then
					mIsBeforeFirst = False
					' Get first object by asking for the root object
					If mRoot.Count > 0 Then
						' Start with first object in given collection
						mCurrentObject = mRoot(0)
					End If
				End If
			Else
				' Get next object relative to the current object
				mCurrentObject = Me.GetNextObject(mCurrentObject, mRoot)
			End If

			Return (mCurrentObject IsNot Nothing)
		End Function

		''' <summary>
		''' Resets to first object.
		''' </summary>
		''' <remarks></remarks>
		Public Sub Reset() Implements System.Collections.IEnumerator.Reset
			mCurrentObject = Nothing
			mIsBeforeFirst = True
		End Sub

		''' <summary>
		''' Gets the enumerator for the current object.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			' The traverser is its own enumerator, so every enumeration shares one position until
			' Reset is called.
			Return Me
		End Function

		''' <summary>
		''' Returns the object that follows the given object in document/tree order.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Function GetNextObject(ByVal o As IHierarchicalObject) As IHierarchicalObject
			Return Me.GetNextObject(o, Nothing)
		End Function

		''' <summary>
		''' Returns the object that follows the given object in the given root collection in document/tree order.
		''' </summary>
		''' <param name="o"></param>
		''' <param name="root"></param>
		''' <returns></returns>
		''' <remarks>If <paramref name="root" /> is not given then function expands the tree until it finds object that could follow the given object</remarks>
		Private Function GetNextObject(ByVal o As IHierarchicalObject, ByVal root As IHierarchicalCollection) As IHierarchicalObject
			' Same walk as HierarchicalObjectBase.GetNextObject, but position comes from
			' Siblings.IndexOf instead of Index. This lets it work on any IHierarchicalObject.
			If o IsNot Nothing Then
				'First traverse down a level
				If o.Children.Count > 0 Then
					Return o.Children.Item(0)
				End If

				'Then try traverse across a level
				Do
					Dim nIndex As Integer = o.Siblings.IndexOf(o)

					Dim oAcross As IHierarchicalObject = Me.GetSibling(o, nIndex + 1)

					If oAcross IsNot Nothing Then
						Return oAcross
					End If

					'Then try traverse up a level
					If (root Is Nothing) OrElse (o.Siblings IsNot root) Then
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
		Public Function GetPreviousObject(ByVal o As IHierarchicalObject) As IHierarchicalObject
			Return Me.GetPreviousObject(o, Nothing)
		End Function

		''' <summary>
		''' Returns the object that precedes the given object in the given root collection in document/tree order.
		''' </summary>
		''' <param name="o"></param>
		''' <param name="root"></param>
		''' <returns>Parent object can be returned only if <paramref name="o" /> is a direct member of <paramref name="root" /> collection</returns>
		''' <remarks></remarks>
		Public Function GetPreviousObject(ByVal o As IHierarchicalObject, ByVal root As IHierarchicalCollection) As IHierarchicalObject
			' Mirrors HierarchicalObjectBase.GetPreviousObject, locating o by Siblings.IndexOf.
			If o IsNot Nothing Then
				Dim nIndex As Integer = o.Siblings.IndexOf(o)

				If nIndex = 0 Then
					'first index here
					If (root Is Nothing) OrElse (o.Siblings IsNot root) Then
						Return o.Parent
					Else
						Return Nothing
					End If
				ElseIf nIndex > 0 Then
					o = Me.GetSibling(o, nIndex - 1)

					Do While (o IsNot Nothing) AndAlso (o.Children.Count > 0)
						o = o.Children.Item(o.Children.Count - 1)
					Loop

					Return o
				End If
			End If
		End Function

		''' <summary>
		''' Gets the object at the given index that shares a parent with this object.
		''' </summary>
		''' <param name="index"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Function GetSibling(ByVal o As IHierarchicalObject, ByVal index As Integer) As IHierarchicalObject
			' o must have a non-Nothing Siblings collection. An out-of-range index yields Nothing.
			Dim c As IHierarchicalCollection = o.Siblings

			If (0 <= index) AndAlso (index < c.Count) Then
				Return c(index)
			End If
		End Function

	End Class

End Namespace

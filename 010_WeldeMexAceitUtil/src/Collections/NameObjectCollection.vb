Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Specialized

Namespace Collections

	''' <summary>
	''' Built on NameObjectCollectionBase, whose default constructor compares names
	''' case-insensitively. The same name may be added more than once.
	''' </summary>
	Public Class NameObjectCollection
		Inherits NameObjectCollectionBase

		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Gets the key of the element at the specified index in this collection.
		''' </summary>
		''' <param name="index">An <see cref="T:System.Int32" /> index of the key to get from this collection.</param>
		''' <value></value>
		''' <returns>
		''' The key of the element at the specified index in this collection.
		''' </returns>
		''' <remarks></remarks>
		Default Public ReadOnly Property Key(ByVal index As Integer) As String
			Get
				Return MyBase.BaseGetKey(index)
			End Get
		End Property

		''' <summary>
		''' Gets or sets the element with the specified key from this collection.
		''' </summary>
		''' <param name="index">An <see cref="T:System.Int32" /> key of the element to get from this collection.</param>
		''' <value></value>
		''' <returns>
		''' The element with the specified key from this collection.
		''' </returns>
		''' <remarks></remarks>
		Public Property Item(ByVal index As Integer) As Object
			Get
				Return MyBase.BaseGet(index)
			End Get
			Set(ByVal value As Object)
				MyBase.BaseSet(index, value)
			End Set
		End Property

		''' <summary>
		''' Gets or sets the element with the specified key from this collection.
		''' </summary>
		''' <param name="name">A <see cref="T:System.String"/> key of the element to get from this collection.</param>
		''' <value></value>
		''' <returns>
		''' The element with the specified key from this collection.
		''' </returns>
		''' <remarks></remarks>
		Public Property Item(ByVal name As String) As Object
			Get
				' Returns the first value stored under name, or Nothing if none exists. Nothing is
				' also returned when the stored value itself is Nothing.
				Return MyBase.BaseGet(name)
			End Get
			Set(ByVal value As Object)
				' Overwrites the first entry with this name, or adds one if none exists.
				MyBase.BaseSet(name, value)
			End Set
		End Property

		''' <summary>
		''' Matches by reference identity, not equality.
		''' </summary>
		Public Overloads Function Find(ByVal value As Object) As Integer
			Dim i As Integer

			For i = 0 To MyBase.Count - 1
				If value Is MyBase.BaseGet(i) Then
					Return i
				End If
			Next

			Return -1
		End Function

		''' <summary>
		''' value must not be Nothing, since CompareTo is called on it. An IComparable argument
		''' binds to this overload rather than the identity search.
		''' </summary>
		Public Overloads Function Find(ByVal value As IComparable) As Integer
			Dim i As Integer

			For i = 0 To MyBase.Count - 1
				If value.CompareTo(MyBase.BaseGet(i)) = 0 Then
					Return i
				End If
			Next

			Return -1
		End Function

		Public Overloads Function Find(ByVal value As Object, ByVal comparer As System.Collections.IComparer) As Integer
			Dim i As Integer

			For i = 0 To MyBase.Count - 1
				' Me.Item(i) is the value at i, not the key.
				If comparer.Compare(value, Me.Item(i)) = 0 Then
					Return i
				End If
			Next

			Return -1
		End Function

		''' <summary>
		''' Gets the index of the given item.
		''' </summary>
		''' <param name="name">The key of the item for which to get the index.</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function IndexOf(ByVal name As String) As Integer
			Return Strings.FindCaseInsensitive(MyBase.BaseGetAllKeys, name)
		End Function

		''' <summary>
		''' Gets the object at the given index in this collection.
		''' </summary>
		''' <param name="name">The key of the object to get. </param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function [Get](ByVal name As String) As Object
			Return MyBase.BaseGet(name)
		End Function

		''' <summary>
		''' Gets the object at the given index in this collection.
		''' </summary>
		''' <param name="index">The index of the object to get. </param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function [Get](ByVal index As Integer) As Object
			Return MyBase.BaseGet(index)
		End Function

		''' <summary>
		''' Adds the given tuple to the collection.
		''' </summary>
		''' <param name="name"></param>
		''' <param name="value"></param>
		''' <remarks></remarks>
		Public Sub Add(ByVal name As String, ByVal value As Object)
			' Duplicate names are kept as separate entries.
			MyBase.BaseAdd(name, value)
		End Sub

		Public Sub Remove(ByVal name As String)
			' Removes every entry with this name.
			MyBase.BaseRemove(name)
		End Sub

		Public Sub RemoveAt(ByVal index As Integer)
			MyBase.BaseRemoveAt(index)
		End Sub

		Public Sub Clear()
			MyBase.BaseClear()
		End Sub

		Public Function GetAllValues() As Object()
			' Returns a new array, so later changes to the collection do not show in it.
			Return MyBase.BaseGetAllValues()
		End Function

		Public Function GetAllKeys() As String()
			Return MyBase.BaseGetAllKeys()
		End Function

	End Class

End Namespace

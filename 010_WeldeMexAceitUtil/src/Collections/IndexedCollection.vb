' Exposes the protected add, insert and remove operations of the indexed base collection as public
' overridable members, and can build new items from a key through an optional factory delegate.
' Every mutation goes through the base, which keeps item indexes and raises its events, and a
' locked collection throws.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Generic
Imports Microsoft.VisualBasic

Namespace Collections

	''' <summary>
	''' Represents a strongly typed collection of objects that can be accessed by index.
	''' </summary>
	''' <typeparam name="T"></typeparam>
	''' <remarks></remarks>
	Public Class IndexedCollection(Of T As IndexedObjectBase)
		Inherits IndexedReadOnlyCollection(Of T)

		''' <summary>
		''' Add(key) calls this to create an item and then adds the returned item to this
		''' collection.
		''' </summary>
		Public Delegate Function ItemFactory(ByVal key As String) As T

		Private mItemFactory As ItemFactory

		Public Sub New()
			MyBase.New
		End Sub

		Public Sub New(ByVal owner As Object)
			MyBase.New(owner)
		End Sub

		Public Sub New(ByVal itemFactory As ItemFactory)
			MyBase.New()
			Me.mItemFactory = itemFactory
		End Sub

		Public Sub New(ByVal owner As Object, ByVal itemFactory As ItemFactory)
			MyBase.New(owner)
			Me.mItemFactory = itemFactory
		End Sub

		Public Sub New(ByVal ParamArray values As T())
			MyBase.New(values)
		End Sub

		Public Sub New(ByVal owner As Object, ByVal ParamArray values As T())
			MyBase.New(owner, values)
		End Sub

		Public Sub New(ByVal values As IEnumerable)
			MyBase.New(values)
		End Sub

		Public Sub New(ByVal owner As Object, ByVal values As IEnumerable)
			MyBase.New(owner, values)
		End Sub

		''' <summary>
		''' Creates an item with an empty key, so it also needs the factory.
		''' </summary>
		Public Overridable Overloads Function Add() As T
			Return Me.Add(String.Empty)
		End Function

		''' <summary>
		''' Without a factory this throws InvalidOperationException, and the message names type T.
		''' </summary>
		Public Overridable Overloads Function Add(ByVal key As String) As T
			If Me.mItemFactory IsNot Nothing Then
				Dim oItem As T = Me.mItemFactory(key)

				Call Me._Add(oItem)

				Return oItem
			ElseIf Me.mItemFactory Is Nothing Then
				Throw New InvalidOperationException(String.Format("{0} factory not provided", GetType(T).Name))
			End If
		End Function

		Public Overridable Overloads Function Add(ByVal item As T) As Integer
			Return Me._Add(item)
		End Function

		Public Overridable Overloads Sub AddRange(ByVal ParamArray items As T())
			Call Me._AddRange(items)
		End Sub

		Public Overridable Overloads Sub AddRange(ByVal items As IEnumerable)
			MyBase._AddRange(items)
		End Sub

		Public Overridable Overloads Sub Insert(ByVal index As Integer, ByVal item As T)
			Call Me._Insert(index, item)
		End Sub

		Public Overridable Overloads Sub RemoveAt(ByVal index As Integer)
			Call Me._RemoveAt(index)
		End Sub

		Public Overridable Overloads Function Remove(ByVal item As T) As Integer
			Return Me._Remove(item)
		End Function

		''' <summary>
		''' Returns the index the matching item held. When no key matches, it returns the negative
		''' lookup result and removes nothing.
		''' </summary>
		Public Overridable Overloads Function Remove(ByVal key As String) As Integer
			Return Me._Remove(key)
		End Function

		Public Overridable Overloads Sub Clear()
			Call Me._Clear()
		End Sub

	End Class

End Namespace

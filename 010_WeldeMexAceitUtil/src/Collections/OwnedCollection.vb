Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace Collections
''' <summary>
''' A collection of objects which are owned by another object
''' </summary>
''' <typeparam name="T">The type of collection, must derive from IndexedObjectBase</typeparam>
''' <typeparam name="O">The type of owner</typeparam>
''' <remarks>The owner is typed to allow conversion to the correctly typed owner</remarks>
Public Class OwnedCollection(Of T As IndexedObjectBase, O)
    Inherits IndexedReadOnlyCollection(Of T)

    ''' <summary>
    ''' Set once in the constructor and never reassigned; never Nothing for a reference type.
    ''' </summary>
    Private mOwner As O

    ''' <summary>
    ''' Create an instance of the collection
    ''' </summary>
    ''' <param name="owner">The owner</param>
    ''' <remarks>Note that the reference to the owner may also be assigned to a typed value, such as 
    ''' CType(value.Owner, T)</remarks>
    Public Sub New(ByVal owner As O)
        MyBase.New()

        'Cannot create without an owner
        If owner Is Nothing Then Throw New ArgumentNullException("owner")
        mOwner = owner

    End Sub

    ''' <summary>
    ''' Gets a reference to the owner
    ''' </summary>
    Public ReadOnly Property Owner() As O
        Get
            Return mOwner
        End Get
    End Property

    ''' <summary>
    ''' Adds an item to the collection
    ''' </summary>
    ''' <returns>The index of the newly added item</returns>
    Public Overridable Overloads Function Add(ByVal item As T) As Integer

        ' These public members give outside callers the underscore mutators of the base
        ' collection.
        Return _Add(item)

    End Function

    ''' <summary>
    ''' Add the elements in the list to the end of the collection
    ''' </summary>
    ''' <param name="items">The array to insert</param>
    ''' <remarks>This call adds each item in the order from index zero of the array
    ''' and in so doing is not at all thread-save. In this regard the collection is 
    ''' not different from most other collections.</remarks>
    Public Overridable Overloads Sub AddRange(ByVal items() As T)

        _AddRange(items)

    End Sub

    ''' <summary>
    ''' Insert the object at the specified location
    ''' </summary>
    ''' <param name="index">The index for insertion</param>
    ''' <param name="item">The item to insert</param>
    Public Overridable Overloads Sub Insert(ByVal index As Integer, ByVal item As T)

        _Insert(index, item)

    End Sub

    ''' <summary>
    ''' Remove the item at the specified location
    ''' </summary>
    ''' <param name="index">The index which must be in the current collection</param>
    Public Overridable Overloads Sub RemoveAt(ByVal index As Integer)

        _RemoveAt(index)

    End Sub

    ''' <summary>
    ''' Remove the specified item if it exists in the collection
    ''' </summary>
    ''' <param name="item">The item to remove, which must have a hash code matching an item in the collection
    ''' which is determined by the underlying dictionary</param>
    Public Overridable Overloads Function Remove(ByVal item As T) As Integer

        ' Removal matches items through the hash code of the underlying dictionary, as the summary
        ' notes.
        Return MyBase._Remove(item)

    End Function

    ''' <summary>
    ''' Remove the object with the specied key
    ''' </summary>
    ''' <param name="key">The key to remove</param>
    Public Overridable Overloads Function Remove(ByVal key As String) As Integer

        Return _Remove(key)

    End Function

    ''' <summary>
    ''' Clear all items.
    ''' </summary>
    Public Overridable Overloads Sub Clear()

        _Clear()

    End Sub


End Class
End Namespace

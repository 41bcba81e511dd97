#Region " Imports "

Imports System.Runtime.InteropServices
Imports System.Collections

#End Region

Namespace Filtering
  ''' <summary>
  ''' In the set of items of interest matching this value, ?
  ''' </summary>
  <System.Runtime.InteropServices.Guid("3861B626-3A72-4916-A5DF-11076DD44FFE")> _
  <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Interface IDistinctItemGroup
    Inherits ICollection

#Region " Properties "

    ''' <summary>
    ''' Gets or sets the value of the distinct item.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Property DistinctValue() As Object

    ''' <summary>
    ''' Gets or sets the provider for requesting the item's distinct value.
    ''' </summary>
    ''' <value>An <see cref="WeldeMex.Aceit.Util.Filtering.IItemValueProvider">Item Value Provider</see></value>
    ''' <returns></returns>
    Property DistinctValueProvider() As IItemValueProvider

#End Region

#Region " Methods "

    ''' <summary>
    ''' Adds an item to the collection.
    ''' </summary>
    ''' <param name="Item"></param>
    ''' <remarks></remarks>
    Sub Add(ByVal Item As Object)

    ''' <summary>
    ''' Appends a collection of Items to this list.
    ''' </summary>
    ''' <param name="Items"></param>
    ''' <remarks></remarks>
    Sub AddRange(ByVal Items As ICollection)

    ''' <summary>
    ''' Inserts an item into the collection at the specified index.
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <param name="Item"></param>
    ''' <remarks></remarks>
    Sub Insert(ByVal Index As Integer, ByVal Item As Object)

    ''' <summary>
    ''' Removes a specific object from the collection.
    ''' </summary>
    ''' <param name="Item"></param>
    ''' <remarks></remarks>
    Sub Remove(ByVal Item As Object)

    ''' <summary>
    ''' Removes an item at the specified index from the collection.
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <remarks></remarks>
    Sub RemoveAt(ByVal Index As Integer)

    ''' <summary>
    ''' Clears all the children from the list.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Clear()

    ''' <summary>
    ''' Search for an Item's Index within the collection.
    ''' </summary>
    ''' <param name="Item">The item to be found.</param>
    ''' <returns>An index to the position of Item if found; otherwise, a negative number.</returns>
    ''' <remarks></remarks>
    Function IndexOf(ByVal Item As Object) As Integer

    ''' <summary>
    ''' Search for an Item's Index within the collection.
    ''' </summary>
    ''' <param name="Index">The index of the first elements to be searched.</param>
    ''' <param name="Count">The number of elements to be searched.</param>
    ''' <param name="Value">The value to be matched.</param>
    ''' <param name="Comparer">The comparer to be used in matching the values.</param>
    ''' <returns>An index to the position of Value if found; otherwise, a negative number.</returns>
    Function BinarySearch(ByVal Index As Integer, ByVal Count As Integer, ByVal Value As Object, ByVal Comparer As IComparer) As Integer

#End Region

  End Interface
End Namespace

#Region " Imports "

Imports System.Runtime.InteropServices

#End Region

Namespace Filtering
  ''' <summary>
  ''' Represents a collection of FilterNodes.
  ''' </summary>
  <System.Runtime.InteropServices.Guid("8AC5B80A-2BF2-459F-BE44-F92E18E92906")> _
  <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Interface IFilterNodeCollection
    Inherits ICollection

#Region " Properties "

    ''' <summary>
    ''' Returns the FilterNodeBase instance at the specified Index.
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default ReadOnly Property Item(ByVal Index As Integer) As FilterNodeBase

#End Region

#Region " Methods "

    ''' <summary>
    ''' Adds the given node to the collection.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <remarks></remarks>
    Function Add(ByVal Node As FilterNodeBase) As Integer

    ''' <summary>
    ''' Appends the nodes in the given collection to the collection.
    ''' </summary>
    ''' <param name="Items"></param>
    ''' <remarks></remarks>
    Sub AddRange(ByVal Items As IEnumerable)

    ''' <summary>
    ''' Inserts a node into the collection at the given index.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <remarks></remarks>
    Function Insert(ByVal Index As Integer, ByVal Node As FilterNodeBase) As Boolean

    ''' <summary>
    ''' Moves the node from this collection to the specified node collection.
    ''' </summary>
    ''' <param name="destination"></param>
    Sub Move(ByVal Index As Integer, ByVal Node As FilterNodeBase)

    ''' <summary>
    ''' Removes the node from the collection.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <remarks></remarks>
    Function Remove(ByVal Node As FilterNodeBase) As Integer

    ''' <summary>
    ''' Removes the node at the given index from the collection.
    ''' </summary>
    ''' <param name="index"></param>
    ''' <remarks></remarks>
    Function RemoveAt(ByVal Index As Integer) As FilterNodeBase

    ''' <summary>
    ''' Clears all the nodes from the collection.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Clear()

    ''' <summary>
    ''' Search for a node Index within the collection.
    ''' </summary>
    ''' <param name="Node">The node to be found.</param>
    ''' <remarks></remarks>
    Function IndexOf(ByVal Node As FilterNodeBase) As Integer

#End Region

  End Interface
End Namespace

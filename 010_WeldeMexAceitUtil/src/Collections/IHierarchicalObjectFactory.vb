Option Strict On
Option Explicit On

Namespace Collections
  ''' <summary>
  ''' Represents an interface used by the <see cref="WeldeMex.Aceit.Util.Collections.HierarchicalEnumerator">HierarchicalEnumerator</see>
  ''' to determine parent and child associations.
  ''' </summary>
  Public Interface IHierarchicalObjectFactory
    ''' <summary>
    ''' Creates a hierarchical collection.
    ''' </summary>
    ''' <returns>A value that represents the Hierarchical Collection.</returns>
    Function CreateCollection() As IHierarchicalCollection

    ''' <summary>
    ''' Gathers all of the objects in the structure.
    ''' </summary>
    ''' <returns>The hierarchical collection.</returns>
    Function GetAllObjects() As IHierarchicalCollection

    ''' <summary>
    ''' Gets the parent object for the given child.
    ''' </summary>
    ''' <param name="Child">The object of whose parent is to be found.</param>
    ''' <returns>The parent object if found, otherwise null (Nothing in VB.Net).</returns>
    Function GetParentObject(ByVal Child As IHierarchicalObject) As IHierarchicalObject

    ''' <summary>
    ''' Gets the child objects for the given parent.
    ''' </summary>
    ''' <param name="Parent">The object of whose children are to be found.</param>
    ''' <returns>The children if found, otherwise null or nothing (Nothing in VB.Net).</returns>
    Function GetChildObjects(ByVal Parent As IHierarchicalObject) As IHierarchicalCollection

  End Interface
End Namespace

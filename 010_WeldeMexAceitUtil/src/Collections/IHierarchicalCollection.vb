Option Strict On
Option Explicit On

Namespace Collections
  ''' <summary>
  ''' Represents the hierarchical collection resulting from the 
  ''' <see cref="WeldeMex.Aceit.Util.Collections.IHierarchicalObjectFactory.GetChildObjects">IHierarchicalObjectFactory::GetChildObjects</see>  
  ''' method of the factory.
  ''' </summary>
  Public Interface IHierarchicalCollection
    Inherits ICollection

    ''' <summary>
    ''' Returns the collection of hierarchical objects.
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <returns></returns>
    Default ReadOnly Property Item(ByVal Index As Integer) As IHierarchicalObject

    ReadOnly Property Parent() As IHierarchicalObject

    ''' <summary>
    ''' Returns the index of the item within the collection.
    ''' </summary>
    ''' <param name="Item"></param>
    ''' <returns></returns>
    Function IndexOf(ByVal Item As IHierarchicalObject) As Integer

  End Interface
End Namespace

Option Strict On
Option Explicit On

Namespace Collections
  ''' <summary>
  ''' Hierarchical relationship interface.
  ''' </summary>
  Public Interface IHierarchicalObject
    ''' <summary>The parent for this object.</summary>
    ReadOnly Property Parent() As IHierarchicalObject

    ''' <summary>The sibling collection of which this object belongs.</summary>
    ReadOnly Property Siblings() As IHierarchicalCollection

    ''' <summary>The children collection for this object.</summary>
    ReadOnly Property Children() As IHierarchicalCollection

  End Interface
End Namespace

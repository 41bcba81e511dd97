Option Strict On
Option Explicit On

Namespace Collections
  ''' <summary>
  ''' Represents the pattern of recursion used for enumerating hierarchical structures.
  ''' </summary>
  Public Enum HierarchicalPatternEnum
    ''' <summary>
    ''' Implicit values 0 to 3 follow declaration order.
    ''' </summary>
    PreOrder
    PostOrder
    InOrder
    DepthOrder
  End Enum
End Namespace

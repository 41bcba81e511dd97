Option Strict On
Option Explicit On

Namespace Collections
  ''' <summary>
  ''' Represents the type of nodes to enumerate within a hierarchical structure.
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Enum HierarchicalVisibilityEnum
    ''' <summary>
    ''' COM-visible with implicit values 0 to 3; append new members only.
    ''' </summary>
    All
    Leaves
    Branches
    Roots
  End Enum
End Namespace

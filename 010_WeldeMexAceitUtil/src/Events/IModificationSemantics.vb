Option Strict On
Option Explicit On

Namespace Events
  ''' <summary>
  ''' Represents an object which tracks whether its state has been modified.
  ''' </summary>
  Public Interface IModificationSemantics
    Inherits IModificationEvents

    ''' <summary>
    ''' Adds a readable modified state to the inherited Modified event.
    ''' </summary>
    ReadOnly Property IsModified() As Boolean
  End Interface
End Namespace

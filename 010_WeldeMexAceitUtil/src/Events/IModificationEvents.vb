Option Strict On
Option Explicit On

Namespace Events
  ''' <summary>
  ''' Represents the event raised when an object's state is modified.
  ''' </summary>
  Public Interface IModificationEvents
    ''' <summary>
    ''' Handlers have the same signature as ModifiedEventDelegate.
    ''' </summary>
    Event Modified(ByVal Sender As Object, ByVal e As ModifiedEventArgs)
  End Interface
End Namespace

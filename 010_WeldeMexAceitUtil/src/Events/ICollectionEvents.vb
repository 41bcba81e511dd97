Option Strict On
Option Explicit On

Namespace Events
  ''' <summary>
  ''' Represents the events raised when items are added to or removed from a collection.
  ''' </summary>
  Public Interface ICollectionEvents
    ''' <summary>
    ''' Adding and Removing pass CancelEventArgs, so a handler setting Cancel to True can stop the
    ''' change. Added and Removed report it afterwards.
    ''' </summary>
    Event Adding(ByVal Sender As Object, ByVal e As CancelEventArgs)
    Event Added(ByVal Sender As Object, ByVal e As CollectionEventArgs)
    Event Removing(ByVal Sender As Object, ByVal e As CancelEventArgs)
    Event Removed(ByVal Sender As Object, ByVal e As CollectionEventArgs)
  End Interface
End Namespace

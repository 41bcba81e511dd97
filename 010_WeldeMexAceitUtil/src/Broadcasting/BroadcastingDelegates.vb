Option Strict On
Option Explicit On

Namespace Broadcasting
  ''' <summary>
  ''' The delegate for subscribing to classes that implement IBroadcaster.
  ''' </summary>
  Public Delegate Sub BroadcastDelegate(ByVal sender As Object, ByVal e As BroadcastArgs)
End Namespace

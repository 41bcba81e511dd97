Option Strict On
Option Explicit On

Namespace Events
  ''' <summary>
  ''' Represents the <see cref="WeldeMex.Aceit.Util.Events.IModificationEvents">IModificationEvents</see> event for state change
  ''' notifications.
  ''' </summary>
  Public Delegate Sub ModifiedEventDelegate(ByVal sender As Object, ByVal e As ModifiedEventArgs)
End Namespace

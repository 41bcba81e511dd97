Namespace Progress
  ''' <summary>
  ''' Represents the handler for progress notifications.
  ''' </summary>
  Public Delegate Sub ProgressEventDelegate(ByVal sender As Object, ByVal e As ProgressEventArgs)
End Namespace

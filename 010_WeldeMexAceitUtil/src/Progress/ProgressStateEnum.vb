Namespace Progress
  ''' <summary>
  ''' Represents the state of a progress notification.
  ''' </summary>
  Public Enum ProgressStateEnum
    ''' <summary>
    ''' Initiating is 0, so an unset state reads as Initiating.
    ''' </summary>
    Initiating = 0
    Status = 1
    Progression = 2
    Finished = 3
  End Enum
End Namespace

' Declares progress reporting: three UpdateProgress overloads that add a message and counts, each
' returning a Boolean, plus a callback that takes total, processed and percent.
Imports WeldeMex.Aceit.Util.Progress

Public Interface IBroadcastsProgress

    Function UpdateProgress(ByVal state As ProgressStateEnum) As Boolean
    Function UpdateProgress(ByVal state As ProgressStateEnum, ByVal message As String) As Boolean
    Function UpdateProgress(ByVal state As ProgressStateEnum, ByVal message As String, ByVal total As Long, ByVal processed As Long, ByVal percent As Decimal) As Boolean

    Sub ProgressionCallback(ByVal total As Long, ByVal processed As Long, ByVal percent As Decimal)
End Interface

Namespace Progress
  ''' <summary>
  ''' Represents the features supported by a progress provider.
  ''' </summary>
  <Flags()> _
  Public Enum ProgressFeaturesFlags
    ''' <summary>
    ''' Flags: Status Or Cancel gives 3; no member has value zero.
    ''' </summary>
    Status = 1
    Cancel = 2
  End Enum
End Namespace

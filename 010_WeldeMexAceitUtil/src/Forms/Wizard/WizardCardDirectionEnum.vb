Namespace Forms.Wizard
  Public Enum WizardCardDirectionEnum
    Backward = -1
    ''' <summary>
    ''' None is zero; Backward and Forward are opposite unit steps, minus one and plus one.
    ''' </summary>
    None = 0
    Forward = 1
  End Enum
End Namespace

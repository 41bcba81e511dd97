''' <summary>
''' Represents the icon shown in a tooltip.
''' </summary>
Public Enum TooltipIconEnum
  ''' <summary>
  ''' Explicit values 0 to 3; None is the zero default.
  ''' </summary>
  None = 0
  Info = 1
  Warning = 2
  [Error] = 3
End Enum

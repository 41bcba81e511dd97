Namespace Rtf
  ''' <summary>
  ''' Represents the toggleable value setting of a BoldTag or ItalicTag.
  ''' </summary>
  Public Enum ValueSettingEnum
    ''' <summary>
    ''' NotSet is -1, so Off keeps 0 and is the default.
    ''' </summary>
    rtfValueNotSet = -1
    rtfValueOff = 0
    rtfValueOn = 1
  End Enum
End Namespace

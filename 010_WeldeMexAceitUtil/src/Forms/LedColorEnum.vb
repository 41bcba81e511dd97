' Two LED colors; Green is zero, the enum's default value.
Namespace Forms
  Public Enum LedColorEnum
    Green
    Red
  End Enum
End Namespace

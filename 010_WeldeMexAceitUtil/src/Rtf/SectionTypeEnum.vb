Namespace Rtf
  ''' <summary>
  ''' Represents the type of a document section.
  ''' </summary>
  Public Enum SectionTypeEnum
    ''' <summary>
    ''' Values start at 1, so zero, the default, matches no member.
    ''' </summary>
    rtfSecTypeText = 1
    rtfSecTypeTable = 2
    rtfSecTypeRawRTF = 3
  End Enum
End Namespace

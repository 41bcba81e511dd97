Namespace Rtf
  ''' <summary>
  ''' Represents the type of border to apply to cells and tables in a document.
  ''' </summary>
  Public Enum BorderTypeEnum
    ''' <summary>
    ''' rtfBorderNotSet is 0, the default, distinct from an explicit rtfBorderNone.
    ''' </summary>
    rtfBorderNotSet
    rtfBorderNone
    rtfBorderSingle
    rtfBorderDouble
    rtfBorderThick
  End Enum
End Namespace

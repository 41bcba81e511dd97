Namespace Rtf
  ''' <summary>
  ''' Represents the horizontal alignment of text within a target.
  ''' </summary>
  ''' <remarks>
  ''' Used by AlignLeftTag and its derivatives.
  ''' </remarks>
  Public Enum HorizontalAlignmentEnum
    ''' <summary>
    ''' rtfAlignNone is 0, so an unset alignment reads as none.
    ''' </summary>
    rtfAlignNone
    rtfAlignLeft
    rtfAlignRight
    rtfAlignCenter
  End Enum
End Namespace

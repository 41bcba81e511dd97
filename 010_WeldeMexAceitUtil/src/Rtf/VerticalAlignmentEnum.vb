Namespace Rtf
  ''' <summary>
  ''' Represents the vertical alignment of text within a target.
  ''' </summary>
  ''' <remarks>
  ''' Used by <see cref="WeldeMex.Aceit.Util.Rtf.Table">Table</see> objects.
  ''' </remarks>
  Public Enum VerticalAlignmentEnum
    ''' <summary>
    ''' rtfVAlignNone is 0, so an unset alignment reads as none.
    ''' </summary>
    rtfVAlignNone
    rtfVAlignTop
    rtfVAlignCenter
    rtfVAlignBottom
  End Enum
End Namespace

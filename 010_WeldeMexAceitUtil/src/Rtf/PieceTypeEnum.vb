Namespace Rtf
  ''' <summary>
  ''' Represents the type of a parsed piece of a document.
  ''' </summary>
  Public Enum PieceTypeEnum
    ''' <summary>
    ''' Explicit values 0 to 4; rtfTypeText is the zero default.
    ''' </summary>
    rtfTypeText = 0
    rtfTypeCode = 1
    rtfTypeStartOfLevel = 2
    rtfTypeEndOfLevel = 3
    rtfTypeEndOfDocument = 4
  End Enum
End Namespace

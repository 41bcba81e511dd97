Namespace Filtering
  ''' <summary>
  ''' Represents the relationship of a text to a node's text.
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Enum TextualRelationshipEnum
    ''' <summary>
    ''' -1, 0 and 1 follow the comparison sign; 2 to 4 are substring tests outside that range.
    ''' </summary>
    EqualTo = 0
    LessThan = -1
    GreaterThan = 1
    Contains = 2
    StartsWith = 3
    EndsWith = 4
  End Enum
End Namespace

Namespace Filtering
  ''' <summary>
  ''' Represents the relationship of a number to a node's number.
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Enum NumericRelationshipEnum
    ''' <summary>
    ''' -1, 0 and 1 follow the CompareTo sign, matching ComparativeRelationshipEnum.
    ''' </summary>
    EqualTo = 0
    LessThan = -1
    GreaterThan = 1
  End Enum
End Namespace

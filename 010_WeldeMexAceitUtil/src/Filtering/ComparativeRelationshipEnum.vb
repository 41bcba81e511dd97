Namespace Filtering
  ''' <summary>
  ''' Represents the comparative relationship between two values.
  ''' </summary>
  Public Enum ComparativeRelationshipEnum
    ''' <summary>
    ''' Values match the sign of a CompareTo result: -1, 0 and 1.
    ''' </summary>
    EqualTo = 0
    LessThan = -1
    GreaterThan = 1
  End Enum
End Namespace

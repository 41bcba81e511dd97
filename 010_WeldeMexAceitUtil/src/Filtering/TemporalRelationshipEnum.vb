Namespace Filtering
  ''' <summary>
  ''' Represents the relationship of a date to a node's date.
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Enum TemporalRelationshipEnum
    ''' <summary>
    ''' Before -1, On 0 and After 1 follow the sign of Date.Compare.
    ''' </summary>
    [On] = 0
    Before = -1
    After = 1
  End Enum
End Namespace

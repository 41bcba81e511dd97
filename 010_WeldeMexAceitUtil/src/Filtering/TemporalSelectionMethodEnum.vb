Namespace Filtering
  ''' <summary>
  ''' Represents the method used to select among dated items.
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Enum TemporalSelectionMethodEnum
    ''' <summary>
    ''' None is -1, so MostRecent holds zero, the default.
    ''' </summary>
    None = -1
    MostRecent = 0
    LeastRecent = 1
  End Enum
End Namespace

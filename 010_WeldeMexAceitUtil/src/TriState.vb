''' <summary>
''' Represents a boolean value which may also be left at its default.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public Enum TriState
  ''' <summary>
  ''' True is -1, matching CInt(True) in Visual Basic; False is 0 and Default is 1.
  ''' </summary>
  [True] = -1
  [False] = 0
  [Default] = 1
End Enum

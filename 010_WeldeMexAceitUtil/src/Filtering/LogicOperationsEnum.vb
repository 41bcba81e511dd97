Namespace Filtering
  ''' <summary>
  ''' Represents the logic operations used by a logic filter node.
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Enum LogicOperationsEnum
    ''' <summary>
    ''' Explicit values keep COM-visible numbers fixed if members are reordered.
    ''' </summary>
    [And] = 0
    [Or] = 1
    [Xor] = 2
  End Enum
End Namespace

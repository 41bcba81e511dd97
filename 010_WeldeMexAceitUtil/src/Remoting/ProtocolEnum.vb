Namespace Remoting
  ''' <summary>
  ''' Represents the remoting channel protocol.
  ''' </summary>
  Public Enum ProtocolEnum
    ''' <summary>
    ''' Tcp is 0, so an unset protocol reads as Tcp.
    ''' </summary>
    Tcp = 0
    Http = 1
  End Enum
End Namespace

Namespace Broadcasting
  ''' <summary>
  ''' The fixed GUID and dual interface let COM clients bind early or late; changing the GUID or the
  ''' member order breaks already compiled clients.
  ''' </summary>
  <System.Runtime.InteropServices.Guid("F5B46BA6-A1BF-4C17-B947-5B1AF617E1D6")> _
  <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Interface IBroadcastArgs
    ''' <summary>
    ''' Returns the type of broadcast.
    ''' </summary>
    ReadOnly Property Type() As BroadcastTypeFlags

    ''' <summary>
    ''' Returns a timestamp for when the broadcast was sent.
    ''' </summary>
    ReadOnly Property Timestamp() As Date
  End Interface
End Namespace

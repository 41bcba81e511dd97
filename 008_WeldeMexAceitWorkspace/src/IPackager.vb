' COM dual interface that Packager implements: its file collection, Close, heartbeat registration
' and unregistration, and Stop.
Imports System.Runtime.InteropServices

<Guid("E9AA86D2-39E2-4E32-BD36-025E82BDC0C7"), ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IPackager
    ReadOnly Property Files() As SourceCollection
    Sub Close()
    Function RegisterHeartbeat(ByVal Heartbeat As Heartbeat) As Integer
    Sub UnregisterHeartbeat(ByVal Heartbeat As Heartbeat)
    Sub [Stop]()
End Interface

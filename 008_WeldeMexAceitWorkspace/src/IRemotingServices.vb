' COM dual interface that RemotingServices implements to get a remote Packager and to create named
' Heartbeat objects.
Imports System.Runtime.InteropServices

<Guid("91FEF583-D959-4666-8A26-AD372265C6A9"), ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IRemotingServices
    Function GetRemotePackager(ByVal Launch As Boolean) As Packager
    Function CreateHeartbeat(ByVal Name As String) As Heartbeat
End Interface

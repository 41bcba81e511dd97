Imports System.Runtime.InteropServices

''' <summary>
''' Provides common remoting finctions.
''' </summary>
''' <remarks>
''' We suggest using "Server" as the name for all static instances of this class.
''' </remarks>
<Guid("B7FC3E48-11DB-4B7C-A622-B80E4BD5C10B"), ComVisible(True)> _
Public Class RemotingServices
    Implements IRemotingServices

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Uses the local path, no local copy and non-silent mode. Launch is passed straight
    ''' through.
    ''' </summary>
    Public Function GetRemotePackager(ByVal launch As Boolean) As Packager Implements IRemotingServices.GetRemotePackager
        Return Packager.GetRemoteInstance(launch)
    End Function

    ''' <summary>
    ''' Lets COM clients get a Heartbeat to pass to RegisterHeartbeat.
    ''' </summary>
    Public Function CreateHeartbeat(ByVal name As String) As Heartbeat Implements IRemotingServices.CreateHeartbeat
        Return New Heartbeat(name)
    End Function
End Class

' Stand-in for the package server (Aceit.PackageServer.exe), which is not in the repository: it
' serves one Packager over .NET Remoting on this machine (TCP port 5266, name "Packager", the values
' Packager names) and runs until a client calls Stop on it.
Imports WeldeMex.Aceit.Util.Broadcasting
Imports WeldeMex.Aceit.Workspace

Module PackageServer

    Private ReadOnly sBeat As New Threading.AutoResetEvent(False)

    ''' <summary>
    ''' The server's own heartbeat: while the packager beats, the server stays up.
    ''' </summary>
    Private Class ServerHeartbeat : Inherits Heartbeat
        Public Sub New()
            MyBase.New("PackageServer")
        End Sub
        Protected Overrides Sub OnBeat(ByVal sender As Object, ByVal e As BroadcastArgs)
            sBeat.Set()
        End Sub
    End Class

    Sub Main()
        Dim server As New Packager(True)
        server.RegisterHeartbeat(New ServerHeartbeat())
        ' Stop ends the beats, and a few seconds without one end the server.
        Do While sBeat.WaitOne(3000)
        Loop
    End Sub

End Module

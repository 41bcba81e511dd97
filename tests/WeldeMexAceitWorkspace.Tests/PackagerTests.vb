Imports System.IO
Imports WeldeMex.Aceit.Util.Broadcasting
Imports WeldeMex.Aceit.Workspace
Imports Xunit

Public Class PackagerTests

    Private Class CountingHeartbeat : Inherits Heartbeat
        Public ReadOnly Beat As New Threading.ManualResetEvent(False)
        Public Sub New()
            MyBase.New("test")
        End Sub
        Protected Overrides Sub OnBeat(ByVal sender As Object, ByVal e As BroadcastArgs)
            Beat.Set()
        End Sub
    End Class

    <Fact>
    Public Sub HeartbeatsAreRegisteredBeatAndUnregistered()
        Dim packager As New Packager()
        Dim first As New CountingHeartbeat(), second As New CountingHeartbeat()
        Assert.Equal(0, packager.RegisterHeartbeat(first))
        Assert.Equal(1, packager.RegisterHeartbeat(second))
        Assert.True(first.IsRegistered)
        Assert.Throws(Of ArgumentException)(Function() packager.RegisterHeartbeat(first))
        Assert.True(first.Beat.WaitOne(5000))
        packager.UnregisterHeartbeat(first)
        Assert.Throws(Of ArgumentException)(Sub() packager.UnregisterHeartbeat(first))
        packager.Stop()
    End Sub

    <Fact>
    Public Sub RemotePackagerIsServedByThePackageServer()
        Dim name As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".zip")
        Dim remote As Packager = New RemotingServices().GetRemotePackager(True)
        Try
            Dim archive As FileSource = remote.Open(name, SourceTypeEnum.Archive)
            archive.Open("remote.txt", SourceTypeEnum.File).SetData("served", TextEncodingEnum.UTF8)
            archive.Commit(False)
            Dim beat As New CountingHeartbeat()
            remote.RegisterHeartbeat(beat)
            Assert.True(beat.Beat.WaitOne(5000))
        Finally
            remote.Stop()
        End Try
        Assert.Equal("served", New Packager().Open(name).Open("remote.txt", SourceTypeEnum.File).GetData(TextEncodingEnum.UTF8))
    End Sub

End Class

Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Http
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Serialization.Formatters

Namespace Remoting

    ''' <summary>
    ''' Base of objects that run either in process or as a well-known singleton served over
    ''' .NET Remoting on this machine, such as the packager and its package server.
    ''' </summary>
    Public MustInherit Class RemotableObjectBase : Inherits MarshalByRefObject

        Private mIsSilent As Boolean

        Public Sub New()
        End Sub

        ''' <summary>
        ''' With remote True, opens the channel on the port and serves this instance under the name.
        ''' </summary>
        Public Sub New(ByVal remote As Boolean, ByVal protocol As ProtocolEnum, ByVal port As Integer, ByVal name As String, ByVal isSilent As Boolean)
            mIsSilent = isSilent
            If remote Then
                ChannelServices.RegisterChannel(CreateChannel(protocol, port), False)
                System.Runtime.Remoting.RemotingServices.Marshal(Me, name)
            End If
        End Sub

        Public ReadOnly Property IsSilent() As Boolean
            Get
                Return mIsSilent
            End Get
        End Property

        ''' <summary>
        ''' A served instance lives as long as its server.
        ''' </summary>
        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function

        ''' <summary>
        ''' Connects to the instance served under the name on this machine. With launch True, the
        ''' server executable in path is started first when no process of that name runs and
        ''' nothing listens on the port (under Mono the server's process is named mono); with
        ''' wait True, the call waits up to 30 seconds for the server to answer. The proxy has the
        ''' type of the class that asks, such as Packager. A channel on a free port takes the
        ''' server's calls back, such as the beats to a registered heartbeat.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
        Public Shared Function GetRemoteInstance(ByVal protocol As ProtocolEnum, ByVal port As Integer, ByVal name As String, ByVal launch As Boolean,
                                                 ByVal executableName As String, ByVal path As String, ByVal wait As Boolean, ByVal isSilent As Boolean) As Object
            If launch AndAlso Process.GetProcessesByName(IO.Path.GetFileNameWithoutExtension(executableName)).Length = 0 AndAlso
               Not Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().GetActiveTcpListeners().Any(Function(e) e.Port = port) Then
                Dim info As New ProcessStartInfo(IO.Path.Combine(path, executableName))
                info.WorkingDirectory = path
                info.UseShellExecute = False
                If isSilent Then info.WindowStyle = ProcessWindowStyle.Hidden
                Process.Start(info)
            End If
            Dim url As String = String.Format("{0}://localhost:{1}/{2}", protocol.ToString.ToLowerInvariant, port, name)
            If ChannelServices.GetChannel(protocol.ToString.ToLowerInvariant) Is Nothing Then ChannelServices.RegisterChannel(CreateChannel(protocol, 0), False)
            Dim instance As RemotableObjectBase = CType(Activator.GetObject(Runtime.GetCallingMethod().DeclaringType, url), RemotableObjectBase)
            Dim deadline As Date = Date.Now.AddSeconds(30)
            Do
                Try
                    Dim silent As Boolean = instance.IsSilent
                    Return instance
                Catch ex As Exception When wait AndAlso Date.Now < deadline
                    Threading.Thread.Sleep(250)
                End Try
            Loop
        End Function

        ''' <summary>
        ''' A channel that listens on this machine only, and takes references to objects
        ''' (MarshalByRefObject arguments such as a heartbeat) in the calls it receives.
        ''' </summary>
        Private Shared Function CreateChannel(ByVal protocol As ProtocolEnum, ByVal port As Integer) As IChannel
            Dim properties As New Hashtable From {{"port", port}, {"bindTo", "127.0.0.1"}}
            If protocol = ProtocolEnum.Http Then Return New HttpChannel(properties, Nothing, New SoapServerFormatterSinkProvider With {.TypeFilterLevel = TypeFilterLevel.Full})
            Return New TcpChannel(properties, Nothing, New BinaryServerFormatterSinkProvider With {.TypeFilterLevel = TypeFilterLevel.Full})
        End Function

    End Class

End Namespace

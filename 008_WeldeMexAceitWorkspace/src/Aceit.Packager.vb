' Packager is the broadcaster that .NET Remoting exposes over TCP on port 5266. It holds the files
' opened through it and sends a heartbeat to registered listeners. The shared GetRemoteInstance
' overloads all end in RemotableObjectBase.GetRemoteInstance. The constructors all lead to the
' three-argument one, which creates the heartbeat thread but does not start it. The first
' RegisterHeartbeat starts that thread, and HeartLoop then broadcasts a HeartBeat about once a
' second until Stop sets mIsStopping. Stop, RegisterHeartbeat and HeartLoop share mHeartMutex and
' mIsStopping, and Open finds or creates FileSource objects in mFiles.
Imports System.Runtime.InteropServices
Imports System.Threading

Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Forms
Imports WeldeMex.Aceit.Util.Remoting
Imports WeldeMex.Aceit.Util.Broadcasting

Imports Xceed.Zip

''' <summary>
''' Represents the packager that interacts with the package server.
''' </summary>
''' <remarks>
''' Note that this class is only half of a .NET Remoting instance. The other half
''' is a class that derives from this one that runs on the server.
''' </remarks>
<Guid("A600CF50-7FEE-47AC-9308-D9BE183981D5"), ComVisible(True)> _
Public Class Packager
    Inherits BroadcasterBase
    Implements IPackager

    '**************************************************************************************************
    '* CONSTANTS
    '**************************************************************************************************
    Private Const PROTOCOL As ProtocolEnum = ProtocolEnum.Tcp

    'The name of this class (used for registration under remoting).
    Private Const CLASS_NAME As String = "Packager"

    'The port upon which the TCP channel listens for incoming requests.
    Private Const CHANNEL_PORT As Integer = 5266

    'The name of the .EXE from which the packager server is hosted.
    Private Const EXECUTABLE_NAME As String = "Aceit.PackageServer.exe"

    Private Const BIN_PATH As String = "Workspace\PackageServer\Source\bin"

    '**************************************************************************************************
    '* MEMBERS
    '**************************************************************************************************
    Private mHeartbeatLed As Led
    ''' <summary>
    ''' Starts at -1 so that the first Interlocked.Increment in RegisterHeartbeat returns 0, giving
    ''' ids 0, 1, 2 and so on in order of registration.
    ''' </summary>
    Private mLastHeartbeatId As Integer = -1

    ''' <summary>
    ''' Created unstarted by the main constructor and started at most once, by the first
    ''' RegisterHeartbeat that gets past its checks.
    ''' </summary>
    Private mHeartThread As Thread
    ''' <summary>
    ''' Guards the thread start, mIsStopping and each beat. HeartLoop sleeps between beats
    ''' without it, so Stop and RegisterHeartbeat get it then (Mono's mutex is not handed to a waiter).
    ''' </summary>
    Private mHeartMutex As New Mutex

    ''' <summary>
    ''' Set only by Stop, under the mutex, and never reset; HeartLoop reads it at the top of each
    ''' pass and leaves the loop once it is True.
    ''' </summary>
    Private mIsStopping As Boolean

    ''' <summary>
    ''' Holds every FileSource returned by Open, so a later Open of the same file can find and reuse
    ''' it; the Files property exposes this same instance.
    ''' </summary>
    Private mFiles As New SourceCollection

    '**************************************************************************************************
    '* CONSTRUCTOR METHODS
    '**************************************************************************************************

    Public Shared Function GetRemoteInstance(ByVal launch As Boolean) As Packager
        ' The shorter overloads fill in defaults: the local path from Util.Files.GetLocalPath,
        ' copyLocal False and isSilent False.
        Return GetRemoteInstance(launch, False)
    End Function

    Public Shared Function GetRemoteInstance(ByVal launch As Boolean, ByVal isSilent As Boolean) As Packager
        Return GetRemoteInstance(launch, Util.Files.GetLocalPath(), False, isSilent)
    End Function

    Public Shared Function GetRemoteInstance(ByVal launch As Boolean, ByVal remotePath As String) As Packager
        Return GetRemoteInstance(launch, remotePath, False, False)
    End Function

    Public Shared Function GetRemoteInstance(ByVal launch As Boolean, ByVal remotePath As String, ByVal copyLocal As Boolean) As Packager
        Return GetRemoteInstance(launch, remotePath, copyLocal, False)
    End Function

    Public Shared Function GetRemoteInstance(ByVal launch As Boolean, ByVal remotePath As String, ByVal copyLocal As Boolean, ByVal isSilent As Boolean) As Packager
        ' Passes the class's TCP protocol, port, registration name and server executable to the
        ' shared remoting helper and casts the object it returns to Packager.
        Return CType(RemotableObjectBase.GetRemoteInstance(PROTOCOL, CHANNEL_PORT, CLASS_NAME, launch, EXECUTABLE_NAME, remotePath, True, isSilent), Packager)
    End Function

    Shared Sub New()
        ' Runs before the first use of Packager, so the Xceed license and the memory temp folder
        ' are in place before any zip work is done through it.
        InitializeXceed()
    End Sub

    Public Sub New()
        Me.New(Nothing, False, False)
    End Sub

    Public Sub New(ByVal heartbeatLed As Led)
        Me.New(heartbeatLed, False, False)
    End Sub

    Public Sub New(ByVal remote As Boolean)
        Me.New(Nothing, remote, False)
    End Sub

    Public Sub New(ByVal remote As Boolean, ByVal isSilent As Boolean)
        Me.New(Nothing, remote, isSilent)
    End Sub

    Public Sub New(ByVal heartbeatLed As Led, ByVal remote As Boolean)
        Me.New(heartbeatLed, remote, False)
    End Sub

    Public Sub New(ByVal heartbeatLed As Led, ByVal remote As Boolean, ByVal isSilent As Boolean)
        ' The base call sets up remoting with the same protocol, port and class name that
        ' GetRemoteInstance uses, so both sides agree on the endpoint.
        MyBase.New(remote, PROTOCOL, CHANNEL_PORT, CLASS_NAME, isSilent)

        mHeartbeatLed = heartbeatLed

        ' The thread is only built here; it starts on the first successful RegisterHeartbeat, so
        ' no beats are broadcast until something is listening.
        mHeartThread = New Thread(AddressOf HeartLoop)
        mHeartThread.Name = "Heartbeat"
    End Sub

    '**************************************************************************************************
    '* PROPERTIES
    '**************************************************************************************************

    Public ReadOnly Property Files() As SourceCollection Implements IPackager.Files
        Get
            Return mFiles
        End Get
    End Property

    '**************************************************************************************************
    '* PUBLIC METHODS
    '**************************************************************************************************
    Public Sub Close() Implements IPackager.Close
        ' Only forces a garbage collection; it does not stop the heartbeat thread or clear mFiles.
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Throws on a null heartbeat or on one that reports IsRegistered. It returns -1 without
    ''' assigning an id if the heartbeat is already a listener. Otherwise it makes sure the thread
    ''' is running, assigns the next id, registers the heartbeat and adds it as a listener.
    ''' </summary>
    Public Function RegisterHeartbeat(ByVal heartbeat As Heartbeat) As Integer Implements IPackager.RegisterHeartbeat
        If heartbeat Is Nothing Then
            Throw New ArgumentNullException("heartbeat")
        ElseIf heartbeat.IsRegistered Then
            Throw New ArgumentException("heartbeat has already been registered")
        Else
            If Not HasListener(heartbeat) Then
                mHeartMutex.WaitOne()

                Try
                    ' Checking and starting under the mutex keeps two concurrent registrations
                    ' from both calling Start, because a second Start on the same thread throws
                    ' ThreadStateException.
                    If mHeartThread.ThreadState = ThreadState.Unstarted Then
                        mHeartThread.Start()
                    End If
                Finally
                    mHeartMutex.ReleaseMutex()
                End Try

                ' Interlocked keeps ids distinct under concurrent calls: if the counter is at 0,
                ' two registrations at once get 1 and 2, never both 1.
                Dim id As Integer = Threading.Interlocked.Increment(mLastHeartbeatId)

                heartbeat.Register(id)

                AddListener(heartbeat)

                Return id
            Else
                Return -1
            End If
        End If
    End Function

    ''' <summary>
    ''' A null heartbeat is silently ignored, while a non-null one that is not a listener throws
    ''' ArgumentException.
    ''' </summary>
    Public Sub UnregisterHeartbeat(ByVal heartbeat As Heartbeat) Implements IPackager.UnregisterHeartbeat
        If Not heartbeat Is Nothing Then
            If HasListener(heartbeat) Then
                RemoveListener(heartbeat)
            Else
                Throw New ArgumentException("heartbeat is not registered")
            End If
        End If
    End Sub

    Public Function Open(ByVal fullName As String) As FileSource
        ' Nothing becomes the zero value of SourceTypeEnum, which the two-argument Open treats as
        ' "no type given".
        Return Open(fullName, Nothing)
    End Function

    Public Function Open(ByVal fullName As String, ByVal type As SourceTypeEnum) As FileSource
        Dim name As String
        Dim path As String
        Dim file As FileSource

        ' Splits the full name into the path and name variables, which FindFileSource and the
        ' FileSource constructors then use.
        Util.Files.SplitNameAndPath(fullName, path, name)

        file = FileSource.FindFileSource(mFiles, path, name, type)

        If file Is Nothing Then
            ' The comparison is against the enum's zero value, so a caller who passes a member
            ' whose value is zero gets the untyped constructor.
            If type = Nothing Then
                file = New FileSource(path, name)
            Else
                file = New FileSource(path, name, type)
            End If

            If Not file Is Nothing Then
                mFiles.Add(file)
            End If
        End If

        Return file
    End Function

    Public Sub [Stop]() Implements IPackager.Stop
        ' Stop waits here while HeartLoop holds the mutex during a beat, so the flag is never
        ' changed in the middle of a broadcast.
        mHeartMutex.WaitOne()

        Try
            mIsStopping = True

            ' If the heartbeat thread is suspended it would never reach the flag check, so it is
            ' resumed and can see mIsStopping and exit.
            If mHeartThread.ThreadState = ThreadState.Suspended Then
                mHeartThread.Resume()
            End If
        Finally
            mHeartMutex.ReleaseMutex()
        End Try
    End Sub
    '*************************************************************************************************
    '* PRIVATE HELPERS
    '**************************************************************************************************
    Private Sub HeartLoop()
        ' Runs on the heartbeat thread. After Stop, the loop ends within about one sleep interval,
        ' because the flag is only read after each one-second sleep.
        If Not IsSilent Then Console.WriteLine("Now accepting requests")

        ' Each pass is one beat: blink the LED and broadcast HeartBeat under the mutex, then
        ' sleep one second without it.
        While True
            'Lock the heartbeat mutex - this thread will (usually) freeze here until it can be locked
            mHeartMutex.WaitOne()

            Try
                If Not mIsStopping Then
                    If Not mHeartbeatLed Is Nothing Then
                        mHeartbeatLed.Blink(100)
                    End If

                    ' Sends a HeartBeat broadcast from this packager to the listeners that
                    ' RegisterHeartbeat added.
                    BeginBroadcast(Me, New BroadcastArgs(BroadcastTypeFlags.HeartBeat))
                Else
                    ' Leaving the loop from inside Try still runs the Finally block, so the mutex
                    ' is released before the thread finishes.
                    Exit While
                End If
            Finally
                mHeartMutex.ReleaseMutex()
            End Try
            Thread.Sleep(1000)
        End While

        ' Printed once, after the loop ends because of Stop, unless the packager was created as
        ' silent.
        If Not IsSilent Then Console.WriteLine("Stopping at {0}", DateAndTime.Now.ToLongTimeString)
    End Sub
End Class

Imports System.Runtime.InteropServices

Namespace Broadcasting

    ''' <summary>
    ''' Holds broadcast arguments.
    ''' </summary>
    ''' <remarks>This class is used by the <see cref="IBroadcastListener.OnBroadcastReceived" IBroadcastListener.OnBroadcastReceived method</remarks>
    <Serializable, Guid("2963A18B-E1AC-44F7-8089-5595C999F0B9"), ComVisible(True)> _
    Public Class BroadcastArgs : Inherits EventArgs : Implements IBroadcastArgs

#Region " Class Members "

        Private mType As BroadcastTypeFlags
        ''' <summary>
        ''' This is set at construction from the local clock. Since the class is serializable, the
        ''' value travels with the instance.
        ''' </summary>
        Private mTimestamp As Date = Now

#End Region

#Region " Class Methods "

        Public Sub New()
            ' Zero means no BroadcastTypeFlags value is set.
            Me.New(0)
        End Sub

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="type">The type of broadcast this class supports.</param>
        Public Sub New(ByVal type As BroadcastTypeFlags)
            Me.mType = type
        End Sub

#End Region

#Region " Class Properties "

        ''' <summary>
        ''' Gets the type of broadcast this class supports.
        ''' </summary>
        Public ReadOnly Property Type() As BroadcastTypeFlags Implements IBroadcastArgs.Type
            Get
                Return mType
            End Get
        End Property

        ''' <summary>
        ''' Gets the time this class was created.
        ''' </summary>
        Public ReadOnly Property Timestamp() As DateTime Implements IBroadcastArgs.Timestamp
            Get
                Return mTimestamp
            End Get
        End Property

#End Region

    End Class

End Namespace

Imports WeldeMex.Aceit.Util.Broadcasting

Public Class SourceListener
    Inherits MarshalByRefObject
    Implements IDisposable
    Implements IBroadcastListener

    ''' <summary>
    ''' The listener registers with the source before its fields are set. If AddListener throws,
    ''' nothing is stored. mType is kept so Dispose can remove the listener from the same group.
    ''' </summary>
    Public Sub New(ByVal source As SourceBase, ByVal type As BroadcastTypeFlags, ByVal broadcastDelegate As BroadcastDelegate)
        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If
        If broadcastDelegate Is Nothing Then
            Throw New ArgumentNullException("broadcastDelegate")
        End If
        source.AddListener(Me, type)
        mSource = source
        mType = type
        mBroadcastDelegate = broadcastDelegate
    End Sub

    Private mSource As SourceBase
    Private mType As BroadcastTypeFlags
    Private mBroadcastDelegate As BroadcastDelegate

    ''' <summary>
    ''' Returning Nothing gives the remoting lease no expiry, so the proxy stays valid for as long
    ''' as the source holds it.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        'Make this a permanent object
        Return Nothing
    End Function

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Dispose clears mBroadcastDelegate, so broadcasts that arrive afterward are ignored.
    ''' </summary>
    Private Sub IBroadcastListener_OnBroadcastReceived(sender As Object, e As BroadcastArgs) Implements IBroadcastListener.OnBroadcastReceived
        If mBroadcastDelegate IsNot Nothing Then
            mBroadcastDelegate.Invoke(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Clearing mSource makes a second Dispose do nothing. RemoveListener can still throw if the
    ''' group or the registration has gone.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If disposing AndAlso mSource IsNot Nothing Then
            mSource.RemoveListener(Me, mType)
            mSource = Nothing
            mBroadcastDelegate = Nothing
        End If
    End Sub

End Class

' Keeps listeners for asynchronous broadcasts in numbered groups, with group 0 always present, and
' defines the argument types sent to them. Subclasses register groups by key, add listeners to a
' group, then call BeginBroadcast, which starts each listener's delegate asynchronously;
' EndBroadcast completes each call on the callback. The parallel arrays mBroadcastGroups and
' mListeners share indexes, and mBroadcastGroupCount bounds every group id check. A listener whose
' call raises a SocketException is dropped from its group.
Namespace Broadcasting

    Public MustInherit Class BroadcasterBase : Inherits Remoting.RemotableObjectBase

#Region " Class Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal remote As Boolean, ByVal protocol As Remoting.ProtocolEnum, ByVal port As Integer, ByVal name As String, ByVal isSilent As Boolean)
            MyBase.New(remote, protocol, port, name, isSilent)
        End Sub

#End Region

#Region " Class Members "

        Protected Overridable ReadOnly Property InstanceName() As String
            Get
                ' TypeName returns the runtime class name, so each derived class reports its own
                ' name without overriding this.
                Return Microsoft.VisualBasic.TypeName(Me)
            End Get
        End Property
        ''' <summary>
        ''' Slot 0 is the default group; each Hashtable maps a listener's BroadcastDelegate to the
        ''' listener itself.
        ''' </summary>
        Private mListeners() As Hashtable = {New Hashtable}
        ''' <summary>
        ''' Slot 0 holds Nothing as the default group's key, so a lookup of Nothing lands on group
        ''' 0.
        ''' </summary>
        Private mBroadcastGroups() As Object = New Object(0) {}
        ''' <summary>
        ''' Starts at 1 for the default group and stays equal to the length of both arrays.
        ''' </summary>
        Private mBroadcastGroupCount As Integer = 1

#End Region

#Region " Class Methods: Groups "

        ''' <summary>
        ''' Returns the new id for an unseen key, or the bitwise complement of the existing id: a
        ''' key already at id 2 yields -3, so a negative result means the group existed and Not
        ''' recovers its id. Passing Nothing finds slot 0 and returns -1.
        ''' </summary>
        Protected Overloads Function AddBroadcastGroup(ByVal key As Object) As Integer
            Dim groupId As Integer = System.Array.IndexOf(mBroadcastGroups, key)
            If groupId < 0 Then
                mBroadcastGroupCount += 1
                groupId = mBroadcastGroupCount - 1
                ' Both arrays grow together so one id indexes the key and its listener table
                ' alike.
                ReDim Preserve mBroadcastGroups(groupId)
                mBroadcastGroups(groupId) = key
                ReDim Preserve mListeners(groupId)
                mListeners(groupId) = New Hashtable
                Return groupId
            Else
                Return Not groupId
            End If
        End Function

        ''' <summary>
        ''' Returns -1 for a key that was never added, which the range checks elsewhere treat as an
        ''' invalid group.
        ''' </summary>
        Protected Overloads Function GetBroadcastGroupId(ByVal key As Object) As Integer
            Return If(key Is Nothing, 0, System.Array.IndexOf(mBroadcastGroups, key))
        End Function

#End Region

#Region " Class Methods: Broadcasting "

        ''' <summary>
        ''' Start a broadcast.
        ''' </summary>
        ''' <param name="sender">The object on whose behalf the broadcast is being made.</param>
        ''' <param name="e">The <see cref="BroadcastArgs">broadcast arguments</see> being passed.</param>
        ''' <returns>True if the broadcast was sent successfully.</returns>
        Protected Overloads Function BeginBroadcast(ByVal sender As Object, ByVal e As BroadcastArgs) As Boolean
            Return Me.BeginBroadcast(sender, e, 0)
        End Function

        ''' <summary>
        ''' Start a broadcast.
        ''' </summary>
        ''' <param name="sender">The object on whose behalf the broadcast is being made.</param>
        ''' <param name="e">The <see cref="BroadcastArgs">broadcast arguments</see> being passed.</param>
        ''' <returns>True if the broadcast was sent successfully.</returns>
        Protected Overloads Function BeginBroadcast(ByVal sender As Object, ByVal e As BroadcastArgs, ByVal groupId As Integer) As Boolean
            ' Out-of-range ids, including -1 from an unknown key, return False without sending
            ' anything.
            If 0 <= groupId AndAlso groupId < Me.mBroadcastGroupCount Then
                Dim success As Boolean
                ' Iterates a copy of the keys so RemoveDelegate can change the table while the
                ' loop runs.
                For Each d As BroadcastDelegate In New ArrayList(mListeners(groupId).Keys)
                    Try
                        ' The group id travels as async state so EndBroadcast knows which table to
                        ' remove a failed listener from.
                        d.BeginInvoke(sender, e, New AsyncCallback(AddressOf EndBroadcast), groupId)
                        ' Success means at least one listener call was started, not that any call
                        ' completed.
                        success = True
                    Catch se As System.Net.Sockets.SocketException
                        ' A socket failure treats the listener as gone; other exceptions are
                        ' ignored and leave the listener registered.
                        RemoveDelegate(d, groupId)
                    Catch ex As Exception
                    End Try
                Next
                Return success
            Else : Return False
            End If
        End Function

#End Region

#Region " Class Methods: Add/Remove Listeners "

        Protected Overloads Sub AddListener(ByVal listener As IBroadcastListener)
            Me.AddListener(listener, 0)
        End Sub

        Protected Overloads Sub AddListener(ByVal listener As IBroadcastListener, ByVal groupId As Integer)
            ' Unlike the other group methods, which return False or Nothing for a bad id, this one
            ' throws.
            If groupId < 0 OrElse Me.mBroadcastGroupCount <= groupId Then Throw New ArgumentOutOfRangeException("groupId")
            ' Delegates compare equal when they share target and method, so adding the same
            ' listener twice to a group makes Hashtable.Add throw an ArgumentException.
            Dim d As New BroadcastDelegate(AddressOf listener.OnBroadcastReceived)
            SyncLock Me.mListeners(groupId).SyncRoot
                Me.mListeners(groupId).Add(d, listener)
            End SyncLock
        End Sub

        Protected Overloads Sub RemoveListener(ByVal listener As IBroadcastListener)
            Me.RemoveListener(listener, 0)
        End Sub

        ''' <summary>
        ''' Matches the listener by reference; an unknown listener or a bad id does nothing.
        ''' </summary>
        Protected Overloads Sub RemoveListener(ByVal listener As IBroadcastListener, ByVal groupId As Integer)
            Dim d As BroadcastDelegate = GetDelegate(listener, groupId)
            If Not d Is Nothing Then Me.RemoveDelegate(d, groupId)
        End Sub

        Protected Overloads Function HasListener(ByVal listener As IBroadcastListener) As Boolean
            Return HasListener(listener, 0)
        End Function

        Protected Overloads Function HasListener(ByVal listener As IBroadcastListener, ByVal groupId As Integer) As Boolean
            Return (Not GetDelegate(listener, groupId) Is Nothing)
        End Function

        Protected Overloads Function HasListeners() As Boolean
            Return Me.HasListeners(0)
        End Function

        Protected Overloads Function HasListeners(ByVal groupId As Integer) As Boolean
            ' Returns False for an invalid id rather than throwing.
            Return (0 <= groupId AndAlso groupId < Me.mBroadcastGroupCount AndAlso mListeners(groupId).Count > 0)
        End Function

#End Region

#Region " Helper Methods: Listeners "

        ''' <summary>
        ''' Complete a broadcast.
        ''' </summary>
        Private Sub EndBroadcast(ByVal ar As IAsyncResult)
            Try
                ' The cast depends on the call having been started with BeginInvoke, whose result
                ' is a remoting AsyncResult exposing the delegate and the state.
                Dim result As System.Runtime.Remoting.Messaging.AsyncResult = CType(ar, System.Runtime.Remoting.Messaging.AsyncResult)
                If TypeOf result.AsyncDelegate Is BroadcastDelegate Then
                    Dim groupId As Integer = CType(result.AsyncState, Integer)
                    Dim d As BroadcastDelegate = CType(result.AsyncDelegate, BroadcastDelegate)
                    Try
                        ' EndInvoke rethrows any exception the listener raised, so the same socket
                        ' rule as in BeginBroadcast applies here.
                        d.EndInvoke(ar)
                    Catch se As System.Net.Sockets.SocketException
                        RemoveDelegate(d, groupId)
                    Catch ex As Exception
                    End Try
                End If
            Finally
                ' Closing the wait handle in Finally releases it even when the cast or EndInvoke
                ' fails.
                ar.AsyncWaitHandle.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Returns Nothing when the id is out of range or no entry's value is this exact listener
        ''' instance.
        ''' </summary>
        Private Function GetDelegate(ByVal listener As IBroadcastListener, ByVal groupId As Integer) As BroadcastDelegate
            If 0 <= groupId AndAlso groupId < Me.mBroadcastGroupCount Then
                SyncLock mListeners(groupId).SyncRoot
                    ' The linear scan runs under the table's lock so it cannot race with Add or
                    ' Remove.
                    For Each d As BroadcastDelegate In mListeners(groupId).Keys
                        If CType(mListeners(groupId)(d), IBroadcastListener) Is listener Then Return d
                    Next
                End SyncLock
            Else : Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Removing a delegate that is no longer present leaves the table unchanged, so a listener
        ''' removed at both begin and end raises no error.
        ''' </summary>
        Private Sub RemoveDelegate(ByVal [delegate] As BroadcastDelegate, ByVal groupId As Integer)
            If 0 <= groupId AndAlso groupId < Me.mBroadcastGroupCount Then
                SyncLock mListeners(groupId).SyncRoot
                    mListeners(groupId).Remove([delegate])
                End SyncLock
            End If
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Holds broadcast arguments for a message.
    ''' </summary>
    ''' <remarks>This class is used by the <see cref="IBroadcastListener.OnBroadcastReceived" IBroadcastListener.OnBroadcastReceived method</remarks>
    <Serializable()> Public Class MessageBroadcastArgs : Inherits BroadcastArgs

#Region " Class Members "

        Private mMessage As String

#End Region

#Region " Class Methods "

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="message">The message being broadcast.</param>
        Public Sub New(ByVal message As String)
            ' Fixes the type to Message so a listener can test Type before casting to read
            ' Message.
            MyBase.New(BroadcastTypeFlags.Message)
            mMessage = message
        End Sub

#End Region

#Region " Class Properties "

        ''' <summary>
        ''' Gets the message of this broadcast.
        ''' </summary>
        Public ReadOnly Property Message() As String
            Get
                Return mMessage
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Holds broadcast arguments for progress.
    ''' </summary>
    ''' <remarks>This class is used by the <see cref="IBroadcastListener.OnBroadcastReceived" IBroadcastListener.OnBroadcastReceived method</remarks>
    <Serializable()> Public Class ProgressBroadcastArgs : Inherits BroadcastArgs

#Region " Class Members "

        Private mMessage As String
        Private mState As Progress.ProgressStateEnum
        Private mTotal As Long
        Private mProcessed As Long
        Private mPercent As Decimal

#End Region

#Region " Class Methods "

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="total">The total number of steps.</param>
        ''' <param name="processed">The number of steps processed to date.</param>
        ''' <param name="percent">The percent complete.</param>
        ''' <param name="message">The message being broadcast.</param>
        Public Sub New(ByVal state As Progress.ProgressStateEnum, ByVal message As String, _
                       ByVal total As Long, ByVal processed As Long, ByVal percent As Decimal)
            ' Fixes the type to Progress; percent is stored as passed and is not derived from
            ' total and processed.
            MyBase.New(BroadcastTypeFlags.Progress)
            mMessage = message
            mState = state
            mTotal = total
            mProcessed = processed
            mPercent = percent
        End Sub

#End Region

#Region " Class Properties "

        ''' <summary>
        ''' Gets the message of this broadcast.
        ''' </summary>
        Public ReadOnly Property Message() As String
            Get
                Return mMessage
            End Get
        End Property

        ''' <summary>
        ''' Gets the state of this broadcast.
        ''' </summary>
        Public ReadOnly Property State() As Progress.ProgressStateEnum
            Get
                Return mState
            End Get
        End Property

        ''' <summary>
        ''' Gets the total number of steps in this broadcast.
        ''' </summary>
        Public ReadOnly Property Total() As Long
            Get
                Return mTotal
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of steps processed in this broadcast.
        ''' </summary>
        Public ReadOnly Property Processed() As Long
            Get
                Return mProcessed
            End Get
        End Property

        ''' <summary>
        ''' Gets the percent complete of this broadcast.
        ''' </summary>
        Public ReadOnly Property Percent() As Decimal
            Get
                Return mPercent
            End Get
        End Property

#End Region

    End Class

End Namespace

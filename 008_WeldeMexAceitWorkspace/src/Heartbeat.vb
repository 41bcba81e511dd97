Imports System
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Broadcasting

''' <summary>
''' Provides lifetime communication between two AppDomains.
''' </summary>
<ComVisible(True), Guid("D5E05A24-33CD-4170-A2EA-5A8A12583E14")> _
   Public Class Heartbeat : Inherits MarshalByRefObject : Implements IHeartbeat

#Region " Member Variables "

  Private mName As String
  ''' <summary>
  ''' -1 marks an unregistered heartbeat; Register sets a non-negative id only once.
  ''' </summary>
  Private mId As Int32 = -1
  Private mActivityLed As Forms.Led

#End Region 'Member Variables

#Region " Construction "

  ''' <summary>
  ''' Creates a new <see cref="Heartbeat"/> object.
  ''' </summary>
  ''' <param name="name">A <see cref="String"/> that indicates the custom name, or Nothing for default.</param>
  Public Sub New(ByVal name As String)
    Me.mName = name
  End Sub

  Public Sub New(ByVal name As String, ByVal activityLed As Forms.Led)
    Me.New(name)
    Me.mActivityLed = activityLed
  End Sub

#End Region 'Construction

#Region " Properties "

  ''' <summary>
  ''' Gets the name of the heartbeat.
  ''' </summary>
  ''' <value>A <see cref="String"/> that contains the name of the heartbeat.</value>
  Public ReadOnly Property Name() As String
    Get
      Return Me.mName
    End Get
  End Property ' Name

  ''' <summary>
  ''' Gets the numeric heartbeat identifier.
  ''' </summary>
  ''' <value>An <see cref="Int32"/> that indicates the numeric identifier assigned to the heartbeat.</value>
  ''' <remarks>An <see cref="InvalidOperationException"/> will typically be raised if this property
  ''' is called before this instance has been registered.</remarks>
  Public ReadOnly Property Id() As Int32
    Get
      Return Me.mId
    End Get
  End Property ' Id

  ''' <summary>
  ''' Gets a value indicating whether this instance has been registered.
  ''' </summary>
  ''' <value>True if this instance has been registered, otherwise False.</value>
  ''' <remarks>A heartbeat instance can only be registered once.</remarks>
  Public ReadOnly Property IsRegistered() As Boolean
    Get
      Return (Me.mId >= 0)
    End Get
  End Property ' IsRegistered

#End Region 'Properties

#Region " Overloads "

  ''' <summary>
  ''' Nothing gives the remoting lease no expiry, so the proxy in the other AppDomain stays valid
  ''' for the object's lifetime.
  ''' </summary>
  Public Overrides Function InitializeLifetimeService() As Object
    Return Nothing
  End Function 'InitializeLifetimeService

  ''' <summary>
  ''' Ids must be zero or greater, and registering twice throws, so the id never changes after the
  ''' first call.
  ''' </summary>
  Public Sub Register(ByVal id As Int32) Implements IHeartbeat.Register
    ' This primarily defensive test anticipates a logical fault in the
    ' process of scheduling callbacks from collision notifiers.
    If Not id >= 0 Then Throw New ArgumentOutOfRangeException("id", "id must be non-negative")
    ' This primarily anticipates interim error dialogs displayed to the
    ' user as a result of an otherwise handled error.
    If Me.IsRegistered Then Throw New InvalidOperationException("Heartbeat has already been registered")
    Me.mId = id
  End Sub ' Register

  Private Sub IHeartbeat_OnBroadcastReceived(ByVal sender As Object, ByVal e As Broadcasting.BroadcastArgs) Implements Broadcasting.IBroadcastListener.OnBroadcastReceived
    ' Only Beat broadcasts reach OnBeat; all other broadcast types are ignored.
    If e.Type = BroadcastTypeFlags.Heartbeat Then
      OnBeat(sender, e)
    End If
  End Sub ' IHeartbeat_OnBroadcastReceived

  Protected Overridable Sub OnBeat(ByVal sender As Object, ByVal e As BroadcastArgs)
    ' The LED is optional; without one a beat has no visible effect.
    If mActivityLed IsNot Nothing Then
      mActivityLed.Blink(100)
    End If
  End Sub

#End Region 'Overloads

End Class 'Heartbeat

' Base for objects that report their own changes through a Modified event, with optional batching
' and pausing of that reporting. Between BeginUpdate and EndUpdate, events passed to the
' overridable OnModified are queued, then either raised in order or dropped on request. Derived
' classes supply trackers by overriding PropertiesTracker and AggregatesTracker. Suspend, resume,
' reset and dispose are forwarded to whichever of those is not Nothing.
Option Explicit On 

Imports System.Collections

Namespace Events

  Public MustInherit Class ModifiedObjectBase
    Implements IModificationSemantics
    Implements IDisposable

#Region "Public Member Variables"
    Public Event Modified As IModificationEvents.ModifiedEventHandler Implements IModificationEvents.Modified
#End Region
#Region "Private Member Variables"
    Private mIsUpdating As Boolean
    Private mIsSuspended As Boolean
    Private mPendingModificationsQueue As New Queue
#End Region
#Region "Constructor"
    Protected Sub New()
      MyBase.New()
    End Sub
#End Region
#Region "Public Properties"
    Public MustOverride ReadOnly Property IsModified() As Boolean Implements IModificationSemantics.IsModified
    Public ReadOnly Property IsUpdating() As Boolean
      Get
        Return mIsUpdating
      End Get
    End Property
    Public ReadOnly Property IsSuspended() As Boolean
      Get
        Return mIsSuspended
      End Get
    End Property
#End Region
#Region "Protected Properties"
    Protected Overridable ReadOnly Property PropertiesTracker() As PropertiesTracker
      Get
        Return Nothing
      End Get
    End Property
    Protected Overridable ReadOnly Property AggregatesTracker() As AggregatesTracker
      Get
        Return Nothing
      End Get
    End Property
#End Region
#Region "Protected Methods"
    Protected Sub OnModified()
      ' Raises the event at once and bypasses the update queue, passing the MethodBase from
      ' Runtime.GetCallingMethod as the calling method.
      RaiseEvent Modified(Me, New ModifiedEventArgs(Runtime.GetCallingMethod()))
    End Sub
    Protected Overridable Sub OnModified(ByVal sender As Object, ByVal e As ModifiedEventArgs)
      If mIsUpdating Then
        mPendingModificationsQueue.Enqueue(New ModifiedEventInfo(sender, e))
      Else
        RaiseEvent Modified(sender, e)
      End If
    End Sub
#End Region
#Region "Public Methods"

    ''' <summary>
    ''' This is a flag, not a counter, so nested BeginUpdate calls all end at the first EndUpdate.
    ''' </summary>
    Public Overridable Sub BeginUpdate()
      mIsUpdating = True
    End Sub
    Public Overridable Sub EndUpdate()
      EndUpdate(False)
    End Sub
    Public Overridable Sub EndUpdate(ByVal discardPendingModifications As Boolean)
      ' mIsUpdating stays True while the queue drains, so any event a handler passes to OnModified
      ' is queued and drained in the same loop.
      If mIsUpdating AndAlso Not discardPendingModifications Then
        While mPendingModificationsQueue.Count > 0
          Dim info As ModifiedEventInfo = CType(mPendingModificationsQueue.Dequeue(), ModifiedEventInfo)
          RaiseEvent Modified(info.Sender, info.e)
        End While
        mIsUpdating = False
      ElseIf mIsUpdating Then
        mPendingModificationsQueue.Clear()
        mIsUpdating = False
      End If
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)

    End Sub

#End Region
#Region "Protected Methods"

    ''' <summary>
    ''' Calling this twice has no further effect. While suspended, the trackers are detached, so
    ''' changes made during that time are not recorded.
    ''' </summary>
    Protected Overridable Sub SuspendModificationTracking()
      If Not mIsSuspended Then
        mIsSuspended = True
        PropertiesTracker?.Disable()
        AggregatesTracker?.Disable()
      End If
    End Sub
    Protected Sub ResumeModificationTracking()
      ResumeModificationTracking(False)
    End Sub
    ''' <summary>
    ''' By default the trackers are reset before being re-enabled, so changes recorded before the
    ''' suspension are forgotten; pass True to keep them.
    ''' </summary>
    Protected Overridable Sub ResumeModificationTracking(ByVal preservePriorModifications As Boolean)
      If mIsSuspended Then
        If PropertiesTracker IsNot Nothing Then
          If Not preservePriorModifications Then PropertiesTracker.Reset()
          PropertiesTracker.Enable()
        End If
        If AggregatesTracker IsNot Nothing Then
          If Not preservePriorModifications Then AggregatesTracker.Reset()
          AggregatesTracker.Enable()
        End If
        mIsSuspended = False
      End If
    End Sub
    Protected Overridable Sub ResetModificationTracking()
      PropertiesTracker?.Reset()
      AggregatesTracker?.Reset()
    End Sub
    ''' <summary>
    ''' Disposes the trackers regardless of the value of disposing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      PropertiesTracker?.Dispose()
      AggregatesTracker?.Dispose()
    End Sub
#End Region

  End Class
End Namespace

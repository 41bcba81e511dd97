' Tracks which child objects of an owner have changed by listening to the Modified events and the
' Added and Removed collection events of its sources. The constructor stores the owner and
' callback, registers the sources and subscribes to them. Disable and Enable detach and reattach
' the handlers, and Reset clears what has been recorded without touching the subscriptions. Each
' handled event updates a per-item state table and then calls the callback with the owner as
' sender.
Imports WeldeMex.Aceit.Util.Events
Imports System
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Namespace Events

  Public Class AggregatesTracker
    Implements IDisposable

#Region "Constructors"
    Public Sub New(ByVal owner As IModificationSemantics,
                   ByVal modifiedEvent As ModifiedEventDelegate,
                   ByVal ParamArray eventSources() As Object)
      MyBase.New()
      mOwner = owner
      mModifiedEvent = modifiedEvent
      AddAggregates(eventSources)
      Enable()
    End Sub
#End Region
#Region "Private Member Variables"
    Private mOwner As IModificationSemantics
    Private mModifiedEvent As ModifiedEventDelegate
    ''' <summary>
    ''' Each item's state is two flags. Absent means unchanged, Nothing means modified in place,
    ''' False means added or removed, and True means both. An add or remove flips membership (absent
    ''' to False, Nothing to True, and back), a Modified event sets the in-place flag, and a
    ''' reverted one clears it.
    ''' </summary>
    Private mModifiedAggregates As New Hashtable
    Private mEventSources As New ArrayList
#End Region
#Region "Public Properties"
    Public ReadOnly Property HasModifiedItems() As Boolean
      Get
        Return (mModifiedAggregates.Count > 0)
      End Get
    End Property
#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Only objects implementing IModificationEvents or ICollectionEvents are kept; anything else,
    ''' including Nothing, is dropped silently. Sources added here are not subscribed until Enable
    ''' runs again.
    ''' </summary>
    Public Sub AddAggregates(ByVal ParamArray eventSources() As Object)
      For Each o As Object In eventSources
        If TypeOf o Is IModificationEvents OrElse
           TypeOf o Is ICollectionEvents Then
          mEventSources.Add(o)
        End If
      Next

    End Sub
    Public Sub Reset()
      mModifiedAggregates.Clear()
    End Sub
    ''' <summary>
    ''' Detaching first stops a source from getting a second copy of each handler when Enable is
    ''' called while already enabled. RemoveHandler matches the new delegate by its target and
    ''' method.
    ''' </summary>
    Public Sub Enable()
      Disable()
      For Each o As Object In mEventSources
        If TypeOf o Is IModificationEvents Then
          AddHandler CType(o, IModificationEvents).Modified, New IModificationEvents.ModifiedEventHandler(AddressOf OnItemModified)
        End If
        If TypeOf o Is ICollectionEvents Then
          Dim des As ICollectionEvents = CType(o, ICollectionEvents)
          AddHandler des.Added, New ICollectionEvents.AddedEventHandler(AddressOf OnItemAdded)
          AddHandler des.Removed, New ICollectionEvents.RemovedEventHandler(AddressOf OnItemRemoved)
        End If
      Next
    End Sub
    Public Sub Disable()
      For Each o As Object In mEventSources
        If TypeOf o Is IModificationEvents Then
          RemoveHandler CType(o, IModificationEvents).Modified, New IModificationEvents.ModifiedEventHandler(AddressOf OnItemModified)
        End If
        If TypeOf o Is ICollectionEvents Then
          Dim des As ICollectionEvents = CType(o, ICollectionEvents)
          RemoveHandler des.Added, New ICollectionEvents.AddedEventHandler(AddressOf OnItemAdded)
          RemoveHandler des.Removed, New ICollectionEvents.RemovedEventHandler(AddressOf OnItemRemoved)
        End If

      Next

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
    End Sub
    ''' <summary>
    ''' Example: an item modified once is stored as Nothing, and a later reverted event removes it;
    ''' isReverting then tells whether the whole owner is back to unmodified. If the item had also
    ''' been added (True), the revert only drops it to False and isReverting stays False.
    ''' </summary>
    Private Sub OnItemModified(ByVal sender As Object, ByVal e As ModifiedEventArgs)
      Dim isReverting As Boolean
      If Not e.IsReverted Then
        If Not mModifiedAggregates.ContainsKey(sender) Then
          mModifiedAggregates.Add(sender, Nothing)
        ElseIf mModifiedAggregates(sender) IsNot Nothing Then
          mModifiedAggregates(sender) = True
        End If
      ElseIf mModifiedAggregates.ContainsKey(sender) Then
        If mModifiedAggregates(sender) IsNot Nothing Then
          mModifiedAggregates(sender) = False
        Else
          mModifiedAggregates.Remove(sender)
          isReverting = Not mOwner.IsModified
        End If
      Else
        isReverting = Not mOwner.IsModified
      End If
      If mModifiedEvent IsNot Nothing Then
        mModifiedEvent(mOwner, New ModifiedEventArgs(Nothing, isReverting))
      End If
    End Sub
    ''' <summary>
    ''' Example: an item removed and then added again goes absent, False, absent, so the two changes
    ''' cancel out. If it was modified in between, it goes Nothing, True, Nothing.
    ''' </summary>
    Private Sub OnItemAdded(ByVal sender As Object, ByVal e As CollectionEventArgs)
      For Each o As Object In e.Items
        If Not mModifiedAggregates.ContainsKey(o) Then
          mModifiedAggregates.Add(o, False)
        Else
          Dim state As Object = mModifiedAggregates(o)
          If state Is Nothing Then
            mModifiedAggregates(o) = True
          ElseIf Not DirectCast(state, Boolean) Then
            mModifiedAggregates.Remove(o)
          Else
            mModifiedAggregates(o) = Nothing
          End If
        End If
      Next
      If mModifiedEvent IsNot Nothing Then
        mModifiedEvent(mOwner, New ModifiedEventArgs(Nothing, Not mOwner.IsModified))
      End If

    End Sub
    ''' <summary>
    ''' Same toggle as OnItemAdded, because both adding and removing flip an item's membership flag.
    ''' </summary>
    Private Sub OnItemRemoved(ByVal sender As Object, ByVal e As CollectionEventArgs)
      For Each o As Object In e.Items
        If Not mModifiedAggregates.ContainsKey(o) Then
          mModifiedAggregates.Add(o, False)
        Else
          Dim state As Object = mModifiedAggregates(o)
          If state Is Nothing Then
            mModifiedAggregates(o) = True
          ElseIf Not DirectCast(state, Boolean) Then
            mModifiedAggregates.Remove(o)
          Else
            mModifiedAggregates(o) = Nothing
          End If
        End If
      Next
      If mModifiedEvent IsNot Nothing Then
        mModifiedEvent(mOwner, New ModifiedEventArgs(Nothing, Not mOwner.IsModified))
      End If
    End Sub

#End Region
#Region "Protected Methods"
    ''' <summary>
    ''' Handlers are detached before the source list is cleared, because Disable walks that list to
    ''' find what to unsubscribe.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
        Me.Disable()
        mEventSources.Clear()
        mModifiedAggregates.Clear()
        mModifiedEvent = Nothing
        mOwner = Nothing
      End If
    End Sub
#End Region
  End Class

End Namespace

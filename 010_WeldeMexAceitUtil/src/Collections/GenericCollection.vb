' Adds public mutators and change notification to the base list. Each public method forwards to a
' protected underscore method of GenericReadOnlyCollection, which calls back into the QueryAdding,
' QueryRemoving, NotifyAdded and NotifyRemoved overrides here. The query overrides raise the
' cancellable Adding and Removing events. The notify overrides raise Added and Removed, and hook
' or unhook each item's own Modified event so that item changes bubble out as this collection's
' Modified. The Events flag silences Added, Removed and Modified but not Adding or Removing, so
' vetoes keep working while notification is off.
Imports System.Collections
Imports System.Collections.Generic

Imports WeldeMex.Aceit.Util.Events

Namespace Collections

    Public Class GenericCollection(Of T)
        Inherits GenericReadOnlyCollection(Of T)
        Implements ICollectionEvents, IModificationEvents


#Region " Events "

        Public Event Adding(ByVal sender As Object, ByVal e As CancelEventArgs) Implements ICollectionEvents.Adding
        Public Event Added(ByVal sender As Object, ByVal e As CollectionEventArgs) Implements ICollectionEvents.Added
        Public Event Removing(ByVal sender As Object, ByVal e As CancelEventArgs) Implements ICollectionEvents.Removing
        Public Event Removed(ByVal sender As Object, ByVal e As CollectionEventArgs) Implements ICollectionEvents.Removed
        Public Event Modified(ByVal sender As Object, ByVal e As ModifiedEventArgs) Implements IModificationEvents.Modified

#End Region


#Region " Attributes "

        ''' <summary>
        ''' VB runs field initializers after MyBase.New, so items passed to a constructor are added
        ''' while this is still False, and no Added event fires for them.
        ''' </summary>
        Private mEvents As Boolean = True

#End Region


#Region " Constructor "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal owner As Object)
            MyBase.New(owner)
        End Sub

        Public Sub New(ByVal ParamArray items As T())
            MyBase.New(items)
        End Sub

        Public Sub New(ByVal owner As Object, ByVal ParamArray items As T())
            MyBase.New(owner, items)
        End Sub

        Public Sub New(ByVal items As IEnumerable)
            MyBase.New(items)
        End Sub

        Public Sub New(ByVal owner As Object, ByVal items As IEnumerable)
            MyBase.New(owner, items)
        End Sub

#End Region


#Region " Properties "

        Public Property Events() As Boolean
            Get
                Return Me.mEvents
            End Get
            Set(ByVal value As Boolean)
                Me.mEvents = value
            End Set
        End Property

#End Region


#Region " Methods "

        Public Overridable Function Add(ByVal item As T) As Integer
            Return Me._Add(item)
        End Function

        Public Overridable Sub AddRange(ByVal ParamArray items As T())
            Me._AddRange(items)
        End Sub

        Public Overridable Sub AddRange(ByVal items As IEnumerable)
            Me._AddRange(items)
        End Sub

        Public Overridable Function Insert(ByVal index As Integer, ByVal item As T) As Boolean
            Return Me._Insert(index, item)
        End Function

        ''' <summary>
        ''' The Boolean from _Move is dropped, and a move raises no Adding, Removing, Added or
        ''' Removed event.
        ''' </summary>
        Public Overridable Sub Move(ByVal index As Integer, ByVal item As T)
            Me._Move(index, item)
        End Sub

        Public Overridable Function RemoveAt(ByVal index As Integer) As T
            Return Me._RemoveAt(index)
        End Function

        ''' <summary>
        ''' The index is found with Equals, and it is returned even when a Removing handler
        ''' cancelled the removal; a negative value means the item was absent.
        ''' </summary>
        Public Overridable Function Remove(ByVal item As T) As Integer
            Return Me._Remove(item)
        End Function

        Public Overridable Sub Clear()
            Me._Clear()
        End Sub

        Protected Sub OnModified(ByVal sender As Object, ByVal e As ModifiedEventArgs)
            If Me.mEvents Then
                RaiseEvent Modified(sender, e)
            End If
        End Sub

        ''' <summary>
        ''' This is attached to each contained item's Modified event in NotifyAdded, so the sender
        ''' passed on is the item itself, not this collection.
        ''' </summary>
        Private Sub OnItemModified(ByVal sender As Object, ByVal e As ModifiedEventArgs)
            If Me.mEvents Then
                RaiseEvent Modified(sender, e)
            End If
        End Sub

        ''' <summary>
        ''' Handlers veto an add by setting Cancel. A Nothing item skips the event and reaches the
        ''' end of the function, which returns False, so it is refused without the base
        ''' ArgumentNullException even when RaisesErrors is on.
        ''' </summary>
        Protected Overrides Function QueryAdding(ByVal item As T) As Boolean
            If item IsNot Nothing Then
                Dim args As New CancelEventArgs(item)
                RaiseEvent Adding(Me, args)

                Return (Not args.Cancel)
            End If
        End Function

        ''' <summary>
        ''' This follows the same pattern as QueryAdding. For a Nothing item it returns False, and
        ''' _Clear and _RemoveAt then drop Nothing entries by their own checks.
        ''' </summary>
        Protected Overrides Function QueryRemoving(ByVal item As T) As Boolean
            If item IsNot Nothing Then
                Dim args As New CancelEventArgs(item)
                RaiseEvent Removing(Me, args)

                Return (Not args.Cancel)
            End If
        End Function

        Protected Overrides Sub NotifyAdded(ByVal index As Integer, ByVal items As T())
            If items IsNot Nothing Then
                For Each item As T In items
                    ' Handlers are attached even while Events is False, so an item added during
                    ' silence still reports Modified once events are turned back on.
                    If TypeOf (item) Is IModificationEvents Then
                        AddHandler CType(item, IModificationEvents).Modified, AddressOf OnItemModified
                    End If
                Next

                ' The base _AddRange calls this even when it accepted nothing, hence the guard
                ' against an empty array.
                If Me.mEvents AndAlso items.Length > 0 Then
                    RaiseEvent Added(Me, New CollectionEventArgs(items))
                End If
            End If
        End Sub

        Protected Overrides Sub NotifyRemoved(ByVal index As Integer, ByVal items As T())
            If items IsNot Nothing Then
                For Each item As T In items
                    If TypeOf (item) Is IModificationEvents Then
                        RemoveHandler CType(item, IModificationEvents).Modified, AddressOf OnItemModified
                    End If
                Next

                If Me.mEvents AndAlso items.Length > 0 Then
                    RaiseEvent Removed(Me, New CollectionEventArgs(items))
                End If
            End If
        End Sub

#End Region

    End Class

End Namespace

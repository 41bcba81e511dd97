' Provides a typed dictionary over a Hashtable that raises cancellable Adding and Removing events
' before changes and Added, Removed and Modified events after them. Typed members do the work,
' while the untyped IDictionary members only check that key and value are of types K and T and
' silently ignore anything else. Values that themselves raise Modified are subscribed when added
' and unsubscribed when removed or replaced, so their changes bubble up as this dictionary's
' Modified event. The Events flag only suppresses Added, Removed and Modified; subscriptions are
' kept up either way, and Adding and Removing are always raised.
Imports System.Collections.Generic
Namespace Collections

    Public Class GenericDictionary(Of K, T)
        Implements IDictionary, IEnumerable(Of T), Events.ICollectionEvents, Events.IModificationEvents

        Public Event Adding(ByVal sender As Object, ByVal e As Events.CancelEventArgs) Implements Events.ICollectionEvents.Adding

        Public Event Added(ByVal sender As Object, ByVal e As Events.CollectionEventArgs) Implements Events.ICollectionEvents.Added

        Public Event Removing(ByVal sender As Object, ByVal e As Events.CancelEventArgs) Implements Events.ICollectionEvents.Removing

        Public Event Removed(ByVal sender As Object, ByVal e As Events.CollectionEventArgs) Implements Events.ICollectionEvents.Removed

        Public Event Modified(ByVal sender As Object, ByVal e As Events.ModifiedEventArgs) Implements Events.IModificationEvents.Modified

        Public Sub New()
        End Sub

        Public Sub New(ByVal dictionary As IDictionary)
            MyBase.New()
            ' AddRange returns at once on Nothing, so this constructor then yields an empty
            ' dictionary.
            AddRange(dictionary)
        End Sub

        Private mInnerList As New Hashtable

        Default Public Overridable Property Item(ByVal key As K) As T
            Get
                ' A missing key gives Nothing from the Hashtable, so the getter returns the
                ' default of T.
                Return mInnerList.Item(key)
            End Get

            Set(ByVal value As T)
                ' Replacing a value with a different object unsubscribes the old one's Modified
                ' handler; the setter raises no Adding or Added event, only Modified, and only
                ' when Events is on.
                Dim oldValue As Object = mInnerList.Item(key)
                If TypeOf oldValue Is Events.IModificationEvents AndAlso oldValue IsNot CObj(value) Then
                    RemoveHandler DirectCast(oldValue, Events.IModificationEvents).Modified, AddressOf Me.OnItemModified
                End If
                mInnerList.Item(key) = value
                If mEvents Then
                    RaiseEvent Modified(Me, New Events.ModifiedEventArgs(Runtime.GetCallingMethod))
                End If
            End Set
        End Property

        Default Public Property Item(ByVal key As Object) As Object Implements IDictionary.Item
            Get
                Return mInnerList.Item(key)
            End Get
            Set(ByVal value As Object)
                If Not (TypeOf key Is K) OrElse Not (TypeOf value Is T) Then
                    Return
                End If
                Item(DirectCast(key, K)) = DirectCast(value, T)

            End Set
        End Property

        Public Overridable ReadOnly Property Count() As Integer Implements ICollection.Count
            Get
                Return mInnerList.Count
            End Get
        End Property

        Public ReadOnly Property Keys() As ICollection Implements IDictionary.Keys
            Get
                Return mInnerList.Keys
            End Get
        End Property

        Public ReadOnly Property Values() As ICollection Implements IDictionary.Values
            Get
                Return mInnerList.Values
            End Get
        End Property

        Public ReadOnly Property IsFixedSize() As Boolean Implements IDictionary.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property IsReadOnly() As Boolean Implements IDictionary.IsReadOnly
            Get
                Return False
            End Get
        End Property

        Private mEvents As Boolean = True
        Public Property Events() As Boolean
            Get
                Return mEvents
            End Get
            Set(ByVal Value As Boolean)
                mEvents = Value
            End Set
        End Property

        Private ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
            Get
                Return mInnerList.IsSynchronized
            End Get
        End Property

        Private ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
            Get
                Return mInnerList.SyncRoot
            End Get
        End Property

        Public Overridable Sub Add(ByVal key As K, ByVal item As T)
            ' Hashtable.Add throws when the key is already present, so unlike the indexer and
            ' AddRange this overload never overwrites an entry.
            If QueryAdding(item) Then
                mInnerList.Add(key, item)
                NotifyAdded(New T() {item})
            End If
        End Sub

        Protected Sub Add(ByVal key As Object, ByVal item As Object)
            ' Protected, so it is reached only through IDictionary.Add and derived classes;
            ' wrong-typed pairs are ignored rather than rejected with an error.
            If Not (TypeOf key Is K) OrElse Not (TypeOf item Is T) Then
                Return
            End If
            Add(DirectCast(key, K), DirectCast(item, T))
        End Sub

        Private Sub Add_IDictionary(ByVal key As Object, ByVal item As Object) Implements IDictionary.Add
            Me.Add(key, item)
        End Sub

        Public Sub AddRange(ByVal dictionary As GenericDictionary(Of K, T))
            If dictionary Is Nothing Then Return
            AddRange(dictionary.mInnerList)
        End Sub

        Public Sub AddRange(ByVal dictionary As IDictionary)
            If dictionary Is Nothing Then Return
            Dim addedList As New List(Of T)
            ' Only entries whose key is a K and whose value is a T are taken. Existing keys are
            ' overwritten through the indexer rather than Add, so no duplicate-key error occurs.
            Dim kEnumerator As IEnumerator = dictionary.Keys.GetEnumerator
            Do While kEnumerator.MoveNext
                Dim key As Object = kEnumerator.Current
                If TypeOf key Is K Then
                    Dim value As Object = dictionary(key)
                    If TypeOf value Is T Then
                        Dim item As T = DirectCast(value, T)
                        If QueryAdding(item) Then
                            ' The replaced value is unsubscribed here, and the new one is
                            ' subscribed later by NotifyAdded.
                            Dim oldValue As Object = mInnerList(key)
                            If TypeOf oldValue Is Events.IModificationEvents Then
                                RemoveHandler DirectCast(oldValue, Events.IModificationEvents).Modified, AddressOf Me.OnItemModified
                            End If
                            mInnerList(key) = item
                            addedList.Add(item)
                        End If
                    End If
                End If
            Loop
            ' All accepted items go out in one Added event; for example, three candidates with one
            ' cancelled give a single event carrying two items, and all refused gives none.
            NotifyAdded(addedList.ToArray)
        End Sub

        Public Overridable Function Remove(ByVal key As K) As T
            ' Returns the default of T when the key is absent, the value is not a T, or a Removing
            ' handler cancels; in those cases the entry stays.
            Dim value As Object = mInnerList.Item(key)
            If TypeOf value Is T Then
                Dim item As T = DirectCast(value, T)
                If QueryRemoving(item) Then
                    mInnerList.Remove(key)
                    NotifyRemoved(New T() {item})
                    Return item
                End If
            End If
        End Function

        Protected Sub Remove(ByVal key As Object)
            If TypeOf key Is K Then
                ' Keys not of type K are ignored, so removal through IDictionary never fails on a
                ' wrong type.
                Me.Remove(DirectCast(key, K))
            End If
        End Sub

        Private Sub Remove_IDictionary(ByVal key As Object) Implements IDictionary.Remove
            Me.Remove(key)
        End Sub

        Public Sub Clear() Implements IDictionary.Clear
            '  create a new list for storing the keys
            '  prevents an error coming from deleting elements while enumerating
            Dim keyList As New ArrayList(mInnerList.Keys)
            ' Entries whose removal is cancelled remain, so Clear can leave the dictionary
            ' non-empty; the items actually removed are reported together in one Removed event.
            Dim removedList As New List(Of T)
            Dim kEnumerator As IEnumerator = keyList.GetEnumerator
            Do While kEnumerator.MoveNext
                Dim key As Object = kEnumerator.Current
                Dim value As Object = mInnerList.Item(key)
                If TypeOf value Is T Then
                    Dim item As T = DirectCast(value, T)
                    If QueryRemoving(item) Then
                        mInnerList.Remove(key)
                        removedList.Add(item)
                    End If
                End If
            Loop
            NotifyRemoved(removedList.ToArray)
        End Sub

        Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements ICollection.CopyTo
            ' Copies the Hashtable's entries, so the target array receives DictionaryEntry
            ' elements rather than bare values.
            mInnerList.CopyTo(array, index)
        End Sub

        Public Function Contains(ByVal key As Object) As Boolean Implements IDictionary.Contains
            ' Checks keys only, as Hashtable.Contains does.
            Return mInnerList.Contains(key)
        End Function

        Private Function GetEnumerator_IDictionary() As IDictionaryEnumerator Implements IDictionary.GetEnumerator
            Return mInnerList.GetEnumerator
        End Function

        Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mInnerList.GetEnumerator
        End Function

        Private Function Generic_GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            ' The typed enumerator wraps the Hashtable's own enumerator, so it follows the
            ' Hashtable's unordered sequence.
            Return New GenericEnumeratorAdapter(Of T)(mInnerList.GetEnumerator)
        End Function

        ''' <summary>
        ''' Lets derived classes forward a Modified event through this dictionary, subject to the
        ''' Events flag.
        ''' </summary>
        Protected Sub OnModified(ByVal sender As Object, ByVal e As Events.ModifiedEventArgs)
            If Not mEvents Then Return
            RaiseEvent Modified(sender, e)
        End Sub

        Private Sub OnItemModified(ByVal sender As Object, ByVal e As Events.ModifiedEventArgs)
            If Not mEvents Then
                Return
            End If
            RaiseEvent Modified(sender, e)
        End Sub

        Protected Overridable Function QueryAdding(ByVal item As T) As Boolean
            ' Nothing converts to False here, so null items are always refused without raising
            ' Adding.
            If item Is Nothing Then Return Nothing
            Dim e As New Events.CancelEventArgs(item)
            RaiseEvent Adding(Me, e)
            Return Not e.Cancel
        End Function

        Protected Overridable Function QueryRemoving(ByVal item As T) As Boolean
            ' Same rule for removal: a null item is never removed, and Removing is raised once per
            ' candidate.
            If item Is Nothing Then Return Nothing
            Dim e As New Events.CancelEventArgs(item)
            RaiseEvent Removing(Me, e)
            Return Not e.Cancel
        End Function

        Protected Overridable Sub NotifyAdded(ByVal items As T())
            If items Is Nothing Then Return

            ' Subscribing happens whether or not Events is on, so turning Events back on later
            ' restores bubbling without re-adding items.
            For Each item As T In items
                If TypeOf item Is Events.IModificationEvents Then
                    AddHandler DirectCast(item, Events.IModificationEvents).Modified, AddressOf Me.OnItemModified
                End If
            Next
            If mEvents AndAlso items.Length > 0 Then
                RaiseEvent Added(Me, New Events.CollectionEventArgs(items))
            End If

        End Sub

        ''' <summary>
        ''' Mirrors NotifyAdded: each removed item is unsubscribed before the single Removed event,
        ''' and an empty batch raises nothing.
        ''' </summary>
        Protected Overridable Sub NotifyRemoved(ByVal items As T())
            If items Is Nothing Then Return
            For Each item As T In items
                If TypeOf item Is Events.IModificationEvents Then
                    RemoveHandler DirectCast(item, Events.IModificationEvents).Modified, AddressOf Me.OnItemModified
                End If
            Next
            If mEvents AndAlso items.Length > 0 Then RaiseEvent Removed(Me, New Events.CollectionEventArgs(items))
        End Sub

    End Class

End Namespace

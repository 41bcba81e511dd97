Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Events
Imports WeldeMex.Aceit.Util.Broadcasting

''' <summary>
''' Provides an abstract base class for in-memory objects that
''' function as an interface to the contents of objects on disk
''' or in a resource.
''' </summary>
Partial Public MustInherit Class DataObjectBase : Inherits ModifiedObjectBase

#Region " Member Variables "

  ''' <summary>
  ''' Both flags are set together on a successful deep load, so the deep flag is never True while
  ''' the shallow flag is False.
  ''' </summary>
  Private mHasShallowLoadedSource As Boolean
  Private mHasDeepLoadedSource As Boolean
  Private mSource As SourceBase

  ' True after UpdateSource is called, before source is modified.
  Private mIsModifying As Boolean

  Private mSourceModificationListener As SourceListener
  Private mListenForSourceModifications As Boolean

#End Region 'Member Variables

#Region " Construction "

  ''' <summary>
  ''' Creates a new <see cref="DataObjectBase"/> object.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Creates a new <see cref="DataObjectBase"/> object backed by the specified source.
  ''' </summary>
  ''' <param name="source">The source on which the initial data is based, or Nothing for default.</param>
  Public Sub New(ByVal source As SourceBase)
    ' Don't listen for modifications by default.
    SetSource(source, Not DeferLoadingSource, False)
  End Sub

  ''' <summary>
  ''' Creates a new <see cref="DataObjectBase"/> object backed by the specified source.
  ''' </summary>
  ''' <param name="source">The source on which the initial data is based, or Nothing for default.</param>
  ''' <param name="listenForSourceModifications">Whether to listen for <paramref name="source"/> modifications.</param>
  Public Sub New(ByVal source As SourceBase, ByVal listenForSourceModifications As Boolean)
    ' Overrides of DeferLoadingSource and ListenForSourceModifications run here, before the
    ' derived constructor body has set its fields.
    SetSource(source, Not DeferLoadingSource, listenForSourceModifications)
  End Sub

#End Region 'Construction

#Region " Source "

  ''' <summary>
  ''' Gets or sets the source of the data.
  ''' </summary>
  ''' <value>The <see cref="SourceBase"/> on which the data is based.</value>
  ''' <exception cref="ArgumentException"><paramref name="value"/> is invalid for this object type.</exception>
  Public Overridable Property Source() As SourceBase
    Get
      Return mSource
    End Get
    Set(ByVal value As SourceBase)
      ' Assigning a source loads it right away only when loading is not deferred; otherwise the
      ' first LoadSource call loads it.
      ChangeSource(value, Not DeferLoadingSource)
    End Set
  End Property ' Source

  ''' <summary>
  ''' Gets the timestamp of the source at the time the source was last loaded into memory.
  ''' </summary>
  ''' <value>A <see cref="Date"/> that contains the time at which the source was loaded into memory. Returns <see cref="Date"/>.MinValue by default.</value>
  Public Overridable ReadOnly Property Timestamp() As Date
    Get
      Return Date.MinValue
    End Get
  End Property ' Timestamp

  ''' <summary>
  ''' Gets a value indicating whether to listen for source modifications.
  ''' </summary>
  ''' <remarks>Returns False by default.</remarks>
  Protected Overridable ReadOnly Property ListenForSourceModifications() As Boolean
    Get
      Return mListenForSourceModifications
    End Get
  End Property ' ListenForSourceModifications

  ''' <summary>
  ''' Gets a value indicating that the data is loaded progressively.
  ''' </summary>
  ''' <value>True.</value>
  Protected Overridable ReadOnly Property DeferLoadingSource() As Boolean
    Get
      Return True
    End Get
  End Property ' DeferLoadingSource

  ''' <summary>
  ''' Gets a value indicating whether the object has loaded the source contents so far.
  ''' </summary>
  ''' <value>True if the source has been loaded, otherwise False.</value>
  Protected ReadOnly Property HasLoadedSource() As Boolean
    Get
      Return Me.HasLoadedSource(False)
    End Get
  End Property ' HasLoadedSource

  Protected ReadOnly Property HasLoadedSource(ByVal deep As Boolean) As Boolean
    Get
      ' A deep query is satisfied only when both flags are set; a shallow query needs only the
      ' shallow flag.
      Return mHasShallowLoadedSource AndAlso (Not deep OrElse mHasDeepLoadedSource)
    End Get
  End Property ' HasLoadedSource

  ''' <summary>
  ''' Loads source data if it is not already loaded.
  ''' </summary>
  ''' <remarks>You can detect whether source data has been loaded using the <see cref="HasLoadedSource"/> property.</remarks>
  Public Overridable Sub LoadSource()
    ' Can't load or reload source data when object has fresh changes.
    If Not mHasShallowLoadedSource AndAlso Not Me.IsModified Then
      ' The result of OnLoadingSource becomes the loaded state, so a failed load is retried on the
      ' next call.
      mHasShallowLoadedSource = Me.OnLoadingSource(False, False)
    End If
  End Sub

  Public Overridable Sub LoadSource(ByVal reload As Boolean)
    ' Can't load or reload source data when object has fresh changes.
    If reload OrElse (Not mHasShallowLoadedSource AndAlso Not Me.IsModified) Then
      ' A reload skips the IsModified check and discards in-memory changes; the current shallow
      ' flag tells OnLoadingSource whether to discard an existing page.
      mHasShallowLoadedSource = Me.OnLoadingSource(mHasShallowLoadedSource, False)
    End If
  End Sub

  Public Overridable Sub LoadSource(ByVal reload As Boolean, ByVal deep As Boolean)
    ' Can't load or reload source data when object has fresh changes.
    If reload OrElse (Not Me.HasLoadedSource(deep) AndAlso Not Me.IsModified) Then
      ' The flags change only when the load succeeds. A shallow load after a deep one clears the
      ' deep flag.
      If Me.OnLoadingSource(mHasDeepLoadedSource, deep) Then
        mHasDeepLoadedSource = deep
        mHasShallowLoadedSource = True
      End If
    End If
  End Sub

  ''' <summary>
  ''' Updates the source data.
  ''' </summary>
  ''' <remarks>Data is not directly written to the Source file.</remarks>
  Public Overridable Sub UpdateSource()
    If mSource IsNot Nothing Then
      ' With a listener attached, the next Content broadcast from this source is treated as our
      ' own write and swallowed instead of causing a reload.
      mIsModifying = (mSourceModificationListener IsNot Nothing)
      Try
        Me.OnUpdatingSource()
      Catch ex As Exception
        ' The flag is cleared on failure so that the next outside modification is not mistaken for
        ' our own write.
        mIsModifying = False
        Throw New RethrownException(ex)
      End Try
    Else
      Throw New InvalidOperationException()
    End If
  End Sub

  ''' <summary>
  ''' Commits the data to its source.
  ''' </summary>
  ''' <exception cref="InvalidOperationException"><see cref="Source"/> is Nothing.</exception>
  Public Overridable Sub Commit()
    If mSource IsNot Nothing Then
      Me.UpdateSource()
      ' In-memory changes are written to the source before the source commits them.
      mSource.Commit()
    Else
      Throw New InvalidOperationException()
    End If
  End Sub

  Private Sub OnSourceModified(ByVal sender As Object, ByVal e As BroadcastArgs)
    ' Only content changes of the current source count; broadcasts from a previously attached
    ' source are ignored.
    If e.Type = BroadcastTypeFlags.Modify AndAlso sender Is mSource Then
      If Not mIsModifying Then
        Me.HandleModifiedSource(e.Timestamp)
      Else
        ' Exactly one broadcast is consumed per UpdateSource; later ones are handled normally.
        mIsModifying = False
      End If
    End If
  End Sub ' OnSourceModified

  Private Delegate Sub HandlesModifiedSourceDelegate(ByVal timestamp As Date)

  Protected Overridable Sub HandleModifiedSource(ByVal timestamp As Date)
    ' Without deferral the data reloads at once. With deferral the flags are cleared so the next
    ' LoadSource fetches fresh data.
    If Not Me.DeferLoadingSource Then
      LoadSource(True)
    Else
      ResetLoadedState()
    End If
  End Sub

#End Region 'Source

#Region " Methods "

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      ' The listener is disposed first so that no callback reaches an object whose source has been
      ' released.
      If mSourceModificationListener IsNot Nothing Then mSourceModificationListener.Dispose()
      mSourceModificationListener = Nothing
      mSource = Nothing
    End If
    MyBase.Dispose(disposing)
  End Sub ' Dispose

#End Region 'Methods

#Region " Operational "

  Private Sub SetSource(ByVal source As SourceBase, ByVal load As Boolean, ByVal listenForModifications As Boolean)
    mListenForSourceModifications = listenForModifications
    ChangeSource(source, load, TriState.Default)
  End Sub

  Private Sub ChangeSource(ByVal source As SourceBase, ByVal load As Boolean)
    ChangeSource(source, load, TriState.Default)
  End Sub

  Private Sub ChangeSource(ByVal source As SourceBase, ByVal load As Boolean, ByVal listenForModifications As TriState)
    ' Assigning the same source again does nothing, with no reload and no change of listener.
    If mSource IsNot source Then
      If mSourceModificationListener IsNot Nothing Then
        ' Keep listening for modifications of the new source unless specified otherwise.
        If listenForModifications = TriState.Default Then listenForModifications = TriState.True
        mSourceModificationListener.Dispose()
        mSourceModificationListener = Nothing
      ElseIf mSource Is Nothing AndAlso listenForModifications = TriState.Default Then
        ' Use default source modification behavior.
        listenForModifications = Util.Convert.ToTriState(ListenForSourceModifications)
      End If

      mSource = source

      ' The load runs before the new listener exists, so it raises no modification callback here.
      If load Then LoadSource(True)

      ' A Nothing source never gets a listener.
      If mSource IsNot Nothing AndAlso listenForModifications = TriState.True Then
        mSourceModificationListener = New SourceListener(mSource, BroadcastTypeFlags.Modify, AddressOf Me.OnSourceModified)
      End If
    End If
  End Sub ' ChangeSource

#End Region 'Operational

#Region " Virtual Methods "

  ''' <summary>
  ''' Gets a value indicating whether to load a subsequent page of data from the source.
  ''' </summary>
  ''' <param name="reloading">Whether an existing page of data should be discarded before loading.</param>
  ''' <param name="deep">Whether to load additional related data if available.</param>
  ''' <returns>True if data was successfully loaded, otherwise False.</returns>
  ''' <remarks>The supplied value of <paramref name="deep"/> is always different than the last value.</remarks>
  Protected Overridable Function OnLoadingSource(ByVal reloading As Boolean, ByVal deep As Boolean) As Boolean
    ' Unless overridden this returns False, so the loaded flags stay cleared; overrides return
    ' True on success.
    If reloading Then
      ResetLoadedState()
    End If
  End Function ' OnLoadingSource

  Private Sub ResetLoadedState()
    mHasShallowLoadedSource = False
    mHasDeepLoadedSource = False
  End Sub

  ''' <summary>
  ''' Called by UpdateSource; any exception it throws is rethrown wrapped in RethrownException.
  ''' </summary>
  Protected MustOverride Sub OnUpdatingSource()

#End Region 'Virtual Methods

End Class ' DataObjectBase

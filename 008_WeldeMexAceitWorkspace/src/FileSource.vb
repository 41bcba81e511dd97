Option Compare Text

Imports System.Runtime.InteropServices

Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Broadcasting
Imports WeldeMex.Aceit.Util.Cryptography
Imports WeldeMex.Aceit.Util.Events
Imports WeldeMex.Aceit.Util.Progress

Imports Xceed.FileSystem
Imports Xceed.Zip


''' <summary>
''' The Events interface for the <see cref="FileSource"></see> class
''' </summary>
<Guid("89F27242-6D4F-4758-A21E-738D2F6E4AAE"),
 InterfaceType(ComInterfaceType.InterfaceIsDual),
 ComVisible(True)> Public Interface ISourceEvents
  Event Reloading(ByVal Sender As Object, ByVal e As CancelEventArgs)

End Interface

''' <summary>
''' Specifies the type of source being represented
''' </summary>
<ComVisible(True)> Public Enum SourceTypeEnum As Integer
  ''' <summary>
  ''' Represents an archive of files
  ''' </summary>
  Archive = 1
  ''' <summary>
  ''' Represents a collection of files
  ''' </summary>
  Folder
  ''' <summary>
  ''' Represents a single file
  ''' </summary>
  File
End Enum

''' <summary>
''' Specifies the character encoding scheme to use when creating text from a source
''' </summary>
<ComVisible(True)> Public Enum TextEncodingEnum As Integer
  ''' <summary>
  ''' Specifies the default encoding scheme
  ''' </summary>
  [Default]
  ''' <summary>
  ''' Specifies an ASCII encoding scheme
  ''' </summary>
  ASCII
  ''' <summary>
  ''' Specifies a UTF7 encoding scheme
  ''' </summary>
  UTF7
  ''' <summary>
  ''' Specifies a UTF8 encoding scheme
  ''' </summary>
  UTF8
  ''' <summary>
  ''' Specifies a Unicode encoding scheme
  ''' </summary>
  Unicode
  ''' <summary>
  ''' Specifies a big-endian Unicode encoding scheme
  ''' </summary>
  BigEndianUnicode
End Enum

''' <summary>
''' Represents an Archive, Folder or File source
''' </summary>
<ComVisible(True), Guid("74B518E1-1251-4FDC-9206-96389A510150")> Public Class FileSource
  Inherits SourceBase
  Implements IFileSource
  Implements IBroadcastsProgress

  '''<summary>
  '''Returns true if the specified source is an archive
  '''</summary>
  '''<param name="source">The source to check</param>
  '''<param name="recursive">Checks parent sources recursively for Type = Archive</param>
  Private Shared Function IsArchive(ByVal source As SourceBase, ByVal recursive As Boolean) As Boolean
    If Not source Is Nothing Then
      If source.Type = SourceTypeEnum.Archive Then Return True
      ' Folders pass the question to their parent, so a folder nested inside an archive counts
      ' as part of it; a File stops the search.
      If recursive AndAlso source.Type = SourceTypeEnum.Folder Then
        Return IsArchive(source.Parent, True)
      End If
    End If
    Return False
  End Function

  '''<summary>
  '''Returns the appropriate FileWrapper subclass instantiated
  '''See the Xceed.FileSystem object model:
  '''DiskFolder → AbstractFolder → FileSystemItem
  '''DiskFile → AbstractFile → FileSystemItem
  '''</summary>
  '''<param name="parent">The parent source for the new file wrapper item</param>
  '''<param name="fullName">The path and filename of the new file wrapper item</param>
  '''<param name="type">The new file wrapper type</param>
  Private Shared Function GetFileSystemItem(
                             ByVal parent As SourceBase, ByVal fullName As String, _
                             ByRef type As SourceTypeEnum) As FileSystemItem
    If WeldeMex.Aceit.Util.Enum.IsDefined(type) Then
      ' Anything inside an archive, at any folder depth, and anything without a name is held in
      ' memory until committed.
      If (Not parent Is Nothing AndAlso IsArchive(parent, True)) OrElse fullName = String.Empty Then
        'the FileSystemItem is the tenant of a virtual archive
        'for all intents and purposes, such a FileSystemItem is memory based (at least until commited to disk)
        If type = SourceTypeEnum.Folder Then
          Return New MemoryFolder
        Else '.File
          Return New MemoryFile
        End If
      ElseIf (parent Is Nothing OrElse parent.Type = SourceTypeEnum.Folder) Then
        If type = SourceTypeEnum.File Then
          Return New DiskFile(fullName)
        ElseIf type = SourceTypeEnum.Archive Then
          'returns a Zip FileSystemItem, file on the disk
          Return New DiskFile(fullName) 'the user would have to call OpenZipArchive() on the resulting file wrapper
        ElseIf type = SourceTypeEnum.Folder Then
          Return New DiskFolder(fullName)
        End If
      End If
    Else
      ' Inferring the type needs a real disk location; inside an archive or under a File parent
      ' this throws.
      If parent Is Nothing OrElse (parent.Type = SourceTypeEnum.Folder AndAlso Not IsArchive(parent, True)) Then
        ' When the path is neither a file nor a folder, nothing is returned and type stays
        ' undefined.
        If New System.IO.FileInfo(fullName).Exists Then
          type = GetFileType(Files.GetExtension(fullName))
          Return New DiskFile(fullName) 'an archive FileSystemItem, terminal of a virtual archive
        ElseIf New System.IO.DirectoryInfo(fullName).Exists Then
          type = SourceTypeEnum.Folder
          Return New DiskFolder(fullName)
        End If
      Else
        Throw New InvalidOperationException
      End If
    End If
  End Function

  Private Shared Function GetFileSystemItemType(
                              ByVal fileSystemItem As FileSystemItem) As SourceTypeEnum
    ' An item that is neither a file nor a folder gives 0, which is not a defined type.
    If TypeOf (fileSystemItem) Is AbstractFile Then
      ' Files are classified by extension, so a zip held inside an archive shows up as a nested
      ' Archive.
      Return GetFileType(Files.GetExtension(fileSystemItem.Name))
    ElseIf TypeOf (fileSystemItem) Is AbstractFolder Then
      Return SourceTypeEnum.Folder
    End If
  End Function

  Private Shared Function GetFileType(ByVal [extension] As String) As SourceTypeEnum
    ' Option Compare Text makes this match case-insensitive, so "ZIP" and "zip" both give
    ' Archive. Any other extension, including none, gives File.
    Select Case [extension]
      Case "aceit", "zip", "definitions", "archive", "attachments"
        Return SourceTypeEnum.Archive
      Case Else
        Return SourceTypeEnum.File
    End Select
  End Function

  '''<summary>
  '''Finds a file source by name
  '''</summary>
  '''<param name="items">An enumerator for the items to search</param>
  '''<param name="name">The name of the file source to find</param>
  Public Shared Function FindFileSource(
                          ByVal items As IEnumerable,
                          ByVal name As String, ByVal type As SourceTypeEnum) As FileSource
    ' Returns Nothing when no item matches. The first name match decides: if its type differs
    ' from a defined requested type, this throws rather than searching further. Names compare
    ' case-insensitively under Option Compare Text.
    Dim obj As Object
    For Each obj In items
      If TypeOf obj Is FileSource Then
        Dim item As FileSource = CType(obj, FileSource)
        If item.Name = name Then

          If Not WeldeMex.Aceit.Util.Enum.IsDefined(type) OrElse item.Type = type Then
            Return item
          Else
            Throw New InvalidOperationException
          End If

        End If
      End If
    Next
  End Function

  '''<summary>
  '''Finds a file source by name and path
  '''</summary>
  '''<param name="items">An enumerator for the items to search</param>
  '''<param name="path">The path of the file source to find</param>
  '''<param name="name">The name of the file source to find</param>
  Public Shared Function FindFileSource(
                          ByVal items As IEnumerable, 
                          ByVal path As String, ByVal name As String, ByVal type As SourceTypeEnum) As FileSource
    ' Same rules as the name-only search, but both name and path must match.
    Dim obj As Object
    For Each obj In items
      If TypeOf obj Is FileSource Then
        Dim item As FileSource = CType(obj, FileSource)
        If item.Name = name AndAlso item.Path = path Then

          If Not WeldeMex.Aceit.Util.Enum.IsDefined(type) OrElse item.Type = type Then
            Return item
          Else
            Throw New InvalidOperationException
          End If

        End If
      End If
    Next
  End Function

#Region " Class Code "

  ''' <summary>
  ''' Runs once, before the first instance or shared member is used, so Xceed is initialised
  ''' before any file system item is created.
  ''' </summary>
  Shared Sub New()
    [Global].InitializeXceed()
  End Sub


  ''' <summary>
  ''' Creates a <b>FileSource</b> with the specified name
  ''' </summary>
  Public Sub New(ByVal fullName As String)
    ' mType is left at 0, which is not a defined SourceTypeEnum, so binding infers the type from
    ' disk.
    MyBase.New()
    SplitFullName(fullName)
    BindToFileWrapper()
  End Sub

  ''' <summary>
  ''' Creates a <b>FileSource</b> with the specified name and path
  ''' and attempts to infer the <see cref="Type"></see>
  ''' </summary>
  Public Sub New(ByVal path As String, ByVal name As String)
    ' As with the full-name constructor, the type is inferred while binding.
    MyBase.New()
    mPath = path
    mName = name

    BindToFileWrapper()
  End Sub

  ''' <summary>
  ''' Creates a <b>FileSource</b> with the specified name, path, and type
  ''' </summary>
  Public Sub New(ByVal path As String, ByVal name As String, ByVal type As SourceTypeEnum)
    ' No binding here; the wrapper is created on first use of data or children.
    MyBase.New()
    If WeldeMex.Aceit.Util.Enum.IsDefined(type) Then
      mType = type
    Else
      Throw New ArgumentException("type")
    End If
    mPath = path
    mName = name
  End Sub

  ''' <summary>
  ''' Creates a new <b>FileSource</b> with the specified name and type
  ''' </summary>
  Public Sub New(ByVal fullName As String, ByVal type As SourceTypeEnum)
    MyBase.New()
    If WeldeMex.Aceit.Util.Enum.IsDefined(type) Then
      mType = type
    Else
      Throw New ArgumentException("type")
    End If
    SplitFullName(fullName)
  End Sub

  ''' <summary>
  ''' Used by Open and CopyTo. The path is taken from the parent's full name at the time of
  ''' construction.
  ''' </summary>
  Private Sub New(ByVal parent As SourceBase, _
                  ByVal name As String, _
                  ByVal type As SourceTypeEnum)
    MyBase.New(parent)
    If WeldeMex.Aceit.Util.Enum.IsDefined(type) Then
      mType = type
    Else
      Throw New ArgumentException("type")
    End If
    If Not parent Is Nothing Then mPath = parent.FullName
    mName = name
  End Sub

  '''<summary>
  '''Creates a <see cref="FileSource"></see> representing
  '''the given <see cref="FileSystemItem"></see> <br></br>
  '''This constructor is used to expand collection sources for iteration
  '''</summary>
  '''<param name="parent">The parent <see cref="FileSource"></see>of the new file source</param>
  '''<param name="fileSystemItem">The <see cref="FileSystemItem"></see> on which to create this file source</param>
  Private Sub New(ByVal parent As FileSource, ByVal fileSystemItem As FileSystemItem)
    MyBase.New(parent)
    If Not parent Is Nothing Then mPath = parent.FullName
    mName = fileSystemItem.Name
    mType = GetFileSystemItemType(fileSystemItem)
    ' Bound directly to the given item, so an expanded child never looks its item up by name
    ' again.
    mFileWrapper = New FileWrapper(fileSystemItem, mType)
  End Sub


  Private mName As String
  Private mPath As String
  Private mType As SourceTypeEnum
  Private mIsModified As Boolean
  ''' <summary>
  ''' Nothing means the data has not been read yet or was discarded by Revert. It is written to
  ''' the wrapper only on Commit.
  ''' </summary>
  Private mFileData As Byte()
  Private mFileWrapper As FileWrapper
  Private mHasExpandedChildren As Boolean
  Private mEncryptionKey As KeyBase
  Private mDecryptionKey As KeyBase
  Private mEncryptionDisabled As Boolean
  ' The group id for broadcasts of progress events
  Private mProgressBroadcastGroupId As Integer = -1

#End Region


#Region " Properties "

  '''<summary>
  '''Gets the type of the file source
  '''</summary>
  Public Overrides ReadOnly Property Type() As SourceTypeEnum Implements IFileSource.Type
    Get
      Return mType
    End Get
  End Property

  ''' <summary>
  ''' Gets the name of the this file source
  ''' </summary>
  Public Overrides ReadOnly Property Name() As String Implements IFileSource.Name
    Get
      Return mName
    End Get
  End Property

  Public Overrides Property IsModified() As Boolean Implements IFileSource.IsModified
    Get
      Return mIsModified
    End Get
    Set(ByVal value As Boolean)
      mIsModified = value
    End Set
  End Property

  Public ReadOnly Property IsArchived() As TriState Implements IFileSource.IsArchived
    Get
      If Not mFileWrapper Is Nothing Then
        ' Null means no wrapper is bound yet.
        Return Convert.ToTriState(mFileWrapper.IsArchived)
      End If
      Return TriState.Default
    End Get
  End Property

  Public ReadOnly Property IsEncrypted() As TriState Implements IFileSource.IsEncrypted
    Get
      If Not mFileWrapper Is Nothing Then
        ' Only files report encryption; archives and folders always give Null.
        If mType = SourceTypeEnum.File Then
          Return Convert.ToTriState(mFileWrapper.IsEncrypted)
        Else
          Return TriState.Default
        End If
      End If
      Return TriState.Default
    End Get
  End Property

  Public Property DecryptionKey() As KeyBase Implements IFileSource.DecryptionKey
    Get
      Return mDecryptionKey
    End Get
    Set(ByVal value As KeyBase)
      ' Before a wrapper is bound the key is only kept, and BindToFileWrapper copies an archive's key
      ' onto the new wrapper.
      If TypeOf value Is PasswordKey AndAlso Not mFileWrapper Is Nothing Then
        'Choose the key to set
        If mType = SourceTypeEnum.Archive OrElse _
           mType = SourceTypeEnum.File AndAlso mFileWrapper.IsArchived Then
          'Set the containing archives decryption password
          mFileWrapper.ZipDecryptionPassword = DirectCast(value, PasswordKey).Password
        End If

      ElseIf value Is Nothing AndAlso Not mFileWrapper Is Nothing Then
        'Choose the key to set
        If mType = SourceTypeEnum.Archive OrElse _
           mType = SourceTypeEnum.File AndAlso mFileWrapper.IsArchived Then
          'Set the containing archives decryption password
          mFileWrapper.ZipDecryptionPassword = String.Empty
        End If

      End If
      ' This is computed before mDecryptionKey changes, because it compares against the old key.
      ' Encryption follows decryption only while the two were the same object or no encryption
      ' key was set, and never after encryption was turned off by setting Nothing.
      Dim changeEncryptKey As Boolean =
          Not mEncryptionDisabled AndAlso
          (mEncryptionKey Is mDecryptionKey OrElse mEncryptionKey Is Nothing)
      mDecryptionKey = value
      ' The second test ends the mutual call with the EncryptionKey setter. Once that setter has
      ' stored the value, the call back into this setter finds value Is mEncryptionKey and stops
      ' there.
      If changeEncryptKey AndAlso (value Is Nothing OrElse Not value Is mEncryptionKey) Then
        Me.EncryptionKey = value
      End If
    End Set
  End Property

  Public Property EncryptionKey() As KeyBase Implements IFileSource.EncryptionKey
    Get
      Return mEncryptionKey
    End Get
    Set(ByVal value As KeyBase)
      If Not value Is Nothing Then
        mEncryptionDisabled = False

        'Remember encryption key to apply in case encrypt occurs
        If TypeOf value Is PasswordKey AndAlso Not mFileWrapper Is Nothing Then
          'Choose the key to set
          If mType = SourceTypeEnum.Archive OrElse _
             mType = SourceTypeEnum.File AndAlso mFileWrapper.IsArchived Then
            mFileWrapper.ZipEncryptionPassword = DirectCast(value, PasswordKey).Password
          End If

        End If
        ' The same linking rule applies in the other direction: decryption follows only when it
        ' shared the old encryption key or had none.
        Dim changeDecryptKey As Boolean =
            Me.mDecryptionKey Is Me.mEncryptionKey OrElse Me.mDecryptionKey Is Nothing
        mEncryptionKey = value
        If changeDecryptKey Then
          Me.DecryptionKey = value
        End If

      Else
        ' Remembered so that a later decryption key cannot turn encryption back on through the
        ' link in DecryptionKey.
        mEncryptionDisabled = True
        mEncryptionKey = Nothing
        'Choose the key to set
        If Not mFileWrapper Is Nothing AndAlso (mType = SourceTypeEnum.Archive OrElse _
           mType = SourceTypeEnum.File AndAlso mFileWrapper.IsArchived) Then
          mFileWrapper.ZipEncryptionPassword = String.Empty
        End If

      End If
    End Set
  End Property

  '''<summary>
  '''Returns the set of children, expanding them on read
  '''</summary>
  Public Overrides ReadOnly Property Children() As SourceCollection Implements IFileSource.Children
    Get
      Dim result As SourceCollection = MyBase.Children
      ' Expansion happens once. A successful bind sets the flag so the wrapper is not read
      ' again, while a failed bind leaves it unset so a later read tries again. CopyTo sets the
      ' flag so a copy keeps only the children copied into it.
      If Not mHasExpandedChildren Then
        If BindToFileWrapper(True) Then
          mHasExpandedChildren = True
          Dim items As New ArrayList
          Dim fi As FileSystemItem
          For Each fi In mFileWrapper.GetFileSystemItems(False)
            items.Add(New FileSource(Me, fi))
          Next
          result.AddRange(items)
        End If
      End If
      Return result
    End Get
  End Property

  Public ReadOnly Property Path() As String Implements IFileSource.Path
    Get
      Return mPath
    End Get
  End Property


  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Gets the full name (path and name) of this source
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Overrides ReadOnly Property FullName() As String Implements IFileSource.FullName
    Get
      Return Files.JoinNameAndPath(mPath, mName)
    End Get
  End Property

  ''' <summary>
  ''' Maps the interface members onto the base members; these are reachable only through
  ''' IFileSource.
  ''' </summary>
  Private ReadOnly Property [IFileSource_Timestamp]() As Date Implements IFileSource.Timestamp
    Get
      Return MyBase.Timestamp
    End Get
  End Property

  Private ReadOnly Property [IFileSource_Owner]() As Integer Implements IFileSource.Owner
    Get
      Return MyBase.Owner
    End Get
  End Property

  Private ReadOnly Property [IFileSource_Parent]() As Workspace.SourceBase Implements IFileSource.Parent
    Get
      Return MyBase.Parent
    End Get
  End Property

#End Region

#Region " Methods "


  ''' <summary>
  ''' Check to see if a password is required to access the data
  ''' of this FileSource.
  ''' </summary>
  ''' <returns>
  ''' DataStatusEnum.HasData is returned if the ByVal GetData
  ''' function was able to read the data. DataStatusEnum.PasswordReruired
  ''' is returned if GetData failed due to an incorrect password being
  ''' given. DataStatusEnum.NotApplicable is returned if the FileSource
  ''' has no stored database and is therefore never encrypted.
  ''' DataStatusEnum.Error is returned in other error cases.
  ''' </returns>
  Public Function GetDataStatus() As DataStatusEnum Implements IFileSource.GetDataStatus
    ' Non-File sources throw InvalidOperationException from GetData and report NotApplicable.
    ' Catch order matters: the general Exception clause sees only what the two before it did not
    ' match.
    Try
      GetData()
      Return DataStatusEnum.HasData
    Catch ex As InvalidPasswordException
      Return DataStatusEnum.PasswordRequired
    Catch ex As InvalidOperationException
      Return DataStatusEnum.NotApplicable
    Catch ex As Exception
      Return DataStatusEnum.Error
    End Try
  End Function

  '''<summary>
  '''Gets the underlying file data of this source
  '''
  '''The data is returned from the source cache if the cache has data
  '''Otherwise, the data is read from the file wrapper, stored in the cache,
  '''and returned to the caller
  '''</summary>
  Public Overloads Function GetData() As Byte() Implements IFileSource.GetBytes
    If mType = SourceTypeEnum.File Then
      ' Cached data wins, including data set by SetData but not yet committed. Returns Nothing
      ' when no wrapper can be bound.
      If Not mFileData Is Nothing Then
        Return mFileData
      ElseIf BindToFileWrapper(True) Then
        mFileData = mFileWrapper.ReadFileBytes()
        Return mFileData
      End If
    Else
      Throw New InvalidOperationException
    End If
  End Function

  '''<summary>
  '''Sets the underlying file data of this source to be the specified data
  '''</summary>
  '''<param name="data">The data to set the underlying file to store</param>
  Public Overloads Sub SetData(ByVal data() As Byte) Implements IFileSource.SetBytes
    If mType = SourceTypeEnum.File Then
      ' Only cached; nothing is written until Commit. The flag is set before broadcasting so
      ' listeners already see IsModified as True.
      mFileData = data ' cache data
      mIsModified = True
      Me.BroadcastModification()
    Else
      Throw New InvalidOperationException
    End If
  End Sub

  '''<summary>
  '''Gets the underlying file data as a string
  '''</summary>
  '''<param name="encoding">The character encoding to apply to the resulting data</param>
  Public Overloads Function GetData(ByVal encoding As TextEncodingEnum) As String Implements IFileSource.GetText
    Return GetData(GetEncoding(encoding))
  End Function

  '''<summary>
  '''Sets the underlying file data of this source to be the specified string
  '''</summary>
  '''<param name="data">The string to set the underlying file string to store</param>
  '''<param name="encoding">The character encoding to use to create the resulting data</param>
  Public Overloads Sub SetData(ByVal data As String, ByVal encoding As TextEncodingEnum) Implements IFileSource.SetText
    SetData(data, GetEncoding(encoding))
  End Sub

  '''<summary>
  '''The base members reach the data through GetData and SetData
  '''</summary>
  Public Overrides Function GetBytes() As Byte()
    Return GetData()
  End Function

  Public Overrides Sub SetBytes(ByVal data() As Byte)
    SetData(data)
  End Sub

  Public Overrides Function GetText(ByVal encoding As TextEncodingEnum) As String
    Return GetData(encoding)
  End Function

  Public Overrides Sub SetText(ByVal data As String, ByVal encoding As TextEncodingEnum)
    SetData(data, encoding)
  End Sub

  '''<summary>
  '''Commits this source <b>and its children</b> to its underlying physical file
  '''</summary>
  Public Overrides Sub Commit(ByVal force As Boolean) Implements IFileSource.Commit
    Commit(force, Me)
  End Sub

  '''<summary>
  '''Commits this <b>and its children</b> to its underlying physical file
  '''This is a differentiating overload, sealed and internal so commit can be implemented
  '''as a public method so overriding classes can provide better code documentation
  '''</summary>
  Protected Friend NotOverridable Overloads Overrides Sub Commit(ByVal force As Boolean, ByVal caller As SourceBase)
    Dim callStack As New Stack
    If caller Is Me Then
      Dim callList As New ArrayList
      Dim doCommit As SourceBase
      doCommit = Me.Parent
      'Empty folders in a containing archive are not written
      'Put empty (containing) archive folders on call stack
      While Not doCommit Is Nothing
        ' Only the outermost call (caller Is Me) opens updates on ancestors. Children are
        ' committed with their parent as caller, so they never reopen ancestors that are already
        ' on the stack.
        If (TypeOf doCommit Is FileSource) AndAlso CType(doCommit, FileSource).BeginUpdate Then
          ' Inserting at the front orders the list root first. Pushing in that order leaves the
          ' nearest parent on top, so it is ended before the archives that contain it. Example:
          ' committing a file under archive A and folder F gives the list A, F, and EndUpdate
          ' runs on F, then A.
          callList.Insert(0, doCommit)
        End If
        doCommit = doCommit.Parent
      End While
      For Each doCommit In callList
        callStack.Push(doCommit)
      Next
    End If
    Try
      If Me.mType = SourceTypeEnum.File Then
        If Me.BindToFileWrapper(True) Then
          ' Unmodified files are not rewritten unless force is set.
          If mIsModified OrElse force Then
            Me.mFileWrapper.WriteFileBytes(Me.GetData)
            mIsModified = False
          Else
            'working folder has no data access other than ReadFileBytes()
            'Therefore, make sure a working file is present so containing section
            'is populated... even when not reading data
            'Note that this newly created working file is not open and has zero length
            Me.mFileWrapper.CreateWorkingFile()
          End If
        End If
      Else 'Me.mType = SourceTypeEnum.Archive or Me.mType = SourceTypeEnum.Folder
        ' Pushed last, so this source ends its own update before any ancestor does.
        If Me.BeginUpdate Then
          'Empty folders in a containing archive are not written
          'Put the current empty (containing) archive folder on call stack
          callStack.Push(Me)
        End If
        Dim childError As Exception = Nothing
        For Each item As SourceBase In MyBase.Children
          Try
            item.Commit(force, Me)
          Catch ex As Exception
            'Continue to commit files in case of error; the first error is rethrown after them
            If childError Is Nothing Then childError = ex
          End Try
        Next
        If Not childError Is Nothing Then Throw New RethrownException(childError)
      End If
    Finally
      ' Runs even when a commit step throws, so every batch update begun here is closed.
      If Not callStack Is Nothing Then
        While callStack.Count > 0
          DirectCast(callStack.Pop, FileSource).EndUpdate()
        End While
      End If
    End Try
  End Sub

  '''<summary>
  '''Commits this source <b>and its children</b> to a path and filename
  '''</summary>
  Public Sub CommitAs(ByVal fullName As String) Implements IFileSource.CommitAs
    ' Data is read into memory before unbinding, because once the wrapper is released the old
    ' location can no longer be read. Commit(True) then writes everything to the new location,
    ' even unmodified items.
    Expand()
    UnbindFromFileSystem()
    SplitFullName(fullName)
    Commit(True)
  End Sub

  '''<summary>
  '''Returns the closest containing archive of this file source
  '''</summary>
  Public Function GetContainingArchive() As FileSource
    ' Starts at the parent, so a source never counts as its own containing archive. Only
    ' FileSource ancestors qualify, and the result is Nothing when none is an archive.
    Dim ancestor As SourceBase = Me.Parent
    While Not ancestor Is Nothing
      If ancestor.Type = SourceTypeEnum.Archive AndAlso TypeOf ancestor Is FileSource Then
        Return CType(ancestor, FileSource)
      Else
        ancestor = ancestor.Parent
      End If
    End While
  End Function

  '''<summary>
  '''Creates a copy of this source in a non-commited state
  '''
  '''That is, the copy is not parented and its underlying physical file location is unset
  '''</summary>
  Public Overrides Function Copy() As SourceBase Implements IFileSource.Copy
    Return CopyTo(Nothing, Nothing)
  End Function

  '''<summary>
  '''Creates a copy of this source as a commited state
  '''
  '''That is, the copy is not parented but its underlying physical file location is set to the given value
  '''</summary>
  '''<param name="fullName">The absolute path and name to store the copy at</param>
  Public Function CopyAs(ByVal fullName As String) As FileSource
    Return CopyTo(Nothing, fullName)
  End Function

  '''<summary>
  '''Reverts this source to the last modification time
  '''</summary>
  Public Overrides Sub Revert() Implements IFileSource.Revert
    ' The next GetData reads from the wrapper again. Listeners are told only when the flag
    ' actually changes.
    mFileData = Nothing ' discard file data
    If mIsModified Then ' discard modifications
      mIsModified = False
      Me.BroadcastModification()
    End If
  End Sub

  '''<summary>
  '''Adds a listener to this broadcasting source.<br></br>
  '''The base method call registers listeners of type BroadcastType.Access and BroadcastType.Modification<br></br>
  '''This method registers listeners of type BroadcastType.Progress. Any other type will result in a NotSupportedException<br></br>
  '''Only one broadcast group is maintained for progress broadcasts.
  '''</summary>
  Public Overrides Function AddListener( _
             ByVal listener As IBroadcastListener, _
             ByVal type As BroadcastTypeFlags) As Integer Implements IFileSource.AddListener
    ' Flags compare by equality, so a combined value such as Modification Or Progress throws.
    If type = BroadcastTypeFlags.Modify Then
      Return MyBase.AddListener(listener, type)
    ElseIf type = BroadcastTypeFlags.Progress Then
      Dim newGroupId As Integer = MyBase.AddListener(listener, type)
      ' Later progress listeners still get their own ids, but UpdateProgress always sends to
      ' this first group.
      If mProgressBroadcastGroupId < 0 Then
        mProgressBroadcastGroupId = newGroupId
      End If
      Return newGroupId
    Else
      Throw New NotSupportedException(
        String.Format("Cannot add listeners of type '{0}'", type.ToString()))
    End If
  End Function

  '''<summary>
  '''Removes a listener from this broadcasting source
  '''Currently, this method simply calls its override method on the base
  '''</summary>
  Public Overridable Overloads Sub RemoveListener( _
                              ByVal listener As IBroadcastListener, _
                              ByVal type As BroadcastTypeFlags) Implements IFileSource.RemoveListener
    MyBase.RemoveListener(listener, type)
  End Sub

  '''<summary>
  '''Opens a (child) <see cref="FileSource"></see> by name and type<br></br>
  '''Creates a new (child) source with that name and type only if the pair does not exist <br></br>
  '''This protects against duplicate names and types in the same scope
  '''</summary>
  '''<param name="name">The (child) source name to open or create</param>
  '''<param name="type">The (child) source type to open or create</param>
  Public Function Open(ByVal name As String, ByVal type As SourceTypeEnum) As FileSource
    If mType = SourceTypeEnum.Archive OrElse mType = SourceTypeEnum.Folder Then
      ' Reading Children expands existing entries first, so an item already on disk or in the
      ' archive is found rather than duplicated. FindFileSource throws if the name exists with
      ' another type.
      Dim childSources As SourceCollection = Me.Children
      Dim [source] As FileSource = FindFileSource(childSources, name, type)
      If [source] Is Nothing Then
        ' The new child has no data and is not bound; it is created in the file system when
        ' committed.
        [source] = New FileSource(Me, name, type)
        childSources.Add([source])
      End If
      Return [source]
    Else
      Throw New InvalidOperationException
    End If
  End Function

  '''<summary>
  '''Copies the underlying data of the given file source to this file source
  '''Convenience method, requires that both this and the given file source are of source type 'File'
  '''</summary>
  Public Sub CopyData(ByVal source As FileSource)
    ' SetData throws InvalidOperationException unless this source is a File.
    Me.SetData(source.GetData)
  End Sub

  '''<summary>
  '''Copies the underlying data of the given source to this file source
  '''</summary>
  Public Sub CopyData(ByVal source As SourceBase)
    Me.SetData(source.GetBytes)
  End Sub

  '''<summary>
  '''Imports a physical file to this source
  '''
  '''No actual wrapper processing is done,
  '''The physical file is simply opened and its underlying bits, byte by byte, are copied over
  '''</summary>
  Public Sub ImportFile(ByVal fullName As String) Implements IFileSource.ImportFile
    If mType = SourceTypeEnum.File Then
      Dim file As New DiskFile(fullName)
      ' The whole file is read into memory and marked modified; it is stored in this source only
      ' on Commit.
      Me.SetData(FileWrapper.ReadFileBytes(file))
    Else
      Throw New InvalidOperationException
    End If
  End Sub

  '''<summary>
  '''Exports this source to a physical file
  '''
  '''No actual wrapper processing is done,
  '''The physical file is simply created and its underlying bits, byte by byte, are populated
  '''</summary>
  Public Sub ExportFile(ByVal fullName As String) Implements IFileSource.ExportFile
    If mType = SourceTypeEnum.File Then
      ' Written straight to disk; IsModified is left unchanged.
      FileWrapper.WriteFileBytes(New DiskFile(fullName), Me.GetData)
    Else
      Throw New InvalidOperationException
    End If
  End Sub

  '''<summary>
  '''Frees all resources associated with this source
  '''</summary>
  Public Overrides Sub Dispose() Implements IFileSource.Dispose
    MyBase.Dispose()
  End Sub

  '''<summary>
  '''Overrides the base to set the underlying path and name
  '''</summary>
  '''<param name="parent">The parent source that will hold the copy. If Nothing, the source will not be added.</param>
  '''<param name="nameAs">The names for the object and the parent object, null to use respective existing names</param>
  Protected Friend Overrides Function CopyTo(ByVal parent As SourceBase, ByVal nameAs As String) As SourceBase
    Dim copiedSource As FileSource
    ' Three naming cases: under a parent with nameAs or this name; unparented at the full name
    ' nameAs; or unparented with an empty path and this name.
    If Not parent Is Nothing Then
      copiedSource = New FileSource(
                         parent,
                         Strings.AutoSelect(nameAs, Me.Name),
                         Me.Type)
    ElseIf Not nameAs Is Nothing Then
      copiedSource = New FileSource(nameAs, Me.Type)
    Else
      copiedSource = New FileSource(String.Empty, Me.Name, Me.Type)
    End If
    ' GetData reads the original's data if it is not cached, so the copy holds its own bytes.
    If mType = SourceTypeEnum.File Then copiedSource.mFileData = Me.GetData
    copiedSource.mHasExpandedChildren = True 'we set file data so there is nothing to expand
    copiedSource.mIsModified = True 'the copy as not been commited, hence IsModified must be true
    For Each child As SourceBase In Me.Children
      child.CopyTo(copiedSource, Nothing)
    Next
    ' Added to the parent only after its children have been copied into it.
    If Not parent Is Nothing Then parent.Children.Add(copiedSource)
    Return copiedSource
  End Function

  '''<summary>
  '''Expands this (and child) file sources reading data and nested file sources
  '''causing all file wrapper instances to be created
  '''Leaves this source in a modified state, if expanded
  '''</summary>
  Protected Overridable Sub Expand()
    If mType = SourceTypeEnum.File Then
      Me.GetData()
    End If
    ' Reading Children expands each level, so the whole tree is loaded.
    For Each child As SourceBase In Me.Children
      If TypeOf child Is FileSource Then
        DirectCast(child, FileSource).Expand()
      End If
    Next
  End Sub

  '''<summary>
  '''Diposes (closes) resources associated with this file source and its children
  '''In the case of an archive, this disposes the containing folder and its children
  '''Leaves this source in a clean state
  '''</summary>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    MyBase.Dispose(disposing)
    Me.UnbindFromFileSystem()
  End Sub

  Private Sub SplitFullName(ByVal fullName As String)
    Files.SplitNameAndPath(fullName, mPath, mName)
  End Sub

  Private Function BindToFileWrapper() As Boolean
    Return Me.BindToFileWrapper(False)
  End Function

  '''<remarks>If the openArchive parameter is set an exception may be thrown</remarks>
  Private Function BindToFileWrapper(ByVal openArchive As Boolean) As Boolean
    If mFileWrapper Is Nothing Then
      ' mType is passed by reference, so when it is not a defined value the type is inferred
      ' here from what exists on disk. Example: New FileSource("C:\data\set.zip") with that file
      ' present becomes an Archive.
      Dim item As FileSystemItem = GetFileSystemItem(Parent, FullName, mType)
      If Not item Is Nothing Then
        mFileWrapper = New FileWrapper(item, Me.Type)
        ' Keys may be set before a wrapper exists, so they are copied onto the new wrapper here.
        If mType = SourceTypeEnum.Archive AndAlso TypeOf mEncryptionKey Is PasswordKey Then
          mFileWrapper.ZipEncryptionPassword = DirectCast(mEncryptionKey, PasswordKey).Password
        End If
        If mType = SourceTypeEnum.Archive AndAlso TypeOf mDecryptionKey Is PasswordKey Then
          mFileWrapper.ZipDecryptionPassword = DirectCast(mDecryptionKey, PasswordKey).Password
        End If
      End If
    End If
    ' Only archives are opened; for files and folders the flag has no effect.
    If openArchive AndAlso mType = SourceTypeEnum.Archive AndAlso Not mFileWrapper Is Nothing Then
      Try
        mFileWrapper.OpenZipArchive(Me)
        Return True
      Catch ex As FileWrapper.ContainedZipPasswordException
        Throw New InvalidPasswordException(
                    "The data could not be decrypted with the supplied password.")
      End Try
    Else
      ' False when no file system item could be made, for example an inferred source whose path
      ' is neither a file nor a folder.
      Return Not mFileWrapper Is Nothing
    End If
  End Function

  '''<summary>
  '''Returns True if this is an archive or folder that will have to be updated
  '''</summary>
  Private Function BeginUpdate() As Boolean
    ' Returns True for archives and folders even when no wrapper could be bound; files return
    ' False.
    If (Me.Type = SourceTypeEnum.Archive OrElse Me.Type = SourceTypeEnum.Folder) Then
      If Me.BindToFileWrapper(True) Then
        mFileWrapper.BeginBatchUpdate()
      End If
      Return True
    End If
  End Function

  Private Sub EndUpdate()
    If mFileWrapper IsNot Nothing AndAlso mFileWrapper.HasWorkingFolder Then
      If mFileWrapper.CreateWorkingFolder Then
        Me.mHasExpandedChildren = True
      End If

      'Commit child files to working folder
      Dim childSources As SourceCollection = Me.Children
      ' Every child must be a FileSource, since the loop variable casts each item.
      For Each childSource As FileSource In childSources
        If Not mFileWrapper.IsMemory Then
          'Restore the Path field, in case it has changed on us
          'Only do so for disk archives/folders; for memory archives/folders it has no meaning
          'yet;  However, it must be set so commit will work properly
          childSource.mPath = Me.FullName
        End If
        'Perform the commit.
        mFileWrapper.Realize(childSource.mFileWrapper, childSource.Name)
      Next

      'Delete removed child files from working folder
      Dim zipFiles As New ArrayList(Me.mFileWrapper.GetFileSystemItems(False))
      For Each childSource As FileSource In childSources
        Dim itemName As String = childSource.mFileWrapper.Name
        For Each zipFile As FileSystemItem In zipFiles
          If zipFile.Name = itemName Then
            zipFiles.Remove(zipFile)
            ' Leaves the loop right after Remove, because continuing to enumerate a list that
            ' has just changed would throw.
            Exit For
          End If
        Next
      Next
      For Each zipFile As FileSystemItem In zipFiles
        zipFile.Delete()
      Next
    End If

    ' Archives are written out by saving the zip; plain folders only close their batch.
    If mFileWrapper.IsArchive Then
      mFileWrapper.SaveZipArchive(Me)
    Else
      mFileWrapper.EndBatchUpdate()
    End If
  End Sub
 
  '''<summary>
  '''Disposes of the underlying file system binding
  '''Note that file sources based at the file system cannot be expanded, see <see cref="Expand"></see>
  '''</summary>
  Private Sub UnbindFromFileSystem()
    If Not mFileWrapper Is Nothing Then
      Dim childSources As SourceCollection = MyBase.Children
      If Not childSources Is Nothing AndAlso childSources.Count > 0 Then
        Dim child As SourceBase
        ' Depth-first: children release their wrappers before this one is disposed.
        For Each child In childSources
          If TypeOf child Is FileSource Then
            DirectCast(child, FileSource).UnbindFromFileSystem()
          End If
        Next
      End If
      mFileWrapper.Dispose() 'closes the working file, if any
      mFileWrapper = Nothing
    End If
  End Sub

  '''<summary>
  '''This is the <see cref="Xceed.FileSystem.Utilities.ProgressCallback"></see>
  '''implementation for the <see cref="IBroadcastsProgress"></see> interface
  '''</summary>
  '''<param name="total">Total number of bytes to be processed</param>
  '''<param name="processed">Total number of bytes processed so far</param>
  '''<param name="percent">Percent of total bytes processed, [0..100]</param>
  Private Sub ProgressionCallback(ByVal total As Long, _
                                  ByVal processed As Long, _
                                  ByVal percent As Decimal) _
      Implements IBroadcastsProgress.ProgressionCallback
    ' Every Xceed progress report is sent with the Progression state.
    UpdateProgress(ProgressStateEnum.Progression, String.Empty, total, processed, percent)
  End Sub

  '''<summary>
  '''Update the progress state without sending progress data
  '''Expect a following broadcast will include the progress 
  '''and status.
  '''</summary>
  '''<param name="state">A code indicating progress state
  ''' progress has started, progress update or progress complete
  ''' </param>
  Private Function UpdateProgress(ByVal state As ProgressStateEnum) As Boolean _
    Implements IBroadcastsProgress.UpdateProgress
    ' The state-only overloads send zero for total, processed and percent.
    Return UpdateProgress(state, String.Empty, 0, 0, 0D)
  End Function

  '''<summary>
  '''Update the progress state without sending progress data
  '''Expect a following broadcast will include the progress 
  '''and status.
  '''</summary>
  '''<param name="state">A code indicating progress state
  ''' </param>
  '''<param name="message">A one line message that can be used as 
  ''' status for cases where some progress indicator is not
  ''' applicable</param>
  Private Function UpdateProgress(ByVal state As ProgressStateEnum,
                                  ByVal message As String) As Boolean _
    Implements IBroadcastsProgress.UpdateProgress
    Return UpdateProgress(state, message, 0, 0, 0D)
  End Function

  '''<summary>
  '''Broadcasts a change in progress to progress broadcast listeners to this source
  '''Uses the broadcast group that has been set up when the first listener was added
  '''</summary>
  '''<param name="state">A code indicating progress state
  ''' progress has started, progress update or progress complete
  ''' </param>
  '''<param name="message">A one line message that can be used as 
  ''' status for cases where some progress indicator is not
  ''' applicable</param>
  '''<param name="total">Total number of bytes to be processed</param>
  '''<param name="processed">Total number of bytes processed so far</param>
  '''<param name="percent">Percent of total bytes processed, [0..100]</param>
  Private Function UpdateProgress(ByVal state As ProgressStateEnum,
                                  ByVal message As String,
                                  ByVal total As Long,
                                  ByVal processed As Long,
                                  ByVal percent As Decimal) As Boolean _
    Implements IBroadcastsProgress.UpdateProgress
    ' Don't broadcast if there is no listener group
    If mProgressBroadcastGroupId >= 0 Then
      ' Create a new progress broadcast args
      Dim args As New ProgressBroadcastArgs( _
        state, message, total, processed, percent)
      ' Send the broadcast if there is a listener group
      Return MyBase.BeginBroadcast(
        Me, args, mProgressBroadcastGroupId)
    End If
  End Function

#End Region

End Class

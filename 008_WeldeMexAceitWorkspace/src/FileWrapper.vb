' Wraps one file-system item that is either a plain file, a folder, or a file holding a zip
' archive, and gives the workspace one place to read, write, list and save its contents. The
' constructor records the item as the working file or working folder. OpenZipArchive can then copy
' a zipped item into memory and open the archive, which becomes the working folder, so later
' listing, batch updates and Realize go through it. After changes, SaveZipArchive writes the
' archive and, when the working file is a separate copy, copies it back over the original item.
' Dispose deletes a separate working file and drops every reference.
Option Compare Text
Option Explicit On
Option Infer Off

Imports System.IO
Imports Xceed.Compression
Imports Xceed.FileSystem
Imports Xceed.Zip
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Diagnostics
Imports WeldeMex.Aceit.Util.Progress

''' <summary>
''' Provides an abstraction layer for source files located in a workspace directory or a workspace file.
''' </summary>
Friend Class FileWrapper

#Region " Member Variables "

  ''' <summary>
  ''' The item the wrapper was created for; saves are copied back to it, and MoveTo replaces it with
  ''' the copied item.
  ''' </summary>
  Private mFileSystemItem As FileSystemItem

  ' File-related resources
  Private mWorkingFile As AbstractFile
  ''' <summary>
  ''' Both start as the item itself; OpenZipArchive can swap the file for an in-memory copy and the
  ''' folder for the archive, and IsTemporary compares these slots against the item.
  ''' </summary>
  Private mWorkingFolder As AbstractFolder

  ''' <summary>
  ''' Set only by OpenZipArchive; while it is non-Nothing, IsArchive is True and the password
  ''' setters forward to it.
  ''' </summary>
  Private mZipArchive As ZipArchive

  ' Zip passwords for file exchange.
  Private mZipEncryptionPassword As String
  ''' <summary>
  ''' Nothing means no password is passed, so reads and writes take the plain stream calls.
  ''' </summary>
  Private mZipDecryptionPassword As String

#End Region 'Member Variables

#Region " Construction "

  ''' <summary>
  ''' Passes no password, so the overload below always takes its unencrypted branch.
  ''' </summary>
  Public Shared Sub WriteFileBytes(ByVal file As AbstractFile, ByVal bytes As Byte())
    WriteFileBytes(file, Nothing, bytes)
  End Sub ' WriteFileBytes

  Public Shared Sub WriteFileBytes(ByVal file As AbstractFile, ByVal encyptionPassword As String, ByVal bytes As Byte())
    If file Is Nothing Then Throw New ArgumentNullException()

    ' Make sure file exists before writing contents.
    If Not file.Exists Then
      ' Creating the file first lets OpenWrite succeed on a file that does not exist yet.
      file.Create()
    End If

    Dim stream As Stream
    ' A password is honored only for files inside a zip, whose entries are then written Deflated
    ' at Normal level; for any other file it is ignored and the plain stream is used.
    If encyptionPassword IsNot Nothing AndAlso TypeOf file Is ZippedFile Then
      stream = DirectCast(file, ZippedFile).OpenWrite(True, CompressionMethod.Deflated, CompressionLevel.Normal, encyptionPassword)
    Else
      stream = file.OpenWrite(True)
    End If
    ' Nothing bytes still leave the file created and opened for writing, then closed.
    If bytes IsNot Nothing Then
      stream.Write(bytes, 0, bytes.Length)
    End If
    stream.Close()
  End Sub ' WriteFileBytes

  Public Shared Function ReadFileBytes(ByVal file As AbstractFile) As Byte()
    Return ReadFileBytes(file, Nothing)
  End Function ' ReadFileBytes

  ' THROWS InvalidPasswordException
  Public Shared Function ReadFileBytes(ByVal file As AbstractFile, ByVal decryptionPassword As String) As Byte()
    If file Is Nothing Then Throw New ArgumentNullException()

    ' A missing file yields Nothing, while an existing empty file yields a zero-length array, so
    ' callers can tell the two apart.
    If file.Exists Then
      Dim events As New FileSystemEvents
      ' Item errors raised while opening are logged and ignored through the shared handler instead
      ' of aborting the read.
      AddHandler events.ItemException, AddressOf OnIgnoreItemException

      Dim stream As Stream
      Try
        If decryptionPassword IsNot Nothing AndAlso TypeOf file Is ZippedFile Then
          stream = DirectCast(file, ZippedFile).OpenRead(events, file, decryptionPassword)
        Else
          stream = file.OpenRead(events, file)
        End If
      Catch ex As InvalidDecryptionPasswordException
        Throw New InvalidPasswordException("The data could not be decrypted with the supplied password.")
      Catch ex As FileSystemInternalException
        ' A wrong password can surface either as the library's dedicated exception or as an
        ' internal exception with this inner message; both become InvalidPasswordException, and
        ' any other internal error is rewrapped.
        If ex.InnerException.Message = "Invalid decryption Password" Then
          Throw New InvalidPasswordException("The data could not be decrypted with the supplied password.")
        Else
          Throw New RethrownException(ex)
        End If
      End Try

      Try
        Dim capacity As Int32
        Dim success As Boolean
        Dim count As Int32
        Try
          ' A known length sizes the buffer exactly; anything over Int32.MaxValue is refused
          ' because the array is Int32-indexed. Streams without Length fall to the catch with
          ' success left False.
          Dim length As Long = stream.Length
          If length > Int32.MaxValue Then
            Throw New OverflowException()
          ElseIf length > 0L Then
            capacity = System.Convert.ToInt32(length)
          End If
          success = True
        Catch ex As NotSupportedException
        Finally
          ' Covers both an unknown length and a reported length of zero, so the buffer is never
          ' zero-sized.
          If capacity = 0 Then capacity = 1024
        End Try

        Dim bytes(capacity - 1) As Byte
        Dim bytesRead As Int32
        Do
          ' Grows only when the buffer is full. For a known 1000-byte file, capacity 1000 fills,
          ' Position equals Length, so nothing grows and the next pass reads nothing. With unknown
          ' length, capacity doubles 1024, 2048, 4096 as each fills.
          If count = capacity AndAlso (Not success OrElse stream.Position < stream.Length) Then
            capacity *= 2
            ReDim Preserve bytes(capacity - 1)
          End If
          ' When the buffer is full and growth was skipped, no Read is made and the zero result
          ' ends the loop.
          bytesRead = If(capacity > count, stream.Read(bytes, count, capacity - count), 0)
          count += bytesRead
        Loop While bytesRead > 0

        ' Empty file contents or final cleanup.
        If count = 0 Then
          ' An existing empty file returns a zero-length array, not Nothing.
          bytes = New Byte(-1) {}
        ElseIf count < capacity Then
          ' Trims the spare capacity: an unknown-length 1500-byte stream ends with capacity 2048
          ' and count 1500, trimmed to 1500 bytes.
          ReDim Preserve bytes(count - 1)
        End If

        Return bytes
      Finally
        ' Runs on every exit, including an OverflowException from the length check.
        If stream IsNot Nothing Then stream.Close()
      End Try
    End If

    Return Nothing
  End Function ' ReadFileBytes

  ''' <summary>
  ''' Shared by reads and listing: prints the failing item's name and sets Ignore so the library
  ''' skips that item; any error while doing so is only printed.
  ''' </summary>
  Private Shared Sub OnIgnoreItemException(ByVal sender As Object, ByVal e As ItemExceptionEventArgs)
    Try
      Console.WriteLine("Error with item '{0}'", e.CurrentItem.FullName)

      e.Action = ItemExceptionAction.Ignore
    Catch ex As Exception
      Console.WriteLine(ex.Message)
    End Try
  End Sub ' OnIgnoreItemException

  ''' <summary>
  ''' The type decides which working slot the item fills; any other value leaves both Nothing, so
  ''' reads, writes and listing do nothing until OpenZipArchive sets them.
  ''' </summary>
  Public Sub New(ByVal fileSystemItem As FileSystemItem, ByVal type As SourceTypeEnum)
    mFileSystemItem = fileSystemItem

    If type = SourceTypeEnum.File Then
      mWorkingFile = mFileSystemItem
    ElseIf type = SourceTypeEnum.Folder Then
      mWorkingFolder = mFileSystemItem
    End If
  End Sub ' New

#End Region 'Construction

#Region " Properties "

  Public ReadOnly Property HasWorkingFolder() As Boolean
    Get
      Return (mWorkingFolder IsNot Nothing)
    End Get
  End Property ' HasWorkingFolder

  ''' <summary>
  ''' True only after OpenZipArchive has created an archive; unlike IsArchived, it says nothing
  ''' about where the item itself lives.
  ''' </summary>
  Public ReadOnly Property IsArchive() As Boolean
    Get
      Return (mZipArchive IsNot Nothing)
    End Get
  End Property ' IsArchive

  ''' <summary>
  ''' True when the item itself lives inside a zip, whether or not this wrapper has opened an
  ''' archive.
  ''' </summary>
  Public ReadOnly Property IsArchived() As Boolean
    Get
      Return TypeOf mFileSystemItem Is ZippedFile OrElse _
        TypeOf mFileSystemItem Is ZippedFolder
    End Get
  End Property ' IsArchived

  ''' <summary>
  ''' Only zipped files can report encryption; folders and ordinary files give False.
  ''' </summary>
  Public ReadOnly Property IsEncrypted() As Boolean
    Get
      Return TypeOf mFileSystemItem Is ZippedFile AndAlso
        DirectCast(mFileSystemItem, ZippedFile).Encrypted
    End Get
  End Property ' IsEncrypted

  Public ReadOnly Property IsMemory() As Boolean
    Get
      Return TypeOf mFileSystemItem Is MemoryFile OrElse
        TypeOf mFileSystemItem Is MemoryFolder
    End Get
  End Property ' IsMemory

  ''' <summary>
  ''' Falls through to False when there is no item or no working slot. After OpenZipArchive on a
  ''' zipped file the working file is a MemoryFile, so this turns True.
  ''' </summary>
  Public ReadOnly Property IsTemporary() As Boolean
    Get
      If mFileSystemItem IsNot Nothing Then
        ' The item is considered temporary if the working item 
        ' is stored separately from the source item.
        If mWorkingFile IsNot Nothing Then
          Return Not (mWorkingFile Is mFileSystemItem)
        ElseIf mWorkingFolder IsNot Nothing Then
          Return Not (mWorkingFolder Is mFileSystemItem)
        End If
      End If
    End Get
  End Property ' IsTemporary

  Public ReadOnly Property Name() As String
    Get
      If mFileSystemItem IsNot Nothing Then
        ' After Dispose the item is released and Name returns Nothing.
        Return mFileSystemItem.Name
      End If
    End Get
  End Property ' Name

  Public Property ZipEncryptionPassword() As String
    Get
      Return mZipEncryptionPassword
    End Get
    Set(ByVal value As String)
      ' The password is kept even before an archive exists; OpenZipArchive applies it later, and
      ' setting it afterward updates an open archive directly.
      mZipEncryptionPassword = value
      If mZipArchive IsNot Nothing Then
        mZipArchive.DefaultEncryptionPassword = mZipEncryptionPassword
      End If
    End Set
  End Property ' ZipEncryptionPassword

  Public Property ZipDecryptionPassword() As String
    Get
      Return mZipDecryptionPassword
    End Get
    Set(ByVal value As String)
      mZipDecryptionPassword = value
      If mZipArchive IsNot Nothing Then
        mZipArchive.DefaultDecryptionPassword = mZipDecryptionPassword
      End If
    End Set
  End Property ' ZipDecryptionPassword

#End Region 'Properties

#Region " Exceptions "

  ''' <summary>
  ''' Raised when copying a zipped item out of its containing zip fails for any reason, not only a
  ''' bad password.
  ''' </summary>
  Friend Class ContainedZipPasswordException : Inherits Exception

    Public Sub New()
    End Sub 'New

  End Class

#End Region 'Exceptions

#Region " Methods "

  ' THROWS InvalidPasswordException
  Public Sub WriteFileBytes(ByVal bytes As Byte())
    ' Uses the working file, which after OpenZipArchive may be the in-memory copy rather than the
    ' original item.
    WriteFileBytes(mWorkingFile, mZipEncryptionPassword, bytes)
  End Sub ' WriteFileBytes

  ' THROWS InvalidPasswordException
  Public Function ReadFileBytes() As Byte()
    Return ReadFileBytes(mWorkingFile, mZipDecryptionPassword)
  End Function ' ReadFileBytes

  Public Function CreateWorkingFolder() As Boolean
    ' Only disk folders are created; zip and memory folders, and folders that already exist,
    ' return False.
    If TypeOf mWorkingFolder Is DiskFolder AndAlso Not mWorkingFolder.Exists Then
      mWorkingFolder.Create()
      Return True
    End If
  End Function ' CreateWorkingFolder

  Public Function CreateWorkingFile() As Boolean
    ' Create the file before accessing it.
    If mWorkingFile IsNot Nothing AndAlso Not mWorkingFile.Exists Then
      mWorkingFile.Create()
    End If
  End Function ' CreateWorkingFile

  Friend Function Realize(ByVal child As FileWrapper, ByVal name As String) As Boolean
    ' Only a memory-backed child is moved into this wrapper's working folder under the given name;
    ' any other child returns False.
    If child.IsMemory Then
      Return child.MoveTo(mWorkingFolder, name)
    End If
  End Function ' Realize

  ' THROWS InvalidPasswordException
  ' THROWS ContainedZipPasswordException
  Friend Sub OpenZipArchive(ByVal broadcaster As IBroadcastsProgress)

    ' Open ZipArchive after loading the file content into memory.
    If mZipArchive Is Nothing AndAlso TypeOf mFileSystemItem Is AbstractFile Then

      Dim reportProgress As Boolean = False
      If broadcaster IsNot Nothing Then
        ' The broadcaster's answer decides whether progress is reported at all, and the same flag
        ' gates the Finished call at the end.
        reportProgress = broadcaster.UpdateProgress(ProgressStateEnum.Initiating, "Reading file contents")
      End If

      ' A zip held inside another zip is copied into a MemoryFile first, so the working file is
      ' separate from the item and SaveZipArchive later copies it back.
      If TypeOf mFileSystemItem Is ZippedFile Then
        Try
          mWorkingFile = New MemoryFile
          DirectCast(mFileSystemItem, ZippedFile).CopyTo(mWorkingFile, True)
        Catch ex As InvalidDecryptionPasswordException
          Throw New ContainedZipPasswordException()
        Catch ex As Exception
          Throw New ContainedZipPasswordException()
        End Try
      Else
        mWorkingFile = DirectCast(mFileSystemItem, AbstractFile)
      End If

      Try
        Dim broadcast As ProgressCatcher = Nothing
        If reportProgress Then
          broadcast = New ProgressCatcher(ProgressCatcher.EventFlags.ReadingZip, AddressOf broadcaster.ProgressionCallback)
        End If
        Try
          If broadcast IsNot Nothing Then
            mZipArchive = New ZipArchive(broadcast.Events, Nothing, mWorkingFile)
          Else
            mZipArchive = New ZipArchive(mWorkingFile)
          End If

          ' Keep internal working folder in sync.
          mWorkingFolder = mZipArchive

          ' Set the password before enumerating zip contents.
          If mZipDecryptionPassword IsNot Nothing Then
            ' Passwords are applied before any enumeration so entries read or written later use
            ' them.
            mZipArchive.DefaultDecryptionPassword = mZipDecryptionPassword
          End If
          If mZipEncryptionPassword IsNot Nothing Then
            mZipArchive.DefaultEncryptionPassword = mZipEncryptionPassword
          End If
        Catch ex As Exception
          ' Proceed as is.
        Finally
          ' Errors opening the archive are swallowed; mZipArchive can stay Nothing, leaving
          ' IsArchive False while the working file keeps any memory copy.
          If broadcast IsNot Nothing Then broadcast.Dispose()
        End Try
      Finally
        If reportProgress Then broadcaster.UpdateProgress(ProgressStateEnum.Finished)
      End Try
    End If
  End Sub ' OpenZipArchive

  ' THROWS RethrownException
  Friend Function SaveZipArchive(ByVal broadcaster As IBroadcastsProgress) As Boolean

    ' Commit changes to contained zip file.
    If mZipArchive IsNot Nothing Then
      ' Without an open archive nothing is written and the function returns False.
      Dim reportProgress As Boolean = False
      If broadcaster IsNot Nothing Then
        reportProgress = broadcaster.UpdateProgress(ProgressStateEnum.Initiating, "Writing file contents")
      End If

      Try
        Dim broadcast As ProgressCatcher = Nothing
        If reportProgress Then
          broadcast = New ProgressCatcher(ProgressCatcher.EventFlags.BuildingZip, AddressOf broadcaster.ProgressionCallback)
        End If
        Try
          If broadcast IsNot Nothing Then
            ' EndUpdate writes the pending archive changes into the working file.
            mZipArchive.EndUpdate(broadcast.Events, Nothing)
          Else
            mZipArchive.EndUpdate()
          End If
        Catch ex As Exception
          ' A failed write ends the save here, so the containing file is not updated and no success is reported.
          Throw New RethrownException(ex)
        Finally
          If broadcast IsNot Nothing Then broadcast.Dispose()
        End Try

        ' Update contents of self-describing file, if necessary.
        If mWorkingFile IsNot mFileSystemItem Then
          ' Reached only when the working file is the memory copy made by OpenZipArchive, which is
          ' then copied over the original zipped item.
          If reportProgress Then broadcaster.UpdateProgress(ProgressStateEnum.Status, "Updating containing file")
          mWorkingFile.CopyTo(mFileSystemItem, True)
        End If

        Return True ' Saved successfully.
      Finally
        If reportProgress Then broadcaster.UpdateProgress(ProgressStateEnum.Finished)
      End Try
    End If
  End Function ' SaveZipArchive

#Region " Batch Update "

  Friend Function BeginBatchUpdate() As Boolean
    ' Batching applies only to working folders that support it; returns False otherwise, and a
    ' True result should be paired with EndBatchUpdate.
    If TypeOf mWorkingFolder Is IBatchUpdateable Then
      ' Make sure parent file exists before batching changes to contents.
      If mWorkingFile IsNot Nothing AndAlso Not mWorkingFile.Exists Then
        ' The archive's backing file must exist before it can be updated.
        mWorkingFile.Create()
      End If
      DirectCast(mWorkingFolder, IBatchUpdateable).BeginUpdate()
      Return True
    End If
  End Function ' BeginBatchUpdate

  Friend Sub EndBatchUpdate()
    If TypeOf mWorkingFolder Is IBatchUpdateable Then
      DirectCast(mWorkingFolder, IBatchUpdateable).EndUpdate()
    End If
  End Sub ' EndBatchUpdate

#End Region 'Batch Update

  Friend Function GetFileSystemItems(ByVal recursive As Boolean) As FileSystemItem()
    If mWorkingFolder IsNot Nothing AndAlso mWorkingFolder.Exists Then
      Dim events As New FileSystemEvents
      AddHandler events.ItemException, AddressOf OnIgnoreItemException
      ' Unreadable items are skipped by the shared ignore handler rather than failing the whole
      ' listing.
      Return mWorkingFolder.GetItems(events, mWorkingFolder, recursive)
    Else
      ' A missing or nonexistent folder gives an empty array, never Nothing.
      Return New FileSystemItem(-1) {}
    End If
  End Function ' GetFileSystemItems

  Friend Sub Dispose()
    ' Delete all intermediary files created through this object.
    If IsTemporary Then
      Try
        ' Only a separate working file is deleted, and any failure to delete is ignored.
        mWorkingFile.Delete()
      Catch ex As Exception
      End Try
    End If
    ' Release all references.
    mFileSystemItem = Nothing
    ' Once these are cleared, Name returns Nothing and every state property reports False.
    mWorkingFile = Nothing
    mWorkingFolder = Nothing
    mZipArchive = Nothing
  End Sub ' Dispose

#End Region 'Methods

#Region " Operational "

  ''' <summary>
  ''' Copies the item into another folder and retargets the wrapper there; returns False when
  ''' nothing is copied.
  ''' </summary>
  Private Function MoveTo(ByVal folder As AbstractFolder, ByVal name As String) As Boolean
    If folder IsNot Nothing AndAlso mFileSystemItem IsNot Nothing Then

      Dim parentName As String
      If mFileSystemItem.ParentFolder IsNot Nothing Then
        parentName = mFileSystemItem.ParentFolder.FullName
      End If

      ' Verify presence in target folder to avoid duplicate move.
      If folder.FullName <> parentName Then
        ' A file is copied only if it exists; a missing file falls to the folder test and returns
        ' False.
        If mFileSystemItem.Exists AndAlso TypeOf mFileSystemItem Is AbstractFile Then
          ' item exists in source location, so it is copied to target location
          ' here, subsequently allowing it to be moved, if specified.
          Dim source As AbstractFile = DirectCast(mFileSystemItem, AbstractFile)
          Dim target As AbstractFile = folder.CreateFile(name, True)
          source.CopyTo(target, True)

          ' The copy becomes both the item and the working file, so later reads and saves use the
          ' new location; the original is left in place.
          mFileSystemItem = target
          mWorkingFile = target

          Return True

        ElseIf TypeOf mFileSystemItem Is AbstractFolder Then

          ' Now online, parent just needs to be updated to cause the
          ' contained file to be committed to its parent source.
          Dim source As AbstractFolder = DirectCast(mFileSystemItem, AbstractFolder)
          Dim target As AbstractFolder = folder.CreateFolder(name)
          source.CopyFilesTo(target, True, True)

          ' The new folder becomes both the item and the working folder, so listing and batching
          ' now act on the target.
          mFileSystemItem = target
          mWorkingFolder = target

          Return True
        End If
      End If
    End If
  End Function ' MoveTo

#End Region 'Operational

End Class 'FileWrapper

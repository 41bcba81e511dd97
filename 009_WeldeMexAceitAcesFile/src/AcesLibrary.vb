Imports System.Runtime.InteropServices

<Guid("9FD0AA90-1112-472B-9E6C-E461B137177A"),
 ComVisible(True)>
Public Class AcesLibrary
    Implements IAceLibrary


    Public Sub New()
        ' Open files are cached by the exact path string passed in; the default string comparer is
        ' case-sensitive, so two spellings of one path give two separate entries.
        mLibrary = New Dictionary(Of String, AcesFile)
    End Sub

    Public ReadOnly Property TempFilePrefix As String Implements IAceLibrary.TempFilePrefix
        Get
            Return AcesFile.TempFilePrefix
        End Get
    End Property
    ''' <summary>
    ''' An already registered name returns the cached AcesFile and ignores password and
    ''' ignoreErrors; a new file is registered only when its Open call succeeds, otherwise Nothing
    ''' is returned and the instance is dropped.
    ''' </summary>
    Public Function Open(fileName As String, password As String, Optional ignoreErrors As Boolean = False) As AcesFile Implements IAceLibrary.Open
        Dim myAceFile As AcesFile

        If Not mLibrary.ContainsKey(fileName) Then
            'Add this to our library
            myAceFile = New AcesFile(Me, fileName, password)
            If myAceFile.Open(ignoreErrors) Then
                mLibrary.Add(fileName, myAceFile)
                ' The handler re-keys the dictionary when the file is saved under another name, so
                ' later Open or Close calls find it by its new path.
                AddHandler myAceFile.FileNameChanged, AddressOf OnNameChangedEventHandler
            Else
                Return Nothing
            End If
        Else
            myAceFile = mLibrary(fileName)
        End If

        Return myAceFile
    End Function

    ''' <summary>
    ''' Closes and forgets the file if it is registered; an unknown name does nothing, and True is
    ''' returned in every case.
    ''' </summary>
    Public Function Close(FileName As String, Optional keepTempFiles As Boolean = False) As Boolean Implements IAceLibrary.Close
        If mLibrary.ContainsKey(FileName) Then
            mLibrary(FileName).Close(keepTempFiles)
            mLibrary.Remove(FileName)
        End If
        Return True
    End Function

    Public Function FileOpened(FileName As String) As Boolean Implements IAceLibrary.FileOpened
        Return mLibrary.ContainsKey(FileName)
    End Function

    Public Function HasContentToRecover(FileName As String) As Boolean Implements IAceLibrary.HasContentToRecover
        Dim folder As String = IO.Path.GetDirectoryName(FileName)
        ' A lock file still held open in the file's folder means someone is using it, so no
        ' recovery is offered.
        If Me.HasLockFileOpen(folder) Then
            Return False
        Else
            Return AcesFile.HasContentToRecover(FileName)
        End If
    End Function
    Public Function GetLastAutoSaveTime(FileName As String) As Date?
        Dim folder As String = IO.Path.GetDirectoryName(FileName)
        ' Uses the same lock check as HasContentToRecover: a folder in use yields Nothing instead
        ' of an auto-save time.
        If Me.HasLockFileOpen(folder) Then
            Return Nothing
        Else
            Return AcesFile.GetLastSaveTime(FileName)
        End If
    End Function

    ''' <summary>
    ''' No lock-file check is made here; a registered name returns the cached instance, and a new
    ''' one is built with an empty password and kept only if Recover succeeds.
    ''' </summary>
    Public Function RecoverAndOpen(FileName As String) As AcesFile Implements IAceLibrary.RecoverAndOpen
        Dim myAceFile As AcesFile
        If AcesFile.HasContentToRecover(FileName) Then
            If Not mLibrary.ContainsKey(FileName) Then
                'Add this to our library
                myAceFile = New AcesFile(Me, FileName, "")
                If myAceFile.Recover() Then
                    mLibrary.Add(FileName, myAceFile)
                    AddHandler myAceFile.FileNameChanged, AddressOf OnNameChangedEventHandler
                Else
                    Return Nothing
                End If
            Else
                myAceFile = mLibrary(FileName)
            End If
            Return myAceFile
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Moves the entry from the old key to the new one; if the new name is already a key,
    ''' Dictionary.Add throws ArgumentException after the old key has been removed.
    ''' </summary>
    Public Sub OnNameChangedEventHandler(sender As Object, e As AcesFile.FileNameChangeEventArgs)
        If mLibrary.ContainsKey(e.OriginalFileName) Then
            Dim myFile As AcesFile = mLibrary(e.OriginalFileName)
            If myFile Is Nothing Then
                'This should never happen since it is a reference to the actual object but
                'the compile warns me if I ommit this "catch".
            Else
                'delete this entry from the library and add it back under the new name
                mLibrary.Remove(e.OriginalFileName)
                mLibrary.Add(e.NewFileName, myFile)
            End If
        End If

    End Sub

    Public Sub RemoveTempFolders(forceRemove As Boolean) Implements IAceLibrary.RemoveTempFolders
        ' Every folder in the system temp path whose name starts with TempFilePrefix is a
        ' candidate; any exception, such as a denied listing, ends the whole sweep silently.
        Dim tempFilePath As String = IO.Path.GetTempPath & TempFilePrefix
        Try
            'Delete All but current folder if present
            For Each foldername As String In IO.Directory.GetDirectories(IO.Path.GetTempPath, TempFilePrefix & "*")
                'ignore any folder that has a lock file (IE someone has it open
                If Not HasLockFileOpen(foldername) Then
                    ' A KEEP file protects a folder unless forceRemove is True; folders with a
                    ' lock held open are spared in both cases.
                    If forceRemove OrElse Not IO.File.Exists(IO.Path.Combine(foldername, "KEEP")) Then
                        AcesFile.DeleteDirectory(foldername)
                    End If
                End If
            Next
        Catch ex As Exception
            'might not have permissions
        End Try
    End Sub
    Public Sub RemoveKeepFlag(tempPath As String) Implements IAceLibrary.RemoveKeepFlag
        If IO.Directory.Exists(tempPath) Then
            Dim keepFlag As String = IO.Path.Combine(tempPath, "KEEP")
            Try
                If IO.File.Exists(keepFlag) Then
                    IO.File.Delete(keepFlag)
                End If
            Catch ex As Exception
                'may not have permissions to do this
            End Try
        End If

    End Sub
    ''' <summary>
    ''' The KEEP file holds the reason text, but RemoveTempFolders only tests whether it exists; an
    ''' existing flag is overwritten.
    ''' </summary>
    Public Sub CreateKeepFlag(tempPath As String, reason As String)
        If IO.Directory.Exists(tempPath) Then
            Dim keepFlag As String = IO.Path.Combine(tempPath, "KEEP")
            Try
                Dim keepwrite As New IO.StreamWriter(keepFlag)
                keepwrite.Write(reason)
                keepwrite.Close()
            Catch ex As Exception
                'may not have permissions to do this
            End Try
        End If
    End Sub

    ''' <summary>
    ''' A file path is tested through its parent folder and a folder path directly; a path that
    ''' exists as neither gives False.
    ''' </summary>
    Public Function IsFileInUse(filePath As String) As Boolean
        If IO.File.Exists(filePath) Then
            Return HasLockFileOpen(IO.Path.GetDirectoryName(filePath))
        ElseIf IO.Directory.Exists(filePath) Then
            Return HasLockFileOpen(filePath)
        Else
            Return False
        End If
    End Function

    '-------------------------------------------------------
    'Private methods, structures and variables
    '-------------------------------------------------------

    Private Function HasLockFileOpen(TempDirectory As String) As Boolean
        ' The lock is probed by trying to delete it: a failure (held open or denied) means in use,
        ' while success deletes a stale lock as a side effect and reports the folder free.
        Dim lockFile As String = IO.Path.Combine(TempDirectory, AcesFile.LOCK_FILE_NAME)
        If IO.File.Exists(lockFile) Then
            Try
                'Try to Delete file, if still in use, then throws error
                Dim myFile As New IO.FileInfo(lockFile)
                myFile.Delete()
            Catch ex As Exception
                Return True
            End Try
        End If
        Return False
    End Function

    Private mLibrary As Dictionary(Of String, AcesFile)

End Class

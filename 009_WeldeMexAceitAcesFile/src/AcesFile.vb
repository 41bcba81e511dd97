Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Common

''' <summary>
''' Session over one container file. The container holds a summary, a NUL byte, the catalog,
''' then the packets, and ends with a checksum tag. Edits go to files in a private temp folder
''' until the container is written back.
''' </summary>
<Guid("DA7A2D1F-43B0-40A7-8462-C158E17E49CE"), ComVisible(True)> Public Class AcesFile
    Implements IAcesFile

#Region "Events"

    Public Event FileNameChanged(ByVal sender As Object, ByVal e As FileNameChangeEventArgs)

#End Region

#Region "Constants"

    Private Const MODIFIED_FOLDER_NAME As String = "Modified"
    Private Const AUTOSAVE_FOLDER_NAME As String = "AutoSaved"
    Private Const INTERNAL_PASSWORD As String = "InternalPassword"
    Private Const CATALOG_FILE_NAME As String = "AceFile.Catalog"
    Private Const SUMMARY_FILE_NAME As String = "AceFile.Summary"
    Public Const LOCK_FILE_NAME As String = "_lockfile"

#End Region

#Region "Member variables"


    Private mOwner As AcesLibrary
    Private mOriginalFilePath As String
    Private mWorkingFilePath As String
    Private mPassword As String
    Private mTempFolder As String
    ''' <summary>
    ''' StartIndex values in the catalog are relative to this offset. It is the stream position
    ''' right after the catalog was read from the working file.
    ''' </summary>
    Private mPacketOffset As Long ' index for start of packets in mWorkingFilePath file
    Private Shared sTempFilePrefix As String = Nothing
    Private mLockFile As FileStream = Nothing
    Private mIgnoreErrors As Boolean = False
    Private mSummary As New FileSummary
    Private mCatalog As New Catalog

#End Region

#Region "Properties"

    ''' <summary>
    ''' Built lazily from the assembly version. For example, version 3.2 gives "_aces3.2_".
    ''' HasContentToRecover, GetLastSaveTime and DeleteTempFolders all recognise session folders
    ''' by this prefix.
    ''' </summary>
    Public Shared ReadOnly Property TempFilePrefix() As String
        Get
            If sTempFilePrefix Is Nothing Then
                Dim asmVersion As Version = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version
                sTempFilePrefix = String.Format("_aces{0}.{1}_",
                                                asmVersion.Major, asmVersion.Minor)
            End If
            Return sTempFilePrefix
        End Get
    End Property

#End Region


#Region "Public Shared Methods"

    ''' <summary>
    ''' Strict mode accepts only files ending in the trailer marker. Non-strict mode also
    ''' accepts the other marker anywhere in the first 500 bytes. Any I/O exception yields
    ''' False.
    ''' </summary>
    Public Shared Function IsACESFile(
        ByVal fileName As String,
        Optional ByVal strict As Boolean = True
    ) As Boolean
        Dim result As Boolean = False
        Dim stream As FileStream = Nothing

        Try
            If File.Exists(fileName) = False Then
                Return False
            End If
            stream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            ' The file must be strictly longer than the 8-byte marker, so a file holding only
            ' the marker is rejected.
            If stream.Length > Len(PacketTag.CLOSE_TAG_INDICATOR) Then
                stream.Position = stream.Length - Len(PacketTag.CLOSE_TAG_INDICATOR)
                Dim buffer(Len(PacketTag.CLOSE_TAG_INDICATOR) - 1) As Byte
                stream.Read(buffer, 0, Len(PacketTag.CLOSE_TAG_INDICATOR))
                If Encoding.ASCII.GetString(buffer) = PacketTag.CLOSE_TAG_INDICATOR Then
                    result = True
                End If
            End If
            If result = False AndAlso strict = False Then
                stream.Position = 0
                ' The array has 501 elements, but only 500 bytes are read. A shorter file
                ' leaves the rest zero.
                Dim buffer(500) As Byte
                stream.Read(buffer, 0, 500)
                Dim startText As String = Encoding.ASCII.GetString(buffer)
                If startText.Contains(PacketTag.OPEN_TAG_INDICATOR) Then
                    Return True
                End If
            End If
        Catch exc As Exception
            result = False
        Finally
            If stream IsNot Nothing Then
                stream.Close()
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Only true for a container inside a session temp folder. That folder's modified catalog
    ''' must also be newer than the container. SetData rewrites that catalog on every call, so a
    ''' newer timestamp means edits were made after the last write.
    ''' </summary>
    Public Shared Function HasContentToRecover(ByVal AceFileName As String) As Boolean
        If File.Exists(AceFileName) AndAlso IsACESFile(AceFileName) Then
            ' if the filename is from our temp directory, check for newer versions of files in the 
            ' session
            Dim tempFolder As String = Path.GetDirectoryName(AceFileName)
            If Not (Path.GetFileName(tempFolder).StartsWith(TempFilePrefix)) Then
                Return False
            End If

            Dim lastModified As DateTime = File.GetLastWriteTime(AceFileName)
            Dim modifiedCatalogPath As String = Path.Combine(tempFolder, _
                                                            MODIFIED_FOLDER_NAME, _
                                                            CATALOG_FILE_NAME)
            If File.Exists(modifiedCatalogPath) Then
                If File.GetLastWriteTime(modifiedCatalogPath) > lastModified Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    Public Shared Function GetLastSaveTime(ByVal AceFilePath As String) As DateTime?
        Dim tempFolderPath As String = Path.Combine(Path.GetTempPath, TempFilePrefix)
        ' The path check is case-insensitive and done against the system temp path plus the
        ' prefix. Any other location returns Nothing.
        If (File.Exists(AceFilePath) AndAlso IsACESFile(AceFilePath) AndAlso _
            AceFilePath.StartsWith(tempFolderPath, StringComparison.CurrentCultureIgnoreCase)) Then
            Dim catalogPath As String = Path.Combine(Path.GetDirectoryName(AceFilePath), _
                                                     MODIFIED_FOLDER_NAME, _
                                                     CATALOG_FILE_NAME)
            If File.Exists(catalogPath) Then
                Return File.GetLastWriteTime(catalogPath)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True when the folder does not exist. Returns False instead of throwing when
    ''' deletion fails.
    ''' </summary>
    Public Shared Function DeleteDirectory(ByVal folderPath As String) As Boolean
        Try
            If Directory.Exists(folderPath) Then
                Dim dir As New DirectoryInfo(folderPath)
                ' Read-only attributes are cleared first because they would make the recursive
                ' delete fail. Only files directly in the folder are reset, not files in
                ' subfolders.
                For Each file As FileInfo In dir.GetFiles
                    file.Attributes = FileAttributes.Normal
                Next
                Directory.Delete(folderPath, True)
            End If
        Catch exc As Exception
            Return False
        End Try
        Return True
    End Function

#End Region

#Region "Constructor"

    '' This constructor initializes a new instance of this class to an already-created ACES
    '' file.  This object should only be referenced by the AcesLibrary object.  The 
    '' AcesLibrary will create a new instance of the AcesFile class and return the instance
    '' when the user asks for a pre-existing file, or tries to create a new file.
    Friend Sub New(
        ByVal owner As AcesLibrary,
        ByVal pathName As String,
        ByVal password As String
    )
        mOwner = owner
        mOriginalFilePath = pathName
        mPassword = password
    End Sub

#End Region

#Region "Public methods"

    '' Returns the list of files stored in this ACES session.
    Public Overridable ReadOnly Property FileList() As String() Implements IAcesFile.FileList
        Get
            Return mCatalog.GetListOfFiles.ToArray
        End Get
    End Property

    '' Gets or sets how the packets in this session will be encrypted.  If set, any changes
    '' to the protection level will not be committed to disk until the aces file is saved.
    Public Property ProtectionLevel() As ProtectionLevelEnum Implements IAcesFile.ProtectionLevel
        Get
            Return mCatalog.ProtectionLevel
        End Get
        Set(ByVal value As ProtectionLevelEnum)
            mCatalog.ProtectionLevel = value
        End Set
    End Property

    '' Gets the source file path for this aces file.  Original source file.
    Public ReadOnly Property SourceFilePath() As String Implements IAcesFile.SourceFilePath
        Get
            Return mOriginalFilePath
        End Get
    End Property

    '' Gets the file path of where this aces file is currently being stored and
    '' managed.
    Public ReadOnly Property TempFileFolder() As String Implements IAcesFile.TempFileFolder
        Get
            Return mTempFolder
        End Get
    End Property

    '' Gets or sets the password to be used when the file is being protected or when the file
    '' is being opened.  This indicates that the password for the session may change.
    Public Property Password() As String Implements IAcesFile.Password
        Get
            Return mPassword
        End Get
        Set(ByVal value As String)
            If mPassword <> value Then
                OnPasswordChanged(mPassword, value)
                mPassword = value
            End If
        End Set
    End Property

    '' Gets a value indicating if this aces file uses encryption to hide its contents.
    Public ReadOnly Property IsEncrypted() As Boolean Implements IAcesFile.IsEncrypted
        Get
            Return (mCatalog.ProtectionLevel <> ProtectionLevelEnum.None)
        End Get
    End Property

    '' Opens/initializes a pre-existing session.  This will set up the temp folder needed
    '' for managing the packets that exist.
    Friend Function Open(ByVal Optional ignoreErrors As Boolean = False) As Boolean
        mIgnoreErrors = ignoreErrors
        If File.Exists(mOriginalFilePath) Then
            If (IsACESFile(mOriginalFilePath, Not ignoreErrors) = False) Then
                Return False
            End If
        End If

        ' Initialize the temp folder for this session
        mTempFolder = InitializeTempFolders()
        ' The lock is taken before the container is copied. That way no second instance can
        ' use the same temp folder while it is being populated.
        OpenLockFile()

        ' Copy the session contents to the working file path
        mWorkingFilePath = Path.Combine(mTempFolder, Path.GetFileName(mOriginalFilePath))
        If File.Exists(mOriginalFilePath) Then
            ' All reads go against this private copy, so the source file can be overwritten by
            ' SaveAs while the session is open.
            File.Copy(mOriginalFilePath, mWorkingFilePath)
            ' Read in the content information for the file
            Dim stream As FileStream = Nothing
            Try
                stream = New FileStream(mWorkingFilePath, FileMode.Open, FileAccess.Read)
                Dim checkSumPassed As Boolean = False

                ' Populate the summary information with the file
                mSummary = ReadSummary(stream)

                ' Populate the catalog with information from the file
                If mSummary IsNot Nothing Then
                    mCatalog = ReadCatalog(stream)
                    If mCatalog IsNot Nothing Then
                        ' Partially check the sessions CheckSum
                        mPacketOffset = stream.Position
                        checkSumPassed = CheckSumFile(mWorkingFilePath)
                    End If
                End If
                stream.Close()

                If (checkSumPassed = False) AndAlso ignoreErrors = False Then
                    ' Close removes the temp folder created above, so a rejected file leaves
                    ' nothing behind.
                    Close()
                    Return False
                End If
            Catch exc As Exception
                ' On an exception the temp folder and lock stay in place. The caller decides
                ' through ignoreErrors whether the session is usable.
                If stream IsNot Nothing Then
                    stream.Close()
                End If
                Return ignoreErrors
            End Try
        End If

        Return True
    End Function

    '' Closes the session.  The temp folders will be cleaned up.
    Friend Function Close(ByVal Optional keepTempFiles As Boolean = False) As Boolean
        ' The lock file lives inside the temp folder and is opened with FileShare.None, so it
        ' must be released before the folder can be deleted.
        If mLockFile IsNot Nothing Then
            mLockFile.Close()
        End If
        If keepTempFiles = False Then
            DeleteTempFolders()
        End If

        ' reset member variables
        mCatalog = New Catalog
        mSummary = New FileSummary
        mWorkingFilePath = String.Empty
        mPassword = String.Empty
        mOriginalFilePath = String.Empty

        Return True
    End Function

    '' Saves the current session to disk.  The file that was originally used to open the
    '' session is the only one that will be updated.
    Public Function Save() As Boolean Implements IAcesFile.Save
        Return SaveAs(mOriginalFilePath)
    End Function

    '' Saves the current session to disk under a different name.  This will change
    '' the session's original file path as well.
    Public Function SaveAs(ByVal saveAsPath As String, ByVal Optional isAutoSave As Boolean = False) As Boolean Implements IAcesFile.SaveAs
        ' Validate that the inputted file path is legal for an ACES Session
        If saveAsPath = String.Empty Then
            Return False
        End If
        If Directory.Exists(Path.GetDirectoryName(saveAsPath)) = False Then
            Return False
        End If

        ' write all modified data to disk
        Dim tempFilePath As String = Path.Combine(Path.GetDirectoryName(mWorkingFilePath), _
                                                  "_" & Path.GetFileName(mWorkingFilePath))
        If ValidatedSave(tempFilePath, isAutoSave) = False Then
            Return False
        End If

        ' Copy the temp file to the savePath
        File.Copy(tempFilePath, saveAsPath, True)

        ' Update the original file path and let the clients aces library know what the saved/saveas path has changed
        If saveAsPath <> mOriginalFilePath Then
            ' Handlers run before mOriginalFilePath changes, so SourceFilePath still shows the
            ' old path during the event.
            RaiseEvent FileNameChanged(Me, New FileNameChangeEventArgs(mOriginalFilePath, saveAsPath))
            mOriginalFilePath = saveAsPath

            ' assume we want the mWorkingFilePath to have same name as mOriginalFilePath
            If String.Compare(Path.GetFileName(saveAsPath), Path.GetFileName(mWorkingFilePath)) <> 0 Then
                Try
                    Dim filePath As String = Path.Combine(Path.GetDirectoryName(mWorkingFilePath), _
                                                          Path.GetFileName(saveAsPath))
                    ' If the move fails, mWorkingFilePath keeps pointing at the previous
                    ' working copy, which remains a valid packet source.
                    File.Move(mWorkingFilePath, filePath)
                    mWorkingFilePath = filePath
                Catch exc As Exception
                    ' Don't panic if we cant move the temp -> original file.  Shouldn't affect operation
                End Try

            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' While a KEEP file exists, DeleteTempFolders leaves the temp folder on disk. The reason
    ''' text is only stored, never read here.
    ''' </summary>
    Public Sub CreateKeepFlag(ByVal reason As String) Implements IAcesFile.CreateKeepFlag
        Dim keepFilePath As String = Path.Combine(mTempFolder, "KEEP")
        Dim writer As New StreamWriter(keepFilePath)
        writer.Write(reason)
        writer.Close()
    End Sub

    Public Sub RemoveKeepFlag()
        Try
            Dim keepFilePath As String = Path.Combine(mTempFolder, "KEEP")
            If File.Exists(keepFilePath) Then
                File.Delete(keepFilePath)
            End If
        Catch exc As Exception
        End Try
    End Sub

    Public Function GetFileListByType(ByVal fileType As FileCategoryEnum) As String() Implements IAcesFile.GetFileListByType
        Return mCatalog.GetFileListByCategory(fileType).ToArray
    End Function

    '' Adds the name of the file to the session with the given filename.  The
    '' content of the file will be used as the data stored in the session.
    Public Function AddFile(
        ByVal fileName As String,
        Optional ByVal fileType As FileCategoryEnum = FileCategoryEnum.AttachedFiles
    ) As Boolean Implements IAcesFile.AddFile

        If File.Exists(fileName) = False Then
            Return False
        End If

        Try
            Dim fileBytes As Byte() = File.ReadAllBytes(fileName)
            Dim strippedFileName As String = System.IO.Path.GetFileName(fileName)
            Return SetData(strippedFileName, fileBytes, fileType)
        Catch exc As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike the Boolean overload, this one throws on failure. The caller-supplied FileShare
    ''' allows attaching a file that another process still has open.
    ''' </summary>
    Public Sub AddFile(ByVal fileName As String, ByVal fileType As FileCategoryEnum, ByVal fileShare As System.IO.FileShare)
        Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read, fileShare)
            ' Byte arrays are indexed by Integer, so larger files cannot be held in one
            ' buffer.
            If stream.Length > Int32.MaxValue Then
                Throw New IOException(String.Format("The file '{0}' is too large to attach.", fileName))
            End If
            Dim bytesLength As Integer = CType(stream.Length, Integer)
            Dim bytes(bytesLength - 1) As Byte
            stream.Read(bytes, 0, bytesLength)
            ' Only the bare file name is kept. Two files with the same name from different
            ' folders therefore map to the same session entry.
            Dim strippedFileName As String = System.IO.Path.GetFileName(fileName)
            If SetData(strippedFileName, bytes, fileType) = False Then
                Throw New Exception("Unexpected error occurred writing file to session.")
            End If
        End Using
    End Sub

    '' Deletes the data associated with the given filename in the session.
    Public Function DeleteFile(ByVal fileName As String) As Boolean Implements IAcesFile.DeleteFile
        Dim entry As CatalogEntry = mCatalog.GetEntry(fileName)
        If entry IsNot Nothing Then
            entry.Status = FileStatusEnum.Deleted
            Return True
        End If
        Return False
    End Function

    '' Renames the original file to the new file name.
    Public Function RenameFile(
        ByVal origFileName As String,
        ByVal newFileName As String
    ) As Boolean Implements IAcesFile.RenameFile
        ' Any entry found under the new name blocks the rename, including one marked Deleted.
        If mCatalog.GetEntry(newFileName) IsNot Nothing Then
            Return False
        End If

        Dim entry As CatalogEntry = mCatalog.GetEntry(origFileName)
        If entry Is Nothing OrElse entry.Status = FileStatusEnum.Deleted Then
            Return False
        End If

        Select Case entry.Status
            Case FileStatusEnum.Original
                ' we need to roll the packet 
                Dim newEntry As New CatalogEntry(entry.FileCategory)
                newEntry.FileName = newFileName
                newEntry.CatalogID = entry.CatalogID
                newEntry.Size = entry.Size
                newEntry.StartIndex = entry.StartIndex
                newEntry.HasModified = True
                newEntry.Status = FileStatusEnum.NewFile

                Dim packetStream As New FileStream(mWorkingFilePath, FileMode.Open, FileAccess.Read)
                If (packetStream Is Nothing OrElse _
                    packetStream.Length < (mPacketOffset + entry.StartIndex + entry.Size)) Then
                    If packetStream IsNot Nothing Then
                        packetStream.Close()
                    End If
                    Return False
                End If
                packetStream.Position = mPacketOffset + entry.StartIndex

                ' CreateNew throws if a modified file with the new name already exists.
                Dim tempStream As FileStream
                Try
                    tempStream = New FileStream(GetModifiedFilePath(newFileName), FileMode.CreateNew)
                Catch
                    packetStream.Close()
                    Throw
                End Try
                Dim size As Long = entry.Size
                For idx As Long = 1 To size
                    tempStream.WriteByte(CType(packetStream.ReadByte(), Byte))
                Next
                packetStream.Close()
                tempStream.Close()

                mCatalog.AddEntry(newEntry)
                entry.Status = FileStatusEnum.Deleted
            Case Else
                ' Entries that already have a modified copy only need that file and the
                ' catalog name changed.
                If IO.File.Exists(GetModifiedFilePath(entry.FileName)) Then
                    My.Computer.FileSystem.RenameFile( _
                        GetModifiedFilePath(entry.FileName), newFileName)
                End If
                entry.FileName = newFileName
        End Select
        Return True
    End Function

    '' Returns the existence of the file of a given type.
    Public Function FileExists(
        ByVal fileName As String,
        ByVal fileType As FileCategoryEnum
    ) As Boolean
        Dim entry As CatalogEntry = mCatalog.GetEntry(fileName, fileType)
        Return (entry IsNot Nothing AndAlso entry.Status <> FileStatusEnum.Deleted)
    End Function

    Public Function FileExists(
        ByVal fileName As String
    ) As Boolean
        Dim entry As CatalogEntry = mCatalog.GetEntry(fileName)
        Return (entry IsNot Nothing AndAlso entry.Status <> FileStatusEnum.Deleted)
    End Function

    '' Retrieves the data associated with the current session.  This will be retrieved
    '' from the newest modification of the file.
    Public Function GetData(ByVal fileName As String) As Byte() Implements IAcesFile.GetData
        Dim entry As CatalogEntry = mCatalog.GetEntry(fileName)
        If entry Is Nothing Then
            Return Nothing
        End If
        ' This is evaluated before the Deleted check. A UserPassword session with a blank
        ' password therefore throws even for deleted entries.
        Dim pwd As String = GetPasswordToUse()
        If entry.Status <> FileStatusEnum.Deleted Then
            Dim byteArr() As Byte = GetDataBytes(entry)
            If byteArr IsNot Nothing Then
                Dim packet As New Packet
                Return packet.ExtractData(byteArr, pwd, mIgnoreErrors)
            End If
        End If
        Return Nothing
    End Function

    Public Function GetFileContent(ByVal fileName As String) As String
        Dim byteArr As Byte() = GetData(fileName)
        If byteArr IsNot Nothing Then
            ' ASCII decoding turns every byte above 127 into '?'.
            Return Encoding.ASCII.GetString(byteArr)
        Else
            Return Nothing
        End If
    End Function

    ' SetData method
    ' 
    ' Input: fileName ( String )
    ' Input: Byte()
    ' Output: Boolean 
    '
    ' The function takes the inputted byte array and file name and sets the
    ' data packet associated with it.  If the name is not yet in the session,
    ' a new entry is created.  Otherwise the current data is replaced with the
    ' inputted data.
    Public Function SetData(
        ByVal fileName As String,
        ByVal bytes() As Byte,
        ByVal fileCategory As FileCategoryEnum,
        Optional ByVal isAutoSave As Boolean = False
    ) As Boolean Implements IAcesFile.SetData
        Dim packet As Packet = Nothing

        ' Get the Catalog entry for the file specified or create a new one if not in the session.
        Dim entry As CatalogEntry = mCatalog.GetEntry(fileName)
        ' A Deleted entry is reused in place. It keeps its original category, and the
        ' fileCategory argument is ignored.
        If entry Is Nothing OrElse entry.Status = FileStatusEnum.Deleted Then
            If entry Is Nothing Then
                entry = New CatalogEntry(fileCategory)
                mCatalog.AddEntry(entry)
            End If
            entry.FileName = fileName
            entry.CatalogID = mCatalog.ID
            entry.Status = FileStatusEnum.NewFile
            packet = New Packet(entry.CatalogID)
            If mCatalog.ProtectionLevel <> ProtectionLevelEnum.None Then
                packet.Tag.EncryptionScheme = EncryptionSchemeEnum.RIJNDAEL
            End If
        ElseIf IO.File.Exists(GetModifiedFilePath(entry.FileName)) Then
            Dim stream As New FileStream(GetModifiedFilePath(entry.FileName), FileMode.Open, FileAccess.Read)
            packet = New Packet(stream)
            stream.Close()
        ElseIf IO.File.Exists(GetAutoSaveFilePath(entry.FileName)) Then
            Dim stream As New FileStream(GetAutoSaveFilePath(entry.FileName), FileMode.Open, FileAccess.Read)
            packet = New Packet(stream)
            stream.Close()
        ElseIf mWorkingFilePath <> String.Empty AndAlso IO.File.Exists(mWorkingFilePath) Then
            Dim stream As New FileStream(mWorkingFilePath, FileMode.Open, FileAccess.Read)
            stream.Position = mPacketOffset + entry.StartIndex
            packet = New Packet(stream)
            stream.Close()
        Else
            Return False
        End If

        If packet Is Nothing Then
            Return False
        End If

        ' Calculate the path and write the data to the temp file
        Dim filePath As String = GetFilePath(fileName, isAutoSave)
        ' A result of -1 means the packet was not written. The entry is then left unchanged.
        Dim size As Long = packet.SetData(bytes, GetPasswordToUse(), filePath)

        If size <> -1 Then
            ' Update entry
            If Not isAutoSave Then
                entry.HasModified = True
                entry.Size = size
            End If
            entry.IsLastAutoSave = isAutoSave

            ' Reset status to modified
            If entry.Status = FileStatusEnum.Original Then
                entry.Status = FileStatusEnum.Modified
            End If
        End If
        ' This runs on every call, even when the packet write failed. Its timestamp is what
        ' recovery uses to detect unsaved work.
        mCatalog.SaveToDisk(GetModifiedFilePath(CATALOG_FILE_NAME))
        Return size <> -1
    End Function

    Public Function WriteFileContent(
        ByVal fileName As String,
        ByVal content As String,
        ByVal fileCategory As FileCategoryEnum,
        Optional ByVal isAutoSave As Boolean = False
    ) As Boolean
        If content IsNot Nothing Then
            ' ASCII encoding writes '?' for characters outside 0 to 127. An empty string
            ' stores zero bytes, while Nothing stores nothing and returns False.
            Return SetData(fileName, Encoding.ASCII.GetBytes(content), fileCategory, isAutoSave)
        Else
            Return False
        End If
    End Function

    ' ModifyProtection method
    ' 
    ' Input: newLevel ( ProtectionLevel )
    ' Input: newPassword ( String )
    ' Output: ModifyProtectionStatusEnum
    '
    ' Modifies the session's encryption level to the specified level.  If 
    ' the user level is given, then a non-blank password must be provided.
    ' If the level is the same as the current level, then only the password
    ' can change (if the user level is not given).
    ' Depending on the success, a ModifyProtectionStatusEnum is given back to the
    ' user.
    Public Function ModifyProtection(
        ByVal newLevel As ProtectionLevelEnum,
        ByVal newPassword As String
    ) As ModifyProtectionStatusEnum Implements IAcesFile.ModifyProtection
        ' Check to see if the password can be changed, if at all
        If ProtectionLevel = newLevel AndAlso mPassword = newPassword Then
            Return ModifyProtectionStatusEnum.Success
        ElseIf ProtectionLevel = newLevel AndAlso _
                newLevel <> ProtectionLevelEnum.UserPassword Then
            mPassword = newPassword
            Return ModifyProtectionStatusEnum.Success
        Else
            Select Case newLevel
                Case ProtectionLevelEnum.None, _
                    ProtectionLevelEnum.UserPassword
                    ' Getting rid of a user defined password or adding protection is handled below

                Case Else
                    ' Moving between two levels that are neither None nor UserPassword keeps
                    ' the same scheme and internal password. The packets therefore need no
                    ' re-encoding.
                    If ProtectionLevel <> ProtectionLevelEnum.None AndAlso _
                            ProtectionLevel <> ProtectionLevelEnum.UserPassword Then
                        ProtectionLevel = newLevel
                        Return ModifyProtectionStatusEnum.Success
                    End If
            End Select
        End If

        ' Check the inputted password to ensure that it is not blank
        If newLevel = ProtectionLevelEnum.UserPassword AndAlso _
            newPassword = String.Empty Then
            Return ModifyProtectionStatusEnum.Failed
        End If

        ' Create a backup folder for the modified folder before changing the protection level
        Dim modifiedFolderPath As String = Path.Combine(mTempFolder, MODIFIED_FOLDER_NAME)
        ' For example, "...\Modified" is backed up to "...\Modified.saved". CopyDirectory
        ' copies only files at the top level.
        Dim backupFolderPath As String = modifiedFolderPath & ".saved"
        If IO.Directory.Exists(backupFolderPath) = False Then
            IO.Directory.CreateDirectory(backupFolderPath)
        End If
        If CopyDirectory(modifiedFolderPath, backupFolderPath) = False Then
            DeleteDirectory(backupFolderPath)
            Return ModifyProtectionStatusEnum.Failed
        End If

        ' Change the protection level of the modified files
        Dim result As Boolean = True
        For Each entry As CatalogEntry In mCatalog.PacketList

            ' Get the data bytes of the entry
            Dim bytes() As Byte = GetDataBytes(entry)
            If bytes Is Nothing Then
                result = False
                Exit For
            End If


            ' Only add protection if the existing level is not userpassword
            ' check that we arent at an encrypted protection level
            Dim newScheme As EncryptionSchemeEnum = EncryptionSchemeEnum.NoEncryption
            If newLevel <> ProtectionLevelEnum.None Then
                newScheme = EncryptionSchemeEnum.RIJNDAEL
            End If

            ' Reset the data
            Dim tempPassword As String = String.Empty
            If newLevel = ProtectionLevelEnum.UserPassword Then
                tempPassword = newPassword
            ElseIf newLevel <> ProtectionLevelEnum.None Then
                tempPassword = INTERNAL_PASSWORD
            End If

            Dim packet As New Packet
            ' Every packet, original ones included, is rewritten into the modified folder. The
            ' old packets in the working container are no longer used after the next save.
            Dim size As Long = packet.ResetData(bytes, GetPasswordToUse(), newScheme, _
                                                tempPassword, GetModifiedFilePath(entry.FileName))

            ' If the size was not changed, then something failed
            If size = -1 Then
                result = False
                Exit For
            Else
                entry.HasModified = True
                entry.Size = size
                entry.IsLastAutoSave = False

                ' reset the status to modified
                If entry.Status = FileStatusEnum.Original Then
                    entry.Status = FileStatusEnum.Modified
                End If
            End If
        Next

        ' If succeeded, then update the catalog on disk
        If result Then
            ' The level and password are switched only after every packet has been re-encoded.
            ' The catalog on disk then never claims a level that its packets do not have.
            ProtectionLevel = newLevel
            mPassword = newPassword
            mCatalog.SaveToDisk(GetModifiedFilePath(CATALOG_FILE_NAME))

            ' If there was a failure, then well...it failed, so recover the current data
        Else
            ' The restore only overwrites files that exist in the backup. The backup folder is
            ' kept if the restore fails.
            result = CopyDirectory(backupFolderPath, modifiedFolderPath)
            If result = False Then
                Return ModifyProtectionStatusEnum.FailedWithPartialUpdate
            End If
            DeleteDirectory(backupFolderPath)
            Return ModifyProtectionStatusEnum.Failed
        End If

        ' If the process was a success, then delete the backup folder
        If result Then
            DeleteDirectory(backupFolderPath)
        End If

        Return ModifyProtectionStatusEnum.Success
    End Function

    '' Recovers the session.  The temp folders will be used to recover the data.
    Friend Function Recover() As Boolean
        ' Setup the temp folder based on the current folder
        mTempFolder = Path.GetDirectoryName(mOriginalFilePath)

        ' Reopen the file to initialize the catalog used when the file was last saved
        Dim oldCatalog As Catalog = Nothing
        Dim stream As New FileStream(mOriginalFilePath, FileMode.Open, FileAccess.Read)
        mSummary = ReadSummary(stream)
        If mSummary IsNot Nothing Then
            ' With recovering set, entry statuses are kept as written, so Modified and NewFile
            ' entries can be reconciled below.
            oldCatalog = ReadCatalog(stream, True)
            mPacketOffset = stream.Position
        End If
        stream.Close()
        If oldCatalog Is Nothing Then
            Return False
        End If

        ' load the current catalog, if it doesn't exist, then we can't
        ' recover. Therefore exit the function but return True because no error occured
        If IO.File.Exists(GetModifiedFilePath(CATALOG_FILE_NAME)) Then
            mCatalog = ReadCatalog(GetModifiedFilePath(CATALOG_FILE_NAME), True)
            If mCatalog Is Nothing Then
                Return False
            End If
        Else
            ' Without a modified catalog no edits were recorded, so the saved catalog is used
            ' as is.
            mCatalog = oldCatalog
            mWorkingFilePath = mOriginalFilePath
            OpenLockFile()
            Return True
        End If


        mWorkingFilePath = mOriginalFilePath
        ' Prepare each entry appropriately (auto-saves)
        For Each entry As CatalogEntry In mCatalog.PacketList
            Dim modifiedFilePath As String
            Dim autoSavedFilePath As String
            Dim modifiedExists As Boolean

            ' Set the modified or no auto-saves case first if we have a new or modified entry
            If entry.Status = FileStatusEnum.NewFile OrElse entry.Status = FileStatusEnum.Modified Then
                ' quick and dirty code for records that had bad has modified flag whence last time
                modifiedFilePath = GetModifiedFilePath(entry.FileName)
                autoSavedFilePath = GetAutoSaveFilePath(entry.FileName)
                modifiedExists = IO.File.Exists(modifiedFilePath)

                ' The autosave replaces the modified copy only when it is strictly newer. With
                ' equal timestamps the modified file is kept.
                If IO.File.Exists(autoSavedFilePath) Then
                    ' compare file dates to find the later.
                    ' use of autosaved file has priority in the case of a tie (usually a preceding modification and save)
                    If modifiedExists = False OrElse (modifiedExists AndAlso _
                        IO.File.GetLastWriteTime(autoSavedFilePath) > IO.File.GetLastWriteTime(modifiedFilePath)) Then
                        ' get rid of the previous modified file if it exists
                        If modifiedExists Then
                            IO.File.Delete(modifiedFilePath)
                        End If
                        ' Rename the auto save file to modified file
                        IO.File.Move(autoSavedFilePath, modifiedFilePath)
                        Dim fileInfo As New FileInfo(modifiedFilePath)
                        ' The autosaved packet becomes the entry's data, so its length on disk
                        ' becomes the entry size.
                        entry.Size = fileInfo.Length
                    End If
                Else
                    ' Neither copy exists, so the entry falls back to the saved container. If
                    ' the saved catalog has no entry of that name, it is dropped.
                    If modifiedExists = False Then
                        Dim origEntry As CatalogEntry = oldCatalog.GetEntry(entry.FileName)
                        If origEntry Is Nothing Then
                            entry.Status = FileStatusEnum.Deleted
                        Else
                            entry.Status = FileStatusEnum.Original
                            entry.Size = origEntry.Size
                        End If
                    End If
                End If
                ' This is recomputed from disk because the flag in the saved catalog may not
                ' match the files that survived.
                entry.HasModified = IO.File.Exists(modifiedFilePath)
            End If
        Next
        mWorkingFilePath = mOriginalFilePath
        OpenLockFile()
        Return True
    End Function

#End Region

#Region "Private methods"

    ''' <summary>
    ''' The layout written here must match what Open reads back. That layout is summary XML, a
    ''' NUL byte, catalog XML, packets in catalog order, and the checksum tag.
    ''' </summary>
    Private Function ValidatedSave(ByVal tempFilePath As String, ByVal isAutoSave As Boolean) As Boolean
        ' Steps to save the file:
        '  1. Save the file summary.
        '  2. Write the catalog in the file.
        '  3. Append all the packets to the file
        '  4. Write the checksum tag to the file.

        ' Make and write the file summary to disk
        mSummary.LastModified = Now
        mSummary.WriteXML(tempFilePath)

        ' Write the Catalog and packets to the file
        Dim stream As New FileStream(tempFilePath, FileMode.OpenOrCreate, FileAccess.ReadWrite)
        stream.Position = stream.Length
        ' ReadSummary stops at the first zero byte, so this separator marks where the summary
        ' ends and the catalog begins.
        Dim tempArr() As Byte = System.Text.Encoding.ASCII.GetBytes(ControlChars.NullChar)
        stream.Write(tempArr, 0, tempArr.Length)
        ' The copy gets the new StartIndex values. mCatalog keeps the offsets into the current
        ' working file, which are needed to read Original packets below.
        Dim tempCatalog As New Catalog(mCatalog)

        ' Update Catalog entries for comfortable saving.
        PrepareCatalogForSaving(tempCatalog, isAutoSave)

        ' Write the catalog to disk.
        Dim result As Boolean = True
        result = tempCatalog.WriteXML(stream)

        ' Assuming its a success, write all the packets to disk
        Dim packetsWritten As Integer
        If result Then
            packetsWritten = 0
            Try
                For Each entry As CatalogEntry In tempCatalog.PacketList
                    ' get the context for the packet dumping
                    If entry.Status = FileStatusEnum.Original Then
                        ' Original packets are copied from the working file using mCatalog's
                        ' entry, whose StartIndex addresses that file and not the new layout.
                        Dim origEntry As CatalogEntry = mCatalog.GetEntry(entry.FileName)
                        If origEntry Is Nothing Then
                            result = False
                        Else
                            result = WritePacket(stream, origEntry, isAutoSave)
                        End If
                    Else
                        result = WritePacket(stream, entry, isAutoSave)
                    End If

                    ' Write packets if we havent failed.
                    ' Break the loop once we have failed.
                    If result = False Then
                        Exit For
                    End If
                    packetsWritten += 1
                Next
            Catch exc As Exception
                result = False
            End Try

            ' make sure that we wrote out all packets in the session
            If packetsWritten <> tempCatalog.PacketCount Then
                result = False
            End If
        End If

        ' If success, then write the File Tag
        If result Then
            Dim packetTag As New PacketTag(mCatalog.ID)
            ' ContentSize and the checksum cover every byte written so far, from the summary
            ' to the last packet. CheckSumFile checks the same range.
            packetTag.ContentSize = stream.Position
            Dim filter As New ChecksumFilter(CheckSumSchemeEnum.ThirtyTwoBitCRC)
            packetTag.ContentChecksum = filter.GetChecksum(stream, 0, stream.Length)
            packetTag.Write(stream)
        End If
        stream.Close()

        Return result
    End Function

    '' Initializes the folders that will be used to manage the files.
    Protected Overridable Function InitializeTempFolders() As String
        Dim id As System.Guid = System.Guid.NewGuid
        Dim rootDir As DirectoryInfo
        ' A new GUID per session lets several sessions share the system temp folder without
        ' colliding.
        rootDir = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath, TempFilePrefix & id.ToString))
        IO.Directory.CreateDirectory(IO.Path.Combine(rootDir.FullName, MODIFIED_FOLDER_NAME))
        IO.Directory.CreateDirectory(IO.Path.Combine(rootDir.FullName, AUTOSAVE_FOLDER_NAME))
        Return rootDir.FullName
    End Function

    '' Deletes the folders used to manage the files.
    Protected Overridable Sub DeleteTempFolders()
        ' The folder path needs to contain the aces temp folder prefix, otherwise,
        ' we cant remove it.
        If mTempFolder <> String.Empty AndAlso _
            mTempFolder.Contains(TempFilePrefix) Then
            ' if session was determined to keep the temp files then exit
            If IO.Directory.Exists(mTempFolder) AndAlso _
                Not IO.File.Exists(IO.Path.Combine(mTempFolder, "KEEP")) Then
                DeleteDirectory(mTempFolder)
                ' check again if directory exists
                If IO.Directory.Exists(mTempFolder) Then
                    ' The second attempt covers a first delete that left the folder in place,
                    ' for example because a file was briefly in use.
                    DeleteDirectory(mTempFolder)
                End If
                ' This is cleared only when deletion was attempted, so a kept folder stays
                ' addressable.
                mTempFolder = String.Empty
            End If
        End If
    End Sub

    Protected Overridable Function CheckSumFile(ByVal pathName As String) As Boolean
        Dim stream As New FileStream(pathName, FileMode.Open, FileAccess.Read)
        Dim result As Boolean = False

        Try
            ' The tag is taken to be the last 136 bytes, and the checksum to cover everything
            ' before it. Files of 136 bytes or less fail.
            If stream.Length > PacketTag.TAG_SIZE Then
                stream.Position = stream.Length - PacketTag.TAG_SIZE
                Dim tagAtEnd As New PacketTag(stream)
                If tagAtEnd IsNot Nothing Then
                    ' file tag matches
                    Dim filter As New ChecksumFilter(CheckSumSchemeEnum.ThirtyTwoBitCRC)
                    If tagAtEnd.ContentChecksum = filter.GetChecksum(stream, 0, _
                                                                     stream.Length - PacketTag.TAG_SIZE) Then
                        result = True
                    End If
                End If
            End If
        Finally
            stream.Close()
        End Try
        Return result
    End Function

    Private Function ReadSummary(ByVal stream As IO.Stream) As FileSummary
        ' The summary bytes are staged in the modified folder so FileSummary can parse them
        ' from a file stream. This leaves the caller's stream positioned on the byte after the
        ' NUL.
        Dim filePath As String = GetModifiedFilePath(SUMMARY_FILE_NAME)
        Dim tempStream As New FileStream(filePath, FileMode.Create)
        Dim summary As New FileSummary
        Dim success As Boolean = False
        Try
            Dim value As Integer = stream.ReadByte
            While (value <> 0)
                tempStream.WriteByte(CType(value, Byte))
                value = stream.ReadByte
            End While
            tempStream.Position = 0
            success = summary.ReadXML(tempStream)
        Finally
            tempStream.Close()
        End Try
        ' With mIgnoreErrors set, a summary that failed to parse is still returned.
        If success OrElse mIgnoreErrors Then
            Return summary
        Else
            Return Nothing
        End If
    End Function

    Private Function ReadCatalog(ByVal filePath As String, ByVal recovering As Boolean) As Catalog
        Dim catalog As Catalog = Nothing
        Dim stream As New FileStream(filePath, FileMode.Open, FileAccess.Read)
        If stream IsNot Nothing Then
            catalog = ReadCatalog(stream, recovering)
            stream.Close()
        End If
        Return catalog
    End Function

    Private Function ReadCatalog(ByVal stream As IO.Stream, Optional ByVal recovering As Boolean = False) As Catalog
        Dim catalog As New Catalog
        If catalog.ReadXML(stream, mIgnoreErrors) OrElse mIgnoreErrors Then
            ' catalog.GetEntry() will mark entries deleted if they have the keep flag
            ' calling catalog.ResetFileStatus() will allow us to recover those files
            If recovering = False Then
                catalog.ResetFileStatus()
            End If

            Return catalog
        End If
        Return Nothing
    End Function

    '' Gets the data bytes for the specified catalog entry.
    Private Function GetDataBytes(ByVal entry As CatalogEntry) As Byte()
        If entry Is Nothing Then
            Return Nothing
        End If

        Dim byteArr() As Byte = Nothing
        ' A modified copy is used only when HasModified is set. A stale file left in the
        ' modified folder is otherwise ignored.
        If entry.HasModified AndAlso _
            IO.File.Exists(GetModifiedFilePath(entry.FileName)) Then
            ' read from the modified folder in the temp session
            Dim modifiedFilePath As String = GetModifiedFilePath(entry.FileName)
            If IO.File.Exists(modifiedFilePath) Then
                byteArr = IO.File.ReadAllBytes(modifiedFilePath)
            End If
        Else
            ' retrieve the bytes from the original file
            Dim tempStream As New FileStream(mWorkingFilePath, FileMode.Open, FileAccess.Read)
            If tempStream Is Nothing OrElse _
                tempStream.Length < mPacketOffset + entry.StartIndex + entry.Size Then

                If tempStream IsNot Nothing Then
                    tempStream.Close()
                End If
                Return Nothing
            End If
            tempStream.Position = mPacketOffset + entry.StartIndex
            ' The packet size must fit in an Integer to be loaded in one array.
            Dim tempArr(CType(entry.Size - 1, Integer)) As Byte
            tempStream.Read(tempArr, 0, tempArr.Length)
            tempStream.Close()

            byteArr = tempArr
        End If
        Return byteArr
    End Function

    '' Writes a packet (stored on the disk) to a stream (should be a file stream). 
    '' stream.position is always advanced the entry.Size and false is returned
    '' on any failure.
    Private Function WritePacket(
        ByVal stream As IO.Stream,
        ByVal entry As CatalogEntry,
        ByVal isAutoSave As Boolean
    ) As Boolean
        ' This returns True only when exactly entry.Size bytes were appended. A missing source
        ' file appends nothing, so it fails unless the size is zero.
        Dim currentIndex As Long = stream.Position
        If isAutoSave AndAlso entry.IsLastAutoSave Then
            ' Get all of the data from the last auto-saved file
            Dim filePath As String = GetAutoSaveFilePath(entry.FileName)
            If IO.File.Exists(filePath) Then
                Dim byteArr() As Byte = IO.File.ReadAllBytes(filePath)
                stream.Write(byteArr, 0, byteArr.Length)
            End If
        ElseIf entry.HasModified Then
            Dim filePath As String = GetModifiedFilePath(entry.FileName)
            If IO.File.Exists(filePath) Then
                Dim byteArr() As Byte = IO.File.ReadAllBytes(filePath)
                stream.Write(byteArr, 0, byteArr.Length)
            End If
        Else
            ' Get all of the data from the file being replaced 
            If IO.File.Exists(mWorkingFilePath) Then
                Dim locStream As New FileStream(mWorkingFilePath, FileMode.Open, FileAccess.Read)
                If mPacketOffset + entry.StartIndex + entry.Size <= locStream.Length Then
                    locStream.Position = mPacketOffset + entry.StartIndex
                    For index As Long = 1 To entry.Size
                        stream.WriteByte(CType(locStream.ReadByte, Byte))
                    Next
                End If
                locStream.Close()
            End If
        End If

        Return (entry.Size = (stream.Position - currentIndex))
    End Function

    Private Function GetFilePath(ByVal fileName As String, ByVal isAutoSave As Boolean) As String
        If isAutoSave Then
            Return GetAutoSaveFilePath(fileName)
        Else
            Return GetModifiedFilePath(fileName)
        End If
    End Function

    '' Gets the modified folder path for a given file name.
    Private Function GetModifiedFilePath(ByVal fileName As String) As String
        Return CombineWithinFolder(Path.Combine(mTempFolder, MODIFIED_FOLDER_NAME), fileName)
    End Function

    '' Gets the last auto-saved file path for the given file name.
    Private Function GetAutoSaveFilePath(ByVal fileName As String) As String
        Return CombineWithinFolder(Path.Combine(mTempFolder, AUTOSAVE_FOLDER_NAME), fileName)
    End Function

    '' Combines a folder and a file name, making sure the result stays inside the folder.
    Private Function CombineWithinFolder(ByVal folderPath As String, ByVal fileName As String) As String
        Dim basePath As String = Path.GetFullPath(folderPath)
        Dim fullPath As String = Path.GetFullPath(Path.Combine(basePath, fileName))
        Dim prefix As String = basePath.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        If Not fullPath.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException(String.Format("The file name '{0}' does not refer to a location within the session folder.", fileName))
        End If
        Return fullPath
    End Function

    ''' <summary>
    ''' Every level except UserPassword, including None, passes the internal password. The
    ''' packet tag's scheme decides whether it is applied.
    ''' </summary>
    Private Function GetPasswordToUse() As String
        If mCatalog.ProtectionLevel = ProtectionLevelEnum.UserPassword AndAlso _
            mPassword = String.Empty Then
            Throw New Exception("Password is needed to protect the session.")

        ElseIf mCatalog.ProtectionLevel = ProtectionLevelEnum.UserPassword Then
            Return mPassword

        Else
            Return INTERNAL_PASSWORD
        End If
    End Function

    '' Called when the password is being changed.
    Private Sub OnPasswordChanged(
        ByVal oldValue As String,
        ByVal newValue As String
    )

    End Sub

    ''' <summary>
    ''' Rewrites StartIndex to match the order WritePacket appends packets. For example, sizes
    ''' 100, 40 and 250 get start indexes 0, 100 and 140.
    ''' </summary>
    Public Sub PrepareCatalogForSaving(ByVal updatedCatalog As Catalog, ByVal isAutoSave As Boolean)
        ' This runs first so removed entries take up no space in the computed offsets.
        updatedCatalog.RemoveDeletedEntries(isAutoSave)

        Dim currentIdx As Long = 0
        For Each entry As CatalogEntry In updatedCatalog.PacketList
            If isAutoSave AndAlso entry.IsLastAutoSave Then
                If IO.File.Exists(GetAutoSaveFilePath(entry.FileName)) Then
                    Dim fileInfo As New FileInfo(GetAutoSaveFilePath(entry.FileName))
                    entry.Size = fileInfo.Length
                End If
            ElseIf entry.Status = FileStatusEnum.Modified AndAlso Not entry.HasModified AndAlso Not isAutoSave Then
                ' Do not touch this file.  Its an old version from the last session being saved.
                entry.Status = FileStatusEnum.Original
            End If
            entry.StartIndex = currentIdx
            currentIdx += entry.Size
        Next
    End Sub

    ''' <summary>
    ''' Both folders must already exist. Files in the destination with the same name are
    ''' overwritten, and other destination files are left alone.
    ''' </summary>
    Private Function CopyDirectory(ByVal sourceFolder As String, ByVal destFolder As String) As Boolean
        If Not Directory.Exists(sourceFolder) OrElse _
            Not Directory.Exists(destFolder) Then
            Return False
        End If

        Try
            For Each srcFile As String In Directory.GetFiles(sourceFolder)
                Dim dstFile As String = Path.Combine(destFolder, Path.GetFileName(srcFile))
                File.Copy(srcFile, dstFile, True)
            Next
        Catch exc As Exception
            Return False
        End Try

        Return True
    End Function

    '' Handles locking the file to prevent the user from opening the aceFile in another
    '' instance of Aces and making changes to the original file.
    Private Sub OpenLockFile()
        ' The handle stays open with FileShare.None until Close. Another instance opening the
        ' same session folder gets an IOException here.
        mLockFile = File.Open(Path.Combine(mTempFolder, LOCK_FILE_NAME), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
    End Sub

#End Region

#Region "Classes"
    Public Class FileNameChangeEventArgs
        Inherits EventArgs

        Private mOriginalFileName As String
        Private mNewFileName As String

        Public Sub New(ByVal originalFileName As String, ByVal newFileName As String)
            mOriginalFileName = originalFileName
            mNewFileName = newFileName
        End Sub

        Public ReadOnly Property OriginalFileName() As String
            Get
                Return mOriginalFileName
            End Get
        End Property

        Public ReadOnly Property NewFileName() As String
            Get
                Return mNewFileName
            End Get
        End Property
    End Class
#End Region

End Class

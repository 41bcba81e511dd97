Imports System.Xml
Imports System.Text

''' <summary>
''' Describes one stored packet: its id, name, byte position and size, category and status;
''' IsLastAutoSave and HasModified live only in memory and are neither read from nor written to the
''' XML.
''' </summary>
Public Class CatalogEntry
    ''' <summary>
    ''' A fresh GUID serves as both the catalog id and the placeholder file name until the caller
    ''' sets a real name.
    ''' </summary>
    Public Sub New(typeOfFile As FileCategoryEnum)
        mCatalogID = System.Guid.NewGuid.ToString
        mFileName = mCatalogID
        mFileCategory = typeOfFile
        mStatus = FileStatusEnum.NewFile
        mIsLastAutoSave = False
        mHasModified = False
    End Sub

    ''' <summary>
    ''' Builds an entry from a packet element: id, name, start_index, size and file_category are
    ''' required and a missing one throws InvalidDataException, while an absent file_status falls
    ''' back to Original.
    ''' </summary>
    Public Sub New(myNode As XmlNode)
        Dim tempNode As XmlNode
        tempNode = myNode.SelectSingleNode("id")
        If tempNode Is Nothing Then
            Throw New System.IO.InvalidDataException("ID not found for file catalog entry.")
        Else
            Me.CatalogID = tempNode.InnerText
        End If
        tempNode = myNode.SelectSingleNode("name")
        If tempNode Is Nothing Then
            Throw New System.IO.InvalidDataException("Name not found for file catalog entry.")
        Else
            mFileName = tempNode.InnerText
        End If
        tempNode = myNode.SelectSingleNode("start_index")
        If tempNode Is Nothing Then
            Throw New System.IO.InvalidDataException("Start index not found for file catalog entry.")
        Else
            ' The text is converted implicitly to Long, so a non-numeric value throws
            ' InvalidCastException rather than InvalidDataException.
            mStartIndex = tempNode.InnerText
        End If
        tempNode = myNode.SelectSingleNode("size")
        If tempNode Is Nothing Then
            Throw New System.IO.InvalidDataException("Size not found for file catalog entry.")
        Else
            mSize = tempNode.InnerText
        End If
        tempNode = myNode.SelectSingleNode("file_category")
        If tempNode Is Nothing Then
            Throw New System.IO.InvalidDataException("File category not found for file catalog entry.")
        Else
            ' Enum.Parse accepts the integer text that WriteXML emits, for example "2", as well as
            ' member names.
            mFileCategory = System.Enum.Parse(GetType(FileCategoryEnum), tempNode.InnerText)
        End If
        tempNode = myNode.SelectSingleNode("file_status")
        If tempNode Is Nothing Then
            Me.Status = FileStatusEnum.Original
        Else
            mStatus = System.Enum.Parse(GetType(FileStatusEnum), tempNode.InnerText)
        End If
        mIsLastAutoSave = False
        mHasModified = False
    End Sub

    ''' <summary>
    ''' Copies the entry field by field; the Catalog copy constructor uses this so the copy's
    ''' entries can change without touching the source.
    ''' </summary>
    Friend Sub New(ByVal source As CatalogEntry)
        mCatalogID = source.mCatalogID
        mFileName = source.mFileName
        mFileCategory = source.mFileCategory
        mSize = source.mSize
        mStartIndex = source.mStartIndex
        mStatus = source.mStatus
        mIsLastAutoSave = source.mIsLastAutoSave
        mHasModified = source.mHasModified
    End Sub

    Public Property FileName As String
        Get
            Return mFileName
        End Get
        Set(value As String)
            mFileName = value
        End Set
    End Property

    Public Property CatalogID As String
        Get
            Return mCatalogID
        End Get
        Set(value As String)
            mCatalogID = value
        End Set
    End Property

    Public Property FileCategory As FileCategoryEnum
        Get
            Return mFileCategory
        End Get
        Set(value As FileCategoryEnum)
            mFileCategory = value
        End Set
    End Property

    Public Property StartIndex As Long
        Get
            Return mStartIndex
        End Get
        Set(value As Long)
            mStartIndex = value
        End Set
    End Property

    Public Property Size As Long
        Get
            Return mSize
        End Get
        Set(value As Long)
            mSize = value
        End Set
    End Property

    Public Property Status As FileStatusEnum
        Get
            Return mStatus
        End Get
        Set(value As FileStatusEnum)
            mStatus = value
        End Set
    End Property

    Public Property IsLastAutoSave As Boolean
        Get
            Return mIsLastAutoSave
        End Get
        Set(value As Boolean)
            mIsLastAutoSave = value
        End Set
    End Property

    Public Property HasModified As Boolean
        Get
            Return mHasModified
        End Get
        Set(value As Boolean)
            mHasModified = value
        End Set
    End Property

    ''' <summary>
    ''' Emits one packet element whose children match what the XmlNode constructor reads; the caller
    ''' must already have opened the enclosing catalog_files element.
    ''' </summary>
    Public Sub WriteXML(ByVal XmlWriter As XmlWriter)
        XmlWriter.WriteStartElement("packet")
        XmlWriter.WriteElementString("id", CatalogID)
        ' Only the file name part is kept, so a path such as dir\a.txt is stored as a.txt.
        XmlWriter.WriteElementString("name", IO.Path.GetFileName(FileName))
        XmlWriter.WriteStartElement("start_index")
        XmlWriter.WriteValue(StartIndex)
        XmlWriter.WriteEndElement()

        XmlWriter.WriteStartElement("size")
        XmlWriter.WriteValue(Size)
        XmlWriter.WriteEndElement()

        XmlWriter.WriteStartElement("file_category")
        ' Enums are written as their integer values, matching the Enum.Parse calls on the read
        ' side.
        XmlWriter.WriteValue(CInt(FileCategory))
        XmlWriter.WriteEndElement()

        XmlWriter.WriteStartElement("file_status")
        XmlWriter.WriteValue(CInt(Status))
        XmlWriter.WriteEndElement()
        XmlWriter.WriteEndElement()
    End Sub

    Private mCatalogID As String
    Private mFileName As String
    Private mFileCategory As FileCategoryEnum
    Private mSize As Long = 0
    Private mStartIndex As Long = 0
    Private mStatus As FileStatusEnum = FileStatusEnum.NewFile
    Private mIsLastAutoSave As Boolean = False
    Private mHasModified As Boolean = False
End Class 'File Entry

''' <summary>
''' Index of the packets in a container, held as a list of CatalogEntry objects and serialized as
''' UTF-8 XML behind a PacketTag header.
''' </summary>
Public Class Catalog
    Public Sub New()
        mID = System.Guid.NewGuid.ToString
        ' The catalog's own packet tag is keyed by the catalog id and is never compressed.
        mCatalogTag = New PacketTag(mID)
        mCatalogTag.CompressionScheme = CompressionSchemeEnum.NoCompression
    End Sub

    Friend Sub New(ByVal source As Catalog)
        mID = source.mID
        mSourcePath = source.mSourcePath
        mProtectionLevel = source.mProtectionLevel
        mPassword = source.mPassword
        mEntryList = New List(Of CatalogEntry)
        For Each oneEntry In source.mEntryList
            ' Each entry is cloned, so editing the copy's entries leaves the source catalog
            ' unchanged.
            mEntryList.Add(New CatalogEntry(oneEntry))
        Next
        mCatalogTag = New PacketTag(source.mCatalogTag)
    End Sub

    Public ReadOnly Property ID As String
        Get
            Return mID
        End Get
    End Property

    Public Property SourcePath() As String
        Get
            Return mSourcePath
        End Get
        Set(ByVal value As String)
            mSourcePath = value
        End Set
    End Property

    Public Property ProtectionLevel As ProtectionLevelEnum
        Get
            Return mProtectionLevel
        End Get
        Set(value As ProtectionLevelEnum)
            mProtectionLevel = value
        End Set
    End Property

    Public ReadOnly Property IsEncrypted As Boolean
        Get
            ' Only the UserPassword level counts as encrypted.
            Return (mProtectionLevel = ProtectionLevelEnum.UserPassword)
        End Get
    End Property

    Public Property Password As String
        Get
            Return mPassword
        End Get
        Set(value As String)
            mPassword = value
        End Set
    End Property


    ''' <summary>
    ''' Includes Deleted entries, unlike GetFileListByCategory, PacketCount and ContentSize.
    ''' </summary>
    Public Function GetListOfFiles() As List(Of String)
        Dim myEntries As New List(Of String)
        For Each onePacket In mEntryList
            myEntries.Add(onePacket.FileName)
        Next
        Return myEntries
    End Function

    ''' <summary>
    ''' Counts entries not marked Deleted; GetCatalogString writes this number as the count
    ''' attribute along with the same subset of entries, which lets the count check in
    ''' ParseCatalogData pass on read.
    ''' </summary>
    Public ReadOnly Property PacketCount() As Integer
        Get
            Dim count As Integer = 0

            For Each oneEntry In mEntryList
                If oneEntry.Status <> FileStatusEnum.Deleted Then
                    count += 1
                End If
            Next

            Return count
        End Get
    End Property

    Public ReadOnly Property ContentSize() As Long
        Get
            Dim totalSize As Long = 0

            For Each oneEntry In mEntryList
                If oneEntry.Status <> FileStatusEnum.Deleted Then
                    totalSize += oneEntry.Size
                End If
            Next

            Return totalSize
        End Get
    End Property

    ''' <summary>
    ''' Returns the live list, so callers that add to it bypass the duplicate check in AddEntry.
    ''' </summary>
    Public ReadOnly Property PacketList() As List(Of CatalogEntry)
        Get
            Return mEntryList
        End Get
    End Property

    Public Function GetFileListByCategory(ByVal category As FileCategoryEnum) As List(Of String)
        Dim myList As New List(Of String)
        For Each oneEntry In mEntryList
            If oneEntry.FileCategory = category Then
                If oneEntry.Status <> FileStatusEnum.Deleted Then
                    myList.Add(oneEntry.FileName)
                End If
            End If
        Next
        Return myList
    End Function

    ''' <summary>
    ''' Matches names without regard to case and returns the first hit, Deleted entries included;
    ''' returns Nothing when no entry matches.
    ''' </summary>
    Public Function GetEntry(ByVal fileName As String) As CatalogEntry
        For Each oneEntry In mEntryList
            If String.Compare(oneEntry.FileName, fileName, True) = 0 Then
                Return oneEntry
            End If
        Next
        Return Nothing
    End Function

    Public Function GetEntry(ByVal fileName As String, ByVal category As FileCategoryEnum) As CatalogEntry
        For Each oneEntry In mEntryList
            If String.Compare(oneEntry.FileName, fileName, True) = 0 AndAlso oneEntry.FileCategory = category Then
                Return oneEntry
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Rejects a name already present in any category and any status, compared without case: adding
    ''' Data.xml fails when data.xml exists, even if that entry is Deleted.
    ''' </summary>
    Public Function AddEntry(ByVal newEntry As CatalogEntry) As Boolean
        If GetEntry(newEntry.FileName) IsNot Nothing Then
            Return False
        Else
            mEntryList.Add(newEntry)
            Return True
        End If
    End Function

    Public Sub RemoveDeletedEntries(isAutoSave As Boolean)
        ' Walks backwards so that removing an item does not shift the indexes still to be visited.
        For index As Integer = mEntryList.Count - 1 To 0 Step -1
            ' Deleted entries always go; Original entries that were not modified go only on a full
            ' save. For example, an Original entry with HasModified False is dropped when
            ' isAutoSave is False and kept when it is True.
            If mEntryList(index).Status = FileStatusEnum.Deleted OrElse (mEntryList(index).Status = FileStatusEnum.Original AndAlso Not isAutoSave AndAlso Not mEntryList(index).HasModified) Then
                mEntryList.Remove(mEntryList.Item(index))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Serializes the catalog, encodes it as UTF-8 and hands it to Packet.SetData with the catalog
    ''' password; success means SetData returned a positive value.
    ''' </summary>
    Public Function SaveToDisk(ByVal filePath As String) As Boolean

        Dim xmlCat As String = GetCatalogString()
        Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(xmlCat)
        Dim myPacket As New Packet(mCatalogTag)
        Return (myPacket.SetData(data, mPassword, filePath) > 0L)
    End Function

    ''' <summary>
    ''' Marks every entry Original, including ones marked Deleted or NewFile.
    ''' </summary>
    Public Sub ResetFileStatus()
        For Each oneEntry In mEntryList
            oneEntry.Status = FileStatusEnum.Original
        Next
    End Sub

    Public Function ReadXML(stream As IO.Stream, Optional ignoreErrors As Boolean = False) As Boolean
        Dim myResult As Boolean = False
        Try
            Dim isValid As Boolean = False
            ' Both the tag header and the packet body it announces must fit in the remaining
            ' stream; for example, 10 bytes left after the tag and a PacketSize of 20 fail this
            ' test.
            If stream.Position + PacketTag.TAG_SIZE <= stream.Length Then
                mCatalogTag = New PacketTag(stream)
                If mCatalogTag IsNot Nothing AndAlso stream.Position + mCatalogTag.PacketSize <= stream.Length Then
                    isValid = True
                End If
            End If
            If Not isValid Then
                ' This early return leaves the Try directly, so a truncated stream gives False
                ' even when ignoreErrors is True.
                Return False
            End If

            'read all the data into an array and then store it in our catalog object
            Dim data(CInt(mCatalogTag.PacketSize - 1)) As Byte
            stream.Read(data, 0, data.Length)

            ' Parsing replaces mID, ProtectionLevel and the entry list in place, so a failure
            ' midway can leave the catalog partly loaded.
            myResult = ParseCatalogData(data)

        Catch ex As Exception
            myResult = False
        End Try

        'ignoreError is usefull when we have to continue even on errors
        Return If(myResult, True, ignoreErrors)
    End Function

    Public Function WriteXML(stream As IO.Stream) As Boolean
        Dim xmlCat As String = GetCatalogString()
        Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(xmlCat)

        ' PacketSize must be the UTF-8 byte count, not the character count, so that ReadXML reads
        ' exactly the body written after the tag.
        mCatalogTag.PacketSize = data.Length
        mCatalogTag.Write(stream)
        stream.Write(data, 0, data.Length)

        Return True
    End Function

    '-------------------------------------------------------
    'Private methods, structures and variables
    '-------------------------------------------------------

    Private Function ParseCatalogData(bytes() As Byte) As Boolean
        ' Any missing required element returns False; a missing count attribute or a non-numeric
        ' count throws, which the Catch also turns into False.
        Try
            'Convert to string
            Dim xmlCat As String = System.Text.Encoding.UTF8.GetString(bytes)

            Dim mySchema As New XmlDocument
            mySchema.LoadXml(xmlCat)

            'Read Main element
            Dim root As XmlNode = mySchema.SelectSingleNode("aces_catalog")
            If root Is Nothing Then
                Return False
            End If

            'Read Catalog ID
            Dim myNode As XmlNode = root.SelectSingleNode("catalog_id")
            If myNode Is Nothing Then
                Return False
            Else
                mID = myNode.InnerText
            End If

            'Read protection level
            myNode = root.SelectSingleNode("protection_level")
            If myNode Is Nothing Then
                Return False
            Else
                ' Only the protection level is stored; the password is never part of the XML.
                ProtectionLevel = System.Enum.Parse(GetType(ProtectionLevelEnum), myNode.InnerText)
            End If

            'Read count attribute from file element
            Dim fileNode As XmlNode = root.SelectSingleNode("catalog_files")
            If fileNode Is Nothing Then
                Return False
            End If
            Dim count As Integer = fileNode.Attributes("count").Value

            'Read file elements
            mEntryList.Clear()

            ' The list was cleared above, so an entry that throws leaves only those parsed before
            ' it; only packet elements become entries, and other nodes are skipped.
            For Each fileEntry As XmlNode In fileNode.ChildNodes
                If fileEntry.Name = "packet" Then
                    Dim newFile As New CatalogEntry(fileEntry)
                    PacketList.Add(newFile)
                End If
            Next

            'Validate File count
            If count <> mEntryList.Count Then
                ' A mismatch between the count attribute and the parsed entries marks the catalog
                ' invalid, catching truncated or hand-edited data.
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
        Return True 'valid file
    End Function

    ''' <summary>
    ''' Builds the XML text that ParseCatalogData reads back: aces_catalog holding catalog_id,
    ''' protection_level and catalog_files with a count attribute.
    ''' </summary>
    Private Function GetCatalogString() As String
        Dim settings As New XmlWriterSettings
        settings.Indent = True
        settings.OmitXmlDeclaration = False
        settings.NewLineOnAttributes = True

        Dim sb As New StringBuilder
        Dim catalogWriter As XmlWriter = XmlWriter.Create(sb, settings)
        catalogWriter.WriteStartElement("aces_catalog")

        catalogWriter.WriteElementString("catalog_id", ID)

        catalogWriter.WriteStartElement("protection_level")
        catalogWriter.WriteValue(CInt(ProtectionLevel))
        catalogWriter.WriteEndElement()

        catalogWriter.WriteStartElement("catalog_files")
        catalogWriter.WriteAttributeString("count", Me.PacketCount.ToString)
        For Each file As CatalogEntry In PacketList
            ' Deleted entries are skipped here, matching the PacketCount written in the count
            ' attribute.
            If file.Status <> FileStatusEnum.Deleted Then
                file.WriteXML(catalogWriter)
            End If
        Next
        catalogWriter.WriteEndElement()

        catalogWriter.WriteEndElement()
        ' Closing flushes the writer into the StringBuilder, so it must come before ToString.
        catalogWriter.Close()

        Return sb.ToString
    End Function

    Private mID As String = String.Empty
    Private mSourcePath As String = String.Empty
    Private mProtectionLevel As ProtectionLevelEnum = ProtectionLevelEnum.None
    Private mPassword As String = String.Empty
    Private mEntryList As New List(Of CatalogEntry)
    ''' <summary>
    ''' Stays Nothing until a constructor or ReadXML sets it; WriteXML and SaveToDisk depend on it.
    ''' </summary>
    Private mCatalogTag As PacketTag = Nothing

End Class 'Catalog

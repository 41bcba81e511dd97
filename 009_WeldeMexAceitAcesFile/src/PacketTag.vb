Imports System.Text
Imports System.IO

'The class responsible for maintaining the status of the content embedded in
'a packet.
Public Class PacketTag

   ''' <summary>
   ''' Sum of the field widths BuildTag writes: 8+4+4+36+16+16+4+4+4+16+16+8 = 136; any layout
   ''' change must keep this in step.
   ''' </summary>
   Public Const TAG_SIZE As Integer = 136
   ''' <summary>
   ''' Eight ASCII characters framing each tag; ParseTag rejects a buffer whose first or last eight
   ''' characters differ.
   ''' </summary>
   Public Const OPEN_TAG_INDICATOR As String = "@{TRIO@}"
   Public Const CLOSE_TAG_INDICATOR As String = "{@TRIO}@"


   ' Private variables

   Private mVersion As Integer = 1
   Private mCatalogID As String = String.Empty
   ''' <summary>
   ''' PacketSize counts the stored payload after compression and encryption, ContentSize the
   ''' original bytes.
   ''' </summary>
   Private mPacketSize As Long = 0
   Private mContentSize As Long = 0
   Private mEncryptionScheme As EncryptionSchemeEnum = EncryptionSchemeEnum.NoEncryption
   Private mCompressionScheme As CompressionSchemeEnum = CompressionSchemeEnum.Standard
   Private mCheckSumScheme As CheckSumSchemeEnum = CheckSumSchemeEnum.ThirtyTwoBitCRC
   Private mPacketChecksum As Long = 0
   Private mContentChecksum As Long = 0

   ''' <summary>
   ''' Requires TAG_SIZE bytes left in the stream; the position in the parse error message is
   ''' already past the tag.
   ''' </summary>
   Public Sub New(ByVal source As Stream)
      If (source.Position + TAG_SIZE) > source.Length Then
         Throw New InvalidDataException("Encountered end of stream when reading ACES tag at file position: " + source.Position.ToString())
      End If

      Dim buffer(TAG_SIZE - 1) As Byte

      source.Read(buffer, 0, buffer.Length)

      If Not ParseTag(buffer) Then
         Throw New InvalidDataException("Encountered invalid ACES tag at file position: " + source.Position.ToString())
      End If
   End Sub

   Public Sub New(ByVal catalogID As String)
      mCatalogID = catalogID
   End Sub

   ''' <summary>
   ''' tagBytes must be exactly TAG_SIZE long, or ParseTag fails and this throws.
   ''' </summary>
   Public Sub New(ByVal tagBytes As Byte())
      If Not ParseTag(tagBytes) Then Throw New InvalidDataException("Encountered invalid ACES tag")
   End Sub


   ''' <summary>
   ''' Copies every field so the new tag can be changed without affecting source.
   ''' </summary>
   Friend Sub New(ByVal source As PacketTag)
      Me.mVersion = source.mVersion
      Me.mCatalogID = source.mCatalogID
      Me.mPacketSize = source.PacketSize
      Me.mContentSize = source.mContentSize
      Me.mEncryptionScheme = source.mEncryptionScheme
      Me.mCompressionScheme = source.mCompressionScheme
      Me.mCheckSumScheme = source.mCheckSumScheme
      Me.mPacketChecksum = source.mPacketChecksum
      Me.mContentChecksum = source.mContentChecksum
   End Sub

   Public ReadOnly Property Version() As Integer
      Get
            Return mVersion
         End Get
   End Property

   Public Property CatalogID() As String

      Get
            Return mCatalogID
         End Get
         Set(ByVal vNewValue As String)
            mCatalogID = vNewValue
         End Set
   End Property

   Public Property PacketSize() As Long

      Get
            Return mPacketSize
         End Get
         Set(ByVal vNewValue As Long)
            mPacketSize = vNewValue
         End Set
   End Property

   Public Property ContentSize() As Long

      Get
            Return mContentSize
         End Get
         Set(ByVal vNewValue As Long)
            mContentSize = vNewValue
         End Set
   End Property

   Public Property EncryptionScheme() As EncryptionSchemeEnum
      Get
         Return mEncryptionScheme
      End Get
      Set(ByVal vNewValue As EncryptionSchemeEnum)
         mEncryptionScheme = vNewValue
      End Set
   End Property

   Public Property CompressionScheme() As CompressionSchemeEnum
      Get
         Return mCompressionScheme
      End Get
      Set(ByVal vNewValue As CompressionSchemeEnum)
         mCompressionScheme = vNewValue
      End Set
   End Property

   Public Property ChecksumScheme() As CheckSumSchemeEnum
      Get
         Return mCheckSumScheme
      End Get
      Set(ByVal vNewValue As CheckSumSchemeEnum)
         mCheckSumScheme = vNewValue
      End Set
   End Property


   Public Property PacketChecksum() As Long
      Get
         Return mPacketChecksum
      End Get
      Set(ByVal vNewValue As Long)
         mPacketChecksum = vNewValue
      End Set
   End Property

   Public Property ContentChecksum() As Long
      Get
         Return mContentChecksum
      End Get
      Set(ByVal vNewValue As Long)
         mContentChecksum = vNewValue
      End Set
   End Property


   Public Function Write(ByVal target As Stream) As Boolean
      Dim tag() As Byte = BuildTag()
      target.Write(tag, 0, tag.Length)
      Return True
   End Function


   ''' <summary>
   ''' Produces the fixed-width ASCII header: upper-case zero-padded hex numbers and a catalog ID
   ''' right-aligned to 36 characters; an ID longer than 36 widens the tag past TAG_SIZE and
   ''' ParseTag then rejects it.
   ''' </summary>
   Friend Function BuildTag() As Byte()
      Dim data As New StringBuilder
      data.Append(OPEN_TAG_INDICATOR)
      ' Version 1 gives "0001", and TAG_SIZE 136 gives "0088".
      data.Append(String.Format("{0:X4}", mVersion))
      data.Append(String.Format("{0:X4}", TAG_SIZE))
      data.Append(String.Format("{0,36}", mCatalogID))
      data.Append(String.Format("{0:X16}", mPacketSize))
      data.Append(String.Format("{0:X16}", mContentSize))
      ' Enum values become four hex digits, so RIJNDAEL (2) is written "0002".
      data.Append(String.Format("{0:X4}", CInt(mEncryptionScheme)))
      data.Append(String.Format("{0:X4}", CInt(mCompressionScheme)))
      data.Append(String.Format("{0:X4}", CInt(mCheckSumScheme)))
      data.Append(String.Format("{0:X16}", mPacketChecksum))
      data.Append(String.Format("{0:X16}", mContentChecksum))
      data.Append(CLOSE_TAG_INDICATOR)

      Return System.Text.Encoding.ASCII.GetBytes(data.ToString())
   End Function

   ''' <summary>
   ''' Reads each field at its fixed offset; any conversion exception yields False, and because
   ''' fields are assigned as they are read, a failure midway leaves earlier fields overwritten.
   ''' </summary>
   Protected Overridable Function ParseTag(ByVal content() As Byte) As Boolean
      If content.Length <> TAG_SIZE Then Return False

      Try


          Dim chars() As Char = System.Text.Encoding.ASCII.GetChars(content)
          Dim openTagIndicator As String = New String(chars, 0, 8)
         If openTagIndicator <> OPEN_TAG_INDICATOR Then Return False
         Dim versionIdentifier As String = New String(chars, 8, 4)
         mVersion = Convert.ToInt32(versionIdentifier, 16)
         ' The header-size field must read back as 136, or the tag is rejected.
         If Convert.ToInt32(New String(chars, 12, 4), 16) <> TAG_SIZE Then Return False
         ' Read back with BuildTag's padding intact: "abc" returns as 33 spaces followed by "abc".
         CatalogID = New String(chars, 16, 36)
         Dim pSize As String = New String(chars, 52, 16)
         PacketSize = Convert.ToInt64(pSize, 16)
         Dim cSize As String = New String(chars, 68, 16)
         ContentSize = Convert.ToInt64(cSize, 16)
         Dim encryptStatus As String = New String(chars, 84, 4)
         ' Enum.Parse reads the four digits as a decimal number, which matches BuildTag's hex only
         ' while enum values stay below 10; a hex letter makes it throw and the tag is rejected.
         EncryptionScheme = CType([Enum].Parse(GetType(EncryptionSchemeEnum), encryptStatus), EncryptionSchemeEnum)
         Dim compressStatus As String = New String(chars, 88, 4)
         CompressionScheme = CType([Enum].Parse(GetType(CompressionSchemeEnum), compressStatus), CompressionSchemeEnum)
         Dim checksumStatus As String = New String(chars, 92, 4)
         ChecksumScheme = CType([Enum].Parse(GetType(CheckSumSchemeEnum), checksumStatus), CheckSumSchemeEnum)
         Dim pChecksum As String = New String(chars, 96, 16)
         PacketChecksum = Convert.ToInt64(pChecksum, 16)
         Dim cChecksum As String = New String(chars, 112, 16)
         ContentChecksum = Convert.ToInt64(cChecksum, 16)
         Dim closeTagIndicator As String = New String(chars, 128, 8)
         ' The closing marker is checked last, after every field has already been assigned.
         If closeTagIndicator <> CLOSE_TAG_INDICATOR Then Return False
      Catch ex As Exception
         Return False
      End Try
      Return True
   End Function

End Class

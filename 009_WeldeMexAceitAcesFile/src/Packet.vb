Imports System.IO


''' <summary>
''' Raised by Packet when encrypting or decrypting throws; on the read path the original exception
''' is kept as the inner exception.
''' </summary>
Public Class InvalidPasswordException
   Inherits Exception

   Public Sub New(ByVal message As String)
      MyBase.New(message)
   End Sub

   Public Sub New(ByVal message As String, ByVal innerException As Exception)
      MyBase.New(message, innerException)
   End Sub
End Class

''' <summary>
''' Pairs a PacketTag header with a payload; the stored form is the 136-byte tag followed by exactly
''' PacketSize bytes of checksummed, possibly compressed and encrypted data.
''' </summary>
Public Class Packet

   ''' <summary>
   ''' Fills buffer in chunks of at most 100 bytes until it is full or Read returns 0; for a
   ''' 250-byte buffer that is reads of 100, 100 and 50, and a result below buffer.Length means the
   ''' stream ended early.
   ''' </summary>
   Public Shared Function ReadAllBytesFromStream(ByVal stream As Stream, ByVal buffer() As Byte) As Integer
      Dim bufferPos As Integer = 0
      Dim totalBytesRead As Integer = 0
      Do While (bufferPos < buffer.Length)
         Dim numRead As Integer = stream.Read(buffer, bufferPos, Math.Min(100, buffer.Length - bufferPos))
         If numRead = 0 Then Exit Do
         bufferPos += numRead
         totalBytesRead += numRead
      Loop
      Return totalBytesRead

   End Function

   ''' <summary>
   ''' When this is Nothing, ExtractData and ResetData parse the header from the front of the bytes
   ''' they receive.
   ''' </summary>
   Private mTag As PacketTag
   Public Sub New()
      mTag = Nothing
   End Sub

   Public Sub New(ByVal catalogID As String)
      Tag = New PacketTag(catalogID)
   End Sub

   Public Sub New(ByVal tag As PacketTag)
      Me.Tag = tag
   End Sub

   Public Sub New(ByVal source As Stream)
      ' Consumes TAG_SIZE bytes from the stream's current position; a short or malformed header
      ' throws InvalidDataException.
      mTag = New PacketTag(source)
   End Sub


   Public Property Tag() As PacketTag
      Get
         Return mTag
      End Get
      Set(ByVal vNewValue As PacketTag)
         mTag = vNewValue
      End Set
   End Property

   ''' <summary>
   ''' Runs the stored packet back through the write pipeline in reverse: verify packet checksum,
   ''' decrypt, decompress, verify content checksum; any failed check returns Nothing, and
   ''' ignoreErrors skips the header parse errors and both size and checksum checks but not
   ''' decryption or decompression failures.
   ''' </summary>
   Public Function ExtractData(ByVal bytes() As Byte, ByVal password As String, Optional ByVal ignoreErrors As Boolean = False) As Byte()
      ' A tag already set is used as-is, so the length check below applies only to a tag parsed
      ' here.
      If mTag Is Nothing Then
         If bytes.Length < PacketTag.TAG_SIZE Then Return Nothing
         Dim headerBytes(PacketTag.TAG_SIZE - 1) As Byte
         Array.Copy(bytes, headerBytes, headerBytes.Length)
         If Not ignoreErrors Then
            mTag = New PacketTag(headerBytes)
         Else
            Try
               mTag = New PacketTag(headerBytes)
            Catch ex As Exception
               'ignore errors
            End Try
         End If

         If Not ignoreErrors Then
            ' The buffer must be exactly tag plus payload: PacketSize 1000 requires bytes.Length
            ' of 1136.
            If mTag Is Nothing OrElse bytes.Length <> (mTag.PacketSize + PacketTag.TAG_SIZE) Then Return Nothing
         End If
      End If
      
      ' A tag left Nothing by a swallowed parse error, or a zero PacketSize, falls through to
      ' return Nothing.
      If Not Tag Is Nothing AndAlso Tag.PacketSize > 0 Then
         Dim packetData(Tag.PacketSize - 1) As Byte
         Array.Copy(bytes, PacketTag.TAG_SIZE, packetData, 0, packetData.Length)

         ' Always CRC-32 regardless of the tag's ChecksumScheme, since that enum has no other
         ' member.
         Dim sumFilter As New ChecksumFilter(CheckSumSchemeEnum.ThirtyTwoBitCRC)
         If Not ignoreErrors Then
            If sumFilter.GetChecksum(packetData) <> Tag.PacketChecksum Then Return Nothing
         End If

         Dim content As Byte() = packetData
         ' An empty password skips decryption even for an encrypted tag, passing the stored bytes
         ' on to decompression and the content checksum unchanged.
         If mTag.EncryptionScheme <> EncryptionSchemeEnum.NoEncryption AndAlso password <> String.Empty Then
            Try
               Dim cryptFilter As New EncryptionFilter(mTag.EncryptionScheme, password)
               content = cryptFilter.Decrypt(content)
            Catch ex As Exception
               ' Any decryption failure is reported as a bad password, with the cause kept as the
               ' inner exception.
               Throw New InvalidPasswordException("Invalid password.", ex)
            End Try
         End If

         If Tag.CompressionScheme = CompressionSchemeEnum.Standard Then
            ' ContentSize from the tag gives the expected decompressed length; a Nothing result
            ' ends the call even when ignoreErrors is set.
            content = CompressionFilter.Decompress(content, Tag.ContentSize)
            If content Is Nothing Then Return Nothing
         End If

         If Not ignoreErrors Then
            ' ContentChecksum covers the original uncompressed, unencrypted bytes, so this
            ' confirms the full round trip.
            If Tag.ContentChecksum <> sumFilter.GetChecksum(content) Then Return Nothing
         End If
         Return content


      End If
      Return Nothing
   End Function


   '''<summary>Writes the packet out to a file.</summary>
   ''' <param name="packetData">A byte array containing the data for the packet</param>
   ''' <param name="password">The password used to encrypt the packet data.</param>
   ''' <param name="filePath">The path to the file containing the packet</param>
   ''' <returns>The new number of bytes in the file or 0 if the operation failed.</returns>
   Public Function SetData(ByVal packetData() As Byte, ByVal password As String, ByVal filePath As String) As Long

      ' Requires mTag to be set by one of the constructors; steps run checksum of raw content,
      ' compress, encrypt, then checksum of the result, which is exactly the order ExtractData
      ' undoes.
      mTag.ContentSize = packetData.Length

      Dim sumFilter As New ChecksumFilter(mTag.ChecksumScheme)
      mTag.ContentChecksum = sumFilter.GetChecksum(packetData)

      If mTag.CompressionScheme = CompressionSchemeEnum.Standard Then
         packetData = CompressionFilter.Compress(packetData)
      End If

      If mTag.EncryptionScheme <> EncryptionSchemeEnum.NoEncryption AndAlso password <> String.Empty Then
         Try
            Dim cryptFilter As New EncryptionFilter(mTag.EncryptionScheme, password)
            packetData = cryptFilter.Encrypt(packetData)
         Catch ex As Exception
            ' Only the message survives here; the original exception is not attached.
            Throw New InvalidPasswordException(ex.Message)
         End Try
      End If

      mTag.PacketChecksum = sumFilter.GetChecksum(packetData)
      mTag.PacketSize = packetData.Length

      ' FileMode.Create truncates any existing file, so it holds just this packet; the result is
      ' TAG_SIZE plus PacketSize, e.g. 136 + 500 = 636.
      Using outFile As New System.IO.FileStream(filePath, FileMode.Create)
         mTag.Write(outFile)
         outFile.Write(packetData, 0, packetData.Length)
         Return outFile.Length
      End Using

   End Function 'SetData


   '''<summary>Rewrites the packet out to a file. The
   ''' encryption level and/or password may be changed
   '''<param name="bytes">The array of bytes representing
   '''   the packet</param>
   '''<param name="oldPassword">The existing password of the document.</param>
   '''<param name="newEncryptionScheme">The type of encryption to used for the new ciphertext</param>
   '''<param name="newPassword">The password to use to encrypt the packet</param>
   '''<param name="filePath">The path to the file containing the packet</param>
   '''<returns>The new number of bytes in the file or -1 if the operation failed.</returns>
   Public Function ResetData(ByVal bytes() As Byte, ByVal oldPassword As String, ByVal newEncryptionScheme As EncryptionSchemeEnum, ByVal newPassword As String, ByVal filePath As String) As Long
      ' Swaps encryption without decompressing, so ContentSize and ContentChecksum stay valid and
      ' only the packet checksum and size are recomputed; unlike ExtractData every check is
      ' enforced and failures return -1, though a malformed header still throws
      ' InvalidDataException from PacketTag.
      If bytes.Length < PacketTag.TAG_SIZE Then Return -1
      If mTag Is Nothing Then
         Dim headerBytes(PacketTag.TAG_SIZE - 1) As Byte
         Array.Copy(bytes, headerBytes, headerBytes.Length)
         mTag = New PacketTag(headerBytes)
      End If
      If mTag Is Nothing OrElse bytes.Length <> (mTag.PacketSize + PacketTag.TAG_SIZE) Then
         Return -1
      End If
      Dim packetData(Tag.PacketSize - 1) As Byte
      Array.Copy(bytes, PacketTag.TAG_SIZE, packetData, 0, packetData.Length)

      Dim sumFilter As New ChecksumFilter(CheckSumSchemeEnum.ThirtyTwoBitCRC)
      If sumFilter.GetChecksum(packetData) <> Tag.PacketChecksum Then
         Return -1
      End If

      Dim activeContent As Byte() = packetData

      Try
         ' An empty oldPassword leaves the stored bytes as they are before the new encryption is
         ' applied.
         If mTag.EncryptionScheme <> EncryptionSchemeEnum.NoEncryption AndAlso oldPassword <> String.Empty Then
            Dim cryptFilter As New EncryptionFilter(mTag.EncryptionScheme, oldPassword)
            activeContent = cryptFilter.Decrypt(activeContent)
         End If
         If newEncryptionScheme <> EncryptionSchemeEnum.NoEncryption AndAlso newPassword <> String.Empty Then
            Dim cryptFilter As New EncryptionFilter(newEncryptionScheme, newPassword)
            activeContent = cryptFilter.Encrypt(activeContent)
         End If
         ' Set only after both crypt steps succeed, so a failure returns -1 with the tag's scheme
         ' unchanged.
         mTag.EncryptionScheme = newEncryptionScheme
      Catch ex As Exception
         Return -1
      End Try

      mTag.PacketChecksum = sumFilter.GetChecksum(activeContent)
      mTag.PacketSize = activeContent.Length

      ' Overwrites the file with the updated tag and re-encrypted payload.
      Using outFile As New System.IO.FileStream(filePath, FileMode.Create)
         mTag.Write(outFile)
         outFile.Write(activeContent, 0, activeContent.Length)
         Return outFile.Length
      End Using
   End Function




End Class

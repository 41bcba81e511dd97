Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
Public Class EncryptionFilter


    Public Sub New(ByVal method As EncryptionSchemeEnum, ByVal password As String)
        Me.Method = method
        Me.Password = password
    End Sub

    Public Property Method As EncryptionSchemeEnum = EncryptionSchemeEnum.NoEncryption

    Public Property Password As String
        Get
            Return mPassword
        End Get
        Set(ByVal value As String)

            mPassword = value
            ' Clearing the cached key forces HashedKey to derive it again from the new password on
            ' next use.
            mHashedKey = Nothing
        End Set
    End Property

    Private ReadOnly Property HashedKey As Byte()
        Get
            If mHashedKey Is Nothing Then
                Dim hashCode() As Byte
                ' The key is derived lazily from the Md5Hash digest of the password's ASCII bytes,
                ' passed once through an ASCII string and back, and is cached until Password
                ' changes.
                hashCode = Md5Hash.ComputeHash(ASCIIEncoding.ASCII.GetBytes(Password))
                Dim hashString As String = ASCIIEncoding.ASCII.GetString(hashCode)
                mHashedKey = ASCIIEncoding.ASCII.GetBytes(hashString)
            End If
            Return mHashedKey
        End Get
    End Property

    Public Function Encrypt(ByVal source() As Byte) As Byte()
        ' An empty password or NoEncryption returns the input array unchanged, and Decrypt does
        ' the same, so both ends must agree on password and method.
        If Password = String.Empty OrElse Method = EncryptionSchemeEnum.NoEncryption Then
            Return source
        End If

        Using myAlg As SymmetricAlgorithm = GetAlgorithm()
            Dim ms As New System.IO.MemoryStream
            Dim cs As New System.Security.Cryptography.CryptoStream(ms, myAlg.CreateEncryptor, CryptoStreamMode.Write)
            cs.Write(source, 0, source.Length)
            ' FlushFinalBlock writes the padded last block before ToArray is read; without it the
            ' output would be short.
            cs.FlushFinalBlock()
            Dim result() As Byte = ms.ToArray

            cs.Close()
            Return result
        End Using
    End Function

    Public Function Decrypt(ByVal source As FileStream) As Byte()
        If source Is Nothing Then
            Return Nothing
        End If
        ' Reads the whole file from the start, whatever its current position.
        source.Position = 0
        Dim myData(source.Length - 1) As Byte
        source.Read(myData, 0, myData.Length)

        Return Decrypt(myData)
    End Function

    Public Function Decrypt(ByVal source() As Byte) As Byte()
        If Password = String.Empty OrElse Method = EncryptionSchemeEnum.NoEncryption Then
            Return source
        End If

        Using myAlg As SymmetricAlgorithm = GetAlgorithm()
            Dim ms As New System.IO.MemoryStream(source)
            Dim cs As New System.Security.Cryptography.CryptoStream(ms, myAlg.CreateDecryptor, CryptoStreamMode.Read)

            Dim size As Integer
            ' Decrypted output is never longer than its ciphertext, so the source length plus 101
            ' bytes always holds it; the result is then trimmed to the bytes read.
            Dim result(source.Length + 100) As Byte
            Try
                size = Packet.ReadAllBytesFromStream(cs, result)
            Catch ex As Exception
                ' Any read failure, such as the padding error that a wrong key usually causes, is
                ' reported as InvalidPasswordException.
                Throw New InvalidPasswordException("")
            Finally
                cs.Close()
            End Try

            If size = result.Length Then
                Return result
            Else
                Dim croppedResult(size - 1) As Byte
                Array.Copy(result, croppedResult, size)
                Return croppedResult
            End If

        End Using
    End Function

    Private Function GetAlgorithm() As SymmetricAlgorithm
        Dim myAlg As SymmetricAlgorithm = Nothing
        ' DES is used only for the DES scheme; every other method uses AES.
        If Me.Method = EncryptionSchemeEnum.DES Then
            myAlg = System.Security.Cryptography.DES.Create()
        Else
            myAlg = New System.Security.Cryptography.AesCryptoServiceProvider
        End If
        Dim keyBytes() As Byte = HashedKey
        ' DES takes an 8-byte key, so the derived key is cut to its first 8 bytes.
        If Me.Method = EncryptionSchemeEnum.DES Then ReDim Preserve keyBytes(7)
        myAlg.Key = keyBytes
        myAlg.IV = keyBytes

        Return myAlg
    End Function


    Private mPassword As String = String.Empty
    Private mHashedKey() As Byte = Nothing

End Class

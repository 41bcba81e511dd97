' Wraps a Rijndael (AES) secret key that can be generated, built from raw bytes, or read from and
' written to AESKeyValue XML. Encrypt writes a fresh random IV followed by the ciphertext. Decrypt
' expects exactly that layout, reading the IV back from the first block of the input. Every
' operation checks the internal algorithm object first, returning Nothing or 0 when it is missing.
Imports System
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Runtime.InteropServices

Namespace Cryptography
    Public Class RijndaelKey
        Inherits SymmetricKey

        '<FileFormat>
        '<AESKeyValue xmlns="http://www.aleksey.com/xmlsec/2002#AESKeyValue">
        '   <Key>(base 64 encoding of the key)</Key>
        '</AESKeyValue>
        '</FileFormat>

        Private Const XmlElement As String = "AESKeyValue"
        ''' <summary>
        ''' The namespace is the AESKeyValue element name appended to a fixed prefix, and it is used
        ''' both to write and to read the key XML.
        ''' </summary>
        Private Const Xmlns As String = "http://www.aleksey.com/xmlsec/2002#" & XmlElement
        Private mRijndaelAlgorithm As Rijndael

        Public Sub New()
            MyBase.New(System.Environment.UserName, DateTime.Now)
            Me.mRijndaelAlgorithm = New RijndaelManaged
            ' Size reads the KeySize of the newly created RijndaelManaged, so the check and the
            ' assignment below operate on that default size before a random key is generated.
            Select Case Me.Size
                Case 128, 192, 256
                Case Else
                    Throw New ArgumentOutOfRangeException("The key size must be 128, 192, or 256 bits.")
            End Select

            Me.mRijndaelAlgorithm.KeySize = Me.Size

            Me.mRijndaelAlgorithm.GenerateKey()
        End Sub

        Public Sub New(ByVal name As String, ByVal timestamp As DateTime, ByVal secretKey As Byte())
            MyBase.New(name, timestamp)
            mRijndaelAlgorithm = New RijndaelManaged
            ' Setting Key throws when the byte count is not a legal Rijndael key length.
            mRijndaelAlgorithm.Key = secretKey
        End Sub

        Public Sub New(ByVal name As String, ByVal timestamp As DateTime, ByVal xmlKeyValue As String)
            MyBase.New(name, timestamp)
            ' SymmetricKey.ToKeyBytes extracts the key from the AESKeyValue XML, the same form
            ' ToXmlString writes. If it returns Nothing, InvalidOperationException is raised.
            Dim secretKey() As Byte = SymmetricKey.ToKeyBytes(xmlKeyValue, XmlElement, Xmlns)
            If Not secretKey Is Nothing Then
                mRijndaelAlgorithm = New RijndaelManaged
                mRijndaelAlgorithm.Key = secretKey
            Else
                Throw New InvalidOperationException("Unable to extract key")
            End If
        End Sub

        Public Overrides ReadOnly Property Size() As Integer
            Get
                If Not Me.mRijndaelAlgorithm Is Nothing Then
                    ' KeySize follows the assigned key, so a 32-byte key reports 256. With no
                    ' algorithm object the getter returns 0.
                    Return Me.mRijndaelAlgorithm.KeySize
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property CanDecrypt() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property CanEncrypt() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property AlgorithmCategory() As String
            Get
                Return "Symmetric Block Cipher"
            End Get
        End Property

        Public Overrides ReadOnly Property AlgorithmName( ByVal acronym As Boolean ) As String
            Get
                Return IIf(acronym, "AES", "Advanced Encryption Standard (Rijndael)")
            End Get
        End Property

        Public Overrides Function ToXmlString() As String
            If Not Me.mRijndaelAlgorithm Is Nothing Then
                Return SymmetricKey.ToXmlString(Me.mRijndaelAlgorithm.Key, XmlElement, Xmlns)
            End If
        End Function

        Public Overrides Function Encrypt(ByVal plaintextData() As Byte) As Byte()
            If Not Me.mRijndaelAlgorithm Is Nothing Then
                ' The IV is one block long, so the default 128-bit block gives a 16-byte IV. A new
                ' random IV is drawn on each call, so encrypting the same data twice gives
                ' different output.
                Dim iv(Me.mRijndaelAlgorithm.BlockSize \ 8 - 1) As Byte
                Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
                    rng.GetBytes(iv)
                End Using
                Dim transform As ICryptoTransform = Me.mRijndaelAlgorithm.CreateEncryptor(Me.mRijndaelAlgorithm.Key, iv)
                Dim buffer As New MemoryStream
                ' The IV is written in clear before the ciphertext because Decrypt reads it back
                ' from those first bytes. With the default padding, 20 bytes of plaintext become
                ' 16 bytes of IV plus 32 of ciphertext, 48 in total.
                buffer.Write(iv, 0, iv.Length)
                Dim stream As New CryptoStream(buffer, transform, CryptoStreamMode.Write)

                stream.Write(plaintextData, 0, plaintextData.Length)
                stream.FlushFinalBlock()

                Return buffer.ToArray
            End If
        End Function

        Public Overrides Function Decrypt(ByVal encryptedData() As Byte) As Byte()
            If Not Me.mRijndaelAlgorithm Is Nothing Then
                Dim ivLength As Integer = Me.mRijndaelAlgorithm.BlockSize \ 8
                ' Input shorter than one block cannot even hold the IV.
                If encryptedData.Length < ivLength Then
                    Throw New CryptographicException("The encrypted data is too short.")
                End If
                Dim iv(ivLength - 1) As Byte
                System.Array.Copy(encryptedData, iv, ivLength)
                Dim transform As ICryptoTransform = Me.mRijndaelAlgorithm.CreateDecryptor( _
                                                        Me.mRijndaelAlgorithm.Key, _
                                                        iv)
                ' The stream covers only the bytes after the IV, so the decryptor never sees the
                ' IV as ciphertext.
                Dim buffer As New MemoryStream(encryptedData, ivLength, encryptedData.Length - ivLength)
                Dim stream As New CryptoStream(buffer, transform, CryptoStreamMode.Read)
                ' The buffer is one byte longer than the ciphertext. Padded plaintext is never
                ' longer than its ciphertext, so it always fits.
                Dim rawData(encryptedData.Length - ivLength) As Byte

                Dim bytesRead As Integer = stream.Read(rawData, 0, rawData.Length)
                ' The buffer is trimmed to what was read. In the 48-byte example, 32 bytes of
                ' ciphertext fill a 33-byte buffer, the read returns 20, and 20 bytes come back.
                ReDim Preserve rawData(bytesRead - 1)

                Return rawData
            End If
        End Function

    End Class
End Namespace

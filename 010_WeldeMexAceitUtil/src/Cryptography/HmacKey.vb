' Wraps an HMAC-SHA1 instance as a signing key. Each constructor fixes the key material once: a
' fresh random key from the library, raw bytes the caller supplies, or bytes parsed from XML.
' Every later member reads that same instance. Sign and Verify both run the caller's digest
' through the keyed HMAC, so a signature is the HMAC of a hash and not of the original data. Only
' SHA1 is accepted wherever an algorithm is passed in.
Imports System.Xml
Imports System.Security
Imports System.Security.Cryptography

Namespace Cryptography

    ''' <summary>
    ''' Specifies a HMAC-SHA1 signature.
    ''' </summary>
    Public Class HmacKey : Inherits HashKey : Implements ISigningKey

        ' --- Fields ---

        Private Const XmlElement As String = "HMACKeyValue"
        Private Const Xmlns As String = "http://www.aleksey.com/xmlsec/2002#" & XmlElement
        Private Const W3cHmacSha1 As String = "http://www.w3.org/2000/09/xmldsig#hmac-sha1"

        Private mHmacAlgorithm As HashAlgorithm

        ' --- Constructors ---

        Public Sub New()
            ' No key is given, so the parameterless HMACSHA1 generates a random one. The name
            ' comes from the current Windows user and the timestamp from the local clock.
            MyBase.New(System.Environment.UserName, Date.Now)
            mHmacAlgorithm = New HMACSHA1
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New(name, Date.Now)
            mHmacAlgorithm = New HMACSHA1
        End Sub

        Public Sub New(ByVal name As String, ByVal timestamp As Date, ByVal secretKey As Byte())
            MyBase.New(name, timestamp)
            mHmacAlgorithm = New HMACSHA1(secretKey)
        End Sub

        Public Sub New(ByVal name As String, ByVal timestamp As Date, ByVal xmlKeyValue As String)
            MyBase.New(name, timestamp)
            ' ToKeyBytes gives Nothing when it cannot extract a key. That case becomes an
            ' exception here, so no object is built without an HMAC instance.
            Dim keyBytes As Byte() = SymmetricKey.ToKeyBytes(xmlKeyValue, Me.XmlElement, Me.Xmlns)
            If keyBytes IsNot Nothing Then
                mHmacAlgorithm = New HMACSHA1(keyBytes)
            Else
                Throw New InvalidOperationException("Unable to extract key")
            End If
        End Sub

#Region " SigningKey "

        Public Overrides ReadOnly Property Id() As String Implements ISigningKey.Id
            Get
                Return MyBase.Id()
            End Get
        End Property

        Public Overrides ReadOnly Property Size() As Integer
            Get
                If mHmacAlgorithm IsNot Nothing Then
                    ' Reports the key length in bits, so a 20-byte key gives 160.
                    Return CType(mHmacAlgorithm, HMAC).Key.Length * 8
                End If
            End Get
        End Property

        Public ReadOnly Property CanSign() As Boolean Implements ISigningKey.CanSign
            Get
                ' The same secret both computes and checks HMACs, so signing is always reported as
                ' available.
                Return True
            End Get
        End Property

        Default Public Overrides ReadOnly Property AlgorithmName(ByVal acronym As Boolean) As String
            Get
                Return IIf(acronym, "HMAC", "Hashed Message Authentication Code")
            End Get
        End Property

        Public Overrides Function ToXmlString() As String
            If mHmacAlgorithm IsNot Nothing Then
                ' Passes the same element name and namespace constants that the XML constructor
                ' hands to ToKeyBytes.
                Return SymmetricKey.ToXmlString(CType(mHmacAlgorithm, HMAC).Key, Me.XmlElement, Me.Xmlns)
            End If
        End Function

        Public Function GetXmlSignatureMethod(ByVal hashAlgorithm As HashAlgorithmEnum) As String Implements ISigningKey.GetXmlSignatureMethod
            If Not hashAlgorithm = hashAlgorithm.SHA1 Then
                Throw New ArgumentException("algorithm must be SHA1")
            End If
            Return W3cHmacSha1
        End Function

        Public Function GetXmlSignatureMethod(ByVal hashAlgorithm As HashAlgorithm) As String Implements ISigningKey.GetXmlSignatureMethod
            ' The type test accepts any SHA1 subclass, not one particular implementation.
            If Not TypeOf hashAlgorithm Is SHA1 Then
                Throw New ArgumentException("algorithm must be SHA1")
            End If
            Return W3cHmacSha1
        End Function

        Public Function Sign(ByVal hashAlgorithm As HashAlgorithmEnum, ByVal hash As Byte()) As Byte() Implements ISigningKey.Sign
            If hashAlgorithm <> hashAlgorithm.SHA1 Then
                Throw New ArgumentException("hash algorithm must be SHA1")
            End If
            If mHmacAlgorithm IsNot Nothing Then
                ' The supplied digest bytes are the HMAC input, so the result is keyed over the
                ' hash rather than over the original message.
                Return mHmacAlgorithm.ComputeHash(hash)
            End If
        End Function

        Public Function Verify(ByVal hashAlgorithm As HashAlgorithmEnum, ByVal hash As Byte(), ByVal signature As Byte()) As Boolean Implements ISigningKey.Verify
            If hashAlgorithm <> hashAlgorithm.SHA1 Then
                Throw New ArgumentException("hash algorithm must be SHA1")
            End If
            If mHmacAlgorithm IsNot Nothing Then
                ' Recomputes the HMAC of the digest and counts a zero result from
                ' CompareByteArrays as a match.
                Return (util.Compare.CompareByteArrays(mHmacAlgorithm.ComputeHash(hash), signature) = 0)
            End If
        End Function

#End Region

    End Class

End Namespace

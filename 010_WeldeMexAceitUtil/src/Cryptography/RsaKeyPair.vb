Imports System.Security
Imports System.Security.Cryptography

Namespace Cryptography
''' <summary>A RSA asymmetric key pair.</summary>
''' <remarks><p>Asymmetric public key algorithms, like RSA, allow parties to exchange 
''' critical information over public (insecure) channels without requiring the pre-sharing 
''' of a secret key. Each user of an asymmetric key algorithm has both a public and a 
''' private key. A sender uses the recipient's public key to encrypt their data. This data 
''' can then be safely transmitted through public channels to the recipient. Only the 
''' intended recipient of the data has a copy of their private key and can decrypt the 
''' data. </p>
''' <p>As asymmetric algorithms are so much slower than symmetric algorithms, asymmetric 
''' algorithms are not used to encrypt the actual information/data - that is why we need 
''' the SymmetricSessionKey class. Asymmetric algorithms are most typically used to 
''' exchange a temporary session key for a symmetric algorithm.</p>
''' <p>Some asymmetric algorithms can to used to "sign" or "seal" a data message. This 
''' allows the receiver to verify the identity of the sender.</p>
''' </remarks>
Public Class RsaKeyPair : Inherits AsymmetricKeyPair : Implements ISigningKey

	''' <summary>The W3C Namespace identifier for RSA SHA-1 signature method.</summary>
	Private Const W3cRsaSha1 As String = "http://www.w3.org/2000/09/xmldsig#rsa-sha1"

	''' <summary>
	''' Holds the key material. When it is Nothing, the methods below fall through and return
	''' Nothing (or False for Verify).
	''' </summary>
	Private mRsaAlgorithm As RSACryptoServiceProvider
	''' <summary>
	''' Always True for generated keys. For imported XML it depends on whether private parameters
	''' could be exported.
	''' </summary>
	Private mHasPrivateParameters As Boolean

	' *************************************************************************** 
	' Public Interface
	' *************************************************************************** 

	' - - - - - - - - - - - - - - - - - - - - - - - 
	' Constructors
	' - - - - - - - - - - - - - - - - - - - - - - - 

	Public Sub New()
		' With no name given, the key is named after the current Windows user and stamped with the
		' construction time.
		MyBase.New(System.Environment.UserName, DateTime.Now)
		Me.InitializeRsaAlgorithm()
	End Sub
	''' <summary>
	''' The size is the key length in bits and goes straight to RSACryptoServiceProvider, which
	''' throws for sizes it does not support.
	''' </summary>
	Public Sub New(ByVal size As Integer)
		MyBase.New(System.Environment.UserName, DateTime.Now)
		Me.InitializeRsaAlgorithm(size)
	End Sub
	Public Sub New(ByVal name As String)
		MyBase.New(name, DateTime.Now)
		Me.InitializeRsaAlgorithm()
	End Sub
	Public Sub New(ByVal name As String, ByVal size As Integer)
		MyBase.New(name, DateTime.Now)
		Me.InitializeRsaAlgorithm(size)
	End Sub
	''' <summary>
	''' Accepts XML in the form ToXmlString writes. Public-only XML gives a key that can encrypt and
	''' verify but not decrypt.
	''' </summary>
	Public Sub New(ByVal name As String, ByVal timestamp As DateTime, ByVal xmlKeyValue As String)
		MyBase.New(name, timestamp)
		Me.InitializeRsaAlgorithm(xmlKeyValue)
	End Sub

	' - - - - - - - - - - - - - - - - - - - - - - - 
	' Properties
	' - - - - - - - - - - - - - - - - - - - - - - - 

	Public Overrides ReadOnly Property Id() As String Implements ISigningKey.Id
		Get
			Return MyBase.Id
		End Get
	End Property

	Public Overrides ReadOnly Property Size() As Integer
		Get
			Return Me.mRsaAlgorithm.KeySize
		End Get
	End Property

	Public Overrides ReadOnly Property CanDecrypt() As Boolean
		Get
			Return Me.mHasPrivateParameters
		End Get
	End Property

	''' <summary>
	''' Only a key with its private values can sign; a public one verifies.
	''' </summary>
	Public ReadOnly Property CanSign() As Boolean Implements ISigningKey.CanSign
		Get
			Return Me.mHasPrivateParameters
		End Get
	End Property

	Public Overrides ReadOnly Property CanEncrypt() As Boolean
		Get
			' The public parameters are always present, so encryption is always possible.
			Return True
		End Get
	End Property

	Public Overrides ReadOnly Property AlgorithmCategory() As String
		Get
			Return "Public Key Cryptosystem"
		End Get
	End Property

	Default Public Overloads Overrides ReadOnly Property AlgorithmName(ByVal acronym As Boolean) As String
		Get
			Return IIf(acronym, "RSA", "Rivest-Shamir-Adleman")
		End Get
	End Property

	''' <summary>
	''' The flag is inverted for the provider: public=True exports only modulus and exponent.
	''' Exporting private parameters from a public-only key throws.
	''' </summary>
	Public Overrides Function ToXmlString(ByVal [public] As Boolean) As String
		If mRsaAlgorithm IsNot Nothing Then Return mRsaAlgorithm.ToXmlString(Not [public])
	End Function

	Public Overrides Function Encrypt(ByVal plaintextData() As Byte) As Byte()
		' False selects PKCS#1 v1.5 padding, which limits the plaintext to the key size minus 11
		' bytes. Example: a 1024-bit key takes at most 128 - 11 = 117 bytes.
		If mRsaAlgorithm IsNot Nothing Then Return mRsaAlgorithm.Encrypt(plaintextData, False)
	End Function

	Public Overrides Function Decrypt(ByVal encryptedData() As Byte) As Byte()
		' The padding flag must match Encrypt. The private parameters are required, so check
		' CanDecrypt first.
		If mRsaAlgorithm IsNot Nothing Then Return mRsaAlgorithm.Decrypt(encryptedData, False)
	End Function


	' - - - - - - - - - - - - - - - - - - - - - - - 
	' Interface Implementation
	' - - - - - - - - - - - - - - - - - - - - - - - 

	Public Function GetXmlSignatureMethod(ByVal hashAlgorithm As HashAlgorithmEnum) As String Implements ISigningKey.GetXmlSignatureMethod
		If hashAlgorithm <> HashAlgorithmEnum.SHA1 Then Throw New ArgumentException("algorithm must be SHA1")
		Return W3cRsaSha1
	End Function

	Public Function GetXmlSignatureMethod(ByVal hashAlgorithm As HashAlgorithm) As String Implements ISigningKey.GetXmlSignatureMethod
		' TypeOf accepts any SHA1 subclass, for example SHA1Managed.
		If TypeOf hashAlgorithm IsNot SHA1 Then Throw New ArgumentException("algorithm must be SHA1")
		Return W3cRsaSha1
	End Function

	Public Function Sign(ByVal hashAlgorithm As HashAlgorithmEnum, ByVal hash() As Byte) As Byte() Implements ISigningKey.Sign
		' Only SHA1 gets past this check.
		If (hashAlgorithm <> HashAlgorithmEnum.SHA1) OrElse (hashAlgorithm = HashAlgorithmEnum.MD5) Then Throw New ArgumentException("algorithm must be MD5 or SHA1")
		If mRsaAlgorithm IsNot Nothing Then
			' The enum member name is mapped by CryptoConfig, so it must match a CryptoConfig name
			' such as "SHA1". The hash must be that algorithm's digest: 20 bytes for SHA1.
			Dim algorithmOID As String = CryptoConfig.MapNameToOID(hashAlgorithm.ToString())
			Return mRsaAlgorithm.SignHash(hash, algorithmOID)
		End If
	End Function

	Public Function Verify(ByVal hashAlgorithm As HashAlgorithmEnum, ByVal hash() As Byte, ByVal signature() As Byte) As Boolean Implements ISigningKey.Verify
		If (hashAlgorithm <> HashAlgorithmEnum.SHA1) OrElse (hashAlgorithm = HashAlgorithmEnum.MD5) Then Throw New ArgumentException("algorithm must be MD5 or SHA1")
		If mRsaAlgorithm IsNot Nothing Then
			Dim algorithmOID As String = CryptoConfig.MapNameToOID(hashAlgorithm.ToString())
			Return mRsaAlgorithm.VerifyHash(hash, algorithmOID, signature)
		End If
	End Function

	' *************************************************************************** 
	' Support Functions
	' *************************************************************************** 
	Private Sub InitializeRsaAlgorithm()
		Me.mRsaAlgorithm = New RSACryptoServiceProvider
		Me.mHasPrivateParameters = True
	End Sub
	Private Sub InitializeRsaAlgorithm(ByVal keySize As Integer)
		Me.mRsaAlgorithm = New RSACryptoServiceProvider(keySize)
		Me.mHasPrivateParameters = True
	End Sub
	Private Sub InitializeRsaAlgorithm(ByVal xmlString As String)
		Me.mRsaAlgorithm = New RSACryptoServiceProvider
		' Malformed XML throws here, outside the Try, so construction fails.
		Me.mRsaAlgorithm.FromXmlString(xmlString)
		Try
			' If we can extract the private key material, then we have all of the 
			' private key parameters... this is a pretty lame, observational 
			' way to determine if we've got a full key-pair or if all we have 
			' is a public key.
			Me.mRsaAlgorithm.ExportParameters(True)
			Me.mHasPrivateParameters = True
		Catch ex As Exception
			' Any export failure is taken to mean the key is public only.
			Me.mHasPrivateParameters = False
		End Try
	End Sub

End Class ' RsaKeyPair
End Namespace

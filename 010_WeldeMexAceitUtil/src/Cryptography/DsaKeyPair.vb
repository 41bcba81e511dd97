' Wraps a DSACryptoServiceProvider as a named, timestamped key pair that signs and verifies SHA-1
' hashes. Each constructor passes a name and timestamp to the base class, then creates the
' provider with fresh keys or from an XML key string, and records whether private parameters are
' present. CanSign reports that flag. Sign, Verify and both GetXmlSignatureMethod overloads accept
' SHA-1 only and throw ArgumentException for any other algorithm. ToXmlString exports the key with
' or without its private half.
#Region " Imports "

Imports System.Security

#End Region

Namespace Cryptography
  ''' <summary>
  ''' Wraps a Digitial Signature Algorithm (DSA) <see cref="System.Security.Cryptography.DSACryptoServiceProvider">Cryptography Service Provider</see> 
  ''' object for signture validation.
  ''' </summary>
  Partial Public Class DsaKeyPair
    Inherits AsymmetricKeyPair
    Implements ISigningKey

#Region " Constructors "

    ''' <summary>
    ''' Default public constructor.
    ''' </summary>
    Public Sub New()
      ' Keys made without a name are labelled with the current Windows user name and stamped with
      ' the current time.
      MyBase.New(System.Environment.UserName, Date.Now)

      Me.mDsaAlgorithm = New System.Security.Cryptography.DSACryptoServiceProvider()
      ' A freshly generated provider holds both halves of the key, so this key can sign.
      Me.mHasPrivateParameters = True
    End Sub

    ''' <summary>
    ''' New keys
    ''' </summary>
    ''' <param name="Size"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Size As Integer)
      MyBase.New(System.Environment.UserName, Date.Now)

      ' The provider checks Size against its legal DSA key sizes and throws if that size is not
      ' allowed.
      Me.mDsaAlgorithm = New System.Security.Cryptography.DSACryptoServiceProvider(Size)
      Me.mHasPrivateParameters = True
    End Sub

    Public Sub New(ByVal Name As String)
      MyBase.New(Name, Date.Now)

      Me.mDsaAlgorithm = New System.Security.Cryptography.DSACryptoServiceProvider()
      Me.mHasPrivateParameters = True
    End Sub

    ''' <summary>
    ''' New Keys
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <param name="Size"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Name As String, ByVal Size As Integer)
      MyBase.New(Name, Date.Now)

      Me.mDsaAlgorithm = New System.Security.Cryptography.DSACryptoServiceProvider(Size)
      Me.mHasPrivateParameters = True
    End Sub

    ''' <summary>
    ''' Constructor for loading from XML.
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <param name="Timestamp"></param>
    ''' <param name="XmlKeyValue"></param>
    Public Sub New(ByVal Name As String, ByVal Timestamp As Date, ByVal XmlKeyValue As String)
      MyBase.New(Name, Timestamp)

      Me.mDsaAlgorithm = New System.Security.Cryptography.DSACryptoServiceProvider()
      ' Loads either a public-only key or a full key pair, depending on what the XML contains.
      Me.mDsaAlgorithm.FromXmlString(XmlKeyValue)

      ' PublicOnly is true when the XML has no private parameter, so CanSign becomes False; for
      ' example, XML exported with ToXmlString(True) gives a key that can only verify.
      Me.mHasPrivateParameters = Not Me.mDsaAlgorithm.PublicOnly
    End Sub

#End Region

#Region " Accessors "

    ''' <summary>
    ''' Overridden only to attach the ISigningKey.Id implementation; the value is the base class Id
    ''' unchanged.
    ''' </summary>
    Public Overrides ReadOnly Property Id() As String Implements ISigningKey.Id
      Get
        Return MyBase.Id
      End Get
    End Property

    ''' <summary>
    ''' Gets the size of the key.
    ''' </summary>
    Public Overrides ReadOnly Property Size() As Integer
      Get
        ' Reads the key size in bits from the provider, so a key loaded from XML reports the size
        ' of the key in that XML.
        Return Me.mDsaAlgorithm.KeySize
      End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Exports the XML representation of the key.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToXmlString(ByVal [Public] As Boolean) As String
      If Me.mDsaAlgorithm IsNot Nothing Then
        ' The provider's argument means "include private parameters", hence the negation:
        ' ToXmlString(True) returns only the public key, and ToXmlString(False) returns the full
        ' pair.
        Return Me.mDsaAlgorithm.ToXmlString(Not [Public])
      End If
    End Function

#End Region

#Region " ISigningKey Members "

    ''' <summary>
    ''' If this is a private key, this is true.
    ''' </summary>
    Public ReadOnly Property CanSign() As Boolean Implements ISigningKey.CanSign
      Get
        Return Me.mHasPrivateParameters
      End Get
    End Property

    Public ReadOnly Overrides Property AlgorithmCategory() As String
      Get
        Return "Digital Sigtature Standard"
      End Get
    End Property

    Public Overrides ReadOnly Property AlgorithmName(ByVal Acronym As Boolean) As String
      Get
        Return IIf(Acronym, "DSA", "Digital Signature Algorithm")
      End Get
    End Property

    Public Function GetXmlSignatureMethod(ByVal HashAlgorithm As HashAlgorithmEnum) As String Implements ISigningKey.GetXmlSignatureMethod
      Select Case HashAlgorithm
        ' Only SHA-1 maps to a signature method URI; every other enum value falls through to the
        ' exception.
        Case HashAlgorithmEnum.SHA1
          Return W3cDsaSha1

        Case Else
          Throw New ArgumentException("algorithm must be SHA1")
      End Select
    End Function

    Public Function GetXmlSignatureMethod(ByVal HashAlgorithm As System.Security.Cryptography.HashAlgorithm) As String Implements ISigningKey.GetXmlSignatureMethod
      ' TypeOf matches any class derived from SHA1, such as SHA1Managed or
      ' SHA1CryptoServiceProvider.
      If Not TypeOf HashAlgorithm Is System.Security.Cryptography.SHA1 Then
        Throw New ArgumentException("algorithm must be SHA1")
      End If

      Return W3cDsaSha1
    End Function

    Public Function Sign(ByVal HashAlgorithm As HashAlgorithmEnum, ByVal Hash() As Byte) As Byte() Implements ISigningKey.Sign
      ' Hash must already be a 20-byte SHA-1 digest; CreateSignature signs it as given and does
      ' not hash it again.
      If HashAlgorithm <> HashAlgorithmEnum.SHA1 Then
        Throw New ArgumentException("hash algorithm must be SHA1")
      End If

      If Me.mDsaAlgorithm IsNot Nothing Then
        ' Signing needs the private parameters; with a public-only key the provider throws here.
        Return Me.mDsaAlgorithm.CreateSignature(Hash)

      End If
    End Function

    Public Function Verify(ByVal HashAlgorithm As HashAlgorithmEnum, ByVal Hash() As Byte, ByVal Signature() As Byte) As Boolean Implements ISigningKey.Verify
      If HashAlgorithm <> HashAlgorithmEnum.SHA1 Then
        Throw New ArgumentException("hash algorithm must be SHA1")
      End If

      If Me.mDsaAlgorithm IsNot Nothing Then
        ' Verification needs only the public key, so keys loaded from public-only XML can still
        ' check signatures.
        Return Me.mDsaAlgorithm.VerifySignature(Hash, Signature)
      End If
    End Function


#End Region

  End Class
End Namespace

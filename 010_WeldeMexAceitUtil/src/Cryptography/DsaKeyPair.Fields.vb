Namespace Cryptography
  ''' <summary>
  ''' The state of a DSA key pair: the provider holding the key, and whether its private values
  ''' are present, so that it can sign.
  ''' </summary>
  Partial Public Class DsaKeyPair

    Private Const W3cDsaSha1 As String = "http://www.w3.org/2000/09/xmldsig#dsa-sha1"

    Private mDsaAlgorithm As System.Security.Cryptography.DSACryptoServiceProvider
    Private mHasPrivateParameters As Boolean

  End Class
End Namespace

Namespace Cryptography
  ''' <summary>
  ''' DsaKeyPair implements this and accepts only SHA1, so callers must not assume other hash
  ''' algorithms work.
  ''' </summary>
  Public Interface ISigningKey
#Region " Properties "

    ReadOnly Property Id() As String

    ReadOnly Property CanSign() As Boolean

#End Region

#Region " Methods "

    ''' <summary>
    ''' Given a hash algorithm, returns the XML Security URI for the key and hash algorithm.
    ''' </summary>
    ''' <param name="HashAlgorithm"></param>
    ''' <returns></returns>
    Function GetXmlSignatureMethod(ByVal HashAlgorithm As HashAlgorithmEnum) As String

    ''' <summary>
    ''' This overload lets callers pass the hash object they actually used.
    ''' </summary>
    Function GetXmlSignatureMethod(ByVal HashAlgorithm As System.Security.Cryptography.HashAlgorithm) As String

    ''' <summary>
    ''' Create a digital signature for the hash value.
    ''' </summary>
    ''' <param name="Hash"></param>
    ''' <returns></returns>
    Function Sign(ByVal HashAlgorithm As HashAlgorithmEnum, ByVal Hash() As Byte) As Byte()

    Function Verify(ByVal HashAlgorithm As HashAlgorithmEnum, ByVal Hash() As Byte, ByVal Signature() As Byte) As Boolean

#End Region

  End Interface
End Namespace

Namespace Cryptography
  ''' <summary>
  ''' Represents various one-way encryption used for integrity checks.
  ''' </summary>
  Public Enum HashAlgorithmEnum
    ''' <summary>
    ''' DsaKeyPair accepts only SHA1; it throws for every other member.
    ''' </summary>
    MD5
    SHA1
    SHA256
    SHA384
    SHA512
    HMACSHA1
    MACTripleDES
  End Enum
End Namespace

''' <summary>
''' Chooses the cipher applied to packet data, stored in the tag as a number.
''' </summary>
Public Enum EncryptionSchemeEnum
   NoEncryption = 0
   DES
   RIJNDAEL 'AES
End Enum

Imports System.Security.Cryptography

Friend Class Md5Hash

   ''' <summary>
   ''' Returns the 16-byte MD5 digest of block, disposing the hasher afterwards.
   ''' </summary>
   Shared Function ComputeHash(ByVal block() As Byte) As Byte()

      Using md5 As MD5 = MD5.Create()
         Return md5.ComputeHash(block)
      End Using
   End Function

End Class

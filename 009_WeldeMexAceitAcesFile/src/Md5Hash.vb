Imports System.Runtime.InteropServices
Imports System.Security.Cryptography

Friend Class Md5Hash

   Private Declare Function CryptAcquireContext Lib "advapi32" Alias "CryptAcquireContextA" _
      (ByRef phProv As IntPtr, ByVal pszContainer As String, ByVal pszProvider As String, ByVal dwProvType As Integer, _
      ByVal dwFlags As Integer) As Integer

   Private Declare Function CryptCreateHash Lib "advapi32" _
      (ByVal hProv As IntPtr, ByVal algid As Integer, ByVal hKey As Integer, ByVal dwFlags As Integer, ByRef phHash As IntPtr) As Integer

   Private Declare Function CryptDestroyHash Lib "advapi32" (ByVal hHash As IntPtr) As Integer

   Private Declare Function CryptGetHashParam Lib "advapi32" _
      (ByVal hHash As IntPtr, ByVal dwParam As Integer, ByRef pbData As Byte, ByRef pdwDataLen As Integer, ByVal dwFlags As Integer) As Integer

   Private Declare Function CryptHashData Lib "advapi32" _
      (ByVal hHash As IntPtr, ByRef pbData As Byte, ByVal dwDataLen As Integer, ByVal dwFlags As Integer) As Integer

   Private Declare Function CryptReleaseContext Lib "advapi32" (ByVal hProv As IntPtr, ByVal dwFlags As Integer) As Integer

   Private Const ALG_TYPE_ANY As Integer = 0
   Private Const ALG_CLASS_HASH As Integer = 32768
   Private Const ALG_SID_MD5 As Integer = 3
   Private Const CALG_MD5 As Integer = 32771
   Private Const PROV_RSA_FULL As Integer = 1
   Private Const CRYPT_VERIFYCONTEXT As Integer = -268435456
   Private Const MS_DEFAULT_PROVIDER As String = "Microsoft Base Cryptographic Provider v1.0"
   Private Const HP_HASHVAL As Integer = 2
   Private Const HP_HASHSIZE As Integer = 4

   Shared Function ComputeHash(ByVal block() As Byte) As Byte()

      Dim hProv As IntPtr
      If CryptAcquireContext(hProv, Nothing, MS_DEFAULT_PROVIDER, PROV_RSA_FULL, CRYPT_VERIFYCONTEXT) = 0 Then
         Throw New CryptographicException(String.Format("Failed to obtain access to CryptoAPI, system error {0}", Err.LastDllError))
      End If
         Try

            Dim hHash As IntPtr
            If CryptCreateHash(hProv, CALG_MD5, 0, 0, hHash) = 0 Then
               Throw New CryptographicException(String.Format("Failed to create CryptoAPI Hash object, system error {0}", Err.LastDllError))
            End If
               Try
                  If CryptHashData(hHash, block(0), UBound(block) - LBound(block) + 1, 0) = 0 Then
                     Throw New CryptographicException(String.Format("Failed to hash data block, system error {0}", Err.LastDllError))
                  End If
                  'get hash size
                  Dim hashSize As Integer = 4
                  Dim hashSizeBytes(hashSize - 1) As Byte
                  If CryptGetHashParam(hHash, HP_HASHSIZE, hashSizeBytes(0), hashSize, 0) = 0 Then
                     Throw New CryptographicException(String.Format("Failed to obtain hash value length {0}", Err.LastDllError))
                  End If
                  'convert from little-endian to big-endian
                  hashSize = 0
                  For i As Integer = hashSizeBytes.Length - 1 To 0 Step -1
                     hashSize <<= 8
                     hashSize = hashSize Or hashSizeBytes(i)
                  Next

                  'Get hash value 
                  Dim hashValue(hashSize - 1) As Byte
                  If CryptGetHashParam(hHash, HP_HASHVAL, hashValue(0), hashSize, 0) = 0 Then
                     Throw New CryptographicException(String.Format("Failed to obtain hash value {0}", Err.LastDllError))
                  End If

                  Return hashValue
               Finally
                  CryptDestroyHash(hHash)
               End Try
         Finally
            CryptReleaseContext(hProv, 0)
         End Try
   End Function

End Class

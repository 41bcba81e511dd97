#Region " Imports "

Imports System.Runtime.InteropServices

#End Region

Namespace Cryptography
  ''' <summary>
  ''' A symmetric key which uses a password based key derivation function.
  ''' </summary>
  <System.Runtime.InteropServices.Guid("2487BB3A-AE0B-4D2F-A0BF-8D543B4D3876")> _
  <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Interface IPasswordKey

#Region " Properties "

    ''' <summary>
    ''' The password.
    ''' </summary>
    Property Password() As String

#End Region

  End Interface
End Namespace

#Region " Imports "

Imports System.Runtime.InteropServices

#End Region

Namespace Cryptography
  ''' <summary>
  ''' Shared interface for encryption/digital signature keys.
  ''' </summary>
  <System.Runtime.InteropServices.Guid("9B45483D-C7E8-4817-A274-130C2A262121")> _
  <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Interface IKeyBase

#Region " Properties "

    ''' <summary>
    ''' Common name or label. Must not be Empty when inserted in a <see cref="WeldeMex.Aceit.Util.KeyRingDb">Keyring Database</see>.
    ''' </summary>
    Property Name() As String

    ''' <summary>
    ''' When key is imported from the acdb file adds import date to name for uniqueness.
    ''' </summary>
    ReadOnly Property Timestamp() As Date

    ''' <summary>
    ''' Gets the basic algorithm categoy name.
    ''' </summary>
    ReadOnly Property AlgorithmCategory() As String

    ''' <summary>
    ''' Gets the size of the key.
    ''' </summary>
    ReadOnly Property Size() As Integer

    ''' <summary>
    ''' Can be used to encrypt data.
    ''' </summary>
    ReadOnly Property CanEncrypt() As Boolean

#End Region

#Region " Methods "

    ''' <summary>
    ''' Exports the XML representation of the key.
    ''' </summary>
    ''' <returns></returns>
    ''' <param name="Public">Specifying Public only exports public values for key pairs.</param>
    Function ToXmlString(ByVal [Public] As Boolean) As String

    ''' <summary>
    ''' Encrypts the input plaintext data string.
    ''' </summary>
    ''' <param name="plaintextData"></param>
    ''' <returns></returns>
    Function Encrypt(ByVal PlaintextData() As Byte) As Byte()

    ''' <summary>
    ''' Decrypts the input encrypted data string into plaintext.
    ''' </summary>
    ''' <param name="EncryptedData"></param>
    ''' <returns></returns>
    Function Decrypt(ByVal EncryptedData() As Byte) As Byte()

#End Region

  End Interface
End Namespace

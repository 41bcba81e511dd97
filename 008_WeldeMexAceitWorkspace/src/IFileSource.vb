' Adds file-specific members to ISourceBase on a COM dual interface: a path and full name,
' archived and encrypted states as TriState, encryption and decryption keys, and a data status
' reported as DataStatusEnum. It also adds CommitAs, ImportFile and ExportFile. It declares the
' base members again, with the methods marked Shadows, so this interface lists the whole source
' contract itself. TriState lets the archived and encrypted flags be reported as undetermined as
' well as true or false.
Imports System.Runtime.InteropServices

Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Cryptography
Imports WeldeMex.Aceit.Util.Broadcasting

<Guid("2A5EABE5-3288-498A-A199-0AD46BCE7EDC"), ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IFileSource
    Inherits ISourceBase

    ReadOnly Property Type() As SourceTypeEnum
    ReadOnly Property Name() As String
    ReadOnly Property Parent() As SourceBase
    ReadOnly Property Children() As SourceCollection
    ReadOnly Property Timestamp() As Date
    ReadOnly Property Owner() As Integer
    ReadOnly Property Path() As String
    ReadOnly Property FullName() As String
    ReadOnly Property IsArchived() As TriState
    ReadOnly Property IsEncrypted() As TriState
    Property IsModified() As Boolean
    Property EncryptionKey() As KeyBase
    Property DecryptionKey() As KeyBase

    Function GetDataStatus() As DataStatusEnum
    Function GetBytes() As Byte()
    Shadows Sub SetBytes(ByVal Bytes() As Byte)
    Function GetText(ByVal Encoding As TextEncodingEnum) As String
    Shadows Sub SetText(ByVal Data As String, ByVal Encoding As TextEncodingEnum)
    Shadows Sub Commit(ByVal Force As Boolean)
    Shadows Function Copy() As SourceBase
    Shadows Sub Revert()
    Shadows Function AddListener(ByVal Listener As IBroadcastListener, ByVal Type As BroadcastTypeFlags) As Integer
    Shadows Sub RemoveListener(ByVal Listener As IBroadcastListener, ByVal Type As BroadcastTypeFlags)
    Shadows Sub Dispose()

    Sub CommitAs(ByVal FullName As String)

    Sub ImportFile(ByVal FullName As String)
    Sub ExportFile(ByVal FullName As String)

End Interface

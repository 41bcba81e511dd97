' Base contract for sources. It covers type, name, parent and children, a timestamp, an owner and
' a modified flag. Content is read and written as raw bytes or as text in a given encoding, and
' changes are committed, reverted or copied. Listeners are added and removed per
' BroadcastTypeFlags value, AddListener returns an Integer, and Dispose is declared here directly.
Imports System.Runtime.InteropServices

Imports WeldeMex.Aceit.Util.Broadcasting

<Guid("4FFB6D4B-5E9E-4251-A84B-A017D7164513"), ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface ISourceBase
    ReadOnly Property Type() As SourceTypeEnum
    ReadOnly Property Name() As String
    ReadOnly Property Parent() As SourceBase
    ReadOnly Property Children() As SourceCollection
    ReadOnly Property Timestamp() As Date
    ReadOnly Property Owner() As Integer
    Property IsModified() As Boolean

    Function GetBytes() As Byte()
    Sub SetBytes(ByVal Bytes() As Byte)

    Function GetText(ByVal Encoding As TextEncodingEnum) As String
    Sub SetText(ByVal Text As String, ByVal Encoding As TextEncodingEnum)

    Sub Commit(ByVal Force As Boolean)
    Sub Revert()
    Function Copy() As SourceBase

    Function AddListener(ByVal Listener As IBroadcastListener, ByVal type As BroadcastTypeFlags) As Integer
    Sub RemoveListener(ByVal Listener As IBroadcastListener, ByVal type As BroadcastTypeFlags)
    Sub Dispose()
End Interface

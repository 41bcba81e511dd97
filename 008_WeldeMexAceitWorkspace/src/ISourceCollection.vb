' Extends ICollection with indexed access, removal by item or index, clearing, index lookup and
' lookup by name. Count is declared again with Shadows, and SourceCollection implements both with
' one property.
Imports System.Runtime.InteropServices

<Guid("B8753280-8936-4FEA-84AA-7A236A0B18B1"), ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface ISourceCollection
    Inherits ICollection

    Shadows ReadOnly Property Count() As Integer
    Default ReadOnly Property Item(ByVal Index As Integer) As SourceBase
    Sub Remove(ByVal Source As SourceBase)
    Sub RemoveAt(ByVal Index As Integer)
    Sub Clear()
    Function IndexOf(ByVal Source As SourceBase) As Integer
    Function Find(ByVal Name As String) As SourceBase
End Interface

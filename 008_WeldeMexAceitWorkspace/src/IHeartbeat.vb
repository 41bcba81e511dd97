' Broadcast listener contract that adds Register, which receives an integer id such as the one
' Packager.RegisterHeartbeat assigns.
Imports System.Runtime.InteropServices

Imports WeldeMex.Aceit.Util.Broadcasting

<Guid("2C1CCD2E-BDC9-4FEB-812C-DFB852ECCDC4"), ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IHeartbeat
    Inherits IBroadcastListener

    Sub Register(ByVal Id As Integer)
End Interface

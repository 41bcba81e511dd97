' Declares a COM-visible dual interface for an indexed collection of OutlayRates. It extends
' ICollection with Add, Remove, RemoveAt, Clear and IndexOf, so implementers must also supply the
' inherited CopyTo, SyncRoot, IsSynchronized and enumerator members. The fixed Guid sets its COM
' identity.
Option Explicit On
Option Strict On

Namespace Inflation
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.Guid("31AA9996-E292-47ad-A959-B1CB5F6D0374")> _
<System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
Public Interface IOutlayRatesCollection
	Inherits System.Collections.ICollection
	ReadOnly Property Count() As Integer
	Default ReadOnly Property Item(ByVal Index As Integer) As OutlayRates
	Function Add(ByVal Rates As OutlayRates) As Integer
	Function Remove(ByVal Rates As OutlayRates) As Integer
	Function RemoveAt(ByVal Index As Integer) As OutlayRates
	Sub Clear()
	Function IndexOf(ByVal Rates As OutlayRates) As Integer
End Interface

End Namespace

' Declares the COM-visible set of four inflation conversion methods.
Namespace Inflation
<System.Runtime.InteropServices.ComVisible(True)> _
Public Enum InflationMethodEnum
	ByToBy
	ByToTy
	TyToBy
	TyToTy
End Enum
End Namespace

' Exposes phase codes as a StringCollection, which CerBase writes space-delimited.
Imports System.Collections.Specialized

Namespace Wbs
Public Interface IPhaseCodes
	ReadOnly Property Values() As StringCollection
End Interface
End Namespace

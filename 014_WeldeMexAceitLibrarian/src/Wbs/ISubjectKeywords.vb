' Exposes subject keywords as a StringCollection, which CerBase writes space-delimited.
Imports System.Collections.Specialized

Namespace Wbs
Public Interface ISubjectKeywords
	ReadOnly Property Values() As StringCollection
End Interface
End Namespace

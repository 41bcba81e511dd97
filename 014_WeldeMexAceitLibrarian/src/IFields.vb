' Reads and writes string field values keyed by FieldIdEnum; Values gathers them all.
Imports System.Collections.Generic

Public Interface IFields

	Default Property Value(FieldId As FieldIdEnum) As String

	ReadOnly Property Values() As ICollection

End Interface

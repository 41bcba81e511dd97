' Holds an inflation table's name as one settable string value.
Namespace Inflation

Public Interface IInflationTableName

	Property Value() As String

End Interface

End Namespace

''' <summary>
''' Wraps a description as one settable string value.
''' </summary>
Public Interface IDescription

	Property Value() As String

End Interface

''' <summary>
''' Holds a unique identifier as one settable string value.
''' </summary>
Public Interface IUniqueIdentifier


	Property Value() As String

End Interface

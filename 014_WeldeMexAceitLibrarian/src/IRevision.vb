''' <summary>
''' Holds a revision timestamp as one settable DateTime value.
''' </summary>
Public Interface IRevision

	Property Value() As System.DateTime

End Interface

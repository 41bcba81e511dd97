''' <exclude />
Public Interface IDefinitionKeyword

	''' <summary>
	''' Holds the keyword text as one settable string.
	''' </summary>
	Property Value() As String

End Interface

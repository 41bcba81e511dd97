Imports WeldeMex.Aceit.Util.Exceptions

Namespace Forms.Wizard

	'Exception class representing an error if Next/Finish/Last button is clicked when there
	'are invalid data on the current card. Use the appropriate constructor to specify
	'the severity.
	Public Class WizardCardLeavingException
		Inherits UserException

		''' <summary>
		''' Severity defaults to Warning when it is not given.
		''' </summary>
		Public Sub New(ByVal message As String)
			MyBase.New(message, ErrorSeverityEnum.Warning)
		End Sub

		Public Sub New(ByVal message As String, ByVal severity As ErrorSeverityEnum)
			MyBase.New(message, severity)
		End Sub

	End Class

End Namespace

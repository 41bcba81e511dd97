' Stand-in for the outside Aceit licenser library (WeldeMex.Aceit.Licenser), which can't be had.
' It answers as a licence server that can't be reached: no licence string validates, and no
' licence group is ever granted. Nothing in it can turn the answer to yes.
Namespace WeldeMex.Aceit.Licenser

	Public Enum LicenseGroupEnum
		None
		Aceel
		Ednet
		Enterprise
		Talnevio
		Analyst
	End Enum

	''' <summary>What the host application tells the licenser: where agreements and licences are kept.</summary>
	Public Interface IEnvironment
		Function GetLicenseAgreementPath() As String
		Function GetLicensesRegistryKey(user As Boolean, writable As Boolean) As Microsoft.Win32.RegistryKey
	End Interface

	Public Class LicenserException
		Inherits Exception
		Public Sub New(message As String)
			MyBase.New(message)
		End Sub
	End Class

	Public Class License
		Private Const Unreachable As String = "Cannot connect to the license server. No license is available."

		Public Shared Property Environment As IEnvironment

		''' <summary>Validates a licence string with the licence server; it can't be reached, so this always throws.</summary>
		Public Sub New(licenseString As String, isUser As Boolean)
			Throw New LicenserException(Unreachable)
		End Sub

		''' <summary>
		''' Finds a licence of one of the groups. None is granted: silently this gives Nothing,
		''' otherwise the refusal is raised for the caller to show.
		''' </summary>
		Public Shared Function Validate(isSilent As Boolean, groups As LicenseGroupEnum()) As License
			If Not isSilent Then Throw New LicenserException(Unreachable)
			Return Nothing
		End Function

		Public ReadOnly Property Serial As String
		Public ReadOnly Property Group As LicenseGroupEnum

		Public Sub DisplayAgreement()
			Throw New LicenserException(Unreachable)
		End Sub
	End Class

End Namespace

' Reads and writes legacy options stored as values under a per-version database-options key in
' HKLM, exposed as shared properties on a class that cannot be instantiated. Only
' UseSharedDatabase is backed by the registry; any other option reads as Nothing and ignores
' writes. The one-argument overload uses the assembly version.
Namespace Legacy
	Public Class Options

#Region "Constructors and finalizers"
		Private Sub New()
		End Sub
#End Region

#Region "Properties and methods"

		''' <summary>
		''' Gets or sets an option value.
		''' </summary>
		Public Shared Property OptionValue(ByVal [option] As OptionEnum) As Object
			Get
				Return OptionValue([option], Runtime.GetAssemblyVersion)
			End Get
			Set(ByVal value As Object)
				OptionValue([option], Runtime.GetAssemblyVersion) = value
			End Set
		End Property

		''' <summary>
		''' Gets or sets an option value.
		''' </summary>
		Public Shared Property OptionValue(ByVal [option] As OptionEnum, ByVal aceitVersion As String) As Object
			Get
				Dim result As Object = Nothing
				Select Case [option]
					Case OptionEnum.UseSharedDatabase
						' The key is opened read-only for the getter and writable for the setter,
						' and Using disposes it after the single value access.
						Using key As Microsoft.Win32.RegistryKey = Util.Environment.Registry.OpenSubKey(My.Computer.Registry.LocalMachine, Util.Environment.Registry.GetDatabaseOptionsPath(aceitVersion), False)
							result = key.GetValue(CUSTOM_DB_SHARED_VALUE_NAME)
						End Using
				End Select
				Return result
			End Get
			Set(ByVal value As Object)
				Select Case [option]
					Case OptionEnum.UseSharedDatabase
						Using key As Microsoft.Win32.RegistryKey = Util.Environment.Registry.OpenSubKey(My.Computer.Registry.LocalMachine, Util.Environment.Registry.GetDatabaseOptionsPath(aceitVersion), True)
							key.SetValue(CUSTOM_DB_SHARED_VALUE_NAME, value)
						End Using
				End Select
			End Set
		End Property

#Region "Supporting classes, functions and methods"

		Private Shared ReadOnly CUSTOM_DB_SHARED_VALUE_NAME As String = "CustomDataBaseShared"

#End Region

#End Region

	End Class
End Namespace

' Keeps application-wide settings as shared properties whose values live in named collections
' chosen at run time, so that separate applications or libraries in one process can hold separate
' values under the same property names. Each property getter and setter passes its own method to
' GetProperty or SetProperty. GetName turns that method into a key such as Application.Title, and
' Data picks the collection from a given caller's namespace, the assembly set through
' SharedAssembly, or the entry method's namespace. A key missing from a collection falls back to
' the shared Defaults collection and then to the getter's default. The shared constructor also
' registers the licensing environment.
Option Compare Text
Imports Aceit = WeldeMex.Aceit.Util.Environment.Application
Imports WeldeMex.Aceit.Licenser

Namespace Environment
	Public Class Application

		Private Sub New()
			'nop
		End Sub

		''' <summary>
		''' Runs once before the type's shared members are first used, so the licensing code has its
		''' environment before any license is read.
		''' </summary>
		Shared Sub New()
			License.Environment = New LicenserEnvironment
		End Sub

		''' <summary>
		''' Receives a line from DataCollection.SetValue for every stored setting.
		''' </summary>
		Public Shared Log As New Log(Log.ModeEnum.Debug)

		Private Class LicenserEnvironment
			Implements WeldeMex.Aceit.Licenser.IEnvironment
			Public Function GetLicenseAgreementPath() As String Implements WeldeMex.Aceit.Licenser.IEnvironment.GetLicenseAgreementPath
				Return FileLocations.Path(FileLocationEnum.LicenseAgreements)
			End Function
			''' <summary>
			''' Opens the license key under the current-user or local-machine hive according to
			''' user, for reading or writing; any exception gives Nothing.
			''' </summary>
			Public Function GetLicensesRegistryKey(user As Boolean, writable As Boolean) As Microsoft.Win32.RegistryKey Implements WeldeMex.Aceit.Licenser.IEnvironment.GetLicensesRegistryKey
				Try
					If user Then
						Return Registry.OpenSubKey(My.Computer.Registry.CurrentUser, Registry.GetLicensePath, writable)
					Else
						Return Registry.OpenSubKey(My.Computer.Registry.LocalMachine, Registry.GetLicensePath, writable)
					End If
				Catch ex As Exception
					Return Nothing
				End Try
			End Function
		End Class

#Region "Shared Properties"
		''' <summary>
		''' A named bag of values; every other collection falls back to the single Defaults
		''' instance, which has no fallback of its own.
		''' </summary>
		Private Class DataCollection
			Public Shared ReadOnly Defaults As New DataCollection(Nothing)
			Private mName As String = Nothing
			Private mValues As New Dictionary(Of String, Object)
			''' <summary>
			''' An empty or null key names the collection Defaults; the name is used only in log
			''' lines.
			''' </summary>
			Public Sub New(key As String)
				If key <> String.Empty Then
					mName = key
				Else
					mName = "Defaults"
				End If
			End Sub
			''' <summary>
			''' A stored value of type T is returned; a stored value of another type gives Nothing,
			''' without trying Defaults or [default]; a missing key goes to Defaults, which returns
			''' [default] if it lacks the key too.
			''' </summary>
			<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
			Public Function GetValue(Of T)(key As String, ByVal [default] As T) As T
				If mValues.ContainsKey(key) Then
					Dim o As Object = mValues(key)
					If TypeOf (o) Is T Then
						Return DirectCast(o, T)
					End If
				ElseIf DataCollection.Defaults IsNot Me Then
					Return DataCollection.Defaults.GetValue(key, [default])
				Else
					Return [default]
				End If
				Return Nothing
			End Function
			''' <summary>
			''' Overwrites any earlier value and logs the collection name, key and value.
			''' </summary>
			<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
			Public Sub SetValue(Of T)(key As String, value As T)
				mValues(key) = value
				If Log IsNot Nothing Then Log.Append("Set {2}.{0} = '{1}'", key, value, mName)
			End Sub
		End Class
		''' <summary>
		''' Collections by the key Data chooses, created on first use and then reused.
		''' </summary>
		Private Shared sInstanceData As New Dictionary(Of String, DataCollection)()
		Private Shared sSharedAssembly As Reflection.Assembly
		''' <summary>
		''' When set, and no caller is given, every lookup uses the collection keyed by this
		''' assembly's full name instead of one found from the entry method.
		''' </summary>
		Public Shared Property SharedAssembly As Reflection.Assembly
			Get
				Return sSharedAssembly
			End Get
			Set(value As Reflection.Assembly)
				sSharedAssembly = value
			End Set
		End Property

		''' <summary>
		''' Setting a license also copies its group into LicenseGroup; setting Nothing leaves
		''' LicenseGroup as it was.
		''' </summary>
		Public Shared Property ActiveLicense As License
			Get
				' The key comes from this getter's own method, get_ActiveLicense, which GetName
				' turns into Application.ActiveLicense, the same key the setter's
				' set_ActiveLicense gives, so getter and setter share one entry.
				Return GetProperty(Of License)(Reflection.MethodBase.GetCurrentMethod, Nothing)
			End Get
			Set(value As License)
				SetProperty(Of License)(Reflection.MethodBase.GetCurrentMethod, value)
				If value IsNot Nothing Then
					LicenseGroup = value.Group
				End If
			End Set
		End Property

		Public Shared Property LicenseGroup As LicenseGroupEnum
			Get
				Return GetProperty(Of LicenseGroupEnum)(Reflection.MethodBase.GetCurrentMethod, LicenseGroupEnum.None)
			End Get
			Set(value As LicenseGroupEnum)
				SetProperty(Of LicenseGroupEnum)(Reflection.MethodBase.GetCurrentMethod, value)
			End Set
		End Property

		Public Shared Property Use64BitResources As Boolean
			Get
				Return GetProperty(Of Boolean)(Reflection.MethodBase.GetCurrentMethod, False)
			End Get
			Set(value As Boolean)
				SetProperty(Of Boolean)(Reflection.MethodBase.GetCurrentMethod, value)
			End Set
		End Property
	
		Public Shared Property AceitVersion As String
			Get
				' The default is computed from the assembly version on every read, even when a
				' value is stored.
				Return GetProperty(Of String)(Reflection.MethodBase.GetCurrentMethod, Runtime.GetAssemblyVersion)
			End Get
			Set(value As String)
				SetProperty(Of String)(Reflection.MethodBase.GetCurrentMethod, value)
			End Set
		End Property
		Public Shared Property Build As String
			Get
				Return GetProperty(Of String)(Reflection.MethodBase.GetCurrentMethod, String.Empty)
			End Get
			Set(value As String)
				SetProperty(Of String)(Reflection.MethodBase.GetCurrentMethod, value)
			End Set
		End Property
		Public Shared Property ReleaseDate As Date
			Get
				Return GetProperty(Of Date)(Reflection.MethodBase.GetCurrentMethod, Runtime.GetAssemblyDate)
			End Get
			Set(value As Date)
				SetProperty(Of Date)(Reflection.MethodBase.GetCurrentMethod, value)
			End Set
		End Property
		Public Shared Property Currency As String
			Get
				Return GetProperty(Of String)(Reflection.MethodBase.GetCurrentMethod, "$")
			End Get
			Set(value As String)
				SetProperty(Of String)(Reflection.MethodBase.GetCurrentMethod, value)
			End Set
		End Property
		Public Shared Property Title As String
			Get
				Return GetProperty(Of String)(Reflection.MethodBase.GetCurrentMethod, "ACEIT")
			End Get

			Set(value As String)
				SetProperty(Of String)(Reflection.MethodBase.GetCurrentMethod, value)
			End Set
		End Property
		Public Shared Property Description As String
			Get
				Return GetProperty(Of String)(Reflection.MethodBase.GetCurrentMethod, String.Empty)
			End Get

			Set(value As String)
				SetProperty(Of String)(Reflection.MethodBase.GetCurrentMethod, value)
			End Set
		End Property
		Public Shared ReadOnly Property Options As Settings.OptionsCollection
			Get
				' Created on the first read from the settings at SettingsPath and then stored, so
				' later reads that use the same collection share one instance.
				Dim value As Settings.OptionsCollection = GetProperty(Of Settings.OptionsCollection)(Reflection.MethodBase.GetCurrentMethod, Nothing)
				If value Is Nothing Then
					value = New Settings.OptionsCollection(SettingsPath)
					SetProperty(Of Settings.OptionsCollection)(Reflection.MethodBase.GetCurrentMethod, value)
				End If
				Return value
			End Get
		End Property
		Public Shared Property SmallIcon As System.Drawing.Icon
			Get
				Return GetProperty(Of System.Drawing.Icon)(Reflection.MethodBase.GetCurrentMethod, Nothing)
			End Get
			Set(value As System.Drawing.Icon)
				SetProperty(Of System.Drawing.Icon)(Reflection.MethodBase.GetCurrentMethod, value)
			End Set
		End Property
		Public Shared Property LargeIcon As System.Drawing.Icon
			Get
				Return GetProperty(Of System.Drawing.Icon)(Reflection.MethodBase.GetCurrentMethod, Nothing)
			End Get
			Set(value As System.Drawing.Icon)
				SetProperty(Of System.Drawing.Icon)(Reflection.MethodBase.GetCurrentMethod, value)
			End Set
		End Property
		Public Shared ReadOnly Property Copyright As String
			Get
				Return String.Format("Copyright © 1992-{0:yyyy}, WeldeMex, Inc. Unpublished-rights reserved under the copyright laws of the United States.", ReleaseDate)
			End Get
		End Property
		Public Shared ReadOnly Property SettingsPath As String
			Get
				' Built from Title, so changing Title moves the settings location.
				Return Files.JoinNameAndPath(FileLocations.Path(FileLocationEnum.UserSettings), Title)
			End Get
		End Property
		Public Shared Property AddInHost As String
			Get
				Return GetProperty(Of String)(Reflection.MethodBase.GetCurrentMethod, String.Empty)
			End Get
			Set(value As String)
				SetProperty(Of String)(Reflection.MethodBase.GetCurrentMethod, value)
			End Set
		End Property
		Public Shared ReadOnly Property SettingsPath(aceitVersion As String) As String
			Get
				' Same as SettingsPath, but for the user-settings folder of the given version.
				Return Files.JoinNameAndPath(FileLocations.Path(FileLocationEnum.UserSettings, aceitVersion), Title)
			End Get
		End Property
#End Region

#Region "Versions"
		''' <summary>
		''' The optional caller selects the collection by its declaring type's namespace; without it
		''' Data works out the collection itself.
		''' </summary>
		<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
		Public Shared Function GetProperty(Of T)(owner As Reflection.MethodBase, ByVal [default] As T, Optional caller As Reflection.MethodBase = Nothing) As T
			Return Data(caller).GetValue(GetName(owner), [default])
		End Function
		<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
		Public Shared Sub SetProperty(Of T)(owner As Reflection.MethodBase, value As T, Optional caller As Reflection.MethodBase = Nothing)
			Data(caller).SetValue(GetName(owner), value)
		End Sub
		''' <summary>
		''' With title T, version V and build B this gives "T V (Build B)"; with no build it gives
		''' "T V", and with no version just the title.
		''' </summary>
		Public Shared Function GetVersionedTitle() As String
			If AceitVersion <> String.Empty AndAlso Build <> String.Empty Then
				Return String.Format("{0} {1} (Build {2})", Title, AceitVersion, Build)
			ElseIf AceitVersion <> String.Empty Then
				Return String.Format("{0} {1}", Title, AceitVersion)
			Else
				Return Title
			End If
		End Function
#End Region

		''' <summary>
		''' Copies a source file into a user location and never replaces a non-empty existing file,
		''' though an empty one is overwritten. Returns the target path when the source exists or
		''' when only the target exists, and Nothing otherwise or on any exception.
		''' </summary>
		Public Shared Function InstallUserFile(targetLocation As FileLocationEnum, targetName As String, sourceLocation As FileLocationEnum, sourceName As String) As String
			Try
				Dim documents As String = FileLocations.Path(targetLocation)
				Dim targetPath As String = System.IO.Path.Combine(documents, targetName)
				Dim sourcePath As String = System.IO.Path.Combine(FileLocations.Path(sourceLocation), sourceName)
				If System.IO.File.Exists(sourcePath) AndAlso documents <> String.Empty Then
					' The folder is created first so that the copy does not fail on a missing
					' directory.
					If Not System.IO.Directory.Exists(documents) Then System.IO.Directory.CreateDirectory(documents)
					Dim target As New System.IO.FileInfo(targetPath)
					If target.Exists AndAlso target.Length = 0 Then
						'we should allow empty files to be overwritten, but otherwise never overwrite customer files
						System.IO.File.Copy(sourcePath, targetPath, True)
					ElseIf Not target.Exists Then
						System.IO.File.Copy(sourcePath, targetPath, False)
					End If
					Return targetPath
				ElseIf System.IO.File.Exists(targetPath) Then
					Return targetPath
				Else
					Return Nothing
				End If
			Catch ex As Exception
			End Try
		End Function

		''' <summary>
		''' Strips a four-character get_ or set_ prefix (matched without regard to case under Option
		''' Compare Text) and puts the declaring type's simple name in front, so set_Title in
		''' Application gives Application.Title; a null method gives Nothing.
		''' </summary>
		<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
		Private Shared Function GetName(method As Reflection.MethodBase) As String
			If method IsNot Nothing Then
				Dim key As String = method.Name
				If key Like "?et_*" Then key = key.Substring(4)
				Return method.DeclaringType.Name & "." & key
			End If
		End Function

		<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
		Private Shared Function Data(caller As Reflection.MethodBase, Optional traceLog As Log = Nothing) As DataCollection
			'used to access data across assemblies in a hierarchial way...
			'applications package all of their code in an assembly named after the application
			'while libraries that have wide scope package themselves these ways:
			'* Aceit.Util.* - all fall under the authority of ACEIT
			'* Aceit.Investigations.* - all fall under the authority of Investigations
			'* Aceit.Cers.* - shared cer code is shared under the authority of CERs
			'Application assemblies need all of their code to use Talnevio.Aceit.Utils.Environment.Application as their application instance
			'Otherwise, each library should name its own assembly with its package name including all sub-packages: Cers.* for Cers code
			Dim key As String = Nothing
			' Picks the key in priority order: the caller's namespace, then the shared assembly's
			' full name, then the assembly family of the entry method's namespace, trying
			' GetEntryMethod with False before True.
			If caller IsNot Nothing Then
				key = caller.DeclaringType.Namespace
			ElseIf sSharedAssembly IsNot Nothing Then
				key = sSharedAssembly.FullName
			Else
				Dim method As Reflection.MethodBase = Runtime.GetEntryMethod(False, traceLog)
				If method IsNot Nothing AndAlso method.DeclaringType IsNot Nothing Then
					If traceLog IsNot Nothing Then traceLog.Append("EntryMethod = '{0}'", method.ToString)
					key = Runtime.GetAssemblyFamily(method.DeclaringType.Namespace, False)
				Else
					method = Runtime.GetEntryMethod(True, traceLog)
					If method IsNot Nothing AndAlso method.DeclaringType IsNot Nothing Then
						If traceLog IsNot Nothing Then traceLog.Append("EntryMethod = '{0}'", method.ToString)
						key = Runtime.GetAssemblyFamily(method.DeclaringType.Namespace, True)
					End If
				End If
			End If
			' With no key the Defaults collection is used; a key seen for the first time gets an
			' empty collection, whose lookups still fall through to Defaults.
			If key Is Nothing OrElse sInstanceData Is Nothing Then
				Return DataCollection.Defaults
			ElseIf sInstanceData.ContainsKey(key) Then
				Return sInstanceData(key)
			Else
				Dim value As New DataCollection(key)
				sInstanceData.Add(key, value)
				Return value
			End If
		End Function

	End Class

End Namespace

Option Compare Text

Imports System.IO
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Cryptography
Imports WeldeMex.Aceit.Util.Environment
Imports WeldeMex.Aceit.Workspace

''' <summary>
''' The Librarian: opens the system, user and custom shared libraries through a
''' <see cref="Workspace.Packager">Packager</see> and hands them out as the top of the library
''' hierarchy. The paths default to the installed Libraries, UserLibraries and CustomSharedDb locations.
''' </summary>
<Guid("9B1E3C55-6A0B-4F1C-8F0D-2C8E5B7D4A11"), ComVisible(True)>
Public Class AceitLibrarian
	Implements IAceitLibrarian, ILibrariesProvider

	Private mPackager As Packager
	Private mSystemLibrariesPath As String
	Private mUserLibrariesPath As String
	Private mCustomSharedPath As String
	Private mLibraries As LibraryCollection

	' The public key that signed system data verifies against. It is not part of this project, so no
	' signature verifies unless a key is handed in here (as the tests do with their own key pair).
	Friend Shared sSignatureVerificationKey As ISigningKey

	''' <summary>The key that <see cref="Inflation.Appropriation.IsSigned">signed data</see> is verified with.</summary>
	Public Shared ReadOnly Property SignatureVerificationKey As ISigningKey
		Get
			Return sSignatureVerificationKey
		End Get
	End Property

	Public Sub New()
	End Sub

	Public Sub New(packager As Packager)
		Initialize(packager)
	End Sub

	Public ReadOnly Property Packager As Packager Implements IAceitLibrarian.Packager
		Get
			Return mPackager
		End Get
	End Property

	Public Property SystemLibrariesPath As String Implements IAceitLibrarian.SystemLibrariesPath
		Get
			If mSystemLibrariesPath Is Nothing Then mSystemLibrariesPath = FileLocations.Path(FileLocationEnum.Libraries)
			Return mSystemLibrariesPath
		End Get
		Set(value As String)
			mSystemLibrariesPath = value
			mLibraries = Nothing
		End Set
	End Property

	Public Property UserLibrariesPath As String Implements IAceitLibrarian.UserLibrariesPath
		Get
			If mUserLibrariesPath Is Nothing Then mUserLibrariesPath = FileLocations.Path(FileLocationEnum.UserLibraries)
			Return mUserLibrariesPath
		End Get
		Set(value As String)
			mUserLibrariesPath = value
			mLibraries = Nothing
		End Set
	End Property

	Public Property CustomSharedPath As String Implements IAceitLibrarian.CustomSharedPath
		Get
			If mCustomSharedPath Is Nothing Then mCustomSharedPath = FileLocations.Path(FileLocationEnum.CustomSharedDb)
			Return mCustomSharedPath
		End Get
		Set(value As String)
			mCustomSharedPath = value
			mLibraries = Nothing
		End Set
	End Property

	''' <summary>
	''' The root libraries: the system libraries folder (IsSystem), then the user and the custom
	''' shared folders. Folders that do not exist are left out. Opened on first use.
	''' </summary>
	Public ReadOnly Property Libraries As LibraryCollection Implements ILibrariesProvider.Libraries
		Get
			If mLibraries Is Nothing Then
				If mPackager Is Nothing Then Throw New InvalidOperationException("The librarian has not been initialized with a packager.")
				mLibraries = New LibraryCollection()
				AddRootLibrary(SystemLibrariesPath, True)
				AddRootLibrary(UserLibrariesPath, False)
				AddRootLibrary(CustomSharedPath, False)
			End If
			Return mLibraries
		End Get
	End Property

	Public Sub Initialize(packager As Packager) Implements IAceitLibrarian.Initialize
		mPackager = packager
		mLibraries = Nothing
	End Sub

	''' <summary>True when the source lies in the system libraries folder.</summary>
	Public Function IsSystemSource(source As SourceBase) As Boolean Implements IAceitLibrarian.IsSystemSource
		If source Is Nothing OrElse source.FullName Is Nothing OrElse String.IsNullOrEmpty(SystemLibrariesPath) Then Return False
		Dim root As String = Path.GetFullPath(SystemLibrariesPath).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
		Dim fullName As String = Path.GetFullPath(source.FullName)
		Return (fullName & Path.DirectorySeparatorChar).StartsWith(root)
	End Function

	Public Function GetDefinitions(librariesProvider As ILibrariesProvider, toDepth As Integer, searchAncestors As Boolean) As DefinitionCollection Implements IAceitLibrarian.GetDefinitions
		Return New DefinitionCollection(librariesProvider, toDepth, searchAncestors)
	End Function

	Private Sub AddRootLibrary(folder As String, isSystem As Boolean)
		If Not String.IsNullOrEmpty(folder) AndAlso Directory.Exists(folder) Then
			For Each library As Library In mLibraries
				If library.Source IsNot Nothing AndAlso String.Compare(library.Source.FullName, folder, True) = 0 Then Return
			Next
			mLibraries.Add(New Library(mPackager.Open(folder, SourceTypeEnum.Folder), isSystem, Me))
		End If
	End Sub

End Class

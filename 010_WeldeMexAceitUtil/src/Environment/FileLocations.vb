' Resolves each FileLocationEnum value to a folder path or URL for a given version string. The
' shared constructor fills two lookups keyed by location: a default built from a keystone root
' name plus a subfolder, and the registry value name for that location. Path calls the
' three-argument Keystone getter, which asks Registry.GetFileLocation first. It falls back to the
' default only when the requested version equals the running assembly version. The Keystone
' setters write back through Registry.SetFileLocation, and GetQualifiedFileName uses Path to look
' for a file across several locations.
Option Compare Text

Namespace Environment
Public Class FileLocations

    ''' <summary>
    ''' Shared by every call; the Path and Keystone getters each indent on entry and unindent before
    ''' returning, so a Path call shows its nested Keystone trace one level deeper.
    ''' </summary>
    Public Shared Log As WeldeMex.Aceit.Util.Log = New WeldeMex.Aceit.Util.Log(WeldeMex.Aceit.Util.Log.ModeEnum.None)

#Region "Default File Locations"

    Private Sub New()
        'Cannot create an instance. Use the Shared methods.
    End Sub

    ''' <summary>
    ''' Default text per location, a keystone root name with an optional subfolder suffix, turned
    ''' into a KeystonePath only by DefaultFileLocation; four locations hold Nothing here.
    ''' </summary>
    Private Shared mDefaultFileLocations As New Dictionary(Of FileLocationEnum, String)

    ''' <summary>
    ''' Registry value name per location; these names do not follow the enum names (Sessions reads
    ''' UserDataPath, AppRoot reads ExecutablePath). Both dictionaries are indexed without a check,
    ''' so a location missing from either throws KeyNotFoundException.
    ''' </summary>
    Private Shared mFileLocationKeyName As New Dictionary(Of FileLocationEnum, String)

    ''' <summary>
    ''' Runs once, before the first use of any shared member. Dictionary.Add rejects a repeated key,
    ''' so listing a location twice makes type initialization fail and the whole class unusable; the
    ''' two lists below cover the same 24 locations.
    ''' </summary>
    Shared Sub New()

        'Application Keystone Paths
        '--------------------------
        mDefaultFileLocations.Add(FileLocationEnum.AppRoot, KeystonePath.GetKeystoneName(KeystoneEnum.AppRoot))
        ' Subfolders are appended with a literal backslash, so Help defaults to the AppRoot
        ' keystone name followed by \Help.
        mDefaultFileLocations.Add(FileLocationEnum.Help, KeystonePath.GetKeystoneName(KeystoneEnum.AppRoot) & "\Help")
        mDefaultFileLocations.Add(FileLocationEnum.Images, KeystonePath.GetKeystoneName(KeystoneEnum.AppRoot) & "\Images")
        mDefaultFileLocations.Add(FileLocationEnum.Examples, KeystonePath.GetKeystoneName(KeystoneEnum.AppRoot) & "\Examples")
        mDefaultFileLocations.Add(FileLocationEnum.PlugIns, KeystonePath.GetKeystoneName(KeystoneEnum.AppRoot) & "\PlugIns")
        mDefaultFileLocations.Add(FileLocationEnum.LicenseAgreements, KeystonePath.GetKeystoneName(KeystoneEnum.AppRoot) & "\Licenses")
        ' SystemDictionary shares the bare AppRoot keystone name with AppRoot, as CustomDictionary
        ' does with AppDataRoot, so these defaults point at the root folder itself.
        mDefaultFileLocations.Add(FileLocationEnum.SystemDictionary, KeystonePath.GetKeystoneName(KeystoneEnum.AppRoot))

        'Application Data Keystone Paths
        '-------------------------------
        mDefaultFileLocations.Add(FileLocationEnum.Database, KeystonePath.GetKeystoneName(KeystoneEnum.AppFilesRoot) & "\DB")
        mDefaultFileLocations.Add(FileLocationEnum.Template, KeystonePath.GetKeystoneName(KeystoneEnum.AppFilesRoot) & "\Templates")
        mDefaultFileLocations.Add(FileLocationEnum.Libraries, KeystonePath.GetKeystoneName(KeystoneEnum.AppFilesRoot) & "\Libraries")

        'Application Settings Keystone Paths
        '-----------------------------------
        mDefaultFileLocations.Add(FileLocationEnum.CustomDictionary, KeystonePath.GetKeystoneName(KeystoneEnum.AppDataRoot))
        mDefaultFileLocations.Add(FileLocationEnum.UserSettings, KeystonePath.GetKeystoneName(KeystoneEnum.AppDataRoot) & "\Settings")
        mDefaultFileLocations.Add(FileLocationEnum.WriteFile, KeystonePath.GetKeystoneName(KeystoneEnum.AppDataRoot) & "\Databases")

        'User Data Keystone Paths
        '------------------------
        mDefaultFileLocations.Add(FileLocationEnum.Sessions, KeystonePath.GetKeystoneName(KeystoneEnum.UserDataRoot) & "\Sessions")
        ' Custom and UserLibraries default to the same UserDataRoot\Libraries folder; their
        ' separate registry names, CustomLocalDatabasePath and UserLibraryPath, let a registry
        ' value move one without the other.
        mDefaultFileLocations.Add(FileLocationEnum.Custom, KeystonePath.GetKeystoneName(KeystoneEnum.UserDataRoot) & "\Libraries")

        'User Data Keystone Paths
        '------------------------
        mDefaultFileLocations.Add(FileLocationEnum.UserLibraries, KeystonePath.GetKeystoneName(KeystoneEnum.UserDataRoot) & "\Libraries")
        mDefaultFileLocations.Add(FileLocationEnum.UserTemplates, KeystonePath.GetKeystoneName(KeystoneEnum.UserDataRoot) & "\Templates")
        mDefaultFileLocations.Add(FileLocationEnum.AcdbDatapath, KeystonePath.GetKeystoneName(KeystoneEnum.UserDataRoot) & "\ACDB Data")
        mDefaultFileLocations.Add(FileLocationEnum.UserQueries, KeystonePath.GetKeystoneName(KeystoneEnum.UserDataRoot) & "\Queries")

        'Common Files Keystone Paths
        '---------------------------
        mDefaultFileLocations.Add(FileLocationEnum.CommonRoot, KeystonePath.GetKeystoneName(KeystoneEnum.CommonProgramFiles) & "\Talnevio Shared")

        'Missing Default Values [Can Only be Set in the Registry]
        '--------------------------------------------------------
        mDefaultFileLocations.Add(FileLocationEnum.CustomSharedDb, Nothing)
        mDefaultFileLocations.Add(FileLocationEnum.Office, Nothing)

        'Web Site Locations
        '------------------
        mDefaultFileLocations.Add(FileLocationEnum.SupportUrl, Nothing)
        ' CustomSharedDb, Office, SupportUrl and UpdatesUrl have no default; without a registry value,
        ' DefaultFileLocation passes Nothing to KeystonePath.
        mDefaultFileLocations.Add(FileLocationEnum.UpdatesUrl, Nothing)

        'File Location Key Names
        '-----------------------
        mFileLocationKeyName.Add(FileLocationEnum.AcdbDatapath, "ACDBDataPath")
        mFileLocationKeyName.Add(FileLocationEnum.AppRoot, "ExecutablePath")
        mFileLocationKeyName.Add(FileLocationEnum.Custom, "CustomLocalDatabasePath")
        mFileLocationKeyName.Add(FileLocationEnum.CustomSharedDb, "CustomSharedDatabasePath")
        mFileLocationKeyName.Add(FileLocationEnum.CustomDictionary, "CustomDictionaryPath")
        mFileLocationKeyName.Add(FileLocationEnum.Database, "SystemDatabasePath")
        mFileLocationKeyName.Add(FileLocationEnum.Help, "HelpPath")
        mFileLocationKeyName.Add(FileLocationEnum.Images, "ImagesPath")
        mFileLocationKeyName.Add(FileLocationEnum.Sessions, "UserDataPath")
        mFileLocationKeyName.Add(FileLocationEnum.SystemDictionary, "SystemDictionaryPath")
        mFileLocationKeyName.Add(FileLocationEnum.UserSettings, "AppSettingsPath")
        mFileLocationKeyName.Add(FileLocationEnum.WriteFile, "CustomWriteFilesPath")
        mFileLocationKeyName.Add(FileLocationEnum.Template, "SystemTemplatePath")
        mFileLocationKeyName.Add(FileLocationEnum.LicenseAgreements, "LicenseAgreementsPath")
        mFileLocationKeyName.Add(FileLocationEnum.UserTemplates, "UserTemplatePath")
        mFileLocationKeyName.Add(FileLocationEnum.Examples, "SystemExamplesPath")
        mFileLocationKeyName.Add(FileLocationEnum.Libraries, "SystemLibraryPath")
        mFileLocationKeyName.Add(FileLocationEnum.PlugIns, "PlugInPath")
        mFileLocationKeyName.Add(FileLocationEnum.UserLibraries, "UserLibraryPath")
        mFileLocationKeyName.Add(FileLocationEnum.UserQueries, "UserQueriesPath")
        mFileLocationKeyName.Add(FileLocationEnum.SupportUrl, "SupportUrl")
        mFileLocationKeyName.Add(FileLocationEnum.UpdatesUrl, "UpdatesUrl")
        mFileLocationKeyName.Add(FileLocationEnum.CommonRoot, "CommonPath")
        mFileLocationKeyName.Add(FileLocationEnum.Office, "OfficePath")

    End Sub

#End Region


#Region "GetQualifiedFileName"
    ''' <summary>
    ''' Finds an existing file. A name that already has a directory part is checked as given;
    ''' otherwise each location's Path is tried in argument order and the first existing match wins.
    ''' For example, with Help then AppRoot and a.txt present in both folders, the Help copy is
    ''' returned. A search that finds nothing returns String.Empty.
    ''' </summary>
    Public Shared Function GetQualifiedFileName(ByVal fileName As String, ByVal ParamArray locations() As FileLocationEnum) As String
        Dim sResult As String = Nothing
        ' A non-empty path part from Files.GetPath skips the location search, so the file must
        ' exist exactly where the name points; File.Exists resolves a relative path against the
        ' current directory.
        If Files.GetPath(fileName) <> String.Empty Then
            If System.IO.File.Exists(fileName) Then
                sResult = fileName
            Else
                sResult = String.Empty
            End If
        Else
            ' Calling with no locations gives an empty ParamArray and skips this block, leaving
            ' sResult as Nothing rather than String.Empty.
            If locations IsNot Nothing AndAlso locations.Length > 0 Then
                Dim sTest As String
                For Each location As FileLocationEnum In locations
                    sTest = Files.JoinNameAndPath(FileLocations.Path(location), fileName)
                    If System.IO.File.Exists(sTest) Then
                        sResult = sTest
                        Exit For
                    End If
                Next
                ' Reached after every location failed; the empty string marks a search that found
                ' nothing.
                If sResult Is Nothing Then
                    sResult = String.Empty
                End If
            End If
        End If
        Return sResult
    End Function
#End Region

#Region "Path from FileLocationEnum"

    ''' <summary>
    ''' Uses the running assembly version, the only case in which Keystone can fall back to the
    ''' built-in default when the registry has no value.
    ''' </summary>
    Public Shared ReadOnly Property Path(ByVal location As FileLocationEnum) As String
        Get
            Return Path(location, Runtime.GetAssemblyVersion())
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when Keystone finds nothing, which for any version other than the running
    ''' one happens whenever the registry holds no value for the location.
    ''' </summary>
    Public Shared ReadOnly Property Path(ByVal location As FileLocationEnum, ByVal aceitVersion As String) As String
        Get
            Log.Indent()
            Log.Append("Begin FileLocations.Path({0}, {1})", location.ToString(), aceitVersion)
            Dim sResult As String = Nothing
            ' TriState.Default is handed on to Registry.GetRootKeys, so the choice of registry
            ' roots is left to that method.
            Dim locationPath As KeystonePath = Keystone(location, aceitVersion, TriState.Default)
            If locationPath IsNot Nothing Then
                Log.Append("    Value = KeystonePath.ToString")
                sResult = locationPath.ToString()
            Else
                Log.Append("    KeystonePath Is Nothing")
            End If
            Log.Append("Return FileLocations.Path({0} = ""{1}""", location.ToString(), sResult)
            Log.Unindent()
            Return sResult
        End Get
    End Property

#End Region

#Region "Keystone from FileLocationEnum"

#Region "aceitVersion=GetAssemblyVersion"

    ''' <summary>
    ''' This overload and the next only fill in the version and TriState.Default and then delegate,
    ''' for both reading and writing, so all registry access for a location goes through the
    ''' three-argument property.
    ''' </summary>
    Public Shared Property Keystone(ByVal location As FileLocationEnum) As KeystonePath
        Get
            Return Keystone(location, Runtime.GetAssemblyVersion(), TriState.Default)
        End Get
        Set(ByVal value As KeystonePath)
            Keystone(location, Runtime.GetAssemblyVersion(), TriState.Default) = value
        End Set
    End Property

#End Region

#Region "localMachine=TriState.Default"

    Public Shared Property Keystone(ByVal location As FileLocationEnum, ByVal aceitVersion As String) As KeystonePath
        Get
            Return Keystone(location, aceitVersion, TriState.Default)
        End Get
        Set(ByVal value As KeystonePath)
            Keystone(location, aceitVersion, TriState.Default) = value
        End Set
    End Property

#End Region

#Region "Keystone(location, aceitVersion, localMachine)"
    ''' <summary>
    ''' The getter tries the registry value for the version first. It uses the built-in default only
    ''' when the version equals the running assembly version, compared case-insensitively under
    ''' Option Compare Text, and otherwise returns Nothing. Example: Help with no registry value and
    ''' the running version yields the AppRoot keystone name plus \Help; the same call for any other
    ''' version yields Nothing.
    ''' </summary>
    Public Shared Property Keystone(ByVal location As FileLocationEnum, ByVal aceitVersion As String, ByVal localMachine As TriState) As KeystonePath
        Get
            Log.Indent()
            Log.Append("Begin FileLocations.Keystone({0}, {1})", location.ToString(), aceitVersion)
            Dim result As KeystonePath = Nothing
            Dim sPath As String = WeldeMex.Aceit.Util.Environment.Registry.GetFileLocation(Registry.GetRootKeys(localMachine), mFileLocationKeyName(location), aceitVersion)
            ' Only Nothing falls through; any other string from the registry lookup, even an empty
            ' one, becomes the KeystonePath as it stands.
            If sPath IsNot Nothing Then
                Log.Append("    KeystonePath = New KeystonePath(""{0}"", {1})", sPath, aceitVersion)
                result = New KeystonePath(sPath, aceitVersion)
            ElseIf aceitVersion = Runtime.GetAssemblyVersion Then
                Log.Append("    KeystonePath = DefaultFileLocation({0}, {1})", location.ToString(), aceitVersion)
                result = DefaultFileLocation(location, aceitVersion)
            Else
                Log.Append("    KeystonePath = Nothing [version = '{0}']", aceitVersion)
            End If
            Log.Append("Return FileLocations.Keystone({0})", location.ToString)
            Log.Unindent()
            Return result
        End Get
        Set(ByVal value As KeystonePath)
            ' Setting Nothing still performs the write, storing String.Empty under the location's
            ' value name rather than skipping the call.
            Dim sValue As String = String.Empty
            If value IsNot Nothing Then
                sValue = value.ToString(True)
            End If
            WeldeMex.Aceit.Util.Environment.Registry.SetFileLocation(Registry.GetRootKeys(localMachine), mFileLocationKeyName(location), aceitVersion, sValue)
        End Set
    End Property
#End Region

#End Region

#Region "Get Default File Location"
    ''' <summary>
    ''' Ignores the registry and reports the built-in default for the running assembly version.
    ''' </summary>
    Public Shared ReadOnly Property DefaultFileLocation(ByVal location As FileLocationEnum) As KeystonePath
        Get
            Return FileLocations.DefaultFileLocation(location, Runtime.GetAssemblyVersion())
        End Get
    End Property
    Public Shared ReadOnly Property DefaultFileLocation(ByVal location As FileLocationEnum, ByVal aceitVersion As String) As KeystonePath
        Get
            ' Builds a new KeystonePath from the stored text on every call, so each caller gets
            ' its own instance.
            Return New KeystonePath(mDefaultFileLocations(location), aceitVersion)
        End Get
    End Property
#End Region

End Class
End Namespace

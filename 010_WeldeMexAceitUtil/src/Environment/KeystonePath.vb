Option Compare Text

Namespace Environment

    Public Class KeystonePath

        ''' <summary>
        ''' This is declared before the dictionaries, and the shared constructor already writes to
        ''' it.
        ''' </summary>
        Public Shared Log As Log = New Log(Log.ModeEnum.None)

#Region " Variables "

        'these contain the english names for the keystone enumeration 
        Private Shared mKeystoneNames As New Dictionary(Of KeystoneEnum, String)

        'these contain the location strings where each keystone is stored
        'these locations can be a registry key (string), a system location (System.Environment.SpecialFolder), 
        'another keystone (KeystoneEnum), or a webaddress (String)
        Private Shared mKeystoneLocations As New Dictionary(Of KeystoneEnum, Object)

        'the string variable this class encapsulates
        Private mPath As String

        'this contains the ceit version to use when the KeystonePath requires a version as part of the key.
        Private mAceitVersion As String

#End Region

#Region " Constructors & Initializers "

        Shared Sub New()
            '-------------------------------------------------------------------------------
            '----------------Initialize friendly keystone names---------------------------
            '-------------------------------------------------------------------------------
            Log.Append("Initializing Keystone names")
            mKeystoneNames.Add(KeystoneEnum.System, "<System>")
            mKeystoneNames.Add(KeystoneEnum.ProgramFiles, "<Program Files>")
            mKeystoneNames.Add(KeystoneEnum.ProgramData, "<Program Data>")
            mKeystoneNames.Add(KeystoneEnum.CommonProgramFiles, "<Common Program Files>")
            mKeystoneNames.Add(KeystoneEnum.UserAppData, "<User App Data>")
            mKeystoneNames.Add(KeystoneEnum.SharedAppData, "<Shared App Data>")
            mKeystoneNames.Add(KeystoneEnum.MyDocuments, "<My Documents>")
            mKeystoneNames.Add(KeystoneEnum.AppRoot, "<App Root>")
            mKeystoneNames.Add(KeystoneEnum.AppDataRoot, "<App Data Root>")
            mKeystoneNames.Add(KeystoneEnum.AppFilesRoot, "<App Files Root>")
            mKeystoneNames.Add(KeystoneEnum.UserDataRoot, "<User Data Root>")
            mKeystoneNames.Add(KeystoneEnum.WebSiteRoot, "<Website Root>")

            '-------------------------------------------------------------------------------
            '----------------Initialize keystone locations to their defaults--------------
            '-------------------------------------------------------------------------------
            Log.Append("Initializing keystone location defaults")

            ' initialize the keystone locations so that DEFAULT keystones point at their keystone names
            For Each k As KeyValuePair(Of KeystoneEnum, String) In mKeystoneNames
                ' Every keystone starts mapped to its own name string. Keystones still holding a
                ' String afterwards are registry-backed and settable, and the getter and setter
                ' both use that name as the registry entry.
                mKeystoneLocations.Add(k.Key, k.Value)
            Next

            Log.Append("Overriding system keystone locations")

            ' these have locations that cannot be overridden by the user
            mKeystoneLocations(KeystoneEnum.System) = System.Environment.SpecialFolder.System
            ' Holding a SpecialFolder rather than a String makes these keystones resolve through
            ' GetFolderPath and refuse the setter.
            mKeystoneLocations(KeystoneEnum.CommonProgramFiles) = System.Environment.SpecialFolder.CommonProgramFiles
            mKeystoneLocations(KeystoneEnum.UserAppData) = System.Environment.SpecialFolder.ApplicationData
            mKeystoneLocations(KeystoneEnum.SharedAppData) = System.Environment.SpecialFolder.CommonApplicationData
            mKeystoneLocations(KeystoneEnum.MyDocuments) = System.Environment.SpecialFolder.Personal

            ' these have locations that point back at themselves (dynamically determined)
            mKeystoneLocations(KeystoneEnum.ProgramFiles) = KeystoneEnum.ProgramFiles
            mKeystoneLocations(KeystoneEnum.ProgramData) = KeystoneEnum.ProgramData

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This method initializes the KeystonePath object with the given string
        ''' </summary>
        ''' <param name="value">the string the KeystonePath encapsulates</param>
        ''' -----------------------------------------------------------------------------
        Public Sub New(ByVal value As String, ByVal aceitVersion As String)
            mPath = value
            mAceitVersion = aceitVersion
        End Sub

#End Region 'Constructors

        ''' <summary>
        ''' Associated build version of the executing ACEIT process
        ''' </summary>
        Public Property AceitVersion() As String
            Get
                Return Strings.AutoSelect(mAceitVersion, Runtime.GetAssemblyVersion())
            End Get
            Set(ByVal value As String)
                mAceitVersion = value
            End Set
        End Property

#Region " Properties "

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This property allows the user to read the expanded path of a keystone
        ''' </summary>
        ''' <param name="keystone">the keystone to read the expanded path for</param>
        ''' <remarks>
        ''' This method only works for the Default Aceit versionkeystone
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared ReadOnly Property ExpandedPath(ByVal keystone As KeystoneEnum) As String
            Get
                ' This uses the executing assembly's version, not an instance's AceitVersion.
                Return ExpandedPath(keystone, Runtime.GetAssemblyVersion())
            End Get
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This property allows the user to read the expanded path of a keystone
        ''' </summary>
        ''' <param name="keystone">the keystone to read the expanded path for</param>
        ''' -----------------------------------------------------------------------------
        Public Shared ReadOnly Property ExpandedPath(ByVal keystone As KeystoneEnum, ByVal aceitVersion As String) As String
            Get
                ' Without this expansion pass the raw result could still contain placeholders,
                ' such as the AppDataRoot default.
                Return ExpandKeystones(KeystonePath(keystone, aceitVersion), aceitVersion)
            End Get
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This method and property allow the user to read and write the keystone customizations
        ''' </summary>
        ''' <param name="keystone">the keystone to read/write the customization for</param>
        ''' <param name="value">Customized path for the given keystone</param>
        ''' <remarks>
        ''' This method only works for the Default Aceit versionkeystone
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared Property KeystonePath(ByVal keystone As KeystoneEnum) As String
            Get
                ' This reads and writes against the executing assembly's version only.
                Return KeystonePath(keystone, Runtime.GetAssemblyVersion())
            End Get
            Set(ByVal value As String)
                KeystonePath(keystone, Runtime.GetAssemblyVersion()) = value
            End Set
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This method and property allow the user to read and write the keystone customizations
        ''' </summary>
        ''' <param name="keystone">the keystone to read/write the customization for</param>
        ''' <param name="value">Customized path for the given keystone</param>
        ''' -----------------------------------------------------------------------------
        Public Shared Property KeystonePath(ByVal keystone As KeystoneEnum, ByVal aceitVersion As String) As String
            Get
                ' use the registry keystone path if it exists,
                ' otherwise use the default application path
                ' otherwise use the default machine path

                Log.Indent()
                Log.Append("Begin KeystonePath.KeystonePath({0}, {1})", keystone.ToString, aceitVersion)

                'try to resolve the keystone path using the registry

                Dim result As String = Nothing
                ' Every KeystoneEnum value must be added in the shared constructor, or this
                ' indexer throws KeyNotFoundException.
                Dim loc As Object = mKeystoneLocations(keystone)

                ' The runtime type of the stored location decides the resolution. It can be a
                ' SpecialFolder, a KeystoneEnum (self-referencing) or a String (registry name).
                If TypeOf loc Is System.Environment.SpecialFolder Then
                    Log.Append("    TypeOf Location Is System.Environment.SpecialFolder = {0}", CType(loc, System.Environment.SpecialFolder).ToString)

                    'if the location is a system folder keystone, resolve it using Environment.GetFolderPath
                    result = System.Environment.GetFolderPath(CType(loc, System.Environment.SpecialFolder))

                ElseIf TypeOf loc Is KeystoneEnum Then
                    Dim type As KeystoneEnum = CType(loc, KeystoneEnum)

                    Log.Append("    TypeOf Location Is KeystoneEnum = {0}", type.ToString)

                    'handle keystones that point at themselves
                    If type = KeystoneEnum.ProgramFiles Then
                        result = Files.GetProgramFilesPath()
                    ElseIf type = KeystoneEnum.ProgramData Then
                        result = Files.GetProgramDataPath()
                    End If

                ElseIf TypeOf loc Is String Then
                    Log.Append("    TypeOf Location Is String = ""{0}""", CStr(loc))

                    'if the location is a string value, look it up in the registry
                    result = Registry.GetFileLocation(Registry.GetRootKeys(TriState.[Default]), CType(loc, String), aceitVersion)

                    'if no location is found in the registry, use the defaults
                    If result = String.Empty Then
                        Log.Append("    Path = String.Empty [use default]")

                        ' Any String-located keystone not listed here returns Nothing when the
                        ' registry has no value.
                        If keystone = KeystoneEnum.AppRoot Then
                            result = Files.GetLocalPath()
                        ElseIf keystone = KeystoneEnum.AppFilesRoot Then
                            ' The default holds an unexpanded keystone name. It is resolved only
                            ' when the result goes through ExpandKeystones, as ExpandedPath does.
                            result = GetKeystoneName(KeystoneEnum.ProgramData) & "\ACEIT\" & aceitVersion
                        ElseIf keystone = KeystoneEnum.AppDataRoot Then
                            result = GetKeystoneName(KeystoneEnum.UserAppData) & "\ACEIT\" & aceitVersion
                        ElseIf keystone = KeystoneEnum.UserDataRoot Then
                            result = GetKeystoneName(KeystoneEnum.MyDocuments) & "\ACEIT Data"
                        ElseIf keystone = KeystoneEnum.WebSiteRoot Then
                            ' This is a URL with forward slashes, so the "\\" collapse in
                            ' ExpandKeystones leaves it unchanged.
                            result = "http://www.costsuite.example"
                        End If

                    End If

                End If

                Log.Append("Return KeystonePath.KeystonePath({0}) = ""{1}""", keystone.ToString, result)
                Log.Unindent()

                Return result
            End Get
            Set(ByVal value As String)
                'this cannot be set for a system keystone
                If TypeOf mKeystoneLocations(keystone) Is String Then
                    ' The value is stored per version, so it affects only reads made with the same
                    ' aceitVersion.
                    Registry.SetFileLocation(Registry.GetRootKeys(TriState.[Default]), GetKeystoneName(keystone), aceitVersion, value)
                Else
                    Throw New EnvironmentException("Cannot set a system keystone's path.")
                End If
            End Set
        End Property

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Expands all the keystones in the source string
        ''' </summary>
        ''' <param name="path">the string to use as a source</param>
        ''' -----------------------------------------------------------------------------
        Public Shared Function ExpandKeystones(ByVal path As String, ByVal aceitVersion As String) As String
            ' A depth of 8 bounds the recursion. A registry value that contains its own keystone
            ' name stops after eight passes instead of recursing forever.
            Return ExpandKeystones(path, 8, aceitVersion)
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Expands all the keystones in the source string
        ''' </summary>
        ''' <param name="path">the string to use as a source</param>
        ''' -----------------------------------------------------------------------------
        Public Shared Function ExpandKeystones(ByVal path As String, ByVal maxDepth As Integer, ByVal aceitVersion As String) As String
            Dim substituted As Boolean = False

            For Each v As Integer In System.Enum.GetValues(GetType(KeystoneEnum))
                Dim key As KeystoneEnum = CType(v, KeystoneEnum)
                Dim name As String = GetKeystoneName(key)
                ' This match is case-insensitive, so "<app root>" is also expanded.
                If InStr(path, name, CompareMethod.Text) > 0 Then
                    Dim result As String = KeystonePath(key, aceitVersion)
                    ' A start of 1 and a count of -1 replace every occurrence of the name.
                    path = Replace(path, name, result, 1, -1, CompareMethod.Text)
                    ' A substituted value may itself contain keystone names, such as the
                    ' AppFilesRoot default "<Program Data>\ACEIT\<version>", so another pass is
                    ' needed.
                    substituted = True
                End If
            Next

            If substituted Then
                ' This joins values ending in "\" with a following "\" into a single separator.
                ' For example, "C:\Data\" & "\ACEIT" becomes "C:\Data\ACEIT".
                ' A leading "\\" of a network share path is kept.
                Dim isShare As Boolean = path.StartsWith("\\", StringComparison.Ordinal)
                path = Replace(path, "\\", "\", 1, -1, CompareMethod.Text)
                If isShare Then path = "\" & path
                ' A maxDepth of 1 or less means only one substitution pass is made.
                If maxDepth > 1 Then
                    path = ExpandKeystones(path, maxDepth - 1, aceitVersion)
                End If
            End If

            Return path
        End Function

        Public Overloads Overrides Function ToString() As String
            Return ToString(False)
        End Function

        Public Overloads Function ToString(ByVal leaveKeystones As Boolean) As String
            If leaveKeystones Then
                ' This returns the raw string with its placeholders intact.
                Return mPath
            Else
                ' This goes through the AceitVersion property, so the fallback applies when no
                ' version was given.
                Return ExpandKeystones(mPath, AceitVersion)
            End If
        End Function

        Public Shared Function GetKeystoneId(ByVal name As String) As KeystoneEnum
            For Each item As KeyValuePair(Of KeystoneEnum, String) In mKeystoneNames
                ' Option Compare Text makes this comparison case-insensitive. The name must
                ' include the angle brackets.
                If item.Value = name Then
                    Return item.Key
                End If
            Next
            ' Unknown names return System, which cannot be told apart from a real "<System>"
            ' lookup.
            Return KeystoneEnum.System
        End Function

        Public Shared Function GetKeystoneName(ByVal keystone As KeystoneEnum) As String
            ' This throws for a keystone with no registered name. ExpandKeystones calls this for
            ' every enum value, so one missing name breaks all expansion.
            Return mKeystoneNames(keystone)
        End Function

#End Region

    End Class

End Namespace 'WeldeMex.Aceit.Util.Environment

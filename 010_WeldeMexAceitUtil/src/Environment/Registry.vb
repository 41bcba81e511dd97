' Builds the product's registry paths and reads or writes values under them. Each path is layered
' as software root, "WeldeMex", license group ("ACEIT" or "ACEEL"), version, then "File Locations"
' or "Database Options". GetSoftwarePath adds Wow6432Node when a 64-bit process wants 32-bit
' resources. OpenSubKey opens or creates a key and throws EnvironmentException instead of
' returning Nothing. GetFileLocation and SetFileLocation walk the root keys given by GetRootKeys
' and skip any root that fails.
Option Compare Text

Imports Microsoft.Win32
Imports WeldeMex.Aceit.Licenser

Namespace Environment
    Public Class Registry
        Private Shared ReadOnly MappedSoftwareKey As String = "SOFTWARE\Wow6432Node"
        Private Shared ReadOnly SoftwareKey As String = "SOFTWARE"
        Public Shared Log As New Util.Log(WeldeMex.Aceit.Util.Log.ModeEnum.None)

        Public Shared Function GetSoftwarePath() As String
            Return GetSoftwarePath(Util.Environment.Application.Use64BitResources)
        End Function

        ''' <summary>
        ''' Going by the code: a 64-bit process asking for 32-bit resources gets the explicit
        ''' "SOFTWARE\Wow6432Node" path, while any other case gets "SOFTWARE". For example,
        ''' Is64BitProcess True with use64BitResources False gives "SOFTWARE\Wow6432Node".
        ''' </summary>
        Public Shared Function GetSoftwarePath(use64BitResources As Boolean) As String
            'Is this a 32 bit process on a 64 bit OS?
            If Runtime.Is64BitProcess AndAlso Not use64BitResources Then
                ' Yes, then access is automatically re-directed
                Return MappedSoftwareKey
            Else
                ' Environment already mapped appropriately
                Return SoftwareKey
            End If
        End Function

        Public Shared Function GetTalnevioPath() As String
            Return GetTalnevioPath(String.Empty)
        End Function

        ''' <summary>
        ''' For example, "License" gives "SOFTWARE\WeldeMex\License" when no redirection applies.
        ''' </summary>
        Public Shared Function GetTalnevioPath(subkey As String) As String
            Return Strings.AutoJoin("\", GetSoftwarePath(), "WeldeMex", subkey)
        End Function

        Public Shared Function GetLicensePath() As String
            Return GetTalnevioPath("License")
        End Function

        Public Shared Function GetGroupName() As String
            ' Only the Aceel license group maps to "ACEEL"; every other group maps to "ACEIT".
            Return IIf(Util.Environment.Application.LicenseGroup = LicenseGroupEnum.Aceel, "ACEEL", "ACEIT")
        End Function

        ''' <summary>
        ''' Returns the subkey names under the group key in HKLM, one per installed version. It
        ''' returns Nothing, not an empty array, when the key cannot be opened, because OpenSubKey
        ''' throws and the Catch swallows it.
        ''' </summary>
        Public Shared Function GetAceitVersions() As String()
            Dim key As RegistryKey = Nothing

            Try
                'Go to the ACEIT key
                key = OpenSubKey(My.Computer.Registry.LocalMachine,
                                 GetTalnevioPath(GetGroupName()),
                                 False)

                Return key.GetSubKeyNames()
            Catch ex As Exception
                'No versions
                Return Nothing
            Finally
                'Close the ACEIT registry key
                If key IsNot Nothing Then
                    key.Close()
                End If
            End Try
        End Function

        Public Shared Function GetAceitPath() As String
            ' Defaults the version to this assembly's version.
            Return GetAceitPath(Runtime.GetAssemblyVersion())
        End Function

        Public Shared Function GetAceitPath(aceitVersion As String) As String
            Return Strings.AutoJoin("\", GetTalnevioPath(), GetGroupName(), aceitVersion)
        End Function

        Public Shared Function GetFileLocationsPath(aceitVersion As String) As String
            Return Strings.AutoJoin("\", GetAceitPath(aceitVersion), "File Locations")
        End Function

        Public Shared Function GetDatabaseOptionsPath(aceitVersion As String) As String
            Return Strings.AutoJoin("\", GetAceitPath(aceitVersion), "Database Options")
        End Function

        Public Shared Function OpenSubKey(parentKey As RegistryKey, keyPath As String, writable As Boolean) As RegistryKey
            'Handle "real" HKCU path and mapped HKCU path
            If parentKey Is My.Computer.Registry.CurrentUser AndAlso InStr(keyPath, MappedSoftwareKey, CompareMethod.Text) >= 0 Then
                keyPath = Replace(keyPath, MappedSoftwareKey, SoftwareKey, 1, , CompareMethod.Text)
            End If

            Dim result As RegistryKey = Nothing

            Try
                'Open the subkey
                If writable Then
                    ' CreateSubKey creates any missing keys and opens them for writing. A
                    ' read-only open of a missing key yields Nothing instead.
                    result = parentKey.CreateSubKey(keyPath)
                Else
                    result = parentKey.OpenSubKey(keyPath, writable)
                End If
            Catch ex As Exception
                'Don't raise an exception here
            End Try

            ' Any failure, including an exception swallowed above, ends here. Callers therefore
            ' never receive Nothing, only a key or a Critical EnvironmentException whose message
            ' ends "for read/write access." or "for read access."
            If result Is Nothing Then
                'Handle error
                Throw New EnvironmentException(String.Format("Could not open the key '{0}' for read", keyPath) &
                                               IIf(writable, "/write", String.Empty) & " access.",
                                               Exceptions.ErrorSeverityEnum.Critical)
            Else
                Return result
            End If
        End Function

        ''' <summary>
        ''' The first root key holding a non-empty value wins. A root whose key or value is missing
        ''' is skipped, because the exception is swallowed. The result is Nothing when no root has
        ''' the value.
        ''' </summary>
        Public Shared Function GetFileLocation(rootKeys As RegistryKey(), entry As String, aceitVersion As String) As String
            Log.Indent()
            Log.Append("Begin Registry.GetFileLocation(""{0}"", {1})", entry, aceitVersion)

            Dim result As String = Nothing

            'Try each root key until we find the value of interest
            For Each rootKey As RegistryKey In rootKeys
                Dim fileLocationsPath As String = GetFileLocationsPath(aceitVersion)

                Dim fileLocationsKey As RegistryKey = Nothing
                Try
                    Log.Append("    Registry.OpenSubKey({0}, ""{1}"", False)", rootKey.ToString, fileLocationsPath)

                    ' Open the File Locations Key
                    fileLocationsKey = OpenSubKey(rootKey,
                                                  fileLocationsPath,
                                                  False)

                    'Get the value
                    Dim foundValue As String = fileLocationsKey.GetValue(entry)

                    Log.Append("        FileLocationsKey.GetValue(""{0}"") = ""{1}""", entry, foundValue)

                    ' Change if found
                    If foundValue <> String.Empty Then
                        result = foundValue
                        Exit For
                    End If
                Catch ex As Exception
                Finally
                    ' Also runs when Exit For leaves the loop, so the key is closed before the
                    ' result is returned.
                    If fileLocationsKey IsNot Nothing Then
                        Log.Append("    FileLocationsKey.Close()")
                        fileLocationsKey.Close()
                    End If
                End Try
            Next

            Log.Append("Return Registry.GetFileLocation({0}) = ""{1}""", entry, result)
            Log.Unindent()
            Return result
        End Function

        ''' <summary>
        ''' Writes to the first root key that can be opened or created for writing, falling through
        ''' to the next on any error. If every root fails, nothing is written and no error is
        ''' reported.
        ''' </summary>
        Public Shared Sub SetFileLocation(rootKeys As RegistryKey(), entry As String, aceitVersion As String, value As String)
            'Try each root key until we find the value of interest
            For Each rootKey As RegistryKey In rootKeys
                Dim fileLocationsKey As RegistryKey = Nothing
                Try
                    ' Open the File Locations Key
                    fileLocationsKey = OpenSubKey(rootKey,
                                                  GetFileLocationsPath(aceitVersion),
                                                  True)
                    fileLocationsKey.SetValue(entry, value)
                    Exit For
                Catch ex As Exception
                Finally
                    If fileLocationsKey IsNot Nothing Then
                        fileLocationsKey.Close()
                    End If
                End Try
            Next
        End Sub

        ''' <summary>
        ''' True gives HKLM only and False gives HKCU only. Any other TriState gives HKCU before
        ''' HKLM, so user values take precedence in GetFileLocation and SetFileLocation tries the
        ''' user hive first.
        ''' </summary>
        Public Shared Function GetRootKeys(localMachine As TriState) As RegistryKey()
            Dim result As RegistryKey()

            If localMachine = TriState.True Then
                result = New RegistryKey() {My.Computer.Registry.LocalMachine}
            ElseIf localMachine = TriState.False Then
                result = New RegistryKey() {My.Computer.Registry.CurrentUser}
            Else
                result = New RegistryKey() {My.Computer.Registry.CurrentUser, My.Computer.Registry.LocalMachine}
            End If

            Return result
        End Function

    End Class
End Namespace

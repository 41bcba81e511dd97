Option Compare Text
''' <summary>
''' Name encoding, path splitting and file checks. Under Option Compare Text, = and &lt;&gt; on
''' strings in this file ignore case.
''' </summary>
Public Class Files

#Region " Encode and Decode Members "
    ' Name encoding/decoding supports names that have characters not allowed by Windows and/or Unix
    ' - also, some file names that begin with the DOS device driver names (e.g., AUX, CON, PRN, etc.)
    Private Shared sIllegalCharacterMap As New Specialized.NameValueCollection

    ' Create the string array of illegal characters, then initialize it
    Private Shared sIllegalCharacterArray As Char() = {}

    ' Names or reserved device drivers in DOS (the file system that Win9x is built on)
    Private Shared sDosDriverNames() As String = {"CON", "AUX", "CLOCK$", "COM1", "COM2", "COM3", "COM4", "PRN", "LPT1", "LPT2", "LPT3"}
#End Region

    ' Initialize the array that contains all of the illegal characters in file and directory names
    Shared Sub New()
        ' The order of these entries fixes the order of sIllegalCharacterArray. Every key must be
        ' exactly one character, or Convert.ToChar throws in the type initializer.
        sIllegalCharacterMap.Add("\", "&bslash")
        sIllegalCharacterMap.Add("/", "&slash")
        sIllegalCharacterMap.Add(":", "&colon")
        sIllegalCharacterMap.Add("*", "&astrsk")
        sIllegalCharacterMap.Add("?", "&questn")
        sIllegalCharacterMap.Add("|", "&pipe")
        sIllegalCharacterMap.Add("""", "&quot")
        sIllegalCharacterMap.Add("<", "&lt")
        sIllegalCharacterMap.Add(">", "&gt")

        ReDim sIllegalCharacterArray(sIllegalCharacterMap.Count - 1)
        For i As Integer = 0 To sIllegalCharacterMap.Count - 1
            sIllegalCharacterArray(i) = System.Convert.ToChar(sIllegalCharacterMap.AllKeys(i))
        Next i
    End Sub

#Region " Encode and Decode Methods "
    ''' <summary>
    ''' The comparison is case-insensitive under Option Compare Text, so "con" matches. Any other
    ''' name gives False.
    ''' </summary>
    Public Shared Function IsDosDeviceDriverName(ByVal name As String) As Boolean
        For Each deviceDriver As String In sDosDriverNames
            If name = deviceDriver Then Return True
        Next deviceDriver
    End Function

    Public Shared Function HasEncodedCharacters(ByVal name As String, ByVal considerAmpersands As Boolean) As Boolean
        ' Every token in the map and "&amp" starts with "&", so a name without one cannot hold any
        ' of them.
        If name.IndexOf("&") < 0 Then Return False

        ' Case sensitivity shouldn't matter when decoding because Windows itself doesn't respect case differences.
        ' The original name may have had lower case characters that need to be restored.
        name = name.ToLower
        For decMapIndex As Integer = 0 To sIllegalCharacterMap.Count - 1
            ' Indexing by position returns the token, such as "&colon", not the character.
            ' String.IndexOf ignores Option Compare Text, which is why the name is lowered to
            ' match the lower-case tokens.
            If name.IndexOf(sIllegalCharacterMap(decMapIndex)) >= 0 Then Return True
        Next decMapIndex

        Return considerAmpersands AndAlso name.IndexOf("&amp") >= 0
    End Function

    Public Shared Function DecodeName(ByVal name As String) As String
        If name Is Nothing Then Return Nothing

        ' Directorires mean the name is a DOS Device Driver (or else it is encoded)
        If name.StartsWith("&") AndAlso name.Length > 1 AndAlso IsDosDeviceDriverName(name.Substring(1)) Then Return name.Substring(1) ' Remove the prepended '&' char

        ' "&amp" is restored last. Doing it first would turn an escaped "&ampcolon" into "&colon"
        ' and decode it a second time.
        Dim decoded As String = Strings.Substitute(name, sIllegalCharacterMap, True)
        If decoded IsNot Nothing Then decoded = decoded.Replace("&amp", "&")

        Return decoded
    End Function
    ''' <summary>
    ''' The extension is split off before decoding and is returned as is, not decoded.
    ''' </summary>
    Public Shared Function DecodeName(ByVal name As String, ByRef extension As String) As String
        extension = GetExtension(name)
        Return DecodeName(TrimExtension(name))
    End Function
    Public Shared Function EncodeName(ByVal name As String) As String
        If name Is Nothing Then Return Nothing

        If name.IndexOfAny(sIllegalCharacterArray) >= 0 Then
            ' Ampersands are escaped before the tokens are inserted, so the tokens' own "&" stays
            ' single.
            Return Strings.Substitute(name.Replace("&", "&amp"), sIllegalCharacterMap)
        ElseIf HasEncodedCharacters(name, True) OrElse (name.StartsWith("&") AndAlso name.Length > 1 AndAlso IsDosDeviceDriverName(name.Substring(1))) Then
            ' A legal name that already looks encoded only has its ampersands escaped. For
            ' example, "a&colonb" becomes "a&ampcolonb" and decodes back to itself.
            Return name.Replace("&", "&amp")
        ElseIf IsDosDeviceDriverName(name) Then
            ' A directory name that would conflict with a DOS device driver encoded with the '&' char
            Return "&" & name
        Else
            ' The name is legal; don't encode it
            Return name
        End If
    End Function

    ''' <summary>
    ''' The extension is appended unencoded. An empty or Nothing extension adds no dot.
    ''' </summary>
    Public Shared Function EncodeName(ByVal name As String, ByVal extension As String) As String
        If extension IsNot Nothing AndAlso extension.Length > 0 Then
            Return AppendExtension(EncodeName(name), extension)
        Else
            Return EncodeName(name)
        End If
    End Function

    Public Shared Function StripIllegalCharacters(ByVal name As String) As String
        ' A reserved device name cannot be made legal by stripping characters, so it yields an
        ' empty string.
        If IsDosDeviceDriverName(name) Then Return String.Empty
        Return Strings.Strip(name, sIllegalCharacterArray)
    End Function

#End Region

#Region " Path Functions "
    Public Shared Sub SplitNameAndPath(ByVal fullName As String, ByRef pathPart As String, ByRef namePart As String)
        If fullName IsNot Nothing AndAlso fullName.Length > 0 Then
            Dim offset As Integer = 0
            ' Example: "C:\a\b\" gives path "C:\a\" and name "b"; "file.txt" gives path "" and
            ' name "file.txt".
            Dim sepIndex As Integer = fullName.LastIndexOf(IO.Path.DirectorySeparatorChar)

            ' If the last path separator resides that the trailing index of the file name,
            ' we search for the prior file separator; most likely, the file name that we're
            ' searching for has its container name at the end, but not the path separator at
            ' the end.
            If sepIndex = fullName.Length - 1 Then
                ' offset keeps the trailing separator out of the name part.
                offset += 1
                sepIndex = fullName.LastIndexOf(IO.Path.DirectorySeparatorChar, fullName.Length - (offset + 1))
            End If

            If sepIndex < 0 Then
                namePart = fullName.Substring(0, fullName.Length - offset)
                pathPart = String.Empty
            Else
                namePart = fullName.Substring(sepIndex + 1, fullName.Length - (offset + sepIndex + 1))
                ' The path part keeps its trailing separator.
                pathPart = fullName.Substring(0, sepIndex + 1)
            End If

        Else
            ' The name is either an empty string or nothing; function according to Nothing, case does not reflect an
            ' error case.
            If fullName Is Nothing Then
                pathPart = Nothing
                namePart = Nothing
            Else
                pathPart = String.Empty
                namePart = String.Empty
            End If
        End If

    End Sub
    Public Shared Function JoinNameAndPath(ByVal pathPart As String, ByVal namePart As String) As String
        ' In VB, Nothing equals String.Empty here, so a Nothing path returns the name alone.
        If pathPart <> String.Empty Then
            Return EnsurePathSeaprator(pathPart) & namePart
        Else
            Return namePart
        End If
    End Function
    ''' <summary>
    ''' Nothing and empty pass through unchanged. Otherwise exactly one separator is ensured at the
    ''' end.
    ''' </summary>
    Public Shared Function EnsurePathSeaprator(ByVal path As String) As String
        If path <> String.Empty AndAlso Not path.EndsWith(IO.Path.DirectorySeparatorChar) Then
            Return path & IO.Path.DirectorySeparatorChar
        Else
            Return path
        End If
    End Function
    Public Shared Function StripPathSeaprator(ByVal path As String) As String
        If path <> String.Empty AndAlso path.EndsWith(IO.Path.DirectorySeparatorChar) Then
            Return Strings.TrimSuffix(path, IO.Path.DirectorySeparatorChar)
        Else
            Return path
        End If
    End Function
    Public Shared Function GetName(ByVal fullName As String) As String
        ' The function's own return variable is passed ByRef to receive the name. The unwanted
        ' part goes to a discarded temporary.
        SplitNameAndPath(fullName, Nothing, GetName)
    End Function
    Public Shared Function GetPath(ByVal fullName As String) As String
        SplitNameAndPath(fullName, GetPath, Nothing)
    End Function
#End Region

#Region " File Name Extensions "
    Shared Function GetExtension(ByVal fileName As String) As String
        If fileName IsNot Nothing Then
            Dim extensionSepIndex As Integer = fileName.LastIndexOf("."c)

            ' The index must be greater than zero, so a leading dot as in ".config" is not an
            ' extension. Example: "report.v2.txt" gives "txt". Nothing gives Nothing.
            If extensionSepIndex > 0 Then
                Return fileName.Substring(extensionSepIndex + 1)
            Else
                Return String.Empty
            End If
        End If
    End Function
    Shared Function TrimExtension(ByVal fileName As String) As String
        If fileName IsNot Nothing Then
            Dim extensionSepIndex As Integer = fileName.LastIndexOf("."c)

            If extensionSepIndex > 0 Then
                Return fileName.Substring(0, extensionSepIndex)
            Else
                Return fileName
            End If
        End If
    End Function
    Shared Function AppendExtension(ByVal fileName As String, ByVal extension As String) As String
        ' A Nothing or empty file name gives Nothing.
        If fileName IsNot Nothing AndAlso fileName.Length > 0 Then
            If extension IsNot Nothing AndAlso extension.Length > 0 Then
                Return fileName & "." & extension
            Else
                Return fileName
            End If
        End If
    End Function
    Shared Function ReplaceExtension(ByVal fileName As String, ByVal extension As String) As String
        ' "a.txt" with "csv" gives "a.csv". An empty extension removes it.
        Return AppendExtension(TrimExtension(fileName), extension)
    End Function
#End Region

#Region " File Property Methods "
    Public Shared Function GetLastWriteTime(ByVal fileName As String) As DateTime
        Try
            If IO.File.Exists(fileName) Then
                Return IO.File.GetLastWriteTime(fileName)
            Else
                ' Nothing for a DateTime is DateTime.MinValue, which also stands for any error.
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Shared Function HasWriteAccess(ByVal fileName As String) As Boolean
        Try
            If IO.File.Exists(fileName) Then
                ' Only the read-only attribute is checked, not the access control list. A missing
                ' file gives False.
                Return (IO.File.GetAttributes(fileName) And IO.FileAttributes.ReadOnly) = 0
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Builds root + "..." + name, then alternately adds the next directory from the end and from
    ''' the start, keeping the longest result shorter than maxPathLength. Example with max 25:
    ''' "C:\one\two\three\four\file.txt" (30) gives "C:\...\four\file.txt" (20), then
    ''' "C:\one\...\four\file.txt" (24), and stops because the next try is 30 long. The first
    ''' candidate is returned even if it is already too long.
    ''' </summary>
    Public Shared Function ShortenPath(fileName As String, ByVal maxPathLength As Integer) As String
        If fileName.Length <= maxPathLength Then Return fileName

        Const sSeps As String = "\"
        Dim namePartBegIdx As Integer = fileName.LastIndexOf(IO.Path.DirectorySeparatorChar)     ' Index of where the file and directory names begin
        If namePartBegIdx = 0 Then
            ' The name part of the path cannot be shortened any further than the beginning search char
            Return fileName
        End If

        Dim namePart As String = fileName.Substring(namePartBegIdx + 1)
        Dim newPath As String = namePart
        Dim rootPartEndIdx As Integer
        ' A drive path keeps "C:\" as root and a UNC path keeps "\\server\". Any other path has an
        ' empty root.
        If fileName.Substring(1, 1) = ":" Then
            ' Subscript of colon after the drive letter (not including the possibility of leading slashes) - starts at zero
            rootPartEndIdx = 3
        ElseIf fileName.Substring(0, 2) = sSeps(0) & sSeps(0) Then
            ' For UNC paths
            rootPartEndIdx = fileName.IndexOf(IO.Path.DirectorySeparatorChar, 3) + 1
        End If

        Dim rootPart As String = fileName.Substring(0, rootPartEndIdx)

        If rootPartEndIdx >= namePartBegIdx Then
            Return rootPart & namePart
        Else
            ' Try to build a full path right after the root path (begins with slash)
            newPath = rootPart & "..." & IO.Path.DirectorySeparatorChar & namePart

            ' Splits only the directories between the root and the last separator.
            Dim directories() As String = fileName.Substring(rootPartEndIdx, namePartBegIdx - rootPartEndIdx).Split(New Char() {"\"c})

            Dim prevPath As String = newPath
            Dim dirLen As Integer = directories.Length
            Dim directory As String
            ' Even steps take directories from the end: (dirIdx + 2) \ 2 is 1, 2, 3 for dirIdx 0,
            ' 2, 4. Odd steps take them from the start: dirIdx \ 2 is 0, 1, 2 for dirIdx 1, 3, 5.
            For dirIdx As Integer = 0 To dirLen - 1
                ' For every other slash begining from the one after the second slash after the root dir path,
                ' attempt to add the root directory; otherwise, try adding the preceeding directory
                If dirIdx Mod 2 = 0 Then
                    ' Call the directory order by adding 1 + 2 since dirIdx starts at zero
                    directory = directories(dirLen - (dirIdx + 2) \ 2)

                    namePart = directory & IO.Path.DirectorySeparatorChar & namePart
                Else
                    ' Concatenate this directory's path to the root path
                    rootPart &= directories(dirIdx \ 2) & IO.Path.DirectorySeparatorChar
                End If

                ' Append directories until the length cannot be maintained
                If dirIdx < dirLen - 1 Then
                    prevPath = rootPart & "..." & IO.Path.DirectorySeparatorChar & namePart
                Else
                    ' On the last step every directory is in place, so no "..." is needed.
                    prevPath = rootPart & namePart
                End If
                ' The test is strictly less, so a result exactly maxPathLength long is rejected.
                If prevPath.Length < maxPathLength Then
                    newPath = prevPath
                Else
                    Return newPath
                End If
            Next
            Return newPath
        End If
    End Function

    Public Shared Function BrowseForFile(ByVal title As String, ByVal filter As String) As String
        Dim dialog As New OpenFileDialog
        dialog.Title = title
        dialog.Filter = filter
        ' Cancelling the dialog gives Nothing.
        If dialog.ShowDialog = DialogResult.OK Then
            Return dialog.FileName
        End If
        Return Nothing
    End Function
    Public Shared Function BrowseForFiles(ByVal title As String, ByVal filter As String) As String()
        Dim dialog As New OpenFileDialog
        dialog.Title = title
        dialog.Filter = filter
        dialog.Multiselect = True
        If dialog.ShowDialog() = DialogResult.OK Then
            Return dialog.FileNames
        End If
        Return Nothing
    End Function

    Public Shared Function GetLocalPath() As String
        ' Get the path and file name to this object's assembly
        Dim assemLocation As New Uri(System.Reflection.Assembly.GetExecutingAssembly.CodeBase)
        ' CodeBase is a file URI. LocalPath turns it back into a Windows path with escapes undone,
        ' and the result ends with a separator.
        Return Files.EnsurePathSeaprator(IO.Path.GetDirectoryName(assemLocation.LocalPath))
    End Function

    Public Shared Function Find(ByVal name As String, ByVal ParamArray paths() As String) As String
        ' Paths are searched in order and the first existing file wins. No match gives Nothing.
        For Each path As String In paths
            Dim candidate As String = IO.Path.Combine(path, name)
            If IO.File.Exists(candidate) Then Return candidate
        Next
    End Function

    Public Shared Function GetProgramFilesPath() As String
        ' On a 64-bit OS without 64-bit resources, the 32-bit Program Files folder is read from
        ' the ProgramFiles(x86) variable.
        If Runtime.Is64BitOperatingSystem AndAlso Not Environment.Application.Use64BitResources Then
            Return System.Environment.GetEnvironmentVariable("ProgramFiles(x86)")
        Else
            Return System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles)
        End If
    End Function
    Public Shared Function GetProgramDataPath() As String
        Return System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData)
    End Function

    Public Shared Function GetRelativePath(fixedPath As String, relation As String) As String
        Dim dir As New IO.DirectoryInfo(fixedPath)
        Dim relationParts As String() = relation.Split(IO.Path.DirectorySeparatorChar)

        For Each part As String In relationParts
            ' Empty parts and "." are skipped, so "a\\.\b" acts as "a\b". Example: "C:\x\y" with
            ' "..\z" gives "C:\x\z".
            If part Is Nothing OrElse part.Length = 0 OrElse part = "." Then Continue For
            If part = ".." Then
                dir = dir.Parent
            Else
                dir = New IO.DirectoryInfo(dir.FullName & IO.Path.DirectorySeparatorChar & part)
            End If
        Next part
        Return dir.FullName
    End Function


    Public Shared Function FileNameOrdinalConvolver(ByVal fileName As String, ByVal ordinal As Integer) As String
        Dim coreName As String = Files.TrimExtension(fileName)
        Dim ext As String = Files.GetExtension(fileName)
        ' "report.txt" with 2 gives "report (2).txt"; "readme" with 3 gives "readme (3)".
        Return Files.AppendExtension(String.Format("{0} ({1})", coreName, ordinal), ext)
    End Function

    Public Shared Function CheckFileAccess(ByVal path As String, ByVal desiredAccess As System.Security.Permissions.FileIOPermissionAccess) As Boolean
        ' Throws, rather than returning False, when neither a file nor a directory exists at path.
        If (Not IO.File.Exists(path)) AndAlso (Not IO.Directory.Exists(path)) Then Throw New IO.FileNotFoundException()

        Dim permissionSet As New System.Security.PermissionSet(System.Security.Permissions.PermissionState.None)
        permissionSet.AddPermission(New System.Security.Permissions.FileIOPermission(desiredAccess, path))

        ' This tests the code access permissions granted to the AppDomain, not file-system ACLs.
        Return permissionSet.IsSubsetOf(System.AppDomain.CurrentDomain.PermissionSet)
    End Function

    ''' <summary>
    ''' Determines whether the specified path has the permissions necessary to list
    ''' its contents.
    ''' </summary>
    ''' <param name="path">
    ''' The <see cref="String">path</see> to test for list access.
    ''' </param>
    ''' <returns><see cref="Boolean">True</see> if files can be listed in the path; <see cref="Boolean">False</see> otherwise.</returns>
    ''' <remarks>
    ''' We cannot always expect that the user have to correct permissions on a network share
    ''' or in the programdata folder of the current user.  As a "quick and dirty" means of
    ''' determination, we attempt to list the contents using <see cref="System.IO.DirectoryInfo"/>,
    ''' which should throw an exception if the current user lacks those permissions.
    ''' </remarks>
    Public Shared Function CanListFiles(ByVal path As String) As Boolean
        Try
            If IO.Directory.Exists(path) Then
                Dim dirInfo As New IO.DirectoryInfo(path)
                ' The returned list is discarded; only whether the call throws matters.
                dirInfo.GetFiles()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Determines whether the specified path has the permissions necessary to write
    ''' a file into it.
    ''' </summary>
    ''' <param name="path">
    ''' The <see cref="String">path</see> to test for write access.
    ''' </param>
    ''' <returns>
    ''' <see cref="Boolean">True</see> if files can be written to the path; <see cref="Boolean">False</see> otherwise.</returns>
    ''' <remarks>
    ''' We cannot always expect that the user have to correct permissions on a network share
    ''' or in the programdata folder of the current user.  As a "quick and dirty" means of
    ''' determination, we attempt to write a file by creating a random name to avoid existing
    ''' system files.
    ''' </remarks>
    Public Shared Function CanWriteFiles(ByVal path As String) As Boolean
        ' A path naming an existing file skips the test and returns False.
        If Not IO.File.Exists(path) Then
            Dim rndFileName As String = IO.Path.GetRandomFileName()
            Dim newFileName As String = IO.Path.Combine(path, rndFileName)
            Dim newFile As IO.Stream = Nothing
            Try
                newFile = IO.File.Create(newFileName)
                Return True
            Catch ex As Exception
                Return False
            Finally
                ' The stream is closed before the delete because File.Delete fails on a file with
                ' an open handle. Finally runs even after Return True.
                If newFile IsNot Nothing Then newFile.Close()
                If IO.File.Exists(newFileName) Then IO.File.Delete(newFileName)
            End Try
        End If
    End Function


    Public Shared Function FileToBase64(ByVal fullName As String) As String
        ' The whole file is read into memory. Base64 text is about 4/3 of the byte count; 3 bytes
        ' become 4 characters.
        Dim fileBytes() As Byte = My.Computer.FileSystem.ReadAllBytes(fullName)
        Dim base64 As String = System.Convert.ToBase64String(fileBytes)
        Return base64
    End Function
    Public Shared Function Base64ToFile(ByVal tempPath As String, ByVal b64 As String) As String
        ' A random name avoids clashing with existing files. The file is left in place for the
        ' caller to delete.
        Dim fullName As String = IO.Path.Combine(tempPath, IO.Path.GetRandomFileName)

        Dim fileBytes() As Byte = System.Convert.FromBase64String(b64)
        ' Passing False for append overwrites any existing file of that name.
        My.Computer.FileSystem.WriteAllBytes(fullName, fileBytes, False)

        Return fullName
    End Function
End Class

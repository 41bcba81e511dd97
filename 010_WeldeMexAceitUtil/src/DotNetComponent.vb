' Registers or unregisters a .NET assembly for COM by running regasm.exe with switches built from
' the request. The registrar is searched for beneath the framework install root read from the
' registry for the component's registry view, narrowed to the folder of the running runtime
' version. GetFrameworkPath caches that root per view for one version at a time, and FindFile
' turns any search failure into an empty result, so a missing framework surfaces as NoRegistrar.
' Text comparison makes the file-name checks case-insensitive.
Option Compare Text

Public Class DotNetComponent : Inherits ComComponent

  Public Shared ReadOnly RegAsmExecutable As String = "regasm.exe"

  Public Shared Function GetFrameworkKey(view As Microsoft.Win32.RegistryView) As Microsoft.Win32.RegistryKey
    Return Component.GetRegistryKey("SOFTWARE\Microsoft\.NETFramework", False, Microsoft.Win32.RegistryHive.LocalMachine, view)
  End Function

  Public Shared Function GetFrameworkPath(view As Microsoft.Win32.RegistryView, version As Version) As String
    ' These static locals persist across all calls. A new version empties the cache, so it holds
    ' paths for one version only, while a repeated version with a cached view returns without
    ' touching the registry.
    Static registrarVersion As Version
    Static frameworkPath As New Dictionary(Of Microsoft.Win32.RegistryView, String)
    If registrarVersion <> version Then
      registrarVersion = version
      frameworkPath.Clear()
    ElseIf frameworkPath.ContainsKey(view) Then
      Return frameworkPath(view)
    End If
    Dim framework As Microsoft.Win32.RegistryKey = Nothing
    Try
      framework = GetFrameworkKey(view)
      If framework IsNot Nothing Then 'The .NET Framework is installed
        Dim value = framework.GetValue("InstallRoot")
        If TypeOf value Is String Then
          Dim path = CStr(value)
          If version IsNot Nothing Then
            ' The folder is named from Major, Minor and Build, so 4.0.30319.42000 gives
            ' "v4.0.30319".
            path = IO.Path.Combine(path, String.Format("v{0}.{1}.{2}", version.Major, version.Minor, version.Build))
          End If
          ' Only successful lookups are cached. A missing key or a non-string InstallRoot falls
          ' through and returns Nothing, so the next call tries the registry again.
          frameworkPath(view) = path
          Return path
        End If
      End If
    Catch ex As Exception
      'Do nothing, simply return Nothing.
    Finally
      If framework IsNot Nothing Then
        framework.Close()
      End If
    End Try
  End Function

  Public Sub New(fileName As String, name As String)
    MyBase.New(fileName, name)
  End Sub

  Public Sub New(fileName As String, name As String, isOfficeAddin As Boolean)
    MyBase.New(fileName, name, isOfficeAddin)
  End Sub

  Public Sub New(fileName As String, name As String, fileLocation As Environment.FileLocationEnum)
    MyBase.New(fileName, name, fileLocation)
  End Sub

  Public Overrides ReadOnly Property Type As ComponentTypeEnum
    Get
      Return ComponentTypeEnum.dotNet
    End Get
  End Property

  Public Overrides Function Register(remove As Boolean, privilege As PrivilegeEnum, ByRef message As String) As StatusEnum
    ' The public entry always asks for /codebase and passes no extra switches.
    Return Register(remove, privilege, True, Nothing, message)
  End Function

  Private Overloads Function Register(remove As Boolean, privilege As PrivilegeEnum, codebase As Boolean, additionalParameters As String, ByRef message As String) As StatusEnum
    ' In Visual Basic this comparison is also true for Nothing, so an unset path gives NoFile.
    If FullPath = String.Empty Then
      Return StatusEnum.NoFile
    End If
    If Not IO.File.Exists(FullPath) Then
      Log.Append("Component '{0}' not found", FullPath)
      Return StatusEnum.NotFound
    End If
    'See if we can find the proper version of the .NET Framework installer, the standard .NET Framework
    'installation or the .NET Framework Software Development Kit (SDK)
    Dim searchPath = GetFrameworkPath(RegistryView, System.Environment.Version)
    ' When no root was found, the search path is Nothing, the directory search throws inside
    ' FindFile, and the result is NoRegistrar.
    Dim registrar = FindFile(searchPath, RegAsmExecutable)
    If registrar = String.Empty Then
      Log.Append("{0} not found in '{1}' or its subdirectories", RegAsmExecutable, searchPath)
      Return StatusEnum.NoRegistrar
    End If
    ' Trim turns Nothing into an empty string, so absent extras add nothing; otherwise a leading
    ' space separates them from the preceding switch.
    additionalParameters = Trim(additionalParameters)
    If additionalParameters <> String.Empty Then
      additionalParameters = " " & additionalParameters
    End If
    ' The switch order is codebase, unregister, extras, then the quoted path; with both flags set
    ' and no extras this gives /silent /nologo /codebase /unregister "<path>".
    Dim parameters = String.Format(" /silent /nologo{2}{3}{1} ""{0}""",
                                   FullPath,
                                   additionalParameters,
                                   Strings.IIf(codebase, " /codebase"),
                                   Strings.IIf(remove, " /unregister"))
    Return Run(registrar, parameters, privilege, True, message)
  End Function

  Private Function FindFile(searchPath As String, fileName As String) As String
    Try
      ' Subdirectories are included, so a copy nested below the version folder is also found, and
      ' the first exact match in enumeration order wins.
      For Each item In IO.Directory.GetFiles(searchPath, fileName, IO.SearchOption.AllDirectories)
        ' The pattern match is rechecked against the exact file name, ignoring case.
        If IO.Path.GetFileName(item) = fileName Then
          Return item
        End If
      Next
    Catch ex As Exception
      'Missing, invalid or unreadable search path: the file is treated as not found.
    End Try
    Return String.Empty
  End Function

End Class

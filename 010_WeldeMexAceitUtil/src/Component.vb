' Keeps a fixed catalog of installable components, with five .NET assemblies, four ADX add-ins and
' one COM DLL, plus shared registry helpers and the protected Run method that registers a
' component by launching an external registrar process. The shared constructor fills the catalog
' once. GetComponents and Find read it. Subclasses supply Type and Register. Run elevates through
' the shell only when admin rights are requested and missing, and maps the exit code to a
' StatusEnum value. Option Compare Text makes string comparisons such as the name match in Find
' case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Diagnostics
Imports Microsoft.Win32
Imports WeldeMex.Aceit.Util.Environment
Imports System.Security.Principal
Imports System.Security
Imports WeldeMex.Aceit.Util.StringExt

Public MustInherit Class Component
    ''' <summary>
    ''' Every failure status is negative, NotApplicable is zero, and Unknown and Success are
    ''' positive.
    ''' </summary>
    Public Enum StatusEnum
        NotPermitted = -5
        Failure = -4
        NotFound = -3
        NoFile = -2
        NoRegistrar = -1
        NotApplicable = 0
        Unknown = 1
        Success = 2
    End Enum

    Public Enum PrivilegeEnum
        User = 1
        Admin = 2
    End Enum

    Public Enum ComponentTypeEnum
        COM = 1
        dotNet = 2
        ADX = 3
        MFC = 4
        Office = 5
    End Enum
    ''' <summary>
    ''' On a 64-bit OS this gives {32, 64}; otherwise it gives only {32}.
    ''' </summary>
    Public Shared ReadOnly SupportedBitness() As Integer = Generics.IIf(Of Integer())(Util.Runtime.Is64BitOperatingSystem, New Integer() {32, 64}, {32})
    Public Shared Log As New Util.Log(WeldeMex.Aceit.Util.Log.ModeEnum.Debug)
    ''' <summary>
    ''' Read by Run: when False, Run may return Unknown instead of waiting for the registrar to
    ''' exit.
    ''' </summary>
    Public Shared WaitForRegistration As Boolean = True

    ''' <summary>
    ''' Filled only by the shared constructor. Its insertion order is the order GetComponents
    ''' returns and Find searches.
    ''' </summary>
    Private Shared sComponents As New List(Of Component)

    Shared Sub New()
        Dim dotNetComponentNames() As String = {
            "Aceit.Util.dll",
            "Aceit.Packager.dll",
            "Aceit.Librarian.dll",
            "Aceit.OfficeAddins.dll",
            "Aceit.AcesFile.dll"
        }

        For Each name As String In dotNetComponentNames
            sComponents.Add(New DotNetComponent(name, "ACEIT"))
        Next

        sComponents.Add(New AdxComponent("POST",
                                         {OfficeApplication.InternalName.Excel,
                                          OfficeApplication.InternalName.Word}))

        sComponents.Add(New AdxComponent("InflationUtility",
                                         {OfficeApplication.InternalName.Excel}))

        sComponents.Add(New AdxComponent("CO$TAT",
                                         {OfficeApplication.InternalName.Excel}))

        sComponents.Add(New AdxComponent("JACS",
                                         {OfficeApplication.InternalName.MSProject}))

        sComponents.Add(New ComComponent("CostatEngine.dll", "CO$TAT"))
    End Sub

    Public Shared Function GetComponents() As Component()
        Return sComponents.ToArray
    End Function

    ''' <summary>
    ''' Returns the first catalog entry that is of type C and whose Name matches case-insensitively,
    ''' or Nothing when none matches.
    ''' </summary>
    Public Shared Function Find(Of C As Component)(name As String) As C
        For Each item As Component In sComponents
            If TypeOf item Is C AndAlso
               item.Name = name Then

                Return item
            End If
        Next

        Return Nothing
    End Function

    Public Shared Function GetRegistryView(bitness As Integer) As RegistryView
        ' Any bitness other than 32, such as 64 or 0, selects the 64-bit view.
        Return Generics.IIf(Of RegistryView)(bitness = 32, RegistryView.Registry32, RegistryView.Registry64)
    End Function

    ''' <summary>
    ''' Returns Nothing for an undefined hive or view, a missing key, or any exception. The Finally
    ''' block keeps the log indentation balanced on every path.
    ''' </summary>
    Public Shared Function GetRegistryKey(path As String, writable As Boolean, hive As RegistryHive, view As RegistryView) As RegistryKey
        Log.Indent()
        Try
            If [Enum].IsDefined(hive) AndAlso [Enum].IsDefined(view) Then
                Log.Append("Opening {3}\{2}\{0}{1}",
                           path,
                           Strings.IIf(writable, " for writing"),
                           "HK" & [Enum].GetEnumAcronym(hive), view.ToString)

                ' Environment.Registry.OpenSubKey creates the key when writable is True, and
                ' throws EnvironmentException when it gets no key; the general Catch below turns
                ' that into Nothing.
                Dim regKey As RegistryKey = Environment.Registry.OpenSubKey(RegistryKey.OpenBaseKey(hive, view), path, writable)
                If regKey Is Nothing Then
                    Log.AppendIndented("- Key not found")
                End If

                Return regKey
            Else
                Return Nothing
            End If
        Catch ex As SecurityException
            Log.AppendIndented("- Security exception accessing key: {0}", ex.Message)
            Return Nothing
        Catch ex As Exception
            Log.AppendIndented("- Error accessing key: {0}", ex.Message)
            Return Nothing
        Finally
            Log.Unindent()
        End Try
    End Function

    ''' <summary>
    ''' For example, CurrentUser with "CLSID", "X" gives "SOFTWARE\CLASSES\CLSID\X". ClassesRoot
    ''' already is the classes view, so it gets no prefix.
    ''' </summary>
    Public Shared Function GetMappedClassesPath(hive As RegistryHive, ParamArray paths() As String) As String
        Dim result As String

        If hive = RegistryHive.ClassesRoot Then
            result = CombineRegistryPath(paths)
        Else
            result = CombineRegistryPath(Util.Array.Combine(
                                            {"SOFTWARE", "CLASSES"},
                                            paths))
        End If

        Return result
    End Function

    Public Shared Function CombineRegistryPath(ParamArray paths() As String) As String
        Return Strings.AutoJoin("\", paths)
    End Function

    Sub New(fileName As String, name As String, isOfficeAddin As Boolean, fileLocation As FileLocationEnum)
        mName = name
        mFileName = fileName
        mFileLocation = fileLocation
        Me.IsOfficeAddin = isOfficeAddin
    End Sub
    Private mName As String
    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Private mFileName As String
    Private mFileLocation As FileLocationEnum
    Public ReadOnly Property FullPath() As String
        Get
            Return System.IO.Path.Combine(Util.Environment.FileLocations.Path(mFileLocation), mFileName)
        End Get
    End Property

    Public ReadOnly Property FileName() As String
        Get
            Return mFileName
        End Get
    End Property

    Public ReadOnly Property FileLocation() As FileLocationEnum
        Get
            Return mFileLocation
        End Get
    End Property

    ''' <summary>
    ''' An empty FullPath counts as not existing, without touching the file system.
    ''' </summary>
    Public ReadOnly Property Exists() As Boolean
        Get
            Return (Me.FullPath <> String.Empty AndAlso
                    File.Exists(Me.FullPath))
        End Get
    End Property

    Public Property Bitness As Integer = 32
    Public Property IsOfficeAddin As Boolean = False

    Public MustOverride ReadOnly Property Type() As ComponentTypeEnum

    Public MustOverride Function Register(remove As Boolean, privilege As PrivilegeEnum, ByRef message As String) As StatusEnum

    Protected Function Run(registrar As String, parameters As String, privilege As PrivilegeEnum, ByRef message As String) As StatusEnum
        Log.Append("Run {0}{1}", registrar, parameters)

        ' Elevation is requested only when Admin privilege is asked for and the current identity
        ' is not already in the Administrators role; otherwise the registrar runs directly.
        Dim adminUser As Boolean = New WindowsPrincipal(WindowsIdentity.GetCurrent).IsInRole(WindowsBuiltInRole.Administrator)
        Dim asAdmin As Boolean = (privilege = PrivilegeEnum.Admin) AndAlso (Not adminUser)

        'Create and start the process
        Dim registrarProcess As New Process
        With registrarProcess.StartInfo
            .FileName = registrar
            .Arguments = parameters
            .CreateNoWindow = True
            ' The "runas" verb works only with UseShellExecute True. Without elevation, shell
            ' execute is off so that CreateNoWindow takes effect.
            .Verb = IIf(asAdmin, "runas", String.Empty)
            .UseShellExecute = Generics.IIf(Of Boolean)(asAdmin, True, False)
        End With

        Try
            registrarProcess.Start()

            'Registry operations are very fast. Wait for completion to improve
            'reliability and prevent possible multiple registration collisions
            If WaitForRegistration Then
                registrarProcess.WaitForExit()
            ElseIf Not registrarProcess.HasExited Then
                Log.Append("Process still running; exit code not yet available")
                Return StatusEnum.Unknown
            End If

            ' For example, exit code 5 is logged as 0x5.
            Log.Append("Process completed with exit code 0x{0:X}", registrarProcess.ExitCode)

            If registrarProcess.ExitCode = 0 Then
                Return StatusEnum.Success
            Else
                ' The numeric exit code is converted to text, so exit code 5 gives the message
                ' "5".
                message = registrarProcess.ExitCode
                Return StatusEnum.Failure
            End If
        Catch ex As Exception
            Log.Append(ex.Message)

            ' Native error 1223 (ERROR_CANCELLED) is raised when the elevation prompt is declined,
            ' and is reported as NotPermitted rather than Failure.
            If TypeOf ex Is System.ComponentModel.Win32Exception AndAlso
               DirectCast(ex, System.ComponentModel.Win32Exception).NativeErrorCode = 1223 Then
                Return StatusEnum.NotPermitted
            Else
                message = ex.Message
                Return StatusEnum.Failure
            End If
        Finally
            ' Runs on every return path, including the early Unknown return. Disposing the Process
            ' object releases the handle but does not stop a registrar that is still running.
            registrarProcess.Dispose()
        End Try
    End Function

End Class

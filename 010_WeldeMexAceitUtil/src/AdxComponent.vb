' Registers or unregisters an add-in library by running a registrator executable found on the
' component's search paths, then reads that tool's log to decide the outcome. The constructor
' derives the library file name, ProgId and description from the given name and the assembly
' version. Register deletes the previous registrator log before the run so that only the new run's
' output is read. IsOfficeRunning matches running processes against the host executables and, if
' allowed, asks the user through KillProcess to close a matching host.
Option Compare Text
Imports System.IO
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Util.Environment
Imports WeldeMex.Aceit.Util.Environment.OfficeApplication

''' <summary>
''' Represents a .NET library (dll) which may be installed in either the
''' 32-bit environment or the 64-bit environment.
''' </summary>
Public Class AdxComponent
    Inherits ComComponent

    Public Shared ReadOnly RegistratorExecutable As String = "adxregistrator.exe"
    Public Shared ReadOnly LogPath As String = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal), "Add-in Express")
    Public Shared ReadOnly LoaderLog As New LogInfo(Path.Combine(LogPath, "adxloader.log"))
    Public Shared ReadOnly RegistratorLog As New LogInfo(Path.Combine(LogPath, "adxregistrator.log"))

    Public Shared Function GetLoaderName(bitness As Integer) As String
        ' A bitness of 32 gives "adxloader.dll"; any other value, such as 64, gives
        ' "adxloader64.dll".
        Return String.Format("adxloader{0}.dll", Strings.IIf(bitness = 32, String.Empty, bitness.ToString))
    End Function

    Public Shared Function GetProperName(ByVal name As String) As String
        ' Illegal characters are stripped first, then each "$" becomes "S", then the text is put
        ' into proper case.
        Return StrConv(Replace(Files.StripIllegalCharacters(name), "$", "S"), VbStrConv.ProperCase)
    End Function

#Region " ********** Private Data **********"

    'The "internal" name, may be different from the actual assembly name
    Private mInternalName As String
    Private mDescription As String
    Private mHosts() As OfficeApplication.InternalName
    Private mProgId As String

#End Region

    Public Sub New(ByVal name As String, ByVal ParamArray hosts() As OfficeApplication.InternalName)
        ' The library file name is built from the proper-cased name, so a component named "tool"
        ' looks for "Tool.AddIn.dll".
        MyBase.New(String.Format("{0}.AddIn.dll", GetProperName(name)), name, True)
        mInternalName = GetProperName(name)
        ' The ProgId joins the internal name, the assembly version with its dots stripped, and a
        ' fixed suffix. For example, "Tool" with version "1.2.3" gives "Tool123AddIn.AddinModule".
        mProgId = String.Format("{0}{1}AddIn.AddinModule", mInternalName, Strings.Strip(Runtime.GetAssemblyVersion, "."c))
        mDescription = String.Format("{0} {1} Office Addin", name, Runtime.GetAssemblyVersion)
        mHosts = hosts
    End Sub

    Public Overrides ReadOnly Property Type() As ComponentTypeEnum
        Get
            Return ComponentTypeEnum.ADX
        End Get
    End Property

    Public Overrides ReadOnly Property ProgId As String
        Get
            Return mProgId
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return mDescription
        End Get
    End Property

    ''' <summary>
    ''' Gets the Hosts
    ''' </summary>
    Public ReadOnly Property Hosts() As OfficeApplication.InternalName()
        Get
            Return mHosts
        End Get
    End Property

    Public ReadOnly Property LoaderName() As String
        Get
            Return GetLoaderName(Bitness)
        End Get
    End Property

    ''' <summary>
    ''' Register the component.
    ''' </summary>
    ''' <param name="remove">True to remove registration (if supported), false otherwise.</param>
    ''' <param name="privilege">The privilege level to use to run the registrator.</param>
    ''' <param name="message">Any error message to return.</param>
    ''' <returns>The status of the registration; 
    ''' Foundation.Components.Component.StatusEnum.Success signifies success.</returns>
    Public Overrides Function Register(ByVal remove As Boolean, _
                                        ByVal privilege As PrivilegeEnum, _
                                        ByRef message As String) As StatusEnum

        ' Deleting the log before the run means any log found afterwards was written by this run
        ' and not by an earlier one.
        RegistratorLog.Delete()
        If Me.FullPath = String.Empty Then Return StatusEnum.NoFile
        If Not File.Exists(Me.FullPath) Then
            Log.Append("Component '{0}' not found", Me.FullPath)
            Return StatusEnum.NotFound
        End If
        Dim searchPaths() As String = Me.GetSearchPaths
        Dim exePath As String = Files.Find(RegistratorExecutable, searchPaths)
        If exePath = String.Empty Then
            Log.Append("'{0}' not found in '{1}'", RegistratorExecutable, String.Join("', '", searchPaths))
            Return StatusEnum.NoRegistrar
        End If
        ' With remove True and admin privilege this gives ` /uninstall="<path>"
        ' /privileges=admin`. Otherwise the switch is ` /install=` and the privilege is "user".
        Dim arguments As String = String.Format(" /{2}install=""{0}"" /privileges={1}", Me.FullPath, Strings.IIf(privilege = PrivilegeEnum.Admin, "admin", "user"), Strings.IIf(remove, "un"))
        Dim status As StatusEnum = MyBase.Run(exePath, arguments, privilege, message)
        ' Run results of -4 or lower are returned as they are, without consulting the log.
        If status <= -4 Then Return status

        If Not RegistratorLog.Exists Then
            Log.Append("Registrator log not available")
            Return StatusEnum.Unknown
        End If
        Dim logStatus As String = Nothing
        ' The status is parsed from the line returned by GetLine(-2). The first 14 characters are
        ' dropped before the text is matched. An empty line leaves logStatus as Nothing, which
        ' leads to the Unknown branch.
        Dim lastLine As String = RegistratorLog.GetLine(-2)
        If lastLine <> String.Empty Then logStatus = lastLine.Substring(14)
        If Strings.StartsWith(logStatus, "Success") Then
            Log.Append("Registrator reports success")
            Return StatusEnum.Success
        ElseIf Strings.StartsWith(logStatus, "Error: ") Then
            ' Only the text after "Error: " is passed back to the caller in message.
            message = Strings.TrimPrefix(logStatus, "Error: ")
            Log.Append(message)
            Return StatusEnum.Failure
        Else
            Log.Append(Strings.AutoSelect(logStatus, "Registrator status could not be determined"))
            Return StatusEnum.Unknown
        End If

    End Function

    Public Function GetSearchPaths() As String()
        Dim searchPaths As New List(Of String)
        ' Trailing separators are removed so that the duplicate check below compares the two roots
        ' in the same form.
        Dim localMachineRoot As String = Files.StripPathSeaprator(FileLocations.Path(FileLocationEnum.AppRoot))
        searchPaths.Add(localMachineRoot)
        Dim defaultAppRoot As String = Files.StripPathSeaprator(Files.GetLocalPath)
        ' The application root is always searched first. The local path is added only when it
        ' differs from that root.
        If Not searchPaths.Contains(defaultAppRoot) Then searchPaths.Add(defaultAppRoot)
        Return searchPaths.ToArray
    End Function

    Private Function IsOfficeRunning(ByVal mayKill As Boolean) As Boolean

        ' names and exes are built from mHosts in the same order, so an index found in exes
        ' selects the matching display name.
        Dim names() As String = Convert.ToStringArray(mHosts, AddressOf OfficeApplication.GetDisplayName)
        Dim exes() As String = Convert.ToStringArray(mHosts, AddressOf OfficeApplication.GetExecutableName)
        'Must close office before registration
        For Each p As Process In Process.GetProcesses
            ' ProcessName has no extension, so ".exe" is appended before matching against the host
            ' executables.
            Dim index As Integer = Strings.FindCaseInsensitive(exes, String.Format("{0}.exe", p.ProcessName))
            If index >= 0 Then 'Found an office process
                Dim title As String = names(index)
                ' Returns True as soon as a host process is found when killing is not allowed. If
                ' the user declines to close a host, scanning continues with the remaining
                ' processes.
                If Not mayKill OrElse Me.KillProcess(p, title) Then Return True
            End If
        Next
        Return False

    End Function

    Private Function KillProcess(ByVal process As Process, ByVal title As String) As Boolean
        Const fmt As String = "{0} must be closed before you can register one or more of your selected components, do you want us to close {0} for you? All unsaved changes will be lost."
        ' Answering Yes ends the process at once, discarding any unsaved work.
        If MsgBox(String.Format(fmt, title), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, title) = MsgBoxResult.Yes Then
            process.Kill()
            Return True
        Else
            Return False
        End If
    End Function

End Class

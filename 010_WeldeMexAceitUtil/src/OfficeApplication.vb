' Drives Office applications through COM by resolving an application kind from a value, reading
' Office registry data, and managing one live application instance per subclass object. Shared
' helpers turn an enum value, string, OfficeApplication or interop Type into an InternalName,
' which then gives display names, executable names and install roots. Restart gets the instance
' from the subclass's _GetInstance, Close quits and releases it, and Initialize prepares it once
' it is running. The live instance is held by the subclass behind _Application, and the visibility
' setting is cached here until that instance exists. MfcApplication registers an executable
' component by running it with a registration switch.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.Diagnostics.Process
Imports Microsoft.Win32

Public MustInherit Class OfficeApplication
    Inherits ComComponent

    ''' <summary>
    ''' Values start at 1, so 0 is free to mean "not recognized"; every lookup below returns 0 when
    ''' it cannot resolve an item.
    ''' </summary>
    Public Enum InternalName
        ''' <exclude/>
        Excel = 1
        ''' <exclude/>
        Word
        ''' <exclude/>
        MSProject
        ''' <exclude/>
        PowerPoint
    End Enum

    Public Shared ReadOnly OfficeNamespace As String = "Microsoft.Office.Interop"
    Public Shared ReadOnly ClassName As String = "Application"

    '''<exclude />
    Public Shared Function GetInternalName(ByVal item As Object) As OfficeApplication.InternalName
        ' Each accepted input kind is tried in turn, and any other kind falls through to 0;
        ' ParseEnum is given 0 as its fallback for text that does not parse.
        If TypeOf item Is OfficeApplication.InternalName Then
            Return DirectCast(item, OfficeApplication.InternalName)
        End If

        If TypeOf item Is String Then
            Return [Enum].ParseEnum(Of InternalName)(DirectCast(item, String), 0)
        End If

        If TypeOf item Is OfficeApplication Then
            Return [Enum].ParseEnum(Of InternalName)(CType(item, OfficeApplication).Name, 0)
        End If

        If TypeOf item Is Type Then
            ' For an interop Type, the namespace part that GetNamespace yields relative to
            ' OfficeNamespace is parsed as the enum name.
            Return [Enum].ParseEnum(Of InternalName)(GetNamespace(item, OfficeNamespace), 0)
        End If

        Return 0
    End Function

    '''<exclude />
    Public Shared Function GetDisplayName(ByVal item As Object) As String
        Dim name As OfficeApplication.InternalName = GetInternalName(item)

        ' MSProject is the only member whose display name differs from its enum name.
        If name = InternalName.MSProject Then
            Return "Project"
        End If

        ' The IsDefined check turns the unrecognized value 0 into Nothing instead of the text "0".
        If [Enum].IsDefined(name) Then
            Return name.ToString
        End If

        Return Nothing
    End Function

    '''<exclude />
    Public Shared Function GetExecutableName(ByVal item As Object) As String
        Select Case GetInternalName(item)
            Case InternalName.Excel
                Return "Excel.exe"
            Case InternalName.MSProject
                Return "Winproj.exe"
            Case InternalName.PowerPoint
                Return "Powerpnt.exe"
            Case InternalName.Word
                Return "Winword.exe"
        End Select

        Return Nothing
    End Function

    '''<exclude />
    Public Shared Function GetInstallRoot(ByVal item As Object, ByVal version As String) As String
        ' In VB a Nothing string equals String.Empty, so an unresolved item skips the registry
        ' lookup and the function returns Nothing.
        Dim displayName As String = GetDisplayName(item)
        If displayName <> String.Empty Then
            Dim hKey As RegistryKey = Nothing
            Try
                ' The format puts the version before the display name; for example, Excel with
                ' version "16.0" reads SOFTWARE\Microsoft\Office\16.0\Excel\InstallRoot from the
                ' 32-bit view of HKLM.
                hKey = Component.GetRegistryKey(String.Format("SOFTWARE\Microsoft\Office\{1}\{0}\InstallRoot", displayName, version), False, RegistryHive.LocalMachine, RegistryView.Registry32)
                If hKey IsNot Nothing Then
                    Dim value As Object = hKey.GetValue("Path")
                    If TypeOf value Is String Then
                        Return value
                    End If
                End If
            Catch ex As Exception
            Finally
                ' The Finally block closes the key even after the early Return; exceptions are
                ' swallowed, so any failure or a non-string value yields Nothing.
                If hKey IsNot Nothing Then
                    hKey.Close()
                End If
            End Try
        End If
    End Function

    '''<exclude />
    Public Shared Function InferBitness() As Integer
        Dim name As OfficeApplication.InternalName
        ' Members are probed in declaration order (Excel, Word, MSProject, PowerPoint), and the
        ' first positive bitness wins; if none is found the function returns 0.
        For Each name In [Enum].GetValues(Of OfficeApplication.InternalName)()
            Dim bitness As Integer
            bitness = ComComponent.InferBitness(ComComponent.GetProgId(name.ToString, ClassName), RegistryHive.ClassesRoot)
            If bitness > 0 Then
                Return bitness
            End If
        Next

    End Function

    ''' <summary>
    ''' The CLSID is read once in the constructor, and the ClassId override returns this cached
    ''' copy.
    ''' </summary>
    Private mClassId As String
    ''' <summary>
    ''' Default means "ask the live instance"; any other value is a requested visibility held while
    ''' there is no instance to apply it to.
    ''' </summary>
    Private mWeThinkItsVisible As TriState = TriState.Default


    Protected Sub New(ByVal applicationType As Type)
        MyBase.New(GetExecutableName(applicationType), _
            applicationType, _
            OfficeNamespace, _
            Environment.FileLocationEnum.Office)

        Log.Append("Reading {0}'s COM registration", DisplayName)
        mClassId = MyBase.ClassId
        If mClassId <> String.Empty Then
            Log.AppendIndented("    + CLSID = '{0}'", mClassId)
        End If
    End Sub

#Region " Properties "

    ''' <seealso cref="WasRunning"/>
    Public Property WasRunning() As Boolean
        Get
            Return _WasRunning
        End Get
        Set(ByVal Value As Boolean)
            _WasRunning = Value
        End Set
    End Property
    Private _WasRunning As Boolean

    ''' <seealso cref="PreferVersion"/>
    Public Property PreferVersion() As String
        Get
            Return _PreferVersion
        End Get
        Set(ByVal Value As String)
            _PreferVersion = Value
        End Set
    End Property
    Private _PreferVersion As String

    '''<exclude />
    Public ReadOnly Property DisplayName() As String
        Get
            ' TypeName gives the runtime class name of the concrete subclass, not
            ' "OfficeApplication".
            Return TypeName(Me)
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return Me.Version(_Application)
        End Get
    End Property

    Public ReadOnly Property Caption() As String
        Get
            Return Caption(_Application)
        End Get
    End Property

    Public Property IsVisible() As TriState
        Get
            ' The live instance is read only when nothing is cached; otherwise the cached request
            ' is returned, which is Default before any request.
            If mWeThinkItsVisible = TriState.Default _
                AndAlso _Application IsNot Nothing Then

                Return CType(IsVisible(_Application), TriState)

            End If

            Return mWeThinkItsVisible
        End Get

        Set(ByVal Value As TriState)
            ' Without an instance the value is only stored. Restart passes IsVisible ByRef to
            ' _GetInstance, so the stored value reaches the new instance and the result comes back
            ' through this setter.
            If Value = TriState.Default OrElse _Application Is Nothing Then
                mWeThinkItsVisible = Value
                Return
            End If

            If Value = TriState.True Then
                ' If the live state disagrees with the cached one, for example cached False but
                ' the window is shown, the application is hidden first so that the following show
                ' is a real change.
                If Not IsVisible(_Application) = CType(Me.IsVisible, Boolean) Then
                    IsVisible(_Application) = False
                End If

                IsVisible(_Application) = True
                ' Resetting the cache to Default makes later reads report the live state again.
                mWeThinkItsVisible = TriState.Default

                Return
            End If

            IsVisible(_Application) = False
            mWeThinkItsVisible = TriState.Default
        End Set
    End Property

    Public Overrides ReadOnly Property Type() As Component.ComponentTypeEnum
        Get
            Return ComponentTypeEnum.Office
        End Get
    End Property

    Public Overrides ReadOnly Property ClassId() As String
        Get
            Return mClassId
        End Get
    End Property

    ''' <summary>
    ''' The name of this Office application's entry in the Windows Registry
    ''' </summary>
    Public Overridable ReadOnly Property RegistryName() As String
        Get
            ' Defaults to Name; a subclass overrides this when its registry key name differs.
            Return Me.Name
        End Get
    End Property

    Public MustOverride ReadOnly Property Path() As String
    Public MustOverride ReadOnly Property Version(ByVal instance As Object) As String
    Public MustOverride ReadOnly Property Caption(ByVal instance As Object) As String
    Public MustOverride Property IsVisible(ByVal instance As Object) As Boolean

    Protected MustOverride Property _Application() As Object

#End Region

    Public Function Restart() As Boolean
        ' Three cases. With no instance, start one without preferring a new process. With an
        ' instance this object started, Close it and prefer a new one. Otherwise return False.
        ' Because of AndAlso, Close is never called on an application that was already running.
        If _Application Is Nothing Then
            Log.Append("Start application")
            ' WasRunning and IsVisible are passed ByRef, so _GetInstance reports through their
            ' setters whether it attached to an existing process and how visible that process is.
            Me._Application = _GetInstance(False, Me.WasRunning, Me.IsVisible)
        ElseIf Not WasRunning AndAlso Close() Then
            Log.Append("Restart application")
            _Application = Nothing
            Me._Application = _GetInstance(True, Me.WasRunning, Me.IsVisible)
        Else
            Return False
        End If

        If _Application IsNot Nothing Then
            Log.Append("Using '{0}'", Caption)
            Log.AppendIndented("Version = {0}, {1}-bit", Version, Bitness)
            Log.AppendIndented("Path = '{0}'", Path)
            Log.AppendIndented("Visible = {0}", IsVisible)

            Return True
        End If

        Return False
    End Function

    Public Function GetInstances(Of ApplicationType)( _
        ByVal excludeCurrent As Boolean, _
        ByVal excludeNotVisible As Boolean _
    ) As ApplicationType()

        Dim result As List(Of ApplicationType) = New List(Of ApplicationType)
        ' The subclass lists the instances, keeping only those that pass IsPreferredVersion; the
        ' filters below then act by reference identity with the current instance and by live
        ' visibility.
        Dim instances As ApplicationType() = _GetInstances(Of ApplicationType)(AddressOf Me.IsPreferredVersion(Of ApplicationType))
        If Not instances Is Nothing Then
            If Not excludeCurrent AndAlso Not excludeNotVisible Then
                result.AddRange(instances)
            Else
                Dim current As Object = _Application
                Dim instance As ApplicationType
                For Each instance In instances
                    If excludeCurrent AndAlso CObj(instance) Is current Then
                        ' skip
                    ElseIf excludeNotVisible AndAlso Not Me.IsVisible(instance) Then
                        ' skip
                    Else
                        result.Add(instance)
                    End If
                Next
            End If
        End If

        ' An empty array, never Nothing, is returned when there are no matches.
        Return result.ToArray()
    End Function

    Public Function GetCurrentInstance(Of ApplicationType)() As ApplicationType
        Dim current As Object = _Application
        ' Returns the type's default, Nothing for reference types, when there is no instance or it
        ' is not of the requested type.
        If TypeOf current Is ApplicationType Then
            Return DirectCast(current, ApplicationType)
        End If
    End Function

    Public Function Close() As Boolean
        Log.Append("Quitting application")
        ' Without an instance this returns False, which makes Restart report failure; otherwise
        ' _Quit runs before _Release, and the release result is what Restart checks.
        If _Application IsNot Nothing Then
            _Quit()
            Return _Release()
        End If
    End Function


    Protected MustOverride Sub _Quit()
    Protected MustOverride Sub _EnsureUserFile()
    Protected MustOverride Function _Release() As Boolean
    Protected MustOverride Function _FindAddIn(ByVal instance As Object, ByVal progId As String) As Object

    Protected MustOverride Function _GetInstance( _
        ByVal preferNew As Boolean, _
        ByRef wasRunning As Boolean, _
        ByRef isVisible As TriState _
    ) As Object

    Protected MustOverride Function _GetInstances(Of ApplicationType)( _
        ByVal selects As Generics.SelectionDelegate(Of ApplicationType) _
    ) As ApplicationType()



    Public Function FindAddIn(Of AddinType)(ByVal progId As String) As AddinType
        Return FindAddIn(Of AddinType)(_Application, progId)
    End Function

    Public Function FindAddIn(Of AddinType)(ByVal instance As Object, ByVal progId As String) As AddinType
        Dim addin As Object
        addin = _FindAddIn(instance, progId)
        ' A missing add-in or one of another type gives the default value rather than an
        ' exception.
        If TypeOf addin Is AddinType Then
            Return DirectCast(addin, AddinType)
        End If
    End Function

    Public Overridable Sub Initialize()
        If Not _Application Is Nothing Then
            ' A process this object started may not have its initial user file yet, so
            ' _EnsureUserFile runs only in that case.
            If Me.WasRunning Then
                Log.Append("Application was already running, no further action required")
            Else
                Log.Append("Application was not running, need to make sure that initial user file exists")
                _EnsureUserFile()
            End If

            ' Failures while reading or setting visibility are logged and swallowed, so Initialize
            ' does not throw for them.
            Try
                Log.Append("Checking application visibility")
                If Me.IsVisible = TriState.True Then
                    Log.Append("    + Application is already visibile")
                Else
                    Log.Append("Making application visible")
                    Me.IsVisible = TriState.True
                End If
            Catch ex As Exception
                Log.Append("    - Error setting visibility")
            End Try
        End If
    End Sub

    Public Function GetDisabledItemsKey(ByVal writable As Boolean) As RegistryKey
        ' For example, RegistryName "Excel" and Version "16.0" give
        ' Software\Microsoft\Office\16.0\Excel\Resiliency\DisabledItems in HKCU's 32-bit view;
        ' Version is read from the live instance.
        Return GetRegistryKey(String.Format("Software\Microsoft\Office\{1}\{0}\Resiliency\DisabledItems", Me.RegistryName, Me.Version), writable, RegistryHive.CurrentUser, RegistryView.Registry32)
    End Function

    Public Function GetAddinsKey(ByVal progId As String, ByVal writable As Boolean) As RegistryKey
        ' Unlike the disabled-items key, this path has no version segment:
        ' Software\Microsoft\Office\<RegistryName>\Addins\<progId>.
        Return GetRegistryKey(String.Format("Software\Microsoft\Office\{0}\Addins\{1}", Me.RegistryName, progId), writable, RegistryHive.CurrentUser, RegistryView.Registry32)
    End Function

    Protected Function IsPreferredVersion(Of ApplicationType)(ByVal instance As ApplicationType) As Boolean
        ' An unset PreferVersion (Nothing or empty) accepts every instance; under Option Compare
        ' Text the version match ignores case.
        If PreferVersion = String.Empty Then
            Return True
        ElseIf PreferVersion = Me.Version(instance) Then
            Return True
        Else
            Return False
        End If
    End Function
End Class

Public Class MfcApplication
    Inherits Component

    Public Sub New(ByVal fileName As String, ByVal name As String)
        MyBase.New(fileName, name, False, Environment.FileLocationEnum.AppRoot)
    End Sub

    Public Sub New(ByVal fileName As String, ByVal name As String, ByVal fileLocation As Environment.FileLocationEnum)
        MyBase.New(fileName, name, False, fileLocation)
    End Sub

    Public Overrides ReadOnly Property Type() As Component.ComponentTypeEnum
        Get
            Return ComponentTypeEnum.MFC
        End Get
    End Property

    '''<exclude/>
    Public Overrides Function Register(ByVal remove As Boolean, ByVal privilege As PrivilegeEnum, ByRef message As String) As StatusEnum
        ' NoFile means no path was configured and NotFound means the path does not exist; only an
        ' existing file is run.
        If Me.FullPath = String.Empty Then
            Return StatusEnum.NoFile
        End If

        If Not System.IO.File.Exists(Me.FullPath) Then
            Log.Append("Component '{0}' not found", Me.FullPath)
            Return StatusEnum.NotFound
        End If

        ' The switch text is built from remove through Strings.IIf, and the executable runs with
        ' the requested privilege, with message passed on to Run.
        Return Run(Me.FullPath, String.Format(" /{0}regserver", Strings.IIf(remove, "un")), privilege, message)
    End Function
End Class

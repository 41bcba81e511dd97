' Manages COM class registrations for an installable component. It derives ProgIDs from .NET types
' and namespaces, resolves ProgIDs to CLSIDs and server paths in the registry across hives and
' 32/64-bit views, deletes class keys, registers or unregisters the file through regsvr32, and
' finds or creates live COM objects. Most shared helpers swallow exceptions and return Nothing,
' False or an empty array, so callers test results instead of catching. Instance members build the
' ProgID from fields set by the type-based constructor and pass it, with a view derived from
' Bitness, into the shared lookups. Option Compare Text makes every = and <> string comparison
' here case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Runtime.InteropServices.ComTypes
Imports WeldeMex.Aceit.Util.Com
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util.Environment

Public Class ComComponent
    Inherits Component

    ''' <summary>
    ''' Filled only by the constructor that takes a Type; the other constructors leave these
    ''' Nothing, so the base ProgId is meaningful only for instances built that way unless a derived
    ''' class overrides it.
    ''' </summary>
    Protected mBaseNamespace As String
    Protected mTypeName As String
    Protected mClassName As String

    ''' <summary>
    ''' Strips the root namespace prefix plus its dot, whether or not the root already ends in one:
    ''' namespace "A.B.C" with root "A.B" or "A.B." both give "C". A namespace equal to the root, or
    ''' not under it, is returned whole.
    ''' </summary>
    Public Shared Function GetNamespace(ByVal type As Type, ByVal rootNamespace As String) As String

        ' A Nothing root compares equal to String.Empty under VB string rules, so it takes the
        ' Else branch rather than failing.
        If rootNamespace <> String.Empty AndAlso type.Namespace.StartsWith(If(rootNamespace.EndsWith("."), rootNamespace, rootNamespace & ".")) Then
            Return type.Namespace.Substring(rootNamespace.Length + Generics.IIf(Of Integer)(rootNamespace.EndsWith("."), 0, 1))
        Else
            Return type.Namespace
        End If

    End Function

    Public Shared Function GetProgId(ByVal type As Type, ByVal rootNamespace As String) As String

        Return GetProgId(GetNamespace(type, rootNamespace), type.Name)

    End Function

    Public Shared Function GetProgId(ByVal typeName As String, ByVal className As String) As String

        Return String.Format("{0}.{1}", typeName, className)

    End Function

    ''' <summary>
    ''' With an empty version the result matches the two-part overload; otherwise the version is
    ''' passed through Strings.Strip before being appended as a third part.
    ''' </summary>
    Public Shared Function GetProgId(ByVal typeName As String, ByVal className As String, ByVal version As String) As String

        If version <> String.Empty Then
            Return String.Format("{0}.{1}.{2}", typeName, className, Strings.Strip(version, ".0"))
        Else
            Return String.Format("{0}.{1}", typeName, className)
        End If

    End Function

    ''' <summary>
    ''' Reads the default value of &lt;classes&gt;\&lt;progId&gt;\CLSID in the given hive and view.
    ''' It returns Nothing when the key is missing, the value is not a string, or any error occurs.
    ''' </summary>
    Public Shared Function GetGuid(ByVal progId As String, ByVal view As RegistryView, ByVal hive As RegistryHive) As String

        Dim key As RegistryKey = Nothing
        Try
            key = GetRegistryKey(GetMappedClassesPath(hive, New String() {progId, "CLSID"}), False, hive, view)
            If key IsNot Nothing Then
                Dim value = key.GetValue(String.Empty)
                If TypeOf value Is String Then
                    Return CStr(value)
                End If
            End If
        Catch ex As Exception
        Finally
            If key IsNot Nothing Then
                key.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Only checks for braces, not the digits inside; Nothing and "" give False without throwing
    ''' because of the short-circuit.
    ''' </summary>
    Public Shared Function IsGuidFormat(ByVal value As String) As Boolean

        Return value <> String.Empty AndAlso value.StartsWith("{") AndAlso value.EndsWith("}")

    End Function

    ''' <summary>
    ''' Accepts either a ProgID or a braced CLSID. For a ProgID, the CLSID is read from under the
    ''' ProgID key before anything is deleted, because deleting that key first would lose it.
    ''' Returns True only when every requested delete succeeded.
    ''' </summary>
    Public Shared Function DeleteClassKey(ByVal name As String, ByVal hive As RegistryHive, ByVal view As RegistryView) As Boolean

        Dim classes As String = GetMappedClassesPath(hive)

        Dim classesKey As RegistryKey = Nothing
        Try
            classesKey = GetRegistryKey(classes, True, hive, view)
            If classesKey IsNot Nothing Then
                ' Paired with the Unindent in the outer Finally, which runs only when classesKey
                ' was opened, keeping log indentation balanced even on the early Return False.
                Log.Indent()

                Dim progIdKey As String = Nothing
                Dim clsIdKey As String = Nothing
                If IsGuidFormat(name) Then
                    clsIdKey = name
                Else
                    progIdKey = name

                    Dim keyProgIdClsId As RegistryKey = Nothing
                    Try
                        ' If the ProgID has no CLSID subkey, OpenSubKey gives Nothing and GetValue
                        ' throws; the empty Catch leaves clsIdKey unset, so only the ProgID key is
                        ' deleted.
                        keyProgIdClsId = classesKey.OpenSubKey(CombineRegistryPath(New String() {progIdKey, "CLSID"}), True)
                        Dim value = keyProgIdClsId.GetValue(String.Empty)
                        If TypeOf value Is String Then
                            clsIdKey = CStr(value)
                        End If
                    Catch ex As Exception
                    Finally
                        If keyProgIdClsId IsNot Nothing Then
                            keyProgIdClsId.Close()
                            keyProgIdClsId = Nothing
                        End If
                    End Try
                End If

                If progIdKey = String.Empty AndAlso clsIdKey = String.Empty Then
                    Return False
                End If

                Try
                    Log.Indent()

                    If progIdKey <> String.Empty Then
                        Log.Append("Deleting '{0}'", progIdKey)
                        ' Passing True makes a missing key throw, which is logged below and makes
                        ' the function fall through to Return False.
                        classesKey.DeleteSubKeyTree(progIdKey, True)
                        Log.AppendIndented("+ Success")
                    End If

                    If clsIdKey <> String.Empty Then
                        Dim clsIdPath As String = CombineRegistryPath("CLSID", clsIdKey)
                        Log.Append("Deleting '{0}'", clsIdPath)
                        classesKey.DeleteSubKeyTree(clsIdPath, True)
                        Log.AppendIndented("+ Success")
                    End If
                    Return True
                Catch ex As Exception
                    Log.AppendIndented("- Error: {0}", ex.ToString)
                Finally
                    Log.Unindent()
                End Try
            End If
        Catch ex As Exception
        Finally
            If classesKey IsNot Nothing Then
                Log.Unindent()
                classesKey.Close()
            End If
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Reads the default value of CLSID\&lt;guid&gt;\&lt;name&gt;. A guid that is not braced,
    ''' including the Nothing GetGuid returns on failure, skips the registry and yields Nothing.
    ''' </summary>
    Public Shared Function GetPath(ByVal guid As String, ByVal name As String, ByVal view As RegistryView, ByVal hive As RegistryHive) As String

        If IsGuidFormat(guid) Then
            Dim key As RegistryKey = Nothing
            Try
                key = GetRegistryKey(GetMappedClassesPath(hive, New String() {"CLSID", guid, name}), False, hive, view)
                If key IsNot Nothing Then
                    Dim value = key.GetValue(String.Empty)
                    If TypeOf value Is String Then
                        Return CStr(value)
                    End If
                End If
            Catch ex As Exception
            Finally
                If key IsNot Nothing Then
                    key.Close()
                End If
            End Try
        End If

    End Function

    Public Shared Function GetInprocServer(ByVal guid As String, ByVal view As RegistryView, ByVal hive As RegistryHive) As String

        Return GetPath(guid, "InprocServer32", view, hive)

    End Function

    ''' <summary>
    ''' Tries each supported bitness from the last entry to the first and returns the first whose
    ''' registry view has a LocalServer32 path for the ProgID's CLSID, so later entries win when
    ''' several match; 0 means none.
    ''' </summary>
    Public Shared Function InferBitness(ByVal progId As String, ByVal hive As RegistryHive) As Integer

        For i As Integer = SupportedBitness.Length - 1 To 0 Step -1
            Dim candidate = SupportedBitness(i)
            Dim view = GetRegistryView(candidate)

            If GetPath(GetGuid(progId, view, hive), "LocalServer32", view, hive) <> String.Empty Then
                Return candidate
            End If
        Next

        Return 0

    End Function

    ''' <summary>
    ''' Walks the Running Object Table one moniker at a time. An empty identifier matches every
    ''' entry, otherwise the moniker display name must equal it, case-insensitively. Only objects of
    ''' type T are returned; failures on one moniker skip it, and failure to reach the table gives
    ''' an empty array.
    ''' </summary>
    Public Shared Function GetInstances(Of T)(ByVal identifier As String) As T()

        Dim results As New List(Of T)

        Try
            Dim rot As IRunningObjectTable = GetRunningObjectTable(0)
            Dim enumPtr As IEnumMoniker = Nothing
            rot.EnumRunning(enumPtr)
            enumPtr.Reset()

            Dim fetched As IntPtr = IntPtr.Zero
            Dim monikers(0) As IMoniker
            ' Next returns 0 (S_OK) while it still delivers a moniker, ending the loop once the
            ' table is exhausted.
            While enumPtr.Next(1, monikers, fetched) = 0
                Try
                    Dim context As IBindCtx = CreateBindCtx(0)
                    Dim displayName As String = String.Empty
                    monikers(0).GetDisplayName(context, Nothing, displayName)
                    If identifier = String.Empty OrElse displayName = identifier Then
                        Dim o As Object = Nothing
                        rot.GetObject(monikers(0), o)
                        If TypeOf o Is T Then
                            results.Add(CType(o, T))
                        End If
                    End If
                Catch ex As Exception
                End Try
            End While
        Catch ex As Exception
        End Try

        Return results.ToArray

    End Function

    ''' <summary>
    ''' Creates the object late-bound by ProgID and returns it only if it is a T; otherwise the
    ''' result is Nothing or the default of T.
    ''' </summary>
    Public Shared Function CreateInstance(Of T)(ByVal progId As String) As T

        CreateInstance = Nothing

        Dim result As Object = Nothing
        Try
            result = CreateObject(progId)
            If TypeOf result Is T Then
                CreateInstance = CType(result, T)
            End If
        Catch ex As Exception
        Finally
            ' An object created but not of type T would otherwise be dropped while still holding a
            ' COM reference, so it is released here.
            If CreateInstance Is Nothing AndAlso result IsNot Nothing AndAlso result.GetType.IsCOMObject Then
                ComObjects.ReleaseBlind(result)
            End If
        End Try

    End Function

    Public Sub New(ByVal fileName As String, ByVal name As String)
        MyBase.New(fileName, name, False, FileLocationEnum.AppRoot)
    End Sub
    Public Sub New(ByVal fileName As String, ByVal name As String, ByVal isOfficeAddin As Boolean)
        MyBase.New(fileName, name, isOfficeAddin, FileLocationEnum.AppRoot)
    End Sub
    Public Sub New(ByVal fileName As String, ByVal name As String, ByVal fileLocation As FileLocationEnum)
        MyBase.New(fileName, name, False, fileLocation)
    End Sub
    Public Sub New(ByVal fileName As String, ByVal type As Type, ByVal baseNamespace As String, ByVal fileLocation As FileLocationEnum)
        MyBase.New(fileName, ComComponent.GetNamespace(type, baseNamespace), False, fileLocation)

        mBaseNamespace = baseNamespace
        mTypeName = ComComponent.GetNamespace(type, baseNamespace)
        mClassName = type.Name

    End Sub

    Public Overrides ReadOnly Property Type As ComponentTypeEnum
        Get
            Return ComponentTypeEnum.COM
        End Get
    End Property
    Public Overridable ReadOnly Property ProgId As String
        Get
            Return ComComponent.GetProgId(mTypeName, mClassName)
        End Get
    End Property
    ''' <summary>
    ''' Always looks in HKEY_CLASSES_ROOT with the default view, regardless of the component's
    ''' Bitness.
    ''' </summary>
    Public Overridable ReadOnly Property ClassId As String
        Get
            Dim currentProgId As String = ProgId
            If currentProgId <> String.Empty Then
                Return ComComponent.GetGuid(currentProgId, RegistryView.Default, RegistryHive.ClassesRoot)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property RegistryView As RegistryView
        Get
            Return GetRegistryView(Bitness)
        End Get
    End Property

    ''' <summary>
    ''' Checks the file, then picks regsvr32 from the 32-bit system folder when Bitness is 32 and
    ''' from the native system folder otherwise. Arguments come out as the optional unregister
    ''' switch, then /s, then the quoted path, and exit codes are translated by the Run overload
    ''' below.
    ''' </summary>
    Public Overrides Function Register(ByVal remove As Boolean, ByVal privilege As PrivilegeEnum, ByRef message As String) As StatusEnum

        If FullPath = String.Empty Then
            Return StatusEnum.NoFile
        ElseIf Not IO.File.Exists(FullPath) Then
            Log.Append("Component '{0}' not found", FullPath)
            Return StatusEnum.NotFound
        End If

        Dim framework As String = System.Environment.GetFolderPath(Generics.IIf(Of System.Environment.SpecialFolder)(Bitness = 32, System.Environment.SpecialFolder.SystemX86, System.Environment.SpecialFolder.System))
        Dim regSvr32 As String = IO.Path.Combine(framework, RegSvrExecutable)
        If Not IO.File.Exists(regSvr32) Then
            Log.Append("{0} not found in '{1}'", RegSvrExecutable, framework)
            Return StatusEnum.NoRegistrar
        End If

        Return Run(regSvr32, String.Format("{1}/s ""{0}""", FullPath, Strings.IIf(remove, "/u ")), privilege, True, message)

    End Function

    Public Function GetInprocServer() As String
        Return Me.GetInprocServer(New RegistryHive() {RegistryHive.ClassesRoot}, Nothing)
    End Function
    ''' <summary>
    ''' Searches the component's own bitness view first, then every other supported view, and within
    ''' each view every requested hive. The first path found is returned with its hive in foundHive;
    ''' later hits are only logged. With no hit, foundHive is reset to its default.
    ''' </summary>
    Public Function GetInprocServer(ByVal searchHives As RegistryHive(), Optional ByRef foundHive As RegistryHive = Nothing) As String

        Dim currentProgId As String = ProgId
        GetInprocServer = Nothing

        Dim views As New List(Of RegistryView)({GetRegistryView(Bitness)})
        For Each supported As Integer In SupportedBitness
            If supported <> Bitness Then
                views.Add(GetRegistryView(supported))
            End If
        Next

        For Each view As RegistryView In views
            For Each hive As RegistryHive In searchHives
                Dim path As String = ComComponent.GetInprocServer(ComComponent.GetGuid(currentProgId, view, hive), view, hive)
                If path <> String.Empty Then
                    Log.AppendIndented("    + Found '{0}'", path)
                    If GetInprocServer = String.Empty Then
                        GetInprocServer = path
                        foundHive = hive
                    End If
                End If
            Next
        Next

        If GetInprocServer Is Nothing Then
            foundHive = Nothing
        End If

    End Function
    ''' <summary>
    ''' Deletes both the ProgID and CLSID keys in the given hive, using the view that matches
    ''' Bitness.
    ''' </summary>
    Public Function Clean(ByVal hive As RegistryHive) As Boolean

        Return DeleteClassKey(ProgId, hive, RegistryView)

    End Function
    Public Function Clean(ByVal hive As RegistryHive, ByVal view As RegistryView) As Boolean

        Return DeleteClassKey(ProgId, hive, view)

    End Function

    Public Shared ReadOnly RegSvrExecutable As String = "regsvr32.exe"
    ''' <summary>
    ''' Runs the registrar through the base overload. On Failure, when checkExitCodes is set and the
    ''' message parses as an integer exit code, the message is replaced by that code's Win32 text,
    ''' logged and returned with the status.
    ''' </summary>
    Protected Overloads Function Run(ByVal registrar As String, ByVal parameters As String, ByVal privilege As PrivilegeEnum, ByVal checkExitCodes As Boolean, ByRef message As String) As StatusEnum

        Dim status As StatusEnum = Run(registrar, parameters, privilege, message)
        Dim exitCode As Integer = 0
        If status = StatusEnum.Failure AndAlso checkExitCodes AndAlso Integer.TryParse(message, exitCode) Then
            Try
                Dim e As New Win32Exception(exitCode)
                If e.Message <> String.Empty Then
                    message = e.Message
                    Log.Append(message)
                    Return status
                End If
            Catch ex As Exception
            End Try
        Else
            Return status
        End If

    End Function

    ''' <summary>
    ''' PreserveSig False turns a failing HRESULT into an exception and returns the interface
    ''' directly; reserved must be 0.
    ''' </summary>
    <DllImport("ole32.dll", EntryPoint:="GetRunningObjectTable", ExactSpelling:=True, PreserveSig:=False)>
    Private Shared Function GetRunningObjectTable(ByVal reserved As Integer) As IRunningObjectTable
    End Function

    <DllImport("ole32.dll", EntryPoint:="CreateBindCtx", ExactSpelling:=True, PreserveSig:=False)>
    Private Shared Function CreateBindCtx(ByVal reserved As Integer) As IBindCtx
    End Function

End Class

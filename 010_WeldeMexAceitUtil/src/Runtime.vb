Imports System.Reflection
Imports System.Runtime.CompilerServices

''' <summary>
''' Facts about the running process, its call stack and this library's assembly.
''' </summary>
Public NotInheritable Class Runtime

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The method that called the method calling this one, for example the property setter that
    ''' called PropertiesTracker.SetValue.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Public Shared Function GetCallingMethod() As MethodBase
        Return New StackFrame(2, False).GetMethod()
    End Function

    ''' <summary>
    ''' Major.Minor of this library, such as "8.1"; the registry keys and ProgIds of a release use it.
    ''' </summary>
    Public Shared Function GetAssemblyVersion() As String
        Dim version As Version = GetType(Runtime).Assembly.GetName().Version
        Return String.Format("{0}.{1}", version.Major, version.Minor)
    End Function

    ''' <summary>
    ''' The date this library's file was written.
    ''' </summary>
    Public Shared Function GetAssemblyDate() As Date
        Return IO.File.GetLastWriteTime(GetType(Runtime).Assembly.Location).Date
    End Function

    Public Shared ReadOnly Property Is64BitOperatingSystem() As Boolean
        Get
            Return System.Environment.Is64BitOperatingSystem
        End Get
    End Property

    Public Shared ReadOnly Property Is64BitProcess() As Boolean
        Get
            Return System.Environment.Is64BitProcess
        End Get
    End Property

    Public Shared Function GetOSVersion() As String
        Return System.Environment.OSVersion.VersionString
    End Function

    ''' <summary>
    ''' The ratio of the screen's resolution to the standard 96 dots per inch.
    ''' </summary>
    Public Shared Function GetScreenScalingFactor(ByVal g As Graphics) As Double
        Return g.DpiX / 96.0
    End Function

    Public Shared Function GetScreenScalingFactor(ByVal control As Control) As Double
        Using g As Graphics = If(control Is Nothing, Graphics.FromHwnd(IntPtr.Zero), control.CreateGraphics())
            Return GetScreenScalingFactor(g)
        End Using
    End Function

    ''' <summary>
    ''' With fromStack False, the entry point of the process's program; with True, the outermost
    ''' method on the current stack, which is the way in when a host without managed entry point
    ''' (a COM client) called.
    ''' </summary>
    Public Shared Function GetEntryMethod(ByVal fromStack As Boolean, Optional ByVal traceLog As Log = Nothing) As MethodBase
        Dim method As MethodBase = Nothing
        If Not fromStack Then
            Dim entry As Assembly = Assembly.GetEntryAssembly()
            If entry IsNot Nothing Then method = entry.EntryPoint
        Else
            Dim frames() As StackFrame = New StackTrace(False).GetFrames()
            If frames IsNot Nothing AndAlso frames.Length > 0 Then method = frames(frames.Length - 1).GetMethod()
        End If
        If traceLog IsNot Nothing Then traceLog.Append("GetEntryMethod({0}) = '{1}'", fromStack, method)
        Return method
    End Function

    ''' <summary>
    ''' The key under which a family of assemblies shares its settings. An application's family is
    ''' its namespace; a library's is its package, the namespace through the part that follows
    ''' "Aceit", so WeldeMex.Aceit.Util.Forms gives WeldeMex.Aceit.Util.
    ''' </summary>
    Public Shared Function GetAssemblyFamily(ByVal [namespace] As String, ByVal isLibrary As Boolean) As String
        If Not isLibrary OrElse [namespace] Is Nothing Then Return [namespace]
        Dim parts() As String = [namespace].Split("."c)
        Dim index As Integer = System.Array.IndexOf(parts, "Aceit")
        If index < 0 OrElse index + 1 >= parts.Length Then Return [namespace]
        Return String.Join(".", parts, 0, index + 2)
    End Function

End Class

Option Compare Text
Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Hooks AppDomain.AssemblyResolve so that names .NET fails to bind are loaded from per-bitness
''' paths under BasePath.
''' </summary>
Public Module SxSLoader

#Region " Log Constants "

  ''' <summary>
  ''' A relative name, so the log is written in the process's current directory.
  ''' </summary>
  Const LOG_FILE_NAME As String = "SxSLog.txt"
  ''' <summary>
  ''' {1} is the timestamp, {0} the message and {2} a newline; "Load success" becomes the time, "
  ''' : Load success" and a line break.
  ''' </summary>
  Const LOG_FORMAT As String = "{1} : {0}{2}"

  ''' <summary>
  ''' The leading CrLf separates each attach from earlier entries in the appended log.
  ''' </summary>
  Const LOG_HOOK_SUCCESSFUL As String = ControlChars.CrLf & "AssemblyResoution hooked."
  Const LOG_HOOK_UNSUCCESSFUL As String = ControlChars.CrLf & "AssemblyResoution could not be hooked!"
  Const LOG_RESOLVE_ENTER As String = ".net failed to resolve ""{0}"""
  Const LOG_MATCH As String = "Match found ""{0}"""
  Const LOG_NOMATCH As String = "SxS loader is not listening for that assembly"

  Const LOG_32BITMODE As String = "32 bit mode"
  Const LOG_64BITMODE As String = "64 bit mode"
  Const LOG_ASSEMBLY_NOTFOUND As String = "Could not find assembly ""{0}"""
  Const LOG_UNEVALUATED_ASSEMBLY_PATH As String = "Unevaluated path ""{0}"""

  Const LOG_LOADING As String = "Loading ""{0}"""
  Const LOG_LOADING_SUCCESS As String = "Load success"
  Const LOG_LOADING_FAILURE As String = "Load failure, ""{0}"""

#End Region

#Region " Method Based Properties/Accessors "

  Private ReadOnly Property BasePath() As String
    Get
      Return Files.GetLocalPath
    End Get
  End Property

#End Region

#Region " Class Based Fields "

  ''' <summary>
  ''' Shared by the whole process; Attach appends entries and nothing removes them.
  ''' </summary>
  Private mLibraries As New List(Of SxSAssembly)
  ''' <summary>
  ''' Each Attach call overwrites this, so the last caller decides whether logging happens.
  ''' </summary>
  Private mLog As Boolean = False

  ''' <summary>
  ''' SxSData contains the data necessary to apply the sxs assembly load to work.
  ''' </summary>
  Public Structure SxSAssembly
    ''' <summary>
    ''' LinkName is the name of the key data the loader will use to determine whether or not to try to
    ''' </summary>
    ''' <remarks></remarks>
    Dim LinkName As String
    ''' <summary>
    ''' Path32 is the 32 bit path that the loader will try to load the library being broadcasted.
    ''' </summary>
    ''' <remarks></remarks>
    Dim Path32 As String
    ''' <summary>
    ''' Path64 is the 64 bit path that the loader will try to load the library being boradcasted.
    ''' </summary>
    ''' <remarks></remarks>
    Dim Path64 As String

    Public Sub New(linkName As String, path32 As String, path64 As String)
      Me.LinkName = linkName
      Me.Path32 = path32
      Me.Path64 = path64
    End Sub
  End Structure

#End Region

#Region " Public Methods "

  ''' <summary>
  ''' Attaches the Side by Side Loader to your appdomain so that future, authoritative versions of Aceit
  ''' may be used instead of the ones referenced in the .net framework. This is important because if a phantom 
  ''' add-in still references older versions of Aceit assemblies, .net usually caches the first
  ''' instance of the assembly and uses it for every subsequent version of the assembly. This is bad. You
  ''' lose access to the Breaklines on the EDA object, the "unknown period," and other newly added
  ''' pieces of functionality. 
  ''' </summary>
  Public Sub Attach(ByVal useLog As Boolean, ByVal ParamArray libraries() As SxSAssembly)
    mLog = useLog

    ' Hooks only while no entries exist, normally on the first call, so later calls just append
    ' entries to the same handler.
    If mLibraries.Count = 0 Then
      Try
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, New ResolveEventHandler(AddressOf OnResolveAssembly)
        Log(LOG_HOOK_SUCCESSFUL)
        ' IntPtr.Size is 8 in a 64-bit process and 4 in a 32-bit one.
        If System.IntPtr.Size = 8 Then
          Log(LOG_64BITMODE)
        Else
          Log(LOG_32BITMODE)
        End If
      Catch ex As Exception
        Log(LOG_HOOK_UNSUCCESSFUL)
      End Try
    End If

    ' Entries keep call order, and resolution takes the first matching entry, so earlier entries
    ' win.
    mLibraries.AddRange(libraries)
  End Sub

  ''' <summary>
  ''' Returning Nothing lets the runtime treat the name as unresolved by this handler.
  ''' </summary>
  Private Function OnResolveAssembly(ByVal sender As Object, ByVal e As ResolveEventArgs) As System.Reflection.Assembly
    ' A Structure starts with LinkName Nothing; under Option Compare Text, Nothing equals
    ' String.Empty, which is how "no match" is detected below.
    Dim matchedAssembly As SxSAssembly

    'Log that we're entering resolve assembly event.
    Log(LOG_RESOLVE_ENTER, e.Name)

    'Determine if this is applicable. When .net can't resolve a DLL it first checks in the 
    'mLibraries collection. If nothing is found, then it asks the implementor of this pattern
    '(decribed in Attach) to look for a suitable replacement. While it does check the e.Name that
    'will be passed in (see below) we don't know what that is--since this is a type that is generically
    'used to support SxS loading of any kind.
    If mLibraries IsNot Nothing Then
      For Each entry As SxSAssembly In mLibraries
        'Because DLLs have their version information appended to the end of their namespace in the ResolveAssembly
        'event whereas in other events it is incriminently appended, we compare the simple name (the part before
        'the first comma) of the name being passed in with the namespace being requested.
        '(ex: "System.Windows.Forms, Version 1..2..." has the simple name "System.Windows.Forms").
        'We must check the entries to see if the linkName is valid because we can't just return our preconstructed
        'object (since it's only ever initialized once) in case we get mixed up order of entries that reference
        'different versions of a library.

        'This is an early assumption, but it should work. (I'm worried it will trip up other systems that e
        'e.Name might be something bogus. (I wish .net would be more upfront about what bogus name its passing into
        'the ResolveFirst argument but I guess it might help in optimization later--when assembly names
        'are generated algorithmically.)
        If e.Name.Split(","c)(0).Trim() = entry.LinkName Then
          matchedAssembly = entry
          Log(LOG_MATCH, matchedAssembly.LinkName)
          Exit For
        End If
      Next entry
    End If

    'Determine if the matchedAssembly is assigned.
    If matchedAssembly.LinkName = String.Empty Then
      Log(LOG_NOMATCH)
      Return Nothing
    End If

    'Determine the name of the library to load and where it is located.
    Dim libraryPath As String = matchedAssembly.Path32
    ' Path64 is used in a 64-bit process and Path32 otherwise.
    If IntPtr.Size = 8 Then libraryPath = matchedAssembly.Path64

    If IntPtr.Size = 8 Then
      Log(LOG_64BITMODE)
    Else
      Log(LOG_32BITMODE)
    End If
    Log(LOG_UNEVALUATED_ASSEMBLY_PATH, libraryPath)

    Dim localPath As String = BasePath
    ' A relative libraryPath is appended, so "x64\Lib.dll" becomes BasePath\x64\Lib.dll; a
    ' rooted libraryPath replaces BasePath entirely.
    Dim localLibraryPath As String = IO.Path.Combine(BasePath, libraryPath)

    'Check that the value of the path information is correct.
    If Not IO.File.Exists(localLibraryPath) Then
      localPath = IO.Path.Combine(BasePath, IO.Path.GetFileName(libraryPath))
      If IO.File.Exists(localPath) Then
        localLibraryPath = localPath
      Else
        Log(LOG_ASSEMBLY_NOTFOUND, localLibraryPath)
        Return Nothing
      End If
    End If

    'Get the duplicate of the assembly that's already loaded.
    Log(LOG_LOADING, localLibraryPath)
    Try
      ' LoadFrom loads whatever file is at the path, even when its version differs from the
      ' requested name.
      Dim subAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(localLibraryPath)
      Log(LOG_LOADING_SUCCESS)

      Return subAssembly
    Catch ex As Exception
      ' The failure is logged but not rethrown, so resolution fails as it would without this
      ' handler.
      Log(LOG_LOADING_FAILURE, ex.ToString)
    End Try

    Return Nothing
  End Function

  Private Sub Log(ByVal text As String)
    ' AppendAllText creates the file if missing; write errors are ignored so logging never
    ' interrupts the caller, including the resolve handler.
    If mLog Then
      Try
        IO.File.AppendAllText(LOG_FILE_NAME, String.Format(LOG_FORMAT, text, Now, ControlChars.NewLine))
      Catch ex As IO.IOException
      Catch ex As UnauthorizedAccessException
      End Try
    End If
  End Sub

  Private Sub Log(ByVal text As String, ByVal ParamArray parameters() As Object)
    ' The text is formatted with its parameters first and then wrapped in LOG_FORMAT, so braces
    ' in text must be valid placeholders. The single-argument overload passes text as data, so
    ' braces there are harmless.
    If mLog Then
      Try
        IO.File.AppendAllText(LOG_FILE_NAME, String.Format(LOG_FORMAT, String.Format(text, parameters), Now, ControlChars.NewLine))
      Catch ex As IO.IOException
      Catch ex As UnauthorizedAccessException
      End Try
    End If
  End Sub

#End Region

End Module

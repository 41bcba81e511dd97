' Turns an exception into the title, message, source, severity and details that are shown to the
' user, then shows them in a dialog. ExceptionInfo unwraps reflection wrappers and blank-message
' layers and merges stack traces. It chooses a severity and message by exception type and, for
' unexpected errors, builds diagnostic text. Exception.Display builds an ExceptionInfo and picks a
' log form, trace form or message box from its contents. GetProperSource reads the merged trace to
' name the component that failed, and the constructor calls it. Text comparison here makes string
' "=" and "<>" ignore case.
Option Compare Text

Imports System
Imports System.Runtime.InteropServices

Namespace Exceptions

  ''' <summary>
  ''' Holds the display-ready view of one exception, and all of it is filled in by the constructor.
  ''' </summary>
  Public Class ExceptionInfo

    Public Property Ex As System.Exception
    Public Property Source As String
    Public Property Title As String
    Public Property Message As String
    Public Property Details As Object
    Public Property StackTrace As String
    Public Property Severity As ErrorSeverityEnum

    ''' <summary>
    ''' Used only to match the COM error code of a clipboard-open failure, so that a friendlier
    ''' message can be given for it.
    ''' </summary>
    Private Const CLIPBRD_E_CANT_OPEN As Integer = &H800401D0

    ''' <summary>
    ''' Along with GetWindowThreadProcessId, finds the process that holds the clipboard, so the
    ''' message can name it.
    ''' </summary>
    <DllImport("user32.dll")>
    Private Shared Function GetOpenClipboardWindow() As IntPtr
    End Function

    <DllImport("user32.dll")>
    Private Shared Function GetWindowThreadProcessId(ByVal hWnd As IntPtr, ByRef processId As Integer) As UInteger
    End Function

    ''' <summary>
    ''' Ex ends up as the exception whose message is shown, which may be deeper than the one passed
    ''' in. A Nothing exception leaves every property except Title unset.
    ''' </summary>
    Public Sub New(ByVal ex As System.Exception, Optional ByVal callerTitle As String = Nothing)

      Me.Ex = ex
      Title = callerTitle

      If Me.Ex IsNot Nothing Then

        'Check if this is a wrapped exception or not
        If TypeOf Me.Ex Is System.Reflection.TargetInvocationException Then
          Me.Ex = Me.Ex.InnerException

        End If

        StackTrace = Me.Ex.StackTrace

        ' Descends while the message is blank and an inner exception exists. Each deeper trace is
        ' put in front of the one gathered so far, so the innermost frames come first.
        While (Me.Ex.Message Is Nothing OrElse Me.Ex.Message.Trim.Length = 0) AndAlso Me.Ex.InnerException IsNot Nothing

          'Find error message deeper in the stack
          Me.Ex = Me.Ex.InnerException

          If StackTrace IsNot Nothing AndAlso StackTrace.Length > 0 Then

            If Me.Ex.StackTrace IsNot Nothing AndAlso Me.Ex.StackTrace.Length > 0 Then
              StackTrace = Me.Ex.StackTrace & vbCrLf & StackTrace

            End If

          Else
            StackTrace = Me.Ex.StackTrace

          End If

        End While

        ' Any inner exceptions below the chosen one are added as numbered blocks. If the chosen
        ' exception has inner A, and A has inner B, the text gets "Inner Exception 1" for A and
        ' "Inner Exception 2" for B.
        Dim inner As System.Exception = Me.Ex.InnerException
        Dim count As Integer = 1
        While inner IsNot Nothing
          StackTrace &= String.Format("{0}{1}----------------------------------------", vbCrLf, vbCrLf) & String.Format("{0}Inner Exception {1}: ", vbCrLf, count) & String.Format("{0}{1}", vbCrLf, inner.Message) & String.Format("{0}{1}{2}", vbCrLf, vbCrLf, inner.StackTrace)
          inner = inner.InnerException
          count += 1
        End While

        ' The source is read from the merged trace, so frames from deeper exceptions are checked
        ' first.
        Source = Exception.GetProperSource(StackTrace, callerTitle)
        Title = Strings.AutoSelect(Title, Exception.DefaultTitle, Source)

        Message = Me.Ex.Message

        ' Each typed branch returns early, so handled exceptions keep their own message and get
        ' none of the diagnostic text built below.
        If TypeOf Me.Ex Is UserException Then
          Dim ue As UserException = DirectCast(Me.Ex, UserException)
          Severity = ue.Severity
          Title = Strings.AutoSelect(ue.Title, Title)

          If TypeOf ue Is DetailedException Then
            Dim dex As DetailedException = DirectCast(ue, DetailedException)
            If dex.Details.Count > 0 Then
              Details = dex.Details
            End If
          End If

          Return

        ElseIf TypeOf Me.Ex Is Licenser.LicenserException Then
          Severity = ErrorSeverityEnum.Critical

          Return

        ElseIf TypeOf Me.Ex Is System.Runtime.InteropServices.COMException AndAlso DirectCast(Me.Ex, System.Runtime.InteropServices.COMException).ErrorCode = CLIPBRD_E_CANT_OPEN Then
          Severity = ErrorSeverityEnum.Unexpected
          Dim pName As String = Nothing
          ' An Integer set to Nothing is 0, and the message choice below relies on that to mean
          ' "no process found".
          Dim processId As Integer = Nothing
          ' Any failure while looking up the window or process is swallowed, and a less specific
          ' message is used instead.
          Try
            Dim hwnd As IntPtr = GetOpenClipboardWindow()
            If hwnd <> IntPtr.Zero Then
              GetWindowThreadProcessId(hwnd, processId)
              Dim p As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessById(processId)
              If p IsNot Nothing Then pName = p.ProcessName
            End If
          Catch ex1 As System.Exception
          End Try

          ' In VB, Nothing compares equal to String.Empty, so a name that was never found falls
          ' through to the process-ID or generic message.
          If pName <> String.Empty Then
            Message = String.Format("Unable to access the clipboard because it is in use by '{0}'. Please wait, or close that application, and try again.", pName)
          ElseIf processId <> 0 Then
            Message = String.Format("Unable to access the clipboard because it is in use by process ID {0}. Please wait, or end that process, and try again.", processId)
          Else
            Message = "Unable to access the clipboard because it is in use by another application. Please try again later."
          End If

          Return

        End If

        'For any unexpected, unhanded exceptions, prepare a non-user-friendly error with more details.
        Severity = ErrorSeverityEnum.Unexpected

        ' The original message is captured here, before Message is replaced below, so the details
        ' still hold the real error text.
        Dim detailText As String = Message & String.Format(vbCrLf & vbCrLf & "OS: {0} {1} ({2}-bit)", Runtime.GetOSVersion, System.Environment.OSVersion.ServicePack, If(Runtime.Is64BitOperatingSystem, 64, 32))

        If Environment.Application.AddInHost <> String.Empty Then
          detailText &= vbCrLf & String.Format("Host: {0}", Environment.Application.AddInHost)
        End If

        If Environment.Application.Title <> String.Empty Then
          detailText &= vbCrLf & String.Format("Application: {0}", Environment.Application.Title)
        End If

        If Environment.Application.AceitVersion <> String.Empty Then
          detailText &= vbCrLf & String.Format("Version: {0}", Environment.Application.AceitVersion)
        End If

        If Environment.Application.Build <> String.Empty Then
          detailText &= vbCrLf & String.Format("Build: {0}", Environment.Application.Build)
        End If

        If StackTrace IsNot Nothing AndAlso StackTrace.Length > 0 Then
          detailText &= vbCrLf & vbCrLf & String.Format("Stack Trace:{0}{1}", vbCrLf, StackTrace)
        End If

        ' Setting a String here makes Display use the trace form rather than a plain message box.
        Me.Details = detailText

        Message = String.Format("{0} has encountered an unexpected problem. Please send an email ", Source) & _
                  "to support@helpdesk.example describing what you were doing when the issue occurred. Use the ""Copy"" button below to copy details into the email."

      End If

    End Sub

  End Class

  Public Class Exception

#Region " Interface "

    ''' <summary>
    ''' A shared fallback title that every ExceptionInfo passes on to Strings.AutoSelect.
    ''' </summary>
    Public Shared DefaultTitle As String = Nothing

    Public Shared Sub Display(ByVal ex As System.Exception)
      Display(ex, Nothing)
    End Sub

    ''' <summary>
    ''' A Nothing exception is ignored. A LoggedException with entries takes priority over every
    ''' other display path.
    ''' </summary>
    Public Shared Sub Display(ByVal ex As System.Exception, ByVal callerTitle As String)

      If ex Is Nothing Then Return

      'Prepare error info
      Dim exInfo As New ExceptionInfo(ex, callerTitle)

      'Display error
      If TypeOf exInfo.Ex Is LoggedException Then
        Dim lex As LoggedException = DirectCast(exInfo.Ex, LoggedException)
        If lex.LogEntryCount > 0 Then

          Dim frm As New ErrorLogForm(lex)
          frm.ShowDialog()
          ' Forms shown with ShowDialog are not disposed when they close, so each one is disposed
          ' after it returns.
          frm.Dispose()

          Return

        End If
      End If

      Dim info As String = Nothing

      ' Details may be a String or a sequence of strings, which is joined one per line. Any other
      ' type leaves info as Nothing and the simple message box is used.
      If TypeOf exInfo.Details Is String Then
        info = CStr(exInfo.Details)
      ElseIf TypeOf exInfo.Details Is IEnumerable(Of String) Then
        info = String.Join(vbCrLf, DirectCast(exInfo.Details, IEnumerable(Of String)))
      End If

      'Display error
      If info IsNot Nothing Then
        Dim frm As New ErrorTraceForm(exInfo.Message, info, exInfo.Title, exInfo.Severity)
        frm.ShowDialog()
        frm.Dispose()

      Else
        Dim style As MsgBoxStyle = MsgBoxStyle.OkOnly
        ' Severities not listed keep OkOnly, which shows no icon.
        Select Case exInfo.Severity
          Case ErrorSeverityEnum.Unexpected, ErrorSeverityEnum.Critical
            style = MsgBoxStyle.Critical
          Case ErrorSeverityEnum.Warning
            style = MsgBoxStyle.Exclamation
          Case ErrorSeverityEnum.Information
            style = MsgBoxStyle.Information
        End Select

        MsgBox(exInfo.Message, style, exInfo.Title)

      End If


    End Sub

#End Region

#Region " Private "

    ''' <summary>
    ''' The first matching trace frame decides the result: interop frames, then the application's
    ''' own namespaces, then any non-System frame. System frames are skipped. Returns Nothing when
    ''' the trace is Nothing or no frame matches.
    ''' </summary>
    Public Shared Function GetProperSource(ByVal stackTrace As String, ByVal callerTitle As String) As String

      If stackTrace Is Nothing Then Return Nothing

      ' Splitting on line feed alone leaves a carriage return on each line. Cutting each frame at
      ' "(" removes the parameter list and that trailing return together.
      Dim levels As New List(Of String)(stackTrace.Split(vbLf))
      For Each level As String In levels

        Dim stackFunction As String = Strings.TrimFromFirst(Strings.TrimPrefix(level, "   at "), "(")

        If Strings.StartsWith(stackFunction, "Microsoft.Office.Interop.") Then

          Return ParseFunctionSource(stackFunction, "Microsoft.Office.Interop.")

        ElseIf Strings.StartsWith(stackFunction, "WeldeMex.Aceit.") Then

          Return Strings.AutoSelect(callerTitle, Environment.Application.GetVersionedTitle, "ACEIT")

        ElseIf Strings.StartsWith(stackFunction, "WeldeMex.") Then

          Return Strings.AutoSelect(callerTitle, Environment.Application.GetVersionedTitle, ParseFunctionSource(stackFunction, "WeldeMex."))

        ElseIf Not Strings.StartsWith(stackFunction, "System.") Then

          Return ParseFunctionSource(stackFunction, Nothing)

        End If
      Next

      Return Nothing
    End Function

    ''' <summary>
    ''' Removes the given namespace prefix and then cuts from the first "." on. A Nothing namespace
    ''' is passed when the frame's own text should be used.
    ''' </summary>
    Public Shared Function ParseFunctionSource(ByVal stackFunction As String, ByVal [namespace] As String) As String
      Return Strings.TrimFromFirst(Strings.TrimPrefix(stackFunction, [namespace]), ".")
    End Function

#End Region

  End Class

End Namespace

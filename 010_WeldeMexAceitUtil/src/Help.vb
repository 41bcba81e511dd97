' Shows compiled HTML help and demo files for the application, and wires F1-style help to Windows
' Forms controls. File names come from the application property store through HelpFile and
' DemoFile, and each is resolved against the help location before use. ShowHelp opens a file
' through the native HtmlHelp entry point, or through the Windows Forms Help class when it is
' given a control and its HelpProvider. GetHelpProvider builds a provider for a control. For a
' help consumer that is a form with a help button, it also records the button in a shared map,
' hooks the button's Click to show help, and removes that entry when the form closes. ShowDemo
' runs a demo executable directly or passes a demo file to DemoExecutable.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports WeldeMex.Aceit.Util.Environment
Imports WeldeMex.Aceit.Util.Exceptions
Imports WeldeMex.Aceit.Util.Forms

Public Class Help
	''' <summary>
	''' Binds the ANSI HtmlHelp export, passing the file name by reference as a VB string. A nonzero
	''' return is treated as success and passed on as the help window's handle.
	''' </summary>
	<DllImport("hhctrl.ocx", EntryPoint:="HtmlHelpA", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> Private Shared Function HtmlHelp(ByVal hWndCaller As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszFile As String, ByVal uCommand As Integer, ByVal dwData As Integer) As Integer
	End Function
	''' <summary>
	''' Supplies the desktop as the owner window, so the help window is not tied to any application
	''' form.
	''' </summary>
	<DllImport("user32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> Private Shared Function GetDesktopWindow() As IntPtr
	End Function
       ''' <summary>
       ''' Maps each form registered by GetHelpProvider(consumer, ...) to its HelpInformation, and
       ''' OnFormClose removes the entry. Hashtable.Add throws if the same form is registered a
       ''' second time before it closes.
       ''' </summary>
       Private Shared sHelpInformationMap As Hashtable = New Hashtable

       Public Shared Property HelpFile() As String
           Get
               ' Read from the application property store, passing the running accessor method as
               ' the key and an empty string as the default when nothing is set. HasHelp and the
               ' parameterless overloads rely on this value.
               Return Environment.Application.GetProperty(Of String)(System.Reflection.MethodBase.GetCurrentMethod(), String.Empty, Nothing)
           End Get
           Set(ByVal value As String)
               Environment.Application.SetProperty(Of String)(System.Reflection.MethodBase.GetCurrentMethod(), value, Nothing)
           End Set
       End Property
       ''' <summary>
       ''' Stored the same way as HelpFile; ShowDemo() and HasDemo read it.
       ''' </summary>
       Public Shared Property DemoFile() As String
           Get
               Return Environment.Application.GetProperty(Of String)(System.Reflection.MethodBase.GetCurrentMethod(), String.Empty, Nothing)
           End Get
           Set(ByVal value As String)
               Environment.Application.SetProperty(Of String)(System.Reflection.MethodBase.GetCurrentMethod(), value, Nothing)
           End Set
       End Property
       ''' <summary>
       ''' Full path of a program that ShowDemo launches with a non-executable demo file as its
       ''' argument. It is checked with File.Exists as given and is not resolved against the help
       ''' location.
       ''' </summary>
       Public Shared DemoExecutable As String
	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Show help in a standard HTML help window.
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Shared Sub ShowHelp()
           ShowHelp(HelpFile, 0, False)
       End Sub
       Public Shared Sub ShowHelp(ByVal contextId As Integer)
           ShowHelp(HelpFile, contextId, False)
       End Sub
       Public Shared Sub ShowHelp(ByVal helpFile As String)
           ShowHelp(helpFile, 0, False)
       End Sub
       Public Shared Sub ShowHelp(ByVal helpFile As String, ByVal contextId As Integer)
           ShowHelp(helpFile, contextId, False)
       End Sub
       ''' <summary>
       ''' Resolves the name against the help location and tries to open the given context topic. If
       ''' that fails, it falls back to a plain open of the file, and it raises UserException if
       ''' both calls return zero.
       ''' </summary>
       Public Shared Sub ShowHelp(ByVal helpFile As String, ByVal contextId As Integer, ByVal forceTopmost As Boolean)
           Dim lHelpFile As String = Environment.FileLocations.GetQualifiedFileName(helpFile, Environment.FileLocationEnum.Help)
           ' In VB a Nothing string compares equal to an empty string, so both an empty name and a
           ' missing name raise ArgumentNullException here.
           If helpFile = "" Then Throw New ArgumentNullException("helpFile")
           If Not IO.File.Exists(lHelpFile) Then Throw New UserException("Help file '" & helpFile & "' not found")

           Dim lHelpHandle As Integer
           ' Use HH_HELP_CONTEXT to display the specified topic
           If contextId Then lHelpHandle = HtmlHelp(GetDesktopWindow, lHelpFile, 15, contextId)
           ' A zero contextId skips the topic call, and a failed topic call also leaves the handle
           ' at zero, so either case reaches this plain open with no context data.
           If lHelpHandle = 0 Then lHelpHandle = HtmlHelp(GetDesktopWindow(), lHelpFile, 1, 0)
           If lHelpHandle = 0 Then Throw New UserException("Help file " & lHelpFile & " could not be displayed.")
           If forceTopmost Then
               ' The returned handle is handed to ZOrderManager so the help window can be forced
               ' above other windows.
               Dim lZOrderManager As New ZOrderManager(lHelpHandle)
               lZOrderManager.ForceTopmostDirect()
           End If
       End Sub
       ''' <summary>
       ''' Reads the namespace, navigator and keyword that GetHelpProvider stored for this control
       ''' and passes them on to the Windows Forms Help class.
       ''' </summary>
       Public Shared Sub ShowHelp(ByVal parent As Control, ByVal helpProvider As HelpProvider)
           If parent Is Nothing Then Throw New ArgumentNullException("parent")
           If helpProvider Is Nothing Then Throw New ArgumentNullException("helpProvider")
           Dim lHelpNamespace As String = helpProvider.HelpNamespace
           Dim lHelpNavigator As HelpNavigator = helpProvider.GetHelpNavigator(parent)
           Dim lHelpKeyword As String = helpProvider.GetHelpKeyword(parent)
           System.Windows.Forms.Help.ShowHelp(parent, lHelpNamespace, lHelpNavigator, lHelpKeyword)
       End Sub
	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Returns a HelpProvider in a standard way; to assign to controls and whatnot.
	''' </summary>
	''' <param name="helpKeyword">Topic / keyword to show when navigating to the
	''' help.</param>
	''' <remarks>
	''' This is a shortcut that should be centralized for all forms in the product.
	''' Use to set up the help to show when F1 is pressed.
	''' </remarks>
	''' -----------------------------------------------------------------------------
       Public Shared Function GetHelpProvider(ByVal control As Control, ByVal helpKeyword As String) As HelpProvider
           Return Help.GetHelpProvider(control, Help.HelpFile, helpKeyword)
       End Function
       ''' <summary>
       ''' Returns Nothing instead of a provider when the name is empty or the resolved file is
       ''' missing, so callers must check the result.
       ''' </summary>
       Public Shared Function GetHelpProvider(ByVal control As Control, ByVal helpFile As String, ByVal helpKeyword As String) As HelpProvider
           Dim lHelpFile As String = Environment.FileLocations.GetQualifiedFileName(helpFile, Environment.FileLocationEnum.Help)
           If helpFile = "" Then
               Return Nothing
           ElseIf Not IO.File.Exists(lHelpFile) Then
               Return Nothing
           Else
               Dim lHelpProvider As New HelpProvider
               lHelpProvider.HelpNamespace = lHelpFile
               ' A numeric keyword is treated as a topic ID and anything else as an index keyword.
               ' For example, "1042" selects TopicId while "Welding" selects KeywordIndex.
               If IsNumeric(helpKeyword) Then
                   lHelpProvider.SetHelpNavigator(control, HelpNavigator.TopicId)
               Else
                   lHelpProvider.SetHelpNavigator(control, HelpNavigator.KeywordIndex)
               End If
               lHelpProvider.SetHelpKeyword(control, helpKeyword)
               Return lHelpProvider
           End If
       End Function
       Public Shared Function GetHelpProvider(ByVal consumer As IHelpConsumer) As HelpProvider
           Return GetHelpProvider(consumer, Help.HelpFile)
       End Function
       ''' <summary>
       ''' Only controls get a provider, and any other consumer yields Nothing. The provider can
       ''' itself be Nothing when the help file is missing, and a form with a help button is still
       ''' registered in that case. A click then reaches the ArgumentNullException in ShowHelp,
       ''' which OnShowHelp catches and displays.
       ''' </summary>
       Public Shared Function GetHelpProvider(ByVal consumer As IHelpConsumer, ByVal helpFile As String) As HelpProvider
           If TypeOf consumer Is Control Then
               Dim lControl As Control = consumer
               Dim lHelpProvider As HelpProvider = Help.GetHelpProvider(lControl, helpFile, consumer.HelpKeyword)
               If TypeOf lControl Is Form AndAlso consumer.GetHelpButton IsNot Nothing Then
                   sHelpInformationMap.Add(lControl, New HelpInformation(lControl, consumer.GetHelpButton, lHelpProvider))
                   ' The Closed handler removes the map entry and unhooks the button, so the
                   ' shared map stops referencing the form once it closes.
                   AddHandler CType(lControl, Form).Closed, AddressOf OnFormClose
               End If
               Return lHelpProvider
           End If
           Return Nothing
       End Function

       ''' <summary>
       ''' Ties a form's help button to its provider. The constructor hooks the button's Click and
       ''' Dispose unhooks it, so each instance has to be disposed once, which OnFormClose does.
       ''' </summary>
       Private Class HelpInformation
           Inherits Object
           Implements IDisposable

           Public Parent As Control
           Public Button As Button
           Public Provider As HelpProvider

           Public Sub New(ByVal parent As Control, ByVal button As Button, ByVal provider As HelpProvider)
               Me.Parent = parent
               Me.Button = button
               Me.Provider = provider
               AddHandler Me.Button.Click, AddressOf OnShowHelp
           End Sub
           Private Sub OnShowHelp(ByVal sender As Object, ByVal e As EventArgs)
               Try
                   Help.ShowHelp(Me.Parent, Me.Provider)
               Catch lException As System.Exception
                   ' Errors from showing help are displayed to the user rather than propagated out
                   ' of the Click event.
                   Exceptions.Exception.Display(lException)
               End Try
           End Sub
           Public Sub Dispose() Implements IDisposable.Dispose
               RemoveHandler Me.Button.Click, AddressOf OnShowHelp
           End Sub
       End Class

       ''' <summary>
       ''' Runs once per registered form: it unhooks itself first, then disposes and drops the
       ''' form's entry. Hashtable.Item returns Nothing for an absent key, so a form with no entry
       ''' is simply passed over.
       ''' </summary>
       Private Shared Sub OnFormClose(ByVal sender As Object, ByVal e As EventArgs)
           Dim lControl As Form = sender
           RemoveHandler lControl.Closed, AddressOf OnFormClose
           Dim lHelpInformation As HelpInformation = sHelpInformationMap.Item(lControl)
           If lHelpInformation IsNot Nothing Then
               lHelpInformation.Dispose()
               sHelpInformationMap.Remove(lControl)
           End If
       End Sub
       ''' <summary>
       ''' Starts from the control's parent, so the control itself is never returned even when it is
       ''' a form. The result is the nearest enclosing form, or Nothing at the top of the parent
       ''' chain.
       ''' </summary>
       Private Shared Function GetParentForm(ByVal control As Control) As Form
           Do While control IsNot Nothing
               control = control.Parent
               If TypeOf control Is Form Then
                   Return control
               End If
           Loop
           Return Nothing
       End Function
	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Show the demo, if it is available.
	''' </summary>
	''' -----------------------------------------------------------------------------
       Public Shared Sub ShowDemo()
           ShowDemo(DemoFile)
       End Sub
       ''' <summary>
       ''' Does nothing when the resolved demo file does not exist. An executable demo is started
       ''' directly, and any other file is opened by DemoExecutable. Both paths are quoted so that
       ''' spaces survive on the command line.
       ''' </summary>
       Public Shared Sub ShowDemo(ByVal demoFile As String)
           Dim lDemoFile As String = Environment.FileLocations.GetQualifiedFileName(demoFile, Environment.FileLocationEnum.Help)
           If IO.File.Exists(lDemoFile) Then
               ' Under Option Compare Text this extension comparison ignores case.
               If Files.GetExtension(lDemoFile) = "exe" Then
                   ' Execute a Demo
                   Shell("""" & lDemoFile & """", AppWinStyle.MinimizedFocus) 'Start Aceit Demo
               ElseIf IO.File.Exists(DemoExecutable) Then
                   Shell(String.Format("""{0}"" ""{1}""", DemoExecutable, lDemoFile), AppWinStyle.MinimizedFocus)
               End If
           End If
       End Sub
       ''' <summary>
       ''' True only when a help file name is set and its resolved path exists, which is when
       ''' ShowHelp() can find the file.
       ''' </summary>
       Public Shared ReadOnly Property HasHelp() As Boolean
           Get
               Return HelpFile <> "" AndAlso IO.File.Exists(Environment.FileLocations.GetQualifiedFileName(HelpFile, Environment.FileLocationEnum.Help))
           End Get
       End Property
       Public Shared ReadOnly Property HasDemo() As Boolean
           Get
               Return DemoFile <> "" AndAlso IO.File.Exists(Environment.FileLocations.GetQualifiedFileName(DemoFile, Environment.FileLocationEnum.Help))
           End Get
       End Property
   End Class

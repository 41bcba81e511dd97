' Shows a balloon-style Win32 tooltip over a control by creating a native tooltip window through
' NativeWindow and registering the control's client area as its tool. Title, TitleIcon and
' MaximumWidth only take effect on the next SetToolTip call, because that call applies them. Each
' SetToolTip call destroys and rebuilds the tooltip window, so only one window exists at a time.
' Dispose destroys it.
Option Compare Text

Imports System.ComponentModel
Imports System.Runtime.InteropServices

Public Class HoverBalloon
	Implements IDisposable

	''' <summary>
	''' Sequential layout keeps the fields in declaration order, so the marshalled block matches the
	''' native tool description that the tooltip messages read.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)>
	Private Structure TOOLINFO
		Public cbSize As Integer
		Public uFlags As Integer
		Public hwnd As IntPtr
		Public uId As IntPtr
		Public rect As Rectangle
		Public hinst As IntPtr
		<MarshalAs(UnmanagedType.LPTStr)> Public lpszText As String
		Dim lParam As Integer
	End Structure

	Const TOOLTIPS_CLASS As String = "tooltips_class32"
	Const WS_POPUP As Integer = &H80000000

	Const SWP_NOSIZE As Integer = &H1
	Const SWP_NOMOVE As Integer = &H2
	Const SWP_NOACTIVATE As Integer = &H10
	Shared ReadOnly HWND_TOPMOST As IntPtr = New IntPtr(-1)

	Const WM_USER As Integer = &H400
	' tooltip messages
	Const TTM_SETDELAYTIME As Integer = WM_USER + 3
	Const TTM_ADDTOOL As Integer = &H432
	Const TTM_DELTOOL As Integer = &H405
	Const TTM_NEWTOOLRECT As Integer = &H406
	Const TTM_GETTOOLINFO As Integer = &H408
	Const TTM_SETTOOLINFOA As Integer = &H409
	Const TTM_TRACKACTIVATE As Integer = &H411
	Const TTM_TRACKPOSITION As Integer = &H412
	Const TTM_SETTIPBKCOLOR As Integer = &H413
	Const TTM_SETTIPTEXTCOLOR As Integer = &H414
	Const TTM_SETMAXTIPWIDTH As Integer = &H418
	Const TTM_SETTITLE As Integer = WM_USER + 33

	' tooltip styles
	Const TTS_ALWAYSTIP As Integer = &H1
	Const TTS_NOPREFIX As Integer = &H2
	Const TTS_BALLOON As Integer = &H40

	' tooltip flags
	Const TTF_SUBCLASS As Integer = &H10
	Const TTF_TRANSPARENT As Integer = &H100
	Const TTDT_AUTOMATIC As Integer = 0
	Const TTDT_RESHOW As Integer = 1
	Const TTDT_AUTOPOP As Integer = 2
	Const TTDT_INITIAL As Integer = 3


	<DllImport("User32", EntryPoint:="SetWindowPos", setlasterror:=True)>
	Private Shared Function SetWindowPos(ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr,
		   ByVal X As Integer, ByVal Y As Integer,
		   ByVal cx As Integer, ByVal cy As Integer,
		   ByVal uFlags As Integer) As Boolean
	End Function

	Private mNativeWindow As NativeWindow
	''' <summary>
	''' Sent as the tooltip's maximum width in pixels, which makes longer text wrap.
	''' </summary>
	Private mMaximumWidth As Integer = 250
	Private mTipText As String = ""
	Private mTitle As String = ""
	Private mTitleIcon As TooltipIconEnum = TooltipIconEnum.None
	Private mDisposed As Boolean = False
	<DllImport("User32", entrypoint:="GetClientRect",
	   setlasterror:=True)>
	Private Shared Function GetClientRect(ByVal hWnd As IntPtr,
			ByRef lpRect As Rectangle) As Integer
	End Function

	<DllImport("User32", entrypoint:="SendMessage",
	   setlasterror:=True)>
	Private Shared Function SendMessage(ByVal hWnd As IntPtr,
	   ByVal Msg As Integer, ByVal wParam As Integer,
	   ByVal lParam As IntPtr) As Integer
	End Function


	Public Sub New()
	End Sub
	''' <summary>
	''' Chains to the parameterless constructor, then overrides the 250 default width.
	''' </summary>
	Public Sub New(ByVal maximumWidth As Integer)
		Me.New()
		Me.mMaximumWidth = maximumWidth
	End Sub

	Public Property MaximumWidth() As Integer
		Get
			Return mMaximumWidth
		End Get
		Set(ByVal value As Integer)
			mMaximumWidth = value
		End Set
	End Property

	Public Property Title() As String
		Get
			Return mTitle
		End Get
		Set(ByVal value As String)
			mTitle = value
		End Set
	End Property

	Public Property TitleIcon() As TooltipIconEnum
		Get
			Return mTitleIcon
		End Get
		Set(ByVal value As TooltipIconEnum)
			mTitleIcon = value
		End Set
	End Property

	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' Returns the text from the last successful SetToolTip call; the parent argument is not used.
	''' </summary>
	Public Function GetToolTip(ByVal parent As Control) As String

		Return mTipText

	End Function

	Public Sub SetToolTip(ByVal parent As Control, _
	   ByVal tipText As String)
		Try
			tipText = Strings.AutoSelect(tipText, String.Empty)

			Dim ttp As New CreateParams
			ttp.ClassName = TOOLTIPS_CLASS
			ttp.Style = WS_POPUP Or TTS_ALWAYSTIP Or TTS_NOPREFIX Or TTS_BALLOON

			' Reading Handle creates the control's window if it does not exist yet, so the tooltip
			' gets a real owner.
			ttp.Parent = parent.Handle

			' The NativeWindow is reused, and its old handle is destroyed before a new one is
			' created.
			If mNativeWindow Is Nothing Then
				mNativeWindow = New NativeWindow
			Else
				mNativeWindow.DestroyHandle()
			End If

			mNativeWindow.CreateHandle(ttp)

			Dim ti As New TOOLINFO
			ti.cbSize = Marshal.SizeOf(ti)
			' TTF_SUBCLASS lets the tooltip watch the parent's mouse messages on its own, so
			' hovering shows it without relaying events.
			ti.uFlags = TTF_SUBCLASS Or TTF_TRANSPARENT
			ti.hwnd = parent.Handle
			ti.lpszText = tipText
			GetClientRect(parent.Handle, ti.rect)

			Dim lpToolInfo As IntPtr
			' SendMessage takes a pointer, so the structure is copied to unmanaged memory.
			' DestroyStructure releases the marshalled text string, then FreeHGlobal frees the
			' block.
			lpToolInfo = Marshal.AllocHGlobal(Marshal.SizeOf(ti))
			If Not lpToolInfo.Equals(IntPtr.Zero) Then
				Marshal.StructureToPtr(ti, lpToolInfo, False)
				SendMessage(mNativeWindow.Handle, TTM_ADDTOOL, 0,
					lpToolInfo)
				Marshal.DestroyStructure(lpToolInfo, GetType(TOOLINFO))
				Marshal.FreeHGlobal(lpToolInfo)
				SendMessage(mNativeWindow.Handle, TTM_SETMAXTIPWIDTH,
					0, New IntPtr(mMaximumWidth))
				' The autopop delay is in milliseconds, so the balloon stays up for 30 seconds.
				SendMessage(mNativeWindow.Handle, TTM_SETDELAYTIME,
					TTDT_AUTOPOP, New IntPtr(30000))
				' A title is only set when non-empty; the icon value travels as wParam.
				If mTitle <> String.Empty Then
					Dim lpTitle As IntPtr
					lpTitle = Marshal.StringToHGlobalAuto(mTitle)
					SendMessage(mNativeWindow.Handle, TTM_SETTITLE,
						mTitleIcon, lpTitle)
					Marshal.FreeHGlobal(lpTitle)
				End If
			End If

			' Runs only when every step above succeeds; an exception is caught and leaves the
			' stored text unchanged.
			mTipText = tipText
		Catch ex As Exception

		End Try
	End Sub

	Protected Overridable Overloads Sub Dispose(
			ByVal disposing As Boolean)
		' The flag makes repeated Dispose calls skip DestroyHandle after the first call.
		If Not mDisposed Then
			If Not mNativeWindow Is Nothing Then
				mNativeWindow.DestroyHandle()
			End If
		End If
		mDisposed = True
	End Sub


End Class

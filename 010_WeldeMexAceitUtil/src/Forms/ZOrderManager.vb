Imports System.Timers

Namespace Forms


    ''' <summary>
    ''' This class is helper code to work around I believe a bug in the .Net libraries
    ''' so let's call it a work-around.  Basically it allows you to put a dialog window
    ''' in front of ALL windows, including all other window "always on top" windows.
    ''' </summary>
    Public Class ZOrderManager

        ''' <summary>
        ''' This constructor is called from within a dialog or form while it has access to
        ''' its HWnd.
        ''' </summary>
        Public Sub New(hWnd As Integer)
            Me.mhWnd = hWnd
        End Sub


        ''' <summary>
        ''' This function is the easiest way to force the dialog with a Me.Handle to come to the front.
        ''' It doesn't seem to work well with AlwaysOnTop windows but if forced once and cleared, then
        ''' it seems to keep working with always-on-top windows.
        ''' IF AROUND THE FIRST TIMES YOU SEE IT IS BEHIND ANOTHER ALWAYS ON TOP WINDOW AND AGAIN
        ''' YOU SET THE TOP WINDOW BACK ON TOP, IT WORKS.
        ''' </summary>
        Public Sub ForceTopmostIndirect()
            ' A zero handle makes these methods do nothing.
            If mhWnd <> 0 Then
                ' Defers the call to ForceTopmostDirect by about 10 ms.
                If mForceTopmost IsNot Nothing Then mForceTopmost.Dispose()
                mForceTopmost = New Timer(10)

                mForceTopmost.Enabled = True
            End If
        End Sub


        ''' <summary>
        ''' This is an exact, but possibly not efficient, way to force the window
        ''' to the front and keep it there even with other always on top windows.
        ''' IF AROUND THE FIRST TIMES YOU SEE IT IS BEHIND ANOTHER ALWAYS ON TOP WINDOW AND AGAIN
        ''' YOU SET THE TOP WINDOW BACK ON TOP, IT WORKS.
        ''' </summary>
        Public Sub ForceTopmostDirect()
            If mhWnd <> 0 Then
                ' NOMOVE and NOSIZE keep position and size, so the zero coordinates are ignored.
                SetWindowPos(mhWnd, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)
                ' About 10 ms later the window leaves the topmost band but stays in front of
                ' ordinary windows, so it does not remain always-on-top.
                If mClearTopmost IsNot Nothing Then mClearTopmost.Dispose()
                mClearTopmost = New Timer(10)

                mClearTopmost.Enabled = True
            End If
        End Sub


        Public Sub ClearTopmost()
            If mhWnd <> 0 Then
                SetWindowPos(mhWnd, HWND_NOTOPMOST, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)
            End If
        End Sub


        Private Sub OnForcingTopmost(sender As Object, e As ElapsedEventArgs) Handles mForceTopmost.Elapsed
            ' Disabled first because a System.Timers timer repeats by default; Elapsed also runs
            ' on a worker thread, not the UI thread.
            mForceTopmost.Enabled = False

            ForceTopmostDirect()
        End Sub

        Private Sub OnClearingTopmost(sender As Object, e As ElapsedEventArgs) Handles mClearTopmost.Elapsed
            mClearTopmost.Enabled = False

            ClearTopmost()
        End Sub


        Private Const HWND_BOTTOM As Int32 = 1
        Private Const HWND_TOP As Int32 = 0
        ''' <summary>
        ''' Win32 insert-after values selecting the topmost and non-topmost bands.
        ''' </summary>
        Private Const HWND_TOPMOST As Int32 = -1
        Private Const HWND_NOTOPMOST As Int32 = -2
        Private Const HWND_NULL As Int32 = 0

        Private Const SWP_NOMOVE As Integer = &H2
        Private Const SWP_NOSIZE As Integer = &H1

        <System.Runtime.InteropServices.DllImport("user32", EntryPoint:="SetWindowPos", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
        Private Shared Function SetWindowPos(ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, _
        ByVal y As Integer, ByVal cX As Integer, ByVal cY As Integer, ByVal wFlags As Integer) As Integer
        End Function

        Private WithEvents mForceTopmost As Timer
        Private WithEvents mClearTopmost As Timer

        Private mhWnd As Integer

    End Class

End Namespace

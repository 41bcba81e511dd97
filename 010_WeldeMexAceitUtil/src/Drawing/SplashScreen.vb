Namespace Drawing

    ''' <summary>
    ''' A borderless window that shows a picture in the middle of the screen and closes itself
    ''' after the given number of seconds or when clicked.
    ''' </summary>
    Public Class SplashScreen : Inherits Form

        Private WithEvents mTimer As New Timer

        Public Sub New(ByVal picture As Image, ByVal duration As Integer)
            FormBorderStyle = FormBorderStyle.None
            StartPosition = FormStartPosition.CenterScreen
            ShowInTaskbar = False
            TopMost = True
            BackgroundImage = picture
            ClientSize = picture.Size
            mTimer.Interval = duration * 1000
            mTimer.Start()
        End Sub

        Private Sub OnTick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
            mTimer.Stop()
            Close()
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            Close()
        End Sub

    End Class

End Namespace

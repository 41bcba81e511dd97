Namespace Forms.Views
Public Class SinglePanelViewForm

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Only this constructor registers the panel and makes it the client container.
    ''' </summary>
    Public Sub New(ByVal caption As String, ByVal id As String, ByVal helpKeyword As String, ByVal smallIcon As Icon)
        MyBase.New(caption, id, helpKeyword, smallIcon)
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        MyBase.RegisterContainer(Me.ViewContainerPanel)
        MyBase.ClientContainer = Me.ViewContainerPanel

    End Sub

    Private Sub OnFormVisible(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            ' Every view on the panel is activated and refreshed each time the form is shown;
            ' hiding the form does not deactivate them.
            For Each activeView As View In Me.ViewContainerPanel.Views : activeView.IsActive = True : activeView.Refresh() : Next
        End If
    End Sub

End Class
End Namespace

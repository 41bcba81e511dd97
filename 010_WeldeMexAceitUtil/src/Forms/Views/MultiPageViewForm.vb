' Lays out groups of views as tab pages inside TabContainer, building each page through AddPage,
' which registers it with the base form before adding it to the tab control. When a page is
' resized, the tab control grows to fit it. On load, the start tab is selected. Each time the
' selected tab changes or the form becomes visible, views on unselected ViewContainerPages are
' deactivated and views on the selected page are activated and refreshed. Protected helpers scale
' points and sizes by a factor.
Option Strict On
Option Explicit On

Namespace Forms.Views
Public Class MultiPageViewForm

    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Protected Sub New(ByVal id As String, ByVal helpKeyword As String)
        MyBase.New(id, helpKeyword)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.ClientContainer = Me.TabContainer

    End Sub

    Public Sub New(ByVal caption As String, ByVal id As String, ByVal helpKeyword As String, ByVal smallIcon As Icon)
        MyBase.New(caption, id, helpKeyword, smallIcon)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.ClientContainer = Me.TabContainer

    End Sub

    Private mStartTabIndex As Integer = 0
    Public Property StartTabIndex() As Integer
        Get
            Return mStartTabIndex
        End Get
        Set(ByVal value As Integer)
            mStartTabIndex = value
        End Set
    End Property

    Public Function AddPage(ByVal text As String, ByVal ParamArray views() As View) As ViewContainerPage
        Dim rect As Rectangle = Me.TabContainer.ClientRectangle
        Dim page As New ViewContainerPage(text)
        ' Insets the page inside the tab control's client area. For a rectangle at 0,0 sized
        ' 400x300, the page sits at (4,22) with size 392x274.
        page.Location = New Point(rect.X + 4, rect.Y + 22)
        page.Size = New Size(rect.Width - 8, rect.Height - 26)
        AddHandler page.Resize, AddressOf Me.OnPageResize
        Me.RegisterContainer(page)
        Me.TabContainer.Controls.Add(page)
        page.Views.AddRange(views)

        Return page

    End Function

    Public Sub AddGroups(ByVal viewGroups As ViewGroupCollection)

        For Each group As ViewGroup In viewGroups
            ' Groups with no views are skipped, so no empty tabs are created.
            If group.Views.Count > 0 Then Me.AddPage(group.Name).Views.AddRange(group.Views)
        Next

    End Sub

    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Try

            ' An index outside the existing tabs falls back to the first tab. For example, a
            ' StartTabIndex of 5 with 3 tabs selects index 0.
            If Me.mStartTabIndex >= 0 AndAlso Me.mStartTabIndex < Me.TabContainer.TabCount Then
                Me.TabContainer.SelectedIndex = Me.mStartTabIndex
            Else
                Me.TabContainer.SelectedIndex = 0
            End If

        Catch ex As Exception

            ' Failures while selecting the tab are displayed here rather than escaping the Load
            ' handler.
            Exceptions.Exception.Display(ex)

        End Try

    End Sub

    Private Sub OnPageResize(ByVal sender As Object, ByVal e As EventArgs)
        If TypeOf sender Is ViewContainerPage Then
            Dim page As ViewContainerPage = DirectCast(sender, ViewContainerPage)
            ' Reverses the inset from AddPage and only ever enlarges the control. A page 300 high
            ' needs the container to be at least 326 high.
            If Me.TabContainer.Height < page.Height + 26 Then Me.TabContainer.Height = page.Height + 26
            If Me.TabContainer.Width < page.Width + 8 Then Me.TabContainer.Width = page.Width + 8
        End If

    End Sub

    Private Sub OnTabPageChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TabContainer.SelectedIndexChanged

        ' Nothing is toggled unless the selected tab is a ViewContainerPage, so plain TabPages
        ' never cause views to be deactivated.
        If sender Is Me.TabContainer AndAlso Me.TabContainer.TabPages.Count > 0 AndAlso TypeOf Me.TabContainer.SelectedTab Is ViewContainerPage Then

            For Each page As Windows.Forms.TabPage In Me.TabContainer.TabPages
                If TypeOf page Is ViewContainerPage AndAlso page IsNot Me.TabContainer.SelectedTab Then
                    Dim viewPage As ViewContainerPage = CType(page, ViewContainerPage)
                    ' Deactivation of the other pages runs before the selected page's views are
                    ' activated.
                    For Each inactiveView As View In viewPage.Views : inactiveView.IsActive = False : Next
                End If
            Next

            Dim activePage As ViewContainerPage = CType(Me.TabContainer.SelectedTab, ViewContainerPage)
            For Each activeView As View In activePage.Views : activeView.IsActive = True : activeView.Refresh() : Next

        End If

    End Sub

    Private Sub OnFormVisible(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged

        ' Passes TabContainer as the sender so the guard in OnTabPageChanged accepts the call,
        ' reactivating the current page's views each time the form is shown.
        If Me.Visible Then Me.OnTabPageChanged(Me.TabContainer, Nothing)

    End Sub

    Protected Function ScalePoint(ByVal referencePoint As Point, ByVal factor As Double) As Point
        Return ScalePoint(referencePoint.X, referencePoint.Y, factor)
    End Function

    Protected Function ScalePoint(ByVal x As Integer, ByVal y As Integer, ByVal factor As Double) As Point
        ' CInt rounds half to even. For example, 3 * 1.5 = 4.5 becomes 4.
        Return New Point(CInt(x * factor), CInt(y * factor))
    End Function

    Protected Function ScaleSize(ByVal referenceSize As Size, ByVal factor As Double) As Size
        Return ScaleSize(referenceSize.Width, referenceSize.Height, factor)
    End Function

    Protected Function ScaleSize(ByVal width As Integer, ByVal height As Integer, ByVal factor As Double) As Size
        Return New Size(CInt(width * factor), CInt(height * factor))
    End Function

End Class
End Namespace

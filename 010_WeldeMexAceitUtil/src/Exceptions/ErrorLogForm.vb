' Shows a LoggedException's log entries in a dialog, one list row per entry, with each row's Tag
' holding the inner exception at the same index. The basic constructor sets the icon from the
' severity, the title from the message, and fills the list. The extended constructor builds on it
' to add an optional Continue button and a blurb above the list. Choosing one row and pressing
' Details or double-clicking opens that row's exception, nesting another log dialog when needed.
Option Compare Text

Namespace Exceptions

Public Class ErrorLogForm
    Public Sub New(ByVal ex As LoggedException, ByVal blurb As String, ByVal allowContinue As Boolean)
        Me.New(ex)
        Me.ContinueButton.Visible = allowContinue
        Me.ContinueButton.Enabled = allowContinue
        ' When continuing is allowed, closing the dialog means cancelling.
        If allowContinue Then Me.CloseButton.Text = "&Cancel"
        If blurb <> String.Empty Then
            Me.BlurbLabel.Text = blurb
            Me.BlurbLabel.Visible = True
            ' Shrinking the list and moving it down by the blurb's height keeps its bottom edge in
            ' place and frees the top for the blurb.
            With Me.LogView
                .Height -= Me.BlurbLabel.Height
            End With
            With Me.LogView
                .Top += Me.BlurbLabel.Height
            End With
        End If
    End Sub

    Public Sub New(ByVal ex As LoggedException)
        Me.InitializeComponent()

        ' Determine the icon to use
        Dim iconType As Util.Drawing.IconEnum = Util.Drawing.IconEnum.TriangleExclamation
        ' Any other severity keeps the triangle-exclamation default.
        Select Case ex.Severity
            Case ErrorSeverityEnum.Critical
                iconType = Util.Drawing.IconEnum.Error
            Case ErrorSeverityEnum.Warning
                iconType = Util.Drawing.IconEnum.Warning
            Case ErrorSeverityEnum.Information
                iconType = Util.Drawing.IconEnum.Information
        End Select
        Me.Icon = Util.Drawing.Icons.LoadIcon(16, iconType)

        Me.Text = ex.Message

        Me.DetailsButton.Enabled = ex.HasInnerExceptions

        ' Initialize list view
        Me.LogView.Columns.Add("Description", Me.LogView.Width - 24, HorizontalAlignment.Left)

        ' Add entries
        Dim i As Integer
        For i = 0 To ex.LogEntryCount - 1
            ' The row text comes from the indexer. The Tag is read back by OnViewDetails.
            Me.LogView.Items.Add(ex(i)).Tag = ex.InnerException(i)
        Next
    End Sub

    Private Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The size after layout becomes the floor, so the dialog can grow but not shrink.
            Me.MinimumSize = Me.Size
        Catch ex As System.Exception
            Exception.Display(ex)
        End Try
    End Sub

    Private Sub OnLogResize(ByVal sender As Object, ByVal e As EventArgs) Handles LogView.Resize
        Try
            If Not Me.LogView Is Nothing AndAlso Me.LogView.Columns.Count > 0 Then
                ' This uses the same width-minus-24 rule as the constructor, so the single column
                ' tracks the list's width.
                Me.LogView.Columns.Item(0).Width = Me.LogView.Width - 24
            End If
        Catch ex As System.Exception
            Exception.Display(ex)
        End Try
    End Sub

    Private Sub OnViewDetails(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DetailsButton.Click, LogView.DoubleClick
        If Me.LogView.SelectedItems.Count = 1 Then
            Dim ex As Object = Me.LogView.SelectedItems.Item(0).Tag
            If TypeOf ex Is LoggedException Then
                Dim logEx As LoggedException = DirectCast(ex, LoggedException)
                ' With no entries, the exception itself is shown. With one entry and inner
                ' exceptions, only the first inner exception is shown. Otherwise a nested modal
                ' log is opened and disposed once it closes.
                If logEx.LogEntryCount = 0 Then
                    Exception.Display(logEx)
                ElseIf logEx.LogEntryCount = 1 AndAlso logEx.HasInnerExceptions Then
                    Exception.Display(logEx.InnerException(0))
                Else
                    Dim log As ErrorLogForm = New ErrorLogForm(logEx)
                    log.ShowDialog()
                    log.Dispose()
                End If
            ElseIf TypeOf ex Is System.Exception Then
                Exception.Display(DirectCast(ex, System.Exception))
            End If
        End If
    End Sub

End Class

End Namespace

' Shows an error message in a dialog that opens collapsed, with a Details button to reveal or hide
' the full text. The constructor records the designer layout before collapsing the form for the
' first time. HideDetails stores the expanded height and minimum size only on that first call.
' ShowDetails uses those stored values to restore the expanded layout.
Namespace Exceptions
Friend Class ErrorTraceForm

	Dim mExpandedMinimumSize As Size
	Dim mExpandedActualHeight As Integer = 0
	Dim mGapToButtons As Integer = 0
	Dim mShowingDetails As Boolean = True

    Public Sub New(label As String, message As String, caption As String, severity As ErrorSeverityEnum)

        InitializeComponent()

		' Any severity not matched below keeps the triangle icon.
		Dim iconValue As Drawing.IconEnum = Drawing.IconEnum.TriangleExclamation
        Select Case severity
            Case ErrorSeverityEnum.Critical
                iconValue = Drawing.IconEnum.Error
            Case ErrorSeverityEnum.Warning
                iconValue = Drawing.IconEnum.Warning
            Case ErrorSeverityEnum.Information
                iconValue = Drawing.IconEnum.Information
        End Select
        Me.Icon = Drawing.Icons.LoadIcon(16, iconValue)

		'The regular "text" of the error
		'----------------------------------------------------------------------------------------
		Me.Text = caption
        Me.ErrorTextBox.Text = message
        Me.ErrorTextBox.SelectionLength = 0

        'Additional text
        '----------------------------------------------------------------------------------------
        Me.SupportLabel.Text = label

		' Takes the designer size as the expanded minimum before HideDetails shrinks the form.
		MinimumSize = Size
		mGapToButtons = CloseButton.Top - ErrorTextBox.Bottom

		HideDetails()

	End Sub
	Private Sub OnFormLoad(sender As Object, e As EventArgs) Handles Me.Load

	End Sub

	Private Sub OnCopy(sender As Object, e As EventArgs) Handles CopyButton.Click
		Try
			Clipboard.SetDataObject(ErrorTextBox.Text, True)
		Catch ex As System.Exception
			Exception.Display(ex)
		End Try
	End Sub

	Private Sub OnDetails(sender As Object, e As EventArgs) Handles DetailsButton.Click
		Try
			If mShowingDetails Then
				HideDetails()
			Else
				ShowDetails()
			End If
		Catch ex As System.Exception
			Exception.Display(ex)
		End Try
	End Sub

	Private Sub HideDetails()
		mShowingDetails = False
		DetailsButton.Text = "&Details >>"

		ErrorTextBox.Visible = False
		' The text box is detached from the bottom edge so that shrinking the form doesn't squash
		' it.
		ErrorTextBox.Anchor = ErrorTextBox.Anchor And Not AnchorStyles.Bottom

		'only need to do this once
		If mExpandedActualHeight = 0 Then
			mExpandedActualHeight = Height
		End If

		If mExpandedMinimumSize.IsEmpty Then
			mExpandedMinimumSize = Me.MinimumSize
		End If

		' The minimum height is cleared first, because otherwise it would block the shrink on the
		' next line.
		MinimumSize = New Size(MinimumSize.Width, 0)
		Height -= DetailsButton.Top - ErrorTextBox.Top
		MinimumSize = New Size(MinimumSize.Width, Height)
		' The minimum and maximum share the collapsed height, so the user can only resize the
		' width.
		MaximumSize = New Size(Windows.Forms.SystemInformation.MaxWindowTrackSize.Width, Height)
	End Sub

	Private Sub ShowDetails()
		mShowingDetails = True
		DetailsButton.Text = "<< &Details"

		' An empty size removes the height cap that was set while collapsed.
		MaximumSize = New Size
		Height = mExpandedActualHeight
		MinimumSize = mExpandedMinimumSize
		' The text box is refitted to leave the original gap above the buttons.
		ErrorTextBox.Height = CloseButton.Top - ErrorTextBox.Top - mGapToButtons
		ErrorTextBox.Anchor = ErrorTextBox.Anchor Or AnchorStyles.Bottom
		ErrorTextBox.Visible = True
	End Sub

End Class
End Namespace

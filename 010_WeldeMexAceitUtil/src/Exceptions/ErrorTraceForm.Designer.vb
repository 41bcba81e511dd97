Namespace Exceptions
Partial Class ErrorTraceForm
    Inherits Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SupportLabel As System.Windows.Forms.Label
    Friend WithEvents ErrorTextBox As TextBox
    Friend WithEvents CloseButton As Button
    Friend WithEvents CopyButton As Button
    Friend WithEvents DetailsButton As Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SupportLabel = New System.Windows.Forms.Label()
        Me.ErrorTextBox = New System.Windows.Forms.TextBox()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.CopyButton = New System.Windows.Forms.Button()
        Me.DetailsButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'SupportLabel
        '
        Me.SupportLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SupportLabel.Location = New System.Drawing.Point(8, 8)
        Me.SupportLabel.Name = "SupportLabel"
        Me.SupportLabel.Size = New System.Drawing.Size(552, 56)
        Me.SupportLabel.TabIndex = 1
        '
        'ErrorTextBox
        '
        Me.ErrorTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ErrorTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.ErrorTextBox.Location = New System.Drawing.Point(8, 64)
        Me.ErrorTextBox.Multiline = True
        Me.ErrorTextBox.Name = "ErrorTextBox"
        Me.ErrorTextBox.ReadOnly = True
        Me.ErrorTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.ErrorTextBox.Size = New System.Drawing.Size(552, 176)
        Me.ErrorTextBox.TabIndex = 2
        Me.ErrorTextBox.Text = ""
        Me.ErrorTextBox.WordWrap = False
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(456, 249)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(104, 24)
        Me.CloseButton.TabIndex = 0
        Me.CloseButton.Text = "&Close"
        '
        'CopyButton
        '
        Me.CopyButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CopyButton.Location = New System.Drawing.Point(344, 248)
        Me.CopyButton.Name = "CopyButton"
        Me.CopyButton.Size = New System.Drawing.Size(104, 24)
        Me.CopyButton.TabIndex = 3
        Me.CopyButton.Text = "C&opy"
        '
        'DetailsButton
        '
        Me.DetailsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DetailsButton.Location = New System.Drawing.Point(232, 248)
        Me.DetailsButton.Name = "DetailsButton"
        Me.DetailsButton.Size = New System.Drawing.Size(104, 24)
        Me.DetailsButton.TabIndex = 4
        Me.DetailsButton.Text = "<< &Details"
        '
        'ErrorTraceForm
        '
        Me.AcceptButton = Me.CloseButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(568, 278)
        Me.Controls.Add(Me.DetailsButton)
        Me.Controls.Add(Me.CopyButton)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.ErrorTextBox)
        Me.Controls.Add(Me.SupportLabel)
        Me.MinimizeBox = False
        Me.Name = "ErrorTraceForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Unexpected Error"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace

Namespace Forms.Views

    Partial Public Class ViewFormBase
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents OkayButton As System.Windows.Forms.Button
        Friend WithEvents CloseButton As System.Windows.Forms.Button
        Friend WithEvents ShowHelpButton As System.Windows.Forms.Button
        Protected WithEvents ToolTip As System.Windows.Forms.ToolTip
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Me.OkayButton = New System.Windows.Forms.Button
            Me.CloseButton = New System.Windows.Forms.Button
            Me.ShowHelpButton = New System.Windows.Forms.Button
            Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
            Me.SuspendLayout()
            '
            'OkayButton
            '
            Me.OkayButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.OkayButton.Location = New System.Drawing.Point(151, 93)
            Me.OkayButton.Name = "OkayButton"
            Me.OkayButton.Size = New System.Drawing.Size(72, 24)
            Me.OkayButton.TabIndex = 2
            Me.OkayButton.Text = "&OK"
            '
            'CloseButton
            '
            Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.CloseButton.Location = New System.Drawing.Point(231, 93)
            Me.CloseButton.Name = "CloseButton"
            Me.CloseButton.Size = New System.Drawing.Size(72, 24)
            Me.CloseButton.TabIndex = 3
            Me.CloseButton.Text = "&Cancel"
            '
            'ShowHelpButton
            '
            Me.ShowHelpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ShowHelpButton.Enabled = False
            Me.ShowHelpButton.Location = New System.Drawing.Point(311, 93)
            Me.ShowHelpButton.Name = "ShowHelpButton"
            Me.ShowHelpButton.Size = New System.Drawing.Size(72, 24)
            Me.ShowHelpButton.TabIndex = 5
            Me.ShowHelpButton.Text = "&Help"
            '
            'ToolTip
            '
            Me.ToolTip.AutoPopDelay = 60000
            Me.ToolTip.InitialDelay = 500
            Me.ToolTip.ReshowDelay = 100
            '
            'ViewFormBase
            '
            Me.AcceptButton = Me.OkayButton
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.CloseButton
            Me.ClientSize = New System.Drawing.Size(392, 126)
            Me.Controls.Add(Me.ShowHelpButton)
            Me.Controls.Add(Me.OkayButton)
            Me.Controls.Add(Me.CloseButton)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "ViewFormBase"
            Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
            Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace

Namespace Forms.Views
Partial Class MultiPageViewForm
    Inherits WeldeMex.Aceit.Util.Forms.Views.ViewFormBase

    Private components As System.ComponentModel.IContainer

    Friend WithEvents TabContainer As WeldeMex.Aceit.Util.Forms.Views.TabControlEx

    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TabContainer = New WeldeMex.Aceit.Util.Forms.Views.TabControlEx()
        Me.SuspendLayout()
        '
        'TabContainer
        '
        Me.TabContainer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabContainer.Location = New System.Drawing.Point(8, 8)
        Me.TabContainer.Name = "TabContainer"
        Me.TabContainer.SelectedIndex = 0
        Me.TabContainer.Size = New System.Drawing.Size(376, 80)
        Me.TabContainer.TabIndex = 14
        '
        'MultiPageViewForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabContainer)
        Me.Name = "MultiPageViewForm"
        Me.Controls.SetChildIndex(Me.TabContainer, 0)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace

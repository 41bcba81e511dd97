Namespace Forms.Views
Partial Public Class SinglePanelViewForm
    Inherits WeldeMex.Aceit.Util.Forms.Views.ViewFormBase

    Private components As System.ComponentModel.IContainer

    Public WithEvents ViewContainerPanel As WeldeMex.Aceit.Util.Forms.Views.ViewContainerPanel

    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ViewContainerPanel = New WeldeMex.Aceit.Util.Forms.Views.ViewContainerPanel()
        Me.SuspendLayout()
        '
        'ViewContainerPanel
        '
        Me.ViewContainerPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ViewContainerPanel.Location = New System.Drawing.Point(8, 8)
        Me.ViewContainerPanel.Name = "ViewContainerPanel"
        Me.ViewContainerPanel.Size = New System.Drawing.Size(376, 80)
        Me.ViewContainerPanel.TabIndex = 6
        Me.ViewContainerPanel.ToolTipProvider = Nothing
        '
        'SinglePanelViewForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ViewContainerPanel)
        Me.Name = "SinglePanelViewForm"
        Me.Controls.SetChildIndex(Me.ViewContainerPanel, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace

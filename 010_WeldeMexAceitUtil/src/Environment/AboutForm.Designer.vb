Namespace Environment
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents LongTitleLabel As System.Windows.Forms.Label
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents DateLabel As System.Windows.Forms.Label
    Friend WithEvents BuildLabel As System.Windows.Forms.Label
    Friend WithEvents CopyrightLabel As System.Windows.Forms.Label
    Friend WithEvents SerialNumberLabel As System.Windows.Forms.Label
    Friend WithEvents LicenseButton As System.Windows.Forms.Button
    Friend WithEvents OkayButton As System.Windows.Forms.Button
    Friend WithEvents AppIcon As System.Windows.Forms.PictureBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LongTitleLabel = New System.Windows.Forms.Label()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.DateLabel = New System.Windows.Forms.Label()
        Me.BuildLabel = New System.Windows.Forms.Label()
        Me.CopyrightLabel = New System.Windows.Forms.Label()
        Me.SerialNumberLabel = New System.Windows.Forms.Label()
        Me.LicenseButton = New System.Windows.Forms.Button()
        Me.OkayButton = New System.Windows.Forms.Button()
        Me.AppIcon = New System.Windows.Forms.PictureBox()
        Me.SuspendLayout
        '
        'LongTitleLabel
        '
        Me.LongTitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.LongTitleLabel.Location = New System.Drawing.Point(64, 8)
        Me.LongTitleLabel.Name = "LongTitleLabel"
        Me.LongTitleLabel.Size = New System.Drawing.Size(288, 56)
        Me.LongTitleLabel.TabIndex = 0
        Me.LongTitleLabel.Text = "[Long Title]"
        '
        'VersionLabel
        '
        Me.VersionLabel.Location = New System.Drawing.Point(64, 72)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Size = New System.Drawing.Size(288, 16)
        Me.VersionLabel.TabIndex = 1
        Me.VersionLabel.Text = "Version [Version]"
        '
        'DateLabel
        '
        Me.DateLabel.Location = New System.Drawing.Point(64, 88)
        Me.DateLabel.Name = "DateLabel"
        Me.DateLabel.Size = New System.Drawing.Size(288, 16)
        Me.DateLabel.TabIndex = 2
        Me.DateLabel.Text = "[Date]"
        '
        'BuildLabel
        '
        Me.BuildLabel.Location = New System.Drawing.Point(64, 104)
        Me.BuildLabel.Name = "BuildLabel"
        Me.BuildLabel.Size = New System.Drawing.Size(288, 16)
        Me.BuildLabel.TabIndex = 3
        Me.BuildLabel.Text = "[Build]"
        '
        'CopyrightLabel
        '
        Me.CopyrightLabel.Location = New System.Drawing.Point(64, 144)
        Me.CopyrightLabel.Name = "CopyrightLabel"
        Me.CopyrightLabel.Size = New System.Drawing.Size(288, 72)
        Me.CopyrightLabel.TabIndex = 4
        Me.CopyrightLabel.Text = "[Copyright]"
        '
        'SerialNumberLabel
        '
        Me.SerialNumberLabel.Location = New System.Drawing.Point(64, 224)
        Me.SerialNumberLabel.Name = "SerialNumberLabel"
        Me.SerialNumberLabel.Size = New System.Drawing.Size(288, 24)
        Me.SerialNumberLabel.TabIndex = 5
        Me.SerialNumberLabel.Text = "Serial Number [Serial Number]"
        '
        'LicenseButton
        '
        Me.LicenseButton.Location = New System.Drawing.Point(200, 256)
        Me.LicenseButton.Name = "LicenseButton"
        Me.LicenseButton.Size = New System.Drawing.Size(72, 24)
        Me.LicenseButton.TabIndex = 6
        Me.LicenseButton.Text = "&License"
        '
        'OkayButton
        '
        Me.OkayButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkayButton.Location = New System.Drawing.Point(280, 256)
        Me.OkayButton.Name = "OkayButton"
        Me.OkayButton.Size = New System.Drawing.Size(72, 24)
        Me.OkayButton.TabIndex = 7
        Me.OkayButton.Text = "&OK"
        '
        'AppIcon
        '
        Me.AppIcon.Location = New System.Drawing.Point(16, 8)
        Me.AppIcon.Name = "AppIcon"
        Me.AppIcon.Size = New System.Drawing.Size(32, 32)
        Me.AppIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.AppIcon.TabIndex = 8
        Me.AppIcon.TabStop = false
        '
        'AboutForm
        '
        Me.AcceptButton = Me.OkayButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.OkayButton
        Me.ClientSize = New System.Drawing.Size(362, 295)
        Me.Controls.Add(Me.AppIcon)
        Me.Controls.Add(Me.OkayButton)
        Me.Controls.Add(Me.LicenseButton)
        Me.Controls.Add(Me.SerialNumberLabel)
        Me.Controls.Add(Me.CopyrightLabel)
        Me.Controls.Add(Me.BuildLabel)
        Me.Controls.Add(Me.DateLabel)
        Me.Controls.Add(Me.VersionLabel)
        Me.Controls.Add(Me.LongTitleLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "AboutForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About [Title]"
        Me.ResumeLayout(false)
        
End Sub
End Class
End Namespace

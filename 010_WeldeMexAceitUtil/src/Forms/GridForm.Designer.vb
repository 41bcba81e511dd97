Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GridForm
    Inherits DisplayForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ColumnHeaderStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DefaultStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim RowHeaderStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.GridView = New System.Windows.Forms.DataGridView
        CType(Me.GridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridView
        '
        Me.GridView.AllowUserToAddRows = False
        Me.GridView.AllowUserToDeleteRows = False
        Me.GridView.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        ColumnHeaderStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        ColumnHeaderStyle1.BackColor = System.Drawing.SystemColors.Control
        ColumnHeaderStyle1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ColumnHeaderStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        ColumnHeaderStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        ColumnHeaderStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        ColumnHeaderStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GridView.ColumnHeadersDefaultCellStyle = ColumnHeaderStyle1
        Me.GridView.ColumnHeadersVisible = False
        DefaultStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DefaultStyle1.BackColor = System.Drawing.SystemColors.Window
        DefaultStyle1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DefaultStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DefaultStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DefaultStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DefaultStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.GridView.DefaultCellStyle = DefaultStyle1
        Me.GridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridView.Location = New System.Drawing.Point(0, 0)
        Me.GridView.Name = "GridView"
        Me.GridView.ReadOnly = True
        RowHeaderStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        RowHeaderStyle1.BackColor = System.Drawing.SystemColors.Control
        RowHeaderStyle1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        RowHeaderStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        RowHeaderStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        RowHeaderStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        RowHeaderStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.GridView.RowHeadersDefaultCellStyle = RowHeaderStyle1
        Me.GridView.RowHeadersVisible = False
        Me.GridView.RowTemplate.Height = 15
        Me.GridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.GridView.TabIndex = 0
        '
        'DisplayPanel
        '
        Me.DisplayPanel.Controls.Add(Me.GridView)
        '
        'GridForm
        '
        Me.Name = "GridForm"
        CType(Me.GridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GridView As System.Windows.Forms.DataGridView

End Class
End Namespace

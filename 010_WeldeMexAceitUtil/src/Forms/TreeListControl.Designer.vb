Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TreeListControl
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Headers = New System.Windows.Forms.ListView()
        Me.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.ScrollingHeaderPanel = New System.Windows.Forms.Panel()
        Me.ListPanel = New System.Windows.Forms.Panel()
        Me.TreeView = New TreeListControl.BufferedTree()
        Me.LeftColumnPanel = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel.SuspendLayout()
        Me.HeaderPanel.SuspendLayout()
        Me.ScrollingHeaderPanel.SuspendLayout()
        Me.ListPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Headers
        '
        Me.Headers.BackColor = System.Drawing.SystemColors.ScrollBar
        Me.Headers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Headers.Location = New System.Drawing.Point(0, 0)
        Me.Headers.Margin = New System.Windows.Forms.Padding(0)
        Me.Headers.Name = "Headers"
        Me.Headers.Size = New System.Drawing.Size(200, 100)
        Me.Headers.TabIndex = 0
        Me.Headers.UseCompatibleStateImageBehavior = False
        '
        'TableLayoutPanel
        '
        Me.TableLayoutPanel.ColumnCount = 1
        Me.TableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel.Controls.Add(Me.HeaderPanel, 0, 0)
        Me.TableLayoutPanel.Controls.Add(Me.ListPanel, 0, 1)
        Me.TableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel.Name = "TableLayoutPanel"
        Me.TableLayoutPanel.RowCount = 2
        Me.TableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.42654!))
        Me.TableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 248.0!))
        Me.TableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel.Size = New System.Drawing.Size(383, 362)
        Me.TableLayoutPanel.TabIndex = 2
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.SystemColors.Control
        Me.HeaderPanel.Controls.Add(Me.ScrollingHeaderPanel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.HeaderPanel.Name = "HeaderPanel"
        Me.HeaderPanel.Size = New System.Drawing.Size(383, 114)
        Me.HeaderPanel.TabIndex = 4
        '
        'ScrollingHeaderPanel
        '
        Me.ScrollingHeaderPanel.Controls.Add(Me.Headers)
        Me.ScrollingHeaderPanel.Location = New System.Drawing.Point(170, 4)
        Me.ScrollingHeaderPanel.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.ScrollingHeaderPanel.Name = "ScrollingHeaderPanel"
        Me.ScrollingHeaderPanel.Size = New System.Drawing.Size(200, 100)
        Me.ScrollingHeaderPanel.TabIndex = 1
        '
        'ListPanel
        '
        Me.ListPanel.Controls.Add(Me.TreeView)
        Me.ListPanel.Controls.Add(Me.LeftColumnPanel)
        Me.ListPanel.Location = New System.Drawing.Point(0, 114)
        Me.ListPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.ListPanel.Name = "ListPanel"
        Me.ListPanel.Size = New System.Drawing.Size(383, 110)
        Me.ListPanel.TabIndex = 5
        '
        'TreeView
        '
        Me.TreeView.Location = New System.Drawing.Point(137, 36)
        Me.TreeView.Name = "TreeView"
        Me.TreeView.Size = New System.Drawing.Size(233, 55)
        Me.TreeView.TabIndex = 1
        '
        'LeftColumnPanel
        '
        Me.LeftColumnPanel.BackColor = System.Drawing.SystemColors.Control
        Me.LeftColumnPanel.Location = New System.Drawing.Point(0, 36)
        Me.LeftColumnPanel.Name = "LeftColumnPanel"
        Me.LeftColumnPanel.Size = New System.Drawing.Size(100, 55)
        Me.LeftColumnPanel.TabIndex = 0
        Me.LeftColumnPanel.Visible = False
        '
        'TreeListControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Controls.Add(Me.TableLayoutPanel)
        Me.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Name = "TreeListControl"
        Me.Size = New System.Drawing.Size(383, 362)
        Me.TableLayoutPanel.ResumeLayout(False)
        Me.HeaderPanel.ResumeLayout(False)
        Me.ScrollingHeaderPanel.ResumeLayout(False)
        Me.ListPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents Headers As System.Windows.Forms.ListView
    Private WithEvents TableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Private WithEvents HeaderPanel As System.Windows.Forms.Panel
    Private WithEvents ScrollingHeaderPanel As System.Windows.Forms.Panel
    Private WithEvents ListPanel As System.Windows.Forms.Panel
    Private WithEvents TreeView As TreeListControl.BufferedTree
    Private WithEvents LeftColumnPanel As System.Windows.Forms.Panel

End Class
End Namespace

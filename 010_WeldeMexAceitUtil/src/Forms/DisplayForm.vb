Option Compare Text
Imports WeldeMex.Aceit.Util.Settings

Namespace Forms
''' <summary>
''' Base tool window that hosts one display control in DisplayPanel, with a footer label under it
''' that is sized to fit the footer text.
''' </summary>
Public Class DisplayForm

    Private mId As String = Nothing
    Private mFormOptions As FormOptions = Nothing
    Private mSize As Size

    Public Sub New(ByVal caption As String, ByVal icon As System.Drawing.Icon)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        FooterLabel.BackColor = Me.BackColor

        ' Set the Form Caption and Icon
        Me.Text = caption
        Me.Icon = icon
    End Sub

    Public Sub New(ByVal id As String, ByVal caption As String, ByVal icon As System.Drawing.Icon)
        Me.New(caption, icon)

        mId = id
    End Sub

    Public Sub New(ByVal size As Size, ByVal caption As String, ByVal icon As System.Drawing.Icon)
        Me.New(caption, icon)

        mSize = size
    End Sub

    Public ReadOnly Property Id() As String
        Get
            Return mId
        End Get
    End Property

    Public Overridable ReadOnly Property Footer() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property FooterAlignment() As System.Drawing.ContentAlignment
        Get
            Return System.Drawing.ContentAlignment.MiddleLeft
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Set the footer text and alignment
        FooterLabel.Text = Footer
        FooterLabel.TextAlign = FooterAlignment
        ResizeFooter()

        ' A Nothing id compares equal to an empty string here, so forms built without an id skip
        ' FormOptions binding.
        If mId <> String.Empty Then
            ' If we have an ID then attempt to restore the last size and location
            mFormOptions = FormOptions.Bind(Me, mId)
        Else
            ' Othewise set the size according to the size constructor passed

            If mSize.Width * mSize.Height <> 0 Then
                ' Reached only when both dimensions are nonzero; the size also becomes the
                ' minimum, so the user cannot shrink the form below it.
                Me.Size = mSize
                Me.MinimumSize = mSize
            End If
        End If
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' OnLoad fits the footer once itself; this keeps it fitted after later resizes while the
        ' form is visible.
        If Me.Visible Then
            ' Set height and text of footer label
            ResizeFooter()
        End If
    End Sub

    ''' <summary>
    ''' Adds the control only once, so repeated calls with the same control change nothing.
    ''' </summary>
    Protected Sub SetDisplayControl(ByVal control As Control)
        If Not DisplayPanel.Controls.Contains(control) Then
            DisplayPanel.Controls.Add(control)
        End If
    End Sub

    ''' <summary>
    ''' Worked example: label 4 high, text needs 30, so dHeight is 26; the form grows 26 while the
    ''' footer top and panel height are pulled back by 26. The label shows only when its height is
    ''' above zero.
    ''' </summary>
    Private Sub ResizeFooter()
        Dim textHeight As Integer
        Dim dHeight As Integer
        textHeight = Views.View.GetTextHeight(Me, FooterLabel.Text, DisplayPanel.Width - 16, 16)
        dHeight = textHeight - FooterLabel.Height
        FooterLabel.Height = textHeight
        Me.Height += dHeight
        FooterLabel.Top -= dHeight
        DisplayPanel.Height -= dHeight
        FooterLabel.Visible = FooterLabel.Height > 0
    End Sub

End Class
End Namespace

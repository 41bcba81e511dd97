' Shows a modal prompt with one text box and returns what the user typed. The shared InputBox
' overloads fill in defaults and all end in the seven-argument version, which creates a dialog,
' moves it and shows it. The ShowDialog overloads likewise narrow down to the five-argument one,
' which sets the prompt, caption, starting text, length limit and mask character before showing
' the form modally. The caller reads the typed text through Input after the dialog closes.
Namespace Forms
Public Class InputDialog

    ''' <summary>
    ''' Controls are not built here; the first ShowDialog call builds them lazily.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Shared Function InputBox(ByVal prompt As String) As String
        Return InputBox(prompt, Nothing)
    End Function

    Public Shared Function InputBox(ByVal prompt As String, ByVal title As String) As String
        Return InputBox(prompt, title, String.Empty)
    End Function

    Public Shared Function InputBox(ByVal prompt As String, ByVal title As String, ByVal defaultResponse As String) As String
        Return InputBox(prompt, title, defaultResponse, 0)
    End Function

    Public Shared Function InputBox(ByVal prompt As String, ByVal title As String, ByVal defaultResponse As String, ByVal characterLimit As Integer) As String
        Return InputBox(prompt, title, defaultResponse, characterLimit, String.Empty)
    End Function

    Public Shared Function InputBox(ByVal prompt As String, ByVal title As String, ByVal defaultResponse As String, ByVal characterLimit As Integer, ByVal passwordCharacter As String) As String
        ' The -1 coordinates tell the full overload to keep the dialog's own starting position.
        Return InputBox(prompt, title, defaultResponse, -1, -1, characterLimit, passwordCharacter)
    End Function

    Public Shared Function InputBox(ByVal prompt As String, ByVal title As String, ByVal defaultResponse As String, ByVal position As System.Drawing.Point) As String
        Return InputBox(prompt, title, defaultResponse, position.X, position.Y, 0)
    End Function

    Public Shared Function InputBox(ByVal prompt As String, ByVal title As String, ByVal defaultResponse As String, ByVal position As System.Drawing.Point, ByVal characterLimit As Integer) As String
        Return InputBox(prompt, title, defaultResponse, position.X, position.Y, characterLimit, Nothing)
    End Function

    Public Shared Function InputBox(ByVal prompt As String, ByVal title As String, ByVal defaultResponse As String, ByVal position As System.Drawing.Point, ByVal characterLimit As Integer, ByVal passwordCharacter As String) As String
        Return InputBox(prompt, title, defaultResponse, position.X, position.Y, characterLimit, passwordCharacter)
    End Function

    Public Shared Function InputBox(ByVal prompt As String, ByVal title As String, ByVal defaultResponse As String, ByVal xPosition As Integer, ByVal yPosition As Integer) As String
        Return InputBox(prompt, title, defaultResponse, xPosition, yPosition, 0)
    End Function

    Public Shared Function InputBox(ByVal prompt As String, ByVal title As String, ByVal defaultResponse As String, ByVal xPosition As Integer, ByVal yPosition As Integer, ByVal characterLimit As Integer) As String
        Return InputBox(prompt, title, defaultResponse, xPosition, yPosition, characterLimit, Nothing)
    End Function

    ''' <summary>
    ''' A coordinate of -1 keeps that axis of the dialog's starting location. For example, a
    ''' position of (100, -1) moves only X to 100 and leaves Y unchanged.
    ''' </summary>
    Public Shared Function InputBox(ByVal prompt As String, ByVal title As String, ByVal defaultResponse As String, ByVal xPosition As Integer, ByVal yPosition As Integer, ByVal characterLimit As Integer, ByVal passwordCharacter As String) As String
        ' Input is read inside the Using block, before the form is disposed, and returning from
        ' inside the block still disposes it.
        Using dialog As InputDialog = New InputDialog
            Dim location As System.Drawing.Point = dialog.Location
            If Not xPosition = -1 Then
                location.X = xPosition
            End If
            If Not yPosition = -1 Then
                location.Y = yPosition
            End If
            dialog.Location = location
            ' Any result other than Cancel returns the typed text; a cancelled dialog falls
            ' through and returns Nothing.
            If Not dialog.ShowDialog(prompt, title, defaultResponse, characterLimit, passwordCharacter) = System.Windows.Forms.DialogResult.Cancel Then
                Return dialog.Input
            End If
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Gives the text box's current contents, so it holds the final answer once ShowDialog returns.
    ''' </summary>
    Public ReadOnly Property Input As String
        Get
            Return InputTextBox.Text
        End Get
    End Property

    ''' <summary>
    ''' These overloads shadow Form.ShowDialog and supply the same defaults as InputBox: no title,
    ''' empty text, no limit and no mask.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal prompt As String) As System.Windows.Forms.DialogResult
        Return ShowDialog(prompt, Nothing)
    End Function

    Public Overloads Function ShowDialog(ByVal prompt As String, ByVal title As String) As System.Windows.Forms.DialogResult
        Return ShowDialog(prompt, title, String.Empty)
    End Function

    Public Overloads Function ShowDialog(ByVal prompt As String, ByVal title As String, ByVal defaultResponse As String) As System.Windows.Forms.DialogResult
        Return ShowDialog(prompt, title, defaultResponse, 0)
    End Function

    Public Overloads Function ShowDialog(ByVal prompt As String, ByVal title As String, ByVal defaultResponse As String, ByVal characterLimit As Integer) As System.Windows.Forms.DialogResult
        Return ShowDialog(prompt, title, defaultResponse, characterLimit, Nothing)
    End Function

    Public Overloads Function ShowDialog(ByVal prompt As String, ByVal title As String, ByVal defaultResponse As String, ByVal characterLimit As Integer, ByVal passwordCharacter As String) As System.Windows.Forms.DialogResult

        ' Builds the controls on first use, because the constructor leaves them uncreated.
        If PromptLabel Is Nothing Then
            InitializeComponent()
        End If

        PromptLabel.Text = prompt

        ' A Nothing or empty title falls back to the running process's name as the caption.
        If Not title Is Nothing AndAlso title.Length > 0 Then
            Me.Text = title
        Else
            Me.Text = Process.GetCurrentProcess.ProcessName
        End If

        If Not defaultResponse Is Nothing Then
            InputTextBox.Text = defaultResponse
        Else
            InputTextBox.Text = String.Empty
        End If

        ' A zero or negative limit becomes 0, which a TextBox treats as no explicit limit.
        If characterLimit > 0 Then
            InputTextBox.MaxLength = characterLimit
        Else
            InputTextBox.MaxLength = 0
        End If

        ' Only a string of exactly one character turns on masking; Nothing, "" or "**" all set
        ' ChrW(0), which shows plain text.
        If Not passwordCharacter Is Nothing AndAlso passwordCharacter.Length = 1 Then
            InputTextBox.PasswordChar = passwordCharacter(0)
        Else
            InputTextBox.PasswordChar = ChrW(0)
        End If

        ' MyBase is needed, since a bare ShowDialog() would resolve to the overloads in this
        ' class.
        Return MyBase.ShowDialog()

    End Function

    ''' <summary>
    ''' Setting DialogResult before Close makes the waiting ShowDialog return OK.
    ''' </summary>
    Private Sub OnOK(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Cancel here makes InputBox return Nothing instead of the text.
    ''' </summary>
    Private Sub OnCancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

End Class
End Namespace

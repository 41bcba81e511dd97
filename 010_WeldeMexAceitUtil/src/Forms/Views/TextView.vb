' Wraps a plain TextBox as a view, which Render creates empty. Text reads and writes the box, and
' each edit calls ViewChange. Before Render, Text returns Nothing, setting it does nothing, and
' the view cannot take focus.
Imports System.Windows.Forms

Namespace Forms.Views

  Public Class TextView : Inherits View

    Private mTextBox As TextBox

    Public Sub New(ByVal caption As String)
      MyBase.New(caption)

    End Sub

    Public Property Text() As String
      Get
        If Me.mTextBox IsNot Nothing Then
          Return Me.mTextBox.Text
        End If
      End Get
      Set(ByVal value As String)
        If Me.mTextBox IsNot Nothing Then
          ' Nothing is written as an empty string.
          If value Is Nothing Then
            Me.mTextBox.Text = String.Empty
          Else
            Me.mTextBox.Text = value
          End If
        End If
      End Set
    End Property

    Public Overrides Property Enabled() As Boolean
      Get
        Return MyBase.Enabled
      End Get
      Set(ByVal value As Boolean)
        MyBase.Enabled = value
        If Me.Container IsNot Nothing Then
          Me.Container.Enabled = value
        End If
      End Set
    End Property

    ''' <summary>
    ''' Focus is possible only once Render has created the text box.
    ''' </summary>
    Public Overrides ReadOnly Property CanFocus() As Boolean
      Get
        Return Me.mTextBox IsNot Nothing
      End Get
    End Property

    Public Overrides Function GetMinimumSize() As System.Drawing.Size
      Return New System.Drawing.Size( _
        Me.StandardWidth, _
        View.TEXTBOX_HEIGHT + View.DefaultBottomPadding)
    End Function

    Public Overrides Sub Render(ByVal container As IViewContainer)
      MyBase.Render(container)

      Me.mTextBox = Me.CreateTextBox(String.Empty)

      AddHandler Me.mTextBox.TextChanged, AddressOf Me.OnTextChanged

      'Set the enabled on the new textbox.
      Me.Enabled = Me.Enabled

    End Sub

    Public Overrides Sub SetFocus()
      If Me.mTextBox IsNot Nothing Then
        Me.mTextBox.Focus()
      End If
    End Sub

    Private Sub OnTextChanged( _
      ByVal sender As Object, _
      ByVal e As System.EventArgs)

      ' Errors from ViewChange are displayed instead of escaping the TextChanged event.
      Try
        Me.ViewChange()
      Catch ex As Exception
        Exceptions.Exception.Display(ex)
      End Try

    End Sub

  End Class

End Namespace

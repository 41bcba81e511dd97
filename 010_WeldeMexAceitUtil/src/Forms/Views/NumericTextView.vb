' Wraps a NumericTextBox as a view, holding minimum and maximum as Double until Render creates the
' box and then passing them to it as Decimal. Text and Value go straight to the box and do nothing
' before Render, and each text change calls ViewChange.
Imports System.Windows.Forms

Namespace Forms.Views

  Public Class NumericTextView : Inherits View


    Private mTextBox As NumericTextBox

    ''' <summary>
    ''' These limits are used only until Render; afterwards Minimum and Maximum read and write the
    ''' text box instead.
    ''' </summary>
    Private mMinimum As Double
    Private mMaximum As Double


    Public Sub New( _
      ByVal caption As String, _
      Optional ByVal minimum As Decimal = Decimal.MinValue, _
      Optional ByVal maximum As Decimal = Decimal.MaxValue)
      MyBase.New(caption)

      Me.mMinimum = CDbl(minimum)
      Me.mMaximum = CDbl(maximum)

    End Sub

    Public Property Text() As String
      Get
        If Me.mTextBox IsNot Nothing Then
          Return Me.mTextBox.Text
        End If
      End Get
      Set(ByVal value As String)
        If Me.mTextBox IsNot Nothing Then
          Me.mTextBox.Text = value
        End If
      End Set
    End Property

    Public Property Value() As Double
      Get
        If Me.mTextBox IsNot Nothing Then
          Return Convert.ToDouble(Me.mTextBox.Text)
        End If
      End Get
      Set(ByVal value As Double)
        If Me.mTextBox IsNot Nothing Then
          Me.mTextBox.Text = Convert.ToString(value)
        End If
      End Set
    End Property

    Public Property Minimum() As Double
      Get
        If Me.mTextBox Is Nothing Then
          Return Me.mMinimum
        Else
          Return CDbl(Me.mTextBox.Minimum)
        End If
      End Get
      Set(ByVal value As Double)
        If Me.mTextBox Is Nothing Then
          Me.mMinimum = value
        Else
          Me.mTextBox.Minimum = ToDecimalLimit(value)
        End If
      End Set

    End Property


    Public Property Maximum() As Double
      Get
        If Me.mTextBox Is Nothing Then
          Return Me.mMaximum
        Else
          Return CDbl(Me.mTextBox.Maximum)
        End If
      End Get
      Set(ByVal value As Double)
        If Me.mTextBox Is Nothing Then
          Me.mMaximum = value
        Else
          Me.mTextBox.Maximum = ToDecimalLimit(value)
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

    Public Overrides Function GetMinimumSize() As System.Drawing.Size
      Return New System.Drawing.Size( _
        Me.StandardWidth, _
        View.TEXTBOX_HEIGHT + View.DefaultBottomPadding)
    End Function

    Public Overrides Sub Render(ByVal container As IViewContainer)
      MyBase.Render(container)

      Me.mTextBox = Me.CreateNumericTextBox
      AddHandler Me.mTextBox.TextChanged, AddressOf Me.OnTextChanged

      'Set the enabled on the new text box.
      Me.Enabled = Me.Enabled

      ' Limits are applied after the Enabled state, each converted through ToDecimalLimit.
      Me.mTextBox.Minimum = ToDecimalLimit(Me.mMinimum)
      Me.mTextBox.Maximum = ToDecimalLimit(Me.mMaximum)
    End Sub

    ''' <summary>
    ''' Clamps to the Decimal range because CDec throws OverflowException beyond it. The Double
    ''' forms of the default limits, or a value such as 1E30, become Decimal.MaxValue or MinValue,
    ''' while ordinary values convert directly.
    ''' </summary>
    Private Shared Function ToDecimalLimit(ByVal value As Double) As Decimal
      If value >= CDbl(Decimal.MaxValue) Then
        Return Decimal.MaxValue
      ElseIf value <= CDbl(Decimal.MinValue) Then
        Return Decimal.MinValue
      End If
      Return CDec(value)
    End Function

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

' Wraps a NumericUpDownEx as a view. The constructor stores increment, decimal places, limits, an
' optional width and the auto-constrain flag. Render creates the control from them, starts it with
' cleared text and hooks ValueChanged to ViewChange. Before Render, Minimum and Maximum work on
' the stored limits while Text and Value do nothing; afterwards they go to the control, and the
' limit setters update both.
Imports System.Windows.Forms

Namespace Forms.Views

  Public Class NumericView : Inherits View


    Private mUpDown As NumericUpDownEx

    Private mIncrement As Decimal
    ''' <summary>
    ''' The Minimum and Maximum setters keep this in step with the control, so the limits also feed
    ''' any later Render.
    ''' </summary>
    Private mLimits As View.MinMax
    Private mDecimalPlaces As Integer

    ''' <summary>
    ''' Zero, the default, lets Render create the control at its standard size; a positive width is
    ''' passed on and fixes it.
    ''' </summary>
    Private mWidth As Integer

    Private mAutoConstrain As Boolean = False


    Public Sub New( _
      ByVal caption As String, _
      ByVal decimalPlaces As Integer, _
      ByVal increment As Decimal, _
      Optional ByVal minimum As Decimal = Decimal.MinValue, _
      Optional ByVal maximum As Decimal = Decimal.MaxValue, _
      Optional ByVal width As Integer = Nothing, _
      Optional ByVal autoConstrain As Boolean = False)
      MyBase.New(caption)

      Me.mIncrement = increment

      Me.mLimits.Min = minimum
      Me.mLimits.Max = maximum

      Me.mDecimalPlaces = decimalPlaces

      Me.mWidth = width

      Me.mAutoConstrain = autoConstrain

    End Sub

    Public Property Text() As String
      Get
        If Me.mUpDown IsNot Nothing Then
          Return Me.mUpDown.Text
        End If
      End Get
      Set(ByVal value As String)
        If Me.mUpDown IsNot Nothing Then
          Me.mUpDown.Text = value
        End If
      End Set
    End Property

    Public Property Value() As Decimal
      Get
        If Me.mUpDown IsNot Nothing Then
          Return Me.mUpDown.Value
        End If
      End Get
      Set(ByVal value As Decimal)
        If Me.mUpDown IsNot Nothing Then
          ' A zero value under a positive minimum clears the text instead of being assigned, so
          ' Minimum 1 with value 0 shows an empty box.
          If value = 0D AndAlso Me.mUpDown.Minimum > 0D Then
            Me.mUpDown.ResetText()
          Else
            ' With auto-constrain on, the value passes through Math.LimitRange with the control's
            ' current limits before assignment.
            If Me.mAutoConstrain Then
              Me.mUpDown.Value = Math.LimitRange(value, Me.mUpDown.Minimum, Me.mUpDown.Maximum)
            Else
              Me.mUpDown.Value = value
            End If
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
          ' Every child of the container is switched as well, not just the container.
          For Each ctrl As Control In Me.Container.Controls
            ctrl.Enabled = value
          Next
        End If
      End Set
    End Property

    Public Property AutoConstrain() As Boolean
      Get
        Return Me.mAutoConstrain
      End Get
      Set(ByVal value As Boolean)
        Me.mAutoConstrain = value
      End Set
    End Property

    Public Property Minimum() As Decimal
      Get
        If Me.mUpDown IsNot Nothing Then
          Return Me.mUpDown.Minimum
        Else
          Return Me.mLimits.Min
        End If
      End Get
      Set(ByVal value As Decimal)
        Me.mLimits.Min = value
        If Me.mUpDown IsNot Nothing Then
          Me.mUpDown.Minimum = value
        End If
      End Set
    End Property


    Public Property Maximum() As Decimal
      Get
        If Me.mUpDown IsNot Nothing Then
          Return Me.mUpDown.Maximum
        Else
          Return Me.mLimits.Max
        End If
      End Get
      Set(ByVal value As Decimal)
        Me.mLimits.Max = value
        If Me.mUpDown IsNot Nothing Then
          Me.mUpDown.Maximum = value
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

      If Me.mWidth > 0 Then
        Me.mUpDown = Me.CreateNumericUpDown(Me.mLimits, Me.WorkingArea.Top, Me.WorkingArea.Left, Me.mWidth)
        ' Dropping the right anchor keeps the fixed width from stretching when the container
        ' resizes.
        Me.mUpDown.Anchor = Me.mUpDown.Anchor And Not AnchorStyles.Right
      Else
        Me.mUpDown = Me.CreateNumericUpDown(Me.mLimits)
      End If

      Me.mUpDown.Increment = Me.mIncrement
      Me.mUpDown.DecimalPlaces = Me.mDecimalPlaces

      ' The control starts with its text cleared.
      Me.mUpDown.ResetText()

      AddHandler Me.mUpDown.ValueChanged, AddressOf Me.OnValueChanged

      'Set the enabled on the new numeric control.
      Me.Enabled = Me.Enabled

    End Sub

    Private Sub OnValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        ' Errors from ViewChange are displayed instead of escaping the ValueChanged event.
        Me.ViewChange()
      Catch ex As Exception
        Exceptions.Exception.Display(ex)
      End Try

    End Sub

  End Class

End Namespace

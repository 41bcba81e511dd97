' Shows a check box that either switches the contents of a group on and off or stands alone as an
' option. Container mode is chosen when the view has a caption and sits in a ViewContainerGroup.
' In that mode the box goes on the group's caption line and its checked state enables or disables
' every other control; otherwise it works in Composite mode and only reports changes. Render
' decides the mode, starts the box unchecked, and in Container mode disables the contents until
' the box is checked.
Option Compare Text

Imports System.Drawing
Imports System.Windows.Forms

Namespace Forms.Views

  Public Class ToggleView : Inherits View

#Region " Class Members "

    Private mText As String
    Private mToolTip As String
    Private mMode As ModeEnum = ModeEnum.Container

    Protected mToggleCheckBox As CheckBox

    ''' <summary>
    ''' Container mode yields a padding string as wide as the text, while the text itself goes on
    ''' the check box that Render places at the caption line. Composite yields empty, and any other
    ''' mode yields Nothing.
    ''' </summary>
    Private Shared Function GetCaption(ByVal text As String, ByVal mode As ModeEnum) As String
      Select Case mode
        Case ModeEnum.Container
          Return View.GetTextPadding(Nothing, View.GetTextWidth(Nothing, text, 20))
        Case ModeEnum.Composite
          Return String.Empty
      End Select

    End Function

#End Region ' Class Members

#Region " Constructor "

    Public Sub New(ByVal text As String)
      Me.New(text, ModeEnum.Container, Nothing)
    End Sub

    Public Sub New(ByVal text As String, ByVal toolTip As String)
      Me.New(text, ModeEnum.Container, toolTip)
    End Sub


    Public Sub New(ByVal text As String, ByVal mode As ModeEnum)
      Me.New(text, mode, Nothing)
    End Sub

    Public Sub New(ByVal text As String, ByVal mode As ModeEnum, ByVal toolTip As String)
      MyBase.New(ToggleView.GetCaption(text, mode))

      Me.mText = text
      Me.mMode = mode
      Me.mToolTip = toolTip

    End Sub

    Public Sub New(ByVal text As String, ByVal ParamArray views As View())
      Me.New(text, Nothing, views)
    End Sub

    Public Sub New(ByVal text As String, ByVal toolTip As String, ByVal ParamArray views As View())
      ' mMode keeps its Container default here, and Render sets the final mode in either case.
      MyBase.New(ToggleView.GetCaption(text, ModeEnum.Container), views)

      Me.mText = text
      Me.mToolTip = toolTip

    End Sub

#End Region ' Constructor

#Region " Properties "


    Public Property State() As Boolean
      Get
        If Me.mToggleCheckBox IsNot Nothing Then
          Return Me.mToggleCheckBox.Checked
        End If
      End Get
      Set(ByVal value As Boolean)
        If Me.mToggleCheckBox IsNot Nothing Then
          Me.mToggleCheckBox.Checked = value
        End If
      End Set
    End Property

    ''' <summary>
    ''' Maps the check state to a TriState. Setting Default also turns on ThreeState so the
    ''' indeterminate state can be shown.
    ''' </summary>
    Public Property State2() As TriState
      Get
        If Me.mToggleCheckBox IsNot Nothing Then
          Select Case Me.mToggleCheckBox.CheckState
            Case CheckState.Unchecked
              Return TriState.False
            Case CheckState.Checked
              Return TriState.True
            Case Else
              Return TriState.Default
          End Select
        End If
      End Get
      Set(ByVal value As TriState)
        If Me.mToggleCheckBox IsNot Nothing Then
          Select Case value
            Case TriState.True
              Me.mToggleCheckBox.CheckState = CheckState.Checked
            Case TriState.False
              Me.mToggleCheckBox.CheckState = CheckState.Unchecked
            Case Else
              Me.mToggleCheckBox.ThreeState = True
              Me.mToggleCheckBox.CheckState = CheckState.Indeterminate
          End Select
        End If
      End Set
    End Property

    Public Property ThreeState() As Boolean
      Get
        If Me.mToggleCheckBox IsNot Nothing Then
          Return Me.mToggleCheckBox.ThreeState
        End If
      End Get
      Set(ByVal value As Boolean)
        If Me.mToggleCheckBox IsNot Nothing Then
          Me.mToggleCheckBox.ThreeState = value
        End If
      End Set
    End Property

    Public ReadOnly Property Mode() As ModeEnum
      Get
        Return Me.mMode
      End Get
    End Property

    Public Overrides Property Enabled() As Boolean
      Get
        Return MyBase.Enabled
      End Get
      Set(ByVal value As Boolean)
        MyBase.Enabled = value
        If Me.Container IsNot Nothing Then
          For Each ctrl As Control In Me.Container.Controls
            ' In Container mode the toggle itself is skipped, so it stays clickable while the
            ' contents it controls are disabled.
            If ctrl IsNot Me.mToggleCheckBox OrElse Me.mMode <> ModeEnum.Container Then
              ctrl.Enabled = value
            End If
          Next
        End If
      End Set
    End Property


#End Region ' Properties

#Region " Public Methods "

    Public Overrides Function GetMinimumSize() As System.Drawing.Size
      Return New System.Drawing.Size(Me.StandardWidth, View.TEXTBOX_HEIGHT + View.DefaultBottomPadding)
    End Function

    Public Overrides Sub Render(ByVal container As IViewContainer)
      MyBase.Render(container)

      '<ResolutionScaling>
      Dim factor As Double = Runtime.GetScreenScalingFactor(TryCast(container, Windows.Forms.Control))
      ' Vertical offset for the box on the caption line: -5 at 100% scaling, -3 at 125% and -1 at
      ' 150%, since Fix drops the fraction of (factor - 1) * 8.
      Dim extraOffset As Integer = -5 + CInt(Fix((factor - 1) * 8))
      '</ResolutionScaling>

      If Me.Caption <> String.Empty AndAlso TypeOf container Is ViewContainerGroup Then
        ' With a caption inside a group, the box goes to top extraOffset and left 6, and the view
        ' becomes Container whatever mode was passed in.
        Me.mToggleCheckBox = Me.CreateCheckBox(Me.mText, extraOffset, 6)
        Me.mMode = ModeEnum.Container
      Else
        ' Otherwise the box gets default placement and Composite mode, again overriding the
        ' constructor.
        Me.mToggleCheckBox = Me.CreateCheckBox(Me.mText)
        Me.mMode = ModeEnum.Composite
      End If

      Me.mToggleCheckBox.Checked = False
      AddHandler Me.mToggleCheckBox.CheckedChanged, AddressOf Me.OnToggled

      If Me.mToolTip <> String.Empty Then
        Me.SetToolTip(Me.mToggleCheckBox, Me.mToolTip)
      End If

      If Me.mMode = ModeEnum.Container Then
        ' Contents start disabled to match the unchecked box.
        Me.Enabled = False
      End If

    End Sub

#End Region ' Public Methods

#Region " Private Methods "

    Private Sub OnToggled( _
      ByVal sender As Object, _
      ByVal e As EventArgs)
      Try

        If Me.mMode = ModeEnum.Container Then
          ' Checking enables the contents and unchecking disables them; in Composite mode the
          ' toggle only signals the change.
          Me.Enabled = Me.mToggleCheckBox.Checked
        End If
        Me.ViewChange()

      Catch ex As Exception
        Exceptions.Exception.Display(ex)
      End Try

    End Sub

#End Region ' Private Methods

  End Class

End Namespace

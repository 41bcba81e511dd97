' Label that behaves as a toggle button: a click flips Checked unless Clicky is off or a
' CheckedChanging handler cancels, and CheckedChanged follows. Update derives colours, bold font,
' clickability and visibility from Checked, Clicky and three optional delegates, which it reads
' through the Behavior indexer. For buttons without their own canDisable delegate, the shared
' ActiveWhen setting supplies the disabling rule. The owning row calls Update when its selection
' or a sibling button changes.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Forms

    Public Class TogglePanelButton

        Inherits Label

        ' Static Members
        Public Shared ActiveWhen As ActivationEnum = ActivationEnum.Always


        ' Events
        Public Event CheckedChanging(ByVal sender As Object, ByVal e As CancelEventArgs)
        Public Event CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)


        ' Delegates
        Public Delegate Function ButtonStateDelegate(ByVal button As TogglePanelButton) As Boolean
        Public Delegate Function ButtonFactoryDelegate() As TogglePanelButton()

        ' Enums
        Public Enum ActivationEnum As Integer
            Always
            WhenSelected
            Auto
        End Enum

        ''' <summary>
        ''' Behavior tests these bits in declaration order and answers for the first one set, so
        ''' combined values are not merged.
        ''' </summary>
        <Flags()>
        Public Enum FlagsEnum As Integer
            InactiveDisables = 1
            CanShow = 2
            CanEnable = 4
            ShouldEnable = 8
        End Enum


        ' Members
        Private mClicky As Boolean = True
        Private mChecked As Boolean = False

        ''' <summary>
        ''' When these delegates are null, a button is always showable, Update never recomputes its
        ''' Clicky, and ActiveWhen decides the disabling rule.
        ''' </summary>
        Private mCanShow As ButtonStateDelegate
        Private mCanDisable As ButtonStateDelegate
        Private mShouldEnable As ButtonStateDelegate

        Private mOwnFont As Font


        ' Constructors
        Public Sub New(caption As String, Optional canShow As ButtonStateDelegate = Nothing,
                       Optional shouldEnable As ButtonStateDelegate = Nothing,
                       Optional canDisable As ButtonStateDelegate = Nothing)

            mCanShow = canShow
            mShouldEnable = shouldEnable
            mCanDisable = canDisable

            Me.Anchor = AnchorStyles.Right
            Me.TextAlign = ContentAlignment.MiddleCenter
            Me.AutoSize = False

            Me.Text = caption
            ' Checked already starts False, so this neither raises CheckedChanged nor calls
            ' Update.
            Me.Checked = False

            AddHandler Me.Click, AddressOf Me.OnButtonClicked

        End Sub


        ' Properties
        Public Property Checked As Boolean
            Get
                Return mChecked
            End Get
            Set(value As Boolean)
                If mChecked <> value Then
                    mChecked = value
                    RaiseEvent CheckedChanged(Me, New EventArgs())
                    ' Update reads the parent's colours, so Checked and Clicky may only change
                    ' once the button has a parent.
                    Me.Update()
                End If
            End Set
        End Property

        Public Property Clicky As Boolean
            Get
                Return mClicky
            End Get
            Set(value As Boolean)
                If mClicky <> value Then
                    mClicky = value
                    Me.Update()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Example: with ActiveWhen Auto and no canDisable delegate, a button given canShow answers
        ''' True for InactiveDisables, so deselecting its row turns Clicky off. A flags value with
        ''' none of the four bits returns False.
        ''' </summary>
        Default Public ReadOnly Property Behavior(flags As FlagsEnum) As Boolean
            Get
                If ((flags And FlagsEnum.InactiveDisables) <> 0) Then
                    If mCanDisable IsNot Nothing Then
                        Return mCanDisable(Me)
                    Else
                        If ActiveWhen = ActivationEnum.Always Then
                            Return False
                        ElseIf ActiveWhen = ActivationEnum.WhenSelected Then
                            Return True
                        ElseIf ActiveWhen = ActivationEnum.Auto Then
                            Return (mCanShow IsNot Nothing)
                        End If
                    End If
                ElseIf ((flags And FlagsEnum.CanShow) <> 0) Then
                    If mCanShow Is Nothing Then
                        Return True
                    Else
                        Return mCanShow(Me)
                    End If
                ElseIf ((flags And FlagsEnum.CanEnable) <> 0) Then
                    ' Only a button with a shouldEnable delegate has Clicky recomputed in Update.
                    Return (mShouldEnable IsNot Nothing)
                ElseIf ((flags And FlagsEnum.ShouldEnable) <> 0) Then
                    If mShouldEnable Is Nothing Then
                        Return True
                    Else
                        Return mShouldEnable(Me)
                    End If
                End If
            End Get
        End Property


        ' Methods
        Public Function GetListItem(Of T)() As TogglePanelListItem(Of T)
            ' Returns Nothing when the parent is not a list item of that T.
            If TypeOf Me.Parent Is TogglePanelListItem(Of T) Then Return DirectCast(Me.Parent, TogglePanelListItem(Of T))
        End Function


        ' Methods
        Public Overloads Sub Update()

            MyBase.Update()

            ' Checked and clickable shows highlight colours, clickable alone shows button face,
            ' and not clickable shows grey text on the parent's background.
            If Clicky AndAlso Checked Then
                Me.ForeColor = Me.Parent.BackColor
                Me.BackColor = SystemColors.Highlight
            ElseIf Clicky Then
                Me.ForeColor = Me.Parent.ForeColor
                Me.BackColor = SystemColors.ButtonFace
            Else
                Me.ForeColor = SystemColors.GrayText
                Me.BackColor = Me.Parent.BackColor
            End If

            Dim oldFont As Font = mOwnFont
            mOwnFont = New Font(Me.Font,
                               Generics.IIf(Of FontStyle)(Checked, FontStyle.Bold, FontStyle.Regular))
            Me.Font = mOwnFont
            ' The Font setter keeps the font it holds when the new one is equal to it; the
            ' unused copy is released then instead.
            If Me.Font Is oldFont Then
                mOwnFont.Dispose()
                mOwnFont = oldFont
            ElseIf oldFont IsNot Nothing Then
                oldFont.Dispose()
            End If

            ' When Clicky changes here, its setter runs Update again; that pass finds the same
            ' value and stops.
            If Me.Behavior(FlagsEnum.CanEnable) Then Me.Clicky = Me.Behavior(FlagsEnum.ShouldEnable)
            ' A button stays hidden while disabled even if canShow allows it.
            Me.Visible = Me.Behavior(FlagsEnum.CanShow) AndAlso Me.Enabled

        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            Using backBrush As New SolidBrush(Me.BackColor)
                ' The clip area is filled with BackColor first, so the colour set in Update covers
                ' the whole repainted area.
                e.Graphics.FillRectangle(backBrush, e.ClipRectangle)
            End Using
            MyBase.OnPaint(e)
        End Sub


        Private Sub OnButtonClicked(ByVal sender As Object, ByVal e As EventArgs)
            Try
                If Clicky Then
                    Dim evt As New CancelEventArgs()
                    RaiseEvent CheckedChanging(Me, evt)

                    If Not evt.Cancel Then
                        Checked = Not Checked
                    End If
                End If
            Catch ex As Exception
                ' Exceptions from CheckedChanging or CheckedChanged handlers are shown here
                ' instead of reaching the click dispatch.
                WeldeMex.Aceit.Util.Exceptions.Exception.Display(ex)
            End Try
        End Sub

    End Class

End Namespace

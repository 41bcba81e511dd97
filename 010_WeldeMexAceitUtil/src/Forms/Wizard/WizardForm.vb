' A wizard dialog that shows one card at a time in WizardPanel and keeps the cards left by moving
' forward on a stack, so Back can return to them. Next asks the active card to leave forward and
' shows the card it returns, or finishes when it returns Nothing. Finishing raises a cancelable
' WizardFinishing event, then closes with OK and raises WizardFinished. Button states combine the
' HasNext and CanFinish flags, the stack depth and the active card's answer for each direction,
' and are recomputed whenever any of these change.
Option Compare Text

Imports System.ComponentModel

Namespace Forms.Wizard
Public Class WizardForm
    Inherits System.Windows.Forms.Form
    Implements IHelpConsumer

    Public Delegate Sub WizardFinishedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Protected Delegate Sub WizardFinishingEventHandler(ByVal sender As Object, ByVal e As CancelEventArgs)

    Protected Event WizardFinishing As WizardFinishingEventHandler
    Public Event WizardFinished As WizardFinishedEventHandler

    ''' <summary>
    ''' WithEvents lets CardChanging from whichever card is currently assigned refresh the buttons;
    ''' assigning a new card moves the handler to it.
    ''' </summary>
    Private WithEvents mActiveCard As WizardCardBase
    ''' <summary>
    ''' The top of the stack is the card Back returns to. Cards shown directly through SetActiveCard
    ''' are not pushed.
    ''' </summary>
    Private mCardStack As New Stack(Of WizardCardBase)
    Private mHelpKeyword As String
    Private mHelpProvider As HelpProvider
    Private mHasNext As Boolean
    Private mCanFinish As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal helpKeyword As String)
        Me.New()

        ' Under Option Compare Text, Nothing compares equal to an empty string, so both leave help
        ' unset.
        If helpKeyword <> String.Empty Then
            mHelpKeyword = helpKeyword
            mHelpProvider = Help.GetHelpProvider(Me)
            ShowHelpButton.Enabled = mHelpProvider IsNot Nothing
        End If
    End Sub

    Public ReadOnly Property ActiveCard() As WizardCardBase
        Get
            Return mActiveCard
        End Get
    End Property

    Public Property HasNext() As Boolean
        Get
            Return mHasNext
        End Get
        Set(ByVal value As Boolean)
            mHasNext = value
            UpdateButtons()
        End Set
    End Property

    Public Property CanFinish() As Boolean
        Get
            Return mCanFinish
        End Get
        Set(ByVal value As Boolean)
            mCanFinish = value
            UpdateButtons()
        End Set
    End Property

    Protected ReadOnly Property HelpKeyword() As String Implements IHelpConsumer.HelpKeyword
        Get
            Return mHelpKeyword
        End Get
    End Property

    Private Sub OnBack(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackButton.Click
        Try
            ' Errors from Leave are ignored here, so a card that fails while leaving still lets
            ' the user step back.
            mActiveCard.Leave(WizardCardDirectionEnum.Backward)
        Catch ex As Exception

        End Try

        Try
            MoveBack()
        Catch ex As Exception
            Exceptions.Exception.Display(ex)
        End Try
    End Sub

    Private Sub OnNext(ByVal sender As Object, ByVal e As System.EventArgs) Handles NextButton.Click
        Try
            ' The returned card is the following step; Nothing means this card is the last one.
            Dim nextCard As WizardCardBase = mActiveCard.Leave(WizardCardDirectionEnum.Forward)

            If nextCard IsNot Nothing Then
                MoveNext(nextCard)
            Else
                Finish()
            End If
        Catch ex As Exception
            Exceptions.Exception.Display(ex)
        End Try
    End Sub

    Private Sub OnFinish(ByVal sender As Object, ByVal e As System.EventArgs) Handles FinishButton.Click
        Try
            mActiveCard.Leave()
            Finish()
        Catch ex As Exception
            Exceptions.Exception.Display(ex)
        End Try
    End Sub

    Private Sub OnCardChanging(ByVal sender As Object, ByVal e As EventArgs) Handles mActiveCard.CardChanging
        UpdateButtons()
    End Sub

    Protected Sub MoveNext(ByVal nextCard As WizardCardBase)
        If nextCard IsNot Nothing Then
            If mActiveCard IsNot Nothing Then
                ' After A, B and C, the stack holds B over A, so Back from C shows B.
                mCardStack.Push(mActiveCard)
            End If
            SetActiveCard(nextCard, WizardCardDirectionEnum.Forward)
        End If
    End Sub

    Protected Sub MoveBack()
        ' An empty stack means the first card is showing, so nothing happens.
        If mCardStack.Count > 0 Then
            Dim prevCard As WizardCardBase = mCardStack.Pop()
            SetActiveCard(prevCard, WizardCardDirectionEnum.Backward)
        End If
    End Sub

    Protected Overridable Sub Finish()
        Dim args As CancelEventArgs = New CancelEventArgs()
        RaiseEvent WizardFinishing(Me, args)

        ' A WizardFinishing handler sets Cancel to keep the dialog open.
        If Not args.Cancel Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK

            Me.Close()

            ' This is raised only after Close has been called.
            RaiseEvent WizardFinished(Me, New EventArgs())
        End If
    End Sub

    Protected Sub SetActiveCard(ByVal card As WizardCardBase)
        SetActiveCard(card, WizardCardDirectionEnum.None)
    End Sub

    Protected Sub SetActiveCard(ByVal card As WizardCardBase, ByVal direction As WizardCardDirectionEnum)
        ' The new card's Enter runs before mActiveCard is reassigned, so a CardChanging that it
        ' raises during Enter is not handled. UpdateButtons below covers that case.
        WizardPanel.Controls.Clear()
        card.Enter(direction)
        WizardPanel.Controls.Add(card.Container)
        mActiveCard = card
        UpdateButtons()
        ' Focus errors are ignored so the card stays shown.
        Try
            Dim defaultFocus As Control = card.DefaultFocus
            If defaultFocus IsNot Nothing Then
                ActiveControl = defaultFocus
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateButtons()
        ' The card's default indexed property reports whether it allows each direction. Without an
        ' active card, all three buttons are disabled.
        BackButton.Enabled = mCardStack.Count > 0 AndAlso mActiveCard IsNot Nothing AndAlso mActiveCard(WizardCardDirectionEnum.Backward)
        NextButton.Enabled = mHasNext AndAlso mActiveCard IsNot Nothing AndAlso mActiveCard(WizardCardDirectionEnum.Forward)
        FinishButton.Enabled = mCanFinish AndAlso mActiveCard IsNot Nothing AndAlso mActiveCard(WizardCardDirectionEnum.None)

        ' Enter triggers Finish only when Next is unavailable; otherwise it picks Next, then Back,
        ' then Close.
        If FinishButton.Enabled AndAlso Not NextButton.Enabled Then
            AcceptButton = FinishButton
        ElseIf NextButton.Enabled Then
            AcceptButton = NextButton
        ElseIf BackButton.Enabled Then
            AcceptButton = BackButton
        Else
            AcceptButton = CloseButton
        End If
    End Sub

    Private Function GetHelpButton() As Button Implements IHelpConsumer.GetHelpButton
        Return ShowHelpButton
    End Function
End Class
End Namespace

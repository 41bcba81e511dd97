Imports System.Windows.Forms

Namespace Forms.Wizard

	' Base card from which all cards must inherit.
	Public Class WizardCardBase
		Inherits UserControl
		Implements IDisposable

		Protected mWizard As WizardForm
		Protected mContainer As Control

		Public Event CardLeaving(ByVal sender As Object, ByVal e As WizardCardLeavingEventArgs)
		Public Event CardEntering(ByVal sender As Object, ByVal e As WizardCardEventArgs)
		Public Event CardChanging(ByVal sender As Object, ByVal e As EventArgs)

		Protected Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal wizard As WizardForm)
			Me.New(wizard, False)
		End Sub

		''' <summary>
		''' When selfContained is True the card itself is the container. Otherwise a new panel sized
		''' to WizardPanel is used, anchored on all four sides so it resizes with it.
		''' </summary>
		Public Sub New(ByVal wizard As WizardForm, ByVal selfContained As Boolean)

			Me.mWizard = wizard

			If selfContained Then
				mContainer = Me
			Else
				Dim panel As Panel
				panel = New Panel()
				panel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right Or System.Windows.Forms.AnchorStyles.Top
				panel.Location = New System.Drawing.Point(0, 0)
				panel.Size = New System.Drawing.Size(wizard.WizardPanel.Size.Width, wizard.WizardPanel.Size.Height)
				mContainer = panel
			End If

			' wizard must not be Nothing, since its WizardPanel receives the container.
			wizard.WizardPanel.Controls.Add(mContainer)

		End Sub

		Public Sub New(ByVal wizard As WizardForm, ByVal container As Control)

			Me.mWizard = wizard

			' Validate container argument.
			If container IsNot Nothing Then

				' When container is Nothing, mContainer stays Nothing and nothing is added to the
				' wizard.
				Me.mContainer = container

				wizard.WizardPanel.Controls.Add(container)

			End If

		End Sub

		Public Overridable ReadOnly Property DefaultFocus() As Control
			Get
				Return Nothing
			End Get
		End Property

		Public ReadOnly Property Container() As Control
			Get
				Return mContainer
			End Get
		End Property

		' Indicates whether the specified navigation direction (i.e., previous/forward) is "legal," that is, allowed.
		' Optionally, display informative/error message(s)
		Default Public Overridable ReadOnly Property CanLeave(ByVal direction As WizardCardDirectionEnum) As Boolean
			Get
				' By default every direction is allowed.
				Return True
			End Get
		End Property

		' Raise the "CardEntering" event
		Public Sub Enter(ByVal direction As WizardCardDirectionEnum)

			Dim e As WizardCardEventArgs = New WizardCardEventArgs(direction)

			' The base OnEnter throws NotSupportedException, so cards that don't override it still
			' raise CardEntering. Other exceptions propagate.
			Try
				OnEnter(e)
			Catch ex As NotSupportedException

			End Try

			RaiseEvent CardEntering(Me, e)

		End Sub

		Public Function Leave() As WizardCardBase
			Leave(WizardCardDirectionEnum.None)
		End Function

		' Raise the "CardLeaving" event
		Public Function Leave(ByVal direction As WizardCardDirectionEnum) As WizardCardBase

			Dim e As WizardCardLeavingEventArgs = New WizardCardLeavingEventArgs(direction)

			' Call OnLeave method
			Try
				' Same as in Enter: a card without an OnLeave override still raises CardLeaving.
				OnLeave(e)
			Catch ex As NotSupportedException

			End Try

			' Raise CardLeaving event
			RaiseEvent CardLeaving(Me, e)

			' Return suggested next card if moving to the NEXT card.
			If direction = WizardCardDirectionEnum.Forward Then
				' Only Forward returns a card; any other direction returns Nothing.
				Return e.NextCard
			End If

		End Function

		Public Overloads Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			MyBase.Dispose()
		End Sub

		Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)

		End Sub

		' Derived classes, should override this to populate the given WizardCardEventArgs,
		'    depending on which form this is.
		Protected Overridable Sub OnEnter(ByVal e As WizardCardEventArgs)
			Throw New NotSupportedException()
		End Sub

		' Derived classes, should override this to populate the given WizardCardLeavingEventArgs,
		'    depending on which form this is.
		Protected Overridable Sub OnLeave(ByVal e As WizardCardLeavingEventArgs)
			Throw New NotSupportedException()
		End Sub

		' Derived classes, should call this when one or more visible properties of
		'   the containing control have changed.
		Protected Sub StateChange()
			RaiseEvent CardChanging(Me, New System.EventArgs())
		End Sub

	End Class

End Namespace

Option Explicit On
Option Infer Off
Option Strict On

Namespace Forms.Wizard

	''' <summary>
	''' Implement simple EventArgs class when leaving a Wizard Form, to indicate the intended Direction.
	''' </summary>
	Public Class WizardCardEventArgs
		Inherits EventArgs

		''' <summary>
		''' Set only by the constructor, so a handler cannot change the direction.
		''' </summary>
		Public ReadOnly Direction As WizardCardDirectionEnum

		Sub New(direction As WizardCardDirectionEnum)
			Me.Direction = direction
		End Sub
	End Class

	''' <summary>
	'''	EventArgs class when leaving a Wizard Card has an option that allows user to change what Card to go to next.
	''' </summary>
	Public Class WizardCardLeavingEventArgs
		Inherits WizardCardEventArgs

		''' <summary>
		''' This optional parameter is set when leaving a Wizard Page and if it is assigned then it will
		''' go to that Card Page instead of whatever page would normally come after leaving on the Direction
		''' </summary>
		Public NextCard As WizardCardBase

		''' <summary>
		''' NextCard starts as Nothing, which keeps the card that would normally follow in this
		''' direction. A handler may assign another card.
		''' </summary>
		Sub New(direction As WizardCardDirectionEnum)
			MyBase.New(direction)
		End Sub
	End Class

End Namespace

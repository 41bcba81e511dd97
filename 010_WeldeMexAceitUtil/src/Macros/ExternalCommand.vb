' Holds a CommandEvent, a CommandButton and a close-on-completion flag, which the constructors set
' once and the read-only properties then return.
Option Explicit On
Option Strict On

Namespace Macros
    Public Class ExternalCommand

        Private mEvent As CommandEvent
        Private mButton As CommandButton
        Private mCloseOnComplete As Boolean

        'Public Constructors
        '------------------------------------------------------------------------
        Public Sub New(ByVal [event] As CommandEvent, ByVal button As CommandButton)
            ' The two-argument form passes False here, so closing on completion is off unless the
            ' caller asks for it.
            Me.New([event], button, False)
        End Sub

        ''' <summary>
        ''' Stores the arguments as given with no checks, so a Nothing event or button is kept and
        ''' later returned by the properties.
        ''' </summary>
        Public Sub New(ByVal [event] As CommandEvent, ByVal button As CommandButton, ByVal closeOnComplete As Boolean)
            Me.mEvent = [event]
            Me.mButton = button
            Me.mCloseOnComplete = closeOnComplete
        End Sub

        'Public Properties
        '------------------------------------------------------------------------
        Public ReadOnly Property [Event]() As CommandEvent
            Get
                Return mEvent
            End Get
        End Property

        Public ReadOnly Property Button() As CommandButton
            Get
                Return mButton
            End Get
        End Property

        Public ReadOnly Property CloseOnComplete() As Boolean
            Get
                Return mCloseOnComplete
            End Get
        End Property

    End Class
End Namespace

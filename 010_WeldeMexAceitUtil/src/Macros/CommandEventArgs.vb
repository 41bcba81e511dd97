' Carries the argument array handed to a command handler and a Cancel flag the handler can set;
' CommandEventManager.Run builds one per call and reports success as the inverse of Cancel.
Option Strict On
Option Explicit On

Imports System
Imports Aceit.Licenser

Namespace Macros

    Public Class CommandEventArgs
        Inherits EventArgs

        Private mArguments() As Object
        Private mCancel As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal arguments() As Object)
            ' The array reference is kept as given, so the handler sees the caller's array itself.
            mArguments = arguments
        End Sub

        Public ReadOnly Property Arguments() As Object()
            Get
                Return Me.mArguments
            End Get
        End Property

        Public Property Cancel() As Boolean
            Get
                Return Me.mCancel
            End Get
            Set(ByVal Value As Boolean)
                Me.mCancel = Value
            End Set
        End Property
    End Class


End Namespace

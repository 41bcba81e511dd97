Imports System

Namespace Cryptography
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Base class for authentication keys (including passwords,
    ''' asymmetric keys and shared secret keys like HMAC keys)
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public MustInherit Class AuthenticationKey
        Inherits KeyBase

        ''' <summary>
        ''' Only subclasses construct authentication keys. The name and timestamp are stored by
        ''' KeyBase and together form the Id.
        ''' </summary>
        Protected Sub New(ByVal name As String, ByVal timestamp As DateTime)
            MyBase.New(name, timestamp)
        End Sub

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets the general category of algorithms
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        Public Overrides ReadOnly Property AlgorithmCategory() As String
            Get
                ' This overrides the category from KeyBase, so PasswordKey and other subclasses
                ' report this string.
                Return "Authentication"
            End Get
        End Property

    End Class
End Namespace

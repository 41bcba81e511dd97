Imports System
Imports System.Runtime.InteropServices

Namespace Cryptography
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Wrapper around a cryptographic key used in a keyed hash algorithm
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public MustInherit Class HashKey
            Inherits SymmetricKey

        ''' <summary>
        ''' Only subclasses construct keyed hash keys. The name and timestamp are stored by KeyBase.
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
                ' This overrides any category from the base classes, so every keyed hash key
                ' reports this one string.
                Return "Keyed Hash Algorithm"
            End Get
        End Property

    End Class

End Namespace

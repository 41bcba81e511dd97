Imports System

Namespace Cryptography
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Base class for asymmetric key pair algorithms
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public MustInherit Class AsymmetricKeyPair
        Inherits KeyBase

        ''' <summary>
        ''' Only subclasses construct key pairs. The name and timestamp go straight to KeyBase,
        ''' which joins them into the Id.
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
                ' Every asymmetric key pair reports this one category unless a subclass overrides
                ' it again.
                Return "Asymmetric Key Pair Algorithm"
            End Get
        End Property

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets an xml representation of the public key.
        ''' For private keys, if the key can be used for
        ''' both signing and decryption, then the xml
        ''' representation will include both public and
        ''' private keys.
        ''' </summary>
        ''' <returns>An XML representation of the key as a string</returns>
        ''' --------------------------------------------------------------------------------
        Public NotOverridable Overrides Function ToXmlString() As String
            ' This overload always passes False for the public flag and is sealed, so subclasses
            ' can shape the XML only through the Boolean overload.
            Return Me.ToXmlString(False)
        End Function


    End Class
End Namespace

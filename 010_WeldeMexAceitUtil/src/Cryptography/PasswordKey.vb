' Holds a named, timestamped password as an authentication key. The name and timestamp go to the
' base class, and the password lives in a single field that is read and written through the
' Password property. Size and AlgorithmName describe it in the same terms the other key types use.
Imports System
Imports System.Runtime.InteropServices

Namespace Cryptography
    <ComVisible(True)> _
    <Guid("E5279DFB-9113-4C8A-AF6E-A9AD990CDADF")> _
    Public Class PasswordKey
        Inherits AuthenticationKey
        Implements IPasswordKey

        ''' <summary>
        ''' The name defaults to the current Windows user and the timestamp to now. The password
        ''' stays Nothing until it is set.
        ''' </summary>
        Public Sub New()
            MyBase.New(System.Environment.UserName, Date.Now)
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New(name, Date.Now)
        End Sub

        ''' <summary>
        ''' This is the only constructor that supplies a password. The timestamp is kept as given
        ''' instead of being set to now.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal timestamp As DateTime, ByVal password As String)
            MyBase.New(name, timestamp)
            Me.mPassword = password
        End Sub

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets the size of the key, in bits
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        Public Overrides ReadOnly Property Size() As Integer
            Get
                ' The result is the number of characters, not a bit count, so "secret" gives 6.
                ' With no password the getter falls off the end and returns 0.
                If Not Me.mPassword Is Nothing Then Return Me.mPassword.Length
            End Get
        End Property

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets a short name for the key
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        Public Overrides ReadOnly Property AlgorithmName(ByVal acronym As Boolean) As String
            Get
                ' The acronym flag is ignored, so both forms return the same text.
                Return "Password"
            End Get
        End Property

        Private mPassword As String
        Public Property Password() As String Implements IPasswordKey.Password
            Get
                Return Me.mPassword
            End Get
            Set(ByVal Value As String)
                Me.mPassword = Value
            End Set
        End Property

    End Class
End Namespace

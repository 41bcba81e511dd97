' Exception type for password failures that adds no members of its own and passes the message to
' the UserException base constructor.
Imports WeldeMex.Aceit.Util

Public Class InvalidPasswordException
    Inherits UserException

    '**************************************************************************************************
    '* CONSTRUCTOR METHODS
    '**************************************************************************************************
    Public Sub New(ByVal message As String)
        MyBase.New(message)

    End Sub
End Class

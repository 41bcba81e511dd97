' Environment-specific error type that passes its message, and optionally a severity, unchanged to
' the UserException constructors.
Namespace Environment
Public Class EnvironmentException
    Inherits UserException

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal severity As WeldeMex.Aceit.Util.Exceptions.ErrorSeverityEnum)
        MyBase.New(message, severity)
    End Sub

End Class
End Namespace

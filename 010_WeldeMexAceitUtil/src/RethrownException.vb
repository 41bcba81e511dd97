''' <summary>
''' Encapsulates an exception that is rethrown and titled differently at a higher level
''' </summary>
''' <remarks>
''' This is portable across environments and does not add substantially more security exposure
''' than a standard <c>Exception</c></remarks>
Public Class RethrownException
    Inherits Exception

    Public Sub New(ex As Exception)
        ' The message is empty; the original message and stack trace are in InnerException.
        MyBase.New(String.Empty, ex)
    End Sub

End Class

' Declares two exceptions, one for an appropriation that cannot be found and one for a failed
' inflation step; each only passes its message to Exception.
Namespace Inflation
    ''' <exclude />
    Public Class AppropriationNotFoundException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
    ''' <exclude />
    Public Class InflationFailureException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace

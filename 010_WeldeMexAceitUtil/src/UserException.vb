''' <summary>
''' Exception that carries an error severity next to its message; the one-argument constructor takes
''' the shared default severity, and the severity can still be changed after construction.
''' </summary>
Public Class UserException
    Inherits Exception

    Private mSeverity As Exceptions.ErrorSeverityEnum

    ''' <summary>
    ''' Shared and writable, so changing it affects every later one-argument construction; it starts
    ''' at Critical.
    ''' </summary>
    Public Shared DefaultSeverity As Exceptions.ErrorSeverityEnum = Exceptions.ErrorSeverityEnum.Critical

    Sub New(ByVal message As String)
        MyClass.New(message, DefaultSeverity)
    End Sub

    Sub New(ByVal message As String, ByVal severity As Exceptions.ErrorSeverityEnum)
        MyBase.New(message)

        mSeverity = severity
    End Sub

    Public Property Severity As Exceptions.ErrorSeverityEnum
        Get
            Return mSeverity
        End Get
        Set(ByVal Value As Exceptions.ErrorSeverityEnum)
            mSeverity = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing unless a derived class overrides it.
    ''' </summary>
    Public Overridable ReadOnly Property Title As String
        Get
            Return (Nothing)
        End Get
    End Property

End Class

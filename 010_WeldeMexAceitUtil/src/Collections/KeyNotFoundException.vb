Namespace Collections
''' <summary>
''' Provides a general exception for collections in which a value cannot be retrieved with a string key.
''' </summary>
Public Class KeyNotFoundException
    Inherits ArgumentOutOfRangeException

    ''' <summary>
    ''' Carries the index alongside the key, which the base class stores as ActualValue.
    ''' </summary>
    Dim mIndex As Integer

    ''' <summary>
    ''' Create an instance
    ''' </summary>
    ''' <param name="paramName">The name of the parameter</param>
    ''' <param name="key">The key that was not found</param>
    ''' <param name="index">The index corresponding to the key</param>
    ''' <remarks>Normally both arguments are not found in a collection so
    ''' the arguments serve both as a tools for the calling code and a suggestion
    ''' for the exception message</remarks>
    Public Sub New(ByVal paramName As String, ByVal key As String, ByVal index As Integer)

        ' The key becomes ActualValue so that the Key property can read it back.
        MyBase.New(paramName, key, Nothing)
        Me.mIndex = index

    End Sub

    ''' <summary>
    ''' Create an instance
    ''' </summary>
    ''' <param name="paramName">The name of the parameter</param>
    ''' <param name="key">The key that was not found</param>
    ''' <param name="index">The index corresponding to the key</param>
    ''' <param name="message">A message</param>
    ''' <remarks>Normally both arguments are not found in a collection so
    ''' the arguments serve both as a tools for the calling code and a suggestion
    ''' for the exception message</remarks>
    Public Sub New(ByVal paramName As String, ByVal key As String, ByVal index As Integer, ByVal message As String)

        MyBase.New(paramName, key, message)
        Me.mIndex = index

    End Sub

    ''' <summary>
    ''' Gets the key which was not found
    ''' </summary>
    Public ReadOnly Property Key() As String
        Get
            ' ActualValue is only ever set from a String key in the constructors.
            Return CStr(Me.ActualValue)
        End Get
    End Property

    ''' <summary>
    ''' Gets the index of the key not found
    ''' </summary>
    Public ReadOnly Property Index() As Integer
        Get
            Return mIndex
        End Get
    End Property

End Class
End Namespace

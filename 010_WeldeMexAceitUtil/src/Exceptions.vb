' Holds two unrelated helpers: an exception that carries a list of detail lines, and a comparer
' that orders values as dates.
Option Explicit On

Imports WeldeMex.Aceit.Util.Exceptions

Public Class DetailedException
  Inherits UserException

  ''' <summary>
  ''' Details returns this list itself, not a copy, so callers can add lines after construction.
  ''' </summary>
  Protected mDetails As New List(Of String)
  Public Sub New(ByVal message As String,
                 ByVal ParamArray details() As String)
    MyBase.New(message)
    If details IsNot Nothing AndAlso details.Length > 0 Then
      mDetails.AddRange(details)
    End If

  End Sub
  Public Sub New(ByVal message As String,
                 ByVal severity As ErrorSeverityEnum,
                 ByVal ParamArray details() As String)
    MyBase.New(message, severity)
    If details IsNot Nothing AndAlso details.Length > 0 Then
      mDetails.AddRange(details)
    End If
  End Sub
  Public ReadOnly Property Details() As List(Of String)
    Get
      Return mDetails
    End Get
  End Property
End Class

Public Class DateComparer
  Inherits Generic.Comparer(Of Object)

#Region "Constructor"
  Public Sub New()
    MyBase.New()
  End Sub
#End Region
#Region "Methods"
  Public Overrides Function Compare(ByVal x As Object, ByVal y As Object) As Integer
    Return GetDate(x).CompareTo(GetDate(y))
  End Function
  ''' <summary>
  ''' Values that are not DateTime are parsed as text with the current culture. Nothing, or anything
  ''' that fails to parse, becomes DateTime.MinValue, so such values sort before all real dates and
  ''' compare equal to one another.
  ''' </summary>
  Private Function GetDate(ByVal value As Object) As DateTime
    Try
      If TypeOf value Is DateTime Then
        Return CType(value, DateTime)
      Else
        Return DateTime.Parse(value)
      End If
    Catch ex As System.Exception
      Return DateTime.MinValue
    End Try
  End Function
#End Region
End Class ' DateComparer

''' <summary>
''' Formats timestamps with three shared, settable format strings, so changing one affects every
''' later call. FormatLongTimeStamp joins LongDateFormat and TimeFormat with a comma and a space,
''' and can lower-case the result using the current culture. FormatTimeStamp joins DateFormat and
''' TimeFormat with a space, which gives the pattern "dd MMM yyyy h:mm tt" with the defaults. Both
''' methods return an empty string for exactly DateTime.MinValue or DateTime.MaxValue.
''' </summary>
Public Class Time
  Private Shared mLongDateFormat As String = "dddd, dd MMMM yyyy"
  Private Shared mDateFormat As String = "dd MMM yyyy"
  Private Shared mTimeFormat As String = "h:mm tt"

  Public Shared Property LongDateFormat() As String
    Get
      Return mLongDateFormat
    End Get
    Set(ByVal Value As String)
      mLongDateFormat = Value
    End Set
  End Property
  Public Shared Property DateFormat() As String
    Get
      Return mDateFormat
    End Get
    Set(ByVal Value As String)
      mDateFormat = Value
    End Set
  End Property
  Public Shared Property TimeFormat() As String
    Get
      Return mTimeFormat
    End Get
    Set(ByVal Value As String)
      mTimeFormat = Value
    End Set
  End Property

  Public Shared Function FormatLongTimeStamp(ByVal value As DateTime) As String
    Return FormatLongTimeStamp(value, False)
  End Function
  Public Shared Function FormatLongTimeStamp(ByVal value As DateTime,
                                             ByVal lowerCase As Boolean) As String
    If value > DateTime.MinValue AndAlso value < DateTime.MaxValue Then
      Dim StringValue As String =
              value.ToString(String.Format("{0}, {1}",
                                           LongDateFormat, TimeFormat))
      If Not lowerCase Then
        Return StringValue
      Else
        Return StringValue.ToLower
      End If
    Else
      Return String.Empty
    End If
  End Function
  Public Shared Function FormatTimeStamp(ByVal value As DateTime) As String
    If value > DateTime.MinValue AndAlso value < DateTime.MaxValue Then
      Return value.ToString(String.Format("{0} {1}",
                                          DateFormat, TimeFormat))
    Else
      Return String.Empty
    End If
  End Function

End Class

Option Compare Text
''' <summary>
''' Functions for comparison of objects not implementing <see cref="IComparable"/>
''' </summary>
Public Class Compare

    ''' <summary>
    ''' Compares all elelements of two object arrays
    ''' </summary>
    ''' <param name="array0">The first array.</param>
    ''' <param name="array1">The second array.</param>
    ''' <returns>Returns true iff the elements and lengths of the two arrays are equal.</returns>
    ''' <remarks>This function is case-insensitive.</remarks>
    Public Shared Function CompareObjectArrays(ByVal array0() As Object, ByVal array1() As Object) As Boolean

        ' A Nothing array never equals anything, not even another Nothing.
        If array0 Is Nothing OrElse array1 Is Nothing OrElse array0.Length <> array1.Length Then
            Return False
        Else
            For i As Integer = 0 To array0.Length - 1
                If TypeOf array0(i) Is String AndAlso TypeOf array1(i) Is String Then
                    ' Option Compare Text makes this case-insensitive, so "ABC" equals "abc".
                    If CStr(array0(i)) <> CStr(array1(i)) Then
                        Return False
                    End If
                ElseIf Not Object.Equals(array0(i), array1(i)) Then
                    Return False
                End If
            Next
            Return True
        End If

    End Function

    ''' <summary>
    ''' Compares two byte arrays
    ''' </summary>
    ''' <param name="x">The first array to compare, must be non-null</param>
    ''' <param name="y">The second array to compare, must be non-null</param>
    ''' <returns>Less zero if array x is less, zero if equal, else greater than zero</returns>
    ''' <remarks>The comparison is first performed on array length</remarks>
    Public Shared Function CompareByteArrays(ByVal x() As Byte, ByVal y() As Byte) As Integer

        ' Nothing sorts before any array, and two Nothing arrays reach x Is y and return 0.
        If x Is Nothing AndAlso y IsNot Nothing Then
            Return -1
        ElseIf x IsNot Nothing AndAlso y Is Nothing Then
            Return 1
        ElseIf x Is y Then
            Return 0
        ElseIf x.Length <> y.Length Then
            ' Length decides first, so {9} is less than {0, 0} whatever the contents.
            Return x.Length - y.Length
        Else
            For i As Integer = 0 To x.Length - 1
                ' CInt avoids Byte underflow; for example 3 against 5 returns -2.
                If x(i) <> y(i) Then Return CInt(x(i)) - y(i)
            Next
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Compares the element at the slot index in both arrays
    ''' </summary>
    ''' <param name="list0">The IList to be compared</param>
    ''' <param name="list1">The IList to be compared</param>
    ''' <param name="referencesOnly">True to only perform reference equality</param>
    ''' <returns>True if the objects are equal else false.</returns>
    Public Shared Function CompareLists(ByVal list0 As IList, ByVal list1 As IList, ByVal Optional referencesOnly As Boolean = False) As Boolean

        'Handle the simplest case of null or unequal counts
        If list0 IsNot Nothing AndAlso list1 IsNot Nothing AndAlso list0.Count = list1.Count Then
            ' When referencesOnly is True, or the first element is not IComparable, each pair must
            ' also pass the reference test below before True is returned.
            For i As Integer = 0 To list0.Count - 1
                If Not referencesOnly Then
                    'Handle string comparisson
                    If TypeOf list0(i) Is String AndAlso TypeOf list1(i) Is String Then
                        If CStr(list0(i)) <> CStr(list1(i)) Then
                            Return False
                        End If
                    Else
                        If TypeOf list0(i) Is IComparable Then
                            Try
                                If DirectCast(list0(i), IComparable).CompareTo(list1(i)) <> 0 Then
                                    Return False
                                End If
                            Catch ex As ArgumentException
                                ' Elements whose types cannot be compared count as unequal.
                                Return False
                            End Try
                        End If
                    End If
                End If
                If (referencesOnly OrElse Not TypeOf list0(i) Is IComparable) AndAlso list0(i) IsNot list1(i) Then
                    Return False
                End If
            Next
        Else
            Return False
        End If
        Return True

    End Function

    Public Shared Function NaturalComparison(ByVal x As String, ByVal y As String) As Integer

        ' Numbers compare by value, so "10" sorts after "9". Dates come next, and anything else,
        ' including mixed input, falls to text comparison.
        If IsNumeric(x) AndAlso IsNumeric(y) Then
            Return CDbl(x).CompareTo(CDbl(y))
        Else
            Dim dateX As DateTime = Nothing
            Dim dateY As DateTime = Nothing
            If DateTime.TryParse(x, dateX) AndAlso DateTime.TryParse(y, dateY) Then
                Return dateX.CompareTo(dateY)
            Else
                'Treat null as equal to empty
                If x Is Nothing Then x = String.Empty
                If y Is Nothing Then y = String.Empty
                ' String.CompareTo is culture-sensitive and is not affected by Option Compare
                ' Text.
                Return x.CompareTo(y)
            End If
        End If

    End Function

End Class

' Converts between strings, numbers, TriState, CheckState, icons, bitmaps and yes/no text through
' shared functions, so no instance is ever needed. Most overloads do their work in one place: the
' short forms pass a fixed default to a fuller overload, and ParseYesNo and ToBoolean call each
' other through TriState. Failed parses usually become a fallback value, such as False, NaN, 0 or
' a caller-supplied default, rather than an exception. Option Compare Text makes every "=" string
' comparison here case-insensitive, so "YES" and "Y" match the lowercase literals in ParseYesNo
' and IsYesNo.
Option Compare Text

Imports System.Collections.Generic
Imports VB = Microsoft.VisualBasic

Public Class Convert

#Region "ToBoolean Methods"

    ''' <summary>
    ''' Boolean.Parse accepts "True" or "False" in any case, with surrounding whitespace. Nothing
    ''' and any other text give False. The caller cannot tell a parsed "False" from a failure.
    ''' </summary>
    Public Shared Function ToBoolean(ByVal value As String) As Boolean
        Try
            Return Boolean.Parse(value)
        Catch ex As ArgumentNullException
            Return False
        Catch ex As FormatException
            Return False
        End Try
    End Function

    Public Shared Function ToBoolean(ByVal value As TriState) As Boolean
        Return ToBoolean(value, False)
    End Function

    ''' <summary>
    ''' TriState.Default, and any value that is neither True nor False, falls through to the
    ''' caller's default.
    ''' </summary>
    Public Shared Function ToBoolean(ByVal value As TriState, ByVal [default] As Boolean) As Boolean
        If (value = TriState.True) Then
            Return True
        ElseIf value = TriState.False Then
            Return False
        Else
            Return [default]
        End If
    End Function

    Public Shared Function ToBoolean(ByVal value As CheckState) As Boolean
        ' Only Checked maps to True, so Indeterminate reads as False.
        Return value = CheckState.Checked
    End Function

#End Region

#Region "ToDouble Methods"

    Public Shared Function ToDouble(ByVal value As Object) As Double
        ' Val reads the leading number of the text. A value that IsNumeric rejects falls off the
        ' end and returns the Double default of 0.
        If VB.IsNumeric(value) Then Return Val(value)
    End Function

    Public Shared Function ToDouble(ByVal value As String) As Double
        Try
            ' Nothing and "" are caught here and give NaN, the same result as unparseable text.
            ' ToString(Double) turns NaN back into "".
            If Not value Is Nothing AndAlso value.Length > 0 Then Return Double.Parse(value)
            Return Double.NaN
        Catch ex As ArgumentNullException
            Return Double.NaN
        Catch ex As FormatException
            Return Double.NaN
        End Try
    End Function

#End Region

#Region "ToDecimal Methods"

    Public Shared Function ToDecimal(ByVal value As Object) As System.decimal
        If VB.IsNumeric(value) Then Return Val(value)
    End Function

#End Region

#Region "ToInteger Methods"

    ''' <summary>
    ''' Val returns a Double, which is implicitly converted to Integer on return. Non-numeric input
    ''' returns 0.
    ''' </summary>
    Public Shared Function ToInteger(ByVal value As Object) As Integer
        If VB.IsNumeric(value) Then Return Val(value)
    End Function

    Public Shared Function ToInteger(ByVal value As String) As Integer
        Return ToInteger(value, 0)
    End Function

    Public Shared Function ToInteger(ByVal value As String, ByVal defaultValue As Integer) As Integer
        Try
            ' Text outside the Integer range raises OverflowException, which is not among the
            ' caught exceptions and propagates to the caller.
            If Not value Is Nothing AndAlso value.Length > 0 Then Return Integer.Parse(value)
            Return defaultValue
        Catch ex As ArgumentNullException
            Return defaultValue
        Catch ex As FormatException
            Return defaultValue
        End Try
    End Function

#End Region

#Region "ToShort Methods"

    Public Shared Function ToShort(ByVal value As Object) As Short
        If VB.IsNumeric(value) Then Return Val(value)
    End Function

    Public Shared Function ToShort(ByVal value As String) As Short
        Return ToShort(value, 0)
    End Function

    Public Shared Function ToShort(ByVal value As String, ByVal defaultValue As Short) As Short
        Try
            ' As in ToInteger, only empty, Nothing and badly formatted text fall back to
            ' defaultValue. Out-of-range text raises OverflowException.
            If Not value Is Nothing AndAlso value.Length > 0 Then Return Short.Parse(value)
            Return defaultValue
        Catch ex As ArgumentNullException
            Return defaultValue
        Catch ex As FormatException
            Return defaultValue
        End Try
    End Function

#End Region

#Region "ToString Methods"

    Public Shared Function ToString(ByVal value As Object) As String
        ' Nothing falls off the end and returns Nothing, not "".
        If Not value Is Nothing Then Return value.ToString
    End Function

    Public Shared Function ToString(ByVal value As Boolean) As String
        Return value.ToString
    End Function

    Public Shared Function ToString(ByVal value As Boolean, _
                    ByVal [true] As String, ByVal [false] As String) As String
        If value Then
            Return [true]
        Else
            Return [false]
        End If
    End Function

    Public Shared Function ToString(ByVal value As TriState, _
                    ByVal [true] As String, ByVal [false] As String, ByVal [default] As String) As String
        If (value = TriState.True) Then
            Return [true]
        ElseIf value = TriState.False Then
            Return [false]
        Else
            Return [default]
        End If
    End Function

    Public Shared Function ToString(ByVal value As Double) As String
        If Double.IsNaN(value) Then
            Return String.Empty
        Else : Return value.ToString
        End If
    End Function

    Public Shared Function ToString(ByVal value As Double, ByVal format As String) As String
        If Double.IsNaN(value) Then
            Return String.Empty
        Else : Return value.ToString(format)
        End If
    End Function

    Public Shared Function ToString(ByVal value As DateTime, ByVal culture As System.Globalization.CultureInfo) As String
        ' DateTime.MinValue, the unset value, yields Nothing instead of a formatted date.
        If value > DateTime.MinValue Then Return value.ToString(culture)
    End Function

#End Region

#Region "ToDateTime Methods"
    Public Shared Function ToDateTime(ByVal value As String) As DateTime
        ' Unlike ToOADateTime, bad input raises FormatException here.
        Return DateTime.Parse(value)
    End Function

    Public Shared Function ToDateTime(ByVal value As String, _
                    ByVal culture As System.Globalization.CultureInfo) As DateTime
        Return DateTime.Parse(value, culture)
    End Function

    Public Shared Function ToOADateTime(ByVal value As String) As Double
        Dim timeStamp As DateTime

        ' TryParse lets unparseable text give NaN instead of throwing. Valid text becomes the OLE
        ' Automation day count.
        If DateTime.TryParse(value, timeStamp) Then
            Return timeStamp.ToOADate
        End If
        Return Double.NaN
    End Function
#End Region

#Region "ToList Generic Methods"
    Public Shared Function ToList(Of T)(ByVal strings As IEnumerable(Of String), _
                                        ByVal parse As StringParserDelegate(Of T)) As List(Of T)

        Dim values As New List(Of T)

        ' A missing list or parser gives an empty list. An exception thrown by parse propagates
        ' and discards the partial list.
        If Not strings Is Nothing AndAlso Not parse Is Nothing Then
            For Each str As String In strings
                values.Add(parse(str))
            Next
        End If

        Return values
    End Function
#End Region

#Region "ToIntegerArray Methods"
    Public Shared Function ToIntegerArray(ByVal stringValues() As String) As Integer()
        Dim intValues() As Integer
        If Not stringValues Is Nothing Then
            ReDim intValues(stringValues.Length - 1)
            For i As Integer = 0 To stringValues.Length - 1
                Dim Value As String = stringValues(i)
                ' IsNumeric can accept text that Integer.Parse rejects. For example, "1.5" passes
                ' IsNumeric, Parse throws, and the slot becomes 0, as it does for non-numeric
                ' text.
                If VB.IsNumeric(Value) Then
                    Try
                        intValues(i) = Integer.Parse(Value)
                    Catch ex As Exception
                        intValues(i) = 0
                    End Try
                Else : intValues(i) = 0
                End If
            Next

            Return intValues
        End If
    End Function
#End Region

#Region "ToDoubleArray"
    Public Shared Function ToDoubleArray(ByVal stringValues() As String) As Double()
        ' The result has one slot per input string, and failed slots hold NaN. For {"2", "abc"}
        ' the result is {2, NaN}.
        Dim doubleValues(stringValues.Length - 1) As Double
        For i As Integer = 0 To stringValues.Length - 1
            Dim Value As String = stringValues(i)
            If VB.IsNumeric(Value) Then
                Try
                    doubleValues(i) = Double.Parse(Value)
                Catch ex As Exception
                    doubleValues(i) = Double.NaN
                End Try
            Else
                doubleValues(i) = Double.NaN
            End If
        Next
        Return doubleValues
    End Function
#End Region

#Region "ToDecimalArray"
    Public Shared Function ToDecimalArray(ByVal stringValues() As String) As System.decimal()
        Dim decimalValues(stringValues.Length - 1) As System.decimal
        For i As Integer = 0 To stringValues.Length - 1
            Dim Value As String = stringValues(i)
            If VB.IsNumeric(Value) Then
                Try
                    decimalValues(i) = System.decimal.Parse(Value)
                Catch ex As Exception
                    ' Assigning Nothing to a Decimal stores 0, so failed slots read as zero, not
                    ' as a marker.
                    decimalValues(i) = Nothing
                End Try
            Else
                decimalValues(i) = Nothing
            End If
        Next
        Return decimalValues
    End Function
#End Region

#Region "ToStringArray Methods"

    Public Shared Function ToStringArray(ByVal doubleValues() As Double) As String()
        ' Positions are kept: a NaN input leaves a Nothing entry at the same index.
        Dim strList(doubleValues.Length - 1) As String
        For i As Integer = 0 To doubleValues.Length - 1
            If Not Double.IsNaN(doubleValues(i)) Then
                strList(i) = doubleValues(i).ToString
            Else
                strList(i) = Nothing
            End If
        Next
        Return strList
    End Function

    Public Shared Function ToStringArray(ByVal decimalValues() As decimal) As String()
        Dim strList(decimalValues.Length - 1) As String
        For i As Integer = 0 To decimalValues.Length - 1
            strList(i) = decimalValues(i).ToString
        Next
        Return strList
    End Function

    Public Shared Function ToStringArray(ByVal integerValues() As Integer) As String()
        Dim strList(integerValues.Length - 1) As String
        For i As Integer = 0 To integerValues.Length - 1
            strList(i) = integerValues(i).ToString
        Next
        Return strList
    End Function

    Public Shared Function ToStringArray(ByVal objectValues As IEnumerable) As String()
        Return ToStringArray(objectValues, Nothing)
    End Function

    ''' <summary>
    ''' When toString is given it handles every item, Nothing included. Otherwise Nothing items are
    ''' skipped. Any Nothing result is dropped, so the array can be shorter than the input: {1,
    ''' Nothing, 3} without a delegate gives {"1", "3"}.
    ''' </summary>
    Public Shared Function ToStringArray(ByVal objectValues As IEnumerable, ByVal toString As Strings.StringConversionDelegate) As String()
        Dim values As New List(Of String)
        Dim value As Object
        Dim str As String

        For Each value In objectValues
            str = Nothing
            If Not toString Is Nothing Then
                str = toString(value)
            ElseIf Not value Is Nothing Then
                str = value.ToString
            End If

            If Not str Is Nothing Then values.Add(str)
        Next

        Return values.ToArray
    End Function

#End Region

#Region "ToTriState Methods"

    Public Shared Function ToTriState(ByVal value As Boolean) As TriState
        If value Then
            Return TriState.True
        Else
            Return TriState.False
        End If
    End Function

    Public Shared Function ToTriState(ByVal value As String) As TriState
        ' Enum.Parse accepts a member name such as "True" or a numeric string, and throws for
        ' anything else.
        Return CInt(System.Enum.Parse(GetType(TriState), value))
    End Function

    Public Shared Function ToTriState(ByVal value As Long) As TriState
        ' This relies on an implicit conversion with no range check, so a number that matches no
        ' named member still becomes a TriState value.
        Return value
    End Function

    Public Shared Function ToTriState(ByVal value As Integer) As TriState
        Return value
    End Function

    Public Shared Function ToTriState(ByVal value As Short) As TriState
        Return value
    End Function

    ''' ----------------------------------------------------------------
    ''' <summary>
    ''' Parses a TriState from a value that can be:
    ''' - A TriState
    ''' - A Boolean
    ''' - A numeric value
    ''' - A string representation of the boolean or numeric value
    ''' </summary>
    ''' <param name="value">The value to parse.</param>
    ''' <returns>A TriState value parsed from the value parameter.</returns>
    ''' ----------------------------------------------------------------
    Public Shared Function ToTriState(ByVal value As Object) As TriState
        ' Booleans are tested before the numeric branch so they map through ToTriState(Boolean).
        ' Strings go to Enum.Parse, other numbers pass through Val and CInt, and anything else
        ' returns the enum's zero value.
        If TypeOf (value) Is TriState Then
            Return DirectCast(value, TriState)
        ElseIf TypeOf (value) Is Boolean Then
            Return ToTriState(CBool(value))
        ElseIf TypeOf (value) Is String Then
            Return ToTriState(CStr(value))
        ElseIf VB.IsNumeric(value) Then
            Return ToTriState(CInt(Val(value)))
        End If
    End Function

    Public Shared Function ToTriState(ByVal [default] As Boolean, ByVal otherwise As Boolean) As TriState
        ' The first flag wins: when [default] is True, otherwise is ignored.
        If [default] Then
            Return TriState.Default
        ElseIf otherwise Then
            Return TriState.True
        Else
            Return TriState.False
        End If
    End Function

#End Region

#Region "ToCheckState Methods"

    Public Shared Function ToCheckState(ByVal value As Boolean) As CheckState
        Return Generics.IIf(Of CheckState)(value, CheckState.Checked, CheckState.Unchecked)
    End Function

    Public Shared Function ToCheckState(ByVal value As TriState) As CheckState
        ' Default maps to Indeterminate. Every other value that is not TriState.True maps to
        ' Unchecked.
        If value = TriState.Default Then
            Return CheckState.Indeterminate
        Else : Return Generics.IIf(Of CheckState)(value = TriState.True, _
                            CheckState.Checked, CheckState.Unchecked)
        End If
    End Function

#End Region

#Region "ToImage Methods"

    Public Shared Function ToImage(ByVal icon As System.Drawing.Icon) As System.Drawing.Image
        Return ToImage(icon, False)
    End Function

    Public Shared Function ToImage(ByVal icon As System.Drawing.Icon, _
                ByVal free As Boolean) As System.Drawing.Image
        ' With free set, the icon is released through Drawing.Icons.Free only after its bitmap has
        ' been taken. A Nothing icon returns Nothing.
        If Not icon Is Nothing Then
            Dim alphaBitmap As System.Drawing.Bitmap

            alphaBitmap = Drawing.Icons.GetAlphaBitmap(icon)

            If free Then Drawing.Icons.Free(icon)

            Return alphaBitmap
        End If
    End Function

#End Region

#Region "ToIcon Methods"

    Public Shared Function ToIcon(ByVal bitmap As System.Drawing.Bitmap) As System.Drawing.Icon
        Return ToIcon(bitmap, False)
    End Function

    Public Shared Function ToIcon(ByVal bitmap As System.Drawing.Bitmap, _
                                  ByVal dispose As Boolean) As System.Drawing.Icon
        If Not bitmap Is Nothing Then
            Dim icon As System.Drawing.Icon

            ' GetHicon creates a native icon handle, which is passed on with free set to False, so
            ' this overload does not release it.
            icon = ToIcon(bitmap.GetHicon, False)
            If dispose Then bitmap.Dispose()
            Return icon
        End If
    End Function

    Public Shared Function ToIcon(ByVal handle As System.IntPtr, _
                                  ByVal free As Boolean) As System.Drawing.Icon
        If Not System.IntPtr.Zero.Equals(handle) Then
            Dim icon As System.Drawing.Icon
            ' Icon.FromHandle does not take ownership of the handle. When free is set, the icon is
            ' cloned first so the returned copy stays valid after the handle is released.
            icon = System.Drawing.Icon.FromHandle(handle)
            If free Then
                icon = DirectCast(icon.Clone(), System.Drawing.Icon)
                Drawing.Icons.Free(handle)
            End If
            Return icon
        End If
    End Function

#End Region

#Region "ToHexQuartets"

    Public Shared Function ToHexQuartets(ByVal value As Integer) As String
        ' The value is formatted as 8 uppercase hex digits split 4-4. For example, 255 gives "ff",
        ' then "000000FF", then "0000-00FF", and -1 gives "FFFF-FFFF".
        Return value.ToString("x").ToUpper.PadLeft(8, "0"c).Insert(4, "-")
    End Function

    Public Shared Function ToHexQuartets(ByVal ParamArray values() As Integer) As String
        ' The function's own return variable is the accumulator. It starts as Nothing, so the
        ' first value gets no leading dash: (1, 2) gives "0000-0001-0000-0002". An empty argument
        ' list returns Nothing.
        For Each value As Integer In values
            If Not ToHexQuartets Is Nothing Then ToHexQuartets += "-"
            ToHexQuartets += ToHexQuartets(value)
        Next
    End Function

#End Region

#Region "YesNo methods"

    ''' ----------------------------------------------------------------
    ''' <summary>
    ''' Transforms a boolean value in a "yes" / "no"
    ''' or "y / "n" string.
    ''' </summary>
    ''' <param name="value">The value to be converted.</param>
    ''' <returns>The string representation of the boolean
    ''' value.</returns>
    ''' ----------------------------------------------------------------
    Public Shared Function ToYesNo(ByVal value As Boolean) As String
        Return ToYesNo(value, False)
    End Function

    ''' ----------------------------------------------------------------
    ''' <summary>
    ''' Transforms a boolean value in a "y" / "n" or a "yes" / "no"
    ''' string depending on the second argument.
    ''' </summary>
    ''' <param name="value">The value to be converted.</param>
    ''' <param name="short">A boolean value indicating whether the
    ''' returned value will be a short string (y/n) or a longer
    ''' string (yes/no).</param>
    ''' ----------------------------------------------------------------
    Public Shared Function ToYesNo(ByVal value As Boolean, ByVal [short] As Boolean) As String
        If [short] Then
            ' The results are always lowercase. ParseYesNo still reads them back in any case
            ' because of Option Compare Text.
            Return Strings.IIf(value, "y", "n")
        Else
            Return Strings.IIf(value, "yes", "no")
        End If
    End Function

    ''' ----------------------------------------------------------------
    ''' <summary>
    ''' Parses a TriState Yes/No from a string that can be:
    ''' - "Yes" or "No"
    ''' - "y" or "n"
    ''' - String.Empty (default case)
    ''' - Nothing or null (default case)
    '''
    ''' If the text parameter is Nothing or null,
    ''' the returned value is TriState.Default.
    ''' </summary>
    ''' <param name="text">The string to parse.</param>
    ''' <returns>The TriState value parsed from the string.</returns>
    ''' ----------------------------------------------------------------
    Public Shared Function ParseYesNo(ByVal text As String) As TriState
        Return ParseYesNo(text, TriState.Default)
    End Function

    ''' ----------------------------------------------------------------
    ''' <summary>
    ''' Parses a Boolean Yes/No from a string that can be:
    ''' - "Yes" or "No"
    ''' - "y" or "n"
    '''
    ''' If the text parameter is Nothing, String.Empty or null,
    ''' the default value is returned.
    ''' </summary>
    ''' <param name="text">The string to parse.</param>
    ''' <returns>The Boolean value parsed from the string.</returns>
    ''' ----------------------------------------------------------------
    Public Shared Function ParseYesNo(ByVal text As String, ByVal [default] As Boolean) As Boolean
        ' The Boolean default is lifted to TriState.True or TriState.False, so it can never be
        ' TriState.Default. ToBoolean therefore receives only True or False, and its own fallback
        ' is never used.
        Return ToBoolean(ParseYesNo(text, ToTriState([default])))
    End Function

    ''' ----------------------------------------------------------------
    ''' <summary>
    ''' Parses a TriState Yes/No from a string that can be:
    ''' - "Yes" or "No"
    ''' - "y" or "n"
    ''' - String.Empty (default case)
    ''' - Nothing or null (default case)
    '''
    ''' If the text parameter is Nothing, String.Empty or null,
    ''' the default value is returned (TriState.Default
    ''' by default).
    ''' </summary>
    ''' <param name="text">The string to parse.</param>
    ''' <returns>The TriState value parsed from the string.</returns>
    ''' ----------------------------------------------------------------
    Public Shared Function ParseYesNo(ByVal text As String, ByVal [default] As TriState) As TriState
        ' Option Compare Text makes "Y" and "Yes" match. Text that matches none of the cases
        ' throws ArgumentException.
        If text = "y" OrElse text = "yes" Then
            Return TriState.True
        ElseIf text = "n" OrElse text = "no" Then
            Return TriState.False
        ElseIf text = String.Empty Then
            Return [default]
        Else
            Throw New ArgumentException("text")
        End If
    End Function

    ''' ----------------------------------------------------------------
    ''' <summary>
    ''' Returns true if the string can be parsed into a boolean
    ''' using the ParseYesNo functions
    ''' </summary>
    ''' ----------------------------------------------------------------
    Public Shared Function IsYesNo(ByVal text As String) As Boolean
        ' This accepts exactly the texts that ParseYesNo maps to True or False. Empty text returns
        ' False even though ParseYesNo accepts it as the default case.
        If text = "y" OrElse text = "yes" Then
            Return True
        ElseIf text = "n" OrElse text = "no" Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "GetLoWord Method"
    Public Shared Function GetLoWord(ByVal word As Integer) As Short
        ' Shifting left 16 and then arithmetically right 16 sign-extends the low 16 bits. For
        ' example, &H1234FFFF gives -1.
        Return CShort((word << 16) >> 16)
    End Function

    Public Shared Function GetHiWord(ByVal word As Integer) As Short
        ' An arithmetic shift keeps the sign, so the result always fits in a Short. For example,
        ' &H1234FFFF gives &H1234 (4660).
        Return word >> 16
    End Function
#End Region

#Region "StringParserDelegate Definition"

    ''' <summary>
    ''' This is the per-item parser that ToList calls once for each string.
    ''' </summary>
    Public Delegate Function StringParserDelegate(Of T)(ByVal value As String) As T

#End Region

#Region "ToStringDelegate Definition"

    Public Delegate Function ToStringDelegate(Of T)(ByVal item As T) As String

#End Region

End Class

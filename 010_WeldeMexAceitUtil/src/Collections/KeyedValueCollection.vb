Option Compare Text
Imports System.Collections.Specialized
Imports System.Web
Imports WeldeMex.Aceit.Util.Collections
Namespace Collections

''' <summary>
''' A collection of completely flexible key/value pairs where both key and values can be of any type
''' </summary>
''' <remarks>This collection provides a powerful mechanism whereby both keys and values can be of
''' any type unlike the NameValueCollection where the values can only be strings.  Moreover
''' the collection normalizes interactions so that you don't have to be continually doing type
''' conversions.  To avoid the need to box value types, i.e. int, there are functions to get and
''' set each value type.</remarks>
Public Class KeyedValueCollection(Of K)
    Inherits Specialized.NameValueCollection

    ''' <summary>
    ''' Copies every key and value of the source collection into this one.
    ''' </summary>
    Public Sub New()
        'Note that the default constructor is a fire-breather in that it allows duplicates and is 
        'not case-sensitive.
        MyBase.New()
    End Sub

    Sub New(ByVal collection As NameValueCollection)
        MyBase.New(collection)
    End Sub


#Region " ********** Get Functions **********"

    ''' <summary>
    ''' Gets a string
    ''' </summary>
    ''' <param name="key">The case-sensitive key which is internally converted to string if required.
    ''' In this case, if no conversion (i.e. casting) is required then the variation performs slightly faster.</param>
    ''' <param name="default">The default string to output.</param>
    ''' <returns>A string.</returns>
    Overridable Default Overloads ReadOnly Property Item(ByVal key As K, ByVal [default] As String) As String
        Get
            ' Get returns Nothing only for a missing key, so the default applies then; a stored
            ' empty string is returned as is. key.ToString runs on every access, so a Nothing key
            ' of a reference type fails before any lookup.
            Return If(Me.Get(key.ToString), [default])
        End Get
    End Property

    ''' <summary>Gets an integer.</summary>
    ''' <param name="key">The value to test.</param>
    ''' <param name="default">The value to return if the key is not found.</param>
    ''' <param name="minValue">The inclusive minimum value.</param>
    ''' <param name="maxValue">The inclusive maximum value.</param>
    ''' <returns>An integer.</returns>
    Overridable Default Overloads ReadOnly Property Item(ByVal key As K, ByVal [default] As Integer, _
                                                         Optional ByVal minValue As Integer = Integer.MinValue, _
                                                         Optional ByVal maxValue As Integer = Integer.MaxValue) As Integer
        Get
            ' If the key was added more than once, Get returns all its values joined by commas,
            ' for example "1,2", which then fails to parse.
            Dim temp As String = Me.Get(key.ToString)
            ' Under Visual Basic string comparison Nothing equals String.Empty, so both a missing
            ' key and an empty stored value return the default.
            If temp = String.Empty Then
                Return [default]
            Else
                ' Integer.Parse reads the text in the current culture and throws FormatException
                ' for non-numeric text. The bounds are applied to the parsed number, not to the
                ' text.
                Return Math.LimitRange(Integer.Parse(temp), minValue, maxValue)
            End If
        End Get
    End Property

    ''' <summary>Gets an integer.</summary>
    ''' <param name="key">The case-sensitive key to test, which is internally converted to string if required.
    ''' In this case, if no conversion (i.e. casting) is required then the variation performs slightly faster.</param>
    ''' <param name="default">The value to return if the key is not found.</param>
    ''' <param name="minValue">The inclusive minimum value.</param>
    ''' <param name="maxValue">The inclusive maximum value.</param>
    ''' <returns>A short integer.</returns>
    Overridable Default Overloads ReadOnly Property Item(ByVal key As K, ByVal [default] As Short, _
                                                         Optional ByVal minValue As Short = Short.MinValue, _
                                                         Optional ByVal maxValue As Short = Short.MaxValue) As Short
        Get
            Dim temp As String = Me.Get(key.ToString)
            ' Only a missing key yields the default here. Text outside the Short range throws
            ' OverflowException in Parse before the bounds are applied.
            If temp IsNot Nothing Then
                Return Math.LimitRange(Short.Parse(temp), minValue, maxValue)
            Else
                Return [default]
            End If
        End Get
    End Property

    ''' <summary>Gets an integer.</summary>
    ''' <param name="key">The case-sensitive key to test, which is internally converted to string if required.
    ''' In this case, if no conversion (i.e. casting) is required then the variation performs slightly faster.</param>
    ''' <param name="default">The value to return if the key is not found.</param>
    ''' <param name="minValue">The inclusive minimum value.</param>
    ''' <param name="maxValue">The inclusive maximum value.</param>
    ''' <returns>A long integer.</returns>
    Overridable Default Overloads ReadOnly Property Item(ByVal key As K, ByVal [default] As Long, _
                                                         Optional ByVal minValue As Long = Long.MinValue, _
                                                         Optional ByVal maxValue As Long = Long.MaxValue) As Long
        Get
            Dim temp As String = Me.Get(key.ToString)
            ' Only a missing key yields the default; any stored text must parse as a Long.
            If temp IsNot Nothing Then
                Return Math.LimitRange(Long.Parse(temp), minValue, maxValue)
            Else
                Return [default]
            End If
        End Get
    End Property

    ''' <summary>Gets a floating-point number.</summary>
    ''' <param name="key">The case-sensitive key to test, which is internally converted to string if required.
    ''' In this case, if no conversion (i.e. casting) is required then the variation performs slightly faster.</param>
    ''' <param name="default">The default value.</param>
    ''' <param name="minValue">The inclusive minimum value.</param>
    ''' <param name="maxValue">The inclusive maximum value.</param>
    ''' <returns>A double.</returns>
    Overridable Default Overloads ReadOnly Property Item(ByVal key As K, ByVal [default] As Double, _
                                                         Optional ByVal minValue As Double = Double.NegativeInfinity, _
                                                         Optional ByVal maxValue As Double = Double.PositiveInfinity) As Double
        Get
            Dim temp As String = Me.Get(key.ToString)
            ' IsNullOrEmpty makes both a missing key and an empty value return the default. With
            ' the infinite default bounds no finite value is limited.
            If Not String.IsNullOrEmpty(temp) Then
                Return Math.LimitRange(Double.Parse(temp), minValue, maxValue)
            Else
                Return [default]
            End If
        End Get
    End Property

    ''' <summary>Gets a floating-point number.</summary>
    ''' <param name="key">The case-sensitive key to test, which is internally converted to string if required.
    ''' In this case, if no conversion (i.e. casting) is required then the variation performs slightly faster.</param>
    ''' <param name="default">The default value.</param>
    ''' <param name="minValue">The inclusive minimum value.</param>
    ''' <param name="maxValue">The inclusive maximum value.</param>
    ''' <returns>A single.</returns>
    Overridable Default Overloads ReadOnly Property Item(ByVal key As K, ByVal [default] As Single, _
                                                         Optional ByVal minValue As Single = Single.NegativeInfinity, _
                                                         Optional ByVal maxValue As Single = Single.PositiveInfinity) As Single
        Get
            Dim temp As String = Me.Get(key.ToString)
            ' Only a missing key yields the default; any stored text must parse as a Single.
            If temp IsNot Nothing Then
                Return Math.LimitRange(Single.Parse(temp), minValue, maxValue)
            Else
                Return [default]
            End If
        End Get
    End Property

    ''' <summary>Gets a decimal value.</summary>
    ''' <param name="key">The case-sensitive key to test, which is internally converted to string if required.
    ''' In this case, if no conversion (i.e. casting) is required then the variation performs slightly faster.</param>
    ''' <param name="default">The default value.</param>
    ''' <param name="minValue">The inclusive minimum value.</param>
    ''' <param name="maxValue">The inclusive maximum value.</param>
    ''' <returns>A decimal.</returns>
    Overridable Default Overloads ReadOnly Property Item(ByVal key As K, ByVal [default] As Decimal, _
                                                         Optional ByVal minValue As Decimal = Decimal.MinValue, _
                                                         Optional ByVal maxValue As Decimal = Decimal.MaxValue) As Decimal
        Get
            Dim temp As String = Me.Get(key.ToString)
            ' Only a missing key yields the default; any stored text must parse as a Decimal.
            If temp IsNot Nothing Then
                Return Math.LimitRange(Decimal.Parse(temp), minValue, maxValue)
            Else
                Return [default]
            End If
        End Get
    End Property

    ''' <summary>Gets a boolean.</summary>
    ''' <param name="key">The case-sensitive key to test, which is internally converted to string if required.
    ''' In this case, if no conversion (i.e. casting) is required then the variation performs slightly faster.</param>
    ''' <param name="default">The value to return if the key is not found.</param>
    ''' <returns>A boolean.</returns>
    Overridable Default Overloads ReadOnly Property Item(ByVal key As K, ByVal [default] As Boolean) As Boolean
        Get
            Dim temp As String = Me.Get(key.ToString)
            ' Missing and empty values both return the default.
            If temp = String.Empty Then
                Return [default]
            Else
                ' Boolean.Parse accepts only "True" or "False", ignoring case and surrounding
                ' white space; text such as "1" or "yes" throws FormatException.
                Return Boolean.Parse(temp)
            End If
        End Get
    End Property

    ''' <summary>Gets a DateTime value.</summary>
    ''' <param name="key">The case-sensitive key to test, which is internally converted to string if required.
    ''' In this case, if no conversion (i.e. casting) is required then the variation performs slightly faster.</param>
    ''' <param name="default">The value to return if the key is not found.</param>
    Overridable Default Overloads ReadOnly Property Item(ByVal key As K, ByVal [default] As DateTime) As DateTime
        Get
            Dim temp As String = Me.Get(key.ToString)
            If temp IsNot Nothing Then
                ' Parsed in the current culture, so text written under one culture may read
                ' differently or fail under another. The overload taking a culture pins this when
                ' Set used the same culture.
                Return DateTime.Parse(temp)
            Else
                Return [default]
            End If
        End Get
    End Property

    ''' <summary>Gets a DateTime value.</summary>
    ''' <param name="key">The case-sensitive key to test, which is internally converted to string if required.
    ''' In this case, if no conversion (i.e. casting) is required then the variation performs slightly faster.</param>
    ''' <param name="default">The value to return if the key is not found.</param>
    Overridable Default Overloads ReadOnly Property Item(ByVal key As K, ByVal [default] As DateTime, culture As System.Globalization.CultureInfo) As DateTime
        Get
            Dim temp As String = Me.Get(key.ToString)
            If temp IsNot Nothing Then
                Return DateTime.Parse(temp, culture)
            Else
                Return [default]
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets a TriState value
    ''' </summary>
    ''' <param name="key">The case-sensitive key to test, which is internally converted to string if required.</param>
    ''' <param name="default">The value to return if the key is not found.</param>
    ''' <param name="acceptThirdState">If true the function accepts the TriState Default as a valid value, otherwise
    ''' returns the default value.</param>
    ''' <returns>A TriState value.</returns>
    Overridable Default Overloads ReadOnly Property Item(ByVal key As K, ByVal [default] As TriState, ByVal acceptThirdState As Boolean) As TriState
        Get
            Dim strValue As String = Me.Get(key.ToString)
            If strValue IsNot Nothing Then
                Dim result As TriState = Convert.ToTriState(strValue)
                ' With acceptThirdState False, a stored value that converts to TriState.Default
                ' yields the caller's default instead.
                Return If(acceptThirdState OrElse result <> TriState.Default, result, [default])
            Else
                Return [default]
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets an encoded enum value
    ''' </summary>
    ''' <param name="key">The case-sensitive key to test, which is internally converted to string if required.</param>
    ''' <param name="default">The value to return if the key is not found.</param>
    ''' <param name="enumType">The type of enumeration</param>
    ''' <returns>The encoded value </returns>
    Overridable Default Overloads ReadOnly Property Item(ByVal key As K, ByVal [default] As Integer, ByVal enumType As Type) As Integer
        Get
            ' The arguments are checked before the lookup, so a bad enumType throws even when the
            ' key is missing.
            If enumType Is Nothing Then Throw New ArgumentNullException("enumType")
            If Not enumType.IsEnum Then Throw New ArgumentException("Type must be enumeration")
            Dim name As String = Me.Get(key.ToString)
            If name Is Nothing Then Return [default]
            If Not [Enum].HasFlagsAttribute(enumType) Then
                ' Names match without regard to case, and an unknown name throws
                ' ArgumentException. CInt turns the parsed enum into its numeric value.
                Return CInt(System.Enum.Parse(enumType, name, True))
            Else
                Return [Enum].ParseFlags(enumType, name)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets the Enum value for the specified key value, which is returned as the default type on failure.
    ''' </summary>
    ''' <param name="key">The case-sensitive key to test, which is internally converted to string if required.</param>
    ''' <param name="default">The value to return if the key is not found.</param>
    ''' <param name="ignoreCase">If true fuzzy logic is applied, if false exact case is required.</param>
    ''' <returns>The default type.</returns>
    Overridable Default Overloads ReadOnly Property Item(ByVal key As K, ByVal [default] As System.Enum, ByVal ignoreCase As Boolean) As System.Enum
        Get
            ' The runtime type of the default selects the enumeration, so the default must not be
            ' Nothing.
            Dim enumType As Type = [default].GetType
            Dim enumName As String = Me.Get(key.ToString)
            If enumName Is Nothing Then
                Return [default]
            Else
                If Not [Enum].HasFlagsAttribute(enumType) Then
                    ' For a non-flags enumeration any parse failure falls back to the default.
                    Try
                        Return DirectCast(System.Enum.Parse(enumType, enumName, ignoreCase), System.Enum)
                    Catch ex As Exception
                        Return [default]
                    End Try
                End If
                ' Reached only for flags enumerations, because the non-flags branch always returns
                ' inside the Try. Failures here are not caught.
                Return DirectCast(System.Enum.ToObject(enumType, [Enum].ParseFlags(enumType, enumName)), System.Enum)
            End If
        End Get
    End Property

#End Region

#Region " ********** Set Functions **********"

    Overridable Overloads Sub [Set](ByVal key As K, ByVal value As String, _
                          Optional ByVal [optional] As Boolean = False)
        Dim isSet As Boolean = True
        ' With optional set, an empty value (or Nothing, which compares equal to it) leaves the
        ' stored value untouched. Otherwise MyBase.Set replaces every value held under the key.
        If [optional] AndAlso value = String.Empty Then isSet = False
        If isSet Then MyBase.Set(key.ToString, value)
    End Sub

    Overridable Overloads Sub [Set](ByVal key As K, ByVal value As Integer, _
                          Optional ByVal [optional] As Boolean = False, _
                          Optional ByVal minValue As Integer = Integer.MinValue, _
                          Optional ByVal maxValue As Integer = Integer.MaxValue)
        Dim isSet As Boolean = True
        ' With optional set, an out-of-range value is skipped and the stored value is kept.
        ' Otherwise the value passes through Math.LimitRange before it is written.
        If [optional] AndAlso (value < minValue OrElse value > maxValue) Then isSet = False
        If isSet Then MyBase.Set(key.ToString, Convert.ToString(Math.LimitRange(value, minValue, maxValue)))
    End Sub

    Overridable Overloads Sub [Set](ByVal key As K, ByVal value As Short, _
                          Optional ByVal [optional] As Boolean = False, _
                          Optional ByVal minValue As Short = Short.MinValue, _
                          Optional ByVal maxValue As Short = Short.MaxValue)
        Dim isSet As Boolean = True
        If [optional] AndAlso (value < minValue OrElse value > maxValue) Then isSet = False
        If isSet Then MyBase.Set(key.ToString, Convert.ToString(Math.LimitRange(value, minValue, maxValue)))
    End Sub

    Overridable Overloads Sub [Set](ByVal key As K, ByVal value As Long, _
                          Optional ByVal [optional] As Boolean = False, _
                          Optional ByVal minValue As Long = Long.MinValue, _
                          Optional ByVal maxValue As Long = Long.MaxValue)
        Dim isSet As Boolean = True
        If [optional] AndAlso (value < minValue OrElse value > maxValue) Then isSet = False
        If isSet Then MyBase.Set(key.ToString, Convert.ToString(Math.LimitRange(value, minValue, maxValue)))
    End Sub

    Overridable Overloads Sub [Set](ByVal key As K, ByVal value As Double, _
                          Optional ByVal [optional] As Boolean = False, _
                          Optional ByVal minValue As Double = Double.NegativeInfinity, _
                          Optional ByVal maxValue As Double = Double.PositiveInfinity)
        Dim isSet As Boolean = True
        ' Written as Not (min <= value <= max) so that NaN, which fails every comparison, counts
        ' as out of range and is skipped when optional.
        If [optional] AndAlso Not (minValue <= value AndAlso value <= maxValue) Then isSet = False
        If isSet Then MyBase.Set(key.ToString, Convert.ToString(Math.LimitRange(value, minValue, maxValue)))
    End Sub

    Overridable Overloads Sub [Set](ByVal key As K, ByVal value As Single, _
                          Optional ByVal [optional] As Boolean = False, _
                          Optional ByVal minValue As Single = Single.NegativeInfinity, _
                          Optional ByVal maxValue As Single = Single.PositiveInfinity)
        Dim isSet As Boolean = True
        ' Written as Not (min <= value <= max) so that NaN is treated as out of range and skipped
        ' when optional.
        If [optional] AndAlso Not (minValue <= value AndAlso value <= maxValue) Then isSet = False
        If isSet Then MyBase.Set(key.ToString, Convert.ToString(Math.LimitRange(value, minValue, maxValue)))
    End Sub

    Overridable Overloads Sub [Set](ByVal key As K, ByVal value As Decimal, _
                          Optional ByVal [optional] As Boolean = False, _
                          Optional ByVal minValue As Decimal = Decimal.MinValue, _
                          Optional ByVal maxValue As Decimal = Decimal.MaxValue)
        Dim isSet As Boolean = True
        If [optional] AndAlso (value < minValue OrElse value > maxValue) Then isSet = False
        If isSet Then MyBase.Set(key.ToString, Convert.ToString(Math.LimitRange(value, minValue, maxValue)))
    End Sub

    Overridable Overloads Sub [Set](ByVal key As K, ByVal value As Boolean, _
                          Optional ByVal [optional] As Boolean = False, _
                          Optional ByVal [default] As Boolean = False)
        Dim isSet As Boolean = True
        ' With optional set, a value equal to the default is not written. Reading it back then
        ' works only if the getter is given the same default.
        If [optional] AndAlso value = [default] Then isSet = False
        If isSet Then MyBase.Set(key.ToString, Convert.ToString(value))
    End Sub

    Overridable Overloads Sub [Set](ByVal key As K, ByVal value As DateTime, _
                          Optional ByVal [optional] As Boolean = False)
        ' Delegates to the culture overload using the current culture.
        [Set](key, value, System.Globalization.CultureInfo.CurrentCulture, [optional])
    End Sub

    Overridable Overloads Sub [Set](ByVal key As K, ByVal value As DateTime, culture As System.Globalization.CultureInfo, _
                          Optional ByVal [optional] As Boolean = False)
        Dim isSet As Boolean = True
        If [optional] AndAlso value <= DateTime.MinValue Then isSet = False
        ' Read this back through the Item overload that takes the same culture.
        If isSet Then MyBase.Set(key.ToString, Convert.ToString(value, culture))
    End Sub

    ''' <summary>
    ''' Sets a TriState value.
    ''' </summary>
    ''' <param name="key">The case-sensitive key to test, which is internally converted to string if required.</param>
    ''' <param name="value">The value to set.</param>
    ''' <param name="optional">Do not set if the key value is the same as the default.</param>
    ''' <param name="default">The optional default.</param>
    Overridable Overloads Sub [Set](ByVal key As K, ByVal value As TriState, _
                          Optional ByVal [optional] As Boolean = False, _
                          Optional ByVal [default] As TriState = TriState.Default)
        Dim isSet As Boolean = True
        ' With optional set, the value is skipped when it equals the default or is not a defined
        ' TriState member.
        If [optional] AndAlso (value = [default] OrElse Not [Enum].IsDefined(value)) Then isSet = False
        If isSet Then MyBase.Set(key.ToString, Convert.ToString(value))
    End Sub

    ''' <summary>
    ''' Sets an Enum value
    ''' </summary>
    ''' <param name="key">The case-sensitive key which is internally converted to string if required.</param>
    ''' <param name="value">The value to set</param>
    Overridable Overloads Sub [Set](ByVal key As K, ByVal value As System.Enum, _
                          Optional ByVal [optional] As Boolean = False)
        If [optional] AndAlso Not [Enum].IsDefined(value) Then Exit Sub
        ' Stored as the name from ToString, which the enum getters parse back.
        MyBase.Set(key.ToString, value.ToString)
    End Sub

#End Region

#Region " ********** Misc Functions **********"

    ''' <summary>
    ''' Copy a source collection attributes into this collection
    ''' </summary>
    ''' <param name="attributes">The source collection</param>
    ''' <param name="overwrite">If true the attrbite in the source collection will overwrite the attribute
    ''' in the current collection, if false the attribute is only added if new</param>
    Public Sub Copy(ByVal attributes As NameValueCollection, ByVal overwrite As Boolean)

        If attributes IsNot Nothing Then
            If overwrite Then
                For i As Integer = 0 To attributes.Keys.Count - 1
                    ' Assigning through the indexer replaces all values of the key in this
                    ' collection. attributes.Item(i) returns every value held at that index,
                    ' joined by commas.
                    MyBase.Item(attributes.Keys.Item(i)) = attributes.Item(i)
                Next
            Else
                ' The key snapshot is taken before the loop, so a key repeated in the source is
                ' added once for each occurrence. Array.IndexOf compares ordinally, so keys
                ' differing only in case count as new here.
                Dim keys() As String = MyBase.AllKeys
                For i As Integer = 0 To attributes.Keys.Count - 1
                    Dim key As String = attributes.Keys.Item(i)
                    ' Add appends another value to the key rather than replacing it.
                    If System.Array.IndexOf(keys, key) < 0 Then MyBase.Add(key, attributes.Item(i))
                Next
            End If
        End If

    End Sub

#End Region

End Class
End Namespace

' Shared helpers that turn enumeration values into display text (the name, words split by
' capitals, or an acronym) and back, and that test, parse and change bit-flag values as integers.
' Parsing with a default and IsDefined both look for the Flags attribute first and switch to
' bit-wise logic for flags enumerations. Option Compare Text makes the string comparisons here
' ignore case, including the description and acronym matches.
Option Compare Text
Public Class [Enum]
	''' <summary>
	''' Returns the member name for a defined value, and an empty string for an undefined value or
	''' for any object that is not an enumeration value.
	''' </summary>
	Public Shared Function GetEnumText(o As Object) As String
		If IsDefined(o) Then
			Return o.ToString
		Else
			Return String.Empty
		End If
	End Function
	Public Shared Function GetEnumWords(o As Object) As String
		If IsDefined(o) Then
			Return Strings.SeparateWordsByCapitalization(o.ToString, Strings.SpecialLowerCasedWords)
		Else
			Return String.Empty
		End If
	End Function
	Public Shared Function GetEnumAcronym(o As Object) As String
		If IsDefined(o) Then
			Return Strings.GetAcronym(o.ToString)
		Else
			Return String.Empty
		End If
	End Function
	''' <summary>
	''' Passes every member, in the order Enum.GetValues gives, through the delegate; a null
	''' delegate means GetEnumWords.
	''' </summary>
	Public Shared Function GetEnumDescriptions(Of T)(descriptionFunction As Strings.StringConversionDelegate) As String()
		If descriptionFunction Is Nothing Then descriptionFunction = AddressOf GetEnumWords
		Dim values As New List(Of String)
		For Each value As T In System.Enum.GetValues(GetType(T))
			values.Add(descriptionFunction.Invoke(value))
		Next
		Return values.ToArray
	End Function
	''' <summary>
	''' Spaces are removed and case is ignored before parsing, so "very high" matches a member
	''' VeryHigh; an unknown name throws.
	''' </summary>
	Public Shared Function ParseEnum(Of T)(value As Object) As T
		Return DirectCast(System.Enum.Parse(GetType(T), Replace(value, " ", String.Empty), True), T)
	End Function
	''' <summary>
	''' For flags enumerations the default is returned only for null input: the text goes through
	''' ParseFlags, which skips names it cannot parse, so text with no valid names gives zero.
	''' </summary>
	Public Shared Function ParseEnum(Of T)(value As String, ByVal [default] As T) As T
		Dim type As Type = GetType(T)
		If value Is Nothing Then Return [default]
		If Not HasFlagsAttribute(type) Then
			Try
				Return DirectCast(System.Enum.Parse(type, Replace(value, " ", String.Empty), True), T)
			Catch ex As Exception
				Return [default]
			End Try
		Else
			Return DirectCast(System.Enum.ToObject(type, ParseFlags(type, value)), T)
		End If
	End Function
	''' <summary>
	''' Returns the first member whose description equals value, or the type's default (Nothing)
	''' when none does.
	''' </summary>
	Public Shared Function ParseEnum(Of T)(value As String, descriptionFunction As Strings.StringConversionDelegate) As T
		If descriptionFunction Is Nothing Then descriptionFunction = AddressOf GetEnumWords
		For Each o As T In System.Enum.GetValues(GetType(T))
			If descriptionFunction.Invoke(o) = value Then Return o
		Next
	End Function
	''' <summary>
	''' Names that fail to parse are dropped without notice, and spaces are not removed here.
	''' </summary>
	Public Shared Function ParseEnumArray(Of T)(ParamArray values() As String) As T()
		Dim type As Type = GetType(T)
		Dim result As New List(Of T)
		If values IsNot Nothing Then
			For Each value As String In values
				Try
					result.Add(DirectCast(System.Enum.Parse(type, value, True), T))
				Catch ex As Exception
				End Try
			Next
		End If
		Return result.ToArray
	End Function
	''' <summary>
	''' Compares value with each member's acronym; no match or null input gives the type's default.
	''' </summary>
	Public Shared Function ParseEnumAcronym(Of T)(value As String) As T
		Dim type As Type = GetType(T)
		If value IsNot Nothing Then
			For Each i As Integer In System.Enum.GetValues(type)
				If value = Strings.GetAcronym(System.Enum.ToObject(type, i).ToString) Then
					Return DirectCast(System.Enum.ToObject(type, i), T)
				End If
			Next
		End If
	End Function
	Public Shared Function IsDefined(value As System.Enum) As Boolean
		Dim type As Type = value.GetType
		If Not HasFlagsAttribute(type) Then
			Return System.Enum.IsDefined(type, value)
		Else
			Return HasDefinedFlags(value)
		End If
	End Function
	''' <summary>
	''' Any object that is not an enumeration value gives False.
	''' </summary>
	Public Shared Function IsDefined(o As Object) As Boolean
		If TypeOf (o) Is System.Enum Then Return IsDefined(DirectCast(o, System.Enum))
	End Function
	''' <summary>
	''' Compares the values as Integer; an empty list or a non-enumeration T gives False.
	''' </summary>
	Public Shared Function Contains(Of T)(value As T, ParamArray [from] As T()) As Boolean
		If GetType(T).IsEnum Then
			For Each i As T In [from]
				If CInt(CObj(value)) = CInt(CObj(i)) Then Return True
			Next
		Else
			Return Nothing
		End If
	End Function
	Public Shared Function HasDefinedFlags(value As System.Enum) As Boolean
		Return HasDefinedFlags(value.GetType, value)
	End Function
	''' <summary>
	''' Determines whether an instance of the given enumeration has flags that are properly defined
	''' as opposed to the simple ANDing of all possible flags.
	''' </summary>
	Public Shared Function HasDefinedFlags(enumType As Type, value As Object) As Boolean
		' Zero counts as defined only when some member equals zero; any other value counts as
		' defined when at least one member shares a bit with it, so with members 1 and 2 the value
		' 6 gives True and 8 gives False.
		If value Is Nothing Then Throw New ArgumentNullException("value")
		If enumType Is Nothing Then Throw New ArgumentNullException("enumType")
		If Not enumType.IsEnum Then Throw New ArgumentException("Type must be enumeration")
		If Not enumType.IsInstanceOfType(value) Then Throw New ArgumentException("value must be instance of enumeration")
		If CInt(value) = 0 Then
			Return System.Enum.IsDefined(enumType, value)
		Else
			For Each v As Integer In System.Enum.GetValues(enumType)
				If (v And CInt(value)) Then
					Return True
				End If
			Next
			Return False
		End If
	End Function
	''' <summary>
	''' Collects every member that shares a bit with value, so with members 1, 2 and 3 the value 3
	''' returns all three; a zero member is never included.
	''' </summary>
	Public Shared Function GetDefinedFlags(Of T)(value As T) As T()
		Dim result As New List(Of T)
		Dim type As Type = GetType(T)
		If Not type.IsEnum Then Throw New ArgumentException("Type must be enumeration")
		If value IsNot Nothing Then
			Dim fullValue As Integer = CInt(CObj(value))
			For Each i As Integer In System.Enum.GetValues(type)
				If (i And fullValue) Then
					result.Add(DirectCast(System.Enum.ToObject(type, i), T))
				End If
			Next
		End If
		Return result.ToArray
	End Function
	Public Shared Function ParseFlags(Of T)(value As String) As T
		Return DirectCast(CObj(ParseFlags(GetType(T), value)), T)
	End Function
	Public Shared Function ParseFlags(Of T)(value As String, ignoreCase As Boolean) As T
		Return DirectCast(CObj(ParseFlags(GetType(T), value, ignoreCase)), T)
	End Function
	Public Shared Function ParseFlags(enumType As Type, value As String) As Integer
		Return ParseFlags(enumType, value, False)
	End Function
	''' <summary>
	''' Splits on commas, parses each piece and ORs the results, so "A,B" with A=1 and B=2 gives 3;
	''' pieces that fail to parse are skipped, and null gives 0.
	''' </summary>
	Public Shared Function ParseFlags(enumType As Type, value As String, ignoreCase As Boolean) As Integer
		If enumType Is Nothing Then Throw New ArgumentNullException("enumType")
		If Not enumType.IsEnum Then Throw New ArgumentException("Type must be enumeration")
		Dim result As Integer = 0
		If value IsNot Nothing Then
			For Each item As String In value.Split(","c)
				Try
					result = result Or CInt(System.Enum.Parse(enumType, item, ignoreCase))
				Catch ex As Exception
				End Try
			Next
		End If
		Return result
	End Function
	''' <summary>
	''' Checks inherited attributes too; gives False when the attribute is absent.
	''' </summary>
	Public Shared Function HasFlagsAttribute(enumType As Type) As Boolean
		Dim flagsAttribute() As Object = enumType.GetCustomAttributes(GetType(FlagsAttribute), True)
		If flagsAttribute IsNot Nothing AndAlso flagsAttribute.Length > 0 Then Return True
	End Function
	''' <summary>
	''' Sorts the member values and returns the last one, the largest in the enumeration's ordering.
	''' </summary>
	Public Shared Function GetMaxValue(enumType As Type) As Integer
		If enumType Is Nothing Then Throw New ArgumentNullException("enumType")
		If Not enumType.IsEnum Then Throw New ArgumentException("Type must be enumeration")
		Dim values As System.Array = System.Enum.GetValues(enumType)
		System.Array.Sort(values)
		Return values.GetValue(values.GetUpperBound(0))
	End Function
	''' <summary>
	''' TriState.Default leaves value unchanged; True sets the flag and False clears it.
	''' </summary>
	Public Shared Function SetFlagState(Of T)(value As T, flag As T, state As TriState) As T
		If state <> TriState.Default Then Return SetFlagState(value, flag, Convert.ToBoolean(state))
		Return value
	End Function
	''' <summary>
	''' Indeterminate leaves value unchanged; Checked sets the flag and Unchecked clears it.
	''' </summary>
	Public Shared Function SetFlagState(Of T)(value As T, flag As T, state As System.Windows.Forms.CheckState) As T
		If state <> System.Windows.Forms.CheckState.Indeterminate Then Return SetFlagState(value, flag, Convert.ToBoolean(state))
		Return value
	End Function
	''' <summary>
	''' Clears the flag with value And Not flag and sets it with value Or flag, so with value 5 and
	''' flag 4, False gives 1 and True leaves 5; a value already in the requested state is returned
	''' as it is.
	''' </summary>
	Public Shared Function SetFlagState(Of T)(value As T, flag As T, state As Boolean) As T
		If Not GetType(T).IsEnum Then Throw New ArgumentException("Type must be enumeration")
		If value IsNot Nothing Then
			Dim i1 As Integer = CInt(CObj(value))
			Dim i2 As Integer = CInt(CObj(flag))
			If Not state AndAlso (i1 And i2) <> 0 Then
				Return DirectCast(CObj(i1 And Not i2), T)
			ElseIf state AndAlso (i1 And i2) = 0 Then
				Return DirectCast(CObj(i1 Or i2), T)
			Else
				Return value
			End If
		End If
	End Function
	Public Shared Function IsFlagSet(value As Integer, flag As Integer) As Boolean
		Return (value And flag) <> 0
	End Function
	''' <summary>
	''' An empty flag list gives True, and any zero flag gives False.
	''' </summary>
	Public Shared Function AreAllFlagsSet(value As Integer, ParamArray flags() As Integer) As Boolean
		For Each flag As Integer In flags
			If (value And flag) = 0 Then Return False
		Next
		Return True
	End Function
	''' <summary>
	''' An empty flag list gives False.
	''' </summary>
	Public Shared Function AreAnyFlagsSet(value As Integer, ParamArray flags() As Integer) As Boolean
		For Each flag As Integer In flags
			If (value And flag) <> 0 Then Return True
		Next
	End Function
	''' <summary>
	''' True when every bit of value is also in superset, so (7, 5) gives True and (4, 5) gives
	''' False; a value of zero is a subset of anything.
	''' </summary>
	Public Shared Function IsSubset(superset As Integer, value As Integer) As Boolean
		If (superset And value) = value Then Return True
	End Function
	Public Shared Function GetValues(Of T)() As T()
		Return DirectCast(CObj(System.Enum.GetValues(GetType(T))), T())
	End Function
End Class

' Shared helpers that split identifiers into spaced words and acronyms, wrap and trim text, read
' and write key/value, URL-parameter and CSV text, build unused copy and unique names, spell
' numbers as English words or Roman numerals, and substitute, pluralize, merge lists and shorten
' text with an ellipsis. Option Compare Text makes every =, <>, Like and InStr on strings in this
' class ignore case. FindCaseInsensitive, StartsWith, EndsWith, IndexOf and the name parsing in
' GetCopyName depend on that, while .NET methods such as Replace, String.EndsWith and
' List.Contains stay case-sensitive. Most public overloads fill in defaults and forward to one
' full overload, and the name generators test each candidate through FindCaseInsensitive.
Option Compare Text

Imports System.Web

Public Class Strings
#Region " Declarations "

  Public Delegate Function StringConversionDelegate(ByVal o As Object) As String
  ''' <summary>
  ''' Builds a candidate name from a base name and an ordinal; GetCopyName and GetUniqueName call it
  ''' instead of their built-in "Copy (n) of" and "base (n)" patterns when one is given.
  ''' </summary>
  Public Delegate Function OrdinalConvolverDelegate(ByVal [string] As String, ByVal ordinal As Integer) As String
  Public Delegate Function StringValueDelegate() As String

  ''' <summary>
  ''' Public, mutable array with the shape of the lowerCasedWords parameter of
  ''' SeparateWordsByCapitalization; a change to one element is seen by every caller that passes
  ''' this array.
  ''' </summary>
  Public Shared SpecialLowerCasedWords() As String = New String() {"a", "as", "of", "the", "and"}

  ''' <summary>
  ''' Separator between key and value in ParseKeyValuePairs and DecodeUrlParameters; only its first
  ''' occurrence splits a pair, so values may contain it.
  ''' </summary>
  Private Const NAMEVALUE_PAIR As Char = "="c
  ''' <summary>
  ''' One shared generator for GetUniqueId, so successive ids draw from one sequence rather than
  ''' from generators created at nearly the same moment.
  ''' </summary>
  Private Shared sRandom As New Random

#End Region

#Region " Text Formatters "

  Public Shared Function SeparateWordsByCapitalization(ByVal sentence As String) As String
    Return SeparateWordsByCapitalization(sentence, 0)
  End Function
  Public Shared Function SeparateWordsByCapitalization(ByVal sentence As String, ByVal ParamArray lowerCasedWords() As String) As String
    Return SeparateWordsByCapitalization(sentence, 0, lowerCasedWords)
  End Function
  ''' <summary>
  ''' Nothing comes back unchanged, because in VB Nothing &lt;&gt; String.Empty is False; otherwise
  ''' the whole split text, acronym runs included, is lowercased.
  ''' </summary>
  Public Shared Function SeparateWordsByCapitalization(ByVal sentence As String, ByVal lowerCase As Boolean) As String
    Dim separated As String = SeparateWordsByCapitalization(sentence, 0)
    If separated <> String.Empty AndAlso lowerCase = True Then
      Return separated.ToLower
    Else
      Return separated
    End If
  End Function
  ''' <summary>
  ''' Walks the characters once with a prior/current/next window, appending each one and putting a
  ''' space before any character that opens a new word. An upper-case letter opens a word after a
  ''' non-capital, or when it is the last capital of a run followed by a lower-case letter, so
  ''' "HTMLParser" becomes "HTML Parser" and "Item2Count" becomes "Item 2 Count". Returns Nothing
  ''' for a null sentence or a start at or past its end.
  ''' </summary>
  Public Shared Function SeparateWordsByCapitalization(ByVal sentence As String, ByVal start As Integer, ByVal ParamArray lowerCasedWords() As String) As String
    If sentence Is Nothing OrElse start >= sentence.Length Then Return Nothing

    Dim separated As String = Nothing
    Dim chars() As Char = sentence.ToCharArray
    Dim currentChar As Char
    Dim nextChar As Char = chars(start)
    ' Position in separated where the current word begins; FixLowerCaseWords compares the text
    ' from here to the end with the word list before the next word is appended.
    Dim lastIndex As Integer = 0

    ' Runs one step past the last index so the final character also becomes currentChar; in that
    ' step nextChar is the null char, which the explicit nextChar <> Nothing test reads as no
    ' following letter.
    For index As Integer = start + 1 To chars.Length
      Dim priorChar As Char = currentChar
      currentChar = nextChar
      If index < chars.Length Then
        nextChar = chars(index)
      Else
        nextChar = Nothing
      End If

      ' On the first step priorChar still holds the default null char, so the first character is
      ' appended as is and never gets a space before it.
      If separated Is Nothing OrElse priorChar = Nothing Then
        separated &= currentChar

      ElseIf Char.IsUpper(currentChar) AndAlso (Not Char.IsUpper(priorChar) OrElse (nextChar <> Nothing AndAlso Not Char.IsUpper(nextChar))) Then
        ' The previous word is checked only when the next one starts: "TheCatOfTheDay" with the
        ' special words becomes "The Cat of the Day". The last word is never checked, because no
        ' later word start follows it.
        FixLowerCaseWords(separated, lastIndex, lowerCasedWords)
        separated &= " " & currentChar
        lastIndex = separated.Length - 1

      ElseIf Char.IsNumber(currentChar) AndAlso Not Char.IsNumber(priorChar) Then
        ' Only a digit after a non-digit opens a word; the rest of the run falls through to the
        ' plain append, so "Room101" becomes "Room 101".
        FixLowerCaseWords(separated, lastIndex, lowerCasedWords)
        separated &= " " & currentChar
        lastIndex = separated.Length - 1

      ElseIf Char.IsPunctuation(currentChar) Then
        ' A period or comma directly before a digit stays inside the number, so "Version1.5" gives
        ' "Version 1.5"; Continue For skips the word bookkeeping.
        If Char.IsNumber(nextChar) AndAlso (currentChar = "."c OrElse currentChar = ","c) Then
          separated &= currentChar
          Continue For
        End If
        FixLowerCaseWords(separated, lastIndex, lowerCasedWords)
        ' Other punctuation closes the word and is followed by a space, and lastIndex then points
        ' past that space at where the next word will begin.
        separated &= currentChar & " "
        lastIndex = separated.Length

      ElseIf Char.IsSymbol(currentChar) Then
        FixLowerCaseWords(separated, lastIndex, lowerCasedWords)
        ' Unicode symbol characters, such as "+", get a space on each side.
        separated &= " " & currentChar & " "
        lastIndex = separated.Length

      Else
        separated &= currentChar
      End If
    Next

    Return separated
  End Function
  ''' <summary>
  ''' Lowercases only the first character of the word that begins at start, and only when the whole
  ''' rest of text equals a listed word ignoring case. Start 0 is excluded, so the first word keeps
  ''' its capital. The Mid$ assignment replaces one character in place, which is why text is ByRef.
  ''' </summary>
  Private Shared Sub FixLowerCaseWords(ByRef text As String, ByVal start As Integer, ByVal ParamArray lowerCasedWords() As String)
    If lowerCasedWords IsNot Nothing AndAlso start > 0 Then
      Dim isLowerCasedWord As Boolean = Array.Contains(lowerCasedWords, text.Substring(start), StringComparer.CurrentCultureIgnoreCase)
      If isLowerCasedWord Then
        Mid$(text, start + 1, 1) = Mid$(text, start + 1, 1).ToLower
      End If
    End If
  End Sub

  Public Shared Function GetAcronym(ByVal sentence As String) As String
    Return GetAcronym(sentence, 0)
  End Function
  ''' <summary>
  ''' Uses the same walk and word-start rules as SeparateWordsByCapitalization but keeps only the
  ''' first character of each word and of each digit run. "XmlHttpRequest2" gives "XHR2", while
  ''' "HTMLParser" gives "HP", because a run of capitals contributes only its first letter. A start
  ''' at or past the end gives Nothing.
  ''' </summary>
  Public Shared Function GetAcronym(ByVal sentence As String, ByVal start As Integer) As String
    If start >= sentence.Length Then Return Nothing

    Dim acronym As String = Nothing
    Dim chars() As Char = sentence.ToCharArray
    Dim currentChar As Char
    Dim nextChar As Char = chars(start)

    For index As Integer = start + 1 To chars.Length
      Dim priorChar As Char = currentChar
      currentChar = nextChar
      If index < chars.Length Then
        nextChar = chars(index)
      Else
        nextChar = Nothing
      End If

      If acronym Is Nothing OrElse priorChar = Nothing Then
        acronym &= currentChar

      ElseIf Char.IsUpper(currentChar) Then
        If Not Char.IsUpper(priorChar) OrElse (nextChar <> Nothing AndAlso Not Char.IsUpper(nextChar)) Then
          acronym &= currentChar
        Else
          Continue For
        End If

      ElseIf Char.IsNumber(currentChar) AndAlso Not Char.IsNumber(priorChar) Then
        acronym &= currentChar
      End If
    Next

    Return acronym
  End Function

  Public Shared Function Wrap(ByVal text As String, ByVal wrapChar As Char) As String
    Return wrapChar & text & wrapChar
  End Function
  Public Shared Function IsWrapped(ByVal text As String, ByVal wrapChar As Char) As Boolean
    Return (text IsNot Nothing) AndAlso (text.Length >= 2) AndAlso (text.Chars(0) = wrapChar) AndAlso (text.Chars(text.Length - 1) = wrapChar)
  End Function
  ''' <summary>
  ''' Drops the first and last characters without looking at them; TryUnwrap checks them with
  ''' IsWrapped first, and text must be at least two characters long.
  ''' </summary>
  Public Shared Function Unwrap(ByVal text As String, ByVal wrapChar As Char) As String
    Return text.Substring(1, text.Length - 2)
  End Function
  ''' <summary>
  ''' When text is not wrapped, unwrapped is left as it was and the function falls through to its
  ''' default result, False.
  ''' </summary>
  Public Shared Function TryUnwrap(ByVal text As String, ByVal wrapChar As Char, ByRef unwrapped As String) As Boolean
    If IsWrapped(text, wrapChar) Then
      unwrapped = Unwrap(text, wrapChar)
      Return True
    End If
  End Function

  Public Shared Function Wrap(ByVal text As String, ByVal startChar As Char, ByVal endChar As Char) As String
    Return startChar & text & endChar
  End Function
  Public Shared Function IsWrapped(ByVal text As String, ByVal startChar As Char, ByVal endChar As Char) As Boolean
    Return (text IsNot Nothing) AndAlso (text.Length >= 2) AndAlso (text.Chars(0) = startChar) AndAlso (text.Chars(text.Length - 1) = endChar)
  End Function
  Public Shared Function Unwrap(ByVal text As String, ByVal startChar As Char, ByVal endChar As Char) As String
    Return text.Substring(1, text.Length - 2)
  End Function
  Public Shared Function TryUnwrap(ByVal text As String, ByVal startChar As Char, ByVal endChar As Char, ByRef unwrapped As String) As Boolean
    If IsWrapped(text, startChar, endChar) Then
      unwrapped = Unwrap(text, startChar, endChar)
      Return True
    End If
  End Function

  Public Shared Function WrapQuotes(ByVal text As String, Optional ByVal quoteCharacter As Char = ControlChars.Quote) As String
    Return quoteCharacter & text & quoteCharacter
  End Function

#End Region

#Region " Key/Value-pair Join/Parse "

  ''' <summary>
  ''' Writes each entry as key=value, one per line, in the Hashtable's own enumeration order, which
  ''' is unspecified; every key must be a string for the For Each cast. A null or empty table gives
  ''' Nothing.
  ''' </summary>
  Private Function JoinKeyValuePairs(ByVal hashtable As Hashtable) As String
    If hashtable Is Nothing OrElse hashtable.Count <= 0 Then Return Nothing
    Dim url As String = Nothing

    For Each key As String In hashtable.Keys

      Dim parameter As String = String.Format("{0}={1}", key, CStr(hashtable(key)))

      If url IsNot Nothing Then
        url &= ControlChars.Lf & parameter
      Else
        url = parameter
      End If
    Next

    Return url
  End Function
  Public Shared Function ParseKeyValuePairs(ByVal keyValuePairs As String) As Hashtable
    Dim hashtable As New Hashtable
    ParseKeyValuePairs(keyValuePairs, hashtable)
    Return hashtable
  End Function
  ''' <summary>
  ''' Splits on LF and on CR separately, so CRLF line ends leave empty pieces; those are skipped, as
  ''' is any piece with no "=" or with "=" first (an empty key). Later duplicates overwrite earlier
  ''' ones: "a=1", "b=x=y", "a=2" on three lines give a→"2" and b→"x=y".
  ''' </summary>
  Public Shared Sub ParseKeyValuePairs(ByVal keyValuePairs As String, ByVal hashtable As Hashtable)
    If hashtable Is Nothing OrElse keyValuePairs Is Nothing OrElse keyValuePairs.Length <= 0 Then Exit Sub

    For Each pair As String In keyValuePairs.Split(ControlChars.Lf, ControlChars.Cr)
      Dim index As Integer = pair.IndexOf(NAMEVALUE_PAIR)
      If index > 0 Then
        hashtable(pair.Substring(0, index)) = pair.Substring(index + 1)
      End If
    Next
  End Sub

  Public Shared Function JoinNameValuePairs(ByVal nameValueCollection As System.Collections.Specialized.NameValueCollection) As String
    ' Uses NAMEVALUE_PAIR and LF as separators, the same ones ParseNameValuePairs splits on, which
    ' also accepts CR.
    Return Collections.NameValueCollection.Join(nameValueCollection, NAMEVALUE_PAIR, ControlChars.Lf)
  End Function
  Public Shared Function ParseNameValuePairs(ByVal nameValuePairs As String) As Collections.NameValueCollection
    Return New Collections.NameValueCollection(nameValuePairs, "="c, New Char() {ControlChars.Lf, ControlChars.Cr})
  End Function
  Public Shared Sub ParseNameValuePairs(ByVal nameValuePairs As String, ByVal nameValueCollection As System.Collections.Specialized.NameValueCollection)
    If nameValueCollection IsNot Nothing Then
      Collections.NameValueCollection.Parse(nameValueCollection, nameValuePairs, "="c, New Char() {ControlChars.Lf, ControlChars.Cr})
    End If
  End Sub

  ''' <summary>
  ''' Only values are URL-encoded; keys are written as they are, and pairs are joined with "&amp;".
  ''' Item(index) returns all values of a key joined by commas, so a key with values 1 and 2 yields
  ''' one pair whose value is "1,2" encoded. A null or empty collection gives Nothing.
  ''' </summary>
  Public Shared Function EncodeUrlParameters(ByVal nameValueCollection As System.Collections.Specialized.NameValueCollection) As String
    If nameValueCollection IsNot Nothing AndAlso nameValueCollection.Count > 0 Then
      Dim EncodedParameters As String = Nothing

      For index As Integer = 0 To nameValueCollection.Count - 1

        Dim ParameterValue As String = HttpUtility.UrlEncode(nameValueCollection.Item(index))
        Dim Parameter As String = String.Format("{0}={1}", nameValueCollection.Keys.Item(index), ParameterValue)

        If index > 0 Then
          EncodedParameters &= "&" & Parameter
        Else
          EncodedParameters = Parameter
        End If
      Next

      Return EncodedParameters
    End If
  End Function
  Public Shared Function DecodeUrlParameters(ByVal encodedParameters As String) As Collections.NameValueCollection
    Dim NameValueCollection As New Collections.NameValueCollection
    DecodeUrlParameters(encodedParameters, NameValueCollection)
    Return NameValueCollection
  End Function
  ''' <summary>
  ''' A null string also counts as empty under VB string comparison. Each "&amp;"-separated part
  ''' with a non-empty key is added; the key is used as written, while the value is URL-decoded, so
  ''' "+" becomes a space and "%26" becomes "&amp;". Parts without "=" are ignored.
  ''' </summary>
  Public Shared Sub DecodeUrlParameters(ByVal encodedParameters As String, ByVal nameValueCollection As Collections.NameValueCollection)
    If nameValueCollection Is Nothing OrElse encodedParameters = String.Empty Then Exit Sub

    For Each Parameter As String In encodedParameters.Split("&"c)

      Dim index As Integer = Parameter.IndexOf(Strings.NAMEVALUE_PAIR)
      If index > 0 Then

        Dim ParameterValue As String = HttpUtility.UrlDecode(Parameter.Substring(index + 1))
        nameValueCollection.Add(Parameter.Substring(0, index), ParameterValue)

      End If
    Next
  End Sub

#End Region

#Region " Text Trimmers "

  Public Shared Function StartsWith(ByVal word As String, ByVal prefix As String) As Boolean
    Return StartsWith(word, prefix, 0)
  End Function
  ''' <summary>
  ''' The prefix comparison ignores case through Option Compare Text. minimumTrailingLength demands
  ''' that many characters after the prefix: ("Prefix", "pre", 3) is True because 6 &gt;= 3 + 3, and
  ''' with 4 it is False. A null prefix tests only the length, and a null word gives False.
  ''' </summary>
  Public Shared Function StartsWith(ByVal word As String, ByVal prefix As String, ByVal minimumTrailingLength As Integer) As Boolean
    If word Is Nothing Then Return False
    If prefix IsNot Nothing Then
      Return ((word.Length >= (prefix.Length + minimumTrailingLength)) AndAlso (word.Substring(0, prefix.Length) = prefix))
    ElseIf word.Length >= minimumTrailingLength Then
      Return True
    End If
  End Function

  Public Shared Function EndsWith(ByVal word As String, ByVal suffix As String) As Boolean
    Return EndsWith(word, suffix, 0)
  End Function
  ''' <summary>
  ''' Mirror of StartsWith for the end of the word, also ignoring case: ("report.TXT", ".txt", 6) is
  ''' True because 10 &gt;= 4 + 6, and a minimum of 7 gives False.
  ''' </summary>
  Public Shared Function EndsWith(ByVal word As String, ByVal suffix As String, ByVal minimumLeadingLength As Integer) As Boolean
    If word Is Nothing Then Return False
    If suffix IsNot Nothing Then
      Return ((word.Length >= (suffix.Length + minimumLeadingLength)) AndAlso (word.Substring(word.Length - suffix.Length) = suffix))
    ElseIf word.Length >= minimumLeadingLength Then
      Return True
    End If
  End Function

  ''' <summary>
  ''' Drops as many leading characters as prefix has without checking that they match; AutoJoin
  ''' tests with StartsWith first. word must be at least as long as prefix.
  ''' </summary>
  Public Shared Function TrimPrefix(ByVal word As String, ByVal prefix As String) As String
    If word IsNot Nothing AndAlso prefix IsNot Nothing Then
      Return word.Substring(prefix.Length)
    Else
      Return word
    End If
  End Function

  Public Shared Function TrimSuffix(ByVal word As String, ByVal suffix As String) As String
    If word IsNot Nothing AndAlso suffix IsNot Nothing Then
      Return word.Substring(0, word.Length - suffix.Length)
    Else
      Return word
    End If
  End Function

#Region " Trim Segment "

  ''' <summary>
  ''' Keeps what follows the first character of the first match, so ("key=value", "=") gives
  ''' "value". An absent find makes IndexOf return -1, and Substring(0) then returns the whole
  ''' string.
  ''' </summary>
  Public Shared Function TrimToFirst(ByVal search As String, ByVal find As String) As String
    If search IsNot Nothing AndAlso find IsNot Nothing Then
      Return search.Substring(search.IndexOf(find) + 1)
    Else
      Return search
    End If
  End Function

  ''' <summary>
  ''' ("a.b.c", ".") gives "c"; an absent find likewise returns the whole string.
  ''' </summary>
  Public Shared Function TrimToLast(ByVal search As String, ByVal find As String) As String
    If search IsNot Nothing AndAlso find IsNot Nothing Then
      Return search.Substring(search.LastIndexOf(find) + 1)
    Else
      Return search
    End If
  End Function

  ''' <summary>
  ''' Keeps what comes before the first match, so ("a.b.c", ".") gives "a". Because the test is
  ''' index &gt; 0, a match at position 0 is treated like no match and the whole string comes back.
  ''' </summary>
  Public Shared Function TrimFromFirst(ByVal search As String, ByVal find As String) As String
    If search IsNot Nothing AndAlso find IsNot Nothing Then
      Dim index As Integer = search.IndexOf(find)
      If index > 0 Then
        Return search.Substring(0, index)
      Else
        Return search
      End If
    Else
      Return search
    End If
  End Function

  ''' <summary>
  ''' ("a.b.c", ".") gives "a.b", with the same position-0 rule.
  ''' </summary>
  Public Shared Function TrimFromLast(ByVal search As String, ByVal find As String) As String
    If search IsNot Nothing AndAlso find IsNot Nothing Then
      Dim index As Integer = search.LastIndexOf(find)
      If index > 0 Then
        Return search.Substring(0, index)
      Else
        Return search
      End If
    Else
      Return search
    End If
  End Function

#End Region

#End Region

#Region " CSV Handlers "

  Public Shared Function JoinCsvString(ByVal ParamArray values() As String) As String
    Return JoinCsvString(values, ControlChars.Quote)
  End Function
  ''' <summary>
  ''' For each value, a null becomes empty, and a scan that toggles a quote state decides whether a
  ''' comma lies outside quotes. Every quote is then doubled, and the value is wrapped only when
  ''' such a comma was found. So a,b becomes "a,b", and say "hi", ok becomes "say ""hi"", ok". An
  ''' empty values gives Nothing.
  ''' </summary>
  Public Shared Function JoinCsvString(ByVal values As IEnumerable, Optional ByVal quoteCharacter As Char = ControlChars.Quote) As String
    Dim joined As String = Nothing
    Dim first As Boolean = True
    For Each value As String In values
      If value Is Nothing Then value = String.Empty

      Dim containsDelim As Boolean = False
      Dim containsQuote As Boolean = False
      For index As Integer = 0 To value.Length - 1
        Dim ch As Char = value(index)
        If ch = quoteCharacter Then
          containsQuote = Not containsQuote
        ElseIf Not containsQuote AndAlso ch = ","c Then
          containsDelim = True
          Exit For
        End If
      Next

      value = value.Replace(quoteCharacter, quoteCharacter & quoteCharacter)

      If containsDelim Then
        value = quoteCharacter & value & quoteCharacter
      End If

      If first Then
        joined = value
      Else
        joined &= "," & value
      End If

      first = False
    Next

    Return joined
  End Function

  ''' <summary>
  ''' Makes a single pass into one char buffer as long as text, since no value can be longer than
  ''' the input. Index text.Length reads as the null char, which flushes the last value. Unquoted
  ''' commas, CR and LF each end a value, and all values land in one flat array: a,"b,c" parses to a
  ''' and b,c. Null or empty text gives Nothing.
  ''' </summary>
  Public Shared Function ParseCsvString(ByVal text As String, Optional ByVal quoteCharacter As Char = ControlChars.Quote) As String()
    If text Is Nothing OrElse text.Length = 0 Then Return Nothing
    Dim values() As String
    Dim valuesCount As Integer
    Dim buffer(text.Length - 1) As Char
    Dim bufferCount As Integer
    ' Index at which a quote counts as the second half of a doubled quote; -1 means none is
    ' expected, and every ordinary character resets it to -1.
    Dim bufferCurrentIndex As Integer = -1
    Dim bufferContainsQuotes As Boolean

    For index As Integer = 0 To text.Length
      Dim currentCharacter As Char

      If index < text.Length Then
        currentCharacter = text.Chars(index)
      Else
        currentCharacter = ControlChars.NullChar
      End If

      Select Case currentCharacter
        ' These are 'outie' record delimiators.
        Case ControlChars.NullChar, ControlChars.Lf, ControlChars.Cr
          ' Do nothing

          ' If we are not in a quote sequence, these are 'outie' delimiters.
        Case Else
          If Not bufferContainsQuotes AndAlso currentCharacter = ","c Then
            ' Do nothing

          Else
            ' If we made it this far this is just a regular text character.  We
            ' know it's a string character because: the character is not one of
            ' the 'outie' delimiters and it is not one of the flag bits and we
            ' are not in an escape sequence of any type.
            If currentCharacter = quoteCharacter Then
              ' This character is a quote.  If it was the previous
              ' character then this is an escaped quote.
              If index = bufferCurrentIndex Then
                buffer(bufferCount) = currentCharacter
                bufferCount += 1

                ' Otherwise, this was an open or close quote.  In either case,
                ' flag the buffer as containing quotes and advance the escaped
                ' tag if this is an open tag.
              ElseIf index > bufferCurrentIndex Then
                bufferCurrentIndex = index + Math.IIf(bufferContainsQuotes, 1, 2)
              End If
              bufferContainsQuotes = Not bufferContainsQuotes

            Else
              ' This is just a regular character.  Append it to the buffer and
              ' make sure the next quote won't jump out early.
              buffer(bufferCount) = currentCharacter
              bufferCount += 1
              bufferCurrentIndex = -1
            End If

            ' Bypass the next block and jump to the next iteration in the loop.
            Continue For
          End If
      End Select

      ' This code block adds the current value from the buffer to the
      ' collection.
      ReDim Preserve values(valuesCount)
      ' Flushes the buffer as the next value and resets the quote state for the following one;
      ' ReDim Preserve grows the array by one element each time.
      values(valuesCount) = New String(buffer, 0, bufferCount)
      valuesCount += 1
      bufferCount = 0
      bufferContainsQuotes = False
      bufferCurrentIndex = -1
    Next

    Return values
  End Function

#End Region

#Region " Name Generator "

  Public Shared Function GetCopyName(ByVal name As String, ByVal nameList As System.Collections.Specialized.StringCollection) As String
    Return GetCopyName(name, nameList, Nothing)
  End Function
  Public Shared Function GetCopyName(ByVal name As String, ByVal names() As String) As String
    Return GetCopyName(name, names, Nothing)
  End Function
  Public Shared Function GetCopyName(ByVal name As String, ByVal nameList As System.Collections.Specialized.StringCollection, ByVal ordinalConvolver As Strings.OrdinalConvolverDelegate) As String
    Dim names(nameList.Count - 1) As String
    nameList.CopyTo(names, 0)
    Return GetCopyName(name, names, ordinalConvolver)
  End Function
  ''' <summary>
  ''' Reads the ordinal from an existing copy name so the sequence continues: "Copy of X" resumes at
  ''' 2 and "Copy (3) of X" at 4, both with base X, while any other name is first tried as it is.
  ''' Candidates then run base, "Copy of base", "Copy (2) of base" and on, or come from
  ''' ordinalConvolver, and the first one not in names (ignoring case) is returned.
  ''' </summary>
  Public Shared Function GetCopyName(ByVal name As String, ByVal names() As String, ByVal ordinalConvolver As Strings.OrdinalConvolverDelegate) As String
    Dim Ordinal As Integer
    Dim BaseName As String
    If name Like "Copy of *" Then
      Ordinal = 2
      BaseName = Mid$(name, 9)
    ElseIf name Like "Copy (*) of *" Then
      ' For "Copy (3) of X", InStr finds ") of " at 8, Mid$(name, 7, 1) is "3", and BaseName
      ' starts at 8 + 5 = 13, giving "X".
      Dim iStart As Integer = InStr(7, name, ") of ")
      Ordinal = CInt(Val(Mid$(name, 7, iStart - 7))) + 1
      BaseName = Mid$(name, iStart + 5)
    Else
      Ordinal = 0
      BaseName = name
    End If

    ' Caps the attempts at names.Length + 2; with distinct candidates, names.Length + 1 of them
    ' cannot all be taken. If every attempt is found, no result is assigned and the function
    ' returns Nothing.
    Dim fallback As Long = names.Length + 2
    Dim copy As String
    Dim found As Long
    Do
      If Ordinal = 0 Then
        copy = BaseName
      ElseIf ordinalConvolver Is Nothing Then
        If Ordinal = 1 Then
          copy = "Copy of " & BaseName
        Else
          copy = "Copy" & " (" & Ordinal.ToString & ") of " & BaseName
        End If
      Else
        copy = ordinalConvolver(BaseName, Ordinal)
      End If
      Ordinal += 1
      fallback -= 1
      found = Strings.FindCaseInsensitive(names, copy)
    Loop While found >= 0 AndAlso fallback > 0
    If found < 0 Then Return copy
  End Function

  Public Shared Function GetUniqueName(ByVal baseName As String, ByVal nameList As System.Collections.Specialized.StringCollection) As String
    Return GetUniqueName(baseName, nameList, Nothing)
  End Function
  Public Shared Function GetUniqueName(ByVal baseName As String, ByVal names() As String) As String
    Return GetUniqueName(baseName, names, Nothing)
  End Function
  Public Shared Function GetUniqueName(ByVal baseName As String, ByVal nameList As System.Collections.Specialized.StringCollection, ByVal ordinalConvolver As Strings.OrdinalConvolverDelegate) As String
    Dim names(nameList.Count - 1) As String
    nameList.CopyTo(names, 0)
    Return GetUniqueName(baseName, names, ordinalConvolver)
  End Function
  ''' <summary>
  ''' Candidates are baseName, "baseName (2)", "baseName (3)" and on, and a convolver receives
  ''' ordinals 1, 2, 3. Given Item and item (2), both Item and Item (2) match ignoring case, so
  ''' "Item (3)" is returned. The same names.Length + 2 cap applies, ending with Nothing when it
  ''' runs out.
  ''' </summary>
  Public Shared Function GetUniqueName(ByVal baseName As String, ByVal names() As String, ByVal ordinalConvolver As Strings.OrdinalConvolverDelegate) As String
    Dim Ordinal As Integer = 0
    Dim fallback As Long = names.Length + 2
    Dim candidate As String
    Dim actual As Long
    Do
      If ordinalConvolver Is Nothing Then
        If Ordinal = 0 Then
          candidate = baseName
        Else
          candidate = baseName & " (" & (Ordinal + 1).ToString & ")"
        End If
      Else
        candidate = ordinalConvolver(baseName, Ordinal + 1)
      End If
      Ordinal += 1
      fallback -= 1
      actual = Strings.FindCaseInsensitive(names, candidate)
    Loop While actual >= 0 AndAlso fallback > 0
    If actual < 0 Then Return candidate
  End Function

#End Region

#Region " List Utilities "

  ''' <summary>
  ''' Returns the position of the first item equal to value under Option Compare Text, comparing
  ''' strings directly and other items through ToString; null items are skipped but still counted.
  ''' VB treats Nothing and "" as equal here, so a null value matches an empty-string item.
  ''' </summary>
  Public Shared Function FindCaseInsensitive(ByVal list As IEnumerable, ByVal value As String) As Integer
    Dim index As Integer
    For Each item As Object In list
      If TypeOf item Is String AndAlso CStr(item) = value Then Return index
      If item IsNot Nothing AndAlso item.ToString = value Then Return index
      index += 1
    Next
    Return -1
  End Function

#End Region

#Region " Inline Control Flow "

  ''' <summary>
  ''' Unqualified IIf calls inside this class resolve to these string overloads; with no false part,
  ''' a false condition returns Nothing.
  ''' </summary>
  Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As String) As String
    If expression Then Return truePart
  End Function
  Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As String, ByVal falsePart As String) As String
    If expression Then Return truePart Else Return falsePart
  End Function
  ''' <summary>
  ''' A null array or an index outside it gives Nothing; GetEnglishNumber indexes its word stems
  ''' through this.
  ''' </summary>
  Public Shared Function InlineSelect(ByVal index As Integer, ByVal ParamArray strings() As String) As String
    If strings IsNot Nothing AndAlso 0 <= index AndAlso index < strings.Length Then Return strings(index)
  End Function
  Public Shared Function AutoSelect(ByVal primaryString As String) As String
    ' Nothing and "" both count as empty in VB's <> comparison, so either one gives Nothing.
    Return IIf(primaryString <> String.Empty, primaryString)
  End Function
  Public Shared Function AutoSelect(ByVal primaryString As String, ByVal alternateString As String) As String
    Return IIf(primaryString <> String.Empty, primaryString, alternateString)
  End Function
  Public Shared Function AutoSelect(ByVal primaryString As String, ByVal ParamArray alternateStrings() As String) As String
    If primaryString <> String.Empty Then Return primaryString
    For Each alternateString As String In alternateStrings
      If alternateString <> String.Empty Then Return alternateString
    Next
  End Function

#End Region

#Region " Language Formatters "

  Public Shared Function GetEnglishList(ByVal items() As String) As String
    Return GetEnglishList(Nothing, False, items)
  End Function
  Public Shared Function GetEnglishList(ByVal preamble As String, ByVal ParamArray items() As String) As String
    Return GetEnglishList(preamble, False, items)
  End Function
  Public Shared Function GetEnglishList(ByVal [or] As Boolean, ByVal ParamArray items() As String) As String
    Return GetEnglishList(Nothing, [or], items)
  End Function
  ''' <summary>
  ''' Joins all but the last item with ", " and attaches the last with " and " or " or ", with no
  ''' comma before it. So red, green, blue gives "red, green and blue", and preamble "Colours:"
  ''' gives "Colours: red, green and blue". A single item comes back alone, and null or empty items
  ''' give Nothing.
  ''' </summary>
  Public Shared Function GetEnglishList(ByVal preamble As String, ByVal [or] As Boolean, ByVal ParamArray items() As String) As String
    If items IsNot Nothing AndAlso items.Length > 0 Then
      Dim list As New List(Of String)(items)
      Dim last As String = list.Item(list.Count - 1)
      list.RemoveAt(list.Count - 1)
      If list.Count > 0 Then
        last = String.Join(", ", list) & IIf([or], " or ", " and ") & last
      End If
      If last <> String.Empty AndAlso preamble <> String.Empty Then
        last = preamble & " " & last
      End If
      Return last
    End If
  End Function

  Public Shared Function GetEnglishNumber(ByVal number As Integer, ByVal ordinalNotation As Boolean) As String
    Return GetEnglishNumber(number, ordinalNotation, True, False)
  End Function
  ''' <summary>
  ''' Builds capitalized words recursively, largest part first. allowZero is True only in the public
  ''' call, so a zero remainder such as the units of 30 adds nothing, and leadingIndent gives each
  ''' nested part one leading space. For 1234, the split at 1000 gives "One Thousand" plus " Two
  ''' Hundred Thirty Four".
  ''' </summary>
  Private Shared Function GetEnglishNumber(ByVal number As Integer, ByVal ordinalNotation As Boolean, ByVal allowZero As Boolean, ByVal leadingIndent As Boolean) As String

    Select Case number

      ' Negative numbers.
      Case Is < 0
        ' -5 gives "negative" plus " Five", that is "negative Five", with the sign word left
        ' lowercase.
        GetEnglishNumber = "negative" & GetEnglishNumber(System.Math.Abs(number), ordinalNotation, False, True)

        ' Zero.
      Case 0
        GetEnglishNumber = IIf(allowZero, IIf(ordinalNotation, "zeroth", "zero"), Nothing)

        ' 1 to 12.
      Case 1 : GetEnglishNumber = IIf(ordinalNotation, "First", "One")
      Case 2 : GetEnglishNumber = IIf(ordinalNotation, "Second", "Two")
      Case 3 : GetEnglishNumber = IIf(ordinalNotation, "Third", "Three")
      Case 4 : GetEnglishNumber = IIf(ordinalNotation, "Fourth", "Four")
      Case 5 : GetEnglishNumber = IIf(ordinalNotation, "Fifth", "Five")
      Case 6 : GetEnglishNumber = IIf(ordinalNotation, "Sixth", "Six")
      Case 7 : GetEnglishNumber = IIf(ordinalNotation, "Seventh", "Seven")
      Case 8 : GetEnglishNumber = IIf(ordinalNotation, "Eighth", "Eight")
      Case 9 : GetEnglishNumber = IIf(ordinalNotation, "Ninth", "Nine")
      Case 10 : GetEnglishNumber = IIf(ordinalNotation, "Tenth", "Ten")
      Case 11 : GetEnglishNumber = IIf(ordinalNotation, "Eleventh", "Eleven")
      Case 12 : GetEnglishNumber = IIf(ordinalNotation, "Twelfth", "Twelve")

        ' 13 to 19.
      Case Is < 20 :
        ' For 13 to 19, number Mod 10 - 3 picks the stem: 13 gives 0 ("Thir") and 18 gives 5
        ' ("Eigh"), followed by "teen" or "teenth".
        GetEnglishNumber = InlineSelect(number Mod 10 - 3, "Thir", "Four", "Fif", "Six", "Seven", "Eigh", "Nine") & IIf(ordinalNotation, "teenth", "teen")

        ' 20 to 99.
      Case Is < 100 :
        ' 21 in ordinal form gives "Twen" + "ty" + " First" = "Twenty First"; 30 has no units, so
        ' it gives "Thirty", or "Thirtieth" in ordinal form.
        Dim decades As Integer = number \ 10
        Dim decade As String = InlineSelect(decades - 2, "Twen", "Thir", "For", "Fif", "Six", "Seven", "Eigh", "Nine")
        Dim units As String = GetEnglishNumber(number - (decades * 10), ordinalNotation, False, True)
        If units IsNot Nothing AndAlso units.Length > 0 Then
          GetEnglishNumber = decade & "ty" & units
        Else
          GetEnglishNumber = decade & IIf(ordinalNotation, "tieth", "ty")
        End If

        ' Anything else from 100 and up
      Case Else
        ' depth is the power of ten where the number is split: hundreds below 1000, thousands
        ' below a million, millions below a billion, billions above. The large part is always
        ' spelled as a cardinal, and only the remainder carries the ordinal flag.
        Dim depth As Integer
        Select Case number
          Case Is < 1000 : depth = 2
          Case Is < 1000000 : depth = 3
          Case Is < 1000000000 : depth = 6
          Case Else : depth = 9
        End Select
        Dim place As Integer = 10 ^ depth
        Dim large As Integer = number \ place
        Dim small As Integer = number - (large * place)
        Dim base As String = GetEnglishNumber(large, False, False, False) & InlineSelect(depth - 2, " Hundred", " Thousand", "", "", " Million", "", "", " Billion")
        ' An ordinal with a zero remainder just gets "th": 1000 gives "One Thousandth" and 200
        ' gives "Two Hundredth".
        If ordinalNotation AndAlso small = 0 Then
          GetEnglishNumber = base & "th"
        Else
          GetEnglishNumber = base & GetEnglishNumber(small, ordinalNotation, False, True)
        End If
    End Select

    ' Adds the single leading space for nested parts unless the text already starts with one.
    If leadingIndent AndAlso Not String.IsNullOrEmpty(GetEnglishNumber) AndAlso AscW(Left(GetEnglishNumber, 1)) <> 32 Then GetEnglishNumber = " " & GetEnglishNumber
  End Function

  ''' <summary>
  ''' Writes one group per decimal digit, largest place first, using subtractive forms: 1994 gives
  ''' "M", "CM", "XC", "IV", that is "MCMXCIV". Places above the thousands use the lowercase
  ''' letters. Zero gives Nothing, and negatives give "underflow".
  ''' </summary>
  Public Shared Function GetRomanNumerals(ByVal number As Integer) As String
    If number < 0 Then
      Return "underflow"

    ElseIf number > 0 Then

      Dim placeMarkers() As Char = New Char() {"I"c, "X"c, "C"c, "M"c, "x"c, "c"c, "m"c}
      Dim offsetMarkers() As Char = New Char() {"V"c, "L"c, "D"c, "v"c, "l"c, "d"c}

      ' This place is the leading digit's decimal place: for 9 the loop starts at place 0 and
      ' yields "IX".
      For place As Integer = CInt(Fix(System.Math.Log10(CDbl(number)))) To 0 Step -1

        Dim basePower10 As Integer = 10 ^ place

        Dim factor As Integer = number \ basePower10

        ' Caps the input at 3,999,999: place 7 and above have no five-marker, and at place 6 only
        ' digits up to 3 can be written without one.
        If offsetMarkers.Length < place Or (place = offsetMarkers.Length AndAlso factor > 3) Then
          Return "overflow"
        End If

        Select Case factor
          Case Is <= 3 : GetRomanNumerals &= New String(placeMarkers(place), factor)
          ' Factor 4 puts one place marker before the five-marker and factor 5 puts none, so at
          ' place 1 they give "XL" and "L".
          Case Is <= 5 : GetRomanNumerals &= New String(placeMarkers(place), 5 - factor) & offsetMarkers(place)
          Case Is <= 8 : GetRomanNumerals &= offsetMarkers(place) & New String(placeMarkers(place), factor - 5)
          Case Else : GetRomanNumerals &= placeMarkers(place) & placeMarkers(place + 1)
        End Select

        ' Removes the digit just written, so the next lower place sees only the remainder.
        number -= factor * basePower10
      Next

    End If
  End Function

#End Region

#Region " String Substitution "

  Public Shared Function Substitute(ByVal text As String, ByVal map As System.Collections.Specialized.NameValueCollection) As String
    Return Substitute(text, map, False)
  End Function
  ''' <summary>
  ''' Applies each key-to-value replacement in collection order, each one on the result of the one
  ''' before, so with a→b then b→c the text "a" ends as "c". reverse swaps each pair's roles but
  ''' keeps the order. String.Replace is case-sensitive, regardless of Option Compare Text.
  ''' </summary>
  Public Shared Function Substitute(ByVal text As String, ByVal map As System.Collections.Specialized.NameValueCollection, ByVal reverse As Boolean) As String
    If text IsNot Nothing AndAlso map IsNot Nothing Then
      For i As Integer = 0 To map.Count - 1
        Dim key As String = map.GetKey(i)
        Dim value As String = map(i)
        If Not reverse Then
          text = text.Replace(key, value)
        Else
          text = text.Replace(value, key)
        End If
      Next
      Return text
    Else
      Return text
    End If
  End Function

  ''' <summary>
  ''' Removes every occurrence of each character, case-sensitively; a null text or a null chars
  ''' array returns text unchanged.
  ''' </summary>
  Public Shared Function Strip(ByVal text As String, ByVal ParamArray chars() As Char) As String
    If text IsNot Nothing AndAlso chars IsNot Nothing Then
      For i As Integer = 0 To chars.Length - 1
        text = text.Replace(chars(i), "")
      Next
      Return text
    Else
      Return text
    End If
  End Function

  Public Shared Function Strip(ByVal text As String, ByVal ParamArray substrings() As String) As String
    If text IsNot Nothing AndAlso substrings IsNot Nothing Then
      For i As Integer = 0 To substrings.Length - 1
        text = text.Replace(substrings(i), "")
      Next
      Return text
    Else
      Return text
    End If
  End Function

#End Region

#Region " String Joins and Splits "

  ''' <summary>
  ''' Trims spaces from each value, drops one leading and one trailing delimiter (matched ignoring
  ''' case), skips values that end up empty and joins the rest: ("/", "a/", "/b", " ", "c") gives
  ''' "a/b/c". A null value counts as empty, and an empty delimiter simply concatenates the
  ''' non-empty values.
  ''' </summary>
  Public Shared Function AutoJoin(ByVal delimiter As String, ByVal ParamArray values() As String) As String
    Dim joined As String = String.Empty
    For Each value As String In values
      value = Trim(value)
      If delimiter <> String.Empty Then
        If StartsWith(value, delimiter) Then value = TrimPrefix(value, delimiter)
        If EndsWith(value, delimiter) Then value = TrimSuffix(value, delimiter)
      End If
      If value <> String.Empty Then
        If joined <> String.Empty Then
          joined &= delimiter & value
        Else
          joined &= value
        End If
      End If
    Next
    Return joined
  End Function

#End Region

#Region " Pluralization "

  Public Shared Function AutoPlural(ByVal item As String, ByVal count As Integer) As String
    Return AutoPlural(item, count, False)
  End Function
  ''' <summary>
  ''' Every count but 1, zero and negatives included, takes the plural. A trailing lowercase "y",
  ''' checked case-sensitively, becomes "ies", so ("Entry", 3, True) gives "3 Entries". count is
  ''' always passed as argument 0 but appears only when the format holds "{0} ".
  ''' </summary>
  Public Shared Function AutoPlural(ByVal item As String, ByVal count As Integer, ByVal showCount As Boolean) As String
    Dim showCountFormat As String = IIf(showCount, "{0} ", String.Empty)

    If count = 1 Then
      Return String.Format(showCountFormat & "{1}", count, item)
    Else
      If Not item.EndsWith("y") Then
        Return String.Format(showCountFormat & "{1}s", count, item)
      Else
        Return String.Format(showCountFormat & "{1}ies", count, item.Substring(0, item.Length - 1))
      End If
    End If
  End Function

  ''' <summary>
  ''' Always puts the count first: ("child", "children", 2) gives "2 children".
  ''' </summary>
  Public Shared Function AutoPlural(ByVal singular As String, ByVal plural As String, ByVal count As Integer) As String
    Return String.Format("{0} {1}", count, IIf(count = 1, singular, plural))
  End Function

#End Region

#Region " Unique Identifier Generation "

  ''' <summary>
  ''' Masking the ticks with &amp;H7FFFFFFF keeps the value in non-negative Integer range, so CInt
  ''' cannot overflow; the random part is added beside the clock value.
  ''' </summary>
  Public Shared Function GetUniqueId() As String
    Return Aceit.Util.Convert.ToHexQuartets(CInt(DateTime.Now.Ticks And &H7FFFFFFF), sRandom.Next)
  End Function

#End Region

#Region " List Merges "

  ''' <summary>
  ''' The first non-null list is copied as the starting result, and later null lists are skipped. A
  ''' union adds values not already present (ignoring case); an intersection keeps only entries also
  ''' found in each later list, with the first list's casing. {A,B,C} and {b,c,d} give {A,B,C,d} or
  ''' {B,C}. If every list is null, the result is Nothing.
  ''' </summary>
  Public Shared Function MergeLists(ByVal intersect As Boolean, ByVal ParamArray lists() As List(Of String)) As List(Of String)
    For Each list As List(Of String) In lists
      If list IsNot Nothing Then
        If MergeLists Is Nothing Then
          MergeLists = New List(Of String)(list)

        ElseIf Not intersect Then
          For Each value As String In list
            If Strings.FindCaseInsensitive(MergeLists, value) < 0 Then MergeLists.Add(value)
          Next

        ElseIf MergeLists.Count > 0 Then
          Dim matched As Boolean = False
          Dim matches(MergeLists.Count - 1) As Boolean
          System.Array.Clear(matches, 0, MergeLists.Count - 1)

          For Each value As String In list
            ' FindCaseInsensitive stops at its first hit, so only the first of equal entries is
            ' marked and later duplicates are removed.
            Dim index As Integer = Strings.FindCaseInsensitive(MergeLists, value)
            If index >= 0 Then
              matches(index) = True
              matched = True
            End If
          Next

          If matched Then
            ' Removing from the end keeps each index in matches aligned with the entries not yet
            ' visited.
            For iMerge As Integer = MergeLists.Count - 1 To 0 Step -1
              If Not matches(iMerge) Then MergeLists.RemoveAt(iMerge)
            Next
          Else
            MergeLists.Clear()
          End If
        End If
      End If
    Next
  End Function

#End Region

#Region " Boolean Polls "

  ''' <summary>
  ''' Tests whether text equals one of strings, ignoring case, not whether text contains one of
  ''' them.
  ''' </summary>
  Public Shared Function Contains(ByVal text As String, ByVal ParamArray strings() As String) As Boolean
    Return (IndexOf(text, strings) >= 0)
  End Function
  Public Shared Function Contains(ByVal text As String, ByVal ParamArray chars() As Char) As Boolean
    Return (Strings.IndexOf(text, chars) >= 0)
  End Function

  Public Shared Function IndexOf(ByVal text As String, ByVal ParamArray strings() As String) As Integer
    If strings IsNot Nothing AndAlso strings.Length > 0 Then
      For i As Integer = 0 To strings.Length - 1
        If strings(i) = text Then Return i
      Next
    End If
    Return -1
  End Function
  ''' <summary>
  ''' Returns the position in Chars of the first character that occurs in text, or -1; text must not
  ''' be null.
  ''' </summary>
  Public Shared Function IndexOf(ByVal text As String, ByVal ParamArray Chars() As Char) As Integer
    If Chars IsNot Nothing AndAlso Chars.Length > 0 Then
      For i As Integer = 0 To Chars.Length - 1
        If text.Contains(Chars(i)) Then Return i
      Next
    End If
    Return -1
  End Function

  ''' <summary>
  ''' Adds or removes item so its presence matches value, returning True only when the list changed.
  ''' List.Contains and Remove compare case-sensitively, unlike FindCaseInsensitive.
  ''' </summary>
  Public Shared Function UpdateList(ByVal list As List(Of String), ByVal item As String, ByVal value As Boolean) As Boolean
    If list IsNot Nothing AndAlso list.Contains(item) <> value Then
      If value Then
        list.Add(item)
      Else
        list.Remove(item)
      End If
      Return True
    End If
  End Function

#End Region

#Region " Ellipses "

  Public Shared Function ShortenWithEllipsis(ByVal text As String, ByVal length As Integer) As String
    Return ShortenWithEllipsis(text, length, 2 / 3)
  End Function
  ''' <summary>
  ''' position is the share of the kept length placed before the ellipsis, which counts as one
  ''' character. Cutting 20 characters to 10 at 2/3 gives a preLength of CInt(6.67) = 7 and a
  ''' preText 8 long, so 2 characters come from the end, 10 in all. Lengths 1 to 3 are
  ''' special-cased, with a position above 0.5 favouring the start, and null text gives an empty
  ''' string.
  ''' </summary>
  Public Shared Function ShortenWithEllipsis(ByVal text As String, ByVal length As Integer, ByVal position As Double) As String
    If text IsNot Nothing Then

      If text.Length <= length Then
        Return text
      ElseIf length = 0 Then
        Return String.Empty
      ElseIf length = 1 Then
        Return text.Substring(If(position > 0.5, 0, text.Length - 1), 1)

      ElseIf length = 2 Then
        If position > 0.5 Then
          Return text.Substring(0, 1) & "…"
        Else
          Return "…" & text.Substring(text.Length - 1, 1)
        End If

      ElseIf length = 3 Then
        Return text.Substring(0, 1) & "…" & text.Substring(text.Length - 1, 1)

      Else
        Dim preLength As Integer = System.Math.Min(CInt(length * position), text.Length - 1)
        Dim preText As String = text.Substring(0, preLength) & "…"
        Dim postLength As Integer = length - preText.Length
        Return preText & text.Substring(text.Length - postLength, postLength)
      End If

    Else
      Return String.Empty
    End If
  End Function

#End Region

End Class

Imports System.Xml

Namespace Xml

    ''' <summary>
    ''' Represents an XML element within an XML database storage file
    ''' </summary>
    ''' <remarks>
    ''' An XML element can be represented in a variety of ways in this class.  Mostly, it will be done in a forward-only
    ''' stream-based manner, so most elements consist of attributes and one of either text data or child elements.
    ''' Since the data is written to the file as it is requested though, one big disadvantage is that the XML is created
    ''' from the top of the hierarchy down.  This tends to drive some versions of the aceIT code into different
    ''' styles of writing (e.g., getting the next node in the XML at the beginning of the block rather than the end).
    ''' However, adding a buffered (i.e., memory based) version of the XML can add a lot of increased flexibility and
    ''' it actually reduces the complexity of the code in other places.  Both a buffered database and non-buffered are
    ''' available.  Also, on a forward-only element basis, a mix of stream and memory XML data can be created.</remarks>
    Public Class XmlDatabaseElement
        Implements System.Collections.IEnumerable

        ''' <summary>
        ''' Element name; taken from the reader in read mode, set by BeginChild, WriteChild or Open
        ''' in write mode, and left Nothing by AddChild until Open.
        ''' </summary>
        Private mName As String
        Private mDatabase As XmlDatabase
        Private mParentElement As XmlDatabaseElement
        ''' <summary>
        ''' True until the first child is read or started; a streamed element can only be enumerated
        ''' while this is still True.
        ''' </summary>
        Private mIsAtStart As Boolean = True
        ''' <summary>
        ''' Set once the end tag has been consumed or written, after which ReadToEnd does nothing.
        ''' </summary>
        Private mIsAtEnd As Boolean = False
        Private mIsBuffered As Boolean
        ''' <summary>
        ''' Attribute values keyed by name. Keys match case-sensitively, and Commit writes them in
        ''' Hashtable order, not in the order they were set.
        ''' </summary>
        Private mAttributes As New System.Collections.Hashtable
        ''' <summary>
        ''' Child elements, kept only for buffered elements so they can be replayed by the
        ''' enumerator or written by Commit.
        ''' </summary>
        Private mElements As ArrayList = New System.Collections.ArrayList

        ''' <summary>
        ''' Text content. Once set, even to an empty string, Commit writes it instead of any
        ''' buffered children.
        ''' </summary>
        Private mText As String

        ''' <summary>
        ''' Creates the XML database element pointing to the specified element in the database
        ''' </summary>
        ''' <param name="database">database of interest</param>
        ''' <remarks>
        ''' The new element becomes the active element in the database.  The state of being the active
        ''' database element cannot be relinquished until the element has been entered (in read mode)
        ''' or finished (in write mode, by saving or erasing the data)</remarks>
        ''' <exception cref="ArgumentNullException">
        ''' The <paramref name="database">databae</paramref> cannot be null (<c>Nothing</c> in Visual Basic)</exception>
        Friend Sub New(ByVal database As XmlDatabase, ByVal parent As XmlDatabaseElement, ByVal isBuffered As Boolean)
            MyBase.New()

            If (database Is Nothing) Then Throw New System.ArgumentNullException()

            mDatabase = database
            mIsBuffered = isBuffered

            ' A streamed element must be created while its parent is the active element, so its
            ' output nests under that parent; a buffered one may be created at any time.
            If (mIsBuffered Or (parent Is mDatabase.ActiveElement)) Then
                mParentElement = parent
            Else
                Throw New ArgumentException("invalid parent")
            End If

            Select Case mDatabase.Mode
                Case XmlDatabase.ModeEnum.Read
                    '
                    ' In read mode, open the stream, map the attributes and nodes to the database
                    '
                    Dim reader As XmlReader = mDatabase.Reader
                    ' The reader must already sit on this element's start tag; the name is taken
                    ' from that position.
                    mName = reader.Name

                    ' Entering first makes this the active element, so its own ReadNextChild and
                    ' ReadToEnd pass the active check.
                    mDatabase.EnterElement(Me)

                    Do While (reader.MoveToNextAttribute)
                        mAttributes.Add(reader.Name, reader.Value)
                    Loop
                    ' Moves back from the last attribute to the element node, where IsEmptyElement
                    ' is meaningful.
                    reader.MoveToElement()

                    ' A self-closing element such as <Item a="1"/> produces no EndElement node, so
                    ' it must be left here or the database would stay inside it.
                    If (reader.IsEmptyElement) Then
                        mDatabase.LeaveElement()
                        mIsAtEnd = True
                    End If

                Case XmlDatabase.ModeEnum.Write
                    '
                    ' In write mode, just make a shell that will be filled later
                    '
                Case Else
                    Throw New System.ArgumentException("Invalid database mode")
            End Select
        End Sub

        ''' <summary>
        ''' Returns the name of the element in the database, only valid in read mode, otherwise
        ''' it should be set before using the setter
        ''' </summary>
        ''' <value>name of the element</value>
        ''' <remarks>Exceptions will likely occur if the name does not conform to XML naming rules
        ''' (e.g., no spaces)</remarks>
        Public ReadOnly Property Name() As String
            Get
                Return mName
            End Get
        End Property

        Public Property IsBuffered() As Boolean
            Get
                Return (mIsBuffered)
            End Get
            Set(ByVal value As Boolean)
                ' One-way switch: a streamed element can become buffered, for example inside
                ' SaveData during WriteChild, but never back.
                If (Not mIsBuffered) Then
                    If (value) Then
                        mIsBuffered = True
                    End If
                End If
            End Set
        End Property

        Public ReadOnly Property Text() As String
            Get
                Return (mText)
            End Get
        End Property

        ''' <summary>
        ''' Returns a list of all attributes available in the element
        ''' </summary>
        ''' <value>provides an list of static attribute names</value>
        ''' <remarks>Avoids the enumerator pattern, doesn't work as well with some custom data
        ''' structures</remarks>
        Public ReadOnly Property Attributes() As String()
            Get
                Dim attributeNames As String()

                ' Returns an empty array rather than Nothing when there are no attributes, so
                ' callers can loop without a null check.
                If (mAttributes.Keys.Count > 0) Then
                    attributeNames = mAttributes.Keys.OfType(Of System.String)().ToArray()
                Else
                    attributeNames = New String() {}
                End If

                Return (attributeNames)
            End Get
        End Property

        ''' <summary>
        ''' Returns a collection of the names and values associated with the attributes of the element in the database
        ''' </summary>
        ''' <returns>collection of names and data for the current database element</returns>
        ''' <remarks>Lists the properties in alphabetical order</remarks>
        Public Function GetAttributes() As WeldeMex.Aceit.Util.Collections.NameValueCollection
            Dim attributes As New WeldeMex.Aceit.Util.Collections.NameValueCollection

            ' Keys come out in Hashtable order; any sorting is up to NameValueCollection.
            For Each name As String In mAttributes.Keys
                Dim value As String = DirectCast(mAttributes(name), String)

                attributes.Add(name, value)
            Next

            Return (attributes)
        End Function

        ''' <summary>
        ''' Returns an attribute from the database as a <c>String</c> value
        ''' </summary>
        ''' <param name="name">name of the attribute</param>
        ''' <returns>string value of the attribute or <c>Nothing</c> in Visual Basic (<c>null</c> in C#) if it is not present</returns>
        ''' <exception cref="NullReferenceException">Parameter <paramref name="name">name</paramref> cannot be null</exception>
        ''' <exception cref="ArgumentException">Parameter <paramref name="name">name</paramref> cannot be whitespace or empty</exception>
        Public Overloads Function GetAttribute(ByVal name As String) As String
            ' Null and blank names both throw ArgumentException. Names are matched
            ' case-sensitively.
            If (name Is Nothing) OrElse (name.Trim().Length = 0) Then Throw New ArgumentException("Name not specified")

            ' A missing key gives Nothing from the Hashtable, and CStr keeps it Nothing.
            Return CStr(mAttributes(name))
        End Function

        ''' <summary>
        ''' Returns an attribute from the database as a <c>String</c> value with the specified default value
        ''' </summary>
        ''' <param name="name">name of the attribute</param>
        ''' <param name="defaultValue">default value to be used if the value is not in the database</param>
        ''' <returns>string value of the attribute or <c>Nothing</c> in Visual Basic (<c>null</c> in C#) if it is not present</returns>
        ''' <remarks>Do not use <c>Nothing</c> in Visual Basic for the <paramref name="defaultValue">defaultValue</paramref></remarks>
        Public Overloads Function GetAttribute(ByVal name As String, ByVal defaultValue As String) As String
            Dim attributeValue As String = GetAttribute(name)

            ' An attribute present with an empty value returns the empty string, not the default.
            If (attributeValue IsNot Nothing) Then
                Return (attributeValue)
            Else
                Return (defaultValue)
            End If
        End Function

        ''' <summary>
        ''' Returns an attribute from the database as a <c>Int16</c> value with the specified default valued bounded by the min and max
        ''' </summary>
        ''' <param name="name">name of the attribute</param>
        ''' <param name="defaultValue">default value to be used if the value is not in the database</param>
        ''' <param name="minValue">minimum value that can be returned by this procedure</param>
        ''' <param name="maxValue">maximum value that can be returned by this procedure</param>
        Public Overloads Function GetAttribute(ByVal name As String, ByVal defaultValue As Short, Optional ByVal minValue As Short = Short.MinValue, Optional ByVal maxValue As Short = Short.MaxValue) As Short
            Dim attributeValue As String = GetAttribute(name)

            If (attributeValue IsNot Nothing) Then
                ' Parses with the current culture. A present but malformed value throws
                ' FormatException and one outside the Int16 range throws OverflowException;
                ' neither falls back to the default.
                Dim numericValue As Short = Short.Parse(attributeValue)

                ' Clamps only parsed values, e.g. "150" with min 0 and max 100 returns 100; the
                ' default is never clamped. If min exceeds max, a low value returns min: min 10,
                ' max 5, "3" gives 10.
                If (numericValue < minValue) Then
                    numericValue = minValue
                ElseIf (numericValue > maxValue) Then
                    numericValue = maxValue
                End If

                Return (numericValue)
            Else
                Return (defaultValue)
            End If
        End Function

        ''' <summary>
        ''' Returns an attribute from the database as a <c>Int64</c> value with the specified default valued bounded by the min and max
        ''' </summary>
        ''' <param name="name">name of the attribute</param>
        ''' <param name="defaultValue">default value to be used if the value is not in the database</param>
        ''' <param name="minValue">minimum value that can be returned by this procedure</param>
        ''' <param name="maxValue">maximum value that can be returned by this procedure</param>
        Public Overloads Function GetAttribute(ByVal name As String, ByVal defaultValue As Long, Optional ByVal minValue As Long = Long.MinValue, Optional ByVal maxValue As Long = Long.MaxValue) As Long
            Dim attributeValue As String = GetAttribute(name)

            If (attributeValue IsNot Nothing) Then
                ' Same rules as the Int16 overload: current-culture parse, exceptions on bad text,
                ' clamping only of parsed values.
                Dim numericValue As Long = Long.Parse(attributeValue)

                If (numericValue < minValue) Then
                    numericValue = minValue
                ElseIf (numericValue > maxValue) Then
                    numericValue = maxValue
                End If

                Return (numericValue)
            Else
                Return (defaultValue)
            End If
        End Function

        ''' <summary>
        ''' Returns an attribute from the database as an <c>Int32</c> value with the specified default valued bounded by the min and max
        ''' </summary>
        ''' <param name="name">name of the attribute</param>
        ''' <param name="defaultValue">default value to be used if the value is not in the database</param>
        ''' <param name="minValue">minimum value that can be returned by this procedure</param>
        ''' <param name="maxValue">maximum value that can be returned by this procedure</param>
        Public Overloads Function GetAttribute(ByVal name As String, ByVal defaultValue As Integer, Optional ByVal minValue As Integer = Integer.MinValue, Optional ByVal maxValue As Integer = Integer.MaxValue) As Integer
            Dim attributeValue As String = GetAttribute(name)

            If (attributeValue IsNot Nothing) Then
                ' Same rules as the Int16 overload: current-culture parse, exceptions on bad text,
                ' clamping only of parsed values.
                Dim numericValue As Integer = Integer.Parse(attributeValue)

                If (numericValue < minValue) Then
                    numericValue = minValue
                ElseIf (numericValue > maxValue) Then
                    numericValue = maxValue
                End If

                Return (numericValue)
            Else
                Return (defaultValue)
            End If
        End Function

        ''' <summary>
        ''' Returns an attribute from the database as a <c>Double</c> value with the specified default valued bounded by the min and max
        ''' </summary>
        ''' <param name="name">name of the attribute</param>
        ''' <param name="defaultValue">default value to be used if the value is not in the database</param>
        ''' <param name="minValue">minimum value that can be returned by this procedure</param>
        ''' <param name="maxValue">maximum value that can be returned by this procedure</param>
        Public Overloads Function GetAttribute(ByVal name As String, ByVal defaultValue As Double, Optional ByVal minValue As Double = Double.MinValue, Optional ByVal maxValue As Double = Double.MaxValue) As Double
            Dim attributeValue As String = GetAttribute(name)

            If (attributeValue IsNot Nothing) Then
                ' A parsed NaN compares false against both bounds, so it is returned unclamped.
                Dim numericValue As Double = Double.Parse(attributeValue)

                If (numericValue < minValue) Then
                    numericValue = minValue
                ElseIf (numericValue > maxValue) Then
                    numericValue = maxValue
                End If

                Return (numericValue)
            Else
                Return (defaultValue)
            End If
        End Function

        ''' <summary>
        ''' Returns an attribute from the database as a <c>Single</c> value with the specified default valued bounded by the min and max
        ''' </summary>
        ''' <param name="name">name of the attribute</param>
        ''' <param name="defaultValue">default value to be used if the value is not in the database</param>
        ''' <param name="minValue">minimum value that can be returned by this procedure</param>
        ''' <param name="maxValue">maximum value that can be returned by this procedure</param>
        Public Overloads Function GetAttribute(ByVal name As String, ByVal defaultValue As Single, Optional ByVal minValue As Single = Single.MinValue, Optional ByVal maxValue As Single = Single.MaxValue) As Single
            Dim attributeValue As String = GetAttribute(name)

            If (attributeValue IsNot Nothing) Then
                ' A parsed NaN compares false against both bounds, so it is returned unclamped.
                Dim numericValue As Single = Single.Parse(attributeValue)

                If (numericValue < minValue) Then
                    numericValue = minValue
                ElseIf (numericValue > maxValue) Then
                    numericValue = maxValue
                End If

                Return (numericValue)
            Else
                Return (defaultValue)
            End If
        End Function

        ''' <summary>
        ''' Returns an attribute from the database as a <c>Decimal</c> value with the specified default valued bounded by the min and max
        ''' </summary>
        ''' <param name="name">name of the attribute</param>
        ''' <param name="defaultValue">default value to be used if the value is not in the database</param>
        ''' <param name="minValue">minimum value that can be returned by this procedure</param>
        ''' <param name="maxValue">maximum value that can be returned by this procedure</param>
        Public Overloads Function GetAttribute(ByVal name As String, ByVal defaultValue As Decimal, Optional ByVal minValue As Decimal = Decimal.MinValue, Optional ByVal maxValue As Decimal = Decimal.MaxValue) As Decimal
            Dim attributeValue As String = GetAttribute(name)

            If (attributeValue IsNot Nothing) Then
                ' Same rules as the Int16 overload; text outside the Decimal range throws
                ' OverflowException.
                Dim numericValue As Decimal = Decimal.Parse(attributeValue)

                If (numericValue < minValue) Then
                    numericValue = minValue
                ElseIf (numericValue > maxValue) Then
                    numericValue = maxValue
                End If

                Return (numericValue)
            Else
                Return (defaultValue)
            End If
        End Function

        ''' <summary>
        ''' Returns an attribute from the database as a <c>Boolean</c> value with the specified default value
        ''' </summary>
        ''' <param name="name">name of the attribute</param>
        ''' <param name="defaultValue">default value to be used if the value is not in the database</param>
        Public Overloads Function GetAttribute(ByVal name As String, ByVal defaultValue As Boolean) As Boolean
            Dim attributeValue As String = GetAttribute(name)

            If (attributeValue IsNot Nothing) Then
                ' Boolean.Parse accepts only "True" or "False" in any case, so "1" or "yes" throws
                ' FormatException.
                Return (Boolean.Parse(attributeValue))
            Else
                Return (defaultValue)
            End If
        End Function

        ''' <summary>
        ''' Returns an attribute from the database as a <c>Date</c> value with the specified default value
        ''' </summary>
        ''' <param name="name">name of the attribute</param>
        ''' <param name="defaultValue">default value to be used if the value is not in the database</param>
        Public Overloads Function GetAttribute(ByVal name As String, ByVal defaultValue As Date) As Date
            Dim attributeValue As String = GetAttribute(name)

            If (attributeValue IsNot Nothing) Then
                ' Parsed with the current culture, so the same text can give a different date on
                ' another machine; the culture overload fixes the format.
                Return (Date.Parse(attributeValue))
            Else
                Return (defaultValue)
            End If
        End Function

        ''' <summary>
        ''' Returns an attribute from the database as a <c>Date</c> value with the specified default value based on
        ''' the specified culture rules
        ''' </summary>
        ''' <param name="name">name of the attribute</param>
        ''' <param name="defaultValue">default value to be used if the value is not in the database</param>
        ''' <param name="culture">culture information to be used to determine how to interpret the date and time</param>
        Public Overloads Function GetAttribute(ByVal name As String, ByVal defaultValue As Date, culture As System.Globalization.CultureInfo) As Date
            Dim attributeValue As String = GetAttribute(name)

            If (attributeValue IsNot Nothing) Then
                Return (Date.Parse(attributeValue, culture))
            Else
                Return (defaultValue)
            End If
        End Function

        ''' <summary>
        ''' Returns an attribute from the database as a <c>TriState</c> value with the specified default value
        ''' </summary>
        ''' <param name="name">name of the attribute</param>
        ''' <param name="defaultValue">default value to be used if the value is not in the database</param>
        ''' <param name="allowDefault">if true a default value is allowed to be read from the database, if false
        ''' then only the actual value in the database will be considered</param>
        Public Overloads Function GetAttribute(ByVal name As String, ByVal defaultValue As TriState, ByVal allowDefault As Boolean) As TriState
            Dim triStateValue As String = GetAttribute(name)

            If (triStateValue IsNot Nothing) Then
                Dim result As TriState = Convert.ToTriState(triStateValue)
                ' With allowDefault False, a stored value that converts to TriState.Default is
                ' treated like a missing one and yields defaultValue.
                If (allowDefault) OrElse (result <> TriState.Default) Then
                    Return (result)
                Else
                    Return (defaultValue)
                End If
            Else
                Return (defaultValue)
            End If
        End Function

        ''' <summary>
        ''' Returns an attribute from the database as a enumeration value with the specified default value
        ''' </summary>
        ''' <param name="name">name of the attribute</param>
        ''' <param name="defaultValue">default value to be used if the value is not in the database</param>
        ''' <param name="enumType">proper type of the enumeration value</param>
        ''' <exception cref="ArgumentException">The <paramref name="enumType">enumType type</paramref> is not an enumeration value</exception>
        ''' <exception cref="System.ArgumentNullException">The <paramref name="enumType">enumType parameter</paramref> is null</exception>
        ''' <remarks>If the database contains an invalid value, a runtime error will be generated</remarks>
        Public Overloads Function GetAttribute(ByVal name As String, ByVal defaultValue As Object, ByVal enumType As System.Type) As Object
            ' The type is checked before the lookup, so a bad enumType throws even when the
            ' attribute is absent.
            If (enumType Is Nothing) Then Throw New System.ArgumentNullException("enumType")
            If (Not enumType.IsEnum) Then Throw New System.ArgumentException("Type must be enumeration")

            Dim enumName As String = GetAttribute(name)

            ' defaultValue is returned as given, without checking that it belongs to enumType.
            If (enumName Is Nothing) Then Return (defaultValue)

            If (Not [Enum].HasFlagsAttribute(enumType)) Then
                ' Names match ignoring case and an unknown name throws ArgumentException; a
                ' numeric string is accepted even if no member has that value.
                Return (System.Enum.Parse(enumType, enumName, True))
            Else
                Return ([Enum].ParseFlags(enumType, enumName))
            End If
        End Function

        ''' <summary>
        ''' Repeatedly reads the next element until all data in the current element has been read
        ''' </summary>
        ''' <exception cref="RethrownException">An underlying <see cref="XmlReader">stream reader</see> exception occurred or its
        ''' state was invalid</exception>
        Public Sub ReadToEnd()
            ' After the end tag has been consumed this does nothing, so a second call has no
            ' effect.
            If (Not mIsAtEnd) Then
                ' Must be the active element, so any open child has to be finished first, which
                ' the loop below does depth-first.
                ValidateActive(XmlDatabase.ModeEnum.Read)

                Try
                    Dim child As XmlDatabaseElement = ReadNextChild()

                    Do While (child IsNot Nothing)
                        ' Each child is drained before the next read, because ReadNextChild on
                        ' this element returns Nothing while a child is still active.
                        child.ReadToEnd()

                        child = ReadNextChild()
                    Loop
                Catch ex As XmlException
                    '   Thrown when the XML is poorly formed.  Generally, this shouldn't occur
                    Throw New RethrownException(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Returns an enumerator to the list of <see cref="XmlDatabaseElement"/>s contained
        ''' in the XML element
        ''' </summary>
        ''' <returns>List of XML elements contained in the current XML element</returns>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' In write mode Nothing is returned, so a For Each over an element being written
            ' throws.
            If (mDatabase.Mode = XmlDatabase.ModeEnum.Read) Then
                Return (New Enumerator(Me))
            Else
                Return (Nothing)
            End If
        End Function

        ''' <summary>
        ''' Read the next node from the database which should point to the child node, if it exists
        ''' </summary>
        ''' <returns>new database element sitting at the next element or <c>Nothing</c> in Visual Basic
        ''' (<c>null</c> in C#) if there are no more elements available</returns>
        Private Function ReadNextChild() As XmlDatabaseElement
            ValidateMode(XmlDatabase.ModeEnum.Read)

            ' Only the active element may read. If a child is still open, or this element is
            ' already finished, the call returns Nothing without touching the reader.
            If (mDatabase.ActiveElement Is Me) Then
                ' Cleared before reading, so a streamed element can no longer be given a fresh
                ' enumerator.
                mIsAtStart = False

                Try
                    Dim reader As XmlReader = mDatabase.Reader

                    Do While (reader.Read)
                        If (reader.NodeType = XmlNodeType.Element) Then
                            ' The constructor enters the child, making it the active element until
                            ' it reaches its own end.
                            Dim element As New XmlDatabaseElement(mDatabase, Me, mIsBuffered)
                            ' A buffered parent keeps the child so a later enumeration can replay
                            ' it.
                            If (mIsBuffered) Then mElements.Add(element)

                            Return (element)
                        ElseIf (reader.NodeType = XmlNodeType.Text) Then
                            ' Only Text nodes are captured; CDATA and whitespace nodes are
                            ' skipped, and when several text nodes occur the last one read wins.
                            mText = mDatabase.Reader.Value
                        ElseIf (reader.NodeType = XmlNodeType.EndElement) Then
                            ' Leaving hands control back to the parent, which is what lets the
                            ' parent's next read proceed.
                            mDatabase.LeaveElement()
                            mIsAtEnd = True

                            Return (Nothing)
                        Else
                            '   Current database element skips any item that is not a child element
                        End If
                    Loop
                Catch ex As XmlException
                    '   Thrown when the XML is poorly formed.  Generally, this shouldn't occur
                    Throw New RethrownException(ex)
                End Try
            End If

            ' Also reached when the reader runs out of input before the end tag; in that case the
            ' element is not left.
            Return (Nothing)
        End Function

        ''' <summary>
        ''' Writes the attributes located in the <paramref name="attributes">name-value collection</paramref> into
        ''' the current element.
        ''' </summary>
        ''' <param name="attributes">set of attributes to write to the current element</param>
        Public Sub WriteAttributes(ByVal attributes As WeldeMex.Aceit.Util.Collections.NameValueCollection)
            For Each name As String In attributes.Keys
                WriteAttribute(name, attributes(name))
            Next
        End Sub

        ''' <summary>
        ''' Writes an attribute with the given name into the database
        ''' </summary>
        ''' <param name="name">name of the attribute</param>
        ''' <param name="value">data of the attribute</param>
        ''' <exception cref="NullReferenceException">Parameter <paramref name="name">name</paramref> cannot be null
        ''' or parameter <paramref name="value">value</paramref> must be specified</exception>
        ''' <exception cref="ArgumentException">Parameter <paramref name="name">name</paramref> cannot be whitespace or empty</exception>
        ''' <exception cref="InvalidOperationException"> The entity belonging to XmlWriter has been already closed, or
        ''' an <see cref="XmlDatabaseElement.Open">begin element</see> method was never called</exception>
        ''' <remarks>BeginElement must be called before any attributes can be set.  The element is not finalized until one of the
        ''' close, end, or WriteText methods are called on the element.  Therefore all required attributes must be entered at the
        ''' point where the element is first created.</remarks>
        Public Sub WriteAttribute(ByVal name As String, ByVal value As String)
            If (name Is Nothing) OrElse (name.Trim().Length = 0) Then Throw New ArgumentException("Name not specified")
            ' An empty string is allowed as a value; only Nothing is rejected.
            If (value Is Nothing) Then Throw New ArgumentNullException("value")

            If (mIsBuffered) Then
                ' Buffered: a later write with the same name replaces the earlier value, and
                ' nothing reaches the file until Commit.
                mAttributes(name) = value
            Else
                ' Streamed: this must be the active element, and the attribute has to come before
                ' any text or child, since XmlWriter only accepts attributes right after the start
                ' tag.
                ValidateActive(XmlDatabase.ModeEnum.Write)

                Try
                    mDatabase.Writer.WriteAttributeString(name, value)
                Catch ex As XmlException
                    '   Thrown when the XML is poorly formed.  Generally, this shouldn't occur
                    Throw New RethrownException(ex)
                Catch ex As InvalidOperationException
                    '   Thrown when the start tag is already closed by text or a child element
                    Throw
                Catch ex As Exception
                    '   Thrown when the writer is in an invalid state and assures us that the block is open
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Writes a block of &quot;text&quot; placeholding it as the value of the current element
        ''' </summary>
        ''' <param name="text">data to be placed in the database</param>
        ''' <exception cref="InvalidOperationException"> The element has already been closed or it is not currently active</exception>
        ''' <exception cref="RethrownException">The writer's <see cref="XmlWriter">state</see> is invalid and has thrown an exception</exception>
        Public Sub WriteText(ByVal text As String)
            ' Nothing is stored as an empty string, so any call to WriteText marks the element as
            ' having text.
            If (text Is Nothing) Then text = String.Empty

            If (mIsBuffered) Then
                ' Replaces earlier text, and at Commit causes all buffered children of this
                ' element to be skipped.
                mText = text
            Else
                ValidateActive(XmlDatabase.ModeEnum.Write)

                Try
                    ' Streamed: text is appended, so repeated calls concatenate; XmlWriter escapes
                    ' markup characters.
                    mDatabase.Writer.WriteString(text)
                Catch ex As XmlException
                    '   Thrown when the XML is poorly formed.  Generally, this shouldn't occur
                    Throw New RethrownException(ex)
                Catch ex As Exception
                    '   Thrown when the writer is in an invalid state and assures us that the block is open
                End Try
            End If
        End Sub

        Public Overloads Sub WriteChild(ByVal name As String, dbNode As IDbNode, ByVal o As Object)
            ' Empty arrays mean no attributes; the loop in the full overload then runs zero times.
            WriteChild(name, dbNode, o, New String() {}, New String() {})
        End Sub

        Public Overloads Sub WriteChild(ByVal name As String, dbNode As IDbNode, ByVal o As Object, ByVal attributeName As String, ByVal attributeValue As String)
            ' A single attribute pair, validated later by WriteAttribute.
            WriteChild(name, dbNode, o, New String() {attributeName}, New String() {attributeValue})
        End Sub

        Public Overloads Sub WriteChild(ByVal name As String, dbNode As IDbNode, ByVal o As Object, ByVal attributeNames As String(), ByVal attributeValues As String())
            If (name Is Nothing) OrElse (name.Trim().Length = 0) Then Throw New ArgumentException("Name not specified")
            ' Both arrays must have the same upper bound, e.g. names {"id","type"} need exactly
            ' two values.
            If (attributeValues IsNot Nothing) AndAlso (attributeNames.GetUpperBound(0) <> attributeValues.GetUpperBound(0)) Then Throw New ArgumentException("Array bounds do not match")

            ' A streamed parent must be active so the child's start tag lands inside it; a
            ' buffered parent only needs write mode.
            If (Not mIsBuffered) Then
                ValidateActive(XmlDatabase.ModeEnum.Write)
            Else
                ValidateMode(XmlDatabase.ModeEnum.Write)
            End If

            Dim newElement As New XmlDatabaseElement(mDatabase, Me, mIsBuffered)
            newElement.mName = name

            If (Not mIsBuffered) Then
                ' The child becomes active before its start tag is written, so its WriteAttribute
                ' calls pass the active check.
                mDatabase.EnterElement(newElement)

                mDatabase.Writer.WriteStartElement(name)
                mIsAtStart = False
            Else
                ' Buffered: only recorded; the child is written when this element is committed.
                mElements.Add(newElement)
            End If

            For iIndex As Integer = 0 To attributeNames.GetUpperBound(0)
                newElement.WriteAttribute(attributeNames(iIndex), attributeValues(iIndex))
            Next

            If (dbNode IsNot Nothing) Then
                ' dbNode writes the child's contents; with Nothing the child gets only the
                ' attributes passed in.
                dbNode.SaveData(newElement, o)
            End If


            ' A buffered parent writes nothing here. A streamed child can only be buffered by now
            ' if SaveData switched it through IsBuffered; its start tag is already out, so Commit
            ' only adds the stored data and the end tag.
            If (Not mIsBuffered) Then
                '   Invokes the base element Close() procedure to write the child node
                If (newElement.mIsBuffered) Then
                    '   Shortcut for short term writes so that we don't have to write the entire tree of data
                    '   with a single bad write statement.
                    newElement.Commit()
                Else
                    Try
                        mDatabase.Writer.WriteEndElement()
                    Catch ex As XmlException
                        '   Thrown when the XML is poorly formed.  Generally, this shouldn't occur
                        Throw New RethrownException(ex)
                    Catch ex As Exception
                        '   Thrown when the writer is in an invalid state and assures us that the block is open
                    Finally
                        ' In Finally so LeaveElement runs even when writing the end tag fails.
                        mDatabase.LeaveElement()
                        mIsAtEnd = True
                    End Try
                End If
            End If
        End Sub


        Public Function AddChild() As XmlDatabaseElement
            If (Not mIsBuffered) Then
                ValidateActive(XmlDatabase.ModeEnum.Write)
            Else
                ValidateMode(XmlDatabase.ModeEnum.Write)
            End If

            ' The child has no name and is neither entered nor written; Open must be called with a
            ' name before writing to it.
            Dim newElement As New XmlDatabaseElement(mDatabase, Me, mIsBuffered)

            Return (newElement)
        End Function

        Public Function BeginChild(ByVal name As String) As XmlDatabaseElement
            If (name Is Nothing) OrElse (name.Trim().Length = 0) Then Throw New System.ArgumentException()

            If (Not mIsBuffered) Then
                ValidateActive(XmlDatabase.ModeEnum.Write)
            Else
                ValidateMode(XmlDatabase.ModeEnum.Write)
            End If

            Dim newElement As New XmlDatabaseElement(mDatabase, Me, mIsBuffered)
            newElement.mName = name

            If (Not mIsBuffered) Then
                ' The returned child is active with its start tag written; it must be closed
                ' before this element can write again.
                mDatabase.EnterElement(newElement)

                Try
                    mDatabase.Writer.WriteStartElement(name)
                Catch ex As XmlException
                    '   Thrown when the XML is poorly formed.  Generally, this shouldn't occur
                    Throw New RethrownException(ex)
                Catch ex As Exception
                    '   Thrown when the writer is in an invalid state and assures us that the block is open
                Finally
                    mIsAtStart = False
                End Try
            Else
                ' Buffered: the child is only recorded here and written by this element's Commit.
                mElements.Add(newElement)
            End If

            Return (newElement)
        End Function

        Public Sub Open(ByVal name As String)
            If (name Is Nothing) OrElse (name.Trim().Length = 0) Then Throw New System.ArgumentException()

            ' The name is stored before validation, so a failed Open still leaves the element
            ' renamed.
            mName = name

            ' Rejects read mode and an element the database reports as already entered.
            ValidateNotOpen(XmlDatabase.ModeEnum.Write)

            ' A streamed element can only open while its parent is the active element.
            If (Not mIsBuffered) AndAlso (mDatabase.ActiveElement IsNot mParentElement) Then Throw New System.InvalidOperationException()

            ' Under a buffered parent the element is only recorded; it is written when the parent
            ' commits, and Close on it does nothing.
            If (mParentElement IsNot Nothing) AndAlso (mParentElement.mIsBuffered) Then
                mParentElement.mElements.Add(Me)

                Return
            Else
                ' Top-level or streamed-parent case: the element becomes active and its start tag
                ' is written immediately.
                mDatabase.EnterElement(Me)
                Try
                    mDatabase.Writer.WriteStartElement(mName)
                Catch ex As XmlException
                    '   Thrown when the XML is poorly formed.  Generally, this shouldn't occur
                    Throw New RethrownException(ex)
                Catch ex As Exception
                    '   Thrown when the writer is in an invalid state and assures us that the block is open
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Closes the current element in the database sequence, saving any and all attributes that have been written
        ''' the database
        ''' </summary>
        ''' <exception cref="InvalidOperationException">The element can only be closed if it has been previously opened</exception>
        Public Sub Close()
            ' Under a buffered parent nothing happens here; the parent's Commit writes this
            ' element later.
            If ((mParentElement Is Nothing) OrElse (Not mParentElement.mIsBuffered)) Then
                If (mIsBuffered) Then
                    ' A buffered element writes its whole subtree in one pass.
                    Commit()
                Else
                    ValidateActive(XmlDatabase.ModeEnum.Write)

                    Try
                        mDatabase.Writer.WriteEndElement()
                    Catch ex As XmlException
                        '   Thrown when the XML is poorly formed.  Generally, this shouldn't occur
                        Throw New RethrownException(ex)
                    Catch ex As Exception
                        '   Thrown when the writer is in an invalid state and assures us that the block is open
                    Finally
                        ' In Finally so the element is left even if the end tag fails to write.
                        mDatabase.LeaveElement()
                        mIsAtEnd = True
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Forces the contents of the current element to be saved to the database stream without closing it.
        ''' </summary>
        ''' <remarks>Normal database pattern is to read the next element while writing the attributes.  This may
        ''' work fine until you encounter a database with XML hierarchical tables (such as a list box that contains
        ''' other child list boxes as items).  However, if the XML can be represented in memory, then all elements
        ''' in the database can be written at the end of the process.  This can also be used in situations where
        ''' key attributes have to be written before the child data.  In that case, the calling procedure would
        ''' write the data to the database with the key elements set as attributes but never call <see cref="Close">Close</see>,
        ''' it would just call <see cref="Commit">Commit</see> to write out the rest of the data to the database.</remarks>
        Friend Sub Commit()
            ' Not active means the start tag was never written, as for a buffered element.
            If (mDatabase.ActiveElement IsNot Me) Then
                ValidateNotOpen(XmlDatabase.ModeEnum.Write)

                mDatabase.EnterElement(Me)

                Try
                    mDatabase.Writer.WriteStartElement(mName)
                Catch ex As XmlException
                    '   Thrown when the XML is poorly formed.  Generally, this shouldn't occur
                    Throw New RethrownException(ex)
                Catch ex As Exception
                    '   Thrown when the writer is in an invalid state and assures us that the block is open
                End Try
            Else
                ' Already active means the start tag is out, as when a streamed child was switched
                ' to buffered during WriteChild; only the mode is checked.
                ValidateMode(XmlDatabase.ModeEnum.Write)
            End If

            ' Attributes written while the element was still streamed are already in the file and
            ' are not in this table.
            For Each name As String In mAttributes.Keys
                Dim value As String = mAttributes(name)

                Try
                    mDatabase.Writer.WriteAttributeString(name, value)
                Catch ex As XmlException
                    '   Thrown when the XML is poorly formed.  Generally, this shouldn't occur
                    Throw New RethrownException(ex)
                Catch ex As Exception
                    '   Thrown when the writer is in an invalid state and assures us that the block is open
                End Try
            Next

            '   Can't write text on an element that contains child elements, so just write out the children
            If (mText IsNot Nothing) Then
                Try
                    mDatabase.Writer.WriteString(mText)
                Catch ex As XmlException
                    '   Thrown when the XML is poorly formed.  Generally, this shouldn't occur
                    Throw New RethrownException(ex)
                Catch ex As Exception
                    '   Thrown when the writer is in an invalid state and assures us that the block is open
                End Try
            Else
                ' Each child commits recursively, entering itself under this element, which is
                ' still active.
                For Each e As XmlDatabaseElement In mElements
                    e.Commit()
                Next
            End If

            Try
                mDatabase.Writer.WriteEndElement()
            Catch ex As XmlException
                '   Thrown when the XML is poorly formed.  Generally, this shouldn't occur
                Throw New RethrownException(ex)
            Catch ex As Exception
                '   Thrown when the writer is in an invalid state and assures us that the block is open
            Finally
                ' In Finally so the element is always left, even when the end tag fails.
                mDatabase.LeaveElement()
                mIsAtEnd = True
            End Try
        End Sub

        Private Sub ValidateMode(ByVal mode As XmlDatabase.ModeEnum)
            If (mDatabase.Mode <> mode) Then
                Throw New NotSupportedException()
            End If
        End Sub

        ''' <summary>
        ''' Wrong mode gives NotSupportedException; right mode with another element active gives
        ''' InvalidOperationException.
        ''' </summary>
        Private Sub ValidateActive(ByVal mode As XmlDatabase.ModeEnum)
            If (mDatabase.Mode <> mode) Then
                Throw New NotSupportedException()
            ElseIf (mDatabase.ActiveElement IsNot Me) Then
                Throw New System.InvalidOperationException()
            End If
        End Sub

        ''' <summary>
        ''' Used before entering an element, to stop it from being entered twice.
        ''' </summary>
        Private Sub ValidateNotOpen(ByVal mode As XmlDatabase.ModeEnum)
            If (mDatabase.Mode <> mode) Then
                Throw New NotSupportedException()
            ElseIf (mDatabase.IsInElement(Me)) Then
                Throw New System.InvalidOperationException()
            End If

            Return
        End Sub

        ''' <summary>
        ''' Walks children from the buffered list and then on into the stream, or straight from the
        ''' stream for a streamed element.
        ''' </summary>
        Private Class Enumerator
            Implements System.Collections.IEnumerator

            Private mParentElement As XmlDatabaseElement
            Private mCurrentElement As XmlDatabaseElement
            ''' <summary>
            ''' -1 means before the first child; MoveNext increments before reading.
            ''' </summary>
            Private mElementIndex As Integer = -1

            Friend Sub New(ByVal element As XmlDatabaseElement)
                MyBase.New()

                mParentElement = element
                ' A streamed element is forward-only, so it can be enumerated once and only before
                ' any child has been read.
                If (mParentElement.mIsAtStart Or mParentElement.mIsBuffered) Then
                Else
                    Throw New System.InvalidOperationException()
                End If
            End Sub

            Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
                Get
                    If (mCurrentElement Is Nothing) Then Throw New InvalidOperationException()

                    Return (mCurrentElement)
                End Get
            End Property

            Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                ' With two stored children, calls one and two replay them and call three reads
                ' from the stream at index 2; ReadNextChild appends that child, so on the next
                ' call the index again equals Count and reads on.
                If (mParentElement.mIsBuffered) Then
                    mElementIndex += 1

                    If (mElementIndex < mParentElement.mElements.Count) Then
                        mCurrentElement = CType(mParentElement.mElements.Item(mElementIndex), XmlDatabaseElement)
                    ElseIf (mElementIndex = mParentElement.mElements.Count) Then
                        mCurrentElement = mParentElement.ReadNextChild()
                    Else
                        ' Past Count means the stream already returned Nothing, so enumeration
                        ' stays finished.
                        mCurrentElement = Nothing
                    End If
                Else
                    mCurrentElement = mParentElement.ReadNextChild()
                End If

                Return (mCurrentElement IsNot Nothing)
            End Function

            Public Sub Reset() Implements System.Collections.IEnumerator.Reset
                mCurrentElement = Nothing
                ' Only a buffered element can restart, replaying everything read so far; the
                ' stream cannot be rewound.
                If (mParentElement.mIsBuffered) Then
                    mElementIndex = -1
                Else
                    Throw New InvalidOperationException("Cannot reset element enumerator")
                End If
            End Sub
        End Class
    End Class

End Namespace

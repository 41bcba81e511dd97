Option Compare Text

Imports System.Collections.Specialized
Imports System.Xml

Namespace Xml
	''' <summary>
	''' Holds XML attributes as name/value text and converts on demand: the typed Item getters parse
	''' the text with XmlConvert, the typed Set overloads format values with XmlConvert, and the
	''' Write methods copy every pair onto an element.
	''' </summary>
	Public Class AttributesCollection : Inherits Util.Collections.NameValueCollection

		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal collection As NameValueCollection)
			MyBase.New(collection)
		End Sub
		''' <summary>
		''' Reads the attributes of the node the reader is on, by index. A Nothing reader, or a node
		''' without attributes, leaves the collection empty.
		''' </summary>
		Public Sub New(ByVal xmlReader As XmlReader)
			If xmlReader IsNot Nothing AndAlso xmlReader.HasAttributes Then
				For n As Integer = 0 To xmlReader.AttributeCount - 1
					xmlReader.MoveToAttribute(n)
					MyBase.Add(xmlReader.Name, xmlReader.Value)
				Next n
				' Returns the reader from its last attribute to the owning element, so the caller
				' can keep reading from the node it passed in.
				xmlReader.MoveToElement()
			End If
		End Sub
		''' <summary>
		''' Copies each attribute's qualified Name, prefix included, with its text. A Nothing
		''' element leaves the collection empty.
		''' </summary>
		Public Sub New(ByVal xmlElement As XmlElement)
			If xmlElement IsNot Nothing AndAlso xmlElement.HasAttributes Then
				For Each attribute As XmlAttribute In xmlElement.Attributes
					MyBase.Add(attribute.Name, attribute.Value)
				Next
			End If
		End Sub

		''' <summary>
		''' Returns the raw text, or default when Get yields Nothing. An attribute that is present
		''' but empty returns the empty string, not default.
		''' </summary>
		Default Public Overloads Overrides ReadOnly Property Item(ByVal name As String, ByVal [default] As String) As String
			Get
				Dim value As String = [Get](name)
				If value IsNot Nothing Then
					Return value
				Else
					Return [default]
				End If
			End Get
		End Property
		''' <summary>
		''' XmlConvert parses invariant XML number text and throws on malformed or out-of-range text
		''' rather than falling back to default. The parsed number then passes through
		''' Util.Math.LimitRange with minValue and maxValue. The default is returned as given,
		''' without that range step.
		''' </summary>
		Default Public Overloads Overrides ReadOnly Property Item(ByVal name As String, ByVal [default] As Integer, Optional ByVal minValue As Integer = Int32.MinValue, Optional ByVal maxValue As Integer = Int32.MaxValue) As Integer
			Get
				Dim value As String = [Get](name)
				If value IsNot Nothing Then
					Return Util.Math.LimitRange(XmlConvert.ToInt32(value), minValue, maxValue)
				Else
					Return [default]
				End If
			End Get
		End Property
		''' <summary>
		''' Parsed as a 16-bit value, so text such as "40000" throws before it reaches the range
		''' step.
		''' </summary>
		Default Public Overloads Overrides ReadOnly Property Item(ByVal name As String, ByVal [default] As Short, Optional ByVal minValue As Short = Int16.MinValue, Optional ByVal maxValue As Short = Int16.MaxValue) As Short
			Get
				Dim value As String = [Get](name)
				If value IsNot Nothing Then
					Return Util.Math.LimitRange(XmlConvert.ToInt16(value), minValue, maxValue)
				Else
					Return [default]
				End If
			End Get
		End Property
		Default Public Overloads Overrides ReadOnly Property Item(ByVal name As String, ByVal [default] As Long, Optional ByVal minValue As Long = Int64.MinValue, Optional ByVal maxValue As Long = Int64.MaxValue) As Long
			Get
				Dim value As String = [Get](name)
				If value IsNot Nothing Then
					Return Util.Math.LimitRange(XmlConvert.ToInt64(value), minValue, maxValue)
				Else
					Return [default]
				End If
			End Get
		End Property
		Default Public Overloads Overrides ReadOnly Property Item(ByVal name As String, ByVal [default] As Double, Optional ByVal minValue As Double = Double.NegativeInfinity, Optional ByVal maxValue As Double = Double.PositiveInfinity) As Double
			Get
				Dim value As String = [Get](name)
				If value IsNot Nothing Then
					Return Util.Math.LimitRange(XmlConvert.ToDouble(value), minValue, maxValue)
				Else
					Return [default]
				End If
			End Get
		End Property
		Default Public Overloads Overrides ReadOnly Property Item(ByVal name As String, ByVal [default] As Single, Optional ByVal minValue As Single = Single.NegativeInfinity, Optional ByVal maxValue As Single = Single.PositiveInfinity) As Single
			Get
				Dim value As String = [Get](name)
				If value IsNot Nothing Then
					Return Util.Math.LimitRange(XmlConvert.ToSingle(value), minValue, maxValue)
				Else
					Return [default]
				End If
			End Get
		End Property
		Default Public Overloads Overrides ReadOnly Property Item(ByVal name As String, ByVal [default] As Decimal, Optional ByVal minValue As Decimal = Decimal.MinValue, Optional ByVal maxValue As Decimal = Decimal.MaxValue) As Decimal
			Get
				Dim value As String = [Get](name)
				If value IsNot Nothing Then
					Return Util.Math.LimitRange(XmlConvert.ToDecimal(value), minValue, maxValue)
				Else
					Return [default]
				End If
			End Get
		End Property
		''' <summary>
		''' XmlConvert.ToBoolean accepts only "true", "false", "1" and "0", with surrounding
		''' whitespace allowed. Any other text, such as "yes", throws.
		''' </summary>
		Default Public Overloads Overrides ReadOnly Property Item(ByVal name As String, ByVal [default] As Boolean) As Boolean
			Get
				Dim value As String = [Get](name)
				If value IsNot Nothing Then
					Return XmlConvert.ToBoolean(value)
				Else
					Return [default]
				End If
			End Get
		End Property
		''' <summary>
		''' Local mode converts a value that carries a zone offset or "Z" into local time. Values
		''' written by the Date Set overload therefore read back in local time.
		''' </summary>
		Default Public Overloads Overrides ReadOnly Property Item(ByVal name As String, ByVal [default] As Date) As Date
			Get
				Dim value As String = [Get](name)
				If value IsNot Nothing Then
					Return XmlConvert.ToDateTime(value, XmlDateTimeSerializationMode.Local)
				Else
					Return [default]
				End If
			End Get
		End Property

		''' <summary>
		''' With optional True, an empty value is not written and any existing entry stays
		''' untouched. This also covers Nothing, which VB compares as equal to an empty string.
		''' Otherwise the text is stored as is.
		''' </summary>
		Public Overloads Overrides Sub [Set](ByVal name As String, ByVal value As String, Optional ByVal [optional] As Boolean = False)
			If [optional] = False OrElse value <> String.Empty Then
				MyBase.[Set](name, value, False)
			End If
		End Sub
		''' <summary>
		''' With optional True, a value outside minValue..maxValue is skipped entirely. With
		''' optional False it is always written, after passing through Util.Math.LimitRange. For
		''' example, value 12 with bounds 0 and 10 writes nothing when optional, but writes the
		''' LimitRange result when not.
		''' </summary>
		Public Overloads Overrides Sub [Set](ByVal name As String, ByVal value As Integer, Optional ByVal [optional] As Boolean = False, Optional ByVal minValue As Integer = Int32.MinValue, Optional ByVal maxValue As Integer = Int32.MaxValue)
			If [optional] = False OrElse (minValue <= value AndAlso value <= maxValue) Then
				MyBase.[Set](name, XmlConvert.ToString(Util.Math.LimitRange(value, minValue, maxValue)), False)
			End If
		End Sub
		Public Overloads Overrides Sub [Set](ByVal name As String, ByVal value As Short, Optional ByVal [optional] As Boolean = False, Optional ByVal minValue As Short = Int16.MinValue, Optional ByVal maxValue As Short = Int16.MaxValue)
			If [optional] = False OrElse (minValue <= value AndAlso value <= maxValue) Then
				MyBase.[Set](name, XmlConvert.ToString(Util.Math.LimitRange(value, minValue, maxValue)), False)
			End If
		End Sub
		Public Overloads Overrides Sub [Set](ByVal name As String, ByVal value As Long, Optional ByVal [optional] As Boolean = False, Optional ByVal minValue As Long = Int64.MinValue, Optional ByVal maxValue As Long = Int64.MaxValue)
			If [optional] = False OrElse (minValue <= value AndAlso value <= maxValue) Then
				MyBase.[Set](name, XmlConvert.ToString(Util.Math.LimitRange(value, minValue, maxValue)), False)
			End If
		End Sub
		''' <summary>
		''' NaN fails both comparisons, so an optional NaN is never written, while a non-optional
		''' one is formatted as "NaN".
		''' </summary>
		Public Overloads Overrides Sub [Set](ByVal name As String, ByVal value As Double, Optional ByVal [optional] As Boolean = False, Optional ByVal minValue As Double = Double.NegativeInfinity, Optional ByVal maxValue As Double = Double.PositiveInfinity)
			If [optional] = False OrElse (minValue <= value AndAlso value <= maxValue) Then
				MyBase.[Set](name, XmlConvert.ToString(Util.Math.LimitRange(value, minValue, maxValue)), False)
			End If
		End Sub
		Public Overloads Overrides Sub [Set](ByVal name As String, ByVal value As Single, Optional ByVal [optional] As Boolean = False, Optional ByVal minValue As Single = Single.NegativeInfinity, Optional ByVal maxValue As Single = Single.PositiveInfinity)
			If [optional] = False OrElse (minValue <= value AndAlso value <= maxValue) Then
				MyBase.[Set](name, XmlConvert.ToString(Util.Math.LimitRange(value, minValue, maxValue)), False)
			End If
		End Sub
		Public Overloads Overrides Sub [Set](ByVal name As String, ByVal value As Decimal, Optional ByVal [optional] As Boolean = False, Optional ByVal minValue As Decimal = Decimal.MinValue, Optional ByVal maxValue As Decimal = Decimal.MaxValue)
			If [optional] = False OrElse (minValue <= value AndAlso value <= maxValue) Then
				MyBase.[Set](name, XmlConvert.ToString(Util.Math.LimitRange(value, minValue, maxValue)), False)
			End If
		End Sub
		''' <summary>
		''' With optional True, a value equal to default is not written, so the attribute appears
		''' only when it differs from the default.
		''' </summary>
		Public Overloads Overrides Sub [Set](ByVal name As String, ByVal value As Boolean, Optional ByVal [optional] As Boolean = False, Optional ByVal [default] As Boolean = False)
			If [optional] = False OrElse (value <> [default]) Then
				MyBase.[Set](name, XmlConvert.ToString(value), False)
			End If
		End Sub
		''' <summary>
		''' With optional True, DateTime.MinValue counts as unset and is skipped. Local mode writes
		''' the value with the local zone offset.
		''' </summary>
		Public Overloads Overrides Sub [Set](ByVal name As String, ByVal value As DateTime, Optional ByVal [optional] As Boolean = False)
			If [optional] = False OrElse (value > DateTime.MinValue) Then
				MyBase.[Set](name, XmlConvert.ToString(value, XmlDateTimeSerializationMode.Local), False)
			End If
		End Sub

		''' <summary>
		''' Writes only while the writer is inside a start tag (WriteState.Element). Called at any
		''' other point, it writes nothing and does not throw. Each key is written as a plain
		''' attribute with no namespace.
		''' </summary>
		Public Overloads Sub Write(ByVal xmlWriter As XmlWriter)
			If xmlWriter IsNot Nothing AndAlso xmlWriter.WriteState = WriteState.Element Then
				For Each key As String In MyBase.Keys
					xmlWriter.WriteAttributeString(key, MyBase.Item(key))
				Next
			End If
		End Sub
		''' <summary>
		''' SetAttribute replaces an existing attribute with the same name. Attributes already on
		''' the element whose names are not in this collection remain.
		''' </summary>
		Public Overloads Sub Write(ByVal xmlElement As XmlElement)
			If xmlElement IsNot Nothing Then
				For Each key As String In MyBase.Keys
					xmlElement.SetAttribute(key, MyBase.Item(key))
				Next
			End If
		End Sub

	End Class

End Namespace

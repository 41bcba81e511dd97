' Serializes symmetric key bytes to and from XML for derived key classes. ToXmlString wraps the
' bytes as Base64 text in one named, namespaced element, and ToKeyBytes scans a string for that
' element's text and decodes it. Option Compare Text makes the element-name and namespace checks
' in ToKeyBytes case-insensitive.
Option Compare Text

Imports System.Text
Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml
Imports WeldeMex.Aceit.Util.Xml

Namespace Cryptography
''' <summary>Implements a Symmetric Session Key (shared between two parties).</summary>
Public MustInherit Class SymmetricKey : Inherits KeyBase

	Protected Overloads Shared Function ToXmlString(ByVal keyBytes As Byte(), ByVal element As String, ByVal xmlns As String) As String
		Dim result As String
		' Null key bytes produce Nothing rather than an empty element.
		If keyBytes IsNot Nothing Then
			Dim writer As New StringWriter
			With New XmlTextWriter(writer)
				.Formatting = Formatting.Indented
				.WriteStartElement(element, xmlns)
				.WriteString(System.Convert.ToBase64String(keyBytes))
				.WriteEndElement()
			End With
			result = writer.ToString
		End If
		Return result
	End Function
	Protected Shared Function ToKeyBytes(ByVal xmlString As String, ByVal element As String, ByVal xmlns As String) As Byte()

		Dim keyBytes As Byte()
		Dim elementNamespace As String = Nothing
		Using reader As New ElementReader(xmlString)
			' A parse or Base64 failure ends the scan silently, so the result is the last bytes
			' decoded before it, or Nothing if none were.
			Try
				While reader.Read()
					' A text node has no namespace of its own; its element's is read on the element.
					If reader.NodeType = XmlNodeType.Element Then elementNamespace = reader.Namespace
					If (reader.NodeType = XmlNodeType.Text) Then
						If (reader.CurrentElement = element) AndAlso (elementNamespace = xmlns) Then
							keyBytes = System.Convert.FromBase64String(reader.Text)
						End If
					End If
				End While
			Catch ex As Exception
			End Try
		End Using
		Return keyBytes

	End Function

	Protected Sub New(ByVal name As String, ByVal timestamp As DateTime)
		MyBase.New(name, timestamp)
	End Sub

	Public Overrides ReadOnly Property AlgorithmCategory() As String
		Get
			Return "Symmetric Key Algorithm"
		End Get
	End Property

	''' <summary>
	''' The public flag is ignored, so both calls return what the parameterless ToXmlString returns.
	''' </summary>
	Public NotOverridable Overrides Function ToXmlString(ByVal [public] As Boolean) As String
		Return Me.ToXmlString()
	End Function

End Class ' SymmetricKey
End Namespace

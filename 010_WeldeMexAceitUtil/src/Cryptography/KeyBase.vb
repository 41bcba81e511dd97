Option Compare Text

Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Security.Cryptography.Xml

Namespace Cryptography
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Base implementation of the Key interface
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    <ComVisible(True)> _
    <Guid("35BF4BDE-896D-4B0C-9DFB-4E5C2DD4F801")> _
    Public MustInherit Class KeyBase
        Implements IKeyBase

        ''' <summary>
        ''' Name and timestamp together make up the Id, and ParseId splits an Id back into them.
        ''' </summary>
        Protected Sub New(ByVal name As String, ByVal timestamp As DateTime)
            mName = name
            mTimestamp = timestamp
        End Sub

        ''' <summary>
        ''' Splits "name@timestamp" at the first "@". A name containing "@" therefore will not
        ''' round-trip. If there is no "@", or it is at position 0, the caller's name and timeStamp
        ''' are left unchanged. If the timestamp cannot be parsed, it becomes MinValue but the name
        ''' is still set.
        ''' </summary>
        Public Shared Sub ParseId(ByVal id As String, ByRef name As String, ByRef timeStamp As DateTime)
            If Not id Is Nothing AndAlso id.Length > 0 Then
                Dim atIndex As Integer = id.IndexOf("@")
                If atIndex > 0 Then
                    name = id.Substring(0, atIndex)
                    Try : timeStamp = XmlConvert.ToDateTime(id.Substring(atIndex + 1), XmlDateTimeSerializationMode.Local)
                    Catch ex As Exception : timeStamp = DateTime.MinValue
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Takes KeyName and KeyValue from inside KeyInfo, and the last occurrence wins. A missing
        ''' KeyName leaves name Nothing and timestamp MinValue. Element names compare
        ''' case-insensitively under Option Compare Text.
        ''' </summary>
        Public Shared Function KeyFactory(ByVal xmlKeyInfo As String) As KeyBase
            Dim name As String = Nothing
            Dim timeStamp As DateTime = DateTime.MinValue
            Dim value As String = Nothing

            Using reader As New Xml.ElementReader(xmlKeyInfo)
                While reader.Read
                    If reader.ParentElement = "KeyInfo" Then
                        If reader.CurrentElement = "KeyName" AndAlso reader.NodeType = XmlNodeType.Text Then
                            KeyBase.ParseId(reader.Text, name, timeStamp)
                        ElseIf reader.CurrentElement = "KeyValue" AndAlso reader.NodeType = XmlNodeType.Element Then
                            value = reader.ReadInnerXml
                        End If
                    End If
                End While
            End Using

            Return KeyFactory(name, timeStamp, value)
        End Function

        ''' <summary>
        ''' The first recognised element decides the key class, and the whole xmlKeyValue string is
        ''' passed to its constructor. If no element matches, InvalidOperationException is thrown.
        ''' </summary>
        Public Shared Function KeyFactory(ByVal name As String, ByVal timestamp As DateTime, ByVal xmlKeyValue As String) As KeyBase
            Using reader As New Xml.ElementReader(xmlKeyValue)

                While reader.Read
                    Select Case reader.CurrentElement
                        Case "AESKeyValue"
                            Return New RijndaelKey(name, timestamp, xmlKeyValue)
                        Case "DSAKeyValue"
                            Return New DsaKeyPair(name, timestamp, xmlKeyValue)
                        Case "HMACKeyValue"
                            Return New HmacKey(name, timestamp, xmlKeyValue)
                        Case "RSAKeyValue"
                            Return New RsaKeyPair(name, timestamp, xmlKeyValue)
                    End Select
                End While

            End Using

            Throw New InvalidOperationException("Error reading xml string")
        End Function

        ''' <summary>
        ''' There are at most three entries (encrypt, decrypt, sign or verify), which matches the
        ''' three-slot array. A key that can encrypt and decrypt but is not an ISigningKey gives
        ''' "Encrypt, Decrypt" with long names and ", ". No capabilities returns Nothing, and a null
        ''' key throws.
        ''' </summary>
        Public Shared Function GetCapabilitiesDescription(ByVal key As KeyBase, _
                                         ByVal longNames As Boolean, _
                                         ByVal delimiter As String) As String
            Dim capIndex As Integer = 0
            Dim capabilities(2) As String

            If key.CanEncrypt Then
                capabilities(capIndex) = IIf(longNames, "Encrypt", "E")
                capIndex += 1
            End If

            If key.CanDecrypt Then
                capabilities(capIndex) = IIf(longNames, "Decrypt", "D")
                capIndex += 1
            End If

            If TypeOf (key) Is ISigningKey Then
                If CType(key, ISigningKey).CanSign Then
                    capabilities(capIndex) = IIf(longNames, "Sign", "S")
                Else
                    capabilities(capIndex) = IIf(longNames, "Verify", "V")
                End If

                capIndex += 1
            End If

            If capIndex > 0 Then
                ' Trimming the unused slots keeps Join from adding trailing delimiters.
                ReDim Preserve capabilities(capIndex - 1)
                Return Join(capabilities, delimiter)
            End If
        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets unique identifier of the key
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        Public Overridable ReadOnly Property [Id]() As String
            Get
                ' This format is exactly what ParseId reads back: the name, then "@", then the
                ' timestamp in XML format with the local offset.
                Return mName & "@" & XmlConvert.ToString(mTimestamp, XmlDateTimeSerializationMode.Local)
            End Get
        End Property

        Private mName As String
        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets or sets the name (and e-mail of the owner of the key
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        Public Property Name() As String Implements IKeyBase.Name
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                mName = value
            End Set
        End Property

        ''' <summary>
        ''' MinValue stands for "no timestamp". ParseId also produces it when the timestamp text
        ''' cannot be parsed.
        ''' </summary>
        Private mTimestamp As Date = Date.MinValue
        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets the date this key was created
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        Public ReadOnly Property Timestamp() As Date Implements IKeyBase.Timestamp
            Get
                Return mTimestamp
            End Get
        End Property

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets the general category of algorithms
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        Public MustOverride ReadOnly Property AlgorithmCategory() As String Implements IKeyBase.AlgorithmCategory

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets the size of the key, in bits
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        Public MustOverride ReadOnly Property Size() As Integer Implements IKeyBase.Size

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Returns true if the data can be encrypted with this key
        ''' </summary>
        ''' <remarks>
        ''' For symmetric keys, this always returns True.
        ''' For asymmetric keys, this returns True for keys instances.
        ''' </remarks>
        ''' --------------------------------------------------------------------------------
        Public Overridable ReadOnly Property CanEncrypt() As Boolean Implements IKeyBase.CanEncrypt
            Get
                ' The base default is False. Subclasses that can encrypt override this, as
                ' RijndaelKey does.
                Return False
            End Get
        End Property

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Returns true if the data can be decrypted with this key
        ''' </summary>
        ''' <remarks>
        ''' For symmetric keys, this always returns True.
        ''' For asymmetric keys, this returns True for key pair instances.
        ''' </remarks>
        ''' --------------------------------------------------------------------------------
        Public Overridable ReadOnly Property CanDecrypt() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets a short name for the key
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        Public Overridable ReadOnly Property AlgorithmName( _
                                        ByVal acronym As Boolean) _
                                        As String
            Get
                ' The base members below throw NotSupportedException. Each subclass overrides only
                ' the operations it supports.
                Throw New NotSupportedException
            End Get
        End Property

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets an xml representation of the public key.
        ''' For private keys, if the key can be used for
        ''' both signing and decryption, then the xml
        ''' representation will include both public and
        ''' private keys.
        ''' </summary>
        ''' <returns>An XML representation of the key as a string</returns>
        ''' --------------------------------------------------------------------------------
        Public Overridable Overloads Function ToXmlString() As String
            Throw New NotSupportedException
        End Function


        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets an xml representation of the public key.
        ''' For private keys, if the key can be used for
        ''' both signing and decryption, then the xml
        ''' representation will include both public and
        ''' private keys.
        ''' </summary>
        ''' <returns>An XML representation of the key as a string</returns>
        ''' --------------------------------------------------------------------------------
        Public Overridable Overloads Function ToXmlString(ByVal [public] As Boolean) As String Implements IKeyBase.ToXmlString
            Throw New NotSupportedException
        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Encrypt the given data
        ''' </summary>
        ''' <param name="plaintextData">The data to be encrypted</param>
        ''' <returns>The encrypted data</returns>
        ''' --------------------------------------------------------------------------------
        Public Overridable Function Encrypt(ByVal plaintextData() As Byte) As Byte() Implements IKeyBase.Encrypt
            Throw New NotSupportedException
        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Decrypt the given data
        ''' </summary>
        ''' <param name="encryptedData">The data to be decrypted</param>
        ''' <returns>The decrypted data</returns>
        ''' --------------------------------------------------------------------------------
        Public Overridable Function Decrypt(ByVal encryptedData() As Byte) As Byte() Implements IKeyBase.Decrypt
            Throw New NotSupportedException
        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Return an xml representation of the key as a
        ''' KeyInfo object
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        Protected Friend Overridable Function GetXmlKeyInfo() As System.Security.Cryptography.Xml.KeyInfo
            ' Nothing means the key offers no KeyInfo form, so callers must handle Nothing.
            Return Nothing
        End Function

    End Class
End Namespace

Option Compare Text

Imports WeldeMex.Aceit.Util.Cryptography

Imports System.Xml

Namespace Xml
	''' <summary>
	''' Keeps the outcome of checking a signature against signing keys. Derived classes supply the
	''' signed text, the key check and the consistency test. This base records whether the last
	''' overwriting verification succeeded, and with which key.
	''' </summary>
	Public MustInherit Class SignatureBase
		Protected Const TagName As String = "Signature"

		Public Shared ReadOnly Property CanSignWith(ByVal key As Cryptography.ISigningKey) As Boolean
			Get
				Return key IsNot Nothing AndAlso key.CanSign
			End Get
		End Property

		''' <summary>
		''' A Nothing key, or one that does not implement ISigningKey, gives False.
		''' </summary>
		Public Shared ReadOnly Property CanSignWith(ByVal key As Cryptography.KeyBase) As Boolean
			Get
				If TypeOf key Is Cryptography.ISigningKey Then
					Return key IsNot Nothing AndAlso CType(key, Cryptography.ISigningKey).CanSign
				Else
					Return False
				End If
			End Get
		End Property

		Public MustOverride ReadOnly Property SignedContent() As String
		Public MustOverride Function Verify(ByVal key As Cryptography.ISigningKey) As Boolean

		''' <summary>
		''' Returns the first element node whose Name, prefix included, matches tag. The comparison
		''' is case-insensitive under Option Compare Text. Returns Nothing when no node matches.
		''' </summary>
		Protected Shared Function GetXmlElementByTag(ByVal xmlNodeList As XmlNodeList, ByVal tag As String) As XmlElement
			For Each node As XmlNode In xmlNodeList
				If TypeOf node Is XmlElement AndAlso node.Name = tag Then
					Return CType(node, XmlElement)
				End If
			Next
			Return Nothing
		End Function

		Private mIsValid As Boolean = True
		Private mIsVerified As Boolean
		Private mKey As Cryptography.ISigningKey

		Protected MustOverride ReadOnly Property IsConsistent() As Boolean

		''' <summary>
		''' A stored True still yields False while IsConsistent is False, so setting IsValid cannot
		''' make an inconsistent signature valid.
		''' </summary>
		Public Property IsValid() As Boolean
			Get
				Return mIsValid AndAlso IsConsistent
			End Get
			Set(ByVal value As Boolean)
				mIsValid = value
			End Set
		End Property
		Public ReadOnly Property IsVerified() As Boolean
			Get
				Return mIsVerified
			End Get
		End Property
		Public ReadOnly Property Key() As Cryptography.ISigningKey
			Get
				Return mKey
			End Get
		End Property

		''' <summary>
		''' Without overwrite, only the result is returned and the stored state stays as it was.
		''' With overwrite, success records the key and marks the signature verified. Failure clears
		''' that state only when the signature is consistent.
		''' </summary>
		Public Function Verify(ByVal key As Cryptography.ISigningKey, ByVal overwrite As Boolean) As Boolean
			If overwrite AndAlso IsConsistent Then mIsValid = True
			If Verify(key) Then
				If overwrite Then
					mIsValid = True
					mIsVerified = True
					mKey = key
				End If
				Return True
			Else
				If overwrite AndAlso IsConsistent Then
					mIsValid = False
					mIsVerified = False
					mKey = Nothing
				End If
				Return False
			End If
		End Function
		''' <summary>
		''' An inconsistent signature returns False without touching the state, even with overwrite.
		''' Keys are tried in enumeration order and the first match wins. An empty collection with
		''' overwrite clears the state and returns False. Each item must convert to ISigningKey, or
		''' the loop throws.
		''' </summary>
		Public Function Verify(ByVal keys As ICollection, ByVal overwrite As Boolean) As Boolean
			If IsConsistent Then
				If overwrite Then mIsValid = True
				For Each signingKey As Cryptography.ISigningKey In keys
					If Verify(signingKey) Then
						If overwrite Then
							mIsValid = True
							mIsVerified = True
							mKey = signingKey
						End If
						Return True
					End If
				Next
				If overwrite Then
					mIsValid = False
					mIsVerified = False
					mKey = Nothing
				End If
				Return False
			Else
				Return False
			End If
		End Function

	End Class

End Namespace

Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Xml

Namespace Xml
	''' <summary>Represents an enveloped digital signature in XML.</summary>
	Public Class EnvelopedSignature : Inherits SignatureBase

#Region " Methods: C14n Canonicalization "

		''' <summary>Takes an XML formatted string, rearranges items using C14n rules, signs the message and returns the signed message as an XML formatted string.</summary>
		Public Shared Function Sign(ByVal xmlString As String, ByVal key As Cryptography.ISigningKey) As String

			If SignatureBase.CanSignWith(key) = False Then Throw New InvalidOperationException("The provided key cannot be used for signing")

			'Make sure that the data is not already signed
			Dim document As New XmlDocument()
			document.LoadXml(xmlString)
			If SignatureBase.GetXmlElementByTag(document.DocumentElement.ChildNodes, TagName) IsNot Nothing Then
				Throw New InvalidOperationException("The data is already signed")
			End If

			' Perform a canonical transformation. We will use this for the digest
			' value calculation.
			Dim c14nTransform = New XmlDsigC14NTransform(False) ' False = don't include comments!
			c14nTransform.LoadInput(document)

			' Select a Hash algorithm
			'http://www.w3.org/2000/09/xmldsig#sha1
			Dim hashAlgorithmName As String = SignedXml.XmlDsigSHA1Url
			Dim sha1Hash = New SHA1CryptoServiceProvider()

			' Calculate the SHA1 hash of the canonicalized XML. Note that
			' there is a bug in .NET. The "hash.TransformFinalBlock (byte[0] 
			' array)" fails. Therefor we have to reads the hash w/o a CryptoStream.
			Dim outputStream As Stream = CType(c14nTransform.GetOutput(), Stream)
			Dim hashValue As Byte() = sha1Hash.ComputeHash(outputStream)

			Dim documentSignature = New Signature()

			With documentSignature

				' Define the signature. First canonicalization, then
				' the fact that we are using SHA1 digests. Note the call to the method
				' that determines the correct digest/pkc algo pair.
				.SignedInfo = New SignedInfo()
				With .SignedInfo
					.CanonicalizationMethod = c14nTransform.Algorithm
					.SignatureMethod = key.GetXmlSignatureMethod(sha1Hash)

					' Now we reference this document and say which transform
					' and hashing algorithm (no HMACSHA1 here!). The last one
					' is optional but speeds things up and is convenient later 
					' on when you copy the signature in a document. Some
					' applications won't copy it in a enveloping or detached
					' document but use fragment references.
					'
					' The document Id is the empty string, as we don't need a 
					' reference to it. The URI is only required when the 
					' reference is used by things like Manifests

					' Create a reference to be signed. Pass "" to specify that 
					' all of the current xml document should be signed
					Dim documentReference As New Reference()
					With documentReference

						' Note that the sequence of adding the transform is important:
						' we first remove the Signature element that we're going to add,
						' before canonicalizing the data and calculating the signature

						' Add an enveloped transformation to the reference.
						.Uri = String.Empty
						.AddTransform(New XmlDsigEnvelopedSignatureTransform(False))
						.DigestMethod = hashAlgorithmName
						.DigestValue = hashValue
					End With
					.AddReference(documentReference)
				End With

				' Sign the digest with the key
				.SignatureValue = key.Sign(Cryptography.HashAlgorithmEnum.SHA1, hashValue)

				If TypeOf key Is Cryptography.KeyBase Then
					.KeyInfo = CType(key, Cryptography.KeyBase).GetXmlKeyInfo()
				End If

			End With

			If (documentSignature IsNot Nothing) Then
				' append the signature to the original document
				Dim xmlSignature As XmlNode = document.ImportNode(documentSignature.GetXml(), True)
				document.DocumentElement.AppendChild(xmlSignature)
			End If

			'Output document as XML string
			Const indentFormat As Boolean = True
			Dim output As New StringWriter()
			Dim outputWriter As New XmlTextWriter(output)
			outputWriter.Formatting = If(indentFormat, Formatting.Indented, Formatting.None)
			document.WriteTo(outputWriter)

			Return output.ToString()
		End Function

		Public Sub New(ByVal xmlString As String)
			mSignedContent = xmlString
		End Sub

#End Region

#Region " Properties: Verification "

		Public Overrides ReadOnly Property SignedContent() As String
			Get
				Return mSignedContent
			End Get
		End Property

		Private mCurrentDigest As Byte()
		Private mSavedDigest As Byte()
		Private mSignature As Byte()
		Private mSignedContent As String

		Public ReadOnly Property Digest() As Byte()
			Get
				If mIsAnalyzed = False Then
					mIsAnalyzed = True
					AnalyzeSignature()
				End If
				Return mCurrentDigest
			End Get
		End Property
		Public ReadOnly Property Signature() As Byte()
			Get
				If mIsAnalyzed = False Then
					mIsAnalyzed = True
					AnalyzeSignature()
				End If
				Return mSignature
			End Get
		End Property

		Protected Overrides ReadOnly Property IsConsistent() As Boolean
			Get
				If mIsAnalyzed = False Then
					mIsAnalyzed = True
					AnalyzeSignature()
				End If
				Return Compare.CompareByteArrays(mCurrentDigest, mSavedDigest) = 0
			End Get
		End Property

		Public Overrides Function Verify(ByVal key As Cryptography.ISigningKey) As Boolean

			Dim normalizedSignature As Boolean

			If IsValid = True Then
				Try
					normalizedSignature = key.Verify(Cryptography.HashAlgorithmEnum.SHA1, mCurrentDigest, mSignature)
				Catch ex As Exception
					normalizedSignature = False
				End Try
			End If

			Return normalizedSignature
		End Function

		Private mIsAnalyzed As Boolean

		Private Sub AnalyzeSignature()
			' Analyzes the signature for correct canonicalization.

			' Load the document
			Dim document As New XmlDocument()
			document.LoadXml(mSignedContent)

			Dim xmlSignature As XmlElement = SignatureBase.GetXmlElementByTag(document.DocumentElement.ChildNodes, TagName)

			If xmlSignature IsNot Nothing Then
				' first part is to remove the element, this can be separated to a new document
				document.DocumentElement.RemoveChild(xmlSignature)

				' now load the signature
				Dim documentSignature As New Signature()
				documentSignature.LoadXml(xmlSignature)

				Dim digestReference As Reference = CType(documentSignature.SignedInfo.References(0), Reference)
				mSavedDigest = digestReference.DigestValue
				mSignature = documentSignature.SignatureValue

				' Calculate the digest of the contents
				Dim c14nTransform = New XmlDsigC14NTransform(False) ' False = don't include comments
				c14nTransform.LoadInput(document)

				Dim sha1Hash = New SHA1CryptoServiceProvider()
				Dim outputStream As Stream = CType(c14nTransform.GetOutput(), Stream)
				mCurrentDigest = sha1Hash.ComputeHash(outputStream)
			End If
		End Sub

#End Region

	End Class

End Namespace

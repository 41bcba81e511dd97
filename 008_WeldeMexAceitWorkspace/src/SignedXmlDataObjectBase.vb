Imports System.Text
Imports WeldeMex.Aceit.Util.Cryptography
Imports WeldeMex.Aceit.Util.Xml

Public MustInherit Class SignedXmlDataObjectBase
    Inherits XmlDataObjectBase

    ''' <summary>
    ''' GetXml calls this only when it has to rebuild the XML, and it signs the result when
    ''' mSigningKey can be used.
    ''' </summary>
    Public MustOverride Function GetUnsignedXml() As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(source As SourceBase)
        MyBase.New(source)
    End Sub

    Public Sub New(source As SourceBase, listenForSourceModifications As Boolean)
        MyBase.New(source, listenForSourceModifications)
    End Sub

    Private mSignature As SignatureBase
    Private mSigningKey As ISigningKey

    Public Overridable Property SigningKey As ISigningKey
        Get
            Return mSigningKey
        End Get
        Set(value As ISigningKey)
            mSigningKey = value
        End Set
    End Property

    ''' <summary>
    ''' The getter calls LoadSource(False, True) before returning mSignature, so reading this
    ''' property can load the source first.
    ''' </summary>
    Public ReadOnly Property Signature As SignatureBase
        Get
            LoadSource(False, True)
            Return mSignature
        End Get
    End Property

    ''' <summary>
    ''' The getter returns Nothing when there is no signature, because it falls through without a
    ''' Return.
    ''' </summary>
    Protected ReadOnly Property SignedContent As String
        Get
            Dim sig As SignatureBase = Me.Signature
            If sig IsNot Nothing Then
                Return sig.SignedContent
            End If
        End Get
    End Property

    ''' <summary>
    ''' This goes through Signature, so checking it can also trigger LoadSource.
    ''' </summary>
    Protected ReadOnly Property HasSignedContent As Boolean
        Get
            Return Not IsModified AndAlso (Me.Signature IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' The branches run in order. If the object is unmodified and a signature is attached, the
    ''' stored signed text is returned unchanged. If it is unmodified, not yet loaded and has a
    ''' source, the source text is decoded without loading. Otherwise the XML is rebuilt, and it is
    ''' signed only when CanSignWith accepts the key. The first branch reads mSignature directly, so
    ''' it never triggers a load.
    ''' </summary>
    Public NotOverridable Overrides Function GetXml() As String
        If Not Me.IsModified AndAlso mSignature IsNot Nothing Then
            Return mSignature.SignedContent
        ElseIf Not Me.IsModified AndAlso Not Me.HasLoadedSource AndAlso Me.Source IsNot Nothing Then
            Return Me.Source.GetData(Me.Encoding)
        Else
            Dim unsignedXml As String = GetUnsignedXml()
            If unsignedXml IsNot Nothing AndAlso SignatureBase.CanSignWith(mSigningKey) Then
                Return EnvelopedSignature.Sign(unsignedXml, mSigningKey)
            Else
                Return unsignedXml
            End If
        End If
    End Function

    ''' <summary>
    ''' The stored signature is parsed from xmlString, and the first branch of GetXml returns it
    ''' while the object is unmodified.
    ''' </summary>
    Protected Sub AttachSignature(xmlString As String)
        mSignature = New EnvelopedSignature(xmlString)
    End Sub

End Class

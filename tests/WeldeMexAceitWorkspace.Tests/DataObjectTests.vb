Imports System.IO
Imports System.Xml.Linq
Imports WeldeMex.Aceit.Util.Cryptography
Imports WeldeMex.Aceit.Workspace
Imports Xunit

Public Class DataObjectTests

    ''' <summary>
    ''' A signed data object of one value, the way the librarian's files are built on the base.
    ''' </summary>
    Private Class Note : Inherits SignedXmlDataObjectBase
        Private mText As String
        Private mIsModified As Boolean
        Public Sub New(ByVal source As SourceBase)
            MyBase.New(source, True)
        End Sub
        Public Property Text As String
            Get
                LoadSource(False, True)
                Return mText
            End Get
            Set(ByVal value As String)
                mText = value
                mIsModified = True
            End Set
        End Property
        Public Overrides ReadOnly Property IsModified As Boolean
            Get
                Return mIsModified
            End Get
        End Property
        Public Overrides Sub SetXml(ByVal xmlString As String)
            Dim note As XElement = XElement.Parse(xmlString)
            mText = note.@text
            mIsModified = False
            If note.Elements().Any(Function(e) e.Name.LocalName = "Signature") Then AttachSignature(xmlString)
        End Sub
        Public Overrides Function GetUnsignedXml() As String
            Return New XElement("note", New XAttribute("text", mText)).ToString()
        End Function
    End Class

    <Fact>
    Public Sub SignedDataObjectIsCommittedLoadedAndVerified()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim name As String = Path.Combine(folder, "note.xml")
        File.WriteAllText(name, "<note text=""draft""/>")
        Dim key As New HmacKey("librarian")

        Dim note As New Note(New Packager().Open(name))
        Assert.Equal("draft", note.Text)
        Assert.Null(note.Signature)
        note.Text = "final"
        note.SigningKey = key
        note.Commit()
        Assert.Contains("<Signature", File.ReadAllText(name))

        Dim reloaded As New Note(New Packager().Open(name))
        Assert.Equal("final", reloaded.Text)
        Assert.True(reloaded.Signature.Verify(key))
        Assert.False(reloaded.Signature.Verify(New HmacKey("someone else")))
        File.WriteAllText(name, File.ReadAllText(name).Replace("final", "forged"))
        Assert.False(New Note(New Packager().Open(name)).Signature.Verify(key))
    End Sub

End Class

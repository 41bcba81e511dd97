Imports System.IO
Imports System.Text
Imports WeldeMex.Aceit.Util.Cryptography
Imports WeldeMex.Aceit.Workspace
Imports Xunit

Public Class SourceTests

    Private ReadOnly mFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(mFolder)
    End Sub

    Private Function Texts(ByVal source As FileSource) As String()
        Return source.Children.Cast(Of FileSource)().Select(Function(c) c.Name & "=" & If(c.Type = SourceTypeEnum.File, c.GetData(TextEncodingEnum.UTF8), "[" & String.Join(",", Texts(c)) & "]")).OrderBy(Function(s) s).ToArray()
    End Function

    <Fact>
    Public Sub ArchiveIsWrittenAndReadBackThroughThePackager()
        Dim name As String = Path.Combine(mFolder, "estimate.aceit")
        Dim packager As New Packager()
        Dim archive As FileSource = packager.Open(name, SourceTypeEnum.Archive)
        archive.Open("session.xml", SourceTypeEnum.File).SetData("<session/>", TextEncodingEnum.UTF8)
        archive.Open("Libraries", SourceTypeEnum.Folder).Open("rates.lib", SourceTypeEnum.File).SetData("1.02", TextEncodingEnum.UTF8)
        archive.Commit(False)
        Assert.True(File.Exists(name))
        Assert.Same(archive, packager.Open(name))

        Dim reopened As FileSource = New Packager().Open(name)
        Assert.Equal(SourceTypeEnum.Archive, reopened.Type)
        Assert.Equal({"Libraries=[rates.lib=1.02]", "session.xml=<session/>"}, Texts(reopened))
        reopened.Open("session.xml", SourceTypeEnum.File).SetData("<session v=""2""/>", TextEncodingEnum.UTF8)
        reopened.Commit(False)
        Assert.Equal("<session v=""2""/>", New Packager().Open(name).Open("session.xml", SourceTypeEnum.File).GetData(TextEncodingEnum.UTF8))
    End Sub

    <Fact>
    Public Sub ArchiveCommitThatCannotWriteTheFileFails()
        Dim name As String = Path.Combine(mFolder, "held.aceit")
        Dim archive As FileSource = New Packager().Open(name, SourceTypeEnum.Archive)
        archive.Open("session.xml", SourceTypeEnum.File).SetData("<session/>", TextEncodingEnum.UTF8)
        archive.Commit(False)
        archive.Open("session.xml", SourceTypeEnum.File).SetData("<session v=""2""/>", TextEncodingEnum.UTF8)
        Using held As New FileStream(name, FileMode.Open, FileAccess.Read, FileShare.Read)
            Assert.Throws(Of WeldeMex.Aceit.Util.RethrownException)(Sub() archive.Commit(False))
        End Using
        archive.Commit(False)
        Assert.Equal("<session v=""2""/>", New Packager().Open(name).Open("session.xml", SourceTypeEnum.File).GetData(TextEncodingEnum.UTF8))
    End Sub

    <Fact>
    Public Sub FolderCommitWithAChildThatCannotBeWrittenFails()
        Dim folder As FileSource = New Packager().Open(Path.Combine(mFolder, "Work"), SourceTypeEnum.Folder)
        folder.Open("a.txt", SourceTypeEnum.File).SetData("alpha", TextEncodingEnum.ASCII)
        folder.Open("b.txt", SourceTypeEnum.File).SetData("beta", TextEncodingEnum.ASCII)
        Directory.CreateDirectory(Path.Combine(mFolder, "Work", "a.txt"))
        Assert.Throws(Of WeldeMex.Aceit.Util.RethrownException)(Sub() folder.Commit(False))
        Assert.Equal("beta", File.ReadAllText(Path.Combine(mFolder, "Work", "b.txt")))
    End Sub

    <Fact>
    Public Sub FolderAndFileSourcesWriteTheDisk()
        Dim folder As FileSource = New Packager().Open(Path.Combine(mFolder, "Work"), SourceTypeEnum.Folder)
        folder.Open("a.txt", SourceTypeEnum.File).SetData(Encoding.ASCII.GetBytes("alpha"))
        folder.Commit(False)
        Assert.Equal("alpha", File.ReadAllText(Path.Combine(mFolder, "Work", "a.txt")))

        Dim plain As FileSource = New Packager().Open(Path.Combine(mFolder, "Work", "a.txt"))
        Assert.Equal(SourceTypeEnum.File, plain.Type)
        plain.SetData("beta", TextEncodingEnum.ASCII)
        Assert.True(plain.IsModified)
        plain.Revert()
        Assert.Equal("alpha", plain.GetData(TextEncodingEnum.ASCII))
        File.WriteAllText(Path.Combine(mFolder, "in.txt"), "imported")
        plain.ImportFile(Path.Combine(mFolder, "in.txt"))
        plain.Commit(False)
        plain.ExportFile(Path.Combine(mFolder, "out.txt"))
        Assert.Equal("imported", File.ReadAllText(Path.Combine(mFolder, "Work", "a.txt")))
        Assert.Equal("imported", File.ReadAllText(Path.Combine(mFolder, "out.txt")))
        Assert.Equal(DataStatusEnum.NotApplicable, folder.GetDataStatus())
        Assert.Throws(Of InvalidOperationException)(Sub() folder.SetData(New Byte() {1}))
    End Sub

    <Fact>
    Public Sub CopiesAndCommitAsKeepTheOriginalAsItWas()
        Dim name As String = Path.Combine(mFolder, "base.zip")
        Dim archive As FileSource = New Packager().Open(name, SourceTypeEnum.Archive)
        archive.Open("wbs.xml", SourceTypeEnum.File).SetData("<wbs/>", TextEncodingEnum.UTF8)
        archive.Commit(False)

        Dim copy As FileSource = New Packager().Open(name).CopyAs(Path.Combine(mFolder, "copy.zip"))
        copy.Open("notes.txt", SourceTypeEnum.File).SetData("n", TextEncodingEnum.UTF8)
        copy.Commit(False)
        Dim other As FileSource = New Packager().Open(name)
        other.CommitAs(Path.Combine(mFolder, "moved.definitions"))

        Assert.Equal({"wbs.xml=<wbs/>"}, Texts(New Packager().Open(name)))
        Assert.Equal({"notes.txt=n", "wbs.xml=<wbs/>"}, Texts(New Packager().Open(Path.Combine(mFolder, "copy.zip"))))
        Assert.Equal({"wbs.xml=<wbs/>"}, Texts(New Packager().Open(Path.Combine(mFolder, "moved.definitions"))))
        Dim unsaved As FileSource = CType(archive.Copy(), FileSource)
        Assert.True(unsaved.IsModified)
        Assert.Equal("", unsaved.Path)
    End Sub

    <Fact>
    Public Sub PasswordKeysEncryptArchiveEntries()
        Dim name As String = Path.Combine(mFolder, "secret.archive")
        Dim archive As FileSource = New Packager().Open(name, SourceTypeEnum.Archive)
        archive.EncryptionKey = New PasswordKey("user", Date.Now, "s3cret")
        archive.Open("costs.xml", SourceTypeEnum.File).SetData("<costs/>", TextEncodingEnum.UTF8)
        archive.Commit(False)

        Dim wrong As FileSource = New Packager().Open(name)
        wrong.DecryptionKey = New PasswordKey("user", Date.Now, "wrong")
        Dim locked As FileSource = wrong.Open("costs.xml", SourceTypeEnum.File)
        Assert.Equal(TriState.True, locked.IsEncrypted)
        Assert.Equal(DataStatusEnum.PasswordRequired, locked.GetDataStatus())

        Dim reopened As FileSource = New Packager().Open(name)
        reopened.DecryptionKey = New PasswordKey("user", Date.Now, "s3cret")
        Assert.Equal("<costs/>", reopened.Open("costs.xml", SourceTypeEnum.File).GetData(TextEncodingEnum.UTF8))
        Assert.Same(reopened.DecryptionKey, reopened.EncryptionKey)
    End Sub

End Class

Imports System.IO
Imports System.Text
Imports WeldeMex.Aceit.AcesFile
Imports Xunit

Public Class AcesFileTests
    Private ReadOnly mFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())

    Private Function NewPath() As String
        Directory.CreateDirectory(mFolder)
        Return Path.Combine(mFolder, Guid.NewGuid().ToString() & ".aces")
    End Function

    <Fact>
    Public Sub FilesAddedRenamedAndDeletedSurviveSaveAndReopen()
        Dim name As String = NewPath()
        Dim library As New AcesLibrary()
        Dim aces As AcesFile = library.Open(name, String.Empty)
        Assert.True(aces.WriteFileContent("estimate.xml", "<estimate/>", FileCategoryEnum.SessionFiles))
        Assert.True(aces.SetData("notes.txt", Encoding.ASCII.GetBytes("n"), FileCategoryEnum.AttachedFiles))
        Assert.True(aces.SetData("gone.txt", Encoding.ASCII.GetBytes("g"), FileCategoryEnum.AttachedFiles))
        Assert.True(aces.DeleteFile("gone.txt"))
        Assert.True(aces.RenameFile("notes.txt", "readme.txt"))
        Assert.True(aces.Save())
        library.Close(name)

        aces = library.Open(name, String.Empty)
        Assert.Equal({"estimate.xml"}, aces.GetFileListByType(FileCategoryEnum.SessionFiles))
        Assert.Equal({"readme.txt"}, aces.GetFileListByType(FileCategoryEnum.AttachedFiles))
        Assert.Equal("<estimate/>", aces.GetFileContent("estimate.xml"))
        library.Close(name)
    End Sub

    <Fact>
    Public Sub UserPasswordProtectsTheFileAndBlankPasswordIsRefused()
        Dim name As String = NewPath()
        Dim library As New AcesLibrary()
        Dim aces As AcesFile = library.Open(name, String.Empty)
        aces.WriteFileContent("estimate.xml", "<secret/>", FileCategoryEnum.SessionFiles)
        Assert.Equal(ModifyProtectionStatusEnum.Failed, aces.ModifyProtection(ProtectionLevelEnum.UserPassword, String.Empty))
        Assert.Equal(ModifyProtectionStatusEnum.Success, aces.ModifyProtection(ProtectionLevelEnum.UserPassword, "pass1"))
        Assert.True(aces.SaveAs(name))
        library.Close(name)

        Assert.DoesNotContain("<secret/>", File.ReadAllText(name))
        aces = library.Open(name, "pass1")
        Assert.True(aces.IsEncrypted)
        Assert.Equal("<secret/>", aces.GetFileContent("estimate.xml"))
        library.Close(name)
    End Sub

    <Fact>
    Public Sub UnsavedWorkLeftInTheTempFolderIsRecovered()
        Dim name As String = NewPath()
        Dim library As New AcesLibrary()
        Dim aces As AcesFile = library.Open(name, String.Empty)
        aces.WriteFileContent("estimate.xml", "<v1/>", FileCategoryEnum.SessionFiles)
        aces.Save()
        library.Close(name)

        aces = library.Open(name, String.Empty)
        Dim workingCopy As String = Path.Combine(aces.TempFileFolder, Path.GetFileName(name))
        Threading.Thread.Sleep(20)
        aces.WriteFileContent("estimate.xml", "<v2/>", FileCategoryEnum.SessionFiles)
        library.Close(name, keepTempFiles:=True)

        Assert.False(AcesFile.HasContentToRecover(name))
        Dim recovered As AcesFile = library.RecoverAndOpen(workingCopy)
        Assert.NotNull(recovered)
        Assert.Equal("<v2/>", recovered.GetFileContent("estimate.xml"))
        library.Close(workingCopy)
    End Sub

    <Fact>
    Public Sub SavedFileRenamedToAnAccentedNameKeepsItsData()
        Dim name As String = NewPath()
        Dim library As New AcesLibrary()
        Dim aces As AcesFile = library.Open(name, String.Empty)
        aces.WriteFileContent("first.txt", "first", FileCategoryEnum.AttachedFiles)
        aces.WriteFileContent("notes.txt", "notes", FileCategoryEnum.AttachedFiles)
        aces.Save()
        library.Close(name)

        aces = library.Open(name, String.Empty)
        Assert.True(aces.RenameFile("notes.txt", "résumé.txt"))
        Assert.Equal("notes", aces.GetFileContent("résumé.txt"))
        aces.Save()
        library.Close(name)

        aces = library.Open(name, String.Empty)
        Assert.Equal("notes", aces.GetFileContent("résumé.txt"))
        library.Close(name)
    End Sub

    <Fact>
    Public Sub RemovingProtectionWithAWrongPasswordFailsAndKeepsTheLevel()
        Dim name As String = NewPath()
        Dim library As New AcesLibrary()
        Dim aces As AcesFile = library.Open(name, String.Empty)
        aces.WriteFileContent("estimate.xml", "<secret/>", FileCategoryEnum.SessionFiles)
        aces.ModifyProtection(ProtectionLevelEnum.UserPassword, "pass1")
        aces.SaveAs(name)
        library.Close(name)

        aces = library.Open(name, "wrong")
        Assert.Equal(ModifyProtectionStatusEnum.Failed, aces.ModifyProtection(ProtectionLevelEnum.None, String.Empty))
        Assert.Equal(ProtectionLevelEnum.UserPassword, aces.ProtectionLevel)
        library.Close(name)
    End Sub
End Class

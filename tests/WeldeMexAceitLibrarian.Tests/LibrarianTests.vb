Imports System.IO
Imports WeldeMex.Aceit.Librarian
Imports WeldeMex.Aceit.Librarian.Wbs
Imports WeldeMex.Aceit.Workspace
Imports Xunit

Public Class LibrarianTests

    <Fact>
    Public Sub LibrarianOpensTheSystemAndUserLibraryHierarchies()
        Using f As New Fixture()
            Dim roots As LibraryCollection = f.Librarian.Libraries
            Assert.Equal(2, roots.Count)
            Dim system As Library = roots(0), user As Library = roots(1)
            Assert.True(system.IsSystem)
            Assert.False(user.IsSystem)
            Assert.Equal("{\rtf1 System libraries}", system.Definition.Content)
            Assert.IsType(Of Inflation.InflationLibrary)(system.Libraries.Find("Inflation"))
            Assert.IsType(Of Methodology.MethodologyLibrary)(system.Libraries.Find("methodology"))
            Dim wbs As Library = system.Libraries.Find("WBS")
            Assert.IsType(Of DefinitionLibrary)(wbs.Libraries.Find("Definitions"))
            Assert.Same(system, wbs.Owner)
            Assert.True(f.Librarian.IsSystemSource(wbs.Source))
            Assert.False(f.Librarian.IsSystemSource(user.Libraries(0).Source))
        End Using
    End Sub

    <Fact>
    Public Sub DepthAndAncestorsBoundTheLibrariesSearched()
        Using f As New Fixture()
            Dim system As Library = f.Librarian.Libraries(0)
            Dim wbs As Library = system.Libraries.Find("WBS")
            Assert.Equal(3, New LibraryCollection(system, 1).Count)
            Assert.Equal(5, New LibraryCollection(system, 2).Count)
            Assert.Equal(0, New LibraryCollection(system, 0).Count)
            ' From the WBS library's children upwards: Definitions, then WBS and the system root.
            Dim withAncestors As New LibraryCollection(wbs, 1, True)
            Assert.Equal(3, withAncestors.Count)
            Assert.Contains(system, withAncestors)
            Assert.Equal(1, WbsLibrary.GetLibraries(f.Librarian.Libraries(1)).Count)
        End Using
    End Sub

    <Fact>
    Public Sub UserLibraryIsSavedAndReadBack()
        Using f As New Fixture()
            Dim user As Library = f.Librarian.Libraries(1)
            Dim methodology As New Methodology.MethodologyLibrary("Methodology", user)
            user.Libraries.Add(methodology)
            methodology.Definition.Content = "{\rtf1 Ships}"
            methodology.Cers.Add(New Methodology.Cer(methodology, "<cer-item description=""Hull"" equation=""3*Length""/>"))
            user.Commit()
            Assert.True(File.Exists(Path.Combine(f.Root, "User", "Methodology", "library.methodology")))
            Dim reread As New AceitLibrarian(New Packager())
            reread.SystemLibrariesPath = String.Empty
            reread.UserLibrariesPath = Path.Combine(f.Root, "User")
            reread.CustomSharedPath = String.Empty
            Dim again As Methodology.MethodologyLibrary = Assert.IsType(Of Methodology.MethodologyLibrary)(reread.Libraries(0).Libraries.Find("Methodology"))
            Assert.Equal("{\rtf1 Ships}", again.Definition.Content)
            Assert.Equal("Hull", again.Cers(0).Description)
            Assert.False(again.IsSystem)
        End Using
    End Sub

    <Fact>
    Public Sub DefinitionClearedBeforeItIsReadStaysCleared()
        Using f As New Fixture()
            f.Write("User\library.rtf", "{\rtf1 Ships}")
            f.Librarian.Libraries(1).Definition.Content = Nothing
            f.Librarian.Libraries(1).Commit()
            Assert.False(File.Exists(Path.Combine(f.Root, "User", "library.rtf")))
        End Using
    End Sub

    <Fact>
    Public Sub CloneKeepsTheUnsavedEditsOfASignedMethodology()
        Using f As New Fixture()
            f.Write("User\Methodology\library.methodology", WeldeMex.Aceit.Util.Xml.EnvelopedSignature.Sign(
                    "<methodology><cers><cer-item description=""Hull"" equation=""3*Length""/></cers></methodology>", New WeldeMex.Aceit.Util.Cryptography.DsaKeyPair("test")))
            Dim methodology As Methodology.MethodologyLibrary = DirectCast(f.Librarian.Libraries(1).Libraries.Find("Methodology"), Methodology.MethodologyLibrary)
            methodology.Cers.Add(New Methodology.Cer(methodology, "<cer-item description=""Deck"" equation=""2*Length""/>"))
            methodology.Clone()
            f.Librarian.Libraries(1).Commit()
            Assert.Contains("Deck", File.ReadAllText(Path.Combine(f.Root, "User", "Methodology", "library.methodology")))
        End Using
    End Sub

    <Fact>
    Public Sub LibrariesNeedAPackager()
        Assert.Throws(Of InvalidOperationException)(Function() New AceitLibrarian().Libraries)
    End Sub

End Class

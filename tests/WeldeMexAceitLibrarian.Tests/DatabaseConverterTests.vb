Imports System.IO
Imports WeldeMex.Aceit.Librarian
Imports WeldeMex.Aceit.Util
Imports Xunit

Public Class DatabaseConverterTests

    ' The conversion itself reads the 7.x databases through the "TRI ODBC" data source, which is
    ' not to be had here; the choice of system or custom database is made from the files alone.
    <Fact>
    Public Sub DatabaseKindIsTakenFromItsFiles()
        Using f As New Fixture()
            f.Write("Sys\ace.db", "")
            f.Write("Custom\custom.db", "")
            Directory.CreateDirectory(Path.Combine(f.Root, "Empty"))
            Assert.True(New DatabaseConverter(Path.Combine(f.Root, "Sys")).IsSystem)
            Assert.False(New DatabaseConverter(Path.Combine(f.Root, "Custom")).IsSystem)
            Assert.False(New DatabaseConverter(Path.Combine(f.Root, "other", "SHARECUS.DB")).IsSystem)
            Assert.False(New DatabaseConverter(Path.Combine(f.Root, "Sys"), TriState.False).IsSystem)
            Assert.ThrowsAny(Of Exception)(Function() New DatabaseConverter(Path.Combine(f.Root, "Empty")))
        End Using
    End Sub

End Class

Imports System.IO
Imports WeldeMex.Aceit.Util.Settings
Imports Xunit

<Collection("Registry")>
Public Class SettingsTests

    <Fact>
    Public Sub OptionsFileKeepsFormPlacesAndCategoriesItDoesNotKnow()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "user.xml"),
            "<Options Version=""8.0""><Inflation><Forms><Main Location=""10,20"" Size=""300,400""/></Forms>" &
            "<Tools><Grid><Data Width=""5""/></Grid></Tools></Inflation></Options>")

        Dim options As New OptionsCollection(folder) With {.ElementName = "Inflation", .CurrentVersion = "8.1"}
        options.Load()
        Dim main As FormOptions = OptionsBase.FindOptions(Of FormOptions)(options, FormOptions.CategoryName, "Main")
        Assert.Equal("8.0", options.FileVersion)
        Assert.Equal(New System.Drawing.Point(10, 20), main.Location)
        main.Location = New System.Drawing.Point(30, 40)
        options.Save()

        Dim reloaded As New OptionsCollection(folder) With {.ElementName = "Inflation"}
        reloaded.Load()
        Dim saved As FormOptions = OptionsBase.FindOptions(Of FormOptions)(reloaded, FormOptions.CategoryName, "Main")
        Assert.Equal(New System.Drawing.Point(30, 40), saved.Location)
        Assert.Contains("Width=""5""", File.ReadAllText(Path.Combine(folder, "user.xml")))
        Assert.Contains("Size=""300,400""", File.ReadAllText(Path.Combine(folder, "user.xml")))
    End Sub

End Class

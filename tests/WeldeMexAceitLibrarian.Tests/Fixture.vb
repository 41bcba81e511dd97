Imports System.IO
Imports WeldeMex.Aceit.Librarian
Imports WeldeMex.Aceit.Workspace

''' <summary>
''' A system and a user libraries folder, written as the .lib data files the libraries read
''' (library.wbs, library.methodology, *.appropriations, *.expansions, definitions as *.rtf).
''' </summary>
Public Class Fixture
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "lib" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Librarian As AceitLibrarian

    Public Const Appropriations As String =
        "<appropriations description=""Test indices"" table=""TEST 2020"" revision=""2020-01-01"">" &
        "<appropriation code=""3600"" term=""RDTE"" name=""Research"" base-year=""2020"" composite-rates-method=""ArmyOutlay"">" &
        "<inflation><inflation-rates year=""2020"" compound=""1""/><inflation-rates year=""2021"" escalation=""1.1""/><inflation-rates year=""2022"" escalation=""1.1""/></inflation>" &
        "<outlay-profile><outlay-rates year=""2020"" values=""0.5 0.5""/></outlay-profile></appropriation>" &
        "<appropriation code=""3010"" term=""APAF"" name=""Aircraft"" base-year=""2020"">" &
        "<inflation><inflation-rates year=""2020"" compound=""1"" composite=""1.05""/><inflation-rates year=""2021"" compound=""1.02"" composite=""1.08""/></inflation></appropriation>" &
        "<appropriation code=""3080"" term=""OPAF"" name=""Other"" base-year=""2020"" annual-escalation=""1.05""/>" &
        "</appropriations>"

    Public Sub New()
        Write("System\library.rtf", "{\rtf1 System libraries}")
        Write("System\Inflation\Test.appropriations", Appropriations)
        Write("System\Methodology\library.methodology",
              "<methodology><cers>" &
              "<cer-item description=""Airframe"" definition-keyword=""AF"" equation=""A*Weight^B"" phase-codes=""D P"" subject-keywords=""AIR"" FiscalYear=""2020"" Units=""1000""/>" &
              "<cer-group description=""Avionics""><cer-item description=""Radar"" definition-keyword=""RD"" equation=""2*Power"" FiscalYear=""2021""/></cer-group>" &
              "</cers></methodology>")
        Write("System\Methodology\Definitions\AF.rtf", "{\rtf1 Airframe cost}")
        Write("System\WBS\library.wbs",
              "<wbs><expansions><expansion description=""Air Vehicle"" expansion-id=""AV"" definition-keyword=""AVK"" phase-code=""D""/></expansions>" &
              "<variables><variable name=""WT"" description=""Weight"" definition-keyword=""WTK"" Units=""1000""/></variables>" &
              "<phases><phase code=""D"" description=""Development""/><phase code=""P"" description=""Production""/></phases>" &
              "<subjects><subject keyword=""AIR"" description=""Aircraft""/></subjects></wbs>")
        Write("System\WBS\Missile.expansions", "<expansions><expansion description=""Seeker"" expansion-id=""SK""/></expansions>")
        Write("System\WBS\Definitions\AVK.rtf", "{\rtf1 Air vehicle}")
        Write("User\WBS\library.wbs",
              "<wbs><phases><phase code=""O"" description=""Operations""/></phases><subjects><subject keyword=""SEA"" description=""Ships""/></subjects></wbs>")
        Librarian = New AceitLibrarian(New Packager())
        Librarian.SystemLibrariesPath = Path.Combine(Root, "System")
        Librarian.UserLibrariesPath = Path.Combine(Root, "User")
        Librarian.CustomSharedPath = String.Empty
    End Sub

    Public Sub Write(name As String, text As String)
        Dim fullName As String = Path.Combine(Root, name.Replace("\"c, Path.DirectorySeparatorChar))
        Directory.CreateDirectory(Path.GetDirectoryName(fullName))
        File.WriteAllText(fullName, text)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
    End Sub

End Class

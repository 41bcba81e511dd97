Imports System.IO
Imports System.Reflection
Imports System.Reflection.Emit
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Macros
Imports WeldeMex.Aceit.Util.Rtf
Imports Xunit
Imports Strings = WeldeMex.Aceit.Util.Strings
Imports Math = WeldeMex.Aceit.Util.Math

Public Class HelpersTests

    <Fact>
    Public Sub MacroCommandsRunTheirHandlersByName()
        Dim manager As New CommandEventManager()
        Dim received As Object() = Nothing
        manager.RegisterAction("Inflate", Sub(sender, e)
                                              received = e.Arguments
                                              e.Cancel = CStr(e.Arguments(0)) = "stop"
                                          End Sub)
        manager.RegisterAction("Cancelled", Sub(sender, e) Throw New UserCanceledException())
        Assert.True(manager.Run("INFLATE", {"go", 2024}))
        Assert.Equal(2024, received(1))
        Assert.False(manager.Run("Inflate", {"stop"}))
        Assert.False(manager.Run("Cancelled", Nothing))
        Assert.False(manager.Run("Unknown", Nothing))
        manager.UnregisterAction("inflate")
        Assert.Null(manager.Find("Inflate"))
        Assert.Throws(Of ArgumentException)(Function() manager.Run("", Nothing))
    End Sub

    <Fact>
    Public Sub RtfWriterProducesTextFontsAndTables()
        Dim table As New RtfTable()
        table.SetSize(1, 2)
        table(0, 0).Section = New RtfSection() With {.SectionType = SectionTypeEnum.rtfSecTypeText, .Text = "Labor"}
        table(0, 1).Section = New RtfSection() With {.SectionType = SectionTypeEnum.rtfSecTypeText, .Text = "1200"}
        Dim part As New RtfDocument()
        part.AddText("Totals", ValueSettingEnum.rtfValueOn, FontName:="Arial")
        part.AddTable(table)
        Dim document As New RtfDocument()
        document.AddText("Estimate")
        document.AddDocument(part)
        Dim rtf As String = document.RichText
        Assert.StartsWith("{\rtf1", rtf)
        Assert.Contains("Arial", rtf)
        Assert.Contains("\b \itap0 Totals", rtf)
        Using box As New Windows.Forms.RichTextBox()
            box.Rtf = rtf
            Assert.Contains("Estimate", box.Text)
            Assert.Contains("Labor", box.Text)
            Assert.Contains("1200", box.Text)
        End Using
        Dim imported As New RtfDocument()
        imported.AddText("Title")
        imported.AddRichText("{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0 Labor\par}", TranslationModeEnum.rtfTranslateAll, 0)
        Assert.Equal({"Labor", "Title"}, imported.Sections.Select(Function(section) section.Text))
    End Sub

    <Fact>
    Public Sub LogIndentsAndWritesItsFile()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim log As New Log(folder, "run.log")
        log.Append("start {0}", 1)
        log.AppendIndented("step {0}", 2)
        log.Append("bad {0} {1}", 1)
        Assert.Equal("start 1", log.List(0))
        Assert.Equal("    step 2", log.List(1))
        Assert.Contains("FormatException", log.List(2))
        Assert.Equal({"start 1", "    step 2"}, File.ReadAllLines(Path.Combine(folder, "run.log")).Take(2))
        Dim silent As New Log(Log.ModeEnum.None)
        silent.Append("x")
        Assert.Empty(silent.List)
    End Sub

    <Fact>
    Public Sub StringAndFileHelpersBuildNamesAndPaths()
        Assert.Equal("SOFTWARE\WeldeMex\License", Strings.AutoJoin("\", "SOFTWARE\", " WeldeMex", "", "\License"))
        Assert.Equal("Copy (3) of Plan", Strings.GetCopyName("Plan", {"Plan", "Copy of Plan", "Copy (2) of Plan"}))
        Assert.Equal({"a", "b,c", ""}, Strings.ParseCsvString("a,""b,c"","))
        Assert.True(Strings.StartsWith("WeldeMex.Aceit.Util", "weldemex."))
        Assert.Equal("Util", Strings.TrimFromFirst(Strings.TrimPrefix("WeldeMex.Util(x)", "WeldeMex."), "("))
        Assert.Equal("ab", Files.StripIllegalCharacters("a<>b"))
        Assert.Equal("&con", Files.DecodeName(Files.EncodeName("&con")))
        Dim name As String = Nothing, folder As String = Nothing
        Files.SplitNameAndPath(Path.Combine("data", "rates.xml"), folder, name)
        Assert.Equal("rates.xml", name)
        Assert.True(Files.CanWriteFiles(Path.GetTempPath()))
    End Sub

    <Fact>
    Public Sub MathAndMatrixHelpersCompute()
        Dim values() As Double = {1, 3}
        Assert.True(Math.Prorate(values, 8))
        Assert.Equal({2.0, 6.0}, values)
        Assert.Throws(Of InvalidOperationException)(Function() Math.Prorate({2.0, -2.0}, 1))
        Dim inverse As Double(,) = Math.Inverse(New Double(,) {{2, 0}, {0, 4}})
        Assert.Equal(0.25, inverse(1, 1))
        Assert.Throws(Of UserException)(Function() Math.Inverse(New Double(,) {{0, 1, 1}, {1, 0, 0}, {0, 1, 1}}))
        Assert.Equal({4.0, 5.0}, Math.Multiply({Double.NaN}, {4.0, 5.0}))
        Assert.Equal(5, Math.LimitRange(9, 1, 5))
        Dim grid As New Matrix(Of String)("-")
        grid.RowCount = 2
        grid.ColumnCount = 2
        grid.Text(1, 0) = "x"
        Assert.Equal({"-", "x"}, grid.Column(0))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() grid(2, 0))
    End Sub

    <Fact>
    Public Sub SxSLoaderLoadsTheLibraryOfThisProcessBitness()
        Dim folder As String = Path.Combine(Files.GetLocalPath(), "sxs" & IntPtr.Size * 8)
        Directory.CreateDirectory(folder)
        Dim builder As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("SxSProbe"), AssemblyBuilderAccess.Save, folder)
        builder.DefineDynamicModule("SxSProbe", "SxSProbe.dll").DefineType("Probe", TypeAttributes.Public).CreateType()
        builder.Save("SxSProbe.dll")
        SxSLoader.Attach(False, New SxSLoader.SxSAssembly("SxSProbe", Path.Combine("sxs32", "SxSProbe.dll"), Path.Combine("sxs64", "SxSProbe.dll")))
        Dim loaded As Assembly = Assembly.Load("SxSProbe, Version=0.0.0.0")
        Assert.Equal(Path.Combine(folder, "SxSProbe.dll"), loaded.Location)
        Assert.Throws(Of FileNotFoundException)(Function() Assembly.Load("NoSuchLibrary"))
    End Sub

End Class

Imports System.IO
Imports System.Reflection
Imports WeldeMex.Aceit.Librarian
Imports WeldeMex.Aceit.Librarian.Inflation
Imports WeldeMex.Aceit.Util.Cryptography
Imports WeldeMex.Aceit.Workspace
Imports Xunit

Public Class InflationTests

    Private Shared Function ActiveCache(f As Fixture) As AppropriationCache
        Dim cache As New AppropriationCache()
        For Each table As InflationTable In New InflationLibrarian().GetInflationTables(f.Librarian, -1, False)
            cache.ActiveTables.Add(table)
        Next
        Return cache
    End Function

    <Fact>
    Public Sub AppropriationIsFoundAndInflatedByEachMethod()
        Using f As New Fixture()
            Dim cache As AppropriationCache = ActiveCache(f)
            Assert.Equal("TEST 2020", cache.ActiveTables(0).Name)
            Assert.Equal("Test", cache.ActiveTables(0).InflationSets(0).Name)
            Assert.Null(cache.FindAppropriation(3600))
            Assert.Equal("Research", cache.FindAppropriation(3600, True).Name)
            ' RDTE: compound 1, 1.1, 1.21 (2023 carries 1.1 on); Army outlay composite 0.5/0.5.
            Assert.Equal(121.0, cache.InflateByCode(3600, 100, 2020, 2022, InflationMethodEnum.ByToBy), 6)
            Assert.Equal(127.05, cache.InflateByCode(3600, 100, 2020, 2022, InflationMethodEnum.ByToTy), 6)
            Assert.Equal(121.0 / 1.05, cache.InflateByCode(3600, 100, 2020, 2022, InflationMethodEnum.TyToBy), 6)
            Assert.Equal(121.0, cache.InflateByCode(3600, 100, 2020, 2022, InflationMethodEnum.TyToTy), 6)
            ' Used appropriations are kept in the cache; APAF uses its table's direct composite rates.
            Assert.NotNull(cache.FindAppropriation(3600))
            Assert.Equal(100 * 1.08 / 1.05, cache.InflateByTerm("APAF", 100, 2020, 2021, InflationMethodEnum.TyToTy), 6)
        End Using
    End Sub

    <Fact>
    Public Sub AnnualEscalationExtendsRatesAndMissingRatesFail()
        Using f As New Fixture()
            Dim cache As AppropriationCache = ActiveCache(f)
            Assert.Equal(100 * 1.05 ^ 4, cache.InflateByTerm("OPAF", 100, 2018, 2022, InflationMethodEnum.ByToBy), 6)
            Assert.Throws(Of InflationFailureException)(Function() cache.InflateByCode(3600, 100, 2019, 2020, InflationMethodEnum.ByToBy))
            Assert.Throws(Of InflationFailureException)(Function() cache.InflateByTerm("APAF", 100, 2020, 2025, InflationMethodEnum.TyToTy))
            Assert.Throws(Of AppropriationNotFoundException)(Function() cache.InflateByCode(1, 100, 2020, 2021, InflationMethodEnum.ByToBy))
            Assert.Throws(Of ArgumentException)(Function() cache.InflateByTerm("", 100, 2020, 2021, InflationMethodEnum.ByToBy))
        End Using
    End Sub

    <Fact>
    Public Sub DisposingTheCacheReleasesItsSource()
        Using f As New Fixture()
            f.Write("User\Inflation\Cache.appropriations", Fixture.Appropriations)
            Dim cache As New AppropriationCache(New FileSource(Path.Combine(f.Root, "User", "Inflation", "Cache.appropriations")))
            Assert.NotNull(cache.Source)
            cache.Dispose()
            Assert.Null(cache.Source)
        End Using
    End Sub

    <Fact>
    Public Sub RefusedMoveLeavesTheSetInItsLibrary()
        Using f As New Fixture()
            f.Write("User\Inflation\Mine.appropriations", Fixture.Appropriations)
            Dim user As InflationLibrary = DirectCast(f.Librarian.Libraries(1).Libraries.Find("Inflation"), InflationLibrary)
            Dim system As InflationLibrary = DirectCast(f.Librarian.Libraries(0).Libraries.Find("Inflation"), InflationLibrary)
            Dim mine As AppropriationSet = DirectCast(user.InflationSets(0), AppropriationSet)
            Assert.Throws(Of InvalidOperationException)(Sub() mine.Move(system))
            Assert.Contains(mine, user.InflationSets)
        End Using
    End Sub

    Private Shared Function LoadSigned(f As Fixture, appropriationXml As String) As Appropriation
        f.Write("System\Inflation\Signed.appropriations", "<appropriations description=""Signed"" table=""SIGNED"" revision=""2020-01-01"">" & appropriationXml & "</appropriations>")
        For Each table As InflationTable In New InflationLibrarian().GetInflationTables(f.Librarian, -1, False)
            If table.Name = "SIGNED" Then Return Appropriation.Find(table.Appropriations, 1)
        Next
    End Function

    <Fact>
    Public Sub SignatureCheckRefusesForeignAndTamperedFiles()
        Dim key As New DsaKeyPair("test")
        Dim original As New Appropriation(Nothing, "<appropriation code=""1"" term=""T"" name=""Signed"" base-year=""2020""/>")
        original.SigningKey = key
        Dim signed As String = original.GetXml()
        Dim verification As FieldInfo = GetType(AceitLibrarian).GetField("sSignatureVerificationKey", BindingFlags.NonPublic Or BindingFlags.Static)
        Using f As New Fixture()
            ' No verification key ships with the librarian, so nothing verifies.
            Assert.False(LoadSigned(f, signed).IsSigned)
            verification.SetValue(Nothing, KeyBase.KeyFactory("test", Date.Now, key.ToXmlString(True)))
            Try
                Dim loaded As Appropriation = LoadSigned(f, signed)
                Assert.True(loaded.IsSigned)
                loaded.BaseYear = 2021
                Assert.False(loaded.IsSigned)
                Assert.False(LoadSigned(f, signed.Replace("2020", "2019")).IsSigned)
            Finally
                verification.SetValue(Nothing, Nothing)
            End Try
        End Using
    End Sub

End Class

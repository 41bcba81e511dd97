Imports WeldeMex.Aceit.Librarian
Imports WeldeMex.Aceit.Librarian.Methodology
Imports WeldeMex.Aceit.Librarian.Wbs
Imports WeldeMex.Aceit.Util.Collections
Imports Xunit

Public Class MethodologyWbsTests

    Private Shared Function Descriptions(cers As ICollection) As String
        Dim names As New List(Of String)
        For Each cer As CerBase In cers
            names.Add(cer.Description)
        Next
        Return String.Join(",", names)
    End Function

    <Fact>
    Public Sub MethodologyLibrariesAndCersAreListedByVisibility()
        Using f As New Fixture()
            Dim librarian As New MethodologyLibrarian()
            Assert.Equal(1, librarian.GetLibraries(f.Librarian, -1, False).Count)
            Assert.Equal("Airframe,Avionics,Radar", Descriptions(librarian.GetCers(f.Librarian, -1, False, HierarchicalVisibilityEnum.All)))
            Assert.Equal("Airframe,Avionics", Descriptions(librarian.GetCers(f.Librarian, -1, False, HierarchicalVisibilityEnum.Roots)))
            Assert.Equal("Airframe,Radar", Descriptions(librarian.GetCers(f.Librarian, -1, False, HierarchicalVisibilityEnum.Leaves)))
            Dim airframe As Cer = librarian.GetCers(f.Librarian, -1, False, HierarchicalVisibilityEnum.Roots)(0)
            Assert.Equal("1000", airframe(FieldIdEnum.Units))
            Assert.Equal("D P", String.Join(" ", airframe.PhaseCodes.Cast(Of String)()))
            Assert.Equal(0, librarian.GetCers(f.Librarian, 1, False, HierarchicalVisibilityEnum.All).Count)
        End Using
    End Sub

    <Fact>
    Public Sub WbsExpansionSetsVariablesPhasesAndSubjectsAreGathered()
        Using f As New Fixture()
            Dim librarian As New WbsLibrarian()
            Assert.Equal(2, librarian.GetWbsLibraries(f.Librarian, -1, False).Count)
            Dim sets As ExpansionSetCollection = librarian.GetExpansionSets(f.Librarian, -1, False)
            Assert.Equal("Seeker", sets("Missile").Expansions(0).Description)
            Dim variables As VariableCollection = librarian.GetVariables(f.Librarian, -1, False)
            Assert.Equal("Weight", variables.Find("wt").Description)
            Assert.Equal("1000", variables(0)(FieldIdEnum.Units))
            Dim phases As PhaseCollection = librarian.GetPhases(f.Librarian, -1, False)
            Assert.Equal(3, phases.Count)
            Assert.Equal("Operations", phases("O"))
            Assert.Equal("Aircraft", librarian.GetSubjects(f.Librarian, -1, False)("AIR"))
            Assert.Equal("Ships", librarian.GetSubjects(f.Librarian, -1, False)("SEA"))
            ' Depth 1 stops at the two root libraries, which hold no WBS data.
            Assert.Equal(0, librarian.GetPhases(f.Librarian, 1, False).Count)
            Dim wbs As Library = f.Librarian.Libraries(0).Libraries.Find("WBS")
            Assert.Equal("Air Vehicle", DirectCast(wbs, WbsLibrary).Expansions.Find("air vehicle").Description)
        End Using
    End Sub

End Class

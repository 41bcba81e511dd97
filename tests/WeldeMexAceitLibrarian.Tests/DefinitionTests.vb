Imports WeldeMex.Aceit.Librarian
Imports WeldeMex.Aceit.Librarian.Inflation
Imports WeldeMex.Aceit.Librarian.Methodology
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Util.Filtering
Imports Xunit

Public Class DefinitionTests

    Private Shared Function Names(items As IList) As String
        Dim result As New List(Of String)
        For Each item As Object In items
            result.Add(If(TypeOf item Is Definition, DirectCast(item, Definition).Keyword, CType(item, IDescription).Value))
        Next
        Return String.Join(",", result)
    End Function

    <Fact>
    Public Sub DefinitionsAndFieldsAreSearchedWithEachFilter()
        Using f As New Fixture()
            Dim definitions As DefinitionCollection = f.Librarian.GetDefinitions(f.Librarian, -1, False)
            Assert.Equal("{\rtf1 Air vehicle}", definitions.Find("avk").Content)
            Assert.Equal("AF", Names(New UniqueIdentifierFilter("AF").Filter(definitions)))
            Assert.Equal("AVK", Names(New UniqueIdentifierFilter("AF", TextualRelationshipEnum.EqualTo, True, True).Filter(definitions)))
            Dim cers As ICollection = New MethodologyLibrarian().GetCers(f.Librarian, -1, False, HierarchicalVisibilityEnum.Leaves)
            Assert.Equal("Radar", Names(New DefinitionFilter("rd", TextualRelationshipEnum.EqualTo, True).Filter(cers)))
            Assert.Equal("Airframe", Names(New DescriptionFilter("air", TextualRelationshipEnum.StartsWith, True).Filter(cers)))
            Assert.Equal("Radar", Names(New EquationFilter("Power", TextualRelationshipEnum.Contains, False).Filter(cers)))
            Assert.Equal("Radar", Names(New FieldFilter(FieldIdEnum.FiscalYear, "2021").Filter(cers)))
            Assert.Equal("Airframe", Names(New FieldsFilter("1000").Filter(cers)))
            Dim sets As ICollection = New InflationLibrarian().GetInflationSets(f.Librarian, -1, False)
            Assert.Equal("Test indices", Names(New InflationTableNameFilter("test 2020", TextualRelationshipEnum.EqualTo, True).Filter(sets)))
            Assert.Equal(1, New RevisionFilter(New Date(2019, 12, 31), TemporalRelationshipEnum.After).Filter(sets).Count)
            Assert.Equal(0, New RevisionFilter(New Date(2020, 1, 2), TemporalRelationshipEnum.After).Filter(sets).Count)
        End Using
    End Sub

End Class

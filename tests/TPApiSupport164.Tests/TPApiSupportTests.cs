using System;
using System.IO;
using System.Linq;
using TPApiSupport_16_4;
using TruePlanningApi_16_4;
using Xunit;

public class TPApiSupportTests
{
    const string ProjectXml =
        "<Project Name='Radar'>" +
        "<CostObject Name='System' Level='1' Definition='System Folder'><Input Name='Weight' DataType='Number' Value='10'/></CostObject>" +
        "<CostObject Name='Antenna' Level='2' Definition='Hardware'><Input Name='Weight' DataType='Number' Value='3.5'/><Input Name='Material' Value='Steel'/></CostObject>" +
        "</Project>";

    static (Application app, Project project, string path) Open()
    {
        string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
        File.WriteAllText(path, ProjectXml);
        var app = new Application();
        return (app, app.OpenProject(path), path);
    }

    static GridOptions Options(Application app, Project project, string columns = null)
    {
        GridOptions options = app.NewGridOptions("CProjectElementInputDataEngine");
        options.SetFeatureValue("ProjectToken", project.Id);
        if (columns != null) options.SetFeatureList("ColumnInfo", columns);
        return options;
    }

    [Fact]
    public void GetDataSetTurnsTheGridIntoATableAndSetStringWritesBack()
    {
        var (app, project, path) = Open();
        var support = new TPApiSupport();
        GridOptions options = Options(app, project);

        System.Data.DataTable table = support.GetDataSet(app, options).Tables[0];

        Assert.Equal(new[] { "Name", "Indent", "Weight", "Material" }, table.Columns.Cast<System.Data.DataColumn>().Select(c => c.ColumnName));
        Assert.Equal("Antenna", table.Rows[1]["Name"]);
        Assert.Equal("3.5", table.Rows[1]["Weight"]);
        Assert.Equal(DBNull.Value, table.Rows[0]["Material"]);

        support.SetString(0, options, 1, 2, "4.25");
        project.Save();
        CostObject antenna = app.OpenProject(path).CostObjects[1];
        Assert.Equal(4.25, antenna.Inputs.Cast<Input>().First(i => i.Name == "Weight").Value);
    }

    [Fact]
    public void RepeatedCaptionsGetTrailingSpacesAndKeepTheirCaption()
    {
        var (app, project, _) = Open();
        System.Data.DataTable table = new TPApiSupport().GetDataSet(app, Options(app, project, "Name;Weight;Weight")).Tables[0];

        Assert.Equal("Weight ", table.Columns[2].ColumnName);
        Assert.Equal("Weight", table.Columns[2].Caption);
        Assert.Equal("10", table.Rows[0][2]);
    }

    [Fact]
    public void WithoutADataSetTheSettersDoNothingAndNoApplicationGivesNull()
    {
        var (app, project, _) = Open();
        var support = new TPApiSupport();

        support.SetString(0, Options(app, project), 0, 0, "Renamed");
        Assert.Null(support.GetValue(0, 0, 0));
        Assert.Null(support.GetDataSet(null, Options(app, project)));
        Assert.Equal("System", project.CostObjects[0].Name);
    }

    [Fact]
    public void AToolErrorComesBackAsAPlainExceptionWithItsMessage()
    {
        var (app, _, _) = Open();
        GridOptions options = app.NewGridOptions("CProjectElementInputDataEngine");
        options.SetFeatureValue("ProjectToken", "no such project");

        var error = Assert.Throws<Exception>(() => new TPApiSupport().GetDataSet(app, options));
        Assert.Contains("no such project", error.Message);
    }
}

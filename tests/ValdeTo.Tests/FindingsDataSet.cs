using System;
using System.Data;
using System.IO;
using ValvoVex.Engine.SQLite;
using ValvoVex.Model;

/// <summary>
/// Writes a data-set cache (folder DataSetCache, database DataSet) listing two data sets, and the findings data set
/// Radar.tpds that the first one points to, through 032's table builders.
/// </summary>
public static class FindingsDataSet
{
    public static readonly Guid RadarId = Guid.Parse("6f1c2a10-0000-4000-8000-000000000001");

    /// <summary>Returns the cache folder path as the client hands it to the control (ending in a separator).</summary>
    public static string Create(string folder)
    {
        string cache = Path.Combine(folder, "DataSetCache");
        string sets = Path.Combine(folder, "DataSets");
        Directory.CreateDirectory(cache);
        Directory.CreateDirectory(sets);
        string radar = Path.Combine(sets, "Radar.tpds");
        var engine = new SQLiteDBEngine();

        DataTable dataSets = Globals.CreateDataSetTableStructure();
        dataSets.Rows.Add(RadarId.ToString(), "Radar Findings", "Cost and weight of radars", "{\"Keywords\":[\"Aerospace\",\"Hardware\"]}",
            Globals.DATABASE_TYPE_SQLITE, "DataSource = " + radar, "2024-03-01T10:00:00Z");
        dataSets.Rows.Add(Guid.NewGuid().ToString(), "Software Findings", "Size and effort of software", "{\"Keywords\":[\"Software\"]}",
            Globals.DATABASE_TYPE_SQLITE, "DataSource = " + Path.Combine(sets, "Software.tpds"), "2024-02-01T10:00:00Z");
        engine.CreateDatabase(Globals.MAIN_DATASETID, Path.Combine(cache, Globals.DATABASE_NAME_DATASET));
        engine.CreateTable(Globals.MAIN_DATASETID, dataSets, Globals.CreateDataSetDBTableColDefs(), true);

        DataTable findings = Globals.CreateFindingTableStructure();
        findings.Rows.Add("f1", "d1", "Airborne radar cost", 12L, "Cost of airborne radars", "");
        findings.Rows.Add("f2", "d1", "Ground radar cost", 30L, "Cost of ground radars", "");
        findings.Rows.Add("f3", "d1", "Airborne radar weight", 9L, "Weight of airborne radars", "");
        DataTable contents = Globals.CreateFindingContentsTableStructure();
        contents.Rows.Add("c1", "f1", "Cost", 2L, "Mean", "double", "Cost", "Metric", 4.5, 1.0, 9.0);
        contents.Rows.Add("c2", "f1", "Power", 1L, "Mean", "double", "Power", "Input", 120.0, 80.0, 200.0);
        contents.Rows.Add("c3", "f2", "Cost", 1L, "Mean", "double", "Cost", "Metric", 7.5, 2.0, 15.0);
        DataTable categories = new DataTable(Globals.DATATABLE_NAME_FINDINGTOCATEGORY);
        categories.Columns.Add("FindingId", typeof(string));
        categories.Columns.Add("Platform", typeof(string));
        categories.Columns.Add("Weight_Min", typeof(double));
        categories.Columns.Add("Weight_Max", typeof(double));
        categories.Rows.Add("f1", "Airborne", 10.0, 50.0);
        categories.Rows.Add("f2", "Ground", 100.0, 500.0);
        categories.Rows.Add("f3", "Airborne", 60.0, 90.0);
        engine.CreateDatabase(RadarId, radar);
        engine.CreateTable(RadarId, findings, Globals.CreateFindingsDBTableColDefs(), true);
        engine.CreateTable(RadarId, contents, Globals.CreateFindingContentsDBTableColDefs(), true);
        engine.CreateTable(RadarId, categories, Globals.CreateFindingToCategoryDBTableColDefs(categories), false);
        engine.DisconnectAllDatabases();
        return cache + Path.DirectorySeparatorChar;
    }
}

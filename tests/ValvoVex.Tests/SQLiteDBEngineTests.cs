using System;
using System.Collections.Generic;
using System.IO;
using ValvoVex.Engine.SQLite;
using ValvoVex.Model;
using Xunit;

public class SQLiteDBEngineTests : IDisposable
{
    readonly Guid id = Guid.NewGuid();
    readonly string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".tpds");
    readonly SQLiteDBEngine engine = new SQLiteDBEngine();

    public SQLiteDBEngineTests()
    {
        engine.CreateDatabase(id, path);
        var dt = Globals.CreateFindingTableStructure();
        dt.Rows.Add("f1", "d1", "Radar weight", 12L, "airborne radar", "");
        dt.Rows.Add("f2", "d1", "Radar cost", 30L, "ground radar", "");
        dt.Rows.Add("f3", "d2", "Engine cost", 7L, "jet engine", "");
        engine.CreateTable(id, dt, Globals.CreateFindingsDBTableColDefs(), true);
    }

    public void Dispose()
    {
        engine.DisconnectAllDatabases();
        File.Delete(path);
    }

    static List<Tuple<string, List<QueryCondition>>> Where(params QueryCondition[] c) =>
        new List<Tuple<string, List<QueryCondition>>> { Tuple.Create(Globals.DATATABLE_NAME_FINDINGS, new List<QueryCondition>(c)) };

    static QueryCondition Cond(string field, string op, object value, string logic) =>
        new QueryCondition { Field = field, Operator = op, Value = value, Logic = logic, Type = value.GetType() };

    [Fact]
    public void CreatedTableIsFoundAndFilledAndSearchable()
    {
        Assert.True(engine.TableExists(id, Globals.DATATABLE_NAME_FINDINGS));
        Assert.False(engine.TableExists(id, "Missing"));
        Assert.False(engine.IsTableEmpty(id, Globals.DATATABLE_NAME_FINDINGS));
        var hits = engine.ExecuteFullTextSearch(id, "v" + Globals.DATATABLE_NAME_FINDINGS, "radar");
        Assert.Equal(2, hits.Rows.Count);
    }

    [Fact]
    public void GetTableDataJoinsAndAndOrConditionsWithParameters()
    {
        string q = $"SELECT * FROM {Globals.DATATABLE_NAME_FINDINGS}";
        var and = engine.GetTableData(id, Globals.DATATABLE_NAME_FINDINGS, q,
            Where(Cond("DataSourceId", "=", "d1", "AND"), Cond("Observations", ">", 20.0, "AND")));
        Assert.Single(and.Rows);
        Assert.Equal("f2", and.Rows[0]["FindingId"]);

        var or = engine.GetTableData(id, Globals.DATATABLE_NAME_FINDINGS, q,
            Where(Cond("Name", "=", "Engine cost", "OR"), Cond("Name", "=", "Radar cost", "OR")));
        Assert.Equal(2, or.Rows.Count);

        var names = engine.GetColumnValues<string>(id, Globals.DATATABLE_NAME_FINDINGS, "Name",
            Where(Cond("DataSourceId", "=", "d2", "AND")));
        Assert.Equal(new[] { "Engine cost" }, names);
    }

    [Fact]
    public void RelativePathsConnectAndTopRowsLimitTheRows()
    {
        string relative = Guid.NewGuid() + ".tpds";
        engine.CreateDatabase(Guid.NewGuid(), relative);
        engine.DisconnectAllDatabases();
        File.Delete(relative);
        engine.ConnectDatabase(id, "DataSource = " + path);

        string q = $"SELECT * FROM {Globals.DATATABLE_NAME_FINDINGS}";
        Assert.Equal(2, engine.GetTableData(id, Globals.DATATABLE_NAME_FINDINGS, q, null, 2).Rows.Count);
        Assert.Single(engine.ExecuteFullTextSearch(id, "v" + Globals.DATATABLE_NAME_FINDINGS, "radar", 1).Rows);
    }

    [Fact]
    public void DeleteKeepsTheFullTextIndexInStepAndUnconnectedSetsAreRefused()
    {
        engine.ExecuteNonQuery(id, $"DELETE FROM {Globals.DATATABLE_NAME_FINDINGS} WHERE FindingId = 'f1'");
        Assert.Single(engine.ExecuteFullTextSearch(id, "v" + Globals.DATATABLE_NAME_FINDINGS, "radar").Rows);
        Assert.Null(engine.GetTableData(Guid.NewGuid(), Globals.DATATABLE_NAME_FINDINGS, "SELECT 1", null));
        Assert.Throws<Exception>(() => engine.TableExists(Guid.NewGuid(), "x"));
    }
}

using System.Collections.Generic;
using TPMidShared;
using TruePlanningXLDomain;
using Xunit;

public class JsonToolsTests
{
    [Fact]
    public void TuplesTravelThroughTheJsonCommandAndBack()
    {
        var sent = new List<TPTuple>
        {
            new TPTuple { Row = 0, Column = 1, Value = "Weight" },
            new TPTuple { Row = 2, Column = 0, Value = 42 },
        };
        string json = JsonTools.GenJsonForTuples("UPDATE", "sheet1", sent);
        Assert.Equal("UPDATE", JsonTools.ProcessForCmd(json));
        var read = JsonTools.GetTuplesFromString(json);
        Assert.Equal(2, read.Count);
        Assert.Equal("Weight", read[0].Value);
        Assert.Equal(2, read[1].Row);
        Assert.Equal(42, read[1].Value);
    }

    [Fact]
    public void SimpleCommandWithoutDataHasOnlyTheCommand()
    {
        string json = JsonTools.GenerateSimpleJsonCmdString("CLOSE", null);
        Assert.Equal("CLOSE", JsonTools.ProcessForCmd(json));
        Assert.DoesNotContain(JsonTags.JT_Data, json);
    }
}

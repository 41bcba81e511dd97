using System.Collections.Generic;
using TPTuple = TruePlanningXLDomain.TPTuple;
using TrueViewerDomain;
using Xunit;

public class ExcelDataTests
{
    [Fact]
    public void TuplesFillTheSheetBelowItsIdAndComeBackAsTuples()
    {
        var data = new ExcelData();
        data.FillFromTupleList(new List<TPTuple>
        {
            new TPTuple { Row = 0, Column = 0, Value = "Name" },
            new TPTuple { Row = 1, Column = 2, Value = 7.5 },
        }, "S1");
        Assert.Equal(3, data.RowCnt);
        Assert.Equal(3, data.ColCnt);
        Assert.Equal("S1", data.GetCell(0, 0));
        Assert.Equal(7.5, data.GetCell(2, 2));
        var back = data.GetDataAsTuples();
        Assert.Single(back);
        Assert.Equal(2, back[0].Column);
    }
}

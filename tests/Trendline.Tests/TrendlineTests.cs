using System.Collections.Generic;
using Trendline;
using Xunit;

public class TrendlineTests
{
    static readonly List<double> X = new List<double> { 1, 2, 3, 4, 5 };

    [Fact]
    public void LinearFitRecoversLineWithPerfectR2()
    {
        var t = new TrendLineClass(X, new List<double> { 3, 5, 7, 9, 11 }, TrendLineType.Linear);
        t.Compute();
        Assert.Equal(2, t.Coefficients[0], 6);
        Assert.Equal(1, t.Coefficients[1], 6);
        Assert.Equal(1, t.R2, 6);
        Assert.Equal(5, t.TrendLineY.Count);
    }

    [Theory]
    [InlineData(TrendLineType.Exponential)]
    [InlineData(TrendLineType.Logarithmic)]
    [InlineData(TrendLineType.Power)]
    [InlineData(TrendLineType.Polynomial)]
    public void EachFitTypeGivesCoefficientsAndEquation(TrendLineType type)
    {
        var t = new TrendLineClass(X, new List<double> { 2.1, 4.3, 8.2, 15.9, 33.0 }, type);
        t.Compute();
        Assert.NotEmpty(t.Coefficients);
        Assert.False(string.IsNullOrEmpty(t.EquationForm));
        Assert.InRange(t.R2, 0.5, 1.0);
    }

    [Fact]
    public void PolynomialThroughThreePointsLeavesStandardErrorAtZero()
    {
        var t = new TrendLineClass(new List<double> { 1, 2, 3 }, new List<double> { 1, 4, 10 }, TrendLineType.Polynomial);
        t.Compute();
        Assert.Equal(1.5, t.Coefficients[0], 6);
        Assert.Equal(0, t.StandardError);
    }

    [Fact]
    public void CalculateTrendlineDropsMissingPairsAndRejectsMismatchedLists()
    {
        Assert.Null(TrendlineEngine.CalculateTrendline(new List<double> { 1, 2 }, new List<double> { 1 }, 2));
        var t = TrendlineEngine.CalculateTrendline(new List<double?> { 1, null, 2, 3, 4 },
            new List<double?> { 2, 9, 4, 6, 8 }, 4);
        Assert.NotNull(t);
        Assert.Equal(4, t.SourceDataX.Length);
    }
}

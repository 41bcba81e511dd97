using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TPDotNetDll.Statistics;
using TPDotNetDll.Statistics.Analysis;
using TPDotNetDll.Statistics.Controls;
using TPDotNetDll.Statistics.Distribution;
using TPDotNetDll.Statistics.MathCore;
using TPDotNetDll.Statistics.Testing;
using Xunit;

namespace TPDotNetDll.Tests
{
    public class StatisticsTests
    {
        // y = 2.2 + 0.6 x by least squares: SSE 2.4, SST 6, so R² 0.6 and F = 3.6 / 0.8 = 4.5.
        private static CYVIZOMultipleLinearRegressionAnalysis Fit(bool intercept)
        {
            var mlra = new CYVIZOMultipleLinearRegressionAnalysis(intercept);
            mlra.Learn(new[] { 1.0, 2, 3, 4, 5 }.Select(x => new[] { x }).ToArray(), new[] { 2.0, 4, 5, 4, 5 });
            return mlra;
        }

        [Fact]
        public void RegressionGivesCoefficientsAnovaTableAndEquation()
        {
            var mlra = Fit(true);
            Assert.Equal(0.6, mlra.RSquared, 6);
            Assert.Equal(1 - 0.4 * 4 / 3, mlra.RSquareAdjusted, 6);
            Assert.Equal(Math.Sqrt(0.8), mlra.StandardError, 6);
            Assert.Equal(5, mlra.NumberOfSamples);

            var coefficients = CYVIZOMultipleLinearRegressionAnalysis.GetCoeffientDataTable(mlra, new[] { "X" });
            Assert.Equal(new object[] { "X", "Intercept" }, coefficients.Rows.Cast<DataRow>().Select(r => r["Name"]).ToArray());
            Assert.Equal(0.6, (double)coefficients.Rows[0]["Coefficient Value"], 6);
            Assert.Equal(Math.Sqrt(0.08), (double)coefficients.Rows[0]["Std. Error"], 6);
            Assert.Equal(0.6 / Math.Sqrt(0.08), (double)coefficients.Rows[0]["t Test"], 6);
            Assert.Equal(0.1240, (double)coefficients.Rows[0]["P-Value"], 3);
            Assert.Equal(2.2, (double)coefficients.Rows[1]["Coefficient Value"], 6);

            var anova = CYVIZOAnovaSourceCollection.GetAnovaTable(mlra);
            Assert.Equal(3, anova.Rows.Count);
            Assert.Equal(new object[] { "Regression", 3.6, 1, 3.6 }, anova.Rows[0].ItemArray.Take(4).Select(v => v is double d ? Math.Round(d, 6) : v).ToArray());
            Assert.Equal(4.5, (double)anova.Rows[0]["F-Statistic"], 6);
            Assert.Equal(0.1240, (double)anova.Rows[0]["P-Value"], 3);
            Assert.Equal(DBNull.Value, anova.Rows[1]["P-Value"]);
            Assert.Equal(3, anova.Rows[1]["Degrees of Freedom"]);
            Assert.Equal(6.0, (double)anova.Rows[2]["Sum of Squares"], 6);

            Assert.Equal("Y = 0.60 * [X] + 2.20", mlra.GetEquationString("Y", new List<string> { "X" }, 2));
            Assert.Equal(8.2, mlra.GetEquationValue(new Dictionary<string, double> { { "X", 10 } }, coefficients), 6);
            var terms = mlra.GetIndependentListAndCoefficients(new List<string> { "X" });
            Assert.Equal(new[] { "X", "" }, terms.Item1);
        }

        [Fact]
        public void RegressionEquationRulesRejectMismatchedInput()
        {
            var withoutIntercept = Fit(false);
            Assert.Equal(1, withoutIntercept.GetCoeffientsCount());
            Assert.Equal("Invalid coefficient number!", Assert.Throws<Exception>(() => withoutIntercept.GetEquationString("Y", new List<string>(), 2)).Message);

            var mlra = Fit(true);
            var coefficients = CYVIZOMultipleLinearRegressionAnalysis.GetCoeffientDataTable(mlra, new[] { "X" });
            Assert.Equal("value not found", Assert.Throws<Exception>(() => mlra.GetEquationValue(new Dictionary<string, double> { { "Z", 1 } }, coefficients)).Message);
            Assert.Equal("Index error", Assert.Throws<Exception>(() => mlra.GetEquationValue(new Dictionary<string, double>(), coefficients.Clone())).Message);

            Assert.Equal("E3", mlra.FormattedStyle(0.0004, 3));
            Assert.Equal("0.000", mlra.FormattedStyle(0, 3));
            Assert.Equal("Y = -0.60 * [X] - 2.20", FitNegative().GetEquationString("Y", new List<string> { "X" }, 2));
        }

        private static CYVIZOMultipleLinearRegressionAnalysis FitNegative()
        {
            var mlra = new CYVIZOMultipleLinearRegressionAnalysis(true);
            mlra.Learn(new[] { 1.0, 2, 3, 4, 5 }.Select(x => new[] { x }).ToArray(), new[] { -2.0, -4, -5, -4, -5 });
            return mlra;
        }

        [Fact]
        public void DescriptiveAnalysisOfTableColumns()
        {
            var table = new DataTable();
            table.Columns.Add("A", typeof(double));
            table.Columns.Add("B", typeof(double));
            foreach (var a in new[] { 1.0, 2, 2, 3, 7 }) table.Rows.Add(a, 2 * a);

            double[,] matrix = table.ToMatrix(out string[] names);
            var analysis = new CYVIZODescriptiveAnalysis(names);
            analysis.Learn(matrix.ToJagged());

            Assert.Equal(2, analysis.GetMeasuresCount());
            Assert.Equal(new[] { 1.0, 7, 3, 2, 2 }, new[] { analysis.Min, analysis.Max, analysis.Mean, analysis.Median, analysis.Mode });
            Assert.Equal(Math.Sqrt(5.5), analysis.StandardDeviation, 6);
            Assert.Equal(1.0, analysis.CorrelationMatrix[0, 1], 6);
            Assert.Equal(new[] { 1.0, 2, 2, 3, 7 }, table.Columns[0].ToArray());
            Assert.Equal(new[] { 1.0, 2 }, table.ToJagged<double>()[0]);

            Assert.Equal("Measure count is 0.", Assert.Throws<Exception>(() => new CYVIZODescriptiveAnalysis().Mean).Message);
        }

        [Fact]
        public void DistributionsFitObservations()
        {
            var normal = CYVIZONormalDistribution.Estimate(new[] { 2.0, 4, 4, 4, 5, 5, 7, 9 });
            Assert.Equal(5, normal.Mean, 6);
            Assert.Equal(Math.Sqrt(32.0 / 7), normal.StandardDeviation, 6);
            Assert.Equal(0.5, normal.DistributionFunction(5), 6);
            Assert.Equal(normal.StandardDeviation / 5, DataUtility.GetStatData(normal)["Coefficient of Variation"], 6);

            // logs 0 and 2: location 1, scale √2
            var lognormal = new CYVIZOLogNormalDistribution(new[] { 1.0, Math.Exp(2) });
            Assert.Equal(Math.E, lognormal.Median, 6);
            Assert.Equal(Math.Exp(-1), lognormal.Mode, 6);
            Assert.Equal(Math.Exp(2), lognormal.Mean, 6);
            Assert.Equal(0.5, lognormal.DistributionFunction(Math.E), 6);

            var triangular = CYVIZOTriangularDistribution.Estimate(new[] { 6.0, 3, 0, 3 });
            Assert.Equal(new[] { 0.0, 6, 3, 3 }, new[] { triangular.MinValue, triangular.MaxValue, triangular.Mode, triangular.Mean });
            Assert.Equal(3, triangular.Median, 9);
            Assert.Equal(0.5, triangular.DistributionFunction(3), 6);
            Assert.Equal(1.0 / 3, triangular.ProbabilityDensityFunction(3), 6);
            Assert.Equal(0, triangular.ProbabilityDensityFunction(7));
        }

        [Fact]
        public void TriangularModeFallsBackToMidRangeWithoutRepeats()
        {
            Assert.Equal(5, CYVIZOTriangularDistribution.Estimate(new[] { 9.0, 1, 4, 2, 7 }).Mode);
            Assert.Equal(5, CYVIZOTriangularDistribution.Estimate(new[] { 5.0 }).Mode);
            Assert.Equal(double.MinValue, DataUtility.GetStatData(new CYVIZONormalDistribution())["Mean"]);
        }

        [Fact]
        public void ChiSquareTestAndGoodnessOfFit()
        {
            var test = new TPDotNetDll.CYVIZOChiSquareTest(new[] { 10.0, 10, 10 }, new[] { 5.0, 10, 15 }, 2);
            Assert.Equal(5, test.Statistic, 6);
            Assert.Equal(Math.Exp(-2.5), test.PValue, 6);
            Assert.Equal(5.99146, test.CriticalValue, 4);
            Assert.False(test.Significant);

            var fit = new CYVIZOGoodnessOfFit(new[] { 1.0, 2, 3, 4 }, new[] { 2.0, 4, 6, 8 }, new[] { 3.0, 3, 7, 7 });
            Assert.Equal(Math.Sqrt(2), fit.StandardError, 6);
            Assert.Equal(1, fit.R2, 6);
            Assert.Equal(1, new CYVIZOGoodnessOfFit(new[] { 1.0, 2, 3, 4 }, new[] { 2.0, 4, 6, 8 }, new[] { 3.0, 3, 7, 7 }, false).StandardError, 6);
            Assert.Throws<Exception>(() => new CYVIZOGoodnessOfFit(new[] { 1.0 }, new[] { 2.0, 4 }, new[] { 3.0 }).StandardError);
        }

        [Fact]
        public void ArrayDataViewNamesCorrelationColumns()
        {
            var view = new CYVIZOArrayDataView(new[,] { { 1.0, 0.5 }, { 0.5, 1.0 } }, new[] { "A", "B" });
            Assert.Equal(2, view.RowCount);
            Assert.Equal(2, view.ColumnCount);
            Assert.Equal("B", view.GetColumnName(1));
            Assert.Equal(0.5, view.GetValue(0, 1));
        }
    }
}

// Stand-in for the Accord.Statistics types that 024_TPDotNetDll calls (Accord is not served); MathNet.Numerics does the numerics.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using MathNet.Numerics.Distributions;
using MathNet.Numerics.LinearAlgebra;
using MathNet.Numerics.Statistics;

namespace Accord.Statistics.Distributions.Fitting
{
    public interface IFittingOptions { }

    public class NormalOptions : IFittingOptions { }
}

namespace Accord.Statistics.Distributions.Univariate
{
    using Accord.Statistics.Distributions.Fitting;

    public class NormalDistribution
    {
        private Normal _normal = new Normal(0, 1);

        /// <summary>Mean and sample standard deviation of the observations (the caller passes no weights or options).</summary>
        public void Fit(double[] observations, double[] weights, NormalOptions options)
        {
            _normal = new Normal(observations.Mean(), observations.StandardDeviation());
        }

        public double Mean => _normal.Mean;
        public double StandardDeviation => _normal.StdDev;
        public double Median => _normal.Median;
        public double Mode => _normal.Mode;
        public double DistributionFunction(double x) => _normal.CumulativeDistribution(x);
        public double ProbabilityDensityFunction(double x) => _normal.Density(x);
    }

    /// <summary>Log-normal with the location and shape of log x.</summary>
    public class LognormalDistribution
    {
        private readonly LogNormal _logNormal;

        public LognormalDistribution(double location, double shape)
        {
            _logNormal = new LogNormal(location, shape);
        }

        public double Mean => _logNormal.Mean;
        public double StandardDeviation => _logNormal.StdDev;
        public double DistributionFunction(double x) => _logNormal.CumulativeDistribution(x);
        public double ProbabilityDensityFunction(double x) => _logNormal.Density(x);
    }
}

namespace Accord.Statistics.Testing
{
    /// <summary>Common part of the hypothesis tests: statistic, p-value and the 0.05 significance level.</summary>
    public abstract class HypothesisTest
    {
        public double Statistic { get; protected set; }
        public double PValue { get; protected set; }
        public double Size { get; } = 0.05;
        public bool Significant => PValue < Size;
    }

    public class ChiSquareTest : HypothesisTest
    {
        public ChiSquareTest(double[] expected, double[] observed, int degreesOfFreedom)
        {
            if (expected.Length != observed.Length)
                throw new ArgumentException("The expected values and the observed values should have the same size.");
            DegreesOfFreedom = degreesOfFreedom;
            Statistic = expected.Zip(observed, (e, o) => (o - e) * (o - e) / e).Sum();
            PValue = 1 - ChiSquared.CDF(degreesOfFreedom, Statistic);
        }

        public int DegreesOfFreedom { get; }
        public double CriticalValue => ChiSquared.InvCDF(DegreesOfFreedom, 1 - Size);
    }

    /// <summary>Two-sided t test of a value against zero.</summary>
    public class TTest : HypothesisTest
    {
        public TTest(double statistic, double degreesOfFreedom)
        {
            Statistic = statistic;
            PValue = 2 * (1 - StudentT.CDF(0, 1, degreesOfFreedom, System.Math.Abs(statistic)));
        }
    }

    public class FTest : HypothesisTest
    {
        public FTest(double statistic, int numerator, int denominator)
        {
            Statistic = statistic;
            PValue = 1 - FisherSnedecor.CDF(numerator, denominator, statistic);
        }
    }
}

namespace Accord.Statistics.Models.Regression.Linear
{
    /// <summary>y = Σ weights·x (+ intercept), fitted by least squares.</summary>
    public class MultipleLinearRegression
    {
        public double[] Weights { get; set; }
        public double Intercept { get; set; }

        public double Transform(double[] input) => input.Zip(Weights, (x, w) => x * w).Sum() + Intercept;
    }
}

namespace Accord.Statistics.Fitting
{
    using Accord.Statistics.Models.Regression.Linear;

    /// <summary>Least-squares fit of a MultipleLinearRegression (QR decomposition).</summary>
    public static class OrdinaryLeastSquares
    {
        public static MultipleLinearRegression Learn(double[][] inputs, double[] outputs, bool useIntercept)
        {
            var design = Matrix<double>.Build.DenseOfRowArrays(inputs.Select(r => useIntercept ? r.Concat(new[] { 1.0 }).ToArray() : r));
            var solution = design.QR().Solve(Vector<double>.Build.DenseOfArray(outputs)).ToArray();
            int n = inputs[0].Length;
            return new MultipleLinearRegression { Weights = solution.Take(n).ToArray(), Intercept = useIntercept ? solution[n] : 0 };
        }
    }
}

namespace Accord.Statistics.Analysis
{
    using Accord.Statistics.Fitting;
    using Accord.Statistics.Models.Regression.Linear;
    using Accord.Statistics.Testing;

    public class DescriptiveMeasures
    {
        internal DescriptiveMeasures(string name, double[] values)
        {
            Name = name;
            Min = values.Min();
            Max = values.Max();
            Mean = values.Mean();
            Median = values.Median();
            StandardDeviation = values.StandardDeviation();
            // The most frequent value; of equally frequent values the smallest.
            Mode = values.GroupBy(v => v).OrderByDescending(g => g.Count()).ThenBy(g => g.Key).First().Key;
        }

        public string Name { get; }
        public double Min { get; }
        public double Max { get; }
        public double Mean { get; }
        public double Median { get; }
        public double Mode { get; }
        public double StandardDeviation { get; }
    }

    /// <summary>Per-column measures and the correlation matrix of a set of observations (one row each).</summary>
    public class DescriptiveAnalysis
    {
        private readonly string[] _columnNames;

        public DescriptiveAnalysis() { }

        public DescriptiveAnalysis(string[] columnNames) { _columnNames = columnNames; }

        public ReadOnlyCollection<DescriptiveMeasures> Measures { get; private set; } = new ReadOnlyCollection<DescriptiveMeasures>(new DescriptiveMeasures[0]);

        public double[,] CorrelationMatrix { get; private set; }

        public DescriptiveAnalysis Learn(double[][] values)
        {
            int cols = values.Length == 0 ? 0 : values[0].Length;
            var columns = Enumerable.Range(0, cols).Select(j => values.Select(r => r[j]).ToArray()).ToArray();
            Measures = new ReadOnlyCollection<DescriptiveMeasures>(columns.Select((c, j) =>
                new DescriptiveMeasures(_columnNames != null && j < _columnNames.Length ? _columnNames[j] : "Column " + j, c)).ToList());
            CorrelationMatrix = cols == 0 ? new double[0, 0] : Correlation.PearsonMatrix(columns).ToArray();
            return this;
        }
    }

    public class LinearRegressionCoefficient
    {
        public string Name { get; internal set; }
        public double Value { get; internal set; }
        public bool IsIntercept { get; internal set; }
        public double StandardError { get; internal set; }
        public TTest TTest { get; internal set; }
        public FTest FTest { get; internal set; }
        public double ConfidenceUpper { get; internal set; }
        public double ConfidenceLower { get; internal set; }
    }

    public class AnovaVariationSource
    {
        public string Source { get; internal set; }
        public double SumOfSquares { get; internal set; }
        public int DegreesOfFreedom { get; internal set; }
        public double MeanSquares { get; internal set; }
        public double Statistic { get; internal set; } = double.NaN;
        public FTest Significance { get; internal set; }
    }

    /// <summary>
    /// Least-squares regression with the usual diagnostics. Coefficients list the inputs in order and
    /// then the intercept; Table holds the Regression, Error and Total rows of the ANOVA.
    /// </summary>
    public class MultipleLinearRegressionAnalysis
    {
        private readonly bool _intercept;

        public MultipleLinearRegressionAnalysis(bool intercept = false) { _intercept = intercept; }

        public MultipleLinearRegression Regression { get; private set; }
        public ReadOnlyCollection<LinearRegressionCoefficient> Coefficients { get; private set; } = new ReadOnlyCollection<LinearRegressionCoefficient>(new LinearRegressionCoefficient[0]);
        public ReadOnlyCollection<AnovaVariationSource> Table { get; private set; }
        public double RSquared { get; private set; }
        public double RSquareAdjusted { get; private set; }
        public double StandardError { get; private set; }
        public int NumberOfSamples { get; private set; }
        public double Confidence { get; } = 0.95;

        public MultipleLinearRegression Learn(double[][] inputs, double[] outputs)
        {
            Regression = OrdinaryLeastSquares.Learn(inputs, outputs, _intercept);
            int n = outputs.Length, p = Regression.Weights.Length + (_intercept ? 1 : 0);
            int dfModel = _intercept ? p - 1 : p, dfError = n - p, dfTotal = _intercept ? n - 1 : n;

            double mean = _intercept ? outputs.Average() : 0;
            double sse = inputs.Zip(outputs, (x, y) => System.Math.Pow(y - Regression.Transform(x), 2)).Sum();
            double sst = outputs.Sum(y => (y - mean) * (y - mean));
            double ssr = sst - sse;
            NumberOfSamples = n;
            RSquared = ssr / sst;
            RSquareAdjusted = 1 - (1 - RSquared) * dfTotal / dfError;
            double mse = sse / dfError;
            StandardError = System.Math.Sqrt(mse);

            var design = Matrix<double>.Build.DenseOfRowArrays(inputs.Select(r => _intercept ? r.Concat(new[] { 1.0 }).ToArray() : r));
            var covariance = design.TransposeThisAndMultiply(design).Inverse() * mse;
            double tCritical = StudentT.InvCDF(0, 1, dfError, 1 - (1 - Confidence) / 2);
            var values = _intercept ? Regression.Weights.Concat(new[] { Regression.Intercept }).ToArray() : Regression.Weights;
            Coefficients = new ReadOnlyCollection<LinearRegressionCoefficient>(values.Select((v, i) =>
            {
                double se = System.Math.Sqrt(covariance[i, i]), t = v / se;
                bool isIntercept = _intercept && i == values.Length - 1;
                return new LinearRegressionCoefficient
                {
                    Name = isIntercept ? "Intercept" : "x" + i,
                    Value = v,
                    IsIntercept = isIntercept,
                    StandardError = se,
                    TTest = new TTest(t, dfError),
                    FTest = new FTest(t * t, 1, dfError),
                    ConfidenceLower = v - tCritical * se,
                    ConfidenceUpper = v + tCritical * se,
                };
            }).ToList());

            double f = (ssr / dfModel) / mse;
            Table = new ReadOnlyCollection<AnovaVariationSource>(new List<AnovaVariationSource>
            {
                new AnovaVariationSource { Source = "Regression", SumOfSquares = ssr, DegreesOfFreedom = dfModel, MeanSquares = ssr / dfModel, Statistic = f, Significance = new FTest(f, dfModel, dfError) },
                new AnovaVariationSource { Source = "Error", SumOfSquares = sse, DegreesOfFreedom = dfError, MeanSquares = mse },
                new AnovaVariationSource { Source = "Total", SumOfSquares = sst, DegreesOfFreedom = dfTotal, MeanSquares = sst / dfTotal },
            });
            return Regression;
        }
    }
}

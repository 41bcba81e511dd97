using Accord.Statistics.Distributions.Fitting;
using Accord.Statistics.Distributions.Univariate;

namespace TPDotNetDll.Statistics.Distribution
{
    /// <summary>
    /// Univariate normal distribution
    /// </summary>
    public class CYVIZONormalDistribution
    {
        private NormalDistribution _normalDistribution;

        /// <summary>
        /// Normal Distribution
        /// </summary>
        public NormalDistribution NormalDistribution => _normalDistribution;

        /// <summary>
        /// Estimate Normal Distribution
        /// </summary>
        public void Fit(double[] observations)
        {
            // A fresh instance on every fit means a refit never starts from earlier parameters.
            _normalDistribution = new NormalDistribution();
            // Null weights and null options make Accord fit with each observation counted once and
            // with default options.
            _normalDistribution.Fit(observations, (double[])null, (NormalOptions)null);
        }

        /// <summary>
        /// Static method that estimates Normal Distribution
        /// </summary>
        public static CYVIZONormalDistribution Estimate(double[] observations)
        {
            // Same as calling Fit on a new instance.
            CYVIZONormalDistribution normalDistribution = new CYVIZONormalDistribution();
            normalDistribution.Fit(observations);
            return normalDistribution;
        }

        /// <summary>
        /// Distribution Function
        /// </summary>
        public double DistributionFunction(double x)
        {
            // Until Fit or Estimate runs, _normalDistribution is null, and this member and every
            // property below throw NullReferenceException.
            return _normalDistribution.DistributionFunction(x);
        }

        /// <summary>
        /// Probability Density Function
        /// </summary>
        public double ProbabilityDensityFunction(double x)
        {
            return _normalDistribution.ProbabilityDensityFunction(x);
        }

        /// <summary>
        /// Mean
        /// </summary>
        public double Mean => _normalDistribution.Mean;

        /// <summary>
        /// Standard Deviation
        /// </summary>
        public double StandardDeviation => _normalDistribution.StandardDeviation;

        /// <summary>
        /// Mode
        /// </summary>
        public double Mode => _normalDistribution.Mode;

        /// <summary>
        /// Median
        /// </summary>
        public double Median => _normalDistribution.Median;
    }
}

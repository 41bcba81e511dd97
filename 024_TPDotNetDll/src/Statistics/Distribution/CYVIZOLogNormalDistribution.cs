using System;
using System.Collections.Generic;
using System.Linq;

namespace TPDotNetDll.Statistics.Distribution
{
    /// <summary>
    /// Log-Normal Distribution
    /// </summary>
    public class CYVIZOLogNormalDistribution : CYVIZODistributionBase
    {
        private Accord.Statistics.Distributions.Univariate.LognormalDistribution m_lognormalDistribution; // Accord.Statistics Log-Normal Distribution

        private List<double> m_logXValues = new List<double>(); // log dependent variables
        private List<double> m_logSquaredXValues = new List<double>(); // log squared dependent variable

        private double m_locationParam = double.NaN; // location param of distribution
        private double m_scaleParam = double.NaN; // scale param of distribution

        /// <summary>
        /// Log-Normal Distribution constructor
        /// </summary>
        /// <param name="values">double array</param>
        public CYVIZOLogNormalDistribution(double[] values)
        {
            // A null array throws ArgumentNullException here. An empty array throws
            // InvalidOperationException when the location parameter averages the logs.
            m_xValues = values.ToList();

            // find log of X values
            foreach(var x in m_xValues)
            {
                // Math.Log of zero gives negative infinity and of a negative value gives NaN, and
                // either flows into both parameters.
                m_logXValues.Add(Math.Log(x));
                m_logSquaredXValues.Add(Math.Pow(Math.Log(x), 2));
            }

            // calculate parameters to create lognormal distribution using accord
            m_locationParam = m_logXValues.Average();
            int count = m_logSquaredXValues.Count();
            // Sample variance of the logs from sums, (n·Σy² − (Σy)²) / (n(n−1)). For logs 0 and 2:
            // (2·4 − 4) / 2 = 2, so the scale is √2 ≈ 1.414.
            m_scaleParam = count * m_logSquaredXValues.Sum() - Math.Pow(m_logXValues.Sum(), 2);
            // With a single value both the numerator and n(n−1) are 0, so the scale becomes NaN.
            m_scaleParam /= (count * (count - 1));
            m_scaleParam = Math.Sqrt(m_scaleParam);

            // create distribution
            m_lognormalDistribution = new Accord.Statistics.Distributions.Univariate.LognormalDistribution(m_locationParam, m_scaleParam);

            // analytical properties
            m_mean = m_lognormalDistribution.Mean;
            m_stdDeviation = m_lognormalDistribution.StandardDeviation;
            // Mode is e^(μ−σ²) and median is e^μ. For μ = 1 and σ² = 2, the mode is e^−1 ≈ 0.368
            // and the median is e ≈ 2.718.
            double pow = m_locationParam - Math.Pow(m_scaleParam, 2);
            m_mode = Math.Pow(Math.E, pow);
            m_median = Math.Pow(Math.E, m_locationParam);
        }

        /// <summary>
        /// Probability Function (PMF)
        /// </summary>
        public override double ProbabilityFunction(double x)
        {
            // Accord's parameters describe log x, with location μ and scale σ, not x itself.
            return m_lognormalDistribution.ProbabilityDensityFunction(x);
        }

        /// <summary>
        /// Distribution function
        /// </summary>
        public double DistributionFunction(double x)
        {
            return m_lognormalDistribution.DistributionFunction(x);
        }

        /// <summary>
        /// Probability density function
        /// </summary>
        public double LogProbabilityDensityFunction(double x)
        {
            return Math.Log(this.ProbabilityFunction(x));
        }
    }
}

using System;
using System.Collections.Generic;

namespace TPDotNetDll.Statistics.Distribution
{
    /// <summary>
    /// Distribution
    /// </summary>
    public abstract class CYVIZODistributionBase
    {
        // constructor
        /// <summary>
        /// CYVIZO distribution base
        /// </summary>
        protected CYVIZODistributionBase()
        {
        }

        /// <summary>
        /// Gets the distribution's mean.
        /// </summary>
        public double Mean => m_mean;

        /// <summary>
        /// Gets the distribution's variance.
        /// </summary>
        public double Variance => Math.Pow(m_stdDeviation, 2);

        /// <summary>
        /// Gets the distribution's standard deviation.
        /// </summary>
        public double StandardDeviation => m_stdDeviation;

        /// <summary>
        /// Gets the distribution's median.
        /// </summary>
        public double Median => m_median;

        /// <summary>
        /// Gets the distribution's mode.
        /// </summary>
        public double Mode => m_mode;

        /// <summary>
        /// min value of support
        /// </summary>
        public double MinValue => m_minValue;

        /// <summary>
        /// max value of support
        /// </summary>
        public double MaxValue => m_maxValue;

        /// <summary>
        /// Support min and max
        /// </summary>
        public Accord.DoubleRange Support => m_support;

        /// <summary>
        /// Probability Function (PMF)
        /// </summary>
        public virtual double ProbabilityFunction(double x)
        {
            // Subclasses must override this. ProbabilityDensityFunction forwards here, so without
            // an override both calls throw.
            throw new Exception("ProbabilityFunction() must be overridden");
        }

        /// <summary>
        /// Probability Function (PMF) - Multivariate
        /// </summary>
        public virtual double ProbabilityFunction(params double[] x)
        {
            // Always throws unless a subclass overrides this multivariate form.
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Probability Density function
        /// </summary>
        public double ProbabilityDensityFunction(double x)
        {
            // Density and probability function give one result, so a continuous subclass returns
            // its density from ProbabilityFunction(double).
            return ProbabilityFunction(x);
        }

        /// <summary>
        /// Log of Probailitiy Function (log PMF)
        /// </summary>
        public double LogProbabilityFunction(double x)
        {
            // This member is not virtual, so a subclass cannot override it. A same-named subclass
            // method only hides it, and calls made through a base-typed reference still reach this
            // throw.
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Log of Probailitiy Function (PMF) - Multivariate
        /// </summary>
        public double LogProbabilityFunction(params double[] x)
        {
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Complementary distribution function (1 - CDF)
        /// </summary>
        public double ComplementaryDistributionFunction(params double[] x)
        {
            // Not virtual, so calls made through the base type always throw.
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Fits the underlying distribution to a given set of observations.
        /// </summary>
        public void Fit(Array observations)
        {
            // Not virtual. The log-normal subclass fits in its constructor instead, so its
            // statistics come from the values passed there.
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Fits the underlying distribution to a given set of observations.
        /// </summary>
        public void Fit(Array arr, double[] x)
        {
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Fits the underlying distribution to a given set of observations.
        /// </summary>
        public void Fit(Array arr, Accord.Statistics.Distributions.Fitting.IFittingOptions options)
        {
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Fits the underlying distribution to a given set of observations.
        /// </summary>
        public void Fit(Array arr, double[] x, Accord.Statistics.Distributions.Fitting.IFittingOptions options)
        {
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Creates a new object that is a copy of the current instance.
        /// </summary>
        public object Clone()
        {
            // Not virtual, so a base-typed reference always throws here.
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Gets the entropy for this distribution.
        /// </summary>
        public double Entropy => throw new Exception("Not implemented");

        /// <summary>
        /// Returns a <see cref="System.String" />
        /// that represents this instance.
        /// </summary>
        public string ToString(string format, IFormatProvider formatProvider)
        {
            // Not virtual, so calls made through the base type always throw.
            throw new Exception("Not implemented");
        }

        // data members
        /// <summary>
        /// Mean
        /// </summary>
        public double m_mean = double.NaN;

        /// <summary>
        /// Standard Deviation
        /// </summary>
        public double m_stdDeviation = double.NaN;

        /// <summary>
        /// Median
        /// </summary>
        public double m_median = double.NaN;

        /// <summary>
        /// Mode
        /// </summary>
        public double m_mode = double.NaN;

        /// <summary>
        /// Mininum value
        /// </summary>
        public double m_minValue = double.NaN;

        /// <summary>
        /// Maximum value
        /// </summary>
        public double m_maxValue = double.NaN;

        /// <summary>
        /// Support for Distribution's domain
        /// </summary>
        public Accord.DoubleRange m_support;

        /// <summary>
        /// The original data used in creation of the distribution.
        /// </summary>
        public List<double> m_xValues = new List<double>();
    }
}

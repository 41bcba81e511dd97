using Accord.Statistics.Distributions.Fitting;
using Accord.Statistics.Distributions.Univariate;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace TPDotNetDll.Statistics.Distribution
{
    /// <summary>
    /// Triangular Distribution
    /// </summary>
    public class CYVIZOTriangularDistribution
    {
        /// <summary>
        /// Support for Distribution's domain
        /// </summary>
        public Accord.DoubleRange m_support;

        // data members derived from observations
        /// <summary>
        /// Original x values
        /// </summary>
        public List<double> m_xValues = new List<double>();

        /// <summary>
        /// Sorted x values
        /// </summary>
        public List<double> m_sortedXValues = new List<double>();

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
        /// Mean
        /// </summary>
        public double m_mean = double.NaN;

        /// <summary>
        /// Median
        /// </summary>
        public double m_median = double.NaN;

        /// <summary>
        /// Standard Deviation
        /// </summary>
        public double m_stdDeviation = double.NaN;

        /// <summary>
        /// Every statistic stays NaN until Fit runs.
        /// </summary>
        public CYVIZOTriangularDistribution()
        {
        }

        public static CYVIZOTriangularDistribution Estimate(double[] observations)
        {
            CYVIZOTriangularDistribution distribution = new CYVIZOTriangularDistribution();
            distribution.Fit(observations);
            return distribution;
        }

        /// <summary>
        /// Mean
        /// </summary>
        public double Mean { get { return m_mean; } }
        public double Median { get { return m_median; } }
        public double Mode { get { return m_mode; } }
        public double StandardDeviation { get { return m_stdDeviation; } }
        public Accord.DoubleRange Support => m_support;
        public double Variance => Math.Pow(m_stdDeviation, 2);
        public double MinValue => m_minValue;
        public double MaxValue => m_maxValue;

        /// <summary>
        /// Probability Function (PMF)
        /// </summary>
        public double ProbabilityFunction(double x)
        {
            // Probability function and density return the same piecewise density.
            return GetYValue(x);
        }

        /// <summary>
        /// Probability density function
        /// </summary>
        public double ProbabilityDensityFunction(double x)
        {
            return GetYValue(x);
        }

        /// <summary>
        /// Cumulative Distribution Function (CDF)
        /// </summary>
        public double DistributionFunction(double x)
        {
            return GetYValue_CDF(x);
        }

        /// <summary>
        /// entropy
        /// </summary>
        public double Entropy => throw new Exception("Not implemented");

        /// <summary>
        /// Log of Probability Function (log PMF)
        /// </summary>
        public double LogProbabilityFunction(double x)
        {
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Log of Probability Function (log PMF) - Multivariate
        /// </summary>
        public double LogProbabilityFunction(params double[] x)
        {
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Probability Density function
        /// </summary>
        public double LogProbabilityDensityFunction(double x)
        {
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Complementary distribution function (1 - CDF)
        /// </summary>
        public double ComplementaryDistributionFunction(params double[] x)
        {
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Probability Function (PMF) - Multivariate
        /// </summary>
        public double ProbabilityFunction(params double[] x)
        {
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Fits the underlying distribution to a given set of observations.
        /// </summary>
        public void Fit(Array observations)
        {
            // find mode, min, and max. Treat mode as midrange if there is no distinct one
            double[] newArr = new double[observations.GetLength(0)];
            // Only a one-dimensional array whose elements can be stored as double is accepted;
            // CopyTo throws otherwise.
            observations.CopyTo(newArr, 0);
            m_xValues = newArr.ToList();
            // Both fields refer to one list, so after the sort m_xValues is ascending too and the
            // input order is not kept.
            m_sortedXValues = m_xValues;
            m_sortedXValues.Sort();

            // FindMean, FindMedian and FindStandardDeviation read mode, min and max, so these two
            // must run first.
            FindMode();
            FindMinMax();
            FindMean();
            FindMedian();
            FindStandardDeviation();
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
        public void Fit(Array arr, IFittingOptions options)
        {
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Fits the underlying distribution to a given set of observations.
        /// </summary>
        public void Fit(Array arr, double[] x, IFittingOptions options)
        {
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Creates a new object that is a copy of the current instance.
        /// </summary>
        public object Clone()
        {
            throw new Exception("Not implemented");
        }

        /// <summary>
        /// Find mode from data
        /// </summary>
        private void FindMode()
        {
            // dataset of one
            if(m_xValues.Count() == 1)
            {
                // A single value is its own mode, and min and max equal it as well.
                m_mode = m_xValues[0];
                return;
            }

            // find number of occurrences of x values
            Hashtable hashtable = new Hashtable();
            // Counts are read back below with an (int) cast, so the table must hold boxed int
            // counts keyed by each double value.
            DataUtility.GetDataProbability(m_sortedXValues.ToArray(), ref hashtable);

            // find mode
            int probability = int.MinValue;
            double mode = double.NaN;

            foreach (var xValue in m_sortedXValues)
            {
                if (hashtable.ContainsKey(xValue))
                {
                    // Strict less-than keeps the smallest of tied values because the list is
                    // sorted. For {1, 1, 3, 3} the mode is 1.
                    if (probability < (int)hashtable[xValue])
                    {
                        probability = (int)hashtable[xValue];
                        mode = xValue;
                    }
                }
            }

            // if probability greater than one, mode found
            if (probability > 1)
            {
                // A top count of 1 means no value repeats, so the fallback below is used instead.
                m_mode = mode;
                return;
            }

            // mode not found
            // mode is mid range in that case
            m_mode = FindMidRange();
        }

        /// <summary>
        /// Find min and max in data
        /// </summary>
        private void FindMinMax()
        {
            if(m_xValues.Count() == 0)
            {
                return;
            }

            // This is the same list as m_xValues, which Fit has already sorted.
            List<double> list = m_xValues;
            list.Sort();

            m_minValue = list[0];
            m_maxValue = list[list.Count() - 1];
        }

        private void FindMean()
        {
            // Triangular mean (a + b + c) / 3. Min 0, max 6 and mode 3 give 3.
            m_mean = (m_minValue + m_maxValue + m_mode) / 3;
        }

        /// <summary>
        /// Find median
        /// </summary>
        private void FindMedian()
        {
            double halfPoint = (m_minValue + m_maxValue) / 2;

            // mode is greater or equal than half way point
            if (m_mode >= halfPoint)
            {
                // Min 0, max 10 and mode 8 give √80 / √2 ≈ 6.325.
                var a = Math.Sqrt((m_maxValue - m_minValue) * (m_mode - m_minValue));
                m_median = m_minValue + (a / Math.Sqrt(2));
            }

            // mode is smaller or equal than half way point
            if (m_mode <= halfPoint)
            {
                // When the mode equals the midpoint both branches run and agree. Min 0, max 10 and
                // mode 5 give 5 either way.
                double a = Math.Sqrt((m_maxValue - m_minValue) * (m_maxValue - m_mode));
                m_median = m_maxValue - (a / Math.Sqrt(2));                
            }
        }

        /// <summary>
        /// Find standard deviation
        /// </summary>
        private void FindStandardDeviation()
        {
            // Uses min, max and mode. Min 0, max 12 and mode 6 give √6 ≈ 2.449.
            double a = m_minValue;
            double b = m_maxValue;
            double c = m_mode;

            // calculate standard deviation
            m_stdDeviation = Math.Sqrt((a * a + b * b + c * c - a * b - a * c - b * c) / 18); 
        }

        /// <summary>
        /// Get y value (pdf) from given x
        /// </summary>
        private double GetYValue(double x)
        {
            // x range not met
            if (x < m_minValue || x > m_maxValue)
            {
                // Outside [min, max] the density is 0.
                return 0;
            }

            // support regions
            if (x >= m_minValue && x <= m_mode)
            {
                // An x equal to the mode takes this rising side, so the peak is 2 / (max − min).
                // Min 0, max 10 and mode 4 give 0.2 at x = 4. When the mode equals min, x = min
                // gives the peak directly.
                if (x == m_mode)
                {
                    return 2 / (m_maxValue - m_minValue);
                }
                return 2 * (x - m_minValue) / ((m_maxValue - m_minValue) * (m_mode - m_minValue));
            }
            else if (x > m_mode && x <= m_maxValue)
            {
                return 2 * (m_maxValue - x) / ((m_maxValue - m_minValue) * (m_maxValue - m_mode));
            }

            // default 0
            return 0;
        }

        /// <summary>
        /// Get y value (cdf) from given x
        /// </summary>
        private double GetYValue_CDF(double x)
        {
            if(x < m_minValue)
            {
                // Below min the CDF is 0 and above max it is 1, matching the end values of the two
                // formulas.
                return 0;
            }

            if(x > m_maxValue)
            {
                return 1;
            }

            // support regions
            if (x >= m_minValue && x <= m_mode)
            {
                // Min 0, max 10 and mode 4 give 16 / 40 = 0.4 at x = 4, which is (mode − min) /
                // (max − min).
                if (x == m_mode)
                {
                    return (m_mode - m_minValue) / (m_maxValue - m_minValue);
                }
                return Math.Pow(x - m_minValue, 2) / ((m_maxValue - m_minValue) * (m_mode - m_minValue));
            }
            else if (x > m_mode && x <= m_maxValue)
            {
                double a = Math.Pow(m_maxValue - x, 2);
                // Same example at x = 7 gives 1 − 9 / 60 = 0.85.
                return 1 - a / ((m_maxValue - m_minValue) * (m_maxValue - m_mode));
            }

            // default 0
            return 0;
        }

        /// <summary>
        /// Find mid range
        /// </summary>
        private double FindMidRange()
        {
            // Same list as m_xValues, already sorted by Fit.
            List<double> sortedData = m_xValues;
            sortedData.Sort();

            int count = sortedData.Count();

            // The single-value case returns before this call. With no values this read throws
            // ArgumentOutOfRangeException. {1, 2, 4, 7, 9} gives (1 + 9) / 2 = 5.
            return (sortedData[0] + sortedData[count - 1]) / 2;
        }

        public string ToString(string format, IFormatProvider formatProvider)
        {
            throw new Exception("Not implemented");
        }
    }
}

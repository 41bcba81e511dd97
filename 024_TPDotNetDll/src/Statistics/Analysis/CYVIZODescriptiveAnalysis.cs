using Accord.Statistics.Analysis;
using System;

namespace TPDotNetDll.Statistics.Analysis
{
    /// <summary>
    /// Descriptive analysis (multi-variate)
    /// </summary>
    public class CYVIZODescriptiveAnalysis
    {
        private DescriptiveAnalysis _descriptiveAnalysis;

        /// <summary>
        /// Descriptive Analysis
        /// </summary>
        public DescriptiveAnalysis DescriptiveAnalysis => _descriptiveAnalysis;

        /// <summary>
        /// Descriptive Analysis
        /// </summary>
        public CYVIZODescriptiveAnalysis()
        {
            _descriptiveAnalysis = new DescriptiveAnalysis();
        }

        /// <summary>
        /// Constructor for wtih column names
        /// </summary>
        public CYVIZODescriptiveAnalysis(string[] columnNames)
        {
            // Names are matched to the columns passed to Learn by position.
            _descriptiveAnalysis = new DescriptiveAnalysis(columnNames);
        }

        /// <summary>
        /// Learn : compute descriptive analysis
        /// </summary>
        /// <param name="values">Values to be analyzed</param>
        public void Learn(double[][] values)
        {
            // Each inner array is one observation, and Accord builds one measure per column.
            _descriptiveAnalysis.Learn(values);
        }

        /// <summary>
        /// Get measures array count
        /// </summary>
        public int GetMeasuresCount()
        {
            // One measure per analysed column.
            return _descriptiveAnalysis.Measures.Count;
        }

        /// <summary>
        /// Minimum value in measure. Only first value is enabled
        /// </summary>
        public double Min => GetFirstItem().Min;

        /// <summary>
        /// Maximum value in measure. Only first value is enabled
        /// </summary>
        public double Max => GetFirstItem().Max;

        /// <summary>
        /// Mean value in measure. Only first value is enabled
        /// </summary>
        public double Mean => GetFirstItem().Mean;

        /// <summary>
        /// Median value in measure. Only first value is enabled
        /// </summary>
        public double Median => GetFirstItem().Median;

        /// <summary>
        /// Mode value in measure. Only first value is enabled
        /// </summary>
        public double Mode => GetFirstItem().Mode;

        /// <summary>
        /// Standard deviation
        /// </summary>
        public double StandardDeviation => GetFirstItem().StandardDeviation;

        /// <summary>
        /// Correlation matrix of all columns
        /// </summary>
        public double[,] CorrelationMatrix => _descriptiveAnalysis.CorrelationMatrix;

        /// <summary>
        /// Returns first item
        /// </summary>
        private DescriptiveMeasures GetFirstItem()
        {
            // Every shortcut property reports column 0 only, and this check makes an empty result
            // throw a clear message rather than an index error.
            CheckMeasureCount();

            return _descriptiveAnalysis.Measures[0];
        }

        /// <summary>
        /// Measure count
        /// </summary>
        private void CheckMeasureCount()
        {
            // measure has at least one item
            if (GetMeasuresCount() == 0)
            {
                throw new Exception("Measure count is 0.");
            }
        }
    }
}

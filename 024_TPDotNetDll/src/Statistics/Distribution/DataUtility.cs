/*
 * Static helpers for distribution statistics. One counts how often each value occurs. The others
 * pack the mean, median, mode, standard deviation and coefficient of variation of three
 * distribution types into a name-to-value dictionary. The three GetStatData overloads share one
 * pattern and differ only in where they read the figures; the normal one reads through its
 * NormalDistribution member. Each overload reports a figure that failed as double.MinValue instead
 * of throwing, so callers must treat that value as missing.
 */
using System.Collections;
using System.Collections.Generic;

namespace TPDotNetDll.Statistics.Distribution
{
    public class DataUtility
    {
        /// <summary>
        /// Fills the caller's table with each distinct value mapped to its count, boxed as int. Any
        /// earlier contents are dropped first. Example: {1, 2, 2} gives 1→1 and 2→2.
        /// </summary>
        public static void GetDataProbability(double[] values, ref Hashtable valueMap)
        {
            valueMap.Clear();

            foreach (double value in values)
            {
                if (valueMap.ContainsKey(value))
                    valueMap[value] = (int)valueMap[value] + 1;
                else
                    valueMap.Add(value, 1);
            }
        }

        public static Dictionary<string, double> GetStatData(CYVIZOLogNormalDistribution obj)
        {
            Dictionary<string, double> result = new Dictionary<string, double>();
            // A null distribution yields an empty dictionary rather than one holding the five
            // keys.
            if (obj == null)
                return result;

            double mean = double.MinValue;
            double median = double.MinValue;
            double mode = double.MinValue;
            double sd = double.MinValue;
            double cov = double.MinValue;
            // Each figure sits in its own try, so a property that throws marks only that entry
            // with double.MinValue and the rest still fill in.
            try { mean = obj.Mean; }
            catch { mean = double.MinValue; }
            try { median = obj.Median; }
            catch { median = double.MinValue; }
            try { mode = obj.Mode; }
            catch { mode = double.MinValue; }                    
            try { sd = obj.StandardDeviation; }
            catch { sd = double.MinValue; }
            // Reads both properties again, so if either one throws, the ratio is marked missing
            // too.
            try { cov = GetCoefficientOfVariation(obj.StandardDeviation, obj.Mean); }
            catch { cov = double.MinValue; }
                                
            // Callers look entries up by these exact key strings, and all three overloads use the
            // same five.
            result.Add("Mean", mean);
            result.Add("Median", median);
            result.Add("Mode", mode);
            result.Add("Standard Deviation", sd);
            result.Add("Coefficient of Variation", cov);

            return result;
        }

        public static Dictionary<string, double> GetStatData(CYVIZONormalDistribution obj)
        {
            Dictionary<string, double> result = new Dictionary<string, double>();
            if (obj == null)
                return result;

            double mean = double.MinValue;
            double median = double.MinValue;
            double mode = double.MinValue;
            double sd = double.MinValue;
            double cov = double.MinValue;
            try { mean = obj.NormalDistribution.Mean; }
            catch { mean = double.MinValue; }
            try { median = obj.NormalDistribution.Median; }
            catch { median = double.MinValue; }
            try { mode = obj.NormalDistribution.Mode; }
            catch { mode = double.MinValue; }
            try { sd = obj.NormalDistribution.StandardDeviation; }
            catch { sd = double.MinValue; }
            try { cov = GetCoefficientOfVariation(obj.NormalDistribution.StandardDeviation, obj.NormalDistribution.Mean); }
            catch { cov = double.MinValue; }

            result.Add("Mean", mean);
            result.Add("Median", median);
            result.Add("Mode", mode);
            result.Add("Standard Deviation", sd);
            result.Add("Coefficient of Variation", cov);

            return result;
        }

        public static Dictionary<string, double> GetStatData(CYVIZOTriangularDistribution obj)
        {
            Dictionary<string, double> result = new Dictionary<string, double>();
            if (obj == null)
                return result;

            double mean = double.MinValue;
            double median = double.MinValue;
            double mode = double.MinValue;
            double sd = double.MinValue;
            double cov = double.MinValue;
            try { mean = obj.Mean; }
            catch { mean = double.MinValue; }
            try { median = obj.Median; }
            catch { median = double.MinValue; }
            try { mode = obj.Mode; }
            catch { mode = double.MinValue; }
            try { sd = obj.StandardDeviation; }
            catch { sd = double.MinValue; }
            try { cov = GetCoefficientOfVariation(obj.StandardDeviation, obj.Mean); }
            catch { cov = double.MinValue; }

            result.Add("Mean", mean);
            result.Add("Median", median);
            result.Add("Mode", mode);
            result.Add("Standard Deviation", sd);
            result.Add("Coefficient of Variation", cov);

            return result;
        }


        /// <summary>
        /// Divides the standard deviation by the mean, e.g. 2 / 8 = 0.25. A zero mean returns NaN
        /// instead of an infinity, and a negative mean gives a negative ratio.
        /// </summary>
        public static double GetCoefficientOfVariation(double sd, double mean)
        {
            if (mean == 0)
                return double.NaN;
            return sd / mean;
        }
    }
}

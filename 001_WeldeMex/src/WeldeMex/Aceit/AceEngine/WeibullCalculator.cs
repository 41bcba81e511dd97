/*
 * Builds time-phasing curves that spread a total over a date span using the Weibull cumulative
 * percent from Module1. Each point's factor is the rise in cumulative percent from the previous
 * point to the end of its own period, so the factors add up to the cumulative percent at the last
 * point. Limits and default values for shape and finish percent spent come from Module1 through
 * static properties, and the two validators pass straight through to Module1.
 */
using System;
using System.Collections.Generic;

namespace WeldeMex.Aceit.AceEngine
{
    public class WeibullCalculator
    {
        public static double MinShape
        {
            get
            {
                return Module1.MinWeibullShape;
            }
        }

        public static double MaxShape
        {
            get
            {
                return Module1.MaxWeibullShape;
            }
        }

        public static double RayleighShape
        {
            get
            {
                return Module1.RayleighWeibullShape;
            }
        }

        public static double MinFinishPercentSpent
        {
            get
            {
                return Module1.MinWeibullFinishPercentSpent;
            }
        }

        public static double MaxFinishPercentSpent
        {
            get
            {
                return Module1.MaxWeibullFinishPercentSpent;
            }
        }

        public static double DefaultFinishPercentSpent
        {
            get
            {
                return Module1.DefaultWeibullFinishPercentSpent;
            }
        }

        public static List<Tuple<double, double>> GetWeibullCurve(double startDateValue, double finishDateValue, double shape, double finishPercentSpent, List<double> binUpperEndpoints = null)
        {
            double currentCumulativePercent, currentFactor;
            // The range is inclusive, so start 1 and finish 10 give 10 periods.
            double dateRange = finishDateValue - startDateValue + 1.0;
            List<Tuple<double, double>> curvePoints = new List<Tuple<double, double>>();
            double previousCumulativePercent = 0.0;
            // An empty bin list is treated like no bins, so the per-period curve is built instead.
            if (binUpperEndpoints != null && binUpperEndpoints.Count != 0)
            {
                double cumulativePercent;
                foreach (double binUpperEndpoint in binUpperEndpoints)
                {
                    // A bin endpoint's position is its inclusive offset divided by the range. With
                    // start 1, finish 10 and endpoint 5 that is 0.5, and the factor is the rise
                    // since the previous endpoint.
                    cumulativePercent = Module1.GetWeibullCumulativePercent(shape, finishPercentSpent, (binUpperEndpoint - startDateValue + 1.0) / dateRange);
                    double factor = cumulativePercent - previousCumulativePercent;
                    previousCumulativePercent = cumulativePercent;
                    curvePoints.Add(Tuple.Create(binUpperEndpoint, factor));
                }
            }
            else
            {
                int i = 0;
                // A finish before the start makes the range zero or less, so no points are
                // returned.
                if (0.0 < dateRange)
                {
                    double offset = 0;
                    do
                    {
                        // Each point uses the fraction at the end of its period, as the bins do, so
                        // the last point reaches a fraction of 1.
                        currentCumulativePercent = Module1.GetWeibullCumulativePercent(shape, finishPercentSpent, (offset + 1.0) / dateRange);
                        currentFactor = currentCumulativePercent - previousCumulativePercent;
                        previousCumulativePercent = currentCumulativePercent;
                        // Example with start 10 and finish 12: points dated 10, 11 and 12 use
                        // fractions 1/3, 2/3 and 1.
                        curvePoints.Add(Tuple.Create(offset + startDateValue, currentFactor));
                        ++i;
                        offset = i;
                    } while (offset < dateRange);
                }
            }
            return curvePoints;
        }

        /// <summary>
        /// The share of the final period, from the cumulative percent at (range-1)/range to
        /// 1. This matches the last point of the unbinned curve.
        /// </summary>
        public static Tuple<double, double> GetLastWeibullCurvePoint(double startDateValue, double finishDateValue, double shape, double finishPercentSpent)
        {
            double range = finishDateValue - startDateValue + 1.0;
            double lastCumulativePercent;

            // With a one-period range the earlier fraction is 0, so the point carries the whole
            // cumulative percent at 1.
            double previousCumulativePercent = Module1.GetWeibullCumulativePercent(shape, finishPercentSpent, (range - 1.0) / range);
            lastCumulativePercent = Module1.GetWeibullCumulativePercent(shape, finishPercentSpent, 1.0);
            return Tuple.Create(finishDateValue, lastCumulativePercent - previousCumulativePercent);
        }

        public static bool IsValidShape(double Shape)
        {
            return Module1.IsValidWeibullShape(Shape);
        }

        public static bool IsValidFinishPercentSpent(double FinishPctSpent)
        {
            return Module1.IsValidWeibullFinishPercentSpent(FinishPctSpent);
        }
    }
}

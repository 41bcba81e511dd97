/*
 * Orders milestone tuples by the date in Item1, in the shape of a Comparison delegate for sorting.
 */
using System;

namespace WeldeMex.Aceit.AceEngine
{
    public class MilestoneCalculator
    {
        private static int CompareDates(Tuple<double, double> milestone1, Tuple<double, double> milestone2)
        {
            double date1 = milestone1.Item1;
            return date1.CompareTo(milestone2.Item1);
        }
    }
}

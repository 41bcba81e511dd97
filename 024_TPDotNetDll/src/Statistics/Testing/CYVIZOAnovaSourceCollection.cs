/*
 * Turns the ANOVA rows of a multiple linear regression result into a DataTable with six fixed
 * columns and one row per source, ready for display or export.
 */
using Accord.Math;
using Accord.Statistics.Distributions.Univariate;
using Accord.Statistics.Fitting;
using Accord.Statistics.Models.Regression.Linear;
using System.Data;
using System.Linq.Expressions;
using System.Runtime.CompilerServices;
using TPDotNetDll.Statistics.Analysis;
using TPDotNetDll.Statistics.MathCore;

namespace TPDotNetDll.Statistics.Testing
{
    public class CYVIZOAnovaSourceCollection
    {
        public static DataTable GetAnovaTable(CYVIZOMultipleLinearRegressionAnalysis mlra)
        {
            DataTable result = new DataTable();
            result.Columns.Add("Source", typeof(string));
            result.Columns.Add("Sum of Squares", typeof(double));
            result.Columns.Add("Degrees of Freedom", typeof(int));
            result.Columns.Add("Mean Squares", typeof(double));
            result.Columns.Add("P-Value", typeof(double));
            result.Columns.Add("F-Statistic", typeof(double));
            // When the analysis has no ANOVA table, the result still has all six columns but no
            // rows.
            if (mlra.MultipleLinearRegressionAnalysis.Table != null)
            {
                foreach (var item in mlra.MultipleLinearRegressionAnalysis.Table)
                {
                    // Sources without a significance test leave the P-Value cell empty instead of
                    // reading PValue. The F statistic goes in the last column, after P-Value,
                    // matching the column order above.
                    if (item.Significance == null)
                        result.Rows.Add(item.Source, item.SumOfSquares, item.DegreesOfFreedom, item.MeanSquares, null, item.Statistic);
                    else                    
                        result.Rows.Add(item.Source, item.SumOfSquares, item.DegreesOfFreedom, item.MeanSquares, item.Significance.PValue, item.Statistic);

                }
            }
            return result;
        }

    }
}

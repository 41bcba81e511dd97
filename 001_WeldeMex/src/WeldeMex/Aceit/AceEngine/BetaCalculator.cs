using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Runtime.InteropServices;

namespace WeldeMex.Aceit.AceEngine
{
	/// <summary>
	/// Spreads a beta distribution over years by taking differences of its cumulative values.
	/// </summary>
	public class BetaCalculator
	{	
		/// <summary>
		/// Gets the Beta values for a specified curve for a specified time bin.
		/// </summary>
		/// <param name="startDate">The starting year of the curve</param>
		/// <param name="finishDate">The ending year of the curve</param>
		/// <param name="betaCoefficients">Beta coefficients as a pair (A, B)</param>
		/// <param name="binUpperEndpoints">Optional collection of years corresponding to the ending years of the bins. The years do not need to be contiguous but they must be sorted ascending</param>
		/// <returns>A collection of years with corresponding Beta values in the form (Year, Beta Value).</returns>
		public static List< Tuple<double, double> > GetBetaCurve(double startDate, double finishDate, Tuple<double, double> betaCoefficients, [Optional] List<double> binUpperEndpoints)
		{
			int i;
			double year;
			double currentBeta, previousBeta = 0.0, beta;
			// An inclusive count of years: start 2020 and finish 2024 give a range of 5.
			double range = finishDate - startDate + 1;
			List<Tuple<double, double>> curve = new List<Tuple<double, double>>();

			if (binUpperEndpoints == null || binUpperEndpoints.Count() == 0)
			{

				double end = range;
				// Without bins there is one point per year. With a range of 5 the fractions are 0.2,
				// 0.4, 0.6, 0.8 and 1.
				for (i = 0, year = 0; year < end; ++year, ++i)
				{
					currentBeta = Module1.CumulativeBeta(betaCoefficients.Item1, betaCoefficients.Item2, (year + 1)/range);
					// Each value is the change in the cumulative value since the previous point,
					// and the first point is measured from 0.
					beta = currentBeta - previousBeta;
					previousBeta = currentBeta;

					curve.Add(Tuple.Create(year + startDate, beta));
				}
			} 
			else
			{
				foreach (double date in binUpperEndpoints)
				{
					// Bins use their upper end, so with start 2020 and range 5 a bin ending in
					// 2022 takes the fraction 3/5.
					currentBeta = Module1.CumulativeBeta(betaCoefficients.Item1, betaCoefficients.Item2, (date-startDate+1)/ range);
					beta = currentBeta - previousBeta;

					// The running cumulative value carries across bins, so the endpoints must be
					// in ascending order.
					previousBeta = currentBeta;
					curve.Add(Tuple.Create(date, beta));
				}
			}

			return curve;
		}
	}
}

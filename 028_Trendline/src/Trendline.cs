/*
 * Fits trendlines to paired x and y samples. PolynomialTrendLine.Calculate runs a quadratic fit.
 * It averages the data, gets a least-squares line and validates the pairs. It then either keeps
 * that line (two distinct x values, or every y equal to its x) or solves three normal equations by
 * Gaussian elimination. Either way it fills R², standard error, an equation string and evenly
 * spaced curve points through the static helpers in TrendlineEngine.
 * TrendlineEngine.CalculateTrendline is the list-based entry: it drops null pairs, then runs one
 * TrendLineClass through each valid trendline type in turn.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;


namespace Trendline
{
    /// <summary>
    /// Calculate passes Linear or Polynomial to ComputeStandardError depending on which fit it
    /// kept, and Polynomial makes that helper subtract three degrees of freedom instead of two.
    /// </summary>
    public enum TrendLineType
    {
        Unknown = -1,
        Linear = 0,
        Exponential = 1,
        Logarithmic = 2,
        Power = 3,
        Polynomial = 4,
    };

    /// <summary>
    /// Quadratic least-squares trendline y = a·x² + b·x + c that falls back to a straight line when
    /// the data only supports a line; results go into inherited state rather than return values.
    /// </summary>
    public class PolynomialTrendLine : TrendLineAlgorithm
    {
        public double[] m_X;
        public double[] m_Y;

        /// <summary>
        /// Means of m_X and m_Y, set at the start of Calculate and reused by the slope, R² and
        /// standard-error helpers.
        /// </summary>
        public double m_avgX;
        public double m_avgY;

        /// <summary>
        /// Least-squares line through the data, computed before validation and used as coefficients
        /// only on the linear path.
        /// </summary>
        public double m_slope;
        public double m_yIntercept;

        /// <summary>
        /// Count of distinct x values from GetUniqueDataPointCount, which is 0 when there are no
        /// points or all x are equal.
        /// </summary>
        public int uniqueDataPoints;

        /// <summary>
        /// The caller's arrays are kept by reference, not copied, so changing them before Calculate
        /// changes the fit.
        /// </summary>
        public PolynomialTrendLine(double[] xValues, double[] yValues)
        {
            m_X = xValues;
            m_Y = yValues;
        }

        public override void Calculate()
        {
            // Any exception from the steps below is caught, marking the result invalid and calling
            // ClearAll instead of propagating.
            try
            {
                m_avgX = Globals.CalculateAverage(m_X);
                m_avgY = Globals.CalculateAverage(m_Y);

                TrendlineEngine.ComputeLinearSlopeAndYIntercept(m_X, m_Y,
                    m_avgX, m_avgY, ref m_slope, ref m_yIntercept
                );

                // When validation fails the rest of the block is skipped, so no coefficients, R²,
                // equation or curve points are produced.
                m_isCalculationValid = TrendlineEngine.ValidateTrendlineData(
                    m_X, m_Y, ref uniqueDataPoints
                );

                if (m_isCalculationValid)
                {
                    //Linear Trendline; If the the number of unique datapoints form a line
                    //or the data selected is linear data then there's no need to perform a polynomial 
                    //calculation

                    if (uniqueDataPoints == 2 || IsLinearData())
                    {
                        // Coefficients are stored as quadratic, linear, constant; a zero quadratic
                        // term makes the evaluators reduce to slope·x + intercept. Example:
                        // x=[1,2,3], y=[1,2,3] gives [0, 1, 0].
                        m_coefficients.Add(0);
                        m_coefficients.Add(m_slope);
                        m_coefficients.Add(m_yIntercept);

                        // On this path R² is the squared correlation of x with y.
                        TrendlineEngine.ComputeR2(
                            m_X, m_Y, m_avgX, m_avgY,
                            ref m_r2
                        );

                        TrendlineEngine.ComputeStandardError(m_Y, m_avgY,
                            m_r2, TrendLineType.Linear,
                            ref m_standardError
                        );
                    }
                    //Polynomial
                    else
                    {

                        double[] tempResults = new double[3];

                        SolvePolynomial(
                            m_X, m_Y,
                            ref tempResults
                        );


                        // SolvePolynomial returns the constant at index 0, linear at 1 and
                        // quadratic at 2, so these adds reverse it into the a, b, c order read by
                        // SolveForYValue and GenerateEquationForm.
                        m_coefficients.Add(tempResults[2]);
                        m_coefficients.Add(tempResults[1]);
                        m_coefficients.Add(tempResults[0]);


                        double[] yValues = new double[m_Y.Count()];

                        m_Y.CopyTo(yValues, 0);

                        // Evaluates the fitted parabola at each sample x to get the predicted y
                        // values.
                        for (int i = 0; i < m_Y.Count(); i++)
                        {
                            yValues[i] = tempResults[2] * (Math.Pow(m_X[i], 2)) +
                                tempResults[1] * m_X[i] + tempResults[0];
                        }

                        // Observed y goes in the first slot and fitted y in the second, so this is
                        // the squared correlation of actual with predicted values, which for a
                        // least-squares fit with a constant term equals 1 − SSE/SST.
                        TrendlineEngine.ComputeR2(
                            m_Y, yValues,
                            m_avgY, yValues.Average(),
                            ref m_r2
                        );

                        TrendlineEngine.ComputeStandardError(m_Y, m_avgY,
                            m_r2, TrendLineType.Polynomial,
                            ref m_standardError
                        );
                    }

                    // Both the equation and the curve read m_coefficients, so they must come after
                    // it is filled; ComputeTrendLineData calls back into SolveForYValue on this
                    // instance.
                    m_equationForm = GenerateEquationForm();

                    TrendlineEngine.ComputeTrendLineData(m_X,
                        this,
                        ref m_trendlineX, ref m_trendlineY
                    );
                }
            }
            catch
            {
                m_isCalculationValid = false;
                ClearAll();
            }
        }

        /// <summary>
        /// True only when every x equals its paired y, meaning all points lie on y = x; the first
        /// differing pair returns false. Runs after validation, so the lengths match.
        /// </summary>
        private bool IsLinearData()
        {
            for (int i = 0; i < m_X.Count(); i++)
            {
                if (m_X[i] != m_Y[i])
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Solves the augmented system in M_Matrix in place. It has O_value+1 rows and O_value+2
        /// columns, and the last column (index up) is the right-hand side. Forward elimination with
        /// partial pivoting is followed by back substitution, and unknown m is written to
        /// cValues[m].
        /// </summary>
        private void RunGaussAlgorithm(
            double[,] M_Matrix,
            int O_value,
            ref double[] cValues)
        {
            int i, j, k, up; double c, d, e, d_var;
            up = O_value + 1;

            // Picks the row at or below i with the largest absolute entry in column i as the
            // pivot, which keeps every elimination factor at most 1 in magnitude.
            for (i = 0; i <= O_value; i++)
            {
                j = i;

                c = M_Matrix[j, i];
                e = Math.Abs(c);

                for (k = i + 1; k <= O_value; k++)
                {
                    c = M_Matrix[k, i];
                    d_var = Math.Abs(c);

                    if (e < d_var)
                    {
                        j = k;
                        e = d_var;
                    }
                }

                // Swaps from column i onward only, since entries left of i are already zero in
                // both rows.
                if (i < j)
                {
                    for (int l = i; l <= up; l++)
                    {
                        double value_i = M_Matrix[i, l];
                        double value_j = M_Matrix[j, l];
                        e = value_i;
                        M_Matrix[i, l] = value_j;
                        M_Matrix[j, l] = value_i;
                    }
                }

                // Zeroes column i below the pivot with factor e = M[k,i]/M[i,i]. Example: pivot
                // [5,9,17|22] and row [3,3,5|8] give e=0.6 and new row [0,-2.4,-5.2|-5.2].
                for (k = i + 1; k <= O_value; k++)
                {
                    double min = 0;
                    c = M_Matrix[k, i];
                    M_Matrix[k, i] = min;
                    d = M_Matrix[i, i];
                    e = c / d;
                    for (int l = i + 1; l <= up; l++)
                    {
                        d = M_Matrix[i, l];
                        c = M_Matrix[k, l];
                        double value = c - d * e;
                        M_Matrix[k, l] = value;
                    }
                }
            }

            // Back substitution from the last row upward: cValues[l] for every l > m is already
            // final when row m reads it, so earlier contents of cValues never matter.
            for (int m = O_value; m >= 0; m--)
            {

                c = M_Matrix[m, up];
                e = c;

                for (int l = m + 1; l <= O_value; l++)
                {
                    d = M_Matrix[m, l];
                    e = e - (d * cValues[l]);
                }

                c = M_Matrix[m, m];
                cValues[m] = e / c;
            }


        }

        /// <summary>
        /// Builds the degree-2 normal equations. tempValues[k] sums x^k for k=0..4, and t_triang[k]
        /// sums y·x^k for k=0..2. Row k becomes [Σx^k, Σx^(k+1), Σx^(k+2) | Σy·x^k]. cValues needs
        /// at least three slots and receives constant, linear and quadratic coefficients.
        /// </summary>
        private void SolvePolynomial(double[] m_X, double[] m_Y,
            ref double[] cValues)
        {
            int n = m_X.Count();

            int degree = 2;

            double[] tempValues = new double[(degree * 2) + 1];
            double[] t_triang = new double[degree + 1];

            for (int i = 0; i <= degree; i++)
            {
                tempValues[i] = 0;
                t_triang[i] = 0;
                cValues[i] = 0;
            }
            for (int t = degree + 1; t <= degree * 2; t++)
            {
                tempValues[t] = 0;

            }

            // The sum of x^0 is simply the point count.
            tempValues[0] = n;

            for (int i = 0; i < n; i++)
            {
                double Xpow = m_X[i];
                double Ypow = m_Y[i];

                t_triang[0] = t_triang[0] + Ypow;

                //Degree/order 2
                double Xownx = 1.0;

                // Xownx carries the running power of x: this loop adds x¹ and x² to both sums, and
                // the next continues to x³ and x⁴ for the matrix only.
                for (int j = 1; j <= degree; j++)
                {
                    Xownx = Xownx * Xpow;
                    tempValues[j] = tempValues[j] + Xownx;
                    t_triang[j] = t_triang[j] + (Ypow * Xownx);
                }

                for (int j = degree + 1; j <= degree * 2; j++)
                {
                    Xownx = Xownx * Xpow;
                    tempValues[j] = tempValues[j] + Xownx;
                }
            }



            int num_possolutions = degree;
            if (tempValues.Count() == 0)
                num_possolutions = tempValues.Count() - 1;

            if (num_possolutions < 0)
                return;

            // Example: points (0,1), (1,2), (2,5) give rows [3,3,5|8], [3,5,9|12], [5,9,17|22],
            // whose solution c=1, b=0, a=1 is y = x² + 1.
            double[,] sMatrix = new double[num_possolutions + 1, num_possolutions + 2];
            double value = 0;

            for (int k = 0; k <= num_possolutions; k++)
            {
                for (int i = 0; i <= num_possolutions; i++)
                {
                    value = tempValues[k + i];
                    sMatrix[k, i] = value;
                }
                value = t_triang[k];
                sMatrix[k, num_possolutions + 1] = value;
            }

            RunGaussAlgorithm(sMatrix, num_possolutions,
                ref cValues
            );
        }
        /// <summary>
        /// Builds the display string from m_coefficients in a, b, c order. When m_decimalPlaces is
        /// uint.MaxValue it writes {coef0}, {coef1}, {coef2} tokens instead of numbers; otherwise
        /// Globals.FormatDouble formats them to that many places.
        /// </summary>
        public string GenerateEquationForm()
        {
            string equationForm = "";

            double a = m_coefficients[0];
            double b = m_coefficients[1];
            double c = m_coefficients[2];

            //Automatically precise
            if (m_decimalPlaces == uint.MaxValue)
            {
                if (c == b && b == a && a == 0)
                    return "y = 0";

                // Signs live in the header strings, separate from the tokens: a gets "-" only when
                // negative, and a joining " + " is dropped when no earlier non-zero term exists.
                // Example: a=1, b=0, c=1 gives "y = x^2 + {coef2}".
                string aHeader = "";
                if (a < 0)
                    aHeader = "-";

                string bHeader = "";
                if (b > 0)
                {
                    if (a != 0)
                        bHeader = " + ";
                    else
                        bHeader = "";
                }
                else if (b < 0)
                    bHeader = " - ";

                string cHeader = "";
                if (c > 0)
                {
                    if (a != 0 || b != 0)
                        cHeader = " + ";
                    else
                        cHeader = "";
                }
                else if (c < 0)
                    cHeader = " - ";


                string aValue = aHeader;
                if (a != 0)
                {
                    // A coefficient of magnitude 1 writes only the power of x, since its sign is
                    // already in the header.
                    if (Math.Abs(a) == 1)
                        aValue += "x^2";
                    else
                        aValue += "{coef0} * (x^2)";
                }


                string bValue = bHeader;
                if (b != 0)
                {
                    if (Math.Abs(b) == 1)
                        bValue += "x";
                    else
                        bValue += "{coef1} * x";
                }

                string cValue = cHeader;
                if (c != 0)
                    cValue += "{coef2}";

                equationForm = "y = " + aValue + bValue + cValue;

            }
            else
            {
                if (c == b && b == a && a == 0)
                    return "y = 0";

                // plusSignHeader joins the a and b terms, and plusSignHeader2 joins the b and c
                // terms. Each is emptied when a neighbouring term is absent and becomes a minus
                // when the following coefficient is negative.
                string plusSignHeader = " + ";
                string plusSignHeader2 = " + ";

                if (a == 0 || (a != 0 && b == 0))
                    plusSignHeader = "";

                if (b < 0)
                {
                    if (a == 0)
                        plusSignHeader = "- ";
                    else
                        plusSignHeader = " - ";
                }

                if (c == 0 || (c != 0 && b == 0 && a == 0))
                    plusSignHeader2 = "";

                if (c < 0)
                    plusSignHeader2 = " - ";

                string aValue = "";
                if (a > 0 || a < 0)
                {
                    // a keeps its own sign through FormatDouble, while b and c are formatted as
                    // absolute values because their sign sits in the joining header; only exactly
                    // 1 drops the number.
                    if (a == 1)
                        aValue = "x^2";
                    else
                        aValue = Globals.FormatDouble(a, m_decimalPlaces, true) + "*(x^2)";
                }

                string bValue = "";
                if (b > 0 || b < 0)
                {
                    if (b == 1)
                        bValue = "x";
                    else
                        bValue = Globals.FormatDouble(Math.Abs(b), m_decimalPlaces, true) + "*x";
                }

                string cValue = "";
                if (c > 0 || c < 0)
                    cValue = Globals.FormatDouble(Math.Abs(c), m_decimalPlaces, true);

                // Example: a=2, b=-3, c=0.5 gives " - " before b and " + " before c, so "y =
                // 2*(x^2) - 3*x + 0.5", with the digits as FormatDouble renders them.
                equationForm = "y = " + aValue + plusSignHeader + bValue + plusSignHeader2 + cValue;
            }
            return equationForm;
        }

        /// <summary>
        /// Returns a·x² + b·x + c, or null when the calculation is invalid; on the linear path a is
        /// 0. Example: a=1, b=0, c=1 at x=3 gives 10.
        /// </summary>
        public override double? SolveForYValue(double x)
        {
            if (IsCalculationValid)
            {
                double a = m_coefficients[0];
                double b = m_coefficients[1];
                double c = m_coefficients[2];
                double calcY = a * Math.Pow(x, 2) + b * x + c;
                return calcY;
            }
            return null;
        }
    }

    /// <summary>
    /// Stateless helpers shared by trendline algorithms, passing results back through ref
    /// parameters, plus the list-based entry points.
    /// </summary>
    public class TrendlineEngine
    {
        /// <summary>
        /// Counts distinct x values. y values are grouped per x but never change the count, and the
        /// result is 0 for empty input or when every x is equal. Example: x=[1,1,2] gives 2
        /// whatever y holds.
        /// </summary>
        public static int GetUniqueDataPointCount(double[] m_X,
            double[] m_Y)
        {
            int count = m_X.Count();
            Hashtable ht = new Hashtable();

            if (count == 0)
                return ht.Count;
            
            //If all X data is the same no trendline can be formed
            bool allXDataIsSame = true;
            double previousValue = 0;
            // Compares each x with the first and stops at the first difference.
            for(int i = 0; i < count; i++)
            {
                double xValue = m_X[i];
                if(i == 0 )
                {
                    previousValue = xValue;
                }
                if(previousValue != xValue)
                {
                    allXDataIsSame = false;
                    break;
                }
            }

            if (allXDataIsSame)
                return ht.Count;

            for (int i = 0; i < count; i++)
            {
                double x = m_X[i];
                double y = m_Y[i];

                //Check for duplicates in x values. If there are
                //at least 2 unique x values then we can compute
                //a trendline
                if (ht.ContainsKey(x))
                {
                    var valueCollection = (List<double>)ht[x];
                    if (!valueCollection.Contains(y))
                        valueCollection.Add(y);
                }
                else
                {
                    var listObj = new List<double>();
                    listObj.Add(y);
                    ht.Add(x, listObj);
                }
            }

            return ht.Count;
        }

        /// <summary>
        /// Valid only when the arrays are non-empty, equal in length and hold at least two distinct
        /// x. uniqueDataPoints is written only once the length checks pass.
        /// </summary>
        public static bool ValidateTrendlineData(double[] m_X, double[] m_Y,
            ref int uniqueDataPoints)
        {

            if (m_X.Count() == 0 && m_Y.Count() == 0)
                return false;

            if (m_X.Count() != m_Y.Count())
                return false;

            uniqueDataPoints = GetUniqueDataPointCount(m_X, m_Y);

            //In order to draw a trendline you need at least 2 unique
            //points.
            if (uniqueDataPoints < 2)
                return false;

            return true;
        }

        /// <summary>
        /// Uses deviations from the given means, which is algebraically equal to the N·Σxy form
        /// below, so the means must belong to these arrays. Example: x=[1,2,3], y=[2,4,6] give
        /// numerator 4, denominator 2, slope 2 and intercept 4 − 2·2 = 0.
        /// </summary>
        public static void ComputeLinearSlopeAndYIntercept(
            double[] x, double[] y,
            double avgX, double avgY,
            ref double slope,
            ref double yIntercept)
        {
            //Slope of SLOPE
            //N * Sum(x_i,y_i) - Sum(x_i) * Sum(y_i) /
            //N * Sum(x_i^2) - (Sum(x_i))^2

            double numerator = 0;
            double denominator = 0;

            for (int i = 0; i < x.Count(); i++)
            {
                numerator += (x[i] - avgX) * (y[i] - avgY);
                denominator += Math.Pow((x[i] - avgX), 2);
            }

            //You can get a line = 0 valid trendline.... however the
            //y intercept isn't equal to 0 but a line function...
            //y = meanX or y = 4 for example
            if (numerator == 0 && denominator == 0)
            {
                slope = 0;
                yIntercept = avgY;
                return;
            }

            slope = numerator / denominator;

            //Intercept of SLOPE
            yIntercept = (avgY - (slope * avgX));

            return;
        }

        /// <summary>
        /// Replaces logYArray with a new array of logarithms in logBase. Returns false on empty
        /// input or at the first y ≤ 0, leaving the new array only partly filled.
        /// </summary>
        public static bool GetLogValues(double[] yArray,
            ref double[] logYArray,
            double logBase)
        {
            if (yArray.Count() == 0)
                return false;

            logYArray = new double[yArray.Count()];

            for (long i = 0; i < yArray.Count(); i++)
            {
                //Don't allow 0 or negative numbers
                if (yArray[i] <= 0)
                    return false;

                double y = yArray[i];
                logYArray[i] = Math.Log(y, logBase);
            }
            return true;
        }

        /// <summary>
        /// Spreads x.Count() evenly spaced points from the minimum to the maximum x, and allocates
        /// m_trendlineY at the same length but leaves it zeroed for the caller. Min throws on empty
        /// input. Example: x=[3,1,5,2] gives 1, 2.333…, 3.667…, 5.
        /// </summary>
        public static void ComputeTrendLineXValues(double[] x,
            ref double[] m_trendlineX,
            ref double[] m_trendlineY)
        {
            //Generate X Axis
            double minXValue = x.Min();
            double maxXValue = x.Max();
            int noOfSeries = x.Count();
            m_trendlineX = new double[noOfSeries];
            m_trendlineY = new double[noOfSeries];

            //Pick start and end limit to generate trendline points
            double steps = (maxXValue - minXValue) / (noOfSeries - 1);

            m_trendlineX[0] = minXValue;
            for (int k = 1; k < (noOfSeries - 1); k++)
            {
                m_trendlineX[k] = m_trendlineX[k - 1] + steps;
            }
            // The last point is set to the maximum directly rather than by adding steps, so
            // accumulated rounding cannot leave the curve short of the data range.
            m_trendlineX[noOfSeries - 1] = maxXValue;
        }

        public static void ComputeTrendLineData(double[] m_X,
            TrendLineAlgorithm alg,
            ref double[] m_trendlineX,
            ref double[] m_trendlineY)
        {
            ComputeTrendLineXValues(m_X, ref m_trendlineX, ref m_trendlineY);

            //Gets the curve values
            for (int i = 0; i < m_X.Count(); i++)
            {
                m_trendlineY[i] = Convert.ToDouble(alg.SolveForYValue(m_trendlineX[i]));
            }
        }

        /// <summary>
        /// Squared Pearson correlation (Σdx·dy)² / (Σdx²·Σdy²). Example: x=[1,2,3], y=[2,4,6] give
        /// 16/(2·8) = 1. A zero numerator with either spread zero returns 1 instead of dividing 0
        /// by 0; with both spreads non-zero it gives 0.
        /// </summary>
        public static void ComputeR2(double[] x, double[] y,
            double avgX, double avgY,
            ref double m_r2)
        {
            double numerator = 0;

            double xMeanSqResiduals = 0;
            double yMeanSqResiduals = 0;

            for (int i = 0; i < x.Count(); i++)
            {
                //Compute R Square to check how well the data fits
                numerator += (x[i] - avgX) *
                    (y[i] - avgY);

                xMeanSqResiduals += Math.Pow((x[i] - avgX), 2);

                yMeanSqResiduals += Math.Pow((y[i] - avgY), 2);
            }

            if (numerator == 0 &&
                (xMeanSqResiduals == 0 ||
                yMeanSqResiduals == 0))
            {
                m_r2 = 1;
                return;
            }

            m_r2 = Math.Pow(numerator, 2) / (xMeanSqResiduals *
                yMeanSqResiduals);
        }

        /// <summary>
        /// With two or fewer points, or three or fewer for a polynomial, the degrees of freedom
        /// would be zero or negative. In that case standardError is left unchanged.
        /// </summary>
        public static void ComputeStandardError(double[] y, double avgY,
            double rSquare, TrendLineType trendLineType,
            ref double standardError)
        {
            double yMeanSqResiduals = 0;

            if (y.Count() <= 2 || (trendLineType == TrendLineType.Polynomial && y.Count() <= 3))
                return;

            for (int i = 0; i < y.Count(); i++)
            {
                yMeanSqResiduals += Math.Pow(y[i] - avgY, 2);
            }

            // (1 − R²)·SST is the residual sum of squares, divided by n − 3 for the polynomial or
            // n − 2 otherwise. Example: linear, n=5, SST=10, R²=0.8 gives sqrt(2/3) ≈ 0.816.
            if (trendLineType == TrendLineType.Polynomial)
                standardError = Math.Sqrt((1 - rSquare) *
                    yMeanSqResiduals / ((double)y.Count() - 3));
            else
                standardError = Math.Sqrt((1 - rSquare) *
                    yMeanSqResiduals / ((double)y.Count() - 2));
        }

        /// <summary>
        /// Returns null for null, empty or mismatched lists. Drops every pair where either side is
        /// null while keeping the pairs aligned, then forwards to the other overload, which returns
        /// null if every pair was dropped.
        /// </summary>
        public static TrendLineClass CalculateTrendline(
            List<double?> XList,
            List<double?> YList,
            uint decimalPlaces)
        {
            TrendLineClass trendline = null;

            if (XList == null || YList == null)
                return trendline;

            if (XList.Count == 0 || YList.Count == 0)
                return trendline;

            if (XList.Count != YList.Count)
                return trendline;

            List<double> oXList = new List<double>();
            List<double> oYList = new List<double>();

            for (int i = 0; i < XList.Count; i++)
            {
                double? x = XList[i];
                double? y = YList[i];

                if (x.HasValue == false || y.HasValue == false)
                    continue;

                oXList.Add((double)x);
                oYList.Add((double)y);
            }

            return CalculateTrendline(
                oXList, oYList, decimalPlaces
            );
        }

        /// <summary>
        /// One TrendLineClass is created with the first type from Globals.GetValidTrendlineTypes
        /// and reused for the rest: each later type is assigned and Compute runs again. The
        /// instance is returned after the last type, or null when the type list is empty.
        /// </summary>
        public static TrendLineClass CalculateTrendline(
            List<double> XList,
            List<double> YList,
            uint decimalPlaces)
        {
            TrendLineClass trendline = null;

            if (XList == null || YList == null)
                return trendline;

            if (XList.Count == 0 || YList.Count == 0)
                return trendline;

            if (XList.Count != YList.Count)
                return trendline;

            List<TrendLineType> validTrendlines = Globals.
                GetValidTrendlineTypes();

            foreach (var trendlineType in validTrendlines)
            {
                if(trendline == null)
                {
                    trendline = new TrendLineClass(XList,
                        YList, trendlineType);
                }
                else
                {
                    trendline.TrendLineType = trendlineType;
                }

                // DecimalPlaces is reapplied on every pass, before each Compute.
                trendline.DecimalPlaces = decimalPlaces;
                trendline.Compute();
            }
            return trendline;
        }
    }
}

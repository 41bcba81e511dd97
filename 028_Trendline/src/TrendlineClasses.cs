/*
 * Fits trend lines of several shapes to a set of x,y points and reports each fit's coefficients,
 * equation text, R2, standard error and plotted points. TrendLineClass copies the input points
 * once, builds an algorithm object for each type from Globals.GetValidTrendlineTypes over those
 * shared arrays, and keeps them in a SortedList keyed by TrendLineType. The current TrendLineType
 * decides which algorithm the result properties, Compute and the graph point methods work on.
 * Compute checks the data and runs that algorithm's Calculate, which fills the public result
 * fields through TrendlineEngine helpers and the algorithm's own GenerateEquationForm. The linear,
 * exponential, logarithmic and power algorithms each reduce to a straight-line fit, the last three
 * on natural-log-transformed data.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Globalization;

namespace Trendline
{
    public static class Globals
    {
        /// <summary>
        /// Treats two nulls as equal and a single null as unequal, then compares ordinally ignoring
        /// case, so "linear" and "LINEAR" match; ConvertTrendlineTypeFromName relies on this for
        /// case-insensitive names.
        /// </summary>
        public static bool CompareString(string value1, string value2)
        {
            if (value1 == null && value2 == null)
            {
                return true;
            }
            else if (value1 == null && value2 != null)
            {
                return false;
            }
            else if (value1 != null && value2 == null)
            {
                return false;
            }

            return System.String.Equals(value1, value2, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Formats value to at most decimalPlace digits after the point. The equation builders in
        /// this file call it only when m_decimalPlaces is not UInt32.MaxValue, since that value
        /// marks "no fixed decimals".
        /// </summary>
        public static string FormatDouble(double value, uint decimalPlace, bool needNumberGroupSeparator = true)
        {
            double rounded = System.Math.Round(value, (int)decimalPlace);

            // With the "#." pattern below, a value that rounds to zero would print as an empty
            // string, so the unrounded value is written in E notation instead; 0.0004 with 2
            // places rounds to 0 and is formatted with "E2" as 4.00 times a power of ten. An exact
            // zero also takes this path.
            if (rounded == 0)
            {
                //we need to show the scientific notation
                string format = "E" + decimalPlace.ToString();
                return value.ToString(format);
            }
            else
            {    
                // Works on a clone so the separator change stays local to this call and does not
                // alter the culture's own NumberFormatInfo.
                NumberFormatInfo info = (NumberFormatInfo)System.Globalization.CultureInfo.CurrentCulture.NumberFormat.Clone();
                if (!needNumberGroupSeparator)
                {
                    //we need to remove the group separator
                    info.NumberGroupSeparator = "";
                }

                // Builds a custom pattern of "#." followed by one "#" per decimal place, e.g. 2
                // places gives "#.##"; "#" placeholders drop insignificant zeros, so 1234.5678
                // prints as 1234.57, 2.50 as 2.5, 3.0 as 3 and 0.5 as .5.
                string format = "#.";
                for (uint index = 0; index < decimalPlace; index++)
                {
                    format += "#";
                }
                return value.ToString(format,info);
            }
        }

        /// <summary>
        /// Returns every TrendLineType except Unknown, in the order Enum.GetValues yields them;
        /// TrendLineClass uses this list to decide which algorithm objects to create.
        /// </summary>
        public static List<TrendLineType> GetValidTrendlineTypes()
        {
            List<TrendLineType> list = new List<TrendLineType>();
            TrendLineType[] values = (TrendLineType[])(Enum.GetValues(typeof(TrendLineType)));

            foreach (TrendLineType type in values)
            {
                if (type != TrendLineType.Unknown)
                {
                    list.Add(type);
                }
            }

            return list;
        }

        /// <summary>
        /// Returns 0 for a null or empty array instead of letting Average throw on an empty
        /// sequence.
        /// </summary>
        public static double CalculateAverage(double[] values)
        {
            if (values == null || values.Length == 0)
            {
                return 0;
            }

            // When every element equals the first, the first value is returned exactly rather than
            // whatever summing and dividing produce, e.g. {0.1, 0.1, 0.1} returns 0.1 directly.
            // The loop stops at the first element that differs.
            bool isAllTheSame = true;
            double firstValue = values[0];
            for (int index=0;index<values.Length;index++)
            {
                if (values[index] != firstValue)
                {
                    isAllTheSame = false;
                    break;
                }
            }

            if (isAllTheSame)
            {
                return values[0];
            }
            return values.Average();
        }
    }

    /// <summary>
    /// Pairs entries by index: XList[i] goes with YList[i] only as long as callers add to both
    /// lists together, as AddGraphPoints does. The setters replace the list instances.
    /// </summary>
    public class GraphPoints
    {
        /*
         * This class holds the x and y points that the user has input to
         * calculate their trendline.
         */

        public List<double> XList
        {
            get { return this.xList; }
            set { this.xList = value; }
        }

        public List<double> YList
        {
            get { return this.yList; }
            set { this.yList = value; }
        }

        private List<double> xList = new List<double>();
        private List<double> yList = new List<double>();
    }

    /// <summary>
    /// The per-type members all act on the algorithm selected by m_trendLineType, and
    /// GetBestShownR2TrendlineTypeName changes that selection as a side effect.
    /// </summary>
    public class TrendLineClass
    {
        /*

    This class holds all the information associated with a trendline.  The trendline
    is given the original x and y input points, as well as what type of trendline the
    user desires.  The x and y trendline points are associated to the trendline, as well
    as desired statistical information.

    Derived classes are responsible for overriding the Calculate() method to return
    the x and y points, as well as the coefficients.

         */

        private double[] m_X;
        private double[] m_Y;

        /// <summary>
        /// Copies the SortedList keys, so the array lists the built algorithm types in ascending
        /// TrendLineType order and changing it does not affect this object.
        /// </summary>
        public TrendLineType[] TrendLineList
        {
            get
            {
                TrendLineType[] supportTypes = new TrendLineType[m_algorithms.Count];
                m_algorithms.Keys.CopyTo(supportTypes, 0);
                return supportTypes;
            }
        }
        /// <summary>
        /// Zero when the constructor rejected its input and built no algorithms.
        /// </summary>
        public int AvailableTrendLines
        {
            get { return m_algorithms.Count; }
        }
        /// <summary>
        /// Selects the algorithm used by the result properties, Compute, SolveForYValue and the
        /// graph point methods; setting it does not recompute anything.
        /// </summary>
        public TrendLineType TrendLineType
        {
            get { return m_trendLineType; }
            set { m_trendLineType = value; }
        }

        /// <summary>
        /// Returns the constructor's own array, not a clone, so writes through it change the data
        /// every algorithm fits; null if the constructor rejected its input.
        /// </summary>
        public double[] SourceDataX
        {
            get
            {
                return m_X;
            }
        }

        public double[] SourceDataY
        {
            get
            {
                return m_Y;
            }
        }


        /// <summary>
        /// ToList hands the caller a separate list. m_trendlineX is filled only by a successful
        /// Calculate; before that, or after ClearAll, it is null and ToList throws. The current
        /// type must have an algorithm.
        /// </summary>
        public List<double> TrendLineX
        {
            get
            {
                TrendLineAlgorithm algorithm = (TrendLineAlgorithm)m_algorithms[m_trendLineType];
                return algorithm.m_trendlineX.ToList();
            }
        }
        public List<double> TrendLineY
        {
            get
            {
                TrendLineAlgorithm algorithm = (TrendLineAlgorithm)m_algorithms[m_trendLineType];
                return algorithm.m_trendlineY.ToList();
            }
        }
        /// <summary>
        /// Unlike TrendLineX and TrendLineY this returns the algorithm's own list, so the caller
        /// sees later changes and can alter it. Order depends on type: [slope, intercept] for
        /// linear and logarithmic, [c, slope] for exponential and power.
        /// </summary>
        public List<double> Coefficients
        {
            get
            {
                TrendLineAlgorithm algorithm = (TrendLineAlgorithm)m_algorithms[m_trendLineType];
                return algorithm.m_coefficients;
            }
        }
        /// <summary>
        /// Holds {coef0} and {coef1} placeholders when DecimalPlaces is UInt32.MaxValue, or numbers
        /// formatted at DecimalPlaces otherwise; reads "Invalid" until a calculation sets it.
        /// </summary>
        public string EquationForm
        {
            get
            {
                TrendLineAlgorithm algorithm = (TrendLineAlgorithm)m_algorithms[m_trendLineType];
                return algorithm.m_equationForm;
            }
        }
        /// <summary>
        /// For exponential and power fits this value is computed on the log-transformed data, not
        /// on the raw points.
        /// </summary>
        public double R2
        {
            get
            {
                TrendLineAlgorithm algorithm = (TrendLineAlgorithm)m_algorithms[m_trendLineType];
                return algorithm.m_r2;
            }
        }
        public double StandardError
        {
            get
            {
                TrendLineAlgorithm algorithm = (TrendLineAlgorithm)m_algorithms[m_trendLineType];
                return algorithm.m_standardError;
            }
        }
        /// <summary>
        /// The equation text is built inside Calculate, so a new value here only shows in
        /// EquationForm after the next Compute.
        /// </summary>
        public uint DecimalPlaces
        {
            get
            {
                TrendLineAlgorithm algorithm = (TrendLineAlgorithm)m_algorithms[m_trendLineType];
                return algorithm.m_decimalPlaces;
            }
            set
            {
                TrendLineAlgorithm algorithm = (TrendLineAlgorithm)m_algorithms[m_trendLineType];
                algorithm.m_decimalPlaces = value;
            }
        }

        /// <summary>
        /// Walks every built type in ascending order, makes each one current, and keeps the name of
        /// the one with the highest R2 among those that pass IsValid and are shown. A null
        /// dictionary shows every type; a type missing from a non-null dictionary is hidden. Ties
        /// keep the earlier type because the test is strictly greater. Returns "" when none
        /// qualifies and leaves TrendLineType on the last type visited. Example: Linear 0.91 and
        /// Exponential 0.97 with only Linear shown gives "Linear".
        /// </summary>
        public string GetBestShownR2TrendlineTypeName(Dictionary<TrendLineType, bool> trendlineShowDict)
        {
            string typeName = "";
            // Starts at -1 so a qualifying type whose R2 is 0 still beats it.
            double bestR2 = -1;

            foreach (TrendLineType type in this.TrendLineList)
            {
                this.m_trendLineType = type;

                bool isShown = false;
                if (trendlineShowDict == null)
                {
                    isShown = true;
                }
                else if (trendlineShowDict.ContainsKey(this.m_trendLineType) && (trendlineShowDict[this.m_trendLineType] == true))
                {
                    isShown = true;
                }

                // IsValid reads the stored IsCalculationValid flag and R2 the stored value, so a
                // type that was never computed counts as valid with its initial R2 of 0.
                if (this.IsValid() && isShown && this.R2 > bestR2)
                {
                    typeName = type.ToString();
                    bestR2 = this.R2;
                }
            }
            return typeName;
        }

        /// <summary>
        /// Points are kept per current type; that type's GraphPoints entry is created on first use.
        /// </summary>
        public void AddGraphPoints(double x, double y)
        {
            if (!this.m_graphPointsDict.ContainsKey(m_trendLineType))
            {
                GraphPoints points = new GraphPoints();
                this.m_graphPointsDict.Add(m_trendLineType, points);
            }

            this.m_graphPointsDict[m_trendLineType].XList.Add(x);
            this.m_graphPointsDict[m_trendLineType].YList.Add(y);
        }

        /// <summary>
        /// Looks for an exact double match of x among the current type's stored X values; false
        /// when the type has no entry or no points.
        /// </summary>
        public bool IsGraphPointExist(double x)
        {
            if (!this.m_graphPointsDict.ContainsKey(m_trendLineType))
            {
                return false;
            }

            if (this.m_graphPointsDict[m_trendLineType].XList.Count == 0)
            {
                return false;
            }

            if (this.m_graphPointsDict[m_trendLineType].XList.IndexOf(x) >= 0)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Returns the stored list itself, so callers can change it; throws KeyNotFoundException
        /// when no point was ever added for the current type. The Y version below behaves the same
        /// way.
        /// </summary>
        public List<double> GetXGraphPointList()
        {
            return this.m_graphPointsDict[m_trendLineType].XList;
        }

        public List<double> GetYGraphPointList()
        {
            return this.m_graphPointsDict[m_trendLineType].YList;
        }

        /// <summary>
        /// Counts stored X values across all types, not only the current one; e.g. 3 points under
        /// Linear and 2 under Power gives 5.
        /// </summary>
        public int GetGraphPointsCount()
        {
            int count = 0;
            if (this.m_graphPointsDict == null)
            {
                return count;
            }
            foreach(var pair in this.m_graphPointsDict)
            {
                count += pair.Value.XList.Count;
            }
            return count;
        }

        /// <summary>
        /// Empties only the current type's lists and keeps its entry; a type with no entry is left
        /// alone.
        /// </summary>
        public void ClearGraphPoints()
        {
            if (!this.m_graphPointsDict.ContainsKey(m_trendLineType))
            {
                return;
            }

            this.m_graphPointsDict[m_trendLineType].XList.Clear();
            this.m_graphPointsDict[m_trendLineType].YList.Clear();
        }

        /// <summary>
        /// Delegates to the current type's algorithm, which returns null when its calculation is
        /// marked invalid.
        /// </summary>
        public double? SolveForYValue(double definedX)
        {
            TrendLineAlgorithm algorithm = (TrendLineAlgorithm)m_algorithms[m_trendLineType];
            return algorithm.SolveForYValue(definedX);
        }

        /// <summary>
        /// Maps a name to a type without regard to case: null or empty gives Linear, "power" gives
        /// Power, and an unmatched name such as "Quadratic" gives Unknown.
        /// </summary>
        public static TrendLineType ConvertTrendlineTypeFromName(string trendlineTypeName)
        {
            if (String.IsNullOrEmpty(trendlineTypeName))
            {
                return TrendLineType.Linear;
            }
            if (Globals.CompareString(trendlineTypeName, "Linear"))
            {
                return TrendLineType.Linear;
            }
            if (Globals.CompareString(trendlineTypeName, "Exponential"))
            {
                return TrendLineType.Exponential;
            }
            if (Globals.CompareString(trendlineTypeName, "Logarithmic"))
            {
                return TrendLineType.Logarithmic;
            }
            if (Globals.CompareString(trendlineTypeName, "Power"))
            {
                return TrendLineType.Power;
            }
            if (Globals.CompareString(trendlineTypeName, "Polynomial"))
            {
                return TrendLineType.Polynomial;
            }

            return TrendLineType.Unknown;
        }

        /// <summary>
        /// Starts as Unknown, which IsValid rejects, until the constructor or the TrendLineType
        /// setter assigns a type.
        /// </summary>
        TrendLineType m_trendLineType = TrendLineType.Unknown;

        //TrendLineType is the key, GraphPoints is the X,Y graph points
        Dictionary<TrendLineType, GraphPoints> m_graphPointsDict = new Dictionary<TrendLineType, GraphPoints>();

        //TrendLineType is the key, TrendLineAlgorithm is the TrendLine algorithm.
        SortedList m_algorithms = new SortedList();

        /// <summary>
        /// Rejects null or unequal-length lists by returning with no data and no algorithms, which
        /// leaves IsValid false and the result properties unusable. Otherwise it copies the points
        /// into arrays owned by this object, so later edits to the caller's lists do not reach the
        /// fits.
        /// </summary>
        public TrendLineClass(List<double> X, List<double> Y, TrendLineType trendLineType)
        {
            if (X == null || Y == null)
            {
                return;
            }
            if (X.Count != Y.Count)
            {
                return;
            }

            double[] tempX = X.ToArray();
            double[] tempY = Y.ToArray();

            this.m_X = new double[X.Count];
            this.m_Y = new double[Y.Count];
            for (int index = 0; index < X.Count; index++)
            {
                this.m_X[index] = tempX[index];
                this.m_Y[index] = tempY[index];
            }

            m_trendLineType = trendLineType;

            // Builds an algorithm for each listed type regardless of trendLineType, and all of
            // them share the same m_X and m_Y arrays.
            List<TrendLineType> list = Globals.GetValidTrendlineTypes();
            foreach (TrendLineType type in list)
            {
                switch (type)
                {
                    case TrendLineType.Linear:
                        {
                            LinearAlgorithm algorithm = new LinearAlgorithm(m_X, m_Y);
                            m_algorithms.Add(type, algorithm);
                        }
                        break;

                    case TrendLineType.Exponential:
                        {
                            ExponentialAlgorithm algorithm = new ExponentialAlgorithm(m_X, m_Y);
                            m_algorithms.Add(type, algorithm);
                        }
                        break;

                    case TrendLineType.Logarithmic:
                        {
                            LogarithmicTrendLine algorithm = new LogarithmicTrendLine(m_X, m_Y);
                            m_algorithms.Add(type, algorithm);
                        }
                        break;

                    case TrendLineType.Power:
                        {
                            PowerTrendLine algorithm = new PowerTrendLine(m_X, m_Y);
                            m_algorithms.Add(type, algorithm);
                        }
                        break;

                    case TrendLineType.Polynomial:
                        {
                            PolynomialTrendLine algorithm = new PolynomialTrendLine(m_X, m_Y);
                            m_algorithms.Add(type, algorithm);
                        }
                        break;

                    default:
                        break;

                }
            }

        }

        /// <summary>
        /// Checks in order: a known type, non-null and non-empty point arrays of equal length, more
        /// than one distinct X value, and finally the algorithm's own IsCalculationValid flag.
        /// </summary>
        public bool IsValid()
        {
            if (m_trendLineType == TrendLineType.Unknown)
            {
                return false;
            }
            if (this.m_X == null || this.m_Y == null)
            {
                return false;
            }
            if (m_X.Count() == 0 || m_Y.Count() == 0)
            {
                return false;
            }
            if (m_X.Count() != m_Y.Count())
            {
                return false;
            }
            
            // Only X is tested. With all X equal, the spread sum((X - Xavg)^2) in the slope
            // formula is zero; e.g. X = {2, 2, 2} has one distinct value and is rejected.
            int distinctCount = m_X.Distinct().Count();
            if (distinctCount == 1)
            {
                //all the X values are the same, calculation will not be valid and will fail.
                return false;
            }

            TrendLineAlgorithm algorithm = (TrendLineAlgorithm)m_algorithms[m_trendLineType];
            return algorithm.IsCalculationValid;
        }

        /// <summary>
        /// Runs the current type's fit. A missing algorithm returns quietly, and a failed IsValid
        /// marks the algorithm invalid without calculating. Because IsValid includes that flag, an
        /// algorithm once marked invalid is not recalculated by later Compute calls. Exceptions
        /// from any step are caught and dropped, so callers learn of a failure only through IsValid
        /// or IsCalculationValid.
        /// </summary>
        public void Compute()
        {
            try
            {
                // The non-generic SortedList indexer yields null for a missing key rather than
                // throwing, and the null check below relies on that.
                TrendLineAlgorithm algorithm = (TrendLineAlgorithm)m_algorithms[m_trendLineType];
                if (algorithm == null)
                {
                    return;
                }

                if (!IsValid())
                {
                    //directly mark it as invalid
                    algorithm.IsCalculationValid = false;
                    return;
                }

                if (!m_algorithms.ContainsKey(m_trendLineType))
                {
                    algorithm.IsCalculationValid = false;
                    return;
                }

                algorithm.Calculate();
            }
            catch (System.Exception ex)
            {
                String msg = ex.Message;
            }
        }
    }


    //---------------------------------------------------------------
    // TrendLine Algorithm
    //---------------------------------------------------------------
    public abstract class TrendLineAlgorithm
    {
        /// <summary>
        /// Result fields written by Calculate and read through TrendLineClass; the plotted arrays
        /// stay null until a calculation succeeds.
        /// </summary>
        public double[] m_trendlineX;
        public double[] m_trendlineY;
        public string m_equationForm = "Invalid";
        public List<double> m_coefficients = new List<double>();
        /// <summary>
        /// UInt32.MaxValue marks no fixed precision: GenerateEquationForm then writes {coef0} and
        /// {coef1} placeholders instead of formatted numbers.
        /// </summary>
        public uint m_decimalPlaces = UInt32.MaxValue;
        public double m_r2 = 0;
        public double m_standardError = 0;

        //if the calculation values are crazy get it wrong, the below value will be set to false
        public bool m_isCalculationValid = true;

        public bool IsCalculationValid
        {
            get { return m_isCalculationValid; }
            set { m_isCalculationValid = value; }
        }
        public uint DecimalPlaces
        {
            get { return m_decimalPlaces; }
            set { m_decimalPlaces = value; }
        }

        /// <summary>
        /// Puts every result back to its default after a failed calculation, DecimalPlaces
        /// included; the validity flag is left alone, and each catch block sets it false before
        /// calling this.
        /// </summary>
        public void ClearAll()
        {
            m_trendlineX = null;
            m_trendlineY = null;
            m_r2 = 0;
            m_standardError = 0;
            m_equationForm = "Invalid";
            m_coefficients.Clear();
            m_decimalPlaces = System.UInt32.MaxValue;
        }

        public TrendLineAlgorithm()
        {
        }

        /// <summary>
        /// These base versions throw; each algorithm class here overrides both.
        /// </summary>
        public virtual void Calculate()
        {
            throw new System.Exception("Calculate() must be overridden");
        }
        public virtual Nullable<double> SolveForYValue(double definedX)
        {
            throw new System.Exception("SolveForYValue() must be overridden");
        }
    }
    public class LinearAlgorithm : TrendLineAlgorithm
    {
        /************************************************
        Given the equation y = slope*X + yIntercept

        dX bar = X.Average();
        dY bar = Y.Average();

        slope(m) = sum( (X - Xavg)*(Y-Yavg) ) / sum( (X - Xavg)(X - Xavg) )
        yIntercept(b) = Yavg - slope * Xavg;
        ************************************************/

        private double[] m_X;
        private double[] m_Y;
        private double m_avgX;
        private double m_avgY;
        private double m_slope;
        private double m_yIntercept;

        /// <summary>
        /// Keeps references to the given arrays; TrendLineClass passes the same arrays to every
        /// algorithm.
        /// </summary>
        public LinearAlgorithm(double[] xValues, double[] yValues)
        {
            this.m_X = xValues;
            this.m_Y = yValues;
        }

        /// <summary>
        /// Order matters: the averages feed slope, intercept and R2; R2 feeds the standard error;
        /// the equation uses the stored slope and intercept; coefficients are stored as [slope,
        /// intercept]; the plotted points come last and are given this algorithm. Any exception
        /// marks the fit invalid and clears every result.
        /// </summary>
        public override void Calculate()
        {
            try
            {
                m_avgX = Trendline.Globals.CalculateAverage(m_X);
                m_avgY = Trendline.Globals.CalculateAverage(m_Y);

                Trendline.TrendlineEngine.ComputeLinearSlopeAndYIntercept(m_X, m_Y, m_avgX, m_avgY, ref m_slope, ref m_yIntercept);
                Trendline.TrendlineEngine.ComputeR2(m_X, m_Y, m_avgX, m_avgY, ref m_r2);
                Trendline.TrendlineEngine.ComputeStandardError(m_Y, m_avgY, m_r2, TrendLineType.Linear, ref m_standardError);
                m_equationForm = GenerateEquationForm();
                m_coefficients.Add(m_slope);
                m_coefficients.Add(m_yIntercept);
                Trendline.TrendlineEngine.ComputeTrendLineData(this.m_X, this, ref m_trendlineX, ref m_trendlineY);
            }
            catch
            {
                this.m_isCalculationValid = false;
                ClearAll();
            }
        }
        /// <summary>
        /// Evaluates slope * x + intercept, e.g. slope 2, intercept 1 and x 3 give 7; null when the
        /// fit is marked invalid.
        /// </summary>
        public override Nullable<double> SolveForYValue(double x)
        {
            if (this.IsCalculationValid)
            {
                double slope = m_slope;
                double yIntercept = m_yIntercept;
                return slope * x + yIntercept;
            }

            return null;
        }

        /// <summary>
        /// Placeholder text when DecimalPlaces is UInt32.MaxValue, formatted numbers otherwise. In
        /// both modes the intercept's sign becomes the operator between the terms.
        /// </summary>
        private string GenerateEquationForm()
        {
            string equation = "";

            //slope(m) = sum( (X - Xavg)*(Y-Yavg) ) / sum( (X - Xavg)(X - Xavg) )
            //yIntercept(b) = Yavg - slope * Xavg;
            double slope = m_slope;
            double yIntercept = m_yIntercept;

            // Placeholder mode writes the slope's minus sign before {coef0}; slope -2 and
            // intercept 3 give "y = -{coef0} * x + {coef1}".
            if (m_decimalPlaces == System.UInt32.MaxValue)
            {
                string negativeString = "";
                if (slope < 0)
                {
                    negativeString = "-";
                }

                string interceptOperator = "";
                if (yIntercept > 0)
                {
                    interceptOperator = " + ";
                }
                else if (yIntercept < 0)
                {
                    interceptOperator = " - ";
                }

                if (slope != 0 && yIntercept != 0)
                {
                    equation = "y = " + negativeString + "{coef0} * x" + interceptOperator + "{coef1}";
                }
                else if (slope != 0 && yIntercept == 0)
                {
                    equation = "y = " + negativeString + "{coef0} * x";
                }
                else if (slope == 0 && yIntercept != 0)
                {
                    if (yIntercept > 0)
                    {
                        equation = "y = " + "{coef1}";
                    }
                    else
                    {
                        equation = "y = " + interceptOperator + "{coef1}";
                    }
                }
                else
                {
                    equation = "y = " + "0";
                }
            }
            else
            {
                // Numeric mode: the slope keeps its own sign from FormatDouble, while the
                // intercept is formatted as an absolute value; slope 2.5, intercept -1.25 and 2
                // places give "y = 2.5 * x - 1.25".
                string slopeString = "";
                if (slope != 0)
                {
                    slopeString = Globals.FormatDouble(slope, m_decimalPlaces, true);
                }
                string interceptString = "";
                if (yIntercept != 0)
                {
                    interceptString = Globals.FormatDouble(System.Math.Abs(yIntercept), m_decimalPlaces, true);
                }

                string interceptOperator = "";
                if (yIntercept > 0)
                {
                    interceptOperator = " + ";
                }
                else if (yIntercept < 0)
                {
                    interceptOperator = " - ";
                }


                if (slope != 0 && yIntercept != 0)
                {
                    equation = "y = " + slopeString + " * x" + interceptOperator + interceptString;
                }
                else if (slope != 0 && yIntercept == 0)
                {
                    equation = "y = " + slopeString + " * x";
                }
                else if (slope == 0 && yIntercept != 0)
                {
                    if(yIntercept > 0)
                    {
                        equation = "y = " + interceptString;
                    }
                    else
                    {
                        equation = "y = " + interceptOperator + interceptString;
                    }                    
                }
                else
                {
                    equation = "y = " + "0";
                }
            }

            return equation;
        }
    }
    public class ExponentialAlgorithm : TrendLineAlgorithm
    {
        /********************************************************
        Given the equation: y = c * e^(slope * X)
            Taking the LN of both sides we get:
        ln y = ln c + slope * X

        LN y = c2 + slope * X

        where c = e^c2
        */

        private double[] m_X;
        private double[] m_Y;
        private double[] m_LOGY;
        private double m_avgX;
        private double m_avgLOGY;
        private double m_slope;
        private double m_yIntercept;
        private double m_c;

        public ExponentialAlgorithm(double[] xValues, double[] yValues)
        {
            this.m_X = xValues;
            this.m_Y = yValues;
        }
        /// <summary>
        /// Fits a straight line to (X, ln Y). GetLogValues fills m_LOGY with natural logs and its
        /// result becomes the validity flag, so a false result skips the fit. The line's intercept
        /// is ln c, so c = e^intercept, e.g. intercept 0.693 gives c close to 2. R2 is measured on
        /// the log data, while the standard error gets the raw Y and their plain Average.
        /// Coefficients are stored as [c, slope].
        /// </summary>
        public override void Calculate()
        {
            try
            {
                this.m_isCalculationValid = Trendline.TrendlineEngine.GetLogValues(this.m_Y, ref this.m_LOGY, System.Math.E);
                if (m_isCalculationValid)
                { 
                    m_avgX = Trendline.Globals.CalculateAverage(m_X);
                    m_avgLOGY = Trendline.Globals.CalculateAverage(m_LOGY);

                    Trendline.TrendlineEngine.ComputeLinearSlopeAndYIntercept(m_X, m_LOGY, m_avgX, m_avgLOGY, ref m_slope, ref m_yIntercept);
                    m_c = System.Math.Exp(m_yIntercept);
                    Trendline.TrendlineEngine.ComputeR2(m_X, m_LOGY, m_avgX, m_avgLOGY, ref m_r2);
                    Trendline.TrendlineEngine.ComputeStandardError(m_Y, m_Y.Average(), m_r2, TrendLineType.Exponential, ref m_standardError);
                    m_equationForm = GenerateEquationForm();
                    m_coefficients.Add(m_c);
                    m_coefficients.Add(m_slope);

                    Trendline.TrendlineEngine.ComputeTrendLineData(this.m_X, this, ref m_trendlineX, ref m_trendlineY);
                }
            }
            catch
            {
                this.m_isCalculationValid = false;
                ClearAll();
            }
        }
        /// <summary>
        /// Returns "" if the log array and Y differ in length. A zero slope reduces to y = c and c
        /// equal to 1 drops the factor. With c 2 and slope -1.5, placeholder mode gives "y =
        /// {coef0} * e^(-{coef1} * x)" and one decimal place gives "y = 2*e^(-1.5*x)".
        /// </summary>
        private string GenerateEquationForm()
        {
            string equation = "";

            if (this.m_Y.Count() != this.m_LOGY.Count())
            {
                return "";
            }

            //slope(m) = sum( (X - Xavg)*(Y-Yavg) ) / sum( (X - Xavg)(X - Xavg) )
            //yIntercept(b) = Yavg - slope * Xavg;
            double c = m_c;
            double slope = m_slope;

            if (m_decimalPlaces == System.UInt32.MaxValue)
            {
                string negativeString = "";
                if (c < 0)
                {
                    negativeString = "-";
                }
                string negativeString2 = "";
                if (slope < 0)
                {
                    negativeString2 = "-";
                }

                if (slope == 0)
                {
                    equation = "y = " + negativeString + "{coef0}";
                }
                else if (c == 1)
                {
                    equation = "y = " + "e^(" + negativeString2 + "{coef1}" + " * x)";
                }
                else if (c != 0)
                {
                    equation = "y = " + negativeString + "{coef0}" + " * e^(" + negativeString2 + "{coef1}" + " * x)";
                }
                else
                {
                    equation = "y = " + "0";
                }
            }
            else
            {
                if (slope == 0)
                {
                    equation = "y = " + Globals.FormatDouble(c, m_decimalPlaces, true);
                }
                else if (c == 1)
                {
                    equation = "y = " + "e^(" + Globals.FormatDouble(slope, m_decimalPlaces, true) + "*x)";
                }
                else if (c != 0)
                {
                    equation = "y = " + Globals.FormatDouble(c, m_decimalPlaces, true) + "*e^(" + Globals.FormatDouble(slope, m_decimalPlaces, true) + "*x)";
                }
                else
                {
                    equation = "y = " + "0";
                }
            }

            return equation;
        }

        /// <summary>
        /// Evaluates c * e^(slope * x), e.g. c 2, slope 0.5 and x 2 give 2e, about 5.44; null when
        /// the fit is marked invalid.
        /// </summary>
        public override Nullable<double> SolveForYValue(double x)
        {
            if (this.IsCalculationValid)
            {
                double c = m_c;
                double slope = m_slope;

                return c * System.Math.Pow(System.Math.E, slope * x);
            }

            return null;
        }
    }
    public class LogarithmicTrendLine : TrendLineAlgorithm
    {
        /********************************************************
        Given the equation: y = slope * ln(X) + yIntercept
        */

        public double[] m_X;
        public double[] m_Y;
        public double[] m_LOGX;
        public double m_avgY;
        public double m_avgLOGX;
        public double m_slope;
        public double m_yIntercept;

        public LogarithmicTrendLine(double[] xValues, double[] yValues)
        {
            this.m_X = xValues;
            this.m_Y = yValues;
        }
        /// <summary>
        /// Fits a straight line to (ln X, Y), with GetLogValues on X deciding validity as in the
        /// exponential fit. Here R2 and the standard error both use the untransformed Y and its
        /// CalculateAverage mean. Coefficients are [slope, intercept] and are added before the
        /// equation is built; the equation reads only the slope and intercept fields.
        /// </summary>
        public override void Calculate()
        {
            try
            {
                this.m_isCalculationValid = Trendline.TrendlineEngine.GetLogValues(this.m_X, ref this.m_LOGX, System.Math.E);
                if (m_isCalculationValid)
                {
                    m_avgLOGX = Trendline.Globals.CalculateAverage(m_LOGX);
                    m_avgY = Trendline.Globals.CalculateAverage(m_Y);

                    Trendline.TrendlineEngine.ComputeLinearSlopeAndYIntercept(this.m_LOGX, this.m_Y, m_avgLOGX, m_avgY, ref this.m_slope, ref this.m_yIntercept);
                    Trendline.TrendlineEngine.ComputeR2(this.m_LOGX, this.m_Y, this.m_avgLOGX, this.m_avgY, ref m_r2);
                    Trendline.TrendlineEngine.ComputeStandardError(this.m_Y, m_avgY, m_r2, TrendLineType.Logarithmic, ref m_standardError);
                    m_coefficients.Add(m_slope);
                    m_coefficients.Add(m_yIntercept);
                    m_equationForm = GenerateEquationForm();

                    Trendline.TrendlineEngine.ComputeTrendLineData(this.m_X, this, ref m_trendlineX, ref m_trendlineY);
                }
            }
            catch
            {
                this.m_isCalculationValid = false;
                ClearAll();
            }
        }
        /// <summary>
        /// Returns "" when the log array and X differ in length. A slope of exactly 1 omits its
        /// coefficient, a zero slope and intercept give "y = 0", and a nonzero intercept is
        /// appended with its sign as the operator. Slope -1.5 and intercept 2 give "y = -{coef0} *
        /// ln(x) + {coef1}" in placeholder mode and "y = -1.5*ln(x) + 2" at one decimal place.
        /// </summary>
        public string GenerateEquationForm()
        {
            string equation = "";

            if (this.m_X.Count() != this.m_LOGX.Count())
            {
                return "";
            }

            //slope(m) = sum( (X - Xavg)*(Y-Yavg) ) / sum( (X - Xavg)(X - Xavg) )
            //yIntercept(b) = Yavg - slope * Xavg;
            double slope = m_slope;
            double yIntercept = m_yIntercept;


            if (m_decimalPlaces == System.UInt32.MaxValue)
            {
                string negativeString = "";
                if (slope < 0)
                {
                    negativeString = "-";
                }

                if (slope == 1)
                {
                    equation = "y = " + "ln(x)";
                }
                else if (slope != 0)
                {
                    equation = "y = " + negativeString + "{coef0}" + " * ln(x)";
                }

                if (slope == 0 && yIntercept == 0)
                {
                    equation = "y = " + "0";
                    return equation;
                }

                string interceptString = "";
                if (slope != 0)
                {
                    interceptString = " + ";
                }

                if (yIntercept < 0)
                {
                    interceptString = " - ";
                }
                if (yIntercept == 0)
                {
                    interceptString = "";
                }

                if (yIntercept != 0)
                {
                    equation = equation + interceptString + "{coef1}";
                }
            }
            else
            {
                if (slope == 1)
                {
                    equation = "y = " + "ln(x)";
                }
                else if (slope != 0)
                {
                    equation = "y = " + Globals.FormatDouble(slope, m_decimalPlaces, true) + "*ln(x)";
                }

                if (slope == 0 && yIntercept == 0)
                {
                    equation = "y = " + "0";
                    return equation;
                }

                string interceptString = "";
                if (slope != 0)
                {
                    interceptString = " + ";
                }

                if (yIntercept < 0)
                {
                    interceptString = " - ";
                }
                if (yIntercept == 0)
                {
                    interceptString = "";
                }

                if (yIntercept != 0)
                {
                    equation = equation + interceptString + Globals.FormatDouble(System.Math.Abs(yIntercept), m_decimalPlaces, true);
                }
            }
            return equation;
        }
        /// <summary>
        /// Evaluates slope * ln(x) + intercept, e.g. slope 2, intercept 1 and x = e give 3. An x of
        /// 0 throws; a negative x is passed on and Math.Log returns NaN.
        /// </summary>
        public override Nullable<double> SolveForYValue(double x)
        {
            if (this.IsCalculationValid)
            {
                if (x == 0)
                {
                    throw new System.Exception("Invalid X value.");
                }
                double slope = m_slope;
                double yIntercept = m_yIntercept;

                return slope * System.Math.Log(x) + yIntercept;
            }

            return null;
        }
    }
    public class PowerTrendLine : TrendLineAlgorithm
    {
        /********************************************************
        Given the equation: y = c * X ^ slope
        ln(y) = slope * ln(x) + yIntercept

        c = e ^ yIntercept
       */


        public double[] m_X;
        public double[] m_Y;
        public double[] m_LOGY;
        public double[] m_LOGX;
        public double m_avgLOGX;
        public double m_avgLOGY;
        public double m_slope;
        public double m_yIntercept;
        public double m_c;

        public PowerTrendLine(double[] xValues, double[] yValues)
        {
            this.m_X = xValues;
            this.m_Y = yValues;
        }
        /// <summary>
        /// Fits a straight line to (ln X, ln Y). The logs of Y are taken only if the logs of X
        /// succeeded, and either failure leaves the flag false and skips the fit. c = e^intercept,
        /// R2 is on the log-log data, the standard error uses raw Y and its plain Average, and
        /// coefficients are stored as [c, slope].
        /// </summary>
        public override void Calculate()
        {
            try
            {
                this.m_isCalculationValid = Trendline.TrendlineEngine.GetLogValues(this.m_X, ref this.m_LOGX, System.Math.E);
                if (m_isCalculationValid)
                {
                    m_isCalculationValid = Trendline.TrendlineEngine.GetLogValues(this.m_Y, ref this.m_LOGY, System.Math.E);
                }
                if (m_isCalculationValid)
                {
                    m_avgLOGX = Trendline.Globals.CalculateAverage(m_LOGX);
                    m_avgLOGY = Trendline.Globals.CalculateAverage(m_LOGY);

                    Trendline.TrendlineEngine.ComputeLinearSlopeAndYIntercept(this.m_LOGX, this.m_LOGY, m_avgLOGX, m_avgLOGY, ref this.m_slope, ref this.m_yIntercept);
                    m_c = System.Math.Exp(this.m_yIntercept);
                    Trendline.TrendlineEngine.ComputeR2(this.m_LOGX, this.m_LOGY, this.m_avgLOGX, this.m_avgLOGY, ref m_r2);
                    Trendline.TrendlineEngine.ComputeStandardError(this.m_Y, m_Y.Average(), m_r2, TrendLineType.Power, ref m_standardError);
                    m_equationForm = GenerateEquationForm();
                    m_coefficients.Add(m_c);
                    m_coefficients.Add(m_slope);

                    Trendline.TrendlineEngine.ComputeTrendLineData(this.m_X, this, ref m_trendlineX, ref m_trendlineY);
                }
            }
            catch
            {
                this.m_isCalculationValid = false;
                ClearAll();
            }
        }
        /// <summary>
        /// Assembles the text from pieces that are blanked case by case instead of from whole
        /// templates, and returns "y = 0" when c is 0. In placeholder mode the signs of c and of
        /// the slope are written as text and a negative exponent is wrapped in parentheses; c 3 and
        /// slope -2 give "y = {coef0} * (x^(-{coef1}))".
        /// </summary>
        public string GenerateEquationForm()
        {
            string equation = "";

            //slope(m) = sum( (X - Xavg)*(Y-Yavg) ) / sum( (X - Xavg)(X - Xavg) )
            //yIntercept(b) = Yavg - slope * Xavg;
            double c = m_c;
            double slope = m_slope;

            if (m_decimalPlaces == System.UInt32.MaxValue)
            {
                if (c == 0)
                {
                    equation = "y = " + "0";
                    return equation;
                }

                string negativeString = "";
                if (c < 0)
                {
                    negativeString = "-";
                }
                string negativeString2 = "";
                if (slope < 0)
                {
                    negativeString2 = "-";
                }

                string operator2 = "^";
                string coef1String = "x";
                string operator3 = " * ";
                string leftParenthesis = "(";
                string rightParenthesis = ")";

                string leftParenthesis2 = "";
                string rightParenthesis2 = "";

                if (slope == 0)
                {
                    //y = c;
                    leftParenthesis = "";
                    rightParenthesis = "";
                    operator2 = "";
                    coef1String = "";
                    operator3 = "";
                }
                else if (slope == 1)
                {
                    leftParenthesis = "";
                    rightParenthesis = "";
                    operator2 = "";
                }

                if (c == 1)
                {
                    leftParenthesis = "";
                    rightParenthesis = "";
                    operator3 = "";
                }

                if (slope < 0)
                {
                    leftParenthesis2 = "(";
                    rightParenthesis2 = ")";
                }



                equation = "y = " + negativeString + "{coef0}" + operator3 + leftParenthesis + coef1String + operator2 + leftParenthesis2 + negativeString2 + "{coef1}" + rightParenthesis2 + rightParenthesis;
            }
            else
            {
                // Numeric mode: negativeString here carries the formatted c and slopeString the
                // formatted exponent, in parentheses when negative. With 0 places, c 3 and slope
                // -2 give "y = 3*(x^(-2))", slope 0 gives "y = 3", and c 1 with slope 2 gives "y =
                // x^2".
                if (c == 0)
                {
                    equation = "y = " + "0";
                    return equation;
                }

                string negativeString = "";
                string slopeString = "";
                string operator2 = "^";
                string coef1String = "x";
                string operator3 = "*";
                string leftParenthesis = "(";
                string rightParenthesis = ")";

                if (slope == 0)
                {
                    leftParenthesis = "";
                    rightParenthesis = "";
                    slopeString = "";
                    operator2 = "";
                    coef1String = "";
                    operator3 = "";
                }
                else if (slope == 1)
                {
                    leftParenthesis = "";
                    rightParenthesis = "";
                    slopeString = "";
                    operator2 = "";
                }
                else
                {
                    slopeString = Globals.FormatDouble(slope, m_decimalPlaces, true);
                    if (slope < 0)
                    {
                        slopeString = "(" + Globals.FormatDouble(slope, m_decimalPlaces, true) + ")";
                    }
                }

                if (c == 1)
                {
                    leftParenthesis = "";
                    rightParenthesis = "";
                    negativeString = "";
                    operator3 = "";
                }
                else if (c != 0)
                {
                    negativeString = Globals.FormatDouble(c, m_decimalPlaces, true);
                }


                equation = "y = " + negativeString + operator3 + leftParenthesis + coef1String + operator2 + slopeString + rightParenthesis;
            }

            return equation;
        }
        /// <summary>
        /// Evaluates c * x^slope, e.g. c 3, slope -2 and x 2 give 0.75; null when the fit is marked
        /// invalid.
        /// </summary>
        public override Nullable<double> SolveForYValue(double x)
        {
            if (this.IsCalculationValid)
            {
                double c = m_c;
                double slope = m_slope;

                return c * System.Math.Pow(x, slope);
            }

            return null;
        }
    }
}

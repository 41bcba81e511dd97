/*
 * Wraps Accord's multiple linear regression analysis and turns its fitted coefficients into a
 * results table, a numeric prediction and a readable equation. Learn fills the wrapped analysis,
 * and every statistic and coefficient read here comes from that fit. The coefficient list is
 * walked in Accord's order throughout, and the name lists and tables passed in are matched to it
 * by position, with the intercept taking a slot in that count. GetEquationString formats each
 * coefficient through GetVauleStringInEquation, which takes its number format from FormattedStyle.
 */
using Accord.Statistics.Analysis;
using Accord.Statistics.Testing;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace TPDotNetDll.Statistics.Analysis
{
    /// <summary>
    /// Multiple linear regression analysis
    /// </summary>
    public class CYVIZOMultipleLinearRegressionAnalysis
    {
        /// <summary>
        /// Created in the constructor and never replaced, so repeated Learn calls refit the same
        /// analysis object.
        /// </summary>
        private MultipleLinearRegressionAnalysis _multipleLinearRegressionAnalysis;

        /// <summary>
        /// Multiple linear regession analysis
        /// </summary>
        public MultipleLinearRegressionAnalysis MultipleLinearRegressionAnalysis => _multipleLinearRegressionAnalysis;


        /// <summary>
        /// Multiple linear regression analysis constructor with intercept determination
        /// </summary>
        /// <param name="intercept">Determines whether to use intercept</param>
        public CYVIZOMultipleLinearRegressionAnalysis(bool intercept)
        {
            // The flag decides whether Accord adds an intercept coefficient to the Coefficients
            // list.
            _multipleLinearRegressionAnalysis = new MultipleLinearRegressionAnalysis(intercept);
        }

        /// <summary>
        /// R squared value
        /// </summary>
        public double RSquared => _multipleLinearRegressionAnalysis.RSquared;

        /// <summary>
        /// R squared (adjusted) value
        /// </summary>
        public double RSquareAdjusted => _multipleLinearRegressionAnalysis.RSquareAdjusted;

        /// <summary>
        /// Standard error
        /// </summary>
        public double StandardError => _multipleLinearRegressionAnalysis.StandardError;

        /// <summary>
        /// Number of samples
        /// </summary>
        public double NumberOfSamples => _multipleLinearRegressionAnalysis.NumberOfSamples;

        /// <summary>
        /// Returns datatable for coefficient datatable
        /// </summary>
        public static DataTable GetCoeffientDataTable(CYVIZOMultipleLinearRegressionAnalysis mlra, string[] independentColumnNameArray)
        {
            // Builds one row per coefficient, in the order of the Coefficients list, with the
            // columns defined below.
            DataTable dt = new DataTable();
            dt.Columns.Add("Name", typeof(string));
            dt.Columns.Add("Coefficient Value", typeof(double));
            dt.Columns.Add("Std. Error", typeof(double));
            dt.Columns.Add("t Test", typeof(double));
            dt.Columns.Add("P-Value", typeof(double));
            dt.Columns.Add("Upper Confidence Limit", typeof(double));
            dt.Columns.Add("Lower Confidence Limit", typeof(double));

            int i = 0;
            foreach (LinearRegressionCoefficient lrc in mlra.MultipleLinearRegressionAnalysis.Coefficients)
            {
                string columnName = "";

                // Names are taken by position; when the array is shorter than the coefficient
                // list, the remaining rows use the coefficient's own name. Two names and three
                // coefficients give the third row lrc.Name.
                if (i < independentColumnNameArray.Count())
                {
                    columnName = independentColumnNameArray[i];
                }
                else
                {
                    columnName = lrc.Name;
                }

                // The P-Value column is filled from the coefficient's F test, while the t Test
                // column holds the t statistic.
                dt.Rows.Add(
                    columnName,
                    lrc.Value,
                    lrc.StandardError,
                    lrc.TTest.Statistic,
                    lrc.FTest.PValue,
                    lrc.ConfidenceUpper,
                    lrc.ConfidenceLower);
                i++;
            }

            return dt;
        }

        /// <summary>
        /// Learn multiple linear regression analysis
        /// </summary>
        /// <param name="input">independent variables</param>
        /// <param name="output">dependent variable</param>
        public void Learn(double[][] input, double[] output)
        {
            _multipleLinearRegressionAnalysis.Learn(input, output);
        }

        /// <summary>
        /// Returns number of coefficients
        /// </summary>
        public int GetCoeffientsCount()
        {
            return _multipleLinearRegressionAnalysis.Coefficients.Count;
        }

        /// <summary>
        /// Get linear equation value
        /// </summary>
        public double GetEquationValue(Dictionary<string, double> pair, DataTable independentVariableDataTable)
        {
            // Adds the intercept value plus each other coefficient times the value found in pair
            // under the name in the table row at that coefficient's position. Coefficients 2 and 3
            // on rows named a and b plus an intercept of 1, with pair {a: 4, b: 5}, give 2·4 + 3·5
            // + 1 = 24.
            double value = 0;

            int dtIndex = 0;
            foreach (var coefficent in _multipleLinearRegressionAnalysis.Coefficients)
            {
                if (coefficent.IsIntercept)
                {
                    value += coefficent.Value;
                }
                else
                {
                    // The table must have a "Name" column and at least as many rows as the
                    // position of each non-intercept coefficient; a short table throws "Index
                    // error", and a name absent from pair throws "value not found".
                    if (dtIndex < independentVariableDataTable.Rows.Count)
                    {
                        string key = independentVariableDataTable.Rows[dtIndex]["Name"].ToString();

                        if (pair.ContainsKey(key))
                        {
                            var variableValue = pair[key];
                            var temp = variableValue * coefficent.Value;
                            value += temp;
                        }
                        else
                        {
                            throw new Exception("value not found");
                        }
                    }
                    else
                    {
                        throw new Exception("Index error");
                    }
                }
                // Advances for the intercept too, so table rows line up with coefficient
                // positions, not with a count of variables only.
                dtIndex++;
            }

            return value;
        }

        /// <summary>
        /// Get linear equation text
        /// </summary>
        public string GetEquationString(string dependentVariable, List<string> selectedIndependentVariables, uint decimals)
        {
            string equation = "";

            // There must be a name for every coefficient other than the intercept. Two variables
            // give 2 non-intercept coefficients and pass with 2 names, with or without an intercept.
            int interceptCount = _multipleLinearRegressionAnalysis.Coefficients.Count(c => c.IsIntercept);
            if (GetCoeffientsCount() - interceptCount > selectedIndependentVariables.Count)
            {
                throw new Exception("Invalid coefficient number!");
            }

            int selectedCount = 0;

            // Output for dependent "y", coefficients 1.5 on x1 then an intercept of -0.25, and 2
            // decimals is "y = 1.50 * [x1] - 0.25".
            equation += dependentVariable;
            equation += " = ";

            bool first = true;
            foreach (var coefficient in _multipleLinearRegressionAnalysis.Coefficients)
            {
                equation += GetVauleStringInEquation(coefficient.Value, first, decimals);

                if (!coefficient.IsIntercept)
                {
                    // selectedCount advances on every coefficient, intercept included, so the name
                    // is read at the coefficient's own position in the list.
                    equation += " * [" + selectedIndependentVariables[selectedCount] + "]";
                }

                first = false;
                selectedCount++;
            }

            return equation;
        }

        /// <summary>
        /// Get value in equation
        /// </summary>
        private string GetVauleStringInEquation(double value, bool first, uint decimals)
        {
            string valueString = "";

            var absValue = Math.Abs(value);
            // The sign is written separately from the absolute value so non-first terms read " +
            // 1.50" or " - 0.25" instead of "+ -0.25".
            string absValueStr = absValue.ToString(FormattedStyle(absValue, decimals));

            // Zero counts as non-negative and is written with a plus.
            if (value >= 0)
            {
                if (first)
                {
                    valueString = absValueStr;
                }
                else
                {
                    valueString = " + " + absValueStr;
                }
            }
            else
            {
                if (first)
                {
                    // The first term has no leading spaces, so a negative first coefficient reads
                    // "-1.50".
                    valueString = "-" + absValueStr;
                }
                else
                {
                    valueString = " - " + absValueStr;
                }
            }

            return valueString;
        }

        /// <summary>
        /// Get independent variable list and coefficients ( first item(string) can be empty for intercept )
        /// </summary>
        public Tuple<List<string>, List<double>> GetIndependentListAndCoefficients(List<string> indpendentVariables)
        {
            // Parallel lists of equal length, one entry per coefficient, with "" standing for the
            // intercept's name.
            List<string> strIndependentVariables = new List<string>();
            List<double> valIndependentVariables = new List<double>();

            for (int i = 0; i < GetCoeffientsCount(); i++)
            {
                LinearRegressionCoefficient lrc = _multipleLinearRegressionAnalysis.Coefficients[i];

                if (lrc.IsIntercept)
                {
                    strIndependentVariables.Add("");
                }
                else
                {
                    // The input list is indexed by coefficient position, so it needs an entry at
                    // every position held by a non-intercept coefficient.
                    strIndependentVariables.Add(indpendentVariables[i]);
                }

                valIndependentVariables.Add(lrc.Value);
            }

            return new Tuple<List<string>, List<double>>(strIndependentVariables, valIndependentVariables);
        }

        /// <summary>
        /// Get string with format
        /// </summary>
        public string FormattedStyle(double value, uint decimalPlace)
        {
            string format = "";
            double absValue = Math.Abs(value);

            // scientific notation
            double decimalPoint = 1;

            // Builds the threshold 10^-decimalPlace; 3 decimals give 0.001, and 0 decimals leave
            // it at 1.
            for (uint i = 0; i < decimalPlace; i++)
            {
                decimalPoint /= 10.0;
            }

            // Nonzero values too small to show at the chosen precision switch to scientific
            // notation: with 3 decimals 0.0004 gets "E3" and prints as 4.000E-004. Zero is never
            // in this range and keeps the fixed format.
            if (absValue > 0 && absValue < decimalPoint)
            {
                format = "E" + decimalPlace.ToString();
            }
            else
            {
                string zeroFormat = "";
                for (uint i = 0; i < decimalPlace; i++)
                {
                    zeroFormat += "0";
                }

                // Fixed format with exactly decimalPlace digits after the point: 3 decimals give
                // "0.000", so 12.3456 prints as 12.346.
                format = "0." + zeroFormat;
            }

            return format;
        }
    }
}

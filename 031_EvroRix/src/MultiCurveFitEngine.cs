/*
 * Wraps a multiple linear regression model. Calculate copies the dependent and independent columns
 * out of a table and trains a new model, replacing any earlier one. The other methods read from
 * that model and return 0 or an empty string before the first Calculate. UpdateEquation copies the
 * model's terms and coefficients into a finding content's equation.
 */
using System;
using System.Collections.Generic;
using System.Data;

using TPDotNetDll.Statistics.Analysis;
using TPDotNetDll.Statistics.MathCore;

namespace EvroRix
{
    public class MultiCurveFitEngine
    {
        /// <summary>
        /// Null until Calculate runs, then replaced by a new model on every call.
        /// </summary>
        CYVIZOMultipleLinearRegressionAnalysis _mlra;

        public CYVIZOMultipleLinearRegressionAnalysis MLRA
        {
            get => _mlra;
            set => _mlra = value;
        }

        public MultiCurveFitEngine ()
        {
            _mlra = null;
        }
        public void Calculate(DataTable dt, string dependentName, List<string> independentNames, bool intercept = true)
        {
            // Throws a plain Exception for a null table, an empty dependent name, or a null or
            // empty independent list.
            if (dt == null || string.IsNullOrEmpty(dependentName) || independentNames == null || independentNames.Count == 0)
            {
                throw new Exception("Invalid parameter for MultiCurve Fit");
            }

            _mlra = new CYVIZOMultipleLinearRegressionAnalysis(intercept);
            var dy = dt.DefaultView.ToTable(false, new[] { dependentName });

            string[] names = independentNames.ToArray();
            // Columns are copied in the order of independentNames, so entry j of each input row
            // matches independentNames[j]. Both inputs and outputs come from DefaultView, so the
            // view's row filter and sort apply to both alike.
            double[][] inputs = dt.DefaultView.ToTable(false, names).ToJagged<double>();
            double[] outputs = dy.Columns[dependentName].ToArray();      // Y-axis       

            _mlra.Learn(inputs, outputs);
        }

        public double GetEquationValue(Dictionary<string, double> pair, DataTable independentVariableDataTable)
        {
            double value = 0;

            if (_mlra == null || independentVariableDataTable == null)
                return value;

            return _mlra.GetEquationValue(pair, independentVariableDataTable);
        }

        public string GetEquationString(string dependentVariable, List<string> selectedIndependentVariables, uint decimals)
        {
            string retValue = "";

            if (_mlra == null)
                return retValue;

            return _mlra.GetEquationString(dependentVariable, selectedIndependentVariables, decimals);
        }

        public void UpdateEquation(FindingContent findingContent, string dependentVariable, System.Collections.Generic.List<string> indpendentVariables)
        {
            findingContent.Equation.Clear();
            findingContent.Equation.Dependent = dependentVariable;
            findingContent.Equation.Type = Trendline.TrendLineType.Linear.ToString();
            // Reads the model through the workspace's engine rather than this instance, so the
            // terms come from whichever model that engine last fitted.
            Tuple<List<string>, List<double>> itemAndCoefficients = ApplicationSpace.Workspace.MultiCurveFitEngine.MLRA.GetIndependentListAndCoefficients(indpendentVariables);
            findingContent.Equation.IndependentList.AddRange(itemAndCoefficients.Item1);
            findingContent.Equation.Coefficients.AddRange(itemAndCoefficients.Item2);
            // The equation text is rounded to the decimal count in the application options.
            findingContent.Equation.Form = GetEquationString(dependentVariable, indpendentVariables, ApplicationSpace.ApplicationOptions.Decimal);
        }

    }
}

/*
 * Computes two goodness-of-fit figures from the arrays given to the constructor. The standard
 * error compares the observed values with the predicted values, and R squared uses the x values
 * and the observed values. Both figures are recomputed on every property read; nothing is cached.
 */
using System;
using System.Linq;

namespace TPDotNetDll.Statistics
{
    public class CYVIZOGoodnessOfFit
    {
        private double[] _xValues;
        private double[] _yValuesP;
        private double[] _yValues;

        /// <summary>
        /// When true, the squared errors are divided by n − 2; otherwise they are divided by n.
        /// </summary>
        private bool _isEstimate = true;

        public CYVIZOGoodnessOfFit(double[] xValues, double[] observedValues, double[] pridictedValues, bool isEstimate=true)
        {
            _xValues = xValues;
            _yValues = observedValues;
            _yValuesP = pridictedValues;
            _isEstimate = isEstimate;
        }

        public double StandardError
        {
            get
            {
                return GetStandardErrorOfTheEstimate();
            }
        }

        public double R2
        {
            get
            {
                return GetR2();
            }
        }


        /// <summary>
        /// Sums the squared residuals and then takes a square root. Example: four points with SSE 8
        /// give √(8/2) = 2 as an estimate, or √(8/4) ≈ 1.41 otherwise.
        /// </summary>
        private double GetStandardErrorOfTheEstimate()
        {
            if (_yValuesP.Count() != _yValues.Count())
                throw new Exception("The expected values and the observed values should have the same size.");
            double SD = 0.0;
            double SSE = 0.0;

            for (int i = 0; i < _yValuesP.Count(); i++)
            {
                SSE += Math.Pow(_yValuesP[i] - _yValues[i], 2);
            }
            if (_isEstimate)
            {
                SD = Math.Sqrt(SSE / (_yValuesP.Count() - 2));
            }
            else
            {
                SD = Math.Sqrt(SSE / _yValuesP.Count());
            }
            return SD;
        }

        /// <summary>
        /// Squares the Pearson correlation of the x values and the observed values; the predicted
        /// values play no part. Example: x {1,2,3} and y {2,4,6} give mx 2, my 4, xy2 4, x2 2 and
        /// y2 8, so the result is (4/√16)² = 1.
        /// </summary>
        private double GetR2()
        {
            if (_xValues.Count() != _yValues.Count())
                throw new Exception("The expected values and the observed values should have the same size.");
            double result = 0.0;
            double mx = _xValues.Average();
            double my = _yValues.Average();
            double xy2 = 0.0;
            double x2 = 0.0;
            double y2 = 0.0;
            for (int i = 0; i < _xValues.Count(); i++)
            {
                xy2 += (_xValues[i] - mx) * (_yValues[i] - my);
                x2 += Math.Pow(_xValues[i] - mx, 2);
                y2 += Math.Pow(_yValues[i] - my, 2);
            }
            result = Math.Pow(xy2 / Math.Sqrt(x2 * y2), 2);
            return result;
        }
    }
}

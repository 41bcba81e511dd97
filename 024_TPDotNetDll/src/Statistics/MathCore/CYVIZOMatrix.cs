/*
 * Extension methods that forward DataTable, DataColumn and rectangular-array conversions to the
 * Matrix class of Accord.Math and return its result unchanged.
 */
using System.Data;
using System.Linq;
using System.Linq.Expressions;
using System.Runtime.CompilerServices;
using Accord.Math;

namespace TPDotNetDll.Statistics.MathCore
{
    public static class CYVIZOMatrix
    {
        /// <summary>
        /// Also hands back the table's column names through the out parameter, as Accord.Math
        /// supplies them.
        /// </summary>
        public static double[,] ToMatrix(this DataTable dataTable, out string[] columnNames)
        {
            double[,] result = Matrix.ToMatrix(dataTable, out columnNames);
            return result;
        }

        public static double[,] ToMatrix(this DataTable table)
        {
            double[,] result = Matrix.ToMatrix(table);
            return result;
        }

        /// <summary>
        /// With transpose set to true, the jagged rows are built from the matrix's columns instead
        /// of its rows.
        /// </summary>
        public static T[][] ToJagged<T>(this T[,] matrix, bool transpose = false)
        {
            T[][] result = Matrix.ToJagged<T>(matrix, transpose);
            return result;
        }

        /// <summary>
        ///   Converts a System.Data.DataTable to a jagged array.
        /// </summary>
        /// 
        /// <param name="table">The System.Data.DataTable to be converted into an array.</param>
        /// <returns>A jagged array converted from this table.</returns>
        /// 
        public static T[][] ToJagged<T>(this DataTable table)
        {
            T[][] result = Matrix.ToJagged<T>(table);
            return result;
        }

        /// <summary>
        /// Converts the values of a single column to a double array through Accord.Math.
        /// </summary>
        public static double[] ToArray(this DataColumn column)
        {
            double[] result = Matrix.ToArray(column);
            return result;
        }
    }
}

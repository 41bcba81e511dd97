/*
 * Computes descriptive statistics for one column of a DataTable. GetSourceMatrix extracts the
 * column as a one-column matrix and drops blank rows, or routes the table through the workspace's
 * zero-and-blank removal when the application option is set. GenerateDistributionStatisticsTable
 * sorts the values to get the quartiles and uses the descriptive analysis for the other measures.
 * Its result has two columns, Statistics and Data, and its row labels are the ones DatabaseEngine
 * looks up when it saves a finding content.
 */
using static EvroRix.ApplicationSpace;
using Serilog;
using System;
using System.Data;
using System.Collections.Generic;
using System.Linq;
using TPDotNetDll.Statistics.Analysis;
using TPDotNetDll.Statistics.MathCore;

namespace EvroRix
{
    public class DistributionEngine
    {
        /// <summary>
        /// Returns the selected column as a one-column matrix, or null when no usable rows remain.
        /// </summary>
        public double[,] GetSourceMatrix(DataTable sourceDataTable, string selectedColumnName)
        {
            if (ApplicationSpace.ApplicationOptions.IgnoreAllowedZeroOnFindingData)
            {
                var columnNames = new string[] { selectedColumnName };
                var modifiedDataTable = ApplicationSpace.Workspace.RemoveEmptyOrZeroValues(sourceDataTable, columnNames);

                if (modifiedDataTable == null) { return null; }

                return CYVIZOMatrix.ToMatrix(modifiedDataTable);
            }
            else
            {
                var colNameList = new List<string> { selectedColumnName };
                // ToTable with distinct set to false keeps duplicate values, and it takes rows as
                // the default view presents them.
                var dt = sourceDataTable.DefaultView.ToTable(false, colNameList.ToArray());

                // To prevent a crash related to the sort function, we should deal with blank case.
                // Modify the datatable, remove the blank rows
                var rowsToRemove = new List<DataRow>();
                // A DBNull value prints as empty text, so it counts as blank here. Rows are
                // collected first and removed after the loop, because removing from dt.Rows while
                // enumerating it would throw.
                foreach (DataRow dr in dt.Rows)
                {
                    // We should remove the rows only when all the values are undefined.
                    // We shouldn't remove rows with 0 ( 0 is allowed value )
                    if (dr[0].ToString().Length == 0)
                    {
                        rowsToRemove.Add(dr);
                    }
                }

                // Remove all rows with blank respectively.
                foreach (var row in rowsToRemove)
                {
                    dt.Rows.Remove(row);
                }

                // A column that holds only blanks yields null rather than an empty matrix.
                if (dt.Rows.Count == 0) { return null; }

                return CYVIZOMatrix.ToMatrix(dt);
            }
        }

        /// <summary>
        /// Flattens the matrix in row-major order and sorts it in ascending order; null input gives
        /// null.
        /// </summary>
        public double[] GetSortedOneDimensionalArray(double[,] sourceMatrix)
        {
            if (sourceMatrix == null) { return null; }

            var oneDimensionalArray = sourceMatrix.Cast<double>().ToArray();
            Array.Sort(oneDimensionalArray);
            return oneDimensionalArray;
        }

        /// <summary>
        /// Returns null for a null table, an empty column name or no usable rows. When the analysis
        /// reports zero measures, the table is returned with no columns.
        /// </summary>
        public DataTable GenerateDistributionStatisticsTable(DataTable dt, string colName)
        {
            if (dt == null || string.IsNullOrEmpty(colName)) { return null; }

            var sourceMatrix = GetSourceMatrix(dt, colName);
            if (sourceMatrix == null) { return null; }

            var oneDimensionalArray = GetSortedOneDimensionalArray(sourceMatrix);
            if (oneDimensionalArray == null) { return null; }

            var statistics = new CYVIZODescriptiveAnalysis();
            // The quartiles come from the sorted copy, while the analysis learns from the unsorted
            // matrix.
            statistics.Learn(CYVIZOMatrix.ToJagged(sourceMatrix, false));
            var dataTable = new DataTable();
            if (statistics.GetMeasuresCount() > 0)
            {
                dataTable.Columns.Add("Statistics", typeof(string));
                dataTable.Columns.Add("Data", typeof(double));

                var tempDictionary = new Dictionary<string, double>();
                tempDictionary.Add("Min", statistics.Min);
                tempDictionary.Add("Max", statistics.Max);
                tempDictionary.Add("25%", GetValueByPercentage(oneDimensionalArray, 0.25));
                tempDictionary.Add("75%", GetValueByPercentage(oneDimensionalArray, 0.75));
                tempDictionary.Add("Mean", statistics.Mean);
                tempDictionary.Add("Median", statistics.Median);
                tempDictionary.Add("Mode", statistics.Mode);
                tempDictionary.Add("Standard Deviation", statistics.StandardDeviation);
                tempDictionary.Add("Coefficient of Variation", GlobalDefinitions.GetCoefficientOfVariation(statistics.StandardDeviation, statistics.Mean));

                foreach (var kvp in tempDictionary)
                {
                    dataTable.Rows.Add(new object[] { kvp.Key, kvp.Value });
                }
            }

            return dataTable;
        }

        public double GetValueByPercentage(double[] sortedOneDimensionalArray, double percentage)
        {
            var value = 0.0;

            if (sortedOneDimensionalArray == null) { return value; }

            var total = sortedOneDimensionalArray.Length;
            // An empty array gives 0, and a single value is returned directly, because the
            // interpolation below needs two neighbours.
            if (total == 0) { return value; }
            else if (total == 1) { return sortedOneDimensionalArray[0]; }

            // Uses a 1-based position with linear interpolation. For sorted values 10, 20, 30, 40
            // and 0.75, the index is 0.75*3+1 = 3.25, so the result is 30 + 0.25*(40-30) = 32.5.
            var index = percentage * (total - 1) + 1;
            var intValue = (int)index;
            var remainder = index - intValue;

            return sortedOneDimensionalArray[intValue - 1] + remainder * (sortedOneDimensionalArray[intValue] - sortedOneDimensionalArray[intValue - 1]);
        }
    }   // class DistributionEngine
}

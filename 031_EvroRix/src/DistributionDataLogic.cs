/*
 * Loads the values of the workspace's selected double column, paired with each row's Name, and
 * derives what a histogram needs from them: a sorted copy, the minimum and maximum, a bin count
 * from the chosen rule, an interval width and per-bin counts. UpdateMemberVariables fills the
 * arrays and then calls CalculateBinsCount and FindMinMaxValue. ResetMemberVariables clears the
 * loaded data between columns. X values are 1-based positions of the kept rows. TestYValues
 * injects values directly, and GetDataPointsInBucket sorts them on demand when no sorted copy
 * exists.
 */
using System;
using System.Linq;
using System.Data;
using System.Collections.Generic;


namespace EvroRix
{
    public class DistributionDataLogic
    {
        /// <summary>
        /// The int assigned to BinsOption is cast to this enum. Custom leaves BinsCount as it was
        /// set directly.
        /// </summary>
        enum BinOption
        {
            Custom = 0,
            SquareRoot,
            SturgesFormula,
            RiceRule
        }

        private double[] m_yValues;
        private double[] m_sortedYValues;
        private double[] m_testYValues;

        private double[] m_xValues;
        private int m_binsCount;
        private Type m_dataType = typeof(string);
        private List<string> m_rowNameList = new List<string>();
        private string m_columnName = "";
        /// <summary>
        /// Until FindMinMaxValue runs, the minimum and maximum span the full double range.
        /// </summary>
        private double m_minValue = double.MinValue;
        private double m_maxValue = double.MaxValue;
        private BinOption m_binsOption = BinOption.SquareRoot;

        public int PointCount
        {
            get
            {
                if (m_yValues != null)
                    return m_yValues.Count();
                return 0;
            }
        }

        public double MinValue
        {
            get { return m_minValue; }
        }

        public double MaxValue
        {
            get { return m_maxValue; }
        }

        public string ColumnName
        {
            get { return m_columnName; }
        }

        public double[] YValues
        {
            get { return m_yValues; }
        }

        /// <summary>
        /// Compares every value to the first one, and any difference returns false. It reads index
        /// 0, so it expects at least one loaded value.
        /// </summary>
        public bool SameValuePoints
        {
            get
            {
                int count = m_yValues.Count();
                double value = m_yValues[0];
                for (int i = 1; i < count; i++)
                {
                    if (value != m_yValues[i])
                        return false;
                }
                return true;
            }
        }

        public double[] SortedYValues
        {
            get { return m_sortedYValues; }
        }

        /// <summary>
        /// Sets both the test array and YValues, so PointCount and the bin rules use the injected
        /// data. The sorted copy is not rebuilt here.
        /// </summary>
        public double[] TestYValues
        {
            set
            {
                m_testYValues = value;
                m_yValues = value;
            }
        }

        public double[] XValues
        {
            get
            {
                return m_xValues;
            }
        }

        public List<string> RowNames
        {
            get { return m_rowNameList; }
        }

        public int BinsCount
        {
            get { return m_binsCount; }
            set { m_binsCount = value; }
        }

        /// <summary>
        /// Write-only. The bin count is recomputed at once from the current values, so setting it
        /// before any data is loaded leaves the count unchanged until UpdateMemberVariables runs.
        /// </summary>
        public int BinsOption
        {
            set
            {
                m_binsOption = (BinOption)value;
                CalculateBinsCount();
            }
        }

        private void CalculateBinsCount()
        {
            if (m_binsOption == BinOption.Custom)
                return;

            if (m_yValues == null)
                return;

            if (m_binsOption == BinOption.SquareRoot)
            {
                // Square-root rule: 50 values give ceil(7.07) = 8 bins.
                m_binsCount = (int)Math.Ceiling(Math.Sqrt(YValues.Count()));
            }
            else if (m_binsOption == BinOption.SturgesFormula)
            {
                // Sturges' formula: 50 values give ceil(log2(50) + 1) = ceil(6.64) = 7 bins.
                m_binsCount = (int)Math.Ceiling(Math.Log(YValues.Count(), 2) + 1);
            }
            else if (m_binsOption == BinOption.RiceRule)
            {
                // The Rice rule truncates instead of rounding up: 50 values give (int)(2 * 3.68) =
                // 7 bins.
                m_binsCount = (int)(2 * Math.Pow(YValues.Count(), 1.0 / 3.0));
            }
        }

        /// <summary>
        /// Clears the loaded column but leaves the bin option, the bin count and any injected test
        /// values as they were.
        /// </summary>
        public void ResetMemberVariables()
        {
            m_yValues = null;
            m_xValues = null;
            m_sortedYValues = null;
            m_dataType = typeof(string);
            m_rowNameList = new List<string>();
            m_columnName = "";
            m_minValue = double.MinValue;
            m_maxValue = double.MaxValue;
        }

        public bool IsTextColumn()
        {
            // An empty name means no column has been loaded yet. Name holds row labels, so both
            // cases count as text, as do text data types.
            if (m_columnName == "" || m_columnName == "Name" || GlobalDefinitions.IsTextType(m_dataType))
                return true;
            return false;
        }

        public bool IsValidYData()
        {
            if (m_yValues == null || m_yValues.Count() == 0)
                return false;
            return true;
        }

        /// <summary>
        /// Returns early and keeps the previous state when there is no table, the selected column
        /// is missing, or the column is not of type double.
        /// </summary>
        public void UpdateMemberVariables()
        {
            DataTable dataTable = ApplicationSpace.Workspace.DataGridDataTable;
            if (dataTable == null)
                return;

            int columnIndex = dataTable.Columns.IndexOf(ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName);
            if (columnIndex < 0)
                return;
            DataColumn dataColumn = dataTable.Columns[columnIndex];
            if (dataColumn.DataType != typeof(double))
                return;

            m_columnName = dataColumn.ColumnName;
            m_dataType = dataColumn.DataType;

            // Only the Name column and the selected column are taken. When the option is set, the
            // workspace's RemoveEmptyOrZeroValues builds the table; otherwise a plain copy of the
            // default view is used.
            List<string> selectedColumnNames = new List<string> { "Name", m_columnName};
            string[] columnsToInclude = selectedColumnNames.ToArray();
            DataTable selectedCostObjectDatatTable = null;
            if (ApplicationSpace.ApplicationOptions.IgnoreAllowedZeroOnFindingData)
                selectedCostObjectDatatTable = ApplicationSpace.Workspace.RemoveEmptyOrZeroValues(dataTable, columnsToInclude);
            else
                selectedCostObjectDatatTable = dataTable.DefaultView.ToTable(false, columnsToInclude);

            if (selectedCostObjectDatatTable == null)
                return;

            List<double> tempValues = new List<double>();
            List<double> tempXValues = new List<double>();
            double rowIndex = 1;
            foreach (DataRow row in selectedCostObjectDatatTable.Rows)
            {
                // Rows whose value prints as empty, such as DBNull, are skipped. This keeps names,
                // Y and X aligned by index, and X counts only kept rows: if rows 1 and 3 are kept,
                // their X values are 1 and 2.
                if (row[m_columnName].ToString().Length == 0)
                    continue;
                
                // Names are appended to the existing list, which only ResetMemberVariables
                // replaces.
                m_rowNameList.Add(row["Name"].ToString());
                tempValues.Add((double)row[m_columnName]);
                tempXValues.Add(rowIndex++);
            }
            m_yValues = tempValues.ToArray();
            m_xValues = tempXValues.ToArray();


            // Sorting after the arrays are taken keeps YValues in row order while SortedYValues is
            // ascending.
            tempValues.Sort();
            m_sortedYValues = tempValues.ToArray();

            // Bins and min/max come from the freshly filled arrays, so these calls must follow the
            // assignments above.
            CalculateBinsCount();
            FindMinMaxValue();
        }

        public void FindMinMaxValue()
        {
            // Starting from the opposite extremes lets the first value set both bounds. With no
            // values, min stays double.MaxValue and max stays double.MinValue.
            m_minValue = double.MaxValue;
            m_maxValue = double.MinValue;

            foreach (double value in m_yValues)
            {
                if (value > m_maxValue)
                    m_maxValue = value;
                if (value < m_minValue)
                    m_minValue = value;
            }
        }

        /// <summary>
        /// Width of one equal bin spanning min to max. For example, min 10, max 50 and 8 bins give
        /// 5.
        /// </summary>
        public double GetHistogramIntervalWidth(int bins)
        {
            double minValue = m_minValue;
            double intervalWidth = (m_maxValue - minValue) / bins;
            return intervalWidth;
        }

        /// <summary>
        /// Standard normal density exp(-x²/2)/sqrt(2π). At 0 it is about 0.399, and at 1 about
        /// 0.242.
        /// </summary>
        public double StandardNormalDistribution(double value)
        {
            double e = Math.Pow(Math.E, -0.5 * Math.Pow(value, 2));
            double p = Math.Sqrt(2 * Math.PI);

            return e / p;
        }

        /// <summary>
        /// Counts the values in [currentPosition, endPosition), reading the sorted copy. A bin that
        /// reaches the maximum is closed on the right so the largest value is counted.
        /// </summary>
        public int GetDataPointsInBucket(double currentPosition, double intervalWidth)
        {
            int count = 0;

            // Builds the sorted copy lazily, preferring injected test values over YValues.
            if (m_sortedYValues == null)
            {
                List<double> temp = new List<double>();
                if (m_testYValues != null)
                    temp = m_testYValues.ToList();
                else
                    temp = m_yValues.ToList();
                temp.Sort();
                m_sortedYValues = temp.ToArray();
            }

            // If the following bin would pass the maximum, this bin is stretched to end exactly at
            // it. For example, with max 50 and width 8, a bin from 40 would end at 48, but 56 >
            // 50, so it ends at 50.
            double endPosition = currentPosition + intervalWidth;
            if (endPosition < m_maxValue && (endPosition + intervalWidth) > m_maxValue)
                endPosition = m_maxValue;

            foreach (double value in m_sortedYValues)
            {
                if (value > endPosition)
                    break; //assumes sorted data
                // This is the half-open test for ordinary bins. The else branch closes the final
                // bin so that a value equal to the maximum is included.
                if (value >= currentPosition && value < endPosition)
                    count++;
                else if (endPosition >= m_maxValue && value >= currentPosition && value <= endPosition)
                    count++;
            }

            return count;
        }

        public double CumulativeNormalDistribution(double mean, double std, double value)
        {
            return 0;
        }
    }
}

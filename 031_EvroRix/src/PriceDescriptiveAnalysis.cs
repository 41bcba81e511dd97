/*
 * Builds a correlation matrix for chosen columns of a DataTable by passing numeric data to the
 * TPDotNetDll descriptive analysis. The constructor only stores the table, names and preprocessing
 * type, and CorrelationMatrix holds a result only after Compute runs. Compute chooses how rows
 * with nulls are handled: None passes the whole table, Pair filters each column pair on its own,
 * and Matrix keeps only rows where every chosen column is non-null.
 */
using System.Data;
using System.Linq;

namespace EvroRix
{
    public class PriceDescriptiveAnalysis
    {
        private DataTable m_srcDataTable = null;
        private string[] m_sourceColumnNames = null;
        private double[,] m_correlationMatrix = null;
        private GlobalDefinitions.CorrelationDataPrepocessType m_dataProcessType
            = GlobalDefinitions.CorrelationDataPrepocessType.Undefined;

        public PriceDescriptiveAnalysis(DataTable src, string[] sourceColumnNames
            , GlobalDefinitions.CorrelationDataPrepocessType dataProcessType)
        {
            m_srcDataTable = src;
            m_sourceColumnNames = sourceColumnNames;
            m_dataProcessType = dataProcessType;
        }

        /// <summary>
        /// This stays null until Compute produces a result; null or empty input, or an Undefined
        /// type, leaves it unchanged.
        /// </summary>
        public double[,] CorrelationMatrix
        {
            get { return m_correlationMatrix; }
        }

        public void Compute()
        {
            if (m_srcDataTable == null || m_sourceColumnNames == null)
            {
                return;
            }

            if(m_sourceColumnNames.Length < 1)
            {
                return;
            }

            switch (m_dataProcessType)
            {
                case GlobalDefinitions.CorrelationDataPrepocessType.None:
                    ComputeWithNoneProcessType();
                    break;
                case GlobalDefinitions.CorrelationDataPrepocessType.Pair:
                    ComputeWithPairProcessType();
                    break;
                case GlobalDefinitions.CorrelationDataPrepocessType.Matrix:
                    ComputeWithMatrixProcessType();
                    break;
                default:
                    break;
            }
        }

        private void ComputeWithNoneProcessType()
        {
            // ToMatrix converts every column of the table and replaces m_sourceColumnNames with
            // the names it reports, so the names given to the constructor do not limit this path.
            double[,] matrix
                = TPDotNetDll.Statistics.MathCore.CYVIZOMatrix.ToMatrix(m_srcDataTable, out m_sourceColumnNames);
            TPDotNetDll.Statistics.Analysis.CYVIZODescriptiveAnalysis analysis
                = new TPDotNetDll.Statistics.Analysis.CYVIZODescriptiveAnalysis(m_sourceColumnNames);
            analysis.Learn(TPDotNetDll.Statistics.MathCore.CYVIZOMatrix.ToJagged(matrix));
            m_correlationMatrix = analysis.CorrelationMatrix;
        }

        /// <summary>
        /// Fills a square matrix pair by pair, analysing only columns i and j for each i&lt;j, so
        /// each coefficient has its own set of rows. For 3 columns the pairs are (0,1), (0,2) and
        /// (1,2): [0,0] comes from (0,1), [1,1] from (1,2), and [2,2] from the final pair (1,2).
        /// With one column neither loop runs and the 1×1 matrix stays 0.
        /// </summary>
        private void ComputeWithPairProcessType()
        {
            int num = m_sourceColumnNames.Count();
            m_correlationMatrix = new double[num, num];

            for (int i = 0; i < num - 1; i++)
            {
                bool beginWithDiagonalElements = true;

                for (int j = i + 1; j < num; j++)
                {
                    string filterExpression
                        = $"[{GlobalDefinitions.EscapeSpecialCharacters(m_sourceColumnNames[i])}] is not null" +
                        $" AND " +
                        $"[{GlobalDefinitions.EscapeSpecialCharacters(m_sourceColumnNames[j])}] is not null";

                    // Projects the two columns, then keeps the rows where both are non-null; if no
                    // row passes, the unfiltered two-column table is used.
                    var filtered = m_srcDataTable.DefaultView.ToTable(false, m_sourceColumnNames[i], m_sourceColumnNames[j]);
                    var rows = filtered.Select(filterExpression);
                    if (rows != null && rows.Count() > 0)
                    {
                        filtered = rows.CopyToDataTable();
                    }

                    string[] columnNames;
                    double[,] matrix
                        = TPDotNetDll.Statistics.MathCore.CYVIZOMatrix.ToMatrix(filtered, out columnNames);
                    TPDotNetDll.Statistics.Analysis.CYVIZODescriptiveAnalysis analysis
                        = new TPDotNetDll.Statistics.Analysis.CYVIZODescriptiveAnalysis(columnNames);
                    analysis.Learn(TPDotNetDll.Statistics.MathCore.CYVIZOMatrix.ToJagged(matrix));

                    // The first pair in each row i supplies the diagonal [i,i], read from [0,0] of
                    // the two-column result.
                    if(beginWithDiagonalElements)
                    {
                        m_correlationMatrix[i, i] = analysis.CorrelationMatrix[0, 0];
                        beginWithDiagonalElements = false;
                    }
                    m_correlationMatrix[i, j] = analysis.CorrelationMatrix[0, 1];
                    m_correlationMatrix[j, i] = analysis.CorrelationMatrix[1, 0];
                    // The last column never starts a row, so its diagonal comes from [1,1] of the
                    // final pair.
                    if(i == num - 2 && j == num - 1)
                    {
                        m_correlationMatrix[num - 1, num - 1] = analysis.CorrelationMatrix[1, 1];
                    }
                }
            }
        }

        /// <summary>
        /// Joins the escaped names into one filter such as "[A] is not null AND [B] is not null"
        /// and runs a single analysis on the rows that pass it.
        /// </summary>
        private void ComputeWithMatrixProcessType()
        {
            string filterExpression = "";
            var filterParts = new System.Collections.Generic.List<string>();
            for (int k = m_sourceColumnNames.Count(), i = 0; i < k; i++)
            {
                filterParts.Add($"[{GlobalDefinitions.EscapeSpecialCharacters(m_sourceColumnNames[i])}] is not null");
            }
            
            if (filterParts.Count > 0)
            {
                filterExpression = string.Join(" AND ", filterParts.ToArray());
            }

            if (filterExpression.Length > 0)
            {
                var src = m_srcDataTable.Select(filterExpression);
                // If no row has all chosen columns non-null, m_correlationMatrix keeps its
                // previous value.
                if (src != null && src.Length > 0)
                {
                    double[,] matrix = TPDotNetDll.Statistics.MathCore.CYVIZOMatrix
                        .ToMatrix(src.CopyToDataTable(), out m_sourceColumnNames);
                    TPDotNetDll.Statistics.Analysis.CYVIZODescriptiveAnalysis analysis
                        = new TPDotNetDll.Statistics.Analysis.CYVIZODescriptiveAnalysis(m_sourceColumnNames);
                    analysis.Learn(TPDotNetDll.Statistics.MathCore.CYVIZOMatrix.ToJagged(matrix));
                    m_correlationMatrix = analysis.CorrelationMatrix;
                }
            }
        }
    }
}

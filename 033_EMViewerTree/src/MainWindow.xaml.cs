using System;
using System.Collections.Generic;

namespace EMViewerTree
{
    /// <summary>
    /// Column structure for ValidationResults.
    /// </summary>
    public class Column
    {
        public int Index { get; set; }
        public Type Type { get; set; }

        /// <summary>
        /// The width of the column.
        /// </summary>
        public double Width { get; set; }
    }

    /// <summary>
    /// Algorithms can have different return types but will generally be used to
    /// identify what errors to highlight in the Grid.
    /// </summary>
    public class ValidationResults
    {
        public List<int> RowIndexes { get; set; }
        public List<int> ColIndexes { get; set; }
        public List<Tuple<int, int>> CellIndexes { get; set; }
        public string ErrorMessage { get; set; }

        /// <summary>
        /// Lists start empty rather than null and the message starts empty, so callers can add
        /// indexes or read the message without null checks.
        /// </summary>
        public ValidationResults()
        {
            RowIndexes = new List<int>();
            ColIndexes = new List<int>();
            CellIndexes = new List<Tuple<int, int>>();
            ErrorMessage = string.Empty;
        }

        /// <summary>
        /// Keeps RowIndexes; only column and cell marks and the message are reset.
        /// </summary>
        public void ClearAttributesRelated()
        {
            ColIndexes.Clear();
            CellIndexes.Clear();
            ErrorMessage = string.Empty;
        }

        /// <summary>
        /// Keeps column and cell marks; only row marks and the message are reset.
        /// </summary>
        public void ClearMappingRelated()
        {
            RowIndexes.Clear();
            ErrorMessage = string.Empty;
        }        
    }    
}

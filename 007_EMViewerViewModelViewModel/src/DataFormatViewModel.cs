/*
 * Holds formatting hints for one grid cell: its row and column position, a bold flag, and a
 * background color per sheet name. The constructor sets the six sheet keys defined as constants to
 * Neutral, and Clear puts them back to Neutral. GetColorForSheet returns Neutral for any name that
 * was never set, so callers always get a color back.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace EMViewerViewModel.ViewModel
{
    public class DataFormatViewModel
    {
        public enum CellColor 
        { 
            Green, 
            Red, 
            Yellow, 
            Neutral 
        };

        /// <summary>
        /// A value of -1 in rowId and colId means no cell is assigned yet. Both the constructor and
        /// Clear set this value.
        /// </summary>
        public int rowId { get; set; }

        public int colId { get; set; }

        // do you want the text to be bolded?
        public bool bold { get; set; }

        public const string LaborPercentStr = "Percent_Labor";
        public const string NonLaborPercentStr = "Percent_Non_Labor";
        public const string LaborCostStr = "Cost_Labor";
        public const string NonLaborCostStr = "Cost_NonLabor";
        public const string TotalCostStr = "Cost_Total";
        public const string HoursStr = "Hours";

        /// <summary>
        /// Keyed by sheet name. SetColorForSheet can add names beyond the six constants, and Clear
        /// leaves any such extra entries in place with their colors.
        /// </summary>
        private SortedDictionary<string, CellColor> cellColorList;

        public DataFormatViewModel()
        {
            // setup ...
            this.rowId = -1;
            this.colId = -1;
            this.bold = false;

            // store the background color hint based on the adhoc sheet
            cellColorList = new SortedDictionary<string, CellColor>();
            cellColorList[LaborPercentStr] = CellColor.Neutral;
            cellColorList[NonLaborPercentStr] = CellColor.Neutral;
            cellColorList[LaborCostStr] = CellColor.Neutral;
            cellColorList[NonLaborCostStr] = CellColor.Neutral;
            cellColorList[TotalCostStr] = CellColor.Neutral;
            cellColorList[HoursStr] = CellColor.Neutral;
        }

        /// <summary>
        /// Returns the six known keys, the position and the bold flag to their constructor values,
        /// so one instance can be reused for another cell.
        /// </summary>
        public void Clear()
        {
            this.rowId = -1;
            this.colId = -1;

            cellColorList[LaborPercentStr] = CellColor.Neutral;
            cellColorList[NonLaborPercentStr] = CellColor.Neutral;
            cellColorList[LaborCostStr] = CellColor.Neutral;
            cellColorList[NonLaborCostStr] = CellColor.Neutral;
            cellColorList[TotalCostStr] = CellColor.Neutral;
            cellColorList[HoursStr] = CellColor.Neutral;

            this.bold = false;
        }

        /// <summary>
        /// The name is looked up first, so an unknown sheet such as "Summary" returns Neutral
        /// instead of the KeyNotFoundException the indexer would throw.
        /// </summary>
        public CellColor GetColorForSheet(string sheetName)
        {
            // if there is a value for the sheetName, return that color, 
            // otherwise return the default color
            if (cellColorList.Keys.Contains(sheetName))
            {
                return cellColorList[sheetName];
            }
            return CellColor.Neutral;
        }

        /// <summary>
        /// Overwrites an existing entry or adds a new one. SortedDictionary throws if sheetName is
        /// null.
        /// </summary>
        public void SetColorForSheet(string sheetName, CellColor color)
        {
            cellColorList[sheetName] = color;
        }
    }
}

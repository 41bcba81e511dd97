/*
 * Works out a cell color for each of six metric sheet names (labor and non-labor percent, labor,
 * non-labor and total cost, hours) for one report cell position. SetColorBasedOnPercent compares
 * each actual figure of a CostBucket with its TP figure and stores the color for that ratio;
 * GetColorForSheet reads it back and falls back to Neutral. rowId, colId and bold travel with the
 * colors, and Clear puts every field back to the state the default constructor sets.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace EMViewerLib.Domain
{
    public class DataFormatInfo
    {
        public enum CellColor { Green, Red, Yellow, Neutral };

        public const string LaborPercentStr = "Percent_Labor";
        public const string NonLaborPercentStr = "Percent_Non_Labor";
        public const string LaborCostStr = "Cost_Labor";
        public const string NonLaborCostStr = "Cost_NonLabor";
        public const string TotalCostStr = "Cost_Total";
        public const string HoursStr = "Hours";

        public int rowId { get; set; }
        public int colId { get; set; }
        public bool bold { get; set; }


        // key is the worksheet name, value is the color 
        // if worksheet doesn't exist, color is neutral
        private SortedDictionary<string, CellColor> cellColorList;

        public DataFormatInfo()
        {
            // -1 is the row and column value before a position is assigned; Clear restores it.
            rowId = -1;
            colId = -1;
            cellColorList = new SortedDictionary<string, CellColor>();
            cellColorList[LaborPercentStr] = CellColor.Neutral;
            cellColorList[NonLaborPercentStr] = CellColor.Neutral;
            cellColorList[LaborCostStr] = CellColor.Neutral;
            cellColorList[NonLaborCostStr] = CellColor.Neutral;
            cellColorList[TotalCostStr] = CellColor.Neutral;
            cellColorList[HoursStr] = CellColor.Neutral;
            bold = false;
        }

        /// <summary>
        /// Copies the position, bold flag and each of the six known sheet colors, using Neutral
        /// where the source lacks a key; no other keys are copied.
        /// </summary>
        public DataFormatInfo(DataFormatInfo inB)
        {
            rowId = inB.rowId;
            colId = inB.colId;
            bold = inB.bold;
            cellColorList = new SortedDictionary<string, CellColor>();
            cellColorList[LaborPercentStr] = (inB.cellColorList.Keys.Contains(LaborPercentStr)) ? inB.cellColorList[LaborPercentStr] : CellColor.Neutral;
            cellColorList[NonLaborPercentStr] = (inB.cellColorList.Keys.Contains(NonLaborPercentStr)) ? inB.cellColorList[NonLaborPercentStr] : CellColor.Neutral;
            cellColorList[LaborCostStr] = (inB.cellColorList.Keys.Contains(LaborCostStr)) ? inB.cellColorList[LaborCostStr] : CellColor.Neutral;
            cellColorList[NonLaborCostStr] = (inB.cellColorList.Keys.Contains(NonLaborCostStr)) ? inB.cellColorList[NonLaborCostStr] : CellColor.Neutral;
            cellColorList[TotalCostStr] = (inB.cellColorList.Keys.Contains(TotalCostStr)) ? inB.cellColorList[TotalCostStr] : CellColor.Neutral;
            cellColorList[HoursStr] = (inB.cellColorList.Keys.Contains(HoursStr)) ? inB.cellColorList[HoursStr] : CellColor.Neutral;
        }

        public void Clear()
        {
            rowId = -1;
            colId = -1;
            cellColorList[LaborPercentStr] = CellColor.Neutral;
            cellColorList[NonLaborPercentStr] = CellColor.Neutral;
            cellColorList[LaborCostStr] = CellColor.Neutral;
            cellColorList[NonLaborCostStr] = CellColor.Neutral;
            cellColorList[TotalCostStr] = CellColor.Neutral;
            cellColorList[HoursStr] = CellColor.Neutral;
            bold = false;
        }

        public void SetColorBasedOnPercent(CostBucket cb)
        {
            double tpCalc;
            double calc0;

            // Both figures are rounded to two decimals before dividing, so a labor cost of 99.996
            // against a TP of 100 becomes 100/100 = 1.0 and gives Green, not a ratio just under 1.
            tpCalc = Math.Round(cb.TPLaborCost, 2);
            // A TP figure that rounds to zero or below gives Neutral, so no division by zero
            // happens.
            if (tpCalc > 0.0)
            {
                calc0 = Math.Round(cb.LaborCost, 2);
                cellColorList[LaborCostStr] = GetCellColorBasedOnPct(Math.Round(calc0 / tpCalc, 2));
            }
            else { cellColorList[LaborCostStr] = CellColor.Neutral; }

            tpCalc = Math.Round(cb.TPNonLaborCost, 2);
            if (tpCalc > 0.0)
            {
                calc0 = Math.Round(cb.NonLaborCost, 2);
                cellColorList[NonLaborCostStr] = GetCellColorBasedOnPct(Math.Round(calc0 / tpCalc, 2));
            }
            else { cellColorList[NonLaborCostStr] = CellColor.Neutral; }

            tpCalc = Math.Round(cb.TPTotalCost, 2);
            if (tpCalc > 0.0)
            {
                calc0 = Math.Round(cb.TotalCost, 2);
                cellColorList[TotalCostStr] = GetCellColorBasedOnPct(Math.Round(calc0 / tpCalc, 2));
            }
            else { cellColorList[TotalCostStr] = CellColor.Neutral; }

            // Percents are colored from their own value with no TP comparison; dividing by 1
            // leaves the value unchanged, so 1.0 gives Green and 0.5 gives Yellow.
            cellColorList[LaborPercentStr] = GetCellColorBasedOnPct(Math.Round(cb.LaborPercent / 1, 2));
            cellColorList[NonLaborPercentStr] = GetCellColorBasedOnPct(Math.Round(cb.NonLaborPercent / 1, 2));

            tpCalc = Math.Round( cb.TPHours, 2);
            if (cb.TPHours > 0.0)
            {
                calc0 = Math.Round(cb.Hours, 2);
                cellColorList[HoursStr] = GetCellColorBasedOnPct(Math.Round(calc0 / tpCalc, 2));
            }
            else { cellColorList[HoursStr] = CellColor.Neutral; }
        }

        /// <summary>
        /// Maps a ratio to a color: zero or below Neutral, between 0 and 1 Yellow, exactly 1 Green,
        /// above 1 Red; e.g. 0.95 is Yellow and 1.2 is Red. Because callers round the ratio to two
        /// decimals, anything that rounds to 1.00 is Green.
        /// </summary>
        private CellColor GetCellColorBasedOnPct(double p)
        {
            CellColor color = CellColor.Neutral;

            if (p <= 0.0) { color = CellColor.Neutral; }
            else if (p < 1.0) { color = CellColor.Yellow; }
            else if (p == 1.0) { color = CellColor.Green; }
            else { color = CellColor.Red; }

            return color;
        }

        /// <summary>
        /// Returns the color keys in the dictionary's sorted order, which are the six metric names
        /// set by the constructors.
        /// </summary>
        public List<string> GetListOfSheets()
        {
            List<string> ret = new List<string>();
            foreach (string key in cellColorList.Keys)
                ret.Add(key);
            return ret;
        }


        /// <summary>
        /// A name with no stored color gives Neutral.
        /// </summary>
        public CellColor GetColorForSheet(string sheetName)
        {
            if (cellColorList.Keys.Contains(sheetName)) return cellColorList[sheetName];
            else return CellColor.Neutral;
        }

    }
}

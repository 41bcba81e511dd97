/*
 * Helpers for SpreadsheetGear worksheets: one sets a number format and right alignment on a cell
 * block, the other copies a DataTable into a sheet from A1. Both return without doing anything on
 * a null argument.
 */
using System;
using System.Linq;
using SpreadsheetGear;
using System.Data;
using SpreadsheetGear.Shapes;
using SpreadsheetGear.Data;

namespace SpreadsheetGear.Utility
{
    class WorksheetUtilityFunctions
    {
        public static void SetRangeFormat(IWorksheet worksheet, int startRow, int startCol, int endRow, int endCol, string numberFormat)
        {
            if (worksheet == null) return;

            IRange range = worksheet.Range[startRow, startCol, endRow, endCol];
            range.NumberFormat = numberFormat;
            range.HorizontalAlignment = SpreadsheetGear.HAlign.Right;
        }

        public static void CopyFromDataTable(IWorksheet worksheet, DataTable dt, SpreadsheetGear.Data.SetDataFlags setDataFlags)
        {
            if (worksheet == null || dt == null) return;

            foreach (DataColumn col in dt.Columns)
            {
                // String columns get the "@" text format before the copy so their values are kept
                // as text; the block covers rows 0 through the row count, one more than the data
                // rows, to include a header row.
                if (col.DataType == typeof(string))
                    SetRangeFormat(worksheet, 0, col.Ordinal, dt.Rows.Count, col.Ordinal, "@");
            }

            var range = worksheet.Cells["A1"];
            range.CopyFromDataTable(dt, setDataFlags);
        }
    }
}

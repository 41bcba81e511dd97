/*
 * Static SpreadsheetGear helpers that fill a worksheet from a DataTable, freeze its header row and
 * add a filter, or strip a workbook down to its active sheet. FillWorksheet calls FormatWorksheet,
 * which calls LockTopRow.
 */
using System.Collections.Generic;
using System.Data;
using SpreadsheetGear;
using SpreadsheetGear.Data;

namespace EMViewerTree
{
    /// <summary>
    /// Helper methods for filling and formatting worksheets.
    /// </summary>
    public static class WorksheetMethods
    {
        /// <summary>
        /// Removes all other worksheets than the one being acted on.
        /// </summary>
        /// <param name="workbook">The source workbook</param>
        public static void DeleteNonActiveWorksheets(IWorkbook workbook)
        {
            if (workbook == null) { return; }

            IWorksheet activeWorksheet = workbook.ActiveWorksheet;
            // Sheets are collected first and deleted afterwards, so no deletion shifts the indexes
            // while the loop runs.
            List<IWorksheet> worksheetsToDelete = new List<IWorksheet>();
            
            for (int index = 0; index < workbook.Worksheets.Count; index++)
            {
                IWorksheet worksheet = workbook.Worksheets[index];
                if (worksheet.Name != activeWorksheet.Name)
                {
                    worksheetsToDelete.Add(worksheet);
                }
            }

            foreach (IWorksheet worksheet in worksheetsToDelete) { worksheet.Delete(); }
        }

        public static void FillWorksheet(IWorksheet worksheet, DataTable dataTable)
        {
            // Cells are cleared before the early return, so a null or unnamed table leaves an
            // empty sheet with its old name.
            worksheet.Cells.Clear();
            if (dataTable == null || string.IsNullOrEmpty(dataTable.TableName)) { return; }

            // Names longer than 31 characters are cut to that length; for example, a 40-character
            // table name keeps its first 31. Excel allows sheet names of at most 31 characters.
            if (dataTable.TableName.Length > 31)
            { worksheet.Name = dataTable.TableName.Substring(0, 31); }
            else
            { worksheet.Name = dataTable.TableName; }

            IRange StartingDestinationCell = worksheet.Cells["A1"];
            foreach (DataColumn column in dataTable.Columns)
            {
                // String columns get the "@" text format before the copy, so a value such as "007"
                // stays text and is not turned into a number.
                if (column.DataType == typeof(string))
                { StartingDestinationCell[0, column.Ordinal].EntireColumn.NumberFormat = "@"; }
            }

            StartingDestinationCell.CopyFromDataTable(dataTable, SetDataFlags.None);
            // Applies no wrap, a frozen top row and an auto filter, with no autofit.
            FormatWorksheet(worksheet, false, true, true, false);
        }

        public static void FormatWorksheet(IWorksheet worksheet, bool wrapText, bool lockTopRow, bool autoFilter, bool columnAutoFit)
        {
            if (worksheet == null) { return; }

            worksheet.UsedRange.WrapText = wrapText;

            if (lockTopRow)
            { LockTopRow(worksheet); }

            if(autoFilter && !worksheet.AutoFilterMode)
            { worksheet.UsedRange.AutoFilter(); }

            if (columnAutoFit)
            { worksheet.UsedRange.Columns.AutoFit(); }            
        }

        public static void LockTopRow(IWorksheet worksheet)
        {
            if (worksheet == null) { return; }

            worksheet.WindowInfo.ScrollColumn = 0;
            worksheet.WindowInfo.SplitColumns = 0;
            worksheet.WindowInfo.ScrollRow = 0;
            // One frozen split row keeps row 1, the header written by FillWorksheet, visible while
            // scrolling.
            worksheet.WindowInfo.SplitRows = 1;
            worksheet.WindowInfo.FreezePanes = true;
        }
    }
}

/*
 * Writes a sheet's data block into its worksheet with one range assignment after clearing the old
 * rows, then may size columns and bolds the header rows. The worksheet comes from
 * GetWorksheetByType, and a sheet that is not visible is shown for the duration of the work. The
 * finally block puts back the sheet's earlier visibility and reselects the sheet that was active
 * on entry, even when a step throws. For every sheet id except "TPXL - Notes", the data array is
 * passed to ConvertToNumberInvariantCulture first.
 */
using System;
using System.Linq;
using Microsoft.Office.Tools.Excel;
using Excel = Microsoft.Office.Interop.Excel;
using System.Windows.Forms;
using System.Drawing;
using TruePlanningXLBrain;
using TruePlanningXLDomain;


namespace TruePlanningXLAddin.Engine
{
    public partial class ExcelEngine
    {
        private void FillSheetWithDataNoFormattingClearInvariantCulture( ExcelSheetInfo si )
        {
            // Captured before anything else so the finally block can return the user to this
            // sheet.
            Excel.Worksheet origActiveSheet = Globals.ThisAddIn.Application.ActiveSheet;
            // This default matters only when unHid is true, and in that case the sheet's real
            // state has already replaced it.
            Excel.XlSheetVisibility visState = Excel.XlSheetVisibility.xlSheetVeryHidden;
            bool unHid = false;   // Sheet was un-hid by this function 
            Excel.Worksheet selectedSheet = null;
            
            try
            {
                // find the right worksheet
                selectedSheet = GetWorksheetByType( si.SheetId, si.GetSheetName(), true );
                if ( selectedSheet == null )
                {
                    throw new System.Exception( string.Format( "Worksheet with Sheet Id of {0} not found. Cannot continue processing.", si.SheetId ) );
                }

                // Both hidden and very hidden sheets are made visible here, and the exact earlier
                // state is recorded.
                if ( selectedSheet.Visible != Excel.XlSheetVisibility.xlSheetVisible )
                {
                    visState = selectedSheet.Visible;
                    selectedSheet.Visible = Excel.XlSheetVisibility.xlSheetVisible;            // need to unhide it before I can do anything with the sheet
                    unHid = true;
                }

                // at this point we have a sheet we can work with

                int fromRow = 1;
                // The target range is sized from RowCnt and ColCnt. For example, 10 rows and 5
                // columns write A1 to E10.
                int toRow = si.EData.RowCnt;
                int toCol = si.EData.ColCnt;
                object[,] temp = si.EData.Data;

                if ( si.SheetId != "TPXL - Notes" )
                {
                    ConvertToNumberInvariantCulture( ref temp );
                }

                // Clearing happens before the write, so no rows from an earlier, larger data set
                // are left below the new block.
                ClearAllRows( selectedSheet, toCol );
                                                                   
                Excel.Range from = selectedSheet.Cells[fromRow, 1];                      // upper left
                Excel.Range to = selectedSheet.Cells[toRow, toCol] ;                     // lower right

                selectedSheet.Range[from, to].Value = si.EData.Data;

                // Column sizing is skipped while importing or when the AutoFormatColumns
                // preference is off.
                if ( myBrain.GetCurrentOperation() != CurrentOperation.Importing && myBrain.GetPreferences().AutoFormatColumns )
                {
                    selectedSheet.Columns.AutoFit();

                    // turn on wrap text and resize if any cell is over 40 characters in width.
                    int totCol = GetLastColInRow( 2, selectedSheet );
                    for ( int x = 1; x <= totCol; x++ )
                    {
                        // A column that is wider than 40 after AutoFit is capped at 40 and
                        // wrapped. For example, a width of 55 becomes 40.
                        if ( selectedSheet.Columns[x].ColumnWidth > 40 )
                        {
                            selectedSheet.Columns[x].ColumnWidth = 40;
                            selectedSheet.Columns[x].WrapText = true;
                            selectedSheet.Columns[x].AutoFit();
                        }
                        else
                        {
                            // The column is first refit with wrapping off. If it still fits within
                            // 40, for example at 30, it keeps that width and wrapping is then
                            // turned on.
                            selectedSheet.Columns[x].WrapText = false;
                            selectedSheet.Columns[x].AutoFit();

                            if ( selectedSheet.Columns[x].ColumnWidth > 40 )
                            {
                                selectedSheet.Columns[x].ColumnWidth = 40;
                                selectedSheet.Columns[x].WrapText = true;
                                selectedSheet.Columns[x].AutoFit();
                            }
                            else
                            {
                                selectedSheet.Columns[x].WrapText = true;
                            }
                        }
                    }
                }

                // format the header
                selectedSheet.Cells[1, 1].EntireRow.Font.Bold = true;
                if ( !si.GetSheetName().Contains( "Cost Objects" ) && !si.GetSheetName().Contains( "Input Diff" ) )    // multiple headers on cost object and it's too buggy, so leave off column header for now
                {
                    selectedSheet.Cells[2, 1].EntireRow.Font.Bold = true;
                }
            } // of big try
            finally
            {
                // Visibility is restored only when this method was the one that unhid the sheet.
                if ( unHid && selectedSheet != null )
                {
                    selectedSheet.Visible = visState;
                }

                origActiveSheet.Select();
            }
        }
    }
}

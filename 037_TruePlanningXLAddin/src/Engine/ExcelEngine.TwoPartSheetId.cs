/*
 * Finds the worksheet tagged by a two-part identifier held in cells A1 and B1, returning the first
 * sheet whose two values both match.
 */
using System;
using System.CodeDom.Compiler;
using Microsoft.Office.Interop.Excel;
using System.Runtime.CompilerServices;
using Microsoft.CSharp.RuntimeBinder;

namespace TruePlanningXLAddin.Engine
{
    public partial class ExcelEngine
    {
        private Worksheet GetWorksheetByTwoPartSheetId(string a1SheetId, string b1SheetId)
        {
            var worksheets = Globals.ThisAddIn.Application.Worksheets;

            foreach (Worksheet s in worksheets)
            {
                // Empty cells are skipped before ToString is called, and the cell's string form
                // must match exactly.
                if (s.Cells[1, 1].value != null &&
                    s.Cells[1, 1].value.ToString() == a1SheetId)
                {
                    if (s.Cells[1, 2].value != null &&
                        s.Cells[1, 2].value.ToString() == b1SheetId)
                    {
                        return s;
                    }
                }
            }
            // The message names only the B1 part.
            throw new Exception(string.Format("Worksheet {0} not found", b1SheetId));
        }
    }
}

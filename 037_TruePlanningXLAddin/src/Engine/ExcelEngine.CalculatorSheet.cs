/*
 * Finds a target worksheet and refills it from an ExcelSheetInfo's EData, either as a calculator
 * sheet matched by its first-row markers or as a sheet found by a two-part id; contents are
 * cleared before FillSheet writes.
 */
using System;
using System.Windows.Forms;

using Microsoft.Office.Interop.Excel;
using TruePlanningXLDomain;

namespace TruePlanningXLAddin.Engine
{
  public partial class ExcelEngine
  {
    private void FillCalculatorSheet(ExcelSheetInfo esi)
    {
      Worksheet calWs = null;
      foreach (Worksheet ws in Globals.ThisAddIn.Application.Worksheets)
      {
        // A sheet matches only when A1 reads "Calculator" and B1 equals CmdData; the first match
        // wins.
        if ((ws.Cells[1, 1].value != null) &&
            (ws.Cells[1, 1].value.ToString() == "Calculator") &&
            (ws.Cells[1, 2].value != null) &&
            (ws.Cells[1, 2].value.ToString() == esi.CmdData))
        {
          calWs = ws;
          break;
        }
      }

      if (calWs == null)
      {
        // With no match, nothing is cleared or written.
        throw new System.Exception(
          string.Format("Calculator Worksheet {0} not found",
          esi.CmdData));
      }

      ClearSheetValues(calWs);
      calWs.Cells.ClearContents();
      FillSheet(esi.EData, calWs);
    }

    private void FillSheetByTwoPartSheetId(ExcelSheetInfo esi)
    { 
      Worksheet ws = GetWorksheetByTwoPartSheetId(esi.SheetId, esi.CmdData);
      ws.Cells.ClearContents();
      FillSheet(esi.EData, ws);
      AutoFitColumnsWithWrapping(ws, 20);
    }
  }
}

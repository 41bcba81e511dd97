/*
 * Runs worksheet commands for the planning engine: finding, selecting and listing sheets, and
 * reporting the decimal separator. Results go back to myBrain either as a one-item ExcelData list
 * passed to SetExcelData or through SetDecimalSeparator. Sheet lookups that find nothing throw an
 * exception. GenNewCellName makes a clashing name unique by adding a counter before a "_TPXL"
 * suffix.
 */
using Microsoft.Office.Interop.Excel;
using TruePlanningXLDomain;
using System;
using System.Collections.Generic;
using TruePlanningXLBrain;
using System.Windows.Forms;
using Microsoft.Office.Tools.Excel;
using System.Linq;
using Microsoft.CSharp.RuntimeBinder;
using System.Text;
using System.Data;
using Microsoft.Office.Core;
using System.Globalization;


namespace TruePlanningXLAddin.Engine { 
	public partial class ExcelEngine {

		#region Temporal Sheet
		/// <summary>
		/// A temporal sheet is one whose A1 reads "Temporal Cost Object" and whose B1 equals
		/// esi.CmdData. The first such sheet wins, and its data is read using the TextOnly flag.
		/// </summary>
		private void GetTemporalSheetDataByInputName(ExcelSheetInfo esi) {
		
			Microsoft.Office.Interop.Excel.Worksheet _ws = null;
			foreach (Microsoft.Office.Interop.Excel.Worksheet curWorksheet in Globals.ThisAddIn.Application.Worksheets) {
				string data = string.Empty;
				string cmd = string.Empty;

				// Blank A1 or B1 leaves both strings empty, so that sheet can never match.
				if (curWorksheet.Cells[1, 1] != null && curWorksheet.Cells[1, 2] != null && curWorksheet.Cells[1, 1].Value != null && curWorksheet.Cells[1, 2].Value != null)
				{
					data = Convert.ToString(curWorksheet.Cells[1, 1].Value);
					cmd = Convert.ToString(curWorksheet.Cells[1, 2].Value);
				}

				if (data == "Temporal Cost Object" && cmd == esi.CmdData) {
					_ws = curWorksheet;
					break;
				}

			}

			if (_ws == null) {
				throw new Exception(string.Format("Worksheet: {0} not found.", esi.GetSheetName()));
			}

			List<ExcelData> finalList = new List<ExcelData>();
			finalList.Add(GetSheetData(_ws, esi.CmdParameters.TextOnly));
			myBrain.SetExcelData(finalList);
		}
		#endregion

		/// <summary>
		/// Example: with "Cost_TPXL" taken, the first try gives "Cost_1_TPXL". If that is taken
		/// too, "Cost_2_TPXL" is tried, and so on until a free name is found.
		/// </summary>
		private string GenNewCellName(List<string> cellNames, string sugName) {
			string finalName = string.Empty;
			if (cellNames.Contains(sugName)) {
				string temp = sugName;
				bool foundIt = true;
				int cnt = 1;
				while (foundIt) {
					// uc is how many trailing characters to cut: the 4 of "TPXL" on the first
					// pass, then "_TPXL" plus the digits of the previous counter (1 digit up to
					// 10, 2 up to 100, and so on).
					int uc = 4;

					if (cnt > 1000) {
						uc = 9;
					} else if (cnt > 100) {
						uc = 8;
					} else if (cnt > 10) {
						uc = 7;
					} else if (cnt > 1) {
						uc = 6;
					}


					string proposedName = temp.Substring(0, (temp.Length - uc));
					proposedName += cnt.ToString() + "_TPXL";
					if (!cellNames.Contains(proposedName)) {
						foundIt = false;
						finalName = proposedName;
					} else {
						temp = proposedName;
						cnt++;
					}
				}
			} else {
				finalName = sugName;
			}

			return finalName;
		}



		private void SelectSheet(ExcelSheetInfo esi) {

			Microsoft.Office.Interop.Excel._Worksheet _ws = (Microsoft.Office.Interop.Excel._Worksheet)GetworksheetBySheetName(esi.CmdData, false);

			if (_ws == null) {
				throw new Exception(string.Format("Could not find sheet: {0}", esi.CmdData));
			}

			_ws.Select(Type.Missing);
		}

		private void GetCurrentlySelectedSheet(ExcelSheetInfo esi) {

			Microsoft.Office.Interop.Excel.Worksheet mySheet = (Microsoft.Office.Interop.Excel.Worksheet)Globals.ThisAddIn.Application.ActiveSheet;

			List<ExcelData> finalList = new List<ExcelData>();
			ExcelData ed = new ExcelData();
			ed.SheetName = mySheet.Name;
			finalList.Add(ed);
			myBrain.SetExcelData(finalList);
		}




		/// <summary>
		/// Sheet names are joined with "~!~" and returned in the SheetName of a single ExcelData.
		/// </summary>
		private void GetListOfExistingSheets(ExcelSheetInfo esi) {

			StringBuilder sb = new StringBuilder();

			foreach (Microsoft.Office.Interop.Excel.Worksheet ws in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets) {
				if (sb.Length > 0) {
					sb.Append("~!~");
				}
				sb.Append(ws.Name);
			}

			List<ExcelData> finalList = new List<ExcelData>();
			ExcelData ed = new ExcelData();
			ed.SheetName = sb.ToString();
			finalList.Add(ed);
			myBrain.SetExcelData(finalList);
		}

		private void SelectSheetNameBySheetId(ExcelSheetInfo esi) {

			Microsoft.Office.Interop.Excel._Worksheet _ws = (Microsoft.Office.Interop.Excel._Worksheet)GetWorksheetByType(esi.SheetId, "", false);

			_ws.Select(Type.Missing);
		}


		/// <summary>
		/// When Excel follows system separators, the current culture's separator is used. Otherwise
		/// Excel's own setting is used.
		/// </summary>
		private void GetDecimalSeparator() {
			if (Globals.ThisAddIn.Application.UseSystemSeparators) {
				NumberFormatInfo numberInfo = NumberFormatInfo.CurrentInfo;
				this.myBrain.SetDecimalSeparator(numberInfo.NumberDecimalSeparator);

			} else {
				this.myBrain.SetDecimalSeparator(Globals.ThisAddIn.Application.DecimalSeparator);
			}

		}

		private void CreateCalculatorSheetIfNeeded(ExcelSheetInfo esi) {
			CreateGenericSheetIfNeeded(esi);
		}


	}
}

/*
 * Reads and writes calculator sheets and pushes activity start and end dates from a grid back
 * through eb.myTP. Calculator ids must split into four parts on '.' or "~!~": property, variable
 * name, type and name. FillIndividualCalculatorSheet sends type-two calculators to the detailed
 * filler and all others to the simple one. Both fillers fetch input and output grids, reshape them
 * under Order, Level, CO name, CO type and Run headers, and send the result with
 * ExcelCmd_FillCalculatorSheetWithData. The fillers share state with the rest of Brain, including
 * myEDList, esiSet, calcInputGridMap, calcSelections and selectionCells.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using TPMidShared;
using TruePlanningXLDomain;
using TruePlanningXLDAL;
using System.Text.RegularExpressions;

namespace TruePlanningXLBrain
{
	public partial class Brain : IBrain
	{
		/// <summary>
		/// Collects dates from the given columns of a grid, writes them into the Start Date and End
		/// Date cells of the matching activity rows, and returns the result of
		/// eb.myTP.UpdateActivityDates. A source row matches a target row only by position: source
		/// row 2 maps to the first element found in the activity data, row 3 to the second, and so
		/// on.
		/// </summary>
		private string GenUpdateGridForActivityDates(ExcelData data, List<int> targetDataCols)
		{
			List<string> targetHeaders = new List<string>() { "Name", "Activity Name", "Start Date", "End Date" };
			var edArray = data.Data;
			// headerRow is also used as a column index: column 2 of each source row holds the name
			// that is matched against the element Name.
			int headerRow = 2;
			int dataStartRow = 1;
			// Joins key parts. Both passes build keys as "index~!~element~!~activity~!~Start Date"
			// or "...~!~End Date".
			string sep = "~!~";
			int currentRow = 0;
			// SortedDictionary.Add throws on a duplicate key, so two target columns with the same
			// header would end the method with an exception.
			SortedDictionary<string, DateTime> datesData = new SortedDictionary<string, DateTime>();
			foreach (int iCol in targetDataCols)
			{
				if (edArray[dataStartRow, iCol] != null && !string.IsNullOrEmpty(edArray[dataStartRow,iCol].ToString()))
				{
					// Row 1 holds "activity.bucket" headers. A header without exactly one dot is
					// skipped, so only columns such as "Design.Start Date" contribute.
					string[] nameArray = edArray[dataStartRow, iCol].ToString().Split('.');
					if(nameArray.Length == 2)
					{
						string calName = nameArray[0];
						string bucketName = nameArray[1];
						// Resets for each column so that the same row of every column gets the
						// same index.
						currentRow = 0;
						for(int iRow = headerRow; iRow < data.RowCnt; iRow++)
						{
							if (edArray[iRow,iCol] != null && !string.IsNullOrEmpty(edArray[iRow, iCol].ToString())
								&& edArray[iRow, headerRow] != null && !string.IsNullOrEmpty(edArray[iRow, iCol].ToString()))
							{
								string val = edArray[iRow, iCol].ToString();
								string actName = edArray[iRow, headerRow].ToString();
								DateTime dt;
								// Tries text dates first. A value that is not a date but is
								// numeric is read as an Excel serial date, so 45000 becomes a date
								// in 2023. A value that parses as neither is dropped.
								if (!DateTime.TryParse(val, out dt))
								{
									double dtNum = 0;
									if (Double.TryParse(val,out dtNum))
									{
										dt = DateTime.FromOADate(dtNum);
										datesData.Add(string.Format("{0}{1}{2}{3}{4}{5}{6}", currentRow, sep, actName, sep, calName, sep, bucketName), dt);
									}
								}
								else
								{
									datesData.Add(string.Format("{0}{1}{2}{3}{4}{5}{6}", currentRow, sep, actName, sep, calName, sep, bucketName), dt);
								}
							}
							// Advances on every row, even a skipped one, so the index always
							// equals iRow - 2.
							currentRow++;
						}
					}
				}
			}
			// Returns the activity/resource grid limited to the four headers. Columns 0 to 3 are
			// assumed to follow that order.
			var actData = eb.myTP.GetActResDataSubset(TPFileName, targetHeaders);
			var edActArray = actData.First().Data;
			int eRowCnt = actData.First().RowCnt;
			int eNameCol = 0;
			int eActivityNameCol = 1;
			int eStartDateCol = 2;
			int eEndDateCol = 3;
			string eName = string.Empty;
			// Starts at -1 so the first Name row gets index 0, which lines up with source row 2.
			currentRow = -1;
			for(int iRow = headerRow; iRow < eRowCnt; iRow++)
			{
				// A non-empty Name starts a new element. The rows after it that carry an Activity
				// Name belong to that element until the next Name.
				if(edActArray[iRow, eNameCol] != null && !string.IsNullOrEmpty(edActArray[iRow, eNameCol].ToString()))
				{
					eName = edActArray[iRow, eNameCol].ToString();
					currentRow++;
				}
				else if(edActArray[iRow, eActivityNameCol] != null && !string.IsNullOrEmpty(edActArray[iRow, eActivityNameCol].ToString()))
				{
					string actName = edActArray[iRow, eActivityNameCol].ToString();
					string startKey = string.Format("{0}{1}{2}{3}{4}{5}{6}", currentRow,sep, eName, sep, actName, sep, "Start Date");
					if (datesData.ContainsKey(startKey))
					{
						// Writes a culture-formatted short date string, not a DateTime, into the
						// grid that is sent back.
						edActArray[iRow, eStartDateCol] = datesData[startKey].ToShortDateString();
					}
					string endKey = string.Format("{0}{1}{2}{3}{4}{5}{6}", currentRow, sep, eName, sep, actName, sep, "End Date");
					if (datesData.ContainsKey(endKey))
					{
						edActArray[iRow, eEndDateCol] = datesData[endKey].ToShortDateString();
					}
				}
			}
			// Builds "file;Name;Activity Name;Start Date;End Date". If TPFileName is empty, the
			// length check keeps a leading ';' off the string.
			StringBuilder sb = new StringBuilder();
			sb.Append(TPFileName);
			foreach (string header in targetHeaders)
			{
				if (sb.Length > 0)
				{
					sb.Append(";");
				}
				sb.Append(header);
			}
			List<TPTuple> actDataTuples = actData.First().GetExcelDataAsTuplesPacked(new List<int>() { 0, 1, 2, 3 });
			return eb.myTP.UpdateActivityDates(actDataTuples, sb.ToString());
		}

		/// <summary>
		/// Checks the id format, makes sure the type-two calculator list is loaded, and then picks
		/// the detailed or the simple filler.
		/// </summary>
		private void FillIndividualCalculatorSheet(string calcId, string sheetName, bool fillOnlyYesRows)
		{
			LogMsg("FillIndividualCalculatorSheet- start for: " + calcId);


			// Dots and "~!~" both count as separators, so "a.b.c.d" and "a~!~b.c~!~d" both give
			// four parts. Three or five parts throw.
			string tempName = calcId.Replace(".", "~!~");
			if (Regex.Split(tempName, "~!~").Length != 4)
			{
				LogMsg("FillIndividualCalculstorSheet - CalcName improperly formatted cannot continue");
				throw new Exception(calcId + " has an invalid format cannot process calculators");
			}

			// Loads the type-two list only when it is null or empty. Without it every calculator
			// would go to the simple path.
			if (calculatorsTypeTwoList == null || calculatorsTypeTwoList.Count() <= 0)
			{
				UpdateTypeTwoCalculatorList();
			}

			if (CalculatorIsTypeTwo(tempName))
			{
				FillIndividualCalculatorSheetDetailed(calcId);
			}
			else
			{
				FillIndividualCalculatorSheetSimple(calcId, sheetName, fillOnlyYesRows);
			}
		}

		/// <summary>
		/// Builds a calculator sheet from the input grid (EDList.First()) and its units grid
		/// (EDList.Last()). A units column is added after each value column that has units, and
		/// output columns are appended on the right.
		/// </summary>
		private void FillIndividualCalculatorSheetSimple(string calcId, string sheetName, bool fillOnlyYesRows)
		{
			LogMsg("FillIndividualCalculatorSheetSimple- start for: " + calcId);

			string tempName = calcId.Replace(".", "~!~");
			string[] nameParts = Regex.Split(tempName, "~!~");
			if (nameParts.Length != 4)
			{
				LogMsg("FillIndividualCalculstorSheet - CalcName improperly formatted cannot continue");
				throw new Exception(calcId + " has an invalid format cannot process calculators");
			}

			// Keeps the sheet data as it is now. In yes-only mode it is replaced by a fresh read.
			var ed = myEDList.First();

			// The Excel command is expected to refill myEDList, which is why the list is cleared
			// before the call and read again after it. If no row has Yes in Run, the sheet is left
			// as it is.
			if (fillOnlyYesRows)
			{
				myEDList = null;
				esiSet = false;
				ExcelSheetInfo inESI = new ExcelSheetInfo(myPrefs);
				inESI.Command = "ExcelCmd_GetDataFromSheetBySheetName";
				inESI.SheetName = sheetName;
				eb.myCmd.ExcelCmd(inESI);
				ed = myEDList.First();
				if (ed.GetListOfRowsWithYesInRunColumn().Count == 0)
				{
					return;
				}
			}

			string calcProperty = nameParts[0];
			string calcVariableName = nameParts[1];
			string calcType = nameParts[2];
			string calcName = nameParts[3];

			List<string> calcNameList = new List<string>() { calcProperty, calcVariableName, calcType, calcName };
			string lrs_order = LRS("XLHeader_Order");
			string lrs_level = LRS("XLHeader_Level");
			string lrs_coType = LRS("XLHeader_CostObjectType");
			string lrs_coname = LRS("XLHeader_COName");

			var EDList = eb.myTP.GetCalculatorInputData(TPFileName, calcNameList);
			var EDListOut = eb.myTP.GetCalculatorOutputData(TPFileName, calcNameList);

			List<int> niCols = new List<int>();
			int offset = 0;
			// Drops this calculator's old column mappings so that a refill does not add them
			// twice.
			if (calcInputGridMap != null && calcInputGridMap.Count > 0)
			{
				calcInputGridMap.RemoveAll(item => item.Item1 == calcName);
			}
			else
			{
				calcInputGridMap = new List<Tuple<string, string, int, int>>();
			}
			if (EDList.Count() == 0)
			{
				LogMsg("FillIndividualCalculstorSheet - no data returned for temporals - stop processing");
				LogMsg("FillIndividualCalculstorSheet - complete");
				return;
			}
			// For each input column from 5 on, a Value mapping (sheet column, source column) is
			// added, and if the units grid has any non-empty cell below row 3 a Units mapping is
			// added one column to the right. Example: if columns 5 and 6 both have units, the
			// mappings are Value 5, Units 6, Value 7 and Units 8.
			for (int bCol = 5; bCol < EDList.Last().ColCnt; bCol++)
			{
				for (int bRow = 3; bRow < EDList.Last().RowCnt; bRow++)
				{
					if (bRow == 3)
					{
						calcInputGridMap.Add(new Tuple<string, string, int, int>(calcName, "Value", (bCol + offset), bCol));
					}
					if (EDList.Last().Data[bRow, bCol] != null && EDList.Last().Data[bRow, bCol].ToString() != "")
					{
						niCols.Add(bCol);
						offset++;
						calcInputGridMap.Add(new Tuple<string, string, int, int>(calcName, "Units", (bCol + offset), bCol));
						break;
					}
				}
			}
			// Adds each output header's unit, taken from the first non-empty cell in its column of
			// the last output grid, to row 1, for example "Cost (USD)".
			for (int lCol = 4; lCol < EDListOut.Last().ColCnt; lCol++)
			{
				for (int lRow = 3; lRow < EDListOut.Last().RowCnt; lRow++)
				{
					if (EDListOut.Last().Data[lRow, lCol] != null && EDListOut.Last().Data[lRow, lCol].ToString() != "")
					{
						EDListOut.First().SetCell(1, lCol, EDListOut.First().Data[1, lCol].ToString() + " (" + EDListOut.Last().Data[lRow, lCol].ToString() + ")");
						break;
					}
				}
			}
			offset = 0;
			// Shifts each units column to its final position as original + i + 1, so 5 and 6
			// become 6 and 8. These match the Units positions recorded above, and each insertion
			// already counts the ones before it.
			for (int i = 0; i < niCols.Count; i++)
			{
				niCols[i] = niCols[i] + offset + 1;
				EDList.First().AddColumn(niCols[i]);
				EDList.Last().AddColumn(niCols[i] - 1);
				offset++;
			}
			EDList.First().CopyColumns(EDList.Last(), niCols);

			// Labels each copied units column with its value column's header followed by " Units".
			foreach (int ii in niCols)
			{
				string tempHeader = EDList.First().Data[1, ii].ToString();
				EDList.First().SetCell(1, ii, tempHeader + " Units");
			}

			// Adds a column at index 4 for Run and, when there are more than five columns, removes
			// the one that now sits at 5. Then columns 0 and 1 are swapped and the fixed header
			// labels are set.
			EDList.First().AddColumn(4);

			if (EDList.First().ColCnt > 5) { EDList.First().RemoveColumns(new List<int> { 5 }); }

			EDList.First().FlipTwoColumns(0, 1);
			EDList.First().SetCell(1, 0, lrs_order);
			EDList.First().SetCell(1, 1, lrs_level);
			EDList.First().SetCell(1, 2, lrs_coname);
			EDList.First().SetCell(1, 3, lrs_coType);
			EDList.First().SetCell(1, 4, "Run");
			EDList.First().SetCell(0, 0, "Calculator");
			EDList.First().SetCell(0, 1, calcId);

			// Marks each output column in row 0 with "Output" and removes the four leading
			// identity columns, which the input grid already has, before appending the rest.
			if (EDListOut.Count() > 0)
			{
				for (int rc = 0; rc < EDListOut.First().ColCnt; rc++)
				{
					EDListOut.First().SetCell(0, rc, "Output");
				}
				EDListOut.First().RemoveColumns(new List<int>() { 0, 1, 2, 3 });
				EDList.First().AppendEData(EDListOut.First());
			}

			UpdateCalculatorSelectionList(EDList[1], calcId);

			// On each data row with a CO name in column 2, Run is set to "No" when any value
			// column from 5 on is filled. Rows with no values keep their Run cell.
			for (int itemp = 2; itemp < EDList.First().RowCnt; itemp++)
			{
				if (EDList.First().Data[itemp, 2] != null)
				{
					for (int jj = 5; jj < EDList.First().ColCnt; jj++)
					{

						if (EDList.First().Data[itemp, jj] != null)
						{
							EDList.First().SetCell(itemp, 4, "No");
							break;
						}
					}
				}
			}

			// Uses the sheet read captured earlier, so rows marked No on the sheet are restored
			// instead of being refilled.
			if (fillOnlyYesRows)
			{
				EDList.First().ReplaceRowsWithNoInRunColumn(ed);
			}

			EDList.First().AddNecessaryApostrophes();
			esiSet = false;
			ExcelSheetInfo fillESI = new ExcelSheetInfo(myPrefs);
			fillESI.SheetId = "Calculator";
			fillESI.Command = "ExcelCmd_FillCalculatorSheetWithData";
			fillESI.CmdData = calcId;
			fillESI.EData = EDList.First();
			eb.myCmd.ExcelCmd(fillESI);
		}

		/// <summary>
		/// Fills a type-two calculator. Cells holding arrays such as ["a","b"] are spread over
		/// extra rows under their row, and selection lists are recorded in calcSelections.
		/// </summary>
		private void FillIndividualCalculatorSheetDetailed(string calcId)
		{
			LogMsg("FillIndividualCalculatorSheetDetailed- start for: " + calcId);


			string tempName = calcId.Replace(".", "~!~");
			string[] nameParts = Regex.Split(tempName, "~!~");
			if (nameParts.Length != 4)
			{
				LogMsg("FillIndividualCalculatorSheetDetailed- CalcName improperly formatted cannot continue");
				throw new Exception(calcId + " has an invalid format cannot process calculators");
			}

			string calcProperty = nameParts[0];
			string calcVariableName = nameParts[1];
			string calcType = nameParts[2];
			string calcName = nameParts[3];

			List<string> calcNameList = new List<string>() { calcProperty, calcVariableName, calcType, calcName };
			string lrs_order = LRS("XLHeader_Order");
			string lrs_level = LRS("XLHeader_Level");
			string lrs_coType = LRS("XLHeader_CostObjectType");
			string lrs_coname = LRS("XLHeader_COName");

			var EDList = eb.myTP.GetCalculatorInputData(TPFileName, calcNameList);
			var EDListOut = eb.myTP.GetCalculatorOutputData(TPFileName, calcNameList);

			if (EDList.Count() == 0)
			{
				LogMsg("FillIndividualCalculatorSheetDetailed- no data returned for temporals - stop processing");
				LogMsg("FillIndividualCalculatorSheetDetailed- complete");
				return;
			}

			EDList.First().AddColumn(4);

			// The detail calculator named by Calc_Detail_Detail keeps column 5. All others lose
			// it, as in the simple path.
			if (EDList.First().ColCnt > 5 && calcName != LRS("Calc_Detail_Detail")) {
				EDList.First().RemoveColumns(new List<int> { 5 });
			}

			EDList.First().FlipTwoColumns(0, 1);
			EDList.First().SetCell(1, 0, lrs_order);
			EDList.First().SetCell(1, 1, lrs_level);
			EDList.First().SetCell(1, 2, lrs_coname);
			EDList.First().SetCell(1, 3, lrs_coType);
			EDList.First().SetCell(1, 4, "Run");
			EDList.First().SetCell(0, 0, "Calculator");
			EDList.First().SetCell(0, 1, calcId);
			if (EDListOut.Count() > 0)
			{
				for (int rc = 0; rc < EDListOut.First().ColCnt; rc++)
				{
					EDListOut.First().SetCell(0, rc, "Output");
				}
				EDListOut.First().RemoveColumns(new List<int>() { 0, 1, 2, 3 });
				EDList.First().AppendEData(EDListOut.First());
			}

			UpdateCalculatorSelectionListGuidToString(EDList[1], calcId);
			FillCalculatorInputList();
			// Records each selection list of this calculator's inputs only once per (calcId, input
			// name, list id).
			foreach (var input in calcInputList.Where(z => z.CheckCalcId(calcId)).ToList())
			{
				if (!calcSelections.Any(z => z.Item1 == calcId && z.Item2 == input.Name && z.Item3 == input.SelectionListId))
				{
					calcSelections.Add(new Tuple<string, string, Guid>(calcId, input.Name, input.SelectionListId));
				}
			}

			SortedList<int, List<int>> arrayCols = new SortedList<int, List<int>>();
			int newRows = 0;
			var arrayData = EDList.First().Data;
			// First pass: each row needs 1 + the largest element count among its "[" cells.
			// Example: ["a","b","c"] splits on "," into 3 pieces, so the row takes 4 rows.
			for (int rowIndex = 0; rowIndex < EDList.First().RowCnt; rowIndex++)
			{
				int parseRowCnt = 1;
				List<int> arrayColInds = new List<int>();
				for (int colIndex = 0; colIndex < EDList.First().ColCnt; colIndex++)
				{
					if (arrayData[rowIndex, colIndex] != null && !string.IsNullOrEmpty(arrayData[rowIndex, colIndex].ToString()))
					{

						string currentValue = arrayData[rowIndex, colIndex].ToString();
						if (currentValue.Contains("["))
						{
							arrayColInds.Add(colIndex);

							string[] eleCnt = currentValue.Split(new string[] { "\",\"" }, StringSplitOptions.RemoveEmptyEntries);
							if (eleCnt.Length + 1 > parseRowCnt)
							{
								parseRowCnt = eleCnt.Length + 1;
							}
						}
					}
				}
				if (arrayColInds.Count() > 0)
				{
					arrayCols.Add(rowIndex, arrayColInds);
				}
				newRows += parseRowCnt;
			}

			ExcelData newCalData = new ExcelData();
			newCalData.SetDataSize(newRows, EDList.First().ColCnt);

			var nCD = newCalData.Data;
			int currentRowIndex = 0;
			// Second pass: plain rows are copied whole. For an array row, only its non-array cells
			// are copied, and element j of each array is placed j+1 rows below, so the first row's
			// array cells stay empty.
			for (int i = 0; i < EDList.First().RowCnt; i++)
			{
				if (!arrayCols.Keys.Contains(i))
				{
					for (int j = 0; j < EDList.First().ColCnt; j++)
					{
						nCD[currentRowIndex, j] = arrayData[i, j];
					}
					currentRowIndex++;
				}
				else
				{
					var cols = arrayCols[i];
					for (int j = 0; j < EDList.First().ColCnt; j++)
					{
						if (!cols.Contains(j))
						{
							nCD[currentRowIndex, j] = arrayData[i, j];
						}
					}

					var parsedValues = new string[1];
					int maxVals = 0;
					int maxVarCount = 0;
					foreach (var col in cols)
					{
						if (!String.IsNullOrEmpty(arrayData[i, col]?.ToString()))
						{
							parsedValues = ParseTypeTwoCalcArray(arrayData[i, col].ToString());
							maxVals = parsedValues.Length;
							for (int j = 0; j < parsedValues.Length; j++)
							{

								var lineNumber = currentRowIndex + j + 1;
								// Guards against a parse that yields more elements than the first
								// pass counted.
								if (lineNumber < nCD.GetLength(0))
								{
									nCD[lineNumber, col] = parsedValues[j];
								}
							}
							if (maxVals > maxVarCount)
							{
								maxVarCount = maxVals;
							}
						}
					}
					// Moves past the row and its longest array. A row whose array cells all turn
					// out empty advances by one.
					currentRowIndex = currentRowIndex + maxVarCount + 1;
				}
			}
			// Same Run = "No" rule as in the simple path. Spread rows hold only array cells, so
			// their column 2 is empty unless an array sat there, and they are skipped.
			for (int i = 2; i < newCalData.RowCnt; i++)
			{
				if (newCalData.Data[i, 2] != null)
				{

					for (int j = 5; j < newCalData.ColCnt; j++)
					{
						if (newCalData.Data[i, j] != null)
						{
							newCalData.SetCell(i, 4, "No");
							break;
						}
					}
				}
			}

			esiSet = false;
			ExcelSheetInfo fillESI = new ExcelSheetInfo(myPrefs);
			fillESI.SheetId = "Calculator";
			fillESI.Command = "ExcelCmd_FillCalculatorSheetWithData";
			fillESI.CmdData = calcId;
			fillESI.EData = newCalData;
			eb.myCmd.ExcelCmd(fillESI);
		}

		/// <summary>
		/// Strips the [" and "] markers and splits on ",". ["x","y"] gives x and y, empty pieces
		/// are dropped, and a value without the markers comes back as a single element.
		/// </summary>
		private string[] ParseTypeTwoCalcArray(string arrayString)
		{
			arrayString = arrayString.Replace("[\"", "");
			arrayString = arrayString.Replace("\"]", "");
			return arrayString.Split(new string[] { "\",\"" }, StringSplitOptions.RemoveEmptyEntries);
		}

		/// <summary>
		/// Rebuilds selectionCells with every non-empty cell that parses as a Guid and has a
		/// non-empty header in headerRow. Each entry holds the row, the column, the Guid and the
		/// header text.
		/// </summary>
		private void UpdateSelectionListGuidToString(ExcelData data, int headerRow)
		{
			FillSelectionFilterList();
			selectionCells = new List<Tuple<int, int, Guid, string>>();
			var arrayData = data.Data;
			for (int rowIndex = 0; rowIndex < data.RowCnt; rowIndex++)
			{
				for (int colIndex = 0; colIndex < data.ColCnt; colIndex++)
				{
					if (arrayData[rowIndex, colIndex] != null && !string.IsNullOrEmpty(arrayData[rowIndex, colIndex].ToString())
						&& arrayData[headerRow, colIndex] != null && !string.IsNullOrEmpty(arrayData[headerRow, colIndex].ToString()))
					{
						Guid targetGuid = Guid.Empty;
						if (Guid.TryParse(arrayData[rowIndex, colIndex].ToString(), out targetGuid))
						{
							selectionCells.Add(new Tuple<int, int, Guid, string>(rowIndex, colIndex, targetGuid, arrayData[headerRow, colIndex].ToString()));
						}
					}
				}
			}
		}

	}
}

/*
 * Converts selection-list cells in Excel sheet data between GUIDs and display names, validates
 * calculator sheets against their selection lists, and pushes calculator inputs and units to TP
 * through eb.myTP. Sheet data is requested with eb.myCmd.ExcelCmd; after that call the code checks
 * esiSet and reads myEDList, and it clears esiSet before each request so a failed request is
 * caught. PushSingleCalcToTP reads a calculator's data from TP and runs
 * UpdateCalculatorSelectionListGuidToString, which records (calcId, header, list id) mappings in
 * calcSelections. ValidateStdCalculatorSheet and UpdateCalculatorSelectionListStringToGuid later
 * read those mappings. In each sheet, row 0 marks columns such as Output and row 1 holds headers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using TruePlanningXLDAL;
using TruePlanningXLDomain;

namespace TruePlanningXLBrain
{
	public partial class Brain : IBrain
	{
		/// <summary>
		/// Replaces, in place, every cell holding a GUID that matches a selection item's
		/// DISelectionId with that item's DispName. Only cells whose column has a non-empty header
		/// at headerRow are examined, and the header row itself is scanned too. Values that are not
		/// GUIDs, or GUIDs with no matching filter, are left unchanged.
		/// </summary>
		private void SelectionListGuidToString(ExcelData data, int headerRow)
		{
			FillSelectionFilterList();

			var arr = data.Data;

			for (int r = 0; r < data.RowCnt; r++)
			{
				for (int c = 0; c < data.ColCnt; c++)
				{
					if (arr[r, c] != null && !string.IsNullOrEmpty(arr[r, c].ToString()) &&
					   arr[headerRow, c] != null && !string.IsNullOrEmpty(arr[headerRow, c].ToString()))
					{
						Guid tG = Guid.Empty; 
						if (Guid.TryParse(arr[r, c].ToString(), out tG))
						{
							// When several filters share the GUID, the first one's display name
							// wins.
							var tF = selectionFilterList.Where(z => z.DISelectionId == tG);
							if (tF.Any())
							{
								arr[r, c] = tF.First().DispName;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Reverse of SelectionListGuidToString for item sheets: a display name becomes its
		/// selection GUID. The selection list is found through selectionCells, matched on row index
		/// (Item1) and header text (Item4), and Item3 supplies the list id. Cells with no
		/// selectionCells entry, or whose text matches no item of that list, are left as they are.
		/// </summary>
		private void UpdateSelectionListStringToGuid(ExcelData data)
		{
			FillSelectionFilterList();

			var arr = data.Data;
			const int headerRow = 1;

			for (int r = 0; r < data.RowCnt; r++)
			{
				for (int c = 0; c < data.ColCnt; c++)
				{
					if (arr[r, c] != null && !string.IsNullOrEmpty(arr[r, c].ToString()) &&
					   arr[headerRow, c] != null && !string.IsNullOrEmpty(arr[headerRow, c].ToString()))
					{
						string header = arr[headerRow, c].ToString();

						var myselList = selectionCells.Where(z => z.Item1 == r && z.Item4 == header);
						if(myselList.Any ())
						{
							var tG = myselList.First().Item3;
							var val = arr[r, c].ToString();
							// if this header is indeed a selection, insert our Guid
							var tF = selectionFilterList.Where(z => z.SelectionListId == tG && z.DispName == val);
							if(tF.Any())
							{
                                // A name that matches an entry of another type is cleared to null,
                                // so it is not written back as text.
                                if (tF.First().ItemType == SelectionFilter.SelectionType.Item)
								{
									// insert guid
									arr[r, c] = tF.First().DISelectionId;
								}
								else
								{
									// set the cell value to empty
									arr[r, c] = null;
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Same GUID-to-name replacement as SelectionListGuidToString with the header fixed at row
		/// 1. It also records which selection list each header of calculator calcId uses, so names
		/// can later be mapped back and validated.
		/// </summary>
		private void UpdateCalculatorSelectionListGuidToString(ExcelData data, string calcId)
		{
			FillSelectionFilterList();
			if(calcSelections == null)
			{
				calcSelections = new List<Tuple<string, string, Guid>>();
			}

			var arr = data.Data;
			const int headerRow = 1;

			for (int r = 0; r < data.RowCnt; r++)
			{
				for (int c = 0; c < data.ColCnt; c++)
				{
					if (arr[r, c] != null && !string.IsNullOrEmpty(arr[r, c].ToString()) &&
					   arr[headerRow, c] != null && !string.IsNullOrEmpty(arr[headerRow, c].ToString()))
					{
						Guid tG = Guid.Empty;
						if (Guid.TryParse(arr[r, c].ToString(), out tG))
						{
							var tF = selectionFilterList.Where(z => z.DISelectionId == tG);
							if (tF.Any())
							{
								// this is a selection list GUID, we found the Filter, replace the guid
								// by the display name.
								arr[r, c] = tF.First().DispName;

								// determine if we have a calc to List Id mapping
								if (!calcSelections.Where(z => z.Item1 == calcId &&
															z.Item2 == arr[headerRow, c].ToString() &&
															z.Item3 == tF.First().SelectionListId).Any())

								{
									calcSelections.Add(new Tuple<string, string, Guid>(calcId, 
																						arr[headerRow, c].ToString(),
																						tF.First().SelectionListId));
								}
							}

						}
					}
				}
			}
		}

		/// <summary>
		/// Records a (calcId, header, GUID) entry for every cell in a headed column that parses as
		/// a GUID. The cell's own GUID is stored as given, with no selection filter lookup and no
		/// change to the data.
		/// </summary>
		private void UpdateCalculatorSelectionList(ExcelData data, string calcId)
		{
			FillSelectionFilterList();
			if (calcSelections == null)
			{
				calcSelections = new List<Tuple<string, string, Guid>>();
			}

			var arr = data.Data;
			const int headerRow = 1;

			for (int r = 0; r < data.RowCnt; r++)
			{
				for (int c = 0; c < data.ColCnt; c++)
				{
					if (arr[r, c] != null && !string.IsNullOrEmpty(arr[r, c].ToString()) &&
					   arr[headerRow, c] != null && !string.IsNullOrEmpty(arr[headerRow, c].ToString()))
					{
						Guid tG = Guid.Empty;
						if (Guid.TryParse(arr[r, c].ToString(), out tG))
						{
							{
								{
									// determine if we have a calc to List Id mapping
									if (!calcSelections.Where(z => z.Item1 == calcId &&
																z.Item2 == arr[headerRow, c].ToString() &&
																z.Item3 == tG).Any())
									{
										calcSelections.Add(new Tuple<string, string, Guid>(calcId, 
																							arr[headerRow, c].ToString(),
																							tG));
									}
								}

							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Rebuilds calculatorsTypeTwoList from scratch with the definition strings that split on
		/// "~!~" into exactly five parts, the fifth being "2". Each whole string is kept so
		/// CalculatorIsTypeTwo can match it directly.
		/// </summary>
		private void UpdateTypeTwoCalculatorList()
		{
			calculatorsTypeTwoList = new List<string>();
			var calcNames = GetCalculatorDefinitionData(true);

			foreach (var calcName in calcNames)
			{
				var tmpCalcNames = Regex.Split(calcName, "~!~");
				if (tmpCalcNames.Length == 5 && tmpCalcNames[4] == "2")
				{
					calculatorsTypeTwoList.Add(calcName);
				}
			}
		}

		/// <summary>
		/// The key must be the four name parts already joined with "~!~". For example,
		/// "F~!~C~!~I~!~K" becomes "F~!~C~!~I~!~K~!~2", which must equal a stored definition string
		/// exactly.
		/// </summary>
		private bool CalculatorIsTypeTwo(string key)
		{
			var spliter = key + "~!~2";
			return calculatorsTypeTwoList.Contains(spliter);
		}

		/// <summary>
		/// Reverse of UpdateCalculatorSelectionListGuidToString. It uses calcSelections, keyed by
		/// calcId and header, to find the list id and turn display names back into selection GUIDs.
		/// It needs calcSelections to be non-null and already filled for this calculator.
		/// </summary>
		private void UpdateCalculatorSelectionListStringToGuid(ExcelData data, string calcId)
		{
			FillSelectionFilterList();

			var arr = data.Data;
			const int headerRow = 1;

			for (int r = 0; r < data.RowCnt; r++)
			{
				for (int c = 0; c < data.ColCnt; c++)
				{
					if (arr[r, c] != null && !string.IsNullOrEmpty(arr[r, c].ToString()) &&
					   arr[headerRow, c] != null && !string.IsNullOrEmpty(arr[headerRow, c].ToString()))
					{
						string header = arr[headerRow, c].ToString();

						var myselList = calcSelections.Where(z => z.Item1 == calcId && z.Item2 == header);
						if (myselList.Any())
						{
							var tG = myselList.First().Item3;
							var val = arr[r, c].ToString();
							// if this header is indeed a selection, insert our Guid
							var tF = selectionFilterList.Where(z => z.SelectionListId == tG && z.DispName == val);
							if (tF.Any())
							{
								// Only CalcInput entries are valid for calculators, so a name
								// resolving to any other entry type is cleared to null.
								if (tF.First().ItemType == SelectionFilter.SelectionType.CalcInput)
								{
									// insert guid
									arr[r, c] = tF.First().DISelectionId;
								}
								else
								{
									// wrong type set to null
									arr[r, c] = null;
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Finds every loaded sheet whose SheetId is "Calculator" and reads its calculator id from
		/// cell (0,1). It returns two parallel lists: ids in Item1 and sheet names in Item2, in the
		/// same order. Sheets whose id cell is null are skipped in both lists, so the indexes stay
		/// aligned.
		/// </summary>
		private Tuple<List<string>, List<string>> GetCalculatorExcelSheets()
		{
			List<string> cNames = new List<string>();
			List<string> cSheets = new List<string>();

			esiSet = false;
			ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
			esi.Command = "ExcelCmd_GetHeadersFromCalculatorSheetsWithId";
			eb.myCmd.ExcelCmd(esi);
			if(!esiSet)
			{
				throw new Exception("Unable to obtain Calculator sheet headers");
			}

			foreach(var data in myEDList)
			{
				if(data.SheetId == "Calculator")
				{
					var val = data.GetCell(0, 1);
					if (val != null)
					{
						cNames.Add(val.ToString());
						cSheets.Add(data.SheetName);
					}
				}
			}

			return new Tuple<List<string>, List<string>>(cNames, cSheets);
		}

		/// <summary>
		/// Chooses the validator by calculator type: type "2" entries in calcInputList go to the
		/// detailed validator, and anything else goes to the standard selection-list check.
		/// </summary>
		private List<List<string>> ValidateCalculatorSheet(string sheetName, string calcId)
		{
			FillCalculatorInputList();
			FillDataUnitConversionList();

			List<List<string>> retList = null;

			if (calcInputList.Any(z => z.CheckCalcId(calcId) && z.CalculatorType == "2"))
			{
				retList = ValidateDetailedCalculatorData(sheetName);
			}
			else
			{
				retList = ValidateStdCalculatorSheet(sheetName, calcId);
			}

			return retList;
		}

		/// <summary>
		/// Checks each selection-list cell of a standard calculator sheet against the display names
		/// allowed for its list. Each error is a four-item list: reported row, header, bad value
		/// and calcId.
		/// </summary>
		private List<List<string>> ValidateStdCalculatorSheet(string sheetName, string calcId)
		{
            List<List<string>> retList = new List<List<string>>();

			FillSelectionFilterList();
			// Cleared so a stale list from an earlier request cannot pass the null check below.
			myEDList = null;

			esiSet = false;
			ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
			esi.Command = "ExcelCmd_GetDataFromSheetBySheetName";
			esi.SheetName = sheetName;
			eb.myCmd.ExcelCmd(esi);
			if (!esiSet || myEDList == null)
			{
				throw new Exception("Sheet: " + sheetName + " not found, cannot validate Calculator sheet");
			}

			var data = myEDList.First();
			var arr = data.Data;
			var rcnt = data.RowCnt;
			var ccnt = data.ColCnt;
			const int hRow = 1;
			const int aRow = 0;

			// Maps each column index to (list id, header) for columns that have a header, are not
			// marked OUTPUT in row 0 (any case), and have a calcSelections entry for this
			// calculator.
			SortedList<int, Tuple<Guid, string>> retPositions = new SortedList<int, Tuple<Guid, string>>();

			for (int c = 0; c < ccnt; c++)
			{
				if (arr[hRow, c] != null && !string.IsNullOrEmpty(arr[hRow, c].ToString()))
				{
					if (!(arr[aRow, c] != null && !string.IsNullOrEmpty(arr[aRow, c].ToString()) &&
						arr[aRow, c].ToString().ToUpper() == "OUTPUT"))
					{
						IEnumerable<Tuple<string, string, Guid>> guidhl = null;

						// prefer the new calcSelections
						if (calcSelections != null )
						{
							guidhl = calcSelections.Where(z => z.Item1 == calcId && z.Item2 == arr[hRow, c].ToString());
						}

						if (guidhl != null && guidhl.Any())
						{
							retPositions.Add(c, new Tuple<Guid, string>(guidhl.First().Item3, arr[hRow, c].ToString()));

						}

                    }
				}
			}

			for (int c = 0; c < ccnt; c++)
			{
				if(retPositions.ContainsKey(c))
				{
					// The following code validates that each row has valid values linked to the
					//proper CO Selection
					for (int r = 2; r < rcnt; r++)  // start at row 2 since we don't need to examine row 0(A or U) or row 1 (Header)
													// we will continue to other rows even if they are empty
					{
						if (arr[r, c] != null && !string.IsNullOrEmpty(arr[r, c].ToString()))
						{
                            // retPositions only holds columns that passed the first loop, so this
                            // lookup cannot miss.
                            Guid guidVal = retPositions[c].Item1;
                            string selInput = retPositions[c].Item2;

							var tstr = arr[r, c].ToString();
							// selectionFilterList
							var hl2 = selectionFilterList.Where(z => z.DispName == tstr &&
															   z.SelectionListId == guidVal) ;
							if (!hl2.Any())
							{
                                var list = new List<string>();
                                retList.Add(list);
                                // The reported row is the data index minus one, so the first data
                                // row (index 2) is reported as "1".
                                list.Add((r-1).ToString());
                                list.Add(selInput);
                                list.Add(tstr);
                                list.Add(calcId);
							}
						}
					}
				}
			}

			return retList; ;
		}

		/// <summary>
		/// Validates all calculator sheets and builds one message grouping the errors by calculator
		/// id. An empty string means no errors. Adding a second error set under the same id would
		/// throw, because SortedList.Add rejects duplicate keys.
		/// </summary>
		private string ValidateCalculatorSheets()
		{
			Tuple<List<string>, List<string>> calcTuple = GetCalculatorExcelSheets();

            SortedList<string, List<List<string>>> sheetErrors =
                new SortedList<string, List<List<string>>>();

			var sheets = calcTuple.Item2;
			var calcIds = calcTuple.Item1;
			for (int x = 0; x < sheets.Count();x++)
			{
				var val = ValidateCalculatorSheet(sheets[x], calcIds[x]);
				if(val.Count() > 0)
				{
					sheetErrors.Add(calcIds[x], val);
				}
			}

            // generate a string value from the sheetErrors.
            StringBuilder sb = new StringBuilder();
            foreach(var err in sheetErrors)
            {
                sb.Append("Calculator " + err.Key + " has invalid entries at: \n");
                foreach (var values in err.Value)
                {
                    // Standard-validation errors carry row, input and value and get formatted. A
                    // one-item list is appended as it stands.
                    if (values.Count() > 1)
                    {
                        sb.Append("row: " + values[0] + " Input: " + values[1] + 
                            " has an invalid value of: " + values[2] + "\n");
                    }
                    else
                    {
                        sb.Append(values.First());
                    }
                }
                sb.Append("\n");
            }

            return sb.ToString();
		}

		/// <summary>
		/// Pushes every calculator sheet in order and returns true once at least one push has
		/// finished. An exception stops the loop. When creating a project it is rethrown to the
		/// caller; otherwise it is reported through SendErrMsg and the current flag is returned.
		/// </summary>
		private bool PushCalculatorDataToTP( bool createProject)
		{
			bool bSomethingSet = false;

			try
			{
				Tuple<List<string>, List<string>> calcTuple = GetCalculatorExcelSheets();

				SortedList<string, List<List<string>>> sheetErrors =
					new SortedList<string, List<List<string>>>();

				var sheets = calcTuple.Item2;
				var calcIds = calcTuple.Item1;
				for (int x = 0; x < sheets.Count(); x++)
				{
					PushSingleCalcToTP(sheets[x], calcIds[x], createProject);
					bSomethingSet = true;
				}

			}
			catch (Exception ex)
			{
                if (createProject)
                {
                    throw ex;
                }
                SendErrMsg(ex.Message, ex.ToString());
            }

			return bSomethingSet;
		}

		/// <summary>
		/// Expects calcId in the form "Family.CO.Input.Calculator". Dots become "~!~" so the result
		/// matches the type-two definition keys. For example, "A.B.C.D" becomes "A~!~B~!~C~!~D",
		/// which splits into four parts.
		/// </summary>
		private void PushSingleCalcToTP(string sheetName, string calcId, bool createProject)
		{
			LogMsg("PushSingleCalcToTP- start for: " + calcId);
			string calcKey = calcId.Replace(".", "~!~");
			var calcNames = Regex.Split(calcKey, "~!~");
			if (calcNames.Length != 4)
			{
				LogMsg("PushSingleCalcToTP- CalcName improperly formatted cannot continue");
				throw (new Exception(calcId + " has an invalid format cannot process calculators"));
			}

			// The type-two list is loaded lazily, on the first push or whenever it is empty.
			if (calculatorsTypeTwoList == null || calculatorsTypeTwoList.Count() <= 0)
			{
				UpdateTypeTwoCalculatorList();
			}

			var calcData = eb.myTP.GetCalculatorInputData(TPFileName, new List<string>() { calcNames[0], calcNames[1], calcNames[2], calcNames[3] });

			// At this point we may have a Type Two calculator which requires a different export
			UpdateCalculatorSelectionListGuidToString(calcData.First(), calcId);

			if (CalculatorIsTypeTwo(calcKey))
			{
				PushSingleCalcToTPDetailed(sheetName, calcId);
			}
			else
			{
				PushSingleCalcToTPSimple(sheetName, calcId, createProject);
			}
		}

		/// <summary>
		/// Sends the edited cells of a standard calculator sheet to TP. Value cells go through
		/// UpdateSingleCalculator and unit cells through UpdateSingleCalculatorUnits. Both calls
		/// use the key "TPFileName;Family;CO;Input;Calculator".
		/// </summary>
		private void PushSingleCalcToTPSimple(string sheetName, string calcId, bool createProject)
		{
			FillSelectionFilterList();
			myEDList = null;

			esiSet = false;
			ExcelSheetInfo esi = new ExcelSheetInfo(myPrefs);
			esi.Command = "ExcelCmd_GetDataFromSheetBySheetName";
			esi.SheetName = sheetName;
			eb.myCmd.ExcelCmd(esi);
			if (!esiSet || myEDList == null)
			{
				throw new Exception("Sheet: " + sheetName + " not found, cannot validate Calculator sheet");
			}

			var sOrderCol = LRS("XLHeader_Order").ToString();
			var sLevelCol = LRS("XLHeader_Level").ToString();
			var sCOTypeCol = LRS("XLHeader_CostObjectType").ToString();
			var sCONameCol = LRS("XLHeader_COName").ToString();

			var calcNames = Regex.Split(calcId.Replace(".", "~!~"), "~!~");
			var calcName = calcNames[3];

			var data = myEDList.First();

			// The first four columns must be Order, Level, CO name and CO type in that exact
			// order, because later steps address them by fixed index.
			if (data.GetColNumForInput(sOrderCol) != 0 ||
				data.GetColNumForInput(sLevelCol) != 1 ||
				data.GetColNumForInput(sCONameCol) != 2 ||
				data.GetColNumForInput(sCOTypeCol) != 3)
			{
				throw (new Exception(LRS("Err_RequiredInputColumnsNotFound")));
			}

			// We need to add an extra column so we can set the Source.
			myEDList.First().AddColumn(5);
			object[,] arr = myEDList.First().Data;
			var ccnt = myEDList.First().ColCnt;
			const int aRow = 0;
			const int hRow = 1;

			// Columns always sent: Order, Level and the Source column added at index 5. Every
			// headed column with an empty row-0 marker that is not in doNotSetColumns is appended
			// after them.
			List<int> calcDataOrder = new List<int>
			{
				0,   // Order
				1,   // Level
				5   // Source
			};

			// ccnt was read after AddColumn, so the new Source column is included in this loop.
			for (int c = 0; c < ccnt; c++)
			{
				if (arr[hRow, c] != null && !string.IsNullOrEmpty(arr[hRow, c].ToString()) &&
					arr[aRow, c] == null && !doNotSetColumns.Contains(arr[hRow, c].ToString()))
				{
					calcDataOrder.Add(c);
				}
			}

			// Now we want to switch the order of the Order and Level columns
			data.FlipTwoColumns(0, 1);

			List<TPTuple> eData;
			List<TPTuple> calcInputs = new List<TPTuple>();
			List<TPTuple> calcOutUnits = new List<TPTuple>();

			if (!createProject)
			{
				// The ExcelDirtyManager knows the true position in the Excel sheet.  We need
				// the datapos, which is always one less than excel if there is a hidden column.
				var dCells = new List<Tuple<int, int>>();
				foreach (var dcell in excelDirtyManager.GetDirtyCalculatorCells())
				{
					if (dcell.Item1 == sheetName)
					{
						// Columns after 4 are shifted by one to skip the Source column added at
						// index 5. For example, dirty column 6 maps to data column 7, and column 4
						// stays 4.
						dCells.Add(new Tuple<int, int>(dcell.Item2, dcell.Item3 > 4 ? dcell.Item3 + 1 : dcell.Item3));
						
					}
				}
				eData = data.GetExcelDataAsTuplesPackedRunCalculators(dCells);
			}
			else
			{
				eData = data.GetExcelDataAsTuplesPackedRunCalculators(calcDataOrder);
			}
			// An empty result means nothing was changed, or nothing qualifies to send, so no calls
			// to TP are made.
			if (eData.Count == 0)
			{
				// yeah we should just return now since we have nothing to process
				return;
			}

			// Add support for displaying different units in excel.
			if (calcInputGridMap == null || 
				!calcInputGridMap.Where(item => item.Item1 == calcName).Any())
			{
				// There is no matching data.

				// figure out which columns are inputs and outputs now
				var outputs = new List<int>();
				// Without a grid map, unit columns are found from the headers. A header ending in
				// " Units" whose name is not a calculator input for this calculator counts as an
				// output-units column.
				var offset = 0;

				var tmpCalcNames = calcId.Split('.');
				if (tmpCalcNames.Count() != 4)
				{
					throw new Exception("Invalid calculator information in Excel sheet cell B1");
				}
				var catalogFamily = tmpCalcNames[0];
				var coName = tmpCalcNames[1];
				var coInputName = tmpCalcNames[2];
				var calculatorName = tmpCalcNames[3];

				for (int x = 0; x < myEDList.First().ColCnt; x++)
				{
					object Hdr = myEDList.First().Data[1, x];
					object Ctyp = myEDList.First().Data[0, x];
					if (Ctyp == null) { Ctyp = ""; }

					if (Ctyp.ToString() != "Output" && Hdr != null && Hdr.ToString().EndsWith(" Units"))
					{
						string calcInputName = Hdr.ToString();
						var ci = calcInputList.Where(x1 =>
									x1.FamilyName == catalogFamily &&
									x1.COName == coName &&
									x1.InputName == coInputName &&
									x1.CalculatorName == calculatorName &&
									x1.Name == calcInputName);

						// Exactly one or no matching input is accepted; several matches for the
						// same header stop the push.
						if (ci.Any() && ci.Count() > 1)
						{
							throw new Exception(string.Format("{0} Calculator Inputs Found.", ci.Count()));
						}

						if (!ci.Any())
						{
							outputs.Add(x);
						}
					}
				}

				// sort the outputs
				outputs.Sort();

				foreach (var x in eData)
				{
					// Each tuple is compared at Column+1, and offset counts the unit columns at or
					// before that position. With outputs {7,10}, a tuple at Column 9 goes to units
					// at column 7 (offset 2), and a tuple at Column 7 goes to inputs at column 6
					// (offset 1).
					offset = outputs.Where(m => m <= (x.Column + 1)).Count();

					if (outputs.Contains(x.Column + 1))
					{
						calcOutUnits.Add(new TPTuple { Row = x.Row, Column = (x.Column - offset), Value = x.Value });
					}
					else
					{
						calcInputs.Add(new TPTuple { Row = x.Row, Column = (x.Column - offset), Value = x.Value });
					}

				}

			}
			else
			{
				// With a grid map, each tuple's column is looked up for this calculator. "Value"
				// entries go to inputs and "Units" entries go to units, each moved to the mapped
				// column in Item4. Tuples with no entry are dropped.
				foreach (var x in eData)
				{
					IEnumerable<Tuple<string, string, int, int>> calcGridDat = null;

					calcGridDat = calcInputGridMap.Where(item => item.Item1 == calcName &&
																item.Item3 == x.Column);
					if (calcGridDat != null && calcGridDat.Any())
					{
						// we have a match.
						if (calcGridDat.First().Item2 == "Value")
						{
							calcInputs.Add(new TPTuple { Row = x.Row,
								Column = calcGridDat.First().Item4, Value = x.Value });
						}
						else
						if (calcGridDat.First().Item2 == "Units")
						{
							calcOutUnits.Add(new TPTuple { Row = x.Row,
								Column = calcGridDat.First().Item4, Value = x.Value });
						}
					}
				}
			}

			string calcKey = calcId.Replace('.', ';');
			StringBuilder cbuf = new StringBuilder();
			cbuf.Append(TPFileName);
			cbuf.Append(";");
			cbuf.Append(calcKey);

			string retVal;

			if (calcInputs.Count != 0)
			{
				// An empty reply is accepted. Any non-empty reply without "Success" is raised as
				// an exception, and the units update is then skipped.
				retVal = eb.myTP.UpdateSingleCalculator(calcInputs, cbuf.ToString());
				if (!string.IsNullOrEmpty(retVal) && !retVal.Contains("Success"))
				{
					throw new Exception(retVal);
				}
			}

			if (calcOutUnits.Count != 0)
			{
				retVal = eb.myTP.UpdateSingleCalculatorUnits(calcOutUnits, cbuf.ToString());
				if (!string.IsNullOrEmpty(retVal) && !retVal.Contains("Success"))
				{
					throw new Exception(retVal);
				}
			}
		}

	}

}

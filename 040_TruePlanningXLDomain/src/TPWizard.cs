/*
 * Reads Excel grid data into named wizards of inputs and writes wizard values back into another
 * grid. ParseTPWizard scans a header row for input names laid out in four-column blocks, then
 * builds one TPWizardInputs per filled cell of each named row. BuildUpdateGrid reads a vertical
 * layout in which a name in column 0 opens a group of input rows. It then copies matching values
 * and units into curTPData's header-aligned blocks and finally nulls empty-text cells. CO2S is the
 * shared bounds-checked cell-to-string reader.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace TruePlanningXLDomain
{
	public class TPWizard
	{
		public List<TPWizardInputs> myInputs;
		public string Name { get; set; }

		public TPWizard()
		{
			myInputs = new List<TPWizardInputs>();
		}

		/// <summary>
		/// The result is keyed by sheet row, so the SortedList keeps wizards in row order. A row
		/// gets an entry only if at least one header column holds a value.
		/// </summary>
		public static SortedList<int, TPWizard> ParseTPWizard(ExcelData inData)
		{
			SortedList<int, string>inclHeader = new SortedList<int, string>();
			int inc = 3;
			object[,] inVals = inData.Data;
			int headerRow = 1;
			// The scan starts at column 2. After a hit, col += 3 plus the loop's col++ moves four
			// columns: a header at 2 puts the next probe at 6, skipping that block's unit,
			// unit-list and selection cells. Without a hit, the scan steps by one.
			for (int col = 2; col < inData.ColCnt; col++)
			{
				if (inVals[headerRow, col] != null && !String.IsNullOrEmpty(inVals[headerRow, col].ToString()))
				{
					inclHeader.Add(col, inVals[headerRow, col].ToString());
					col += inc;
				}
			}

			SortedList<int, TPWizard>ret = new SortedList<int, TPWizard>();
			int wizDataCol = 1;
			for (int row = 2; row < inData.RowCnt; row++)
			{
				if (inVals[row, wizDataCol] != null && !String.IsNullOrEmpty(inVals[row, wizDataCol].ToString()))
				{
					String tpwName = inVals[row, wizDataCol].ToString();
					foreach (KeyValuePair<int, string> item in inclHeader)
					{
						int col = item.Key;
						if (inVals[row, col] != null && !String.IsNullOrEmpty(inVals[row, col].ToString()))
						{
							if (!ret.Keys.Contains(row))
							{
								TPWizard x = new TPWizard();
								x.Name = tpwName;
								ret.Add(row, x);
							}

							TPWizard tpw = ret[row];
							// Reads the block as value, unit, then semicolon-separated lists of
							// units and selections. CO2S returns empty past the array's edge.
							string val = CO2S(inVals, row, col);
							string un = CO2S(inVals, row, col + 1);
							String units = CO2S(inVals, row, col + 2);
							String selections = CO2S(inVals, row, col + 3);
							TPWizardInputs wizIn = new TPWizardInputs();
							wizIn.Name = item.Value;
							wizIn.Value = val;
							wizIn.Unit = un;
							wizIn.SetUnitList(units);
							wizIn.SetSelectionList(selections);
							tpw.myInputs.Add(wizIn);
						}
					}
				}
			}

			return ret;
		}

		/// <summary>
		/// Writes into the array read from curTPData.Data in place.
		/// </summary>
		public static void BuildUpdateGrid(ExcelData inExcel, ref ExcelData curTPData)
		{
			object[,] inVals = inExcel.Data;
			int wizDataCol = 0;
			SortedList<int, TPWizard> tpWizards = new SortedList<int, TPWizard>();
			for (int row = 2; row < inExcel.RowCnt; row++)
			{
				// Column 0 holds a wizard name. The row index is the key, so duplicate names stay
				// separate entries.
				var co = CO2S(inVals, row, wizDataCol);
				if (!String.IsNullOrEmpty(co))
				{
					TPWizard x = new TPWizard();
					x.Name = co;
					tpWizards.Add(row, x);
				}
			}

			foreach (KeyValuePair<int, TPWizard> tpWiz in tpWizards)
			{
				// Collects the rows below a name; stops at the next name row.
				int startRow = tpWiz.Key  + 1;
				for (int row = startRow; row < inExcel.RowCnt; row++)
				{
					if (!String.IsNullOrEmpty(CO2S(inVals, row, wizDataCol)))
					{
						break;
					}
                    string inIName = CO2S(inVals, row, wizDataCol + 1);
                    string inValue = CO2S(inVals, row, wizDataCol + 2);
					string unit = CO2S(inVals, row, wizDataCol + 3);
					// A row with an empty input name in column 1 is skipped, but it does not end
					// the group.
					if (!String.IsNullOrEmpty(inIName))
					{
						TPWizardInputs tpInput = new TPWizardInputs();
						tpInput.Name = inIName;
						tpInput.Value = inValue;
						tpInput.Unit = unit;
						tpWiz.Value.myInputs.Add(tpInput);
					}
				}
			}

			///
			/// Update the excel values
			/// 
			int tphName = 1;
			int headerRow = 1;
			// colTotal plus the loop's col++ moves four columns per header block, matching the
			// layout ParseTPWizard reads.
			int colTotal = 3;
			object[,] curData = curTPData.Data;
			for (int row = 2; row < curTPData.RowCnt; row++)
			{
				string coName = CO2S(curData, row, tphName);
				if (!String.IsNullOrEmpty(coName))
				{
					//   Ge the WizardInputs for this
					foreach (KeyValuePair<int, TPWizard> tpWiz in tpWizards)
					{
						// Every wizard with this name applies. With duplicate names, a later row's
						// values overwrite an earlier one's for the same input.
						if (tpWiz.Value.Name == coName)
						{
							for (int col = 2; col < curTPData.ColCnt; col++)
							{
								String inName = CO2S(curData, headerRow, col);
								// An empty header still advances a full block.
								if (String.IsNullOrEmpty(inName))
								{
									col += colTotal;
									continue;
								}

								// Only the first input with the header's name is used; its value
								// goes to the block's first column and its unit to the next.
								var q = from z in tpWiz.Value.myInputs where z.Name == inName select z;
								if (q.Any())
								{
									curData[row, col] = q.First().Value;
									curData[row, col + 1] = q.First().Unit;
								}
								col += colTotal;
							}
						}
					}
				}
			}

			// Final pass over every cell, including header rows and name columns, replacing
			// empty-string cells with null.
			for (int row = 0; row < curTPData.RowCnt; row++)
			{
				for (int col = 0; col < curTPData.ColCnt; col++)
				{
					if (curData[row, col] != null)
					{
						if (curData[row, col].ToString() == "")
						{
							curData[row, col] = null;
						}
						else if (String.IsNullOrEmpty(curData[row, col].ToString()))
						{
							curData[row, col] = null;
						}
					}
				}
			}
		}

		/// <summary>
		/// Returns empty for a row or column past the array's bounds, for a null cell and for empty
		/// text.
		/// </summary>
		private static String CO2S(object[,] v, int row, int col)
		{
			String ret = String.Empty;
			if (row >= v.GetLength(0))
			{
				return ret;
			}
			if (col >= v.GetLength(1))
			{
				return ret;
			}
			if (v[row, col] != null && !String.IsNullOrEmpty(v[row, col].ToString()))
			{
				ret = v[row, col].ToString();
			}
			return ret;
		}
	}
}

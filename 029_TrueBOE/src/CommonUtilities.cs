/*
 * Shared static helpers: string builders for item names and keys, DataTable reshaping and total
 * rows, month and progress arithmetic, and SpreadsheetGear sheet helpers. The two CER reference
 * methods write a DataTable onto a sheet with a bold header in row 0 and data from row 1. For each
 * distinct value of a column they build named-range formulas through AddItemToRangeDict, then
 * finish with FormatWorksheet. Since the header takes row 0, DataTable row i lands on sheet row i
 * + 1, and every range index relies on that offset.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;

using SpreadsheetGear;
using SpreadsheetGear.Data;

using TrueBOE.Model;


namespace TrueBOE
{
	public class CommonUtilities
	{
		public static String GetStartWithString(String id)
		{
			return id + ".";
		}


		// converts the literal equation form (modeled after the excel equation form) to the real equation form that includes the independent variable name
		public static string ConvertEquationForm(string literalEquation, string independentName, string dependentName)
		{
			// If any of the three strings is null or empty, the result is an empty string.
			if(string.IsNullOrEmpty(literalEquation) 
				|| string.IsNullOrEmpty(independentName) 
				|| string.IsNullOrEmpty(dependentName))
			{
				return string.Empty;
			}

			string strNewEquation = string.Empty;

			string[] equals = new string[] { "=" };
			// Only an equation that splits into exactly two non-empty parts yields a result. For
			// example, "y=" leaves one part, so an empty string is returned.
			var sides = literalEquation.Split(equals, StringSplitOptions.RemoveEmptyEntries);
			if (sides.Count() == 2)
			{
				var left = sides[0].Trim();
				var right = sides[1].Trim();
				if (right.Length > 0)
				{
					// For example, "y = 2*x + 1" with independent "Mass" and dependent "Cost"
					// gives "[Cost]=2*[Mass] + 1". Every lowercase x on the right side is
					// replaced, wherever it appears.
					strNewEquation = left.Replace("y", "[" + dependentName + "]") + "=" + right.Replace("x", "[" + independentName + "]");;
				}
				else
				{
					strNewEquation = string.Empty;
				}
				
			}

			return strNewEquation;
		}


		/// <summary>
		/// Keeps only the columns whose names are keys in columnMap and renames each one to its
		/// mapped value. It then places them in the order the dictionary enumerates its entries. A
		/// null table or map leaves everything unchanged.
		/// </summary>
		public static void AdjustColumns(DataTable dt, Dictionary<string, string> columnMap)
		{
			if(dt == null || columnMap == null)
			{
				return;
			}

			// Counts the target names that two or more keys share. It throws on any such name,
			// because the rename pass would otherwise give two columns the same name.
			int checkIfDupcolNames = (from x in columnMap
									  group x by x.Value into G
				                      where G.Count() > 1
				                      select G).Count();

			if(checkIfDupcolNames > 0)
			{
				throw new Exception("Duplicated column names found!");
			}

			// The names are copied with ToArray so that removing columns does not change the
			// collection being looped over.
			foreach (string colName in (from DataColumn x in dt.Columns select x.ColumnName).ToArray())
			{
				if (!columnMap.ContainsKey(colName))
				{
					dt.Columns.Remove(colName);
				}
			}

			foreach (DataColumn col in dt.Columns)
			{
				if(columnMap.ContainsKey(col.ColumnName))
				{
					col.ColumnName = columnMap[col.ColumnName];
				}
			}

			// The counter grows only for columns that are present, so ordinals stay contiguous
			// from 0. Map entries whose source column never existed are skipped.
			int i = 0;
			foreach (var eachElem in columnMap)
			{
				if (dt.Columns.Contains(eachElem.Value))
				{
					dt.Columns[eachElem.Value].SetOrdinal(i);
					i++;
				}
			}
		}


		public static void AddBottomTotalRow(DataTable dt, string columnTotal)
		{
			// An empty table gets no total row.
			if(dt.Rows.Count == 0)
			{
				return;
			}

			dt.Rows.Add(CreateBottomTotalRow(dt, columnTotal));
		}

		/// <summary>
		/// Builds the total row without adding it to the table. The label column gets
		/// NameDefinition.Total and the percentage and distribution-type columns stay empty. Each
		/// double column gets its DataTable.Compute sum, and columns of any other type stay empty.
		/// </summary>
		public static DataRow CreateBottomTotalRow(DataTable dt, string columnTotal)
		{
			DataRow newRow = dt.NewRow();

			foreach (DataColumn col in dt.Columns)
			{
				if (col.ColumnName == columnTotal)
				{
					newRow[columnTotal] = NameDefinition.Total;
				}
				else if (col.ColumnName == NameDefinition.PercentageAssigned || col.ColumnName == NameDefinition.DistributionType)
				{
					continue;
				}
				else
				{
					if (col.DataType == typeof(double))
					{
						double sum = Convert.ToDouble(dt.Compute("Sum([" + col.ColumnName + "])", string.Empty));
						newRow[col.ColumnName] = sum;
					}
				}
			}

			return newRow;
		}

		public static string GetItemFullName(string itemGroupName, string itemName)
		{
			return itemGroupName + ":" + itemName;
		}

		public static Tuple<string, string> SplitItemFullName(string itemFullName)
		{
			// Needs exactly one colon. "Group:Item" gives ("Group", "Item"), while "A:B:C" or "A"
			// throws.
			string[] names = itemFullName.Split(new Char[] { ':' });
			if(names.Length != 2)
			{
				throw new Exception("Invalid Item Name: " + itemFullName);
			}

			return new Tuple<string,string>(names[0], names[1]);
		}

		public static string GetYAxisItemName(string yAxisItemFullName)
		{
			// Accepts either a bare name or "group:name" and returns the part after the colon when
			// there is one. Two or more colons throw.
			string[] names = yAxisItemFullName.Split(new Char[] { ':' });
			if (names.Length == 1)
			{
				return names[0];
			}
			else if(names.Length == 2)
			{
				return names[1];
			}

			throw new Exception(NameDefinition.ErrorInvalidYAxisItem + yAxisItemFullName);
		}

		public class Worksheets
		{
			public static void ShowHideWorksheet(IWorksheets worksheets, string worksheetName, bool show)
			{
				// An unknown sheet name does nothing.
				IWorksheet ws = GetWorksheet(worksheets, worksheetName);

				if (ws != null)
				{
					if (show)
					{
						ws.Visible = SheetVisibility.Visible;
					}
					else
					{
						ws.Visible = SheetVisibility.Hidden;
					}
				}
			}

			/// <summary>
			/// Returns the first sheet whose name matches exactly under ordinal string equality. It
			/// returns null when nothing matches or when the collection is null.
			/// </summary>
			public static IWorksheet GetWorksheet(IWorksheets worksheets, string worksheetName)
			{
				if(worksheets == null)
				{
					return null;
				}

				IWorksheet ws = null;

				foreach (IWorksheet eachWs in worksheets)
				{
					if (eachWs.Name == worksheetName)
					{
						ws = eachWs;
						break;
					}
				}

				return ws;
			}
		}


		public static string GetNameKey(string nameCategory, string name)
		{
			// Only spaces are replaced. For example, category "Cat" and name "Pump A 2" give
			// "Cat_Pump_A_2".
			return nameCategory + "_" + name.Replace(" ", "_");
		}


		public static void SaveListToFile(string fileName, List<string> data)
		{
			// Passing false overwrites any existing file, and each list entry becomes one line.
			using (StreamWriter sw = new StreamWriter(fileName, false))
			{
				foreach (var row in data)
				{
					sw.WriteLine(row);
				}

				sw.Flush();
				sw.Close();
			}
		}

		public static int NumberOfMonths(DateTime startDate, DateTime endDate, bool includingStartDate)
		{
			// Counts month boundaries and ignores the day. For example, any day of March to any
			// day of May in the same year gives 2, or 3 when the start month is included.
			int months = (endDate.Year - startDate.Year) * 12 + endDate.Month - startDate.Month;
			if (includingStartDate)
			{
				return months + 1;
			}
			else
			{
				return months;
			}
		}

		public static int GetProgressBarValue(double curStep, double totalSteps)
		{
			// The step is clamped to the total, so the value never goes above 100. For example,
			// step 3 of 4 gives 75. Convert.ToInt32 rounds halves to even, so 1 of 8 (12.5) gives
			// 12.
			if (curStep > totalSteps)
			{
				curStep = totalSteps;
			}

			return Convert.ToInt32(curStep / totalSteps * 100);
		}

		public static string GetStepString(string stepName, int curStep, int totalSteps)
		{
			// The step is clamped here too. For example, ("Load", 5, 3) gives "Load ( Step 3 out
			// of 3 ):".
			if (curStep > totalSteps)
			{
				curStep = totalSteps;
			}

			return string.Format("{0} ( Step {1} out of {2} ):", stepName, curStep, totalSteps);
		}

		public class Worksheet
		{
			public static void LockTopRow(IWorksheet worksheet)
			{
				if (worksheet == null)
				{
					return;
				}

				// Resetting the scroll to the top-left makes the single frozen split land under
				// the first sheet row, with no column frozen.
				worksheet.WindowInfo.ScrollColumn = 0;
				worksheet.WindowInfo.SplitColumns = 0;
				worksheet.WindowInfo.ScrollRow = 0;
				worksheet.WindowInfo.SplitRows = 1;
				worksheet.WindowInfo.FreezePanes = true;
			}

			public static void SetRangeFormat(IWorksheet worksheet, int startRow, int startCol, int endRow, int endCol, string numberFormat)
			{
				if (worksheet == null)
				{
					return;
				}

				// The indexes are zero-based row and column bounds, both inclusive.
				IRange range = worksheet.Range[startRow, startCol, endRow, endCol];

				// number format
				range.NumberFormat = numberFormat;

				// h align
				range.HorizontalAlignment = HAlign.Right;
			}

			public static void FormatWorksheet(IWorksheet worksheet, bool wrapText, bool lockTopRow, bool autoFilter, bool columnAutoFit)
			{
				if (worksheet == null)
				{
					return;
				}

				// Every step acts on UsedRange, so only the area that already holds data is
				// wrapped, filtered and auto-fitted. The sheet must be filled before this is
				// called.
				worksheet.UsedRange.WrapText = wrapText;

				if(lockTopRow)
				{
					LockTopRow(worksheet);
				}

				if(autoFilter)
				{
					worksheet.UsedRange.AutoFilter();
				}

				if(columnAutoFit)
				{
					worksheet.UsedRange.Columns.AutoFit();
				}
			}

			/// <summary>
			/// Writes dt to the sheet. For each distinct value of distinctColName, it adds one
			/// ItemName-column range over the Inputs-group rows. The result has a single outer key,
			/// NameDefinition.Inputs, mapping name keys to formula strings. It returns null when
			/// any argument is missing.
			/// </summary>
			public static Dictionary<string, Dictionary<string, string>> AddCERInfoReference(IWorksheet worksheet, DataTable dt, string distinctColName)
			{
				if (worksheet == null 
					|| dt == null
					|| string.IsNullOrEmpty(distinctColName))
				{
					return null;
				}

				Dictionary<string, string> rangeDictInputs = new Dictionary<string, string>();

				// add header	
				IRange cells = worksheet.Cells;

				for (int i = 0; i < dt.Columns.Count; i++)
				{
					cells[0, i].Value = dt.Columns[i].ColumnName;	
					cells[0, i].Font.Bold = true;
				}

				// add rows
				for (int i = 0; i < dt.Rows.Count; i++)
				{
					for (int j = 0; j < dt.Columns.Count; j++)
					{
						cells[i + 1, j].Value = dt.Rows[i][j];
					}
				}

				// add named ranges
				int colIndexItemName = dt.Columns.IndexOf(NameDefinition.ItemName);
				int colIndexItemFullName = dt.Columns.IndexOf(NameDefinition.ItemFullName);

				// Passing true to ToTable returns one row per distinct value of the column.
				DataTable dtDistinctColValue = dt.DefaultView.ToTable(true, distinctColName);

				foreach (DataRow eachDistinct in dtDistinctColValue.Rows)
				{
					string distinctValue = eachDistinct[distinctColName].ToString();
					// Requires an ItemGroupName column, otherwise the indexer throws.
					var filteredRows = dt.AsEnumerable().Where(r => r[distinctColName].ToString() == distinctValue && r[NameDefinition.ItemGroupName].ToString() == NameDefinition.Inputs);

					if (filteredRows.Count() > 0)
					{
						var firstRow = filteredRows.First();
						// The range covers every sheet row from the first match to the last match.
						// It therefore holds only matching rows when those rows sit next to each
						// other in dt.
						int startRow = dt.Rows.IndexOf(firstRow) + 1;

						var lastRow = filteredRows.Last();
						int endRow = dt.Rows.IndexOf(lastRow) + 1;

						// Spaces become underscores in the key, so values such as "A B" and "A_B"
						// collide, and the second Add throws.
						string keyInput = GetNameKey(NameDefinition.Inputs, distinctValue);
						AddItemToRangeDict(rangeDictInputs, worksheet, startRow, colIndexItemName, endRow, colIndexItemName, keyInput);
					}
				}

				// autofilter
				FormatWorksheet(worksheet, false, true, true, true);

				Dictionary<string, Dictionary<string, string>> rangeDictCER = new Dictionary<string, Dictionary<string, string>>();
				rangeDictCER.Add(NameDefinition.Inputs, rangeDictInputs);

				return rangeDictCER;
			}

			/// <summary>
			/// Builds two range sets on the ItemFullName column. X excludes the Activities and
			/// Resources groups, and Y excludes the Inputs group. As a result, an Inputs row can
			/// appear in an X range but never in a Y range.
			/// </summary>
			public static Dictionary<string, Dictionary<string, string>> AddCERValidationReference(IWorksheet worksheet, DataTable dt, string distinctColName)
			{
				if (worksheet == null
					|| dt == null
					|| string.IsNullOrEmpty(distinctColName))
				{
					return null;
				}

				Dictionary<string, string> rangeDictX = new Dictionary<string, string>();
				Dictionary<string, string> rangeDictY = new Dictionary<string, string>();

				// add header	
				IRange cells = worksheet.Cells;

				for (int i = 0; i < dt.Columns.Count; i++)
				{
					cells[0, i].Value = dt.Columns[i].ColumnName;
					cells[0, i].Font.Bold = true;
				}

				// add rows
				for (int i = 0; i < dt.Rows.Count; i++)
				{
					for (int j = 0; j < dt.Columns.Count; j++)
					{
						cells[i + 1, j].Value = dt.Rows[i][j];
					}
				}

				// add named ranges
				int colIndexItemName = dt.Columns.IndexOf(NameDefinition.ItemName);
				int colIndexItemFullName = dt.Columns.IndexOf(NameDefinition.ItemFullName);			



				DataTable dtDistinctColValue = dt.DefaultView.ToTable(true, distinctColName);

				foreach (DataRow eachDistinct in dtDistinctColValue.Rows)
				{
					string distinctValue = eachDistinct[distinctColName].ToString();
					var filteredRowsX = dt.AsEnumerable().Where(r => r[distinctColName].ToString() == distinctValue 
						&& r[NameDefinition.ItemGroupName].ToString() != NameDefinition.Activities
						&& r[NameDefinition.ItemGroupName].ToString() != NameDefinition.Resources);

					var filteredRowsY = dt.AsEnumerable().Where(r => r[distinctColName].ToString() == distinctValue 
						&& r[NameDefinition.ItemGroupName].ToString() != NameDefinition.Inputs);

					if (filteredRowsX.Count() > 0)
					{
						var firstRow = filteredRowsX.First();
						int startRow = dt.Rows.IndexOf(firstRow) + 1;

						var lastRow = filteredRowsX.Last();
						int endRow = dt.Rows.IndexOf(lastRow) + 1;

						string keyX = GetNameKey(NameDefinition.XAxis, distinctValue);
						AddItemToRangeDict(rangeDictX, worksheet, startRow, colIndexItemFullName, endRow, colIndexItemFullName, keyX);
					}

					if (filteredRowsY.Count() > 0)
					{
						var firstRow = filteredRowsY.First();
						int startRow = dt.Rows.IndexOf(firstRow) + 1;

						var lastRow = filteredRowsY.Last();
						int endRow = dt.Rows.IndexOf(lastRow) + 1;

						string keyY = GetNameKey(NameDefinition.YAxis, distinctValue);
						AddItemToRangeDict(rangeDictY, worksheet, startRow, colIndexItemFullName, endRow, colIndexItemFullName, keyY);
					}
				}

				// autofilter
				FormatWorksheet(worksheet, false, true, true, true);

				Dictionary<string, Dictionary<string, string>> rangeDictCER = new Dictionary<string, Dictionary<string, string>>();
				rangeDictCER.Add(NameDefinition.XAxis, rangeDictX);
				rangeDictCER.Add(NameDefinition.YAxis, rangeDictY);

				return rangeDictCER;
			}

			public static void AddItemToRangeDict(Dictionary<string, string> dict, IWorksheet worksheet, int starRow, int startCol, int endRow, int endCol, string key)
			{
				// The row and column arguments are zero-based sheet indexes, as the CER methods
				// compute them.
				IRange range = worksheet.Cells[starRow, startCol, endRow, endCol];

				// The sheet name is quoted so that names containing spaces still form a valid
				// reference, such as "='My Sheet'!" followed by the range address.
				string refersToFixed = "='" + worksheet.Name + "'!" + range.Address;
				dict.Add(key, refersToFixed);
			}

			public static string GetColumnNameFromAddress(string address)
			{
				char[] charSeparators = new char[] { '$' };
				// Needs an address in "$B$12" form. Splitting on '$' gives ["B", "12"], and this
				// returns "B".
				return address.Split(charSeparators, StringSplitOptions.RemoveEmptyEntries)[0];
			}

			public static string GetRowNameFromAddress(string address)
			{
				char[] charSeparators = new char[] { '$' };
				// Takes the second part after splitting on '$', so "$B$12" gives "12". An address
				// without '$' throws here.
				return address.Split(charSeparators, StringSplitOptions.RemoveEmptyEntries)[1];
			}

			public static string GetExcelAddress(int excelRow, int excelCol)
			{
				// Both arguments are one-based, unlike the Cells indexes. For example, (3, 2)
				// gives "B3".
				return string.Format("{0}{1}", GetExcelColumnName(excelCol), excelRow);
			}

			public static string GetExcelColumnName(int col)
			{
				// Builds one-based letters from right to left. For 28: (28-1)%26 = 1 gives 'B',
				// and the dividend becomes 27/26 = 1. Then 0 gives 'A', which yields "AB". A value
				// of zero or less returns an empty string.
				int dividend = col;
				string columnName = string.Empty;
				while (dividend > 0)
				{
					int modulo = (dividend - 1) % 26;
					columnName = Convert.ToChar(65 + modulo) + columnName;
					dividend = (dividend - modulo) / 26;
				}
				return columnName;
			}

			public static void CopyDataTable(IWorksheet worksheet, DataTable dt, SetDataFlags setDataFlags)
			{
				if (worksheet == null || dt == null)
				{
					return;
				}

				IRange range = worksheet.Cells["A1"];

				// format string columns - preserve 01, 02
				for (int i = 0; i < dt.Columns.Count; i++)
				{
					if (dt.Columns[i].DataType == typeof(string))
					{
						// Text format "@" is set on each string column before the copy. This keeps
						// values like "01" as text instead of turning them into numbers.
						worksheet.Cells[0, i].EntireColumn.NumberFormat = "@";
					}
				}

				range.CopyFromDataTable(dt, setDataFlags);
			}

			public static string GetValidWorksheetName(string worksheetName)
			{
				// Names longer than Global.MaxWorksheetTabNamelength are cut to that many
				// characters, and shorter names are returned unchanged.
				if (worksheetName.Length > Global.MaxWorksheetTabNamelength)
				{
					return worksheetName.Substring(0, Global.MaxWorksheetTabNamelength);
				}
				else
				{
					return worksheetName;
				}
			}
		}
	}
}

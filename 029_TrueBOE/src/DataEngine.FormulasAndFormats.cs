/*
 * Turns the report data into live spreadsheet formulas and formatting. CreateDirectRatesDataTable
 * builds the direct-rates table from JSON and maps each resource and month to a cell address in
 * DirectRatesDict. AddFormulaInMainDataWorksheet reads that dictionary, plus BurdenRatesDict and
 * the row-range dictionaries on _reportDataSource, to write a cost build-up formula into every
 * main data row, and then evaluates per-activity totals. So DirectRatesDict has to be filled
 * before the main data formulas are written. AddFormulaInResourceMappingDataWorksheet spreads each
 * resource's summed labor and total cost across mapping rows by percentage, and the Format methods
 * set alignment, indentation, number formats, filters and frozen header rows.
 */
namespace TrueBOE
{
    using static CommonUtilities;
    using Newtonsoft.Json.Linq;
    using SpreadsheetGear;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using TrueBOE.Model;
    using static TrueBOE.Model.Global;

    public partial class DataEngine
    {
        /// <summary>
        /// Walks every data row of the main data sheet (row 0 of the used range is the header) and
        /// writes one formula per recognised column. The costs build on each other: DirectCost,
        /// then Fringe, Overhead and Overtime, then Subtotal, then GA, COM and Fee, and finally
        /// Total. Formulas use A1 references, so each formula refers to the cells in its own row by
        /// column letter and that row's sheet number.
        /// </summary>
        private void AddFormulaInMainDataWorksheet()
        {
            IWorksheet directRatesWorksheet = _reportDataSource.GetWorksheet(NameDefinition.WorksheetDirectRates);
            IWorksheet burdenRatesWorksheet = _reportDataSource.GetWorksheet(NameDefinition.WorksheetBurdenRates);
            IWorksheet mainDataWorksheet = _reportDataSource.GetWorksheet(NameDefinition.WorksheetMainData);

            // If any of the three sheets is missing, nothing is written and the per-activity
            // totals are not calculated either.
            if (directRatesWorksheet == null || burdenRatesWorksheet == null || mainDataWorksheet == null)
            {
                return;
            }

            // Each MainDataColumnAddressDict entry carries a zero-based Index, used to address
            // cells in the used range, and a Name, which is the column letter placed in front of a
            // row number in the formula text built below.
            int resourceIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.Resource].Index;
            int resourceDefinitionNameIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.ResourceDefinitionName].Index;
            int resourceIdIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.ResourceID].Index;
            int periodIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.Period].Index;
            int resourceTypeIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.ResourceType].Index;
            int burdenPoolIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.BurdenPool].Index;
            // The -1 values stay in place when there are no CER columns. Every use of these two
            // indexes is guarded by the same HasCERColumns check.
            int equationIndex = -1;
            int inputNameIndex = -1;

            if (_reportConfiguration.HasCERColumns())
            {
                equationIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.Equation].Index;
                inputNameIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.InputName].Index;
            }

            IRange usedRange = mainDataWorksheet.UsedRange;

            for (int row = 1; row < usedRange.RowCount; row++)
            {
                // These three cells must hold values, because Value.ToString() is called on them
                // directly.
                string resource = usedRange[row, resourceIndex].Value.ToString();
                string resourceDefinitionName = usedRange[row, resourceDefinitionNameIndex].Value.ToString();
                string resourceId = usedRange[row, resourceIdIndex].Value.ToString();
                // The Period cell must contain a numeric OLE Automation date. Formatting it with
                // DateTimeFormat gives the same text that CreateDirectRatesDataTable uses for its
                // month column names, so the (resourceId, period) key lines up with
                // DirectRatesDict. The year taken from the same cell keys the burden rates.
                string period = DateTime.FromOADate((double)usedRange[row, periodIndex].Value).ToString(DateTimeFormat);
                int year = DateTime.FromOADate((double)usedRange[row, periodIndex].Value).Year;
                string hourName = _reportDataSource.MainDataColumnAddressDict[NameDefinition.Hours].Name;
                ResourceType resourceType = GetResourceType(usedRange[row, resourceTypeIndex].Text);
                // An unrecognised resource type goes to HandleError.
                if (resourceType == ResourceType.Unknown)
                {
                    HandleError(string.Format("invalid {0}: {1}", NameDefinition.ResourceType, resourceType));
                }

                string equation = string.Empty;

                if (_reportConfiguration.HasCERColumns())
                {
                    equation = usedRange[row, equationIndex].Text;
                }
                string calculatedHoursFormula = string.Empty;

                int hourIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.Hours].Index;
                // Converts the zero-based used-range row into the 1-based sheet row number that
                // the formulas use.
                int index = row + 1;

                // Hours calculation
                if (_reportConfiguration.HasCERColumns() && resourceType == ResourceType.Labor && equation != string.Empty)
                {
                    string[] separators = { "=" };
                    // Only an equation that splits into exactly two non-empty parts around "=" is
                    // processed. For example, "y = 2.5*x" gives "y" and "2.5*x" after trimming.
                    // Any other shape keeps its original text and leaves calculatedHoursFormula
                    // empty.
                    string[] formulaArr = equation.Split(separators, StringSplitOptions.RemoveEmptyEntries);
                    if (formulaArr.Count() == 2)
                    {
                        string leftSideFormula = formulaArr[0].Trim();
                        string rightSideFormula = formulaArr[1].Trim();

                        string refVal = usedRange[row, inputNameIndex].Text;

                        // A right side made only of spaces trims to an empty string, and in that
                        // case the displayed equation is cleared.
                        if (rightSideFormula.Length > 0)
                        {
                            // Builds the readable equation by replacing every lowercase y on the
                            // left with the resource in brackets and every lowercase x on the
                            // right with the input name in brackets. Resource "Eng" with input
                            // "Dwg" turns "y=2.5*x" into "[Eng]=2.5*[Dwg]". The replacement works
                            // on single characters, so a y or x anywhere in the text is replaced.
                            equation = leftSideFormula.Replace("y", "[" + resource + "]") + "=" + rightSideFormula.Replace("x", "[" + refVal + "]");
                        }
                        else
                        {
                            equation = string.Empty;
                        }

                        double sum = 0;
                        int startRowIndex = 0, endRowIndex = 0;

                        // RowAddressToSumRangeDict maps this row's sheet number to the first and
                        // last sheet rows of its group. The key must exist, or the indexer throws.
                        startRowIndex = _reportDataSource.RowAddressToSumRangeDict[index].Item1;
                        endRowIndex = _reportDataSource.RowAddressToSumRangeDict[index].Item2;

                        // The sheet row numbers are shifted down by one to address used-range
                        // rows. The Hours values of the group are added up, and empty or
                        // non-numeric cells are skipped.
                        for (int indx = startRowIndex - 1; indx <= endRowIndex - 1; indx++)
                        {
                            object value = usedRange[indx, hourIndex].Value;
                            double item;
                            if (value != null && double.TryParse(value.ToString(), out item))
                            {
                                sum += item;
                            }
                        }
                        // A zero group total produces no formula, which keeps the division by the
                        // group's hours sum out of the sheet.
                        if (sum == 0)
                        {
                            calculatedHoursFormula = string.Empty;
                        }
                        else
                        {
                            string HoursSum = string.Format("SUM({0}{1}:{2}{3})", hourName, startRowIndex, hourName, endRowIndex);
                            // Removes the current culture's group separator, so that "1,000*x"
                            // becomes "1000*x", and points x at this row's InputValue cell.
                            string EquationEval = rightSideFormula.Replace(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator, "").Replace("x", string.Format("{0}{1}", _reportDataSource.MainDataColumnAddressDict[NameDefinition.InputValue].Name, index));
                            // The equation's result is shared across the group in proportion to
                            // each row's hours. With Hours in column H, InputValue in column K, a
                            // group of rows 5 to 7, row 6 and a right side of "2.5*x", the result
                            // is "=(2.5*K6)*(H6/SUM(H5:H7))".
                            calculatedHoursFormula = string.Format("=({0})*({1}{2}/{3})", EquationEval, hourName, index, HoursSum);
                        }
                    }
                }

                // Chooses the column that drives FTE and DirectCost: CalculatedHours when a CER
                // equation is present, otherwise Hours.
                string primaryHoursAddress = NameDefinition.Hours;
                if (_reportConfiguration.HasCERColumns() && equation != string.Empty)
                {
                    primaryHoursAddress = NameDefinition.CalculatedHours;
                }


                // Columns are matched by their header text, so their order on the sheet does not
                // matter. Columns whose header matches none of the cases below are left unchanged.
                for (int col = 0; col < usedRange.ColumnCount; col++)
                {
                    string headerText = usedRange[0, col].Text;
                    if (headerText == NameDefinition.Equation)
                    {
                        usedRange[row, col].Value = equation;
                    }
                    else if (headerText == NameDefinition.CalculatedHours)
                    {
                        if (primaryHoursAddress == NameDefinition.CalculatedHours)
                        {
                            usedRange[row, col].Formula = calculatedHoursFormula ?? "";
                        }
                        else
                        {
                            // Without an equation, CalculatedHours just mirrors the Hours cell of
                            // the same row.
                            usedRange[row, col].Formula = string.Format("={0}{1}", hourName, index);
                        }
                    }
                    else if (headerText == NameDefinition.FTE)
                    {
                        // FTE is the driving hours divided by FTEConstant.
                        usedRange[row, col].Formula = string.Format("={0}{1}/{2}", _reportDataSource.MainDataColumnAddressDict[primaryHoursAddress].Name, index, FTEConstant);
                    }
                    else if (headerText == NameDefinition.DirectCost)
                    {
                        if (resourceType == ResourceType.Labor)
                        {
                            // Labor direct cost is the driving hours times the monthly rate cell
                            // on the direct rates sheet. A missing (resourceId, period) pair
                            // throws KeyNotFoundException. Other resource types copy their Cost
                            // cell instead.
                            Tuple<string, string> key = new Tuple<string, string>(resourceId, period);
                            string directRatesAddress = _reportDataSource.DirectRatesDict[key];
                            usedRange[row, col].Formula = string.Format(@"={0}{1}*'{2}'!{3}",
                                _reportDataSource.MainDataColumnAddressDict[primaryHoursAddress].Name,
                                index,
                                NameDefinition.WorksheetDirectRates,
                                directRatesAddress);
                        }
                        else
                        {
                            usedRange[row, col].Formula = string.Format(@"={0}{1}",
                                _reportDataSource.MainDataColumnAddressDict[NameDefinition.Cost].Name,
                                index);
                        }
                    }
                    else if (headerText == NameDefinition.FringeCost)
                    {
                        if (resourceType == ResourceType.Labor)
                        {
                            // Burden rates are looked up by resource, definition name, burden kind
                            // and year. Fringe applies to labor rows only and is charged on direct
                            // cost.
                            var key = new Tuple<string, string, string, int>(resourceId, resourceDefinitionName, NameDefinition.Fringe, year);
                            string burdentRatesAddress = _reportDataSource.BurdenRatesDict[key];
                            string targetDirectCost = string.Format(@"{0}{1}",
                                _reportDataSource.MainDataColumnAddressDict[NameDefinition.DirectCost].Name,
                                index);

                            usedRange[row, col].Formula = "=" + targetDirectCost + "*" + "'" + NameDefinition.WorksheetBurdenRates + "'" + "!" + burdentRatesAddress;
                        }
                    }
                    else if (headerText == NameDefinition.OverheadCost)
                    {
                        if (resourceType == ResourceType.Labor)
                        {
                            var key = new Tuple<string, string, string, int>(resourceId, resourceDefinitionName, NameDefinition.Overhead, year);
                            string burdentRatesAddress = _reportDataSource.BurdenRatesDict[key];
                            // Overhead is charged on direct cost plus fringe, and overtime (below)
                            // on direct cost plus fringe plus overhead, so the rates compound. For
                            // example, direct 100 at 30% fringe gives 30, then 10% overhead on 130
                            // gives 13, then 5% overtime on 143 gives 7.15.
                            string targetCost = string.Format(@"{0}{1}+{2}{3}",
                                _reportDataSource.MainDataColumnAddressDict[NameDefinition.DirectCost].Name,
                                index,
                                _reportDataSource.MainDataColumnAddressDict[NameDefinition.FringeCost].Name,
                                index);

                            usedRange[row, col].Formula = "=(" + targetCost + ")*" + "'" + NameDefinition.WorksheetBurdenRates + "'" + "!" + burdentRatesAddress;
                        }
                    }
                    else if (headerText == NameDefinition.OvertimeCost)
                    {
                        if (resourceType == ResourceType.Labor)
                        {
                            var key = new Tuple<string, string, string, int>(resourceId, resourceDefinitionName, NameDefinition.Overtime, year);
                            string burdentRatesAddress = _reportDataSource.BurdenRatesDict[key];
                            string targetCost = string.Format(@"{0}{1}+{2}{3}+{4}{5}",
                                _reportDataSource.MainDataColumnAddressDict[NameDefinition.DirectCost].Name,
                                index,
                                _reportDataSource.MainDataColumnAddressDict[NameDefinition.FringeCost].Name,
                                index,
                                _reportDataSource.MainDataColumnAddressDict[NameDefinition.OverheadCost].Name,
                                index);

                            usedRange[row, col].Formula = "=(" + targetCost + ")*" + "'" + NameDefinition.WorksheetBurdenRates + "'" + "!" + burdentRatesAddress;
                        }
                    }
                    else if (headerText == NameDefinition.MaterialBurdenCost)
                    {
                        // Material burden applies to material rows only and is charged on direct
                        // cost.
                        if (resourceType == ResourceType.Material)
                        {
                            var key = new Tuple<string, string, string, int>(resourceId, resourceDefinitionName, NameDefinition.MaterialBurden, year);
                            string burdentRatesAddress = _reportDataSource.BurdenRatesDict[key];
                            string targetDirectCost = string.Format(@"{0}{1}",
                                _reportDataSource.MainDataColumnAddressDict[NameDefinition.DirectCost].Name,
                                index);

                            usedRange[row, col].Formula = "=" + targetDirectCost + "*" + "'" + NameDefinition.WorksheetBurdenRates + "'" + "!" + burdentRatesAddress;
                        }
                    }
                    else if (headerText == NameDefinition.SubtotalCost)
                    {
                        // Subtotal adds the cost pieces that apply to each type. A resource type
                        // other than Labor, Material or OtherCost gets no Subtotal formula.
                        if (resourceType == ResourceType.Labor)
                        {
                            usedRange[row, col].Formula = string.Format(@"={0}{1}+{2}{3}+{4}{5}+{6}{7}",
                                _reportDataSource.MainDataColumnAddressDict[NameDefinition.DirectCost].Name,
                                index,
                                _reportDataSource.MainDataColumnAddressDict[NameDefinition.FringeCost].Name,
                                index,
                                _reportDataSource.MainDataColumnAddressDict[NameDefinition.OverheadCost].Name,
                                index,
                                _reportDataSource.MainDataColumnAddressDict[NameDefinition.OvertimeCost].Name,
                                index);
                        }
                        else if (resourceType == ResourceType.Material)
                        {
                            usedRange[row, col].Formula = string.Format(@"={0}{1}+{2}{3}",
                                _reportDataSource.MainDataColumnAddressDict[NameDefinition.DirectCost].Name,
                                index,
                                _reportDataSource.MainDataColumnAddressDict[NameDefinition.MaterialBurdenCost].Name,
                                index);
                        }
                        else if (resourceType == ResourceType.OtherCost)
                        {
                            usedRange[row, col].Formula = string.Format(@"={0}{1}",
                                _reportDataSource.MainDataColumnAddressDict[NameDefinition.DirectCost].Name,
                                index);
                        }
                    }
                    else if (headerText == NameDefinition.GA)
                    {
                        // G&A is written for every resource type. BurdenRatesDict therefore needs
                        // a GeneralAndAdministrative entry for every row's resource, definition
                        // name and year.
                        var key = new Tuple<string, string, string, int>(resourceId, resourceDefinitionName, NameDefinition.GeneralAndAdministrative, year);
                        string burdentRatesAddress = _reportDataSource.BurdenRatesDict[key];
                        usedRange[row, col].Formula = string.Format(@"={0}{1}*'{2}'!{3}",
                            _reportDataSource.MainDataColumnAddressDict[NameDefinition.SubtotalCost].Name,
                            index,
                            NameDefinition.WorksheetBurdenRates,
                            burdentRatesAddress);
                    }
                    else if (headerText == NameDefinition.COM)
                    {
                        var key = new Tuple<string, string, string, int>(resourceId, resourceDefinitionName, NameDefinition.CostOfMoney, year);
                        string burdentRatesAddress = _reportDataSource.BurdenRatesDict[key];
                        // Cost of money and fee are each charged on subtotal plus G&A. Neither one
                        // includes the other.
                        usedRange[row, col].Formula = string.Format(@"=({0}{1}+{2}{3})*'{4}'!{5}",
                            _reportDataSource.MainDataColumnAddressDict[NameDefinition.SubtotalCost].Name,
                            index,
                            _reportDataSource.MainDataColumnAddressDict[NameDefinition.GA].Name,
                            index,
                            NameDefinition.WorksheetBurdenRates,
                            burdentRatesAddress);
                    }
                    else if (headerText == NameDefinition.FeeOrProfit)
                    {
                        var key = new Tuple<string, string, string, int>(resourceId, resourceDefinitionName, NameDefinition.FeeOrProfit, year);
                        string burdentRatesAddress = _reportDataSource.BurdenRatesDict[key];
                        usedRange[row, col].Formula = string.Format(@"=({0}{1}+{2}{3})*'{4}'!{5}",
                            _reportDataSource.MainDataColumnAddressDict[NameDefinition.SubtotalCost].Name,
                            index,
                            _reportDataSource.MainDataColumnAddressDict[NameDefinition.GA].Name,
                            index,
                            NameDefinition.WorksheetBurdenRates,
                            burdentRatesAddress);
                    }
                    else if (headerText == NameDefinition.TotalCost)
                    {
                        // Total cost is subtotal plus G&A, cost of money and fee.
                        usedRange[row, col].Formula = string.Format(@"={0}{1}+{2}{3}+{4}{5}+{6}{7}",
                            _reportDataSource.MainDataColumnAddressDict[NameDefinition.SubtotalCost].Name,
                            index,
                            _reportDataSource.MainDataColumnAddressDict[NameDefinition.GA].Name,
                            index,
                            _reportDataSource.MainDataColumnAddressDict[NameDefinition.COM].Name,
                            index,
                            _reportDataSource.MainDataColumnAddressDict[NameDefinition.FeeOrProfit].Name,
                            index);
                    }


                }
            }

            // Runs only after every row has its TotalCost formula, because it evaluates sums over
            // that column.
            CalculateTotalCostForEachActivity();
        }

        /// <summary>
        /// Finds the burden-rate table row whose WorksheetResourceInput matches and returns the
        /// cell in the requested column. The sheet row is the table row index plus one, because of
        /// the sheet's header row. SingleOrDefault throws if more than one row matches. When no row
        /// matches, HandleError is called.
        /// </summary>
        private IRange GetBurdentRateCell(IWorksheet worksheet, System.Data.EnumerableRowCollection<System.Data.DataRow> burdentRateRows, string worksheetResourceInput, int burdenRatesColIndex)
        {
            var propertyRow = burdentRateRows.SingleOrDefault(r => r.Field<string>(NameDefinition.WorksheetResourceInput).ToString() == worksheetResourceInput);
            if (propertyRow == null)
            {
                HandleError(@"can't find """ + NameDefinition.Overtime + @""" in " + NameDefinition.WorksheetBurdenRates + @" table!");
            }
            int rowIndex = _reportDataSource.BurdenRatesDataTable.Rows.IndexOf(propertyRow);
            return worksheet.Cells[rowIndex + 1, burdenRatesColIndex];
        }

        /// <summary>
        /// For each activity, evaluates SUM over the TotalCost column between the activity's start
        /// and end sheet rows, using SpreadsheetGear's evaluator, and stores the numeric result in
        /// TotalCost on the entry's value.
        /// </summary>
        private void CalculateTotalCostForEachActivity()
        {
            IWorksheet sourceWorksheet = _reportDataSource.GetWorksheet(NameDefinition.WorksheetMainData);
            string targetColumnName = _reportDataSource.MainDataColumnAddressDict[NameDefinition.TotalCost].Name;
            foreach (var kvp in _reportDataSource.ActivityIdToRowIndexesDict)
            {
                Global.StartEndRow value = kvp.Value;
                string formula = String.Format("SUM({0}{1}:{2}{3})", targetColumnName, value.StartRow, targetColumnName, value.EndRow);
                value.TotalCost = Convert.ToDouble(sourceWorksheet.EvaluateValue(formula));
            }
        }

        /// <summary>
        /// Fills the mapping sheet. Each data row gets a text mapping ID, the resource ID and
        /// activity ID looked up from main data, and Labor and Cost formulas equal to
        /// PercentageAssigned times the sum over that resource's group of rows in main data.
        /// </summary>
        private void AddFormulaInResourceMappingDataWorksheet()
        {
            IWorksheet resourceMappingDataWorksheet = _reportDataSource.GetWorksheet(_reportDataSource.ResourceMappingWorksheetName);
            if (resourceMappingDataWorksheet == null)
            {
                return;
            }

            IWorksheet mainDataWorksheet = _reportDataSource.GetWorksheet(NameDefinition.WorksheetMainData);

            if (mainDataWorksheet == null)
            {
                return;
            }

            string laborColName = _reportConfiguration.GetLaborColName();
            int resourceIdIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.ResourceID].Index;
            int activityIdIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.ActivityID].Index;
            int laborIndex = _reportDataSource.MainDataColumnAddressDict[laborColName].Index;
            string laborName = _reportDataSource.MainDataColumnAddressDict[laborColName].Name;
            string totalCostName = _reportDataSource.MainDataColumnAddressDict[NameDefinition.TotalCost].Name;
            string percentageAssignedName = _reportDataSource.ResourceMappingDataColumnAddressDict[NameDefinition.PercentageAssigned].Name;
            int uniqueValueStartIndex = -1;
            int uniqueValueEndIndex = -1;
            int uniqueValueIndex = -1;

            string sumLaborFormula = "";
            string sumTargetCostFormula = "";
            IRange usedRange = resourceMappingDataWorksheet.UsedRange;
            for (int row = 1; row < usedRange.RowCount; row++)
            {
                // Resets the values for each row, so that a row without a resource ID does not
                // reuse the previous row's lookups.
                uniqueValueStartIndex = -1;
                uniqueValueEndIndex = -1;
                uniqueValueIndex = -1;
                sumLaborFormula = "";
                sumTargetCostFormula = "";

                int index = row + 1;
                for (int col = 0; col < usedRange.ColumnCount; col++)
                {
                    string headerText = usedRange[0, col].Text;
                    if (headerText == NameDefinition.MappingItemID)
                    {
                        // Text format is set before the value is written, so that dotted IDs such
                        // as "1.10" stay as text. Data-table row row - 1 matches sheet row row
                        // because the table has no header row. This assumes the table's columns
                        // line up with the sheet's columns.
                        usedRange[row, col].NumberFormat = TextFormat;
                        usedRange[row, col].Value = _reportDataSource.ResourceMappingDataTable.Rows[row - 1][col].ToString();
                    }
                    else if (headerText == NameDefinition.ResourceID)
                    {
                        usedRange[row, col].NumberFormat = TextFormat;
                        if (usedRange[row, col].Value == null)
                        {
                            // An empty ResourceID cell stops processing of this row's remaining
                            // columns, so any Labor and Cost cells to its right get no formula.
                            break;
                        }
                        else
                        {
                            // ResourceIdToRowAddressDict gives a main data sheet row number. That
                            // number selects the group range for the sums, and minus one it gives
                            // the used-range row from which the resource ID text is copied.
                            uniqueValueIndex = _reportDataSource.ResourceIdToRowAddressDict[usedRange[row, col].Value.ToString()];
                            uniqueValueStartIndex = _reportDataSource.RowAddressToSumRangeDict[uniqueValueIndex].Item1;
                            uniqueValueEndIndex = _reportDataSource.RowAddressToSumRangeDict[uniqueValueIndex].Item2;
                            sumLaborFormula = string.Format(@"SUM('{0}'!{1}{2}:{3}{4})",
                                            NameDefinition.WorksheetMainData,
                                            laborName,
                                            uniqueValueStartIndex,
                                            laborName,
                                            uniqueValueEndIndex);
                            sumTargetCostFormula = string.Format(@"SUM('{0}'!{1}{2}:{3}{4})",
                                NameDefinition.WorksheetMainData,
                                totalCostName,
                                uniqueValueStartIndex,
                                totalCostName,
                                uniqueValueEndIndex);
                            usedRange[row, col].Value = mainDataWorksheet.UsedRange[uniqueValueIndex - 1, resourceIdIndex].Value.ToString();
                        }
                    }
                    else if (headerText == NameDefinition.ActivityID)
                    {
                        usedRange[row, col].NumberFormat = TextFormat;
                        if (usedRange[row, col].Value == null)
                        {
                            break;
                        }
                        else
                        {
                            // Relies on uniqueValueIndex having been set by the ResourceID column
                            // earlier in the same row, so the ResourceID header must appear to the
                            // left of ActivityID.
                            string activityId = mainDataWorksheet.UsedRange[uniqueValueIndex - 1, activityIdIndex].Value.ToString();
                            usedRange[row, col].Value = activityId;
                        }
                    }
                    else if (headerText == NameDefinition.Labor)
                    {
                        // Produces, for example, "=(D3 * SUM('<main data sheet>'!L5:L7))", where D
                        // is the PercentageAssigned column and rows 5 to 7 are the resource's
                        // group.
                        usedRange[row, col].Formula = string.Format(@"=({0}{1} * {2})", percentageAssignedName, index, sumLaborFormula);
                    }
                    else if (headerText == NameDefinition.Cost)
                    {
                        usedRange[row, col].Formula = string.Format(@"=({0}{1} * {2})", percentageAssignedName, index, sumTargetCostFormula);
                    }
                }
            }
        }



        /// <summary>
        /// Formats the direct rates, burden rates and main data sheets. Each formatter handles a
        /// null sheet in its own way.
        /// </summary>
        private void FormatPrimaryWorksheets()
        {
            IWorksheet directRatesWorksheet = _reportDataSource.GetWorksheet(NameDefinition.WorksheetDirectRates);
            FormatDirectRatesWorksheet(directRatesWorksheet);

            IWorksheet burdenRatesWorksheet = _reportDataSource.GetWorksheet(NameDefinition.WorksheetBurdenRates);
            FormatBurdentRatesWorksheet(burdenRatesWorksheet);

            IWorksheet mainDataWorksheetl = _reportDataSource.GetWorksheet(NameDefinition.WorksheetMainData);
            FormatMainDataWorksheet(mainDataWorksheetl);
        }

        /// <summary>
        /// Left-aligns the mapping IDs and indents each one by its depth. When a mapping is
        /// configured, it also rebuilds FirstLevelItems from the IDs that contain no dot, after
        /// clearing the old entries so that a repeat run starts afresh.
        /// </summary>
        private void FormatMappingDataWorksheet(string mappingWorksheetName)
        {
            IWorksheet mappingWorksheet = _reportDataSource.GetWorksheet(mappingWorksheetName);
            if (mappingWorksheet == null)
            {
                return;
            }
            if (_reportConfiguration.UserConfiguration.HasMapping())
            {
                _reportDataSource.FirstLevelItems.Clear();
            }

            ColumnIndexName mappingItemIdInfo = _reportDataSource.ResourceMappingDataColumnAddressDict[NameDefinition.MappingItemID];
            ColumnIndexName mappingItemNameInfo = _reportDataSource.ResourceMappingDataColumnAddressDict[NameDefinition.MappingItemName];
            if (mappingItemIdInfo != null)
            {
                // Covers data rows 1 through RowCount - 1 of the ID column, skipping the header.
                mappingWorksheet.Range[1, mappingItemIdInfo.Index, mappingWorksheet.UsedRange.RowCount - 1, mappingItemIdInfo.Index].HorizontalAlignment = HAlign.Left;

                for (int row = 1; row < mappingWorksheet.UsedRange.RowCount; row++)
                {
                    string currentMappingItemID = string.Empty;
                    string currentMappingItemName = string.Empty;
                    IRange mappingItemIdCell = mappingWorksheet.Range[row, mappingItemIdInfo.Index];
                    if (mappingItemIdCell.Value != null)
                    {
                        currentMappingItemID = mappingItemIdCell.Value.ToString();
                    }

                    IRange mappingItemNameCell = mappingWorksheet.Range[row, mappingItemNameInfo.Index];
                    if (mappingItemNameCell.Value != null)
                    {
                        currentMappingItemName = mappingItemNameCell.Value.ToString();
                    }

                    // Depth is the number of dots in the ID, so "2.1.3" has depth 2. An empty ID
                    // has depth 0. The indent is capped at 15.
                    int hierarchyLevel = currentMappingItemID.Split('.').Count() - 1;
                    mappingItemIdCell.IndentLevel = hierarchyLevel > 15 ? 15 : hierarchyLevel;
                    if (hierarchyLevel == 0)
                    {
                        if (_reportConfiguration.UserConfiguration.HasMapping())
                        {
                            // When an ID repeats, the first name seen is kept and Add is never
                            // called with a duplicate key.
                            if (!_reportDataSource.FirstLevelItems.ContainsKey(currentMappingItemID))
                            {
                                _reportDataSource.FirstLevelItems.Add(currentMappingItemID, currentMappingItemName);
                            }
                        }
                    }
                }
            }

            ColumnIndexName percentageAssignedInfo = _reportDataSource.ResourceMappingDataColumnAddressDict[NameDefinition.PercentageAssigned];
            if (percentageAssignedInfo != null)
            {
                // Applies the percentage format to the same data rows, then freezes the top row
                // without an autofilter.
                CommonUtilities.Worksheet.SetRangeFormat(mappingWorksheet, 1, percentageAssignedInfo.Index, mappingWorksheet.UsedRange.RowCount - 1, percentageAssignedInfo.Index, PercentageFormat);
            }
            CommonUtilities.Worksheet.FormatWorksheet(mappingWorksheet, wrapText: false, lockTopRow: true, autoFilter: false, columnAutoFit: false);
        }

        /// <summary>
        /// Turns off text wrapping on every sheet that is not one of the three primary sheets.
        /// </summary>
        private void FormatNonPrimaryWorksheets()
        {
            foreach (IWorksheet worksheet in _reportDataSource.Workbook.Worksheets)
            {
                if (!IsPrimaryWorksheet(worksheet.Name))
                {
                    worksheet.UsedRange.WrapText = false;
                }
            }
        }

        private void FormatDirectRatesWorksheet(IWorksheet worksheet)
        {
        }

        private void FormatBurdentRatesWorksheet(IWorksheet worksheet)
        {
            if (worksheet == null)
            {
                return;
            }
            // The burden rates sheet gets a frozen top row and an autofilter.
            CommonUtilities.Worksheet.FormatWorksheet(worksheet, wrapText: false, lockTopRow: true, autoFilter: true, columnAutoFit: false);
        }

        private void FormatMainDataWorksheet(IWorksheet worksheet)
        {
            if (worksheet == null)
            {
                return;
            }

            // The main data sheet gets an autofilter but no frozen top row.
            CommonUtilities.Worksheet.FormatWorksheet(worksheet, wrapText: false, lockTopRow: false, autoFilter: true, columnAutoFit: false);
        }

        private bool IsPrimaryWorksheet(string worksheetName)
        {
            if (worksheetName == NameDefinition.WorksheetDirectRates ||
                worksheetName == NameDefinition.WorksheetBurdenRates ||
                worksheetName == NameDefinition.WorksheetMainData)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Makes the named sheet the selected sheet, reporting a missing collection or sheet
        /// through HandleError first.
        /// </summary>
        private void SetActiveWorksheet(string worksheetName)
        {
            if (_reportDataSource.Workbook.Worksheets == null)
            {
                HandleError("Missing Worksheets!");
            }

            IWorksheet worksheet = _reportDataSource.GetWorksheet(worksheetName);
            if (worksheet == null)
            {
                HandleError(@"Missing Worksheet """ + worksheetName + @"""!");
            }
            worksheet.Select();
        }

        /// <summary>
        /// Expects a table with a single cell holding JSON that contains the direct-rates array.
        /// Any other shape returns early, leaving the existing direct-rates table and dictionary as
        /// they were. It builds the table with three text columns plus one numeric column per
        /// month, then records in DirectRatesDict the sheet cell address each rate will occupy.
        /// </summary>
        private void CreateDirectRatesDataTable(DataTable directRatesJsonTable)
        {
            if (directRatesJsonTable == null || directRatesJsonTable.Rows.Count != 1 || directRatesJsonTable.Columns.Count != 1)
            {
                return;
            }

            JObject jsonObj = JObject.Parse(directRatesJsonTable.Rows[0][0].ToString());

            if (!jsonObj.ContainsKey(NameDefinition.JsonDirectRates))
            {
                return;
            }

            // Cleared before refilling, because Add throws on a key that already exists. Two
            // entries with the same resource ID also throw for the same reason.
            _reportDataSource.DirectRatesDict.Clear();

            _reportDataSource.DirectRatesDataTable = new DataTable();
            _reportDataSource.DirectRatesDataTable.TableName = NameDefinition.WorksheetDirectRates;
            _reportDataSource.DirectRatesDataTable.Columns.Add(NameDefinition.ResourceID, typeof(string));
            _reportDataSource.DirectRatesDataTable.Columns.Add(NameDefinition.ResourceName, typeof(string));
            _reportDataSource.DirectRatesDataTable.Columns.Add(NameDefinition.DistributionType, typeof(string));
            // The values 2 and 4 are counted from 1. Row 2 is the first data row under a single
            // header row, and column 4 is the first month column after the three text columns.
            int dataStartColumn = 4;
            int dataRow = 2;

            JArray directRatesArray = (JArray)jsonObj[NameDefinition.JsonDirectRates];

            // period 
            int periodStartYear = jsonObj[NameDefinition.JsonStartPeriodYear].ToObject<int>();
            int periodStartMonth = jsonObj[NameDefinition.JsonStartPeriodMonth].ToObject<int>();
            int periodEndYear = jsonObj[NameDefinition.JsonEndPeriodYear].ToObject<int>();
            int periodEndMonth = jsonObj[NameDefinition.JsonEndPeriodMonth].ToObject<int>();

            // Both ends fall on the first of the month, and the loop below includes the end month.
            // A start in month 11 and an end in month 2 of the following year give 4 month
            // columns.
            DateTime period1Start = new DateTime(periodStartYear, periodStartMonth, 1);
            DateTime period2End = new DateTime(periodEndYear, periodEndMonth, 1);

            DateTime dateColumn;
            for (dateColumn = period1Start; dateColumn <= period2End; dateColumn = dateColumn.AddMonths(1))
            {
                _reportDataSource.DirectRatesDataTable.Columns.Add(dateColumn.ToString(DateTimeFormat), typeof(double));
            }

            // With the three text columns first, this is the index of the first month column,
            // provided GetMonthDifference counts whole months between the two dates. For 4 months:
            // 7 - 3 - 1 = 3.
            int dateColumnStartIndex = _reportDataSource.DirectRatesDataTable.Columns.Count - GetMonthDifference(period1Start, period2End) - 1;

            DataRow newRow;
            foreach (JToken directRate in directRatesArray)
            {
                string resourceId = ((string)directRate[NameDefinition.JsonResourceId]).ToString();

                string resourceName = ((string)directRate[NameDefinition.JsonResourceName]).ToString();
                string distributionType = ((string)directRate[NameDefinition.JsonDistributionType]).ToString();
                DateTime startPeriod = directRate[NameDefinition.JsonStartPeriod].ToObject<DateTime>();
                // Shifts this resource's rates by how many months its own start falls after the
                // overall start. If it starts two months later, its first rate lands in column 3 +
                // 2 = 5. All of its rates must fit within the month columns, or the column index
                // goes out of range.
                int monthDifference = GetMonthDifference(period1Start, startPeriod);
                List<double> rateList = directRate[NameDefinition.JsonRates].Values<double>().ToList();

                newRow = _reportDataSource.DirectRatesDataTable.NewRow();
                newRow[NameDefinition.ResourceID] = resourceId;
                newRow[NameDefinition.ResourceName] = resourceName;
                newRow[NameDefinition.DistributionType] = distributionType;
                for (int i = 0; i < rateList.Count; i++)
                {
                    // Months that a resource has no rate for are left as DBNull.
                    newRow[i + dateColumnStartIndex + monthDifference] = rateList[i];
                }
                _reportDataSource.DirectRatesDataTable.Rows.Add(newRow);
            }

            // Collects the month column names in column order. Their positions line up with the
            // sheet columns that follow the three text columns.
            List<string> dateHeaders = new List<string>();
            for (int i = 0; i < _reportDataSource.DirectRatesDataTable.Columns.Count; i++)
            {
                DataColumn column = _reportDataSource.DirectRatesDataTable.Columns[i];
                if (column.ColumnName != NameDefinition.ResourceID &&
                    column.ColumnName != NameDefinition.ResourceName &&
                    column.ColumnName != NameDefinition.DistributionType)
                {
                    dateHeaders.Add(column.ColumnName);
                }
            }

            for (int i = 0; i < _reportDataSource.DirectRatesDataTable.Rows.Count; i++)
            {
                string resourceId = _reportDataSource.DirectRatesDataTable.Rows[i][NameDefinition.ResourceID].ToString();
                for (int j = 0; j < dateHeaders.Count; j++)
                {
                    Tuple<string, string> key = new Tuple<string, string>(resourceId, dateHeaders[j]);
                    // The key text is the month header, which is the same DateTimeFormat string
                    // that AddFormulaInMainDataWorksheet builds from each row's Period cell.
                    string excelAddress = CommonUtilities.Worksheet.GetExcelAddress(i + dataRow, j + dataStartColumn);
                    _reportDataSource.DirectRatesDict.Add(key, excelAddress);
                }
            }
        }
    }
}

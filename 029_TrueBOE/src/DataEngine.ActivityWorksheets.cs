using SpreadsheetGear;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows;
using Serilog;
using TrueBOE.Model;
using static TrueBOE.Model.Global;
using ActivityIdPeriodKey = System.Tuple<System.String, System.DateTime>;
using ActivityIdResourceIdKey = System.Tuple<System.String, System.String>;
using ResourceTypeResourceKey = System.Tuple<TrueBOE.Model.Global.ResourceType, System.String>;
using ResourceTypeResourceYearKey = System.Tuple<TrueBOE.Model.Global.ResourceType, System.String, System.Int32>;
using WorksheetName = System.String;



namespace TrueBOE
{
    public partial class DataEngine
    {
        #region Instance Internal Methods

        /// <summary>
        /// Create dictionary with string keys corresponding to column headers and index values corresponding to column numbers.
        /// </summary>
        private void CreateMainDataColumnAddressDict()
        {
            IWorksheet ws = _reportDataSource.GetWorksheet(NameDefinition.WorksheetMainData);
            // HandleError throws, so a missing worksheet stops here.
            if (ws == null)
                HandleError("Missing Worksheet " + NameDefinition.WorksheetMainData + "!");

            CreateDataColumnAddressDict(ws, _reportDataSource.MainDataColumnAddressDict);
        }

        /// <summary>
        /// Create a column index dictionary with string keys that correspond to column headers and index values that correspond to column numbers.
        /// </summary>
        /// <param name="mappingWorksheetName">name of mapping worksheet</param>
        private void CreateMappingDataColumnAddressDict(string mappingWorksheetName, Dictionary<string, ColumnIndexName> mappingDataColumnAddressDict)
        {
            IWorksheet mappingWorksheet = _reportDataSource.GetWorksheet(mappingWorksheetName);
            if (mappingWorksheet == null)
                HandleError("Missing Worksheet " + mappingWorksheetName + "!");

            CreateDataColumnAddressDict(mappingWorksheet, mappingDataColumnAddressDict);
        }

        /// <summary>
        /// Create a column index dictionary with string keys that correspond to column headers and index values that correspond to column numbers.
        /// </summary>
        private void CreateDataColumnAddressDict(IWorksheet worksheet, Dictionary<string, ColumnIndexName> dictionary)
        {
            if (worksheet == null)
                return;

            IRange usedRange = worksheet.UsedRange;
            // Cleared first so a rebuild reflects only the current worksheet's headers and never
            // keeps stale columns from an earlier call.
            dictionary.Clear();

            for (int col = 0; col < usedRange.ColumnCount; col++)
            {
                string columnNameBase26 = CommonUtilities.Worksheet.GetColumnNameFromAddress(usedRange[0, col].Address);
                // Dictionary.Add throws on a repeated header text, so two columns with the same
                // header in the first row stop the build here.
                dictionary.Add(usedRange[0, col].Text, new ColumnIndexName(col, columnNameBase26));
            }
        }

        private void CopyDataToInputDiffWorksheet()
        {
            if (!_reportConfiguration.UserConfiguration.Options.IncludeInputDiff)
                return;

            IWorksheet inputDiffWorksheet = _reportDataSource.Workbook.Worksheets.Add();

            // Copy data to InputDiff worksheet
            CopyWorksheetFromDataTable(inputDiffWorksheet, _reportDataSource.InputDiffDataTable);
        }

        /// <summary>
        /// Add an Activity Worksheets to the workbook for each Activity ID.
        /// </summary>
        private void CopyDataToActivityWorksheets()
        {
            // Get Worksheet Main Data
            IWorksheet mainDataWorksheet = _reportDataSource.GetWorksheet(NameDefinition.WorksheetMainData);
            if (mainDataWorksheet == null)
                return;

            // Each lookup throws KeyNotFoundException if the main data sheet lacks that header, so
            // every one of these columns must be present before any activity sheet is written.
            int actIdColumnIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.ActivityID].Index;
            int resourceColumnIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.Resource].Index;
            int periodColumnIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.Period].Index;
            int resourceTypeColIdx = _reportDataSource.MainDataColumnAddressDict[NameDefinition.ResourceType].Index;
            int costObjectColIdx = _reportDataSource.MainDataColumnAddressDict[NameDefinition.CostObject].Index;
            int actColIdx = _reportDataSource.MainDataColumnAddressDict[NameDefinition.Activity].Index;
            int actDescrColIdx = _reportDataSource.MainDataColumnAddressDict[NameDefinition.ActivityDescription].Index;
            int inputNameColumnIndex = -1;
            int inputValueColumnIndex = -1;
            // Input name and value columns are read only when CER columns are configured; -1 marks
            // them absent and guards the reads below.
            if (_reportConfiguration.HasCERColumns())
            {
                inputNameColumnIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.InputName].Index;
                inputValueColumnIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.InputValue].Index;
            }

            WorksheetName activityWorksheetName = string.Empty;
            Dictionary<ResourceTypeResourceYearKey, StartEndRow> actRowsByResourceTypeResourceYear = new Dictionary<ResourceTypeResourceYearKey, StartEndRow>();
            ActivityReport actReport = new ActivityReport();
            // Row 0 is the header, so data starts at index 1; the loop relies on rows being sorted
            // by Activity Id, because one sheet is written each time the Id changes and a repeated
            // Id later would try to add a second sheet with the same name.
            for (int r = 1; r < mainDataWorksheet.UsedRange.RowCount; r++)
            {
                // Address of the current row is row index + 1 since there is a header row
                int rowInAddress = r + 1;
                // A blank Activity Id cell has a null Value and throws here, so every data row
                // must carry an Id.
                string actIdCurr = mainDataWorksheet.UsedRange[r, actIdColumnIndex].Value.ToString();
                // Only happens for first row
                if (activityWorksheetName == string.Empty)
                    activityWorksheetName = actIdCurr;

                // Add activity worksheet at change in Activity Id
                if (activityWorksheetName != actIdCurr)
                {
                    // The sheet for the previous activity is written before the per-activity state
                    // is reset, so the rows gathered so far belong only to that activity.
                    actReport.ActivityId = activityWorksheetName;
                    AddActivityWorksheet(actRowsByResourceTypeResourceYear, actReport);
                    // The dictionary is reused across activities and must be cleared once its
                    // contents have been written, otherwise the next sheet would also sum the
                    // previous activity's rows.
                    actRowsByResourceTypeResourceYear.Clear();
                    actReport = new ActivityReport();
                    activityWorksheetName = actIdCurr;
                }

                // Get Resource
                string resourceCurr = mainDataWorksheet.UsedRange[r, resourceColumnIndex].Value.ToString();

                // Get Period
                DateTime periodCurrent = DateTime.FromOADate((double)mainDataWorksheet.UsedRange[r, periodColumnIndex].Value);

                // Get Resource Type
                ResourceType resourceTypeCurrent = GetResourceType(mainDataWorksheet.UsedRange[r, resourceTypeColIdx].Value.ToString());

                // Update min and max dates
                if (periodCurrent < actReport.StartPeriod)
                    actReport.StartPeriod = periodCurrent;
                // StartPeriod and EndPeriod are compared against fresh values of a new
                // ActivityReport; the year span written to the sheet comes from these two
                // extremes.
                if (periodCurrent > actReport.EndPeriod)
                    actReport.EndPeriod = periodCurrent;
                // Set Cost Object
                if (actReport.CostObjectName == string.Empty && mainDataWorksheet.UsedRange[r, costObjectColIdx].Value != null)
                    actReport.CostObjectName = mainDataWorksheet.UsedRange[r, costObjectColIdx].Value.ToString();
                // Set Activity Name
                if (actReport.ActivityName == string.Empty && mainDataWorksheet.UsedRange[r, actColIdx].Value != null)
                    actReport.ActivityName = mainDataWorksheet.UsedRange[r, actColIdx].Value.ToString();
                // Set Activity Description
                if (actReport.ActivityDescription == string.Empty && mainDataWorksheet.UsedRange[r, actDescrColIdx].Value != null)
                    actReport.ActivityDescription = mainDataWorksheet.UsedRange[r, actDescrColIdx].Value.ToString();
                // Set Input Name
                if (actReport.InputName == string.Empty && inputNameColumnIndex != -1 && mainDataWorksheet.UsedRange[r, inputNameColumnIndex].Value != null)
                    actReport.InputName = mainDataWorksheet.UsedRange[r, inputNameColumnIndex].Value.ToString();
                // Set Input Value
                if (actReport.InputValue == null && inputValueColumnIndex != -1 && mainDataWorksheet.UsedRange[r, inputValueColumnIndex].Value != null)
                    actReport.InputValue = mainDataWorksheet.UsedRange[r, inputValueColumnIndex].Value.ToString();

                // Only the first row index seen for each resource type and resource pair is kept;
                // AddSensitivityData later reads that resource's equation from this row.
                ResourceTypeResourceKey resourceTypeResourceKey = new ResourceTypeResourceKey(resourceTypeCurrent, resourceCurr);
                if (!actReport.ResourceToRowIndexDict.ContainsKey(resourceTypeResourceKey))
                    actReport.ResourceToRowIndexDict.Add(resourceTypeResourceKey, r);

                // rowInAddress is the one-based worksheet row, so the ranges built from it can be
                // used directly in A1-style formulas, e.g. index r = 4 gives row 5.
                UpdateActivityByYearDict(actRowsByResourceTypeResourceYear, rowInAddress, resourceTypeCurrent, resourceCurr, periodCurrent.Year);
            }

            // Add activity worksheet for the last Activity Id
            if (activityWorksheetName != string.Empty)
            {
                actReport.ActivityId = activityWorksheetName;
                AddActivityWorksheet(actRowsByResourceTypeResourceYear, actReport);
            }
        }

        /// <summary>
        /// For the current activity, fill in a dictionary that maps the Activity Id & Resource to a tuple of the start and end rows 
        /// that correspond to the rows in the worksheet.
        /// </summary>
        private void FillActivityIdToRowIndexDict()
        {
            // Get Worksheet Main Data
            IWorksheet mainDataWorksheet = _reportDataSource.GetWorksheet(NameDefinition.WorksheetMainData);
            if (mainDataWorksheet == null)
                return;

            // Only the pair dictionary is cleared; the per-activity dictionary keeps entries from
            // earlier calls and is only extended.
            _reportDataSource.ActivityIdResourceIdToRowIndexesDict.Clear();

            int actIdColumnIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.ActivityID].Index;
            int resourceIdColumnIndex = _reportDataSource.MainDataColumnAddressDict[NameDefinition.ResourceID].Index;

            for (int r = 1; r < mainDataWorksheet.UsedRange.RowCount; r++)
            {
                // Address of the current row is row index + 1 since there is a header row
                int rowInAddress = r + 1;

                string actIdCurr = mainDataWorksheet.UsedRange[r, actIdColumnIndex].Value.ToString();
                string actResourceCurr = mainDataWorksheet.UsedRange[r, resourceIdColumnIndex].Value.ToString();

                // Key will be Activity Id and Resource odered as in dictionary
                ActivityIdResourceIdKey key = new Tuple<string, string>(actIdCurr, actResourceCurr);
                // EndRow is overwritten with the latest row, so the range is contiguous only when
                // rows for the same key are adjacent; any rows in between would fall inside the
                // range.
                if (_reportDataSource.ActivityIdResourceIdToRowIndexesDict.ContainsKey(key))
                {
                    _reportDataSource.ActivityIdResourceIdToRowIndexesDict[key].EndRow = rowInAddress;
                }
                else
                {
                    StartEndRow startEndRow = new StartEndRow();
                    startEndRow.StartRow = rowInAddress;
                    startEndRow.EndRow = rowInAddress;
                    _reportDataSource.ActivityIdResourceIdToRowIndexesDict.Add(key, startEndRow);
                }

                if (_reportDataSource.ActivityIdToRowIndexesDict.ContainsKey(actIdCurr))
                {
                    _reportDataSource.ActivityIdToRowIndexesDict[actIdCurr].EndRow = rowInAddress;
                }
                else
                {
                    StartEndRow startEndRow = new StartEndRow();
                    startEndRow.StartRow = rowInAddress;
                    startEndRow.EndRow = rowInAddress;
                    _reportDataSource.ActivityIdToRowIndexesDict.Add(actIdCurr, startEndRow);
                }
            }
        }

        /// <summary>
        /// Given the first and last rows of an activity, fill a dictionary that groups by period with rows corresponding to that period.
        /// </summary>
        /// <param name="actByYearDict">dictionary to be filled with resource periods start and end rows</param>
        /// <param name="rowInAddress">row number in mainDataWorksheet - mainDataWorksheet.UsedRange has an offset of 1 for header row</param>
        /// <param name="resourceType">labor or direct cost</param>
        /// <param name="resource">name of resource</param>
        /// <param name="periodYear">year of period in row</param>
        private void UpdateActivityByYearDict(Dictionary<ResourceTypeResourceYearKey, StartEndRow> actByYearDict, int rowInAddress, ResourceType resourceType, string resource, int periodYear)
        {
            ResourceTypeResourceYearKey key = new ResourceTypeResourceYearKey(resourceType, resource, periodYear);
            // Start and end track the smallest and largest row seen for the key, so the range
            // covers every row of that resource and year, plus any other rows lying between them.
            if (!actByYearDict.ContainsKey(key))
            {
                StartEndRow startEndRow = new StartEndRow();
                startEndRow.StartRow = rowInAddress;
                startEndRow.EndRow = rowInAddress;
                actByYearDict.Add(key, startEndRow);
            }
            else
            {
                StartEndRow startEndRow = actByYearDict[key];
                if (rowInAddress < startEndRow.StartRow)
                    startEndRow.StartRow = rowInAddress;
                if (rowInAddress > startEndRow.EndRow)
                    startEndRow.EndRow = rowInAddress;
            }
        }

        /// <summary>
        /// Add the Activity worksheet to the workbook.
        /// </summary>
        /// <param name="actByYearDict">dictionary with (resource type, resource, year) key and the start and end rows in the main data worksheet as value</param>
        /// <param name="actReport">activity report</param>
        private void AddActivityWorksheet(Dictionary<ResourceTypeResourceYearKey, StartEndRow> actByYearDict, ActivityReport actReport)
        {
            if (actByYearDict == null)
                return;

            // Get Worksheet Main Data
            IWorksheet mainDataWorksheet = _reportDataSource.GetWorksheet(NameDefinition.WorksheetMainData);
            if (mainDataWorksheet == null)
                return;

            string hoursColumnName = _reportDataSource.MainDataColumnAddressDict[NameDefinition.Hours].Name;
            string costColumnName = _reportDataSource.MainDataColumnAddressDict[NameDefinition.Cost].Name;
            string directCostColumnName = _reportDataSource.MainDataColumnAddressDict[NameDefinition.DirectCost].Name;

            // Add worksheet and name it the Activity Id
            IWorksheet workSheet = _reportDataSource.Workbook.Worksheets.Add();
            // The sheet takes the Activity Id as its name, so the Id must satisfy the workbook's
            // sheet name rules and be unique within the workbook.
            workSheet.Name = actReport.ActivityId;

            // Cost Objec Name label
            workSheet.Cells["A1"].Value = NameDefinition.Proposal + ":";
            // RFQ Name label
            workSheet.Cells["C1"].Value = NameDefinition.ProposalNumber + ":";
            // Date label
            workSheet.Cells["A2"].Value = NameDefinition.RFQRef + ":";
            // RFQ Number label
            workSheet.Cells["C2"].Value = NameDefinition.Date + ":";
            // Proposal Manager label
            workSheet.Cells["A3"].Value = NameDefinition.ProposalManager + ":";
            // Time label
            workSheet.Cells["C3"].Value = NameDefinition.Time + ":";
            // Rate tables
            workSheet.Cells["A4"].Value = NameDefinition.RateTables + ":";
            // Page
            workSheet.Cells["C4"].Value = NameDefinition.Page + ":";
            // Cost Object
            workSheet.Cells["A6"].Value = NameDefinition.CostObjectName ?? "";
            workSheet.Cells["B6"].Value = actReport.CostObjectName;
            // Activity Name
            workSheet.Cells["A7"].Value = NameDefinition.ActivityName;
            workSheet.Cells["B7"].Value = actReport.ActivityName;
            // Description
            workSheet.Cells["A8"].Value = NameDefinition.ActivityDescription;
            workSheet.Cells["B8"].Value = actReport.ActivityDescription;
            // Full Disclosure
            workSheet.Cells["B10"].Value = NameDefinition.FullDisclosure;
            // Period of Performance (PoP)
            workSheet.Cells["C10"].Value = NameDefinition.PeriodOfPerformance + ":";
            // Fiscal year
            workSheet.Cells["C11"].Value = NameDefinition.FiscalYear + ":";
            // Activity Id
            workSheet.Cells["A12"].Value = NameDefinition.ActivityID + ":" + actReport.ActivityId;

            int startYear = actReport.StartPeriod.Year;
            int endYear = actReport.EndPeriod.Year;
            // Row and column indexes here are zero-based, so index 12 is worksheet row 13; the
            // labels above use A1 addresses instead.
            const int PeriodFirstRow = 12;
            int colIndex = 1;
            Dictionary<int, int> yearIndexDict = new Dictionary<int, int>();   // key: year, value: year column index
            // Each year takes two columns, hours then cost, starting at column index 1; e.g. 2023
            // to 2025 gives indexes 1, 3 and 5, and the total pair starts at 7.
            for (int year = startYear; year <= endYear; year++)
            {
                yearIndexDict.Add(year, colIndex);
                workSheet.Cells[PeriodFirstRow, colIndex].Value = year;
                workSheet.Cells[PeriodFirstRow, colIndex].Font.Bold = true;
                workSheet.Cells[PeriodFirstRow, colIndex].HorizontalAlignment = HAlign.Center;
                workSheet.Range[PeriodFirstRow, colIndex, PeriodFirstRow, colIndex + 1].Merge();
                colIndex += 2;
            }
            workSheet.Cells[PeriodFirstRow, colIndex].Value = NameDefinition.Total;
            workSheet.Range[PeriodFirstRow, colIndex, PeriodFirstRow, colIndex + 1].Merge();
            workSheet.Cells[PeriodFirstRow, colIndex].Font.Bold = true;
            workSheet.Cells[PeriodFirstRow, colIndex].HorizontalAlignment = HAlign.Center;
            colIndex += 2;

            // Resource and Description
            int currentRow = PeriodFirstRow + 1;
            colIndex = 0;
            workSheet.Cells[currentRow, colIndex].Value = NameDefinition.Resource + " - " + NameDefinition.Description;
            colIndex++;
            for (int year = startYear; year <= endYear; year++)
            {
                // These should always be in limits
                workSheet.Cells[currentRow, colIndex].Value = NameDefinition.HrsUnits;
                workSheet.Cells[currentRow, colIndex].HorizontalAlignment = HAlign.Center;
                workSheet.Cells[currentRow, colIndex + 1].Value = NameDefinition.Cost;
                workSheet.Cells[currentRow, colIndex + 1].HorizontalAlignment = HAlign.Right;
                colIndex += 2;
            }
            workSheet.Cells[currentRow, colIndex].Value = NameDefinition.HrsUnits;
            workSheet.Cells[currentRow, colIndex].HorizontalAlignment = HAlign.Center;
            workSheet.Cells[currentRow, colIndex + 1].Value = NameDefinition.Cost;
            workSheet.Cells[currentRow, colIndex + 1].HorizontalAlignment = HAlign.Right;
            colIndex += 2;

            // Add Resource Totals per Year 
            currentRow++;
            List<int> sumOfActRowsWorksheetRows = new List<int>();
            // ToLookup keeps the order in which keys were first added, which follows the main data
            // row order, so group and resource order on the sheet match the source data.
            foreach (var grouping in actByYearDict.ToLookup(r => r.Key.Item1))   // Group By Resource Type
            {
                workSheet.Cells[currentRow, 0].Value = grouping.Key.ToString();
                workSheet.Cells[currentRow, 0].Font.Bold = true;
                int resourceTypeRow = currentRow + 1;
                List<string> resourcesAdded = new List<string>();
                foreach (var annualResourceHours in grouping)   // Each annual resource hours is a separate row
                {
                    // Assumes that master data is grouped by resource type, resource, year 
                    string res = annualResourceHours.Key.Item2;
                    int yr = annualResourceHours.Key.Item3;
                    // The row pointer is advanced only when a new resource appears, so all years
                    // of one resource share a row as long as its keys arrive together.
                    if (resourcesAdded.Count == 0)
                    {
                        // First time going through group
                        resourcesAdded.Add(res);
                        currentRow++;
                        workSheet.Cells[currentRow, 0].Value = res;
                    }
                    // A resource already listed but appearing again after another one would write
                    // into the current row, so the grouping order assumed above must hold.
                    if (!resourcesAdded.Contains(res))
                    {
                        // no more annual hours for previous resource
                        AddTotalColumns(workSheet, currentRow, actReport, yearIndexDict);
                        // Add new resource and set as value of first column
                        resourcesAdded.Add(res);
                        currentRow++;
                        workSheet.Cells[currentRow, 0].Value = res;
                    }

                    // Get row values
                    StartEndRow value = annualResourceHours.Value;
                    List<string> hoursSumRanges = new List<string>();
                    List<string> costSumRanges = new List<string>();
                    string costColumnNameToSum = costColumnName;
                    // Check if Cost or Direct Cost based on resource type
                    if (grouping.Key == ResourceType.Direct)
                        costColumnNameToSum = directCostColumnName;

                    // Build strings to sum all hours of an activity & resource for a year
                    string sumRangeHours = $"'{mainDataWorksheet.Name}'!{hoursColumnName}{value.StartRow}:{hoursColumnName}{value.EndRow}";
                    hoursSumRanges.Add(sumRangeHours);
                    string sumRangeCost = $"'{mainDataWorksheet.Name}'!{costColumnNameToSum}{value.StartRow}:{costColumnNameToSum}{value.EndRow}";
                    costSumRanges.Add(sumRangeCost);
                    // Build strings ready to add to the cell
                    string sumStringHours = string.Join(",", hoursSumRanges);
                    string resourceHoursYearSumRange = "=SUM(" + sumStringHours + ")";
                    string sumStringCost = string.Join(",", costSumRanges);
                    string resourceCostYearSumRange = "=SUM(" + sumStringCost + ")";
                    // Add values to the cell corresponding to the year
                    int colIdx = yearIndexDict[yr];
                    workSheet.Cells[currentRow, colIdx].Value = resourceHoursYearSumRange;
                    workSheet.Cells[currentRow, colIdx].HorizontalAlignment = HAlign.Right;
                    workSheet.Cells[currentRow, colIdx + 1].Value = resourceCostYearSumRange;
                    workSheet.Cells[currentRow, colIdx + 1].NumberFormat = CurrencyFormat;
                    workSheet.Cells[currentRow, colIdx + 1].HorizontalAlignment = HAlign.Right;
                }
                // No more grouping add last totals
                AddTotalColumns(workSheet, currentRow, actReport, yearIndexDict);
                currentRow++;

                // Sum resource hours over time period
                // Total of Group
                workSheet.Cells[currentRow, 0].Value = " " + NameDefinition.Total + " " + grouping.Key.ToString();
                const int RowMetaRealtive = 1;
                // resourceTypeRow is zero-based while the formulas use one-based rows, so adding 1
                // gives the address of the first resource row; the end address currentRow is the
                // last resource row because the total row index is zero-based.
                int resourceTypeGroupingFirstRow = resourceTypeRow + RowMetaRealtive;
                for (int year = startYear; year <= endYear; year++)
                {
                    int colIdx = yearIndexDict[year];
                    string colNameHours = CommonUtilities.Worksheet.GetColumnNameFromAddress(workSheet.Cells[currentRow, colIdx].Address);
                    // e.g. a group title at index 14 with resources at 15 to 17 and the total at
                    // 18 gives SUM(B16:B18), which covers exactly the three resource rows.
                    workSheet.Cells[currentRow, colIdx].Value = $"=SUM({colNameHours}{resourceTypeGroupingFirstRow}:{colNameHours}{currentRow})";
                    workSheet.Cells[currentRow, colIdx].HorizontalAlignment = HAlign.Right;
                    int colIdxPlusOne = colIdx + 1;
                    string colNameCost = CommonUtilities.Worksheet.GetColumnNameFromAddress(workSheet.Cells[currentRow, colIdxPlusOne].Address);
                    workSheet.Cells[currentRow, colIdxPlusOne].Value = $"=SUM({colNameCost}{resourceTypeGroupingFirstRow}:{colNameCost}{currentRow})";
                    workSheet.Cells[currentRow, colIdxPlusOne].NumberFormat = CurrencyFormat;
                    workSheet.Cells[currentRow, colIdxPlusOne].HorizontalAlignment = HAlign.Right;
                }
                const int RowTotalRelative = 2;
                const int RowTotalOffset = 1;

                //Add column totals
                int firstColeTotalCol = yearIndexDict[endYear] + RowTotalRelative;
                int secondTotalCol = firstColeTotalCol + RowTotalOffset; 
                string firstTotalVoeName = CommonUtilities.Worksheet.GetColumnNameFromAddress(workSheet.Cells[currentRow, firstColeTotalCol].Address);
                workSheet.Cells[currentRow, firstColeTotalCol].Value = $"=SUM({firstTotalVoeName}{resourceTypeGroupingFirstRow}:{firstTotalVoeName}{currentRow})";
                workSheet.Cells[currentRow, firstColeTotalCol].HorizontalAlignment = HAlign.Right;
                string secondTotalVoeName = CommonUtilities.Worksheet.GetColumnNameFromAddress(workSheet.Cells[currentRow, secondTotalCol].Address);
                workSheet.Cells[currentRow, secondTotalCol].Value = $"=SUM({secondTotalVoeName}{resourceTypeGroupingFirstRow}:{secondTotalVoeName}{currentRow})";
                workSheet.Cells[currentRow, secondTotalCol].NumberFormat = CurrencyFormat;
                workSheet.Cells[currentRow, secondTotalCol].HorizontalAlignment = HAlign.Right;
                // The zero-based index of each group total row is stored; the Total Cost row later
                // adds 1 to address it.
                sumOfActRowsWorksheetRows.Add(currentRow);

                currentRow++;
            }

            // Get list of activites per year -> from main data source
            Dictionary<int, List<int>> actRowsByYearDict = new Dictionary<int, List<int>>();
            // Rows are gathered separately per year so burdening sums only reference cells of this
            // activity and year.
            for (int year = startYear; year <= endYear; year++)
            {
                EnumerableRowCollection<DataRow> actRowsEnumerable = _reportDataSource.MainDataTable.AsEnumerable()
                    .Where(r => r.Field<string>(NameDefinition.ActivityID) == actReport.ActivityId && r.Field<DateTime>(NameDefinition.Period).Year == year);
                if (actRowsEnumerable.Any())
                {
                    List<int> actRows = new List<int>();
                    foreach (DataRow actRow in actRowsEnumerable)
                    {
                        // IndexOf gives a zero-based table position; adding 2 skips the header and
                        // converts to a one-based row, assuming table rows match worksheet rows
                        // one to one.
                        actRows.Add(_reportDataSource.MainDataTable.Rows.IndexOf(actRow) + 2);
                    }
                    actRowsByYearDict.Add(year, actRows);
                }
            }

            // BUrdening costs title
            workSheet.Cells[currentRow, 0].Value = NameDefinition.BurdeningCosts ?? "";
            workSheet.Cells[currentRow, 0].Font.Bold = true;
            // Add cost elements
            currentRow++;
            // costElementFirstRow and costElementLastRow are zero-based, hence the +1 in the total
            // formula; the last one is taken before the fee row, so the fee line is inside the
            // summed range.
            int costElementFirstRow = currentRow;
            AddBurdeningCost(workSheet, actReport, actRowsByYearDict, yearIndexDict, currentRow, mainDataWorksheet.Name, NameDefinition.FringeCost);
            currentRow++;
            AddBurdeningCost(workSheet, actReport, actRowsByYearDict, yearIndexDict, currentRow, mainDataWorksheet.Name, NameDefinition.OverheadCost);
            currentRow++;
            AddBurdeningCost(workSheet, actReport, actRowsByYearDict, yearIndexDict, currentRow, mainDataWorksheet.Name, NameDefinition.OvertimeCost);
            currentRow++;
            AddBurdeningCost(workSheet, actReport, actRowsByYearDict, yearIndexDict, currentRow, mainDataWorksheet.Name, NameDefinition.MaterialBurdenCost);
            currentRow++;
            AddBurdeningCost(workSheet, actReport, actRowsByYearDict, yearIndexDict, currentRow, mainDataWorksheet.Name, NameDefinition.GA);
            currentRow++;
            AddBurdeningCost(workSheet, actReport, actRowsByYearDict, yearIndexDict, currentRow, mainDataWorksheet.Name, NameDefinition.COM);
            currentRow++;
            int costElementLastRow = currentRow;
            AddBurdeningCost(workSheet, actReport, actRowsByYearDict, yearIndexDict, currentRow, mainDataWorksheet.Name, NameDefinition.FeeOrProfit);
            currentRow++;

            // The burdening total row is added to the rows that make up the Total Cost row, next
            // to each group total.
            sumOfActRowsWorksheetRows.Add(currentRow);

            // Add totals
            workSheet.Cells[currentRow, 0].Value = NameDefinition.Total + " " + NameDefinition.BurdeningCosts;
            for (int year = startYear; year <= endYear; year++)
            {
                int colIdx = yearIndexDict[year] + 1;
                string colName = CommonUtilities.Worksheet.GetColumnNameFromAddress(workSheet.Cells[currentRow, colIdx].Address);
                // Only cost columns get a burdening total; hours columns stay empty, which
                // AddTotalColumns reads as zero.
                workSheet.Cells[currentRow, colIdx].Value = $"=SUM({colName}{costElementFirstRow + 1}:{colName}{costElementLastRow + 1})";
                workSheet.Cells[currentRow, colIdx].NumberFormat = CurrencyFormat;
                workSheet.Cells[currentRow, colIdx].HorizontalAlignment = HAlign.Right;
            }
            AddTotalColumns(workSheet, currentRow, actReport, yearIndexDict);
            currentRow++;

            //Add column totals
            workSheet.Cells[currentRow, 0].Value = NameDefinition.TotalCost ?? "";
            workSheet.Cells[currentRow, 0].Font.Bold = true;
            for (int year = startYear; year <= endYear; year++)
            {
                int colIdx = yearIndexDict[year] + 1;
                string colName = CommonUtilities.Worksheet.GetColumnNameFromAddress(workSheet.Cells[currentRow, colIdx].Address);
                List<string> toSum = new List<string>();
                // Total Cost adds only the listed total rows, one cell per row, so individual
                // resource and burden rows are never counted twice.
                foreach (int colIdxPos in sumOfActRowsWorksheetRows)
                {
                    toSum.Add($"{colName}{colIdxPos + 1}");
                }
                string cellRangesToSum = string.Join(",", toSum);
                workSheet.Cells[currentRow, colIdx].Value = "=SUM(" + cellRangesToSum + ")";
                workSheet.Cells[currentRow, colIdx].NumberFormat = CurrencyFormat;
                workSheet.Cells[currentRow, colIdx].HorizontalAlignment = HAlign.Right;
            }
            AddTotalColumns(workSheet, currentRow, actReport, yearIndexDict);
            currentRow++;

            // Add CER Activity Equation Sensitivity Info
            AddSensitivityData(mainDataWorksheet, workSheet, actReport);
        }

        /// <summary>
        /// Add total year columns to a row in a worksheet.
        /// </summary>
        /// <param name="ws">worksheet</param>
        /// <param name="row">row index of worksheet</param>
        /// <param name="yearIndexDict">key: year, value: year column index</param>
        private void AddTotalColumns(IWorksheet ws, int row, ActivityReport activityReport, Dictionary<int, int> yearIndexDict)
        {
            int startYear = activityReport.StartPeriod.Year;
            int endYear = activityReport.EndPeriod.Year;

            // Start after period years
            int hrsUnitsTotalColIdx = yearIndexDict[endYear] + 2;
            int costTotalColIdx = hrsUnitsTotalColIdx + 1;

            List<string> hrsUnitsRanges = new List<string>();
            List<string> costRanges = new List<string>();
            // rowToSum converts the zero-based row index to a one-based address; e.g. index 15
            // with years at B and D gives SUM(B16,D16) for hours.
            int rowToSum = row + 1;
            for (int year = startYear; year <= endYear; year++)
            {
                int hrsUnitsColIdx = yearIndexDict[year];   // Left column of year is Hours/Units column
                string hrsUnitsColName = CommonUtilities.Worksheet.GetColumnNameFromAddress(ws.Cells[row, hrsUnitsColIdx].Address);
                string hrsUnitsRange = $"{hrsUnitsColName}{rowToSum}";
                hrsUnitsRanges.Add(hrsUnitsRange);
                int costColIdx = hrsUnitsColIdx + 1;       // Right column of year is Cost column
                string costColName = CommonUtilities.Worksheet.GetColumnNameFromAddress(ws.Cells[row, costColIdx].Address);
                string costRange = $"{costColName}{rowToSum}";
                costRanges.Add(costRange);
            }
            string hoursUnitsToSum = string.Join(",", hrsUnitsRanges);
            ws.Cells[row, hrsUnitsTotalColIdx].Value = "=SUM(" + hoursUnitsToSum + ")";
            ws.Cells[row, hrsUnitsTotalColIdx].HorizontalAlignment = HAlign.Right;
            string costToSum = string.Join(",", costRanges);
            ws.Cells[row, costTotalColIdx].Value = "=SUM(" + costToSum + ")";
            ws.Cells[row, costTotalColIdx].NumberFormat = CurrencyFormat;
            ws.Cells[row, costTotalColIdx].HorizontalAlignment = HAlign.Right;
        }

        /// <summary>
        /// Add total Hrs/Units and Cost
        /// </summary>
        /// <param name="ws">current worksheet</param>
        /// <param name="activityReport">activity report</param>
        /// <param name="actRowsByYearDict">Dictionary where key = year and value = list of rows in main data worksheet for the activity and year</param>
        /// <param name="yearIndexDict">dictionary key = year, value = column index of Year header</param>
        /// <param name="row">current row in the current worksheet</param>
        /// <param name="mainWorksheetName">name of the main data worksheet</param>
        /// <param name="burdenName">name of the burden</param>
        private void AddBurdeningCost(IWorksheet ws, ActivityReport activityReport, Dictionary<int, List<int>> actRowsByYearDict, Dictionary<int, int> yearIndexDict, int row, string mainWorksheetName, string burdenName)
        {
            int startYear = activityReport.StartPeriod.Year;
            int endYear = activityReport.EndPeriod.Year;

            ws.Cells[row, 0].Value = burdenName ?? "";
            ws.Cells[row, 0].NumberFormat = CurrencyFormat;

            // The burden column's position in the data table is used as a column index on this
            // sheet only to get a column letter, so it points to the right main data column only
            // when table and worksheet column order agree; a missing column returns -1.
            int burdenColIndex = _reportDataSource.MainDataTable.Columns.IndexOf(burdenName);
            string burdenColName = CommonUtilities.Worksheet.GetColumnNameFromAddress(ws.Cells[row, burdenColIndex].Address);

            for (int year = startYear; year <= endYear; year++)
            {
                // Years without rows for this activity leave the cost cell blank rather than
                // writing an empty SUM.
                if (actRowsByYearDict.ContainsKey(year))
                {
                    List<string> burdenCellRanges = new List<string>();
                    foreach (int value in actRowsByYearDict[year])
                        burdenCellRanges.Add($"'{mainWorksheetName}'!{burdenColName}{value}");
                    string burdenCellsToSum = string.Join(",", burdenCellRanges);
                    int colIdx = yearIndexDict[year] + 1;       // Right column of year is cost column
                    IRange cell = ws.Cells[row, colIdx];
                    cell.Value = "=SUM(" + burdenCellsToSum + ")";
                    cell.NumberFormat = CurrencyFormat;
                    cell.HorizontalAlignment = HAlign.Right;
                }
            }
            AddTotalColumns(ws, row, activityReport, yearIndexDict);
        }

        /// <summary>
        /// Copy sensitivity info from the row for the activity to the bottom of the worksheet.
        /// </summary>
        /// <param name="mainDataWorksheet">main data worksheet</param>
        /// <param name="ws">activity worksheet</param>
        /// <param name="activityReport">activity report</param>
        private void AddSensitivityData(IWorksheet mainDataWorksheet, IWorksheet ws, ActivityReport activityReport)
        {
            if (!_reportConfiguration.HasCERColumns() || mainDataWorksheet == null || ws == null || activityReport == null)
                return;

            int equationColIdx = _reportDataSource.MainDataColumnAddressDict[NameDefinition.Equation].Index;

            // Copy data
            int currentRow = ws.UsedRange.RowCount + 1;
            // Activity Input Name
            ws.Cells[currentRow, 0].Value = NameDefinition.InputName;
            ws.Cells[currentRow, 1].Value = activityReport.InputName;
            currentRow++;
            // Activity Input Value
            ws.Cells[currentRow, 0].Value = NameDefinition.InputValue;
            ws.Cells[currentRow, 1].Value = activityReport.InputValue;
            currentRow = currentRow + 2;

            // One name and equation pair is written per resource, with a blank row after each.
            foreach (var keyValuePair in activityReport.ResourceToRowIndexDict)
            {
                ws.Cells[currentRow, 0].Value = NameDefinition.ResourceName;
                ws.Cells[currentRow, 1].Value = keyValuePair.Key.Item2;
                currentRow++;
                ws.Cells[currentRow, 0].Value = NameDefinition.Equation;
                // keyValuePair.Value is the used-range row index, so reading it through Cells
                // matches only when the used range starts in row 1.
                ws.Cells[currentRow, 1].Value = mainDataWorksheet.Cells[keyValuePair.Value, equationColIdx].Value;
                currentRow = currentRow + 2;
            }
        }

        #endregion
    }
}

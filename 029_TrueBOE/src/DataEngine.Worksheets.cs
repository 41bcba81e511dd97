/*
 * Builds a monthly direct-rate CSV from task resource rows and resource-mapping rows, fetches
 * planner grids as sparse (row, column, value) tuples and expands them into dense arrays,
 * compounds yearly escalation rates onto a cost, copies DataTables into SpreadsheetGear worksheets
 * and reads edited cells back, and derives the resource and activity mapping report tables. Every
 * method works through shared state in _reportDataSource (workbook, tables, lookup dictionaries)
 * and options in _reportConfiguration. CopyDataToMappingWorksheets fixes the order: create the
 * mapping sheet, read Labor and Cost back, add the structure sheet, build the resource report,
 * build the activity report from it, then hide zero-cost rows.
 */
using System;
using System.IO;
using System.Data;
using System.Linq;
using System.Data.OleDb;
using System.Reflection;
using System.Windows.Controls;
using SpreadsheetGear;
using SpreadsheetGear.Data;
using TrueBOE.Model;
using System.Collections.Generic;

namespace TrueBOE
{
    public partial class DataEngine
    {
        /// <summary>
        /// Runs in two passes: first it fills the caller-owned wbsResToPBSResRowDict, keyed by
        /// (mapping item ID, mapping item name, resource type), with per-month lists of (main data
        /// row index, percentage); then it turns each entry into one quoted CSV line. Keys already
        /// in the dictionary are never overwritten, so it keeps entries from earlier calls. Both
        /// passes run even when the BelroTixExportDDR option is off; only the file write is
        /// skipped.
        /// </summary>
        private void ExportBelroTixDirectRateFile(string drrFileName, TruePlanningApi_16_4.Project project, Dictionary<Tuple<string, string, string>, SortedDictionary<DateTime, List<Tuple<int, double>>>> wbsResToPBSResRowDict, ref string errorMessage)
        {        
            List<string> drrFileLines = new List<string>();

            foreach (var task in _reportDataSource.Tasks)
            {
                foreach (DataRow resRow in task.ResRows)
                {
                    // Resource rows whose mapping item ID has no entry in the mapping dictionary
                    // add nothing to the file.
                    string mappingItemId = resRow[TrueBOE.Model.NameDefinition.MappingItemID].ToString();

                    if (_reportDataSource.ResourceMappingDataMappingItemIdToRowsDict.ContainsKey(mappingItemId))
                    {
                        List<DataRow> resourceMappingRows = _reportDataSource.ResourceMappingDataMappingItemIdToRowsDict[mappingItemId];

                        // Skipping empty lists also matters because First, Min and Max below would
                        // throw InvalidOperationException on an empty sequence.
                        if (resourceMappingRows.Count == 0)
                        {
                            continue;
                        }

                        string mappingItemName = resourceMappingRows.First()[TrueBOE.Model.NameDefinition.MappingItemName].ToString();

                        SortedDictionary<DateTime, List<Tuple<int, double> >> drMonthly = new SortedDictionary<DateTime, List<Tuple<int, double>>>();
                        // The month span runs from the earliest StartDate to the latest EndDate
                        // over all mapping rows for this item; the casts need non-null DateTime
                        // cells.
                        DateTime minDate = resourceMappingRows.Min(r => (DateTime)r[TrueBOE.Model.NameDefinition.StartDate]);
                        DateTime maxDate = resourceMappingRows.Max(r=>(DateTime)r[TrueBOE.Model.NameDefinition.EndDate]);

                        int cnt = CommonUtilities.NumberOfMonths(minDate, maxDate, true);

                        List<string> resourceTypes = resourceMappingRows.Select(o => o.Field<string>(TrueBOE.Model.NameDefinition.ResourceType)).Distinct().ToList(); 

                        // Only the first conflicting mapping item is reported, because the message
                        // is set only while errorMessage is still empty; the export still
                        // continues with the first type.
                        if (errorMessage == string.Empty && resourceTypes.Count > 1)
                        {
                            errorMessage = GenereateResourceTypesErrorMessage(resourceTypes, mappingItemId, mappingItemName);                            
                        }

                        string resourceType = resourceTypes[0];
                        Tuple<string, string, string> key = new Tuple<string, string, string>(mappingItemId, mappingItemName, resourceType);
                        
                        //If the same cost element is repeated, find ID, Name and Type and skip
                        if (!wbsResToPBSResRowDict.ContainsKey(key))
                        {                                                        
                            drMonthly.Clear();

                            // Each mapping row adds one entry per matched month, so a month's list
                            // can hold several resources, each weighted by its own
                            // PercentageAssigned.
                            foreach (var resourceMappingRow in resourceMappingRows)
                            {
                                string resourceId = resourceMappingRow[TrueBOE.Model.NameDefinition.ResourceID].ToString();
                                double percentageAssigned = Convert.ToDouble(resourceMappingRow[TrueBOE.Model.NameDefinition.PercentageAssigned]);

                                for (int i = 0; i < cnt; i++)
                                {
                                    // AddMonths keeps minDate's day of month, so a month counts
                                    // only when the main data dictionary has exactly that DateTime
                                    // for the resource; for example, a span starting on the 15th
                                    // looks up the 15th of every later month.
                                    DateTime date = minDate.AddMonths(i);

                                    Tuple<string, DateTime> tuple = new Tuple<string, DateTime>(resourceId, date);

                                    if (_reportDataSource.MainDataResourceIdPeriodTupleToRowIndexDict.ContainsKey(tuple))
                                    {
                                        int index = _reportDataSource.MainDataResourceIdPeriodTupleToRowIndexDict[tuple];

                                        DataRow row = _reportDataSource.MainDataTable.Rows[index];

                                        Tuple<int, double> indexPercentTuple = new Tuple<int, double>(index, percentageAssigned);

                                        if(drMonthly.ContainsKey(date))
                                        {
                                            drMonthly[date].Add(indexPercentTuple);
                                        } 
                                        else
                                        {
                                            List<Tuple<int, double>> list = new List<Tuple<int, double>>();
                                            list.Add(indexPercentTuple);
                                            drMonthly.Add(date, list);
                                        }
                                    }                                  
                                }
                            }

                            if (drMonthly.Count != 0)
                            {
                                wbsResToPBSResRowDict.Add(key, drMonthly);
                            }
                        }
                    }
                }

            }

            //Write direct rate file
            foreach (var kvp in wbsResToPBSResRowDict)
            {
                string levelTwo = kvp.Key.Item1;
                string activity = kvp.Key.Item2;
                string type = kvp.Key.Item3;
                SortedDictionary<DateTime, List<Tuple<int, double>>> drMonthly = kvp.Value;

                // The SortedDictionary lists months in ascending order, so the rates come out
                // chronologically starting at startDate; months with no matched main data row get
                // no rate column at all.
                List<double> directRates = new List<double>();                                                              
                
                foreach (var item in drMonthly)
                {
                    DateTime month = item.Key;
                    double cost = 0;
                    double hours = 0;

                    // Cost and hours are summed as value times percentage. Example: rows with
                    // DirectCost 1000 and 500, Hours 10 and 10, percentages 1.0 and 0.5 give cost
                    // 1250 and hours 15, so the Labor rate is 1250 / 15 ≈ 83.33.
                    foreach (var tuple in item.Value)
                    {
                        int index = tuple.Item1;
                        double percentage = tuple.Item2;
                        DataRow row = _reportDataSource.MainDataTable.Rows[index];

                        if (row[TrueBOE.Model.NameDefinition.DirectCost] != DBNull.Value)
                        {
                            cost += Convert.ToDouble(row[TrueBOE.Model.NameDefinition.DirectCost]) * percentage;
                        }

                        if (type == TrueBOE.Model.NameDefinition.Labor && row[TrueBOE.Model.NameDefinition.Hours] != DBNull.Value)
                        {
                            hours += Convert.ToDouble(row[TrueBOE.Model.NameDefinition.Hours]) * percentage;
                        }
                    }

                    // Labor months store cost per hour, or 0 when no hours accrued. Every other
                    // type stores a flat 1 whatever its cost.
                    if (type == TrueBOE.Model.NameDefinition.Labor)
                    {
                        if (hours > 0)
                        {                            
                            directRates.Add(cost / hours);
                        }
                        else
                        {                            
                            directRates.Add(0);
                        }
                    }
                    else
                    {
                        directRates.Add(1);
                    }
                }

                string secondLevelCostObject = activity + "_" + TrueBOE.Model.NameDefinition.BurdenPool;
                string attribute = "Cost";

                // The attribute column reads "Hours" for labor items and "Cost" for every other
                // type.
                if (type == "Labor")
                {
                    attribute = "Hours";
                }

                // The total column is the sum of the monthly rates, not of costs. For example,
                // rates 80 and 85 give 165, and a non-labor item with three months gives 3.
                double monthlyTotal = directRates.Sum();
                string total = string.Empty;

                // ToShortDateString and the number formatting in string.Format both follow the
                // current culture, so the file text depends on the machine's regional settings.
                string startDate = drMonthly.Keys.First().ToShortDateString();

                // Column layout: activity name, type, activity name again, two empty fields,
                // activity name plus the BurdenPool suffix, attribute, rate sum, an empty total
                // field, start date, then one field per month rate.
                string columns = string.Format("\"{0}\",\"{1}\",\"{2}\",,,\"{3}\",\"{4}\",\"{5}\",\"{6}\",\"{7}\"", activity, type, activity, secondLevelCostObject, attribute, monthlyTotal, total, startDate);
                
                foreach (double rate in directRates)
                {
                    columns += string.Format(",\"{0}\"", rate);
                }

                drrFileLines.Add(columns);
            }

            // Returning here leaves wbsResToPBSResRowDict filled even though no file is written.
            if (_reportConfiguration.UserConfiguration.Options.BelroTixExportDDR == false)
            {
                return;
            }

            //Write Direct Rate File
            using (StreamWriter outputFile = new StreamWriter(drrFileName, false))
            {
                // The writer was opened with append set to false, so an existing file is replaced;
                // lines follow the enumeration order of wbsResToPBSResRowDict.
                foreach (string line in drrFileLines)
                {
                    outputFile.WriteLine(line);
                }
            }
        }


        /// <summary>
        /// Joins the types with commas inside a sentence that starts with "But". Example: types
        /// Labor and Material on item "1.2" named "Design" give "But more than one resource types (
        /// Labor,Material ) were mapped to the same WBS Item: 1.2 Design".
        /// </summary>
        private string GenereateResourceTypesErrorMessage(List<string> resourceTypes, string keyId, string wbsName)
        {
            string resourceTypesString= "";
            resourceTypesString = string.Join(",", resourceTypes);
            return "But more than one resource types ( " + resourceTypesString + " ) were mapped to the same WBS Item: " + keyId + " " + wbsName;             
        }

        /// <summary>
        /// Asks the planner's CWorksheetDataViewLogic engine for a grid with default options and
        /// expands its tuple list into a dense array with no header row. The project argument is
        /// only checked for null and is not passed into the grid options.
        /// </summary>
        public Object[,] GetWorksheetDataDumpFast(TruePlanningApi_16_4.Project project)
        {
            if (project == null)
                throw new Exception("GetWorksheetDataDump called when Project not open");

            string dataEngine = "CWorksheetDataViewLogic";

            // Create the GridOptions object
            TruePlanningApi_16_4.GridOptions gridOptions = _application.NewGridOptions(dataEngine);

            // Invoke the GetGridOptions method to populate the GridOptions object with 
            // default Grid settings values from the TruePlanner
            _application.GetGridOptions(gridOptions);

            // Use the GridOptions object to call the GetDataSet method
            TruePlanningApi_16_4.DataSet dataSet = _application.GetDataSet(gridOptions);
            // The first dimension of the row and column descriptor arrays gives the grid height
            // and width; the grid itself arrives as one tuple per row of the tuples array.
            Object[,] rowDescriptors = (Object[,])dataSet.GetRowDescriptor(0);
            Object[,] colDescriptors = (Object[,])dataSet.GetColumnDescriptor(0);
            Object[,] tuples = (Object[,])dataSet.GetGrid(0);

            int dim = tuples.GetLength(0);


            // Uses the count-based overload, so grid cell [r, c] holds the tuple at row r and
            // column c unshifted.
            Object[,] grid = ConvertTuplesToGrid(tuples, rowDescriptors.GetLength(0), colDescriptors.GetLength(0));

            return grid;
        }
     

        /// <summary>
        /// Same flow as GetWorksheetDataDumpFast but on the CProjectEscalationDataEngine, scoped by
        /// setting the ProjectToken feature to the project's ID. The result uses the header
        /// overload, so row 0 carries the column descriptors and data starts at row 1, which is the
        /// layout GetEscalatedCost expects.
        /// </summary>
        public Object[,] GetEscalationDataFast(TruePlanningApi_16_4.Project project)
        {
            if (project == null)
                throw new Exception("GetWorksheetDataDump called when Project not open");

            string dataEngine = "CProjectEscalationDataEngine";

            // Create the GridOptions object
            TruePlanningApi_16_4.GridOptions gridOptions = _application.NewGridOptions(dataEngine);

            gridOptions.SetFeatureValue("ProjectToken", project.Id);

            // Invoke the GetGridOptions method to populate the GridOptions object with 
            // default Grid settings values from the TruePlanner
            _application.GetGridOptions(gridOptions);

            // Use the GridOptions object to call the GetDataSet method
            TruePlanningApi_16_4.DataSet dataSet = _application.GetDataSet(gridOptions);
            Object[,] rowDescriptors = (Object[,])dataSet.GetRowDescriptor(0);
            Object[,] colDescriptors = (Object[,])dataSet.GetColumnDescriptor(0);
            Object[,] tuples = (Object[,])dataSet.GetGrid(0);

            int height = rowDescriptors.GetLength(0);
            int width = colDescriptors.GetLength(0);


            // Passing the descriptor array rather than its length picks the overload that adds a
            // header row.
            Object[,] grid = ConvertTuplesToGrid(tuples, height, colDescriptors);          

            return grid;
        }

        /// <summary>
        /// Each row of tupleGrid is read as [row index, column index, value]; rows with a null or
        /// empty value are skipped, so those cells stay null. Example: tuples (0,1,"A") and (2,0,5)
        /// in a 3×2 grid give cellGrid[0,1] = "A" and cellGrid[2,0] = 5. An index outside rowCnt or
        /// colCnt throws IndexOutOfRangeException.
        /// </summary>
        private Object[,] ConvertTuplesToGrid(Object[,] tupleGrid, int rowCnt, int colCnt)
        {
            Object[,] cellGrid = new object[rowCnt, colCnt];

            int numElements = tupleGrid.GetLength(0);
            for (int i = 0; i < numElements; i++)
            {
                if (tupleGrid[i, 2] != null && !string.IsNullOrEmpty(tupleGrid[i, 2].ToString()))
                {
                    int row = Convert.ToInt32(tupleGrid[i, 0]);
                    int col = Convert.ToInt32(tupleGrid[i, 1]);
                    cellGrid[row, col] = tupleGrid[i, 2];
                }
            }

            return cellGrid;
        }

        /// <summary>
        /// Adds one extra row for headers taken from column 0 of each descriptor row, and shifts
        /// every data tuple down by one; for example, tuple (0,3,0.02) lands in cellGrid[1,3].
        /// </summary>
        private Object[,] ConvertTuplesToGrid(Object[,] tupleGrid, int rowCnt, Object[,] headers)
        {
            int numCols = headers.GetLength(0);
            rowCnt++;
            Object[,] cellGrid = new object[rowCnt, numCols];
            int numElements;

            // Add headers
            for (int i = 0; i < numCols; i++)
            {
                cellGrid[0, i] = headers[i,0];
            }

            // Add values
            numElements = tupleGrid.GetLength(0);
            for (int i = 0; i < numElements; i++)
            {
                if (tupleGrid[i, 2] != null && !string.IsNullOrEmpty(tupleGrid[i, 2].ToString()))
                {
                    int row = Convert.ToInt32(tupleGrid[i, 0]);
                    int col = Convert.ToInt32(tupleGrid[i, 1]);
                    int index = row + 1;
                    cellGrid[index, col] = tupleGrid[i, 2];
                }
            }

            return cellGrid;
        }

        /// <summary>
        /// Returns the cell's text, or an empty string for a null or blank cell, so callers can
        /// compare it with == without null checks.
        /// </summary>
        private string CO2S(Object[,] data, int row, int col)
        {
            string s = string.Empty;

            if (data[row, col] != null && !string.IsNullOrEmpty(data[row, col].ToString()))
            {
                s = data[row, col].ToString();
            }

            return s;
        }

        /// <summary>
        /// Returns 0.0 for null, blank or unparsable cells; TryParse uses the current culture, so
        /// decimal separators follow the machine's settings.
        /// </summary>
        private double CO2D(Object[,] data, int row, int col)
        {
            double d = 0.0;
            string s = string.Empty;
            if (data[row, col] != null && !string.IsNullOrEmpty(data[row, col].ToString()))
            {
                if (!double.TryParse(data[row, col].ToString(), out d))
                {
                    d = 0.0;
                }
            }

            return d;
        }
     
        /// <summary>
        /// Compounds one escalation factor per year column onto value. Column 0 names the
        /// escalator, row 0 holds the years, and rates start at column 5. Only years strictly after
        /// startYear and up to and including year apply. Example: two such columns with rates 0.02
        /// and 0.03 turn 100 into 100 × 1.02 × 1.03 = 105.06.
        /// </summary>
        private double GetEscalatedCost(Object[,] escData, string escName, int startYear, int year, double value)
        {
            double val = value;

            int height = escData.GetLength(0);
            int width = escData.GetLength(1);

            int yearRow = 0;
            int escCol = 0;

            int escRow = -1;

            // Find the escalator index column
            for (int row = 0; row < height; row++)
            {
                if (CO2S(escData, row, escCol) == escName)
                {
                    escRow = row;
                    break;
                }
            }

            // An unknown escalator name returns the value unescalated instead of failing.
            if (escRow < 0)
            {
                return val;
            }

            for (int i = 5; i < width; i++)
            {
                // Every header cell from column 5 onward must hold an integer year, because CO2S
                // turns a blank header into an empty string and Convert.ToInt32 throws
                // FormatException on it.
                int yearInt = Convert.ToInt32(CO2S(escData, yearRow, i));

                if (yearInt > startYear && yearInt <= year)
                {
                    double escval = 1.0;

                    // A blank or non-numeric rate cell fails TryParse and skips that year, leaving
                    // the running value unchanged.
                    if (double.TryParse(CO2S(escData, escRow, i), out escval))
                        val *= (1.0 + escval);
                }
            }

            return val;
        }

        /// <summary>
        /// For each primary DataTable it reuses a sheet with the same name (exact, case-sensitive
        /// match) after clearing its cells. Otherwise it takes over a lone visible sheet named
        /// "Sheet1" or adds a new sheet, then copies the table in.
        /// </summary>
        private void CopyDataToPrimaryWorksheets()
        {
            SpreadsheetGear.IWorksheets worksheets = _reportDataSource.Workbook.Worksheets;

            List<DataTable> dataTables = _reportDataSource.GetPrimaryDataTables();

            foreach (DataTable dataTable in dataTables)
            {
                SpreadsheetGear.IWorksheet worksheet = null;

                foreach(SpreadsheetGear.IWorksheet ws in worksheets)
                {
                    if(ws.Name == dataTable.TableName)
                    {
                        worksheet = ws;
                        break;
                    }
                }

                if(worksheet == null)
                {
                    if(worksheets.Count == 1 && worksheets[0].Visible == SheetVisibility.Visible && worksheets[0].Name == "Sheet1")
                    {
                        worksheet = worksheets[0];
                    } else
                    {
                        worksheet = worksheets.Add();                        
                    }
                }
                else
                {
                    // Clearing first keeps cells from an earlier, larger copy from surviving past
                    // the end of the new data.
                    worksheet.Cells.Clear();
                }

                CopyWorksheetFromDataTable(worksheet, dataTable);
            }
        }
       
        /// <summary>
        /// Runs its four setup steps in a fixed sequence once the primary sheets hold data.
        /// CreateActivityMappingReportData later reads MainDataColumnAddressDict, which this
        /// sequence builds first.
        /// </summary>
        private void AdjustPrimaryWorksheets()
        {                                 
            SpreadsheetGear.IWorksheets worksheets = _reportDataSource.Workbook.Worksheets;        
            
            CreateMainDataColumnAddressDict();

            FormatPrimaryWorksheets();

            FillActivityIdToRowIndexDict();

            AddFormulaInMainDataWorksheet();
        }

        /// <summary>
        /// Pulls values, including any cells recomputed or edited on the main data sheet, back into
        /// MainDataTable.
        /// </summary>
        private void UpdatePrimaryDataTables()
        {
            IWorksheet mainDataWorksheet = _reportDataSource.GetWorksheet(TrueBOE.Model.NameDefinition.WorksheetMainData);

            UpdateDataTable(mainDataWorksheet, _reportDataSource.MainDataTable);         
        }

        /// <summary>
        /// Maps used-range row r to table row r − 1, skipping the header row 0, and used-range
        /// column c to table column c by position. The sheet's column order must therefore match
        /// the table's, and the table needs at least UsedRange.RowCount − 1 rows. Positions are
        /// relative to the used range, not to cell A1.
        /// </summary>
        private void UpdateDataTable(IWorksheet worksheet, DataTable dt)
        {
            if(worksheet == null)
            {
                HandleError("Missing Worksheet!");
            }

            if(dt == null)
            {
                HandleError("Null datatable!");
            }


            for (int row = 1; row < worksheet.UsedRange.RowCount; row++)
            {
                for (int col = 0; col < worksheet.UsedRange.ColumnCount; col++)
                {
                    object value = worksheet.UsedRange[row, col].Value;                    

                    if (value != null)
                    {
                        Type type = dt.Columns[col].DataType;

                        // Spreadsheet dates come back as OLE Automation doubles, so DateTime
                        // columns convert them with FromOADate; any other value goes through
                        // ChangeType, which throws if the cell cannot become the column type.
                        if (type == typeof(DateTime) && value.GetType() == typeof(double))
                        {
                            dt.Rows[row - 1][col] = DateTime.FromOADate(Convert.ToDouble(value));
                        }
                        else
                        {
                            dt.Rows[row - 1][col] = Convert.ChangeType(value, type);
                        }
                    }
                    else
                    {
                        // Empty cells overwrite the table value with DBNull, so a cleared cell
                        // clears the table field.
                        dt.Rows[row - 1][col] = DBNull.Value;
                    }
                }
            }
        }

        /// <summary>
        /// The order matters: the resource report reads the sheet built here, and the activity
        /// report in its non-user-defined branch aggregates ResourceMappingReportData. Hiding
        /// zero-cost rows comes after both reports, so hidden rows are still counted in them. The
        /// sheet's visibility at the end follows HasMapping.
        /// </summary>
        private void CopyDataToMappingWorksheets()
        {
            CopyDataToResourceMappingWorksheets();

            UpdateMappingDataTable();

            CopyDataToMappingStructureWorksheet();

            CreateResourceMappingReportData();
            CreateActivityMappingReportData();

            RemoveUncessaryRowsColumnsFromMapping();

            CommonUtilities.Worksheets.ShowHideWorksheet(_reportDataSource.Workbook.Worksheets, _reportDataSource.ResourceMappingWorksheetName, _reportConfiguration.UserConfiguration.HasMapping());
        }

        /// <summary>
        /// Reads only the Labor and Cost columns back from the mapping sheet. It uses each sheet
        /// column index as the DataTable column index, which lines up because the sheet was copied
        /// from this table in its column order. Unlike UpdateDataTable, a blank cell leaves the
        /// table value as it was.
        /// </summary>
        private void UpdateMappingDataTable() 
        {
            IWorksheet worksheet = _reportDataSource.GetWorksheet(_reportDataSource.ResourceMappingWorksheetName);

            if (worksheet == null)
            {
                HandleError("Missing worksheet: " + _reportDataSource.ResourceMappingWorksheetName);
            }

            int laborIndex = GetWorksheetColumnIndex(worksheet, TrueBOE.Model.NameDefinition.Labor);
            int costIndex = GetWorksheetColumnIndex(worksheet, TrueBOE.Model.NameDefinition.Cost);

            Type laborType = _reportDataSource.ResourceMappingDataTable.Columns[laborIndex].DataType;
            Type costType = _reportDataSource.ResourceMappingDataTable.Columns[costIndex].DataType;
            
            for (int row = 1; row < worksheet.UsedRange.RowCount; row++)
            {
                object laborValue = worksheet.UsedRange[row, laborIndex].Value;
                if (laborValue != null)
                {
                    _reportDataSource.ResourceMappingDataTable.Rows[row - 1][laborIndex] = Convert.ChangeType(laborValue, laborType);
                }

                object costValue = worksheet.UsedRange[row, costIndex].Value;
                if (costValue != null)
                {
                    _reportDataSource.ResourceMappingDataTable.Rows[row - 1][costIndex] = Convert.ChangeType(costValue, costType);
                }
            }
        }

        /// <summary>
        /// The sanitized sheet name is stored on _reportDataSource so every later mapping step
        /// looks the sheet up by the same name; the column address dictionary is built before
        /// formulas and formatting are applied.
        /// </summary>
        private void CopyDataToResourceMappingWorksheets()
        {
            _reportDataSource.ResourceMappingWorksheetName = CommonUtilities.Worksheet.GetValidWorksheetName(_reportDataSource.ResourceMappingDataTable.TableName);

            CopyDataToMappingWorksheet(_reportDataSource.ResourceMappingDataTable, _reportDataSource.ResourceMappingWorksheetName);
            
            CreateMappingDataColumnAddressDict(_reportDataSource.ResourceMappingWorksheetName, _reportDataSource.ResourceMappingDataColumnAddressDict);
            
            AddFormulaInResourceMappingDataWorksheet();

            FormatMappingDataWorksheet(_reportDataSource.ResourceMappingWorksheetName);
        }

        /// <summary>
        /// Reset clears both columns and rows, so the table is rebuilt from scratch on each call.
        /// The user-defined-task branch imports rows straight from ResourceMappingDataTable. The
        /// other branch reads its values from the mapping sheet, so sheet contents at this point,
        /// not the source table, decide the report.
        /// </summary>
        private void CreateResourceMappingReportData()
        {
            if (_reportDataSource.ResourceMappingReportData == null)
            {
                _reportDataSource.ResourceMappingReportData = new DataTable();
            }
            else
            {
                _reportDataSource.ResourceMappingReportData.Reset();
            }

            if (_reportConfiguration.UserConfiguration.Options.UserDefinedTask)
            {
                foreach (DataColumn column in _reportDataSource.ResourceMappingDataTable.Columns)
                {
                    _reportDataSource.ResourceMappingReportData.Columns.Add(column.ColumnName, column.DataType);
                }

                foreach (var task in _reportDataSource.Tasks)
                {
                    foreach (DataRow resRow in task.ResRows)
                    {                       
                        string mappingItemId = resRow[TrueBOE.Model.NameDefinition.MappingItemID].ToString();
                        string resourceId = resRow[TrueBOE.Model.NameDefinition.ResourceID].ToString();                        
                        // Resource rows with no matching mapping row are skipped; a pair that
                        // occurs under several tasks is imported once per occurrence.
                        DataRow resourceMappingRow = GetResourceMappingDataRowByMappingItemIdAndResourceId(_reportDataSource, mappingItemId, resourceId);

                        if (resourceMappingRow != null)
                        {
                            _reportDataSource.ResourceMappingReportData.ImportRow(resourceMappingRow);
                        }
                    }
                }
            }
            else
            {

                foreach (var kvp in _reportConfiguration.ResourceMappingDataColumnToDataTypeDict)
                {
                    _reportDataSource.ResourceMappingReportData.Columns.Add(kvp.Key, kvp.Value);
                }

                IWorksheet worksheet = _reportDataSource.GetWorksheet(_reportDataSource.ResourceMappingWorksheetName);                               
                IRange usedRange = worksheet.UsedRange;
                IRange headerRange = usedRange[0, 0, 0, usedRange.ColumnCount - 1];

                Dictionary<string, int> columnNameToIndexDictInResourcMappingWorksheet = new Dictionary<string, int>();

                foreach (DataColumn column in _reportDataSource.ResourceMappingReportData.Columns)
                {
                    int index = GetWorksheetColumnIndex(worksheet, column.ColumnName);

                    if (index == -1)
                    {
                        throw new Exception("Can't find " + TrueBOE.Model.NameDefinition.ResourceName + " column: " + column.ColumnName);
                    }

                    columnNameToIndexDictInResourcMappingWorksheet.Add(column.ColumnName, index);
                }

                int resourceIdIndex = columnNameToIndexDictInResourcMappingWorksheet[TrueBOE.Model.NameDefinition.ResourceID];
                int mappingItemIdIndex = columnNameToIndexDictInResourcMappingWorksheet[TrueBOE.Model.NameDefinition.MappingItemID];

                bool isUserDefinedTask = _reportConfiguration.UserConfiguration.HasMapping();

                for (int row = 1; row < usedRange.RowCount; row++)
                {
                    IRange resourceIdCell = usedRange[row, resourceIdIndex];
                    // An empty cell in that column gives an empty string.
                    string resourceId = Convert.ToString(usedRange[row, mappingItemIdIndex].Value);


                    // Sheet rows whose ResourceID cell is empty are left out of the report.
                    if (resourceIdCell.Value != null)
                    {
                        DataRow newRow = _reportDataSource.ResourceMappingReportData.NewRow();

                        foreach (DataColumn column in _reportDataSource.ResourceMappingReportData.Columns)
                        {
                            object value = usedRange[row, columnNameToIndexDictInResourcMappingWorksheet[column.ColumnName]].Value;

                            if (value != null)
                            {
                                if (column.DataType == typeof(DateTime))
                                {
                                    // The unboxing cast needs the cell to hold a double; a date
                                    // stored as text would throw InvalidCastException.
                                    newRow[column.ColumnName] = DateTime.FromOADate((double)value);
                                }
                                else
                                {
                                    newRow[column.ColumnName] = value;
                                }
                            }
                        }

                        // When HasMapping is false, the first-level cost object ID and name are
                        // filled through the chain ResourceID → activity → cost object →
                        // first-level ID → name. Any missing key throws KeyNotFoundException, and
                        // both target columns must be in the configured schema.
                        if (!isUserDefinedTask)
                        {
                            string actId = _reportDataSource.ResIdToActIdDict[newRow[TrueBOE.Model.NameDefinition.ResourceID].ToString()];
                            string coId = _reportDataSource.ActIdToCoIdNameDict[actId].Item1;
                            newRow[TrueBOE.Model.NameDefinition.FirstLevelCostObjectID] = _reportDataSource.CoIdToFirstLevelCoIdDict[coId];
                            newRow[TrueBOE.Model.NameDefinition.FirstLevelCostObjectName] = _reportDataSource.FirstLevelItems[_reportDataSource.CoIdToFirstLevelCoIdDict[coId]];
                        }                                            

                        _reportDataSource.ResourceMappingReportData.Rows.Add(newRow);
                    }
                }
            }
        }

        /// <summary>
        /// Always builds a new table from the configured column list. The user-defined-task branch
        /// makes one row per task from its resource rows. The other branch groups
        /// ResourceMappingReportData rows by (MappingItemID, ActivityID) and sums their labor and
        /// cost.
        /// </summary>
        private void CreateActivityMappingReportData()
        {
            _reportDataSource.ActivityMappingReportData = new DataTable();

            foreach (KeyValuePair<string, Type> kvp in _reportConfiguration.ActivityMappingDataColumnToDataTypeDict)
            {
                _reportDataSource.ActivityMappingReportData.Columns.Add(kvp.Key, kvp.Value);
            }

            if (_reportConfiguration.UserConfiguration.Options.UserDefinedTask)
            {


                foreach (var task in _reportDataSource.Tasks)
                {                                                         

                    if(task.ResRows.Count == 0)
                    {                                               
                        continue;                                              
                    }

                    string activityId = task.TaskRow[TrueBOE.Model.NameDefinition.ActivityID].ToString();
                    string activityName = task.TaskRow[TrueBOE.Model.NameDefinition.ActivityName].ToString();                   
                    
                    // Field<double> needs the Labor and Cost columns to be typed double, and
                    // DBNull counts as 0.
                    double labor = task.ResRows.Sum(r=> r[TrueBOE.Model.NameDefinition.Labor] == DBNull.Value? 0.0 : r.Field<double>(TrueBOE.Model.NameDefinition.Labor));
                    double cost = task.ResRows.Sum(r => r[TrueBOE.Model.NameDefinition.Cost] == DBNull.Value ? 0.0 : r.Field<double>(TrueBOE.Model.NameDefinition.Cost));
                    
                    // Tasks whose resource costs sum to exactly zero get no row, while negative
                    // totals are kept.
                    if (cost != 0.0)
                    {
                        DataRow activityMappingRow = _reportDataSource.ActivityMappingReportData.NewRow();

                        foreach (DataColumn column in _reportDataSource.ActivityMappingReportData.Columns)
                        {
                            if (column.ColumnName == TrueBOE.Model.NameDefinition.MappingItemID)
                            {
                                activityMappingRow[column] = task.TaskRow[TrueBOE.Model.NameDefinition.MappingItemID];
                            }
                            else if (column.ColumnName == TrueBOE.Model.NameDefinition.MappingItemName)
                            {
                                activityMappingRow[column] = task.TaskRow[TrueBOE.Model.NameDefinition.MappingItemName];
                            }
                            else if (column.ColumnName == TrueBOE.Model.NameDefinition.ActivityID)
                            {
                                activityMappingRow[column] = activityId;
                            }
                            else if (column.ColumnName == TrueBOE.Model.NameDefinition.ActivityName)
                            {
                                activityMappingRow[column] = activityName;
                            }                    
                            else if (column.ColumnName == TrueBOE.Model.NameDefinition.PercentageAssigned)
                            {
                                // The share is task cost over the activity's TotalCost. For
                                // example, 250 over 1000 gives 0.25. A missing activity or a zero
                                // total leaves the cell null but still adds the row.
                                if (_reportDataSource.ActivityIdToRowIndexesDict.ContainsKey(activityId))
                                {
                                    TrueBOE.Model.Global.StartEndRow startEndRow = _reportDataSource.ActivityIdToRowIndexesDict[activityId];

                                    if (startEndRow.TotalCost != 0)
                                    {
                                        double percentage = cost / startEndRow.TotalCost;
                                        activityMappingRow[column] = percentage;
                                    }
                                }
                            }
                            else if (column.ColumnName == TrueBOE.Model.NameDefinition.Labor)
                            {
                                activityMappingRow[column] = labor;
                            }
                            else if (column.ColumnName == TrueBOE.Model.NameDefinition.Cost)
                            {
                                activityMappingRow[column] = cost;
                            }
                        }
                        

                        _reportDataSource.ActivityMappingReportData.Rows.Add(activityMappingRow);
                    }                          
                }             
            }
            else
            {
                // Labor and cost values are kept as lists per key and summed later; each group's
                // names come from its first row.
                Dictionary<Tuple<string, string>, Global.ActivityMappingReportRowData> subTotalDict  = new Dictionary<Tuple<string, string>, Global.ActivityMappingReportRowData>();

                foreach (DataRow row in _reportDataSource.ResourceMappingReportData.Rows)
                {                    
                    Tuple<string, string> key = new Tuple<string, string>(row[TrueBOE.Model.NameDefinition.MappingItemID].ToString(), row[TrueBOE.Model.NameDefinition.ActivityID].ToString()); ;

                    double labor = row[TrueBOE.Model.NameDefinition.Labor] == DBNull.Value || row[TrueBOE.Model.NameDefinition.Labor] == null ? 0.0 : Convert.ToDouble(row[TrueBOE.Model.NameDefinition.Labor]);
                    double cost = row[TrueBOE.Model.NameDefinition.Cost] == DBNull.Value || row[TrueBOE.Model.NameDefinition.Cost] == null ? 0.0 : Convert.ToDouble(row[TrueBOE.Model.NameDefinition.Cost]);

                    if (subTotalDict.ContainsKey(key))
                    {
                        Global.ActivityMappingReportRowData activityMappingReportRowData = subTotalDict[key];
                        activityMappingReportRowData.Labors.Add(labor);
                        activityMappingReportRowData.Costs.Add(cost);
                    }
                    else
                    {
                        Global.ActivityMappingReportRowData activityMappingReportRowData = new Global.ActivityMappingReportRowData();
                        activityMappingReportRowData.MappingItemName = row[TrueBOE.Model.NameDefinition.MappingItemName].ToString(); 
                        activityMappingReportRowData.ActivityName = row[TrueBOE.Model.NameDefinition.ActivityName].ToString();                        
                        activityMappingReportRowData.Labors.Add(labor);
                        activityMappingReportRowData.Costs.Add(cost);
                        subTotalDict.Add(key, activityMappingReportRowData);
                    }                    
                }

                IWorksheet mainDataWorksheet = _reportDataSource.GetWorksheet(TrueBOE.Model.NameDefinition.WorksheetMainData);
                int cIndex = _reportDataSource.MainDataColumnAddressDict[TrueBOE.Model.NameDefinition.TotalCost].Index;

                bool isUserDefinedTask = _reportConfiguration.UserConfiguration.HasMapping();

                foreach (var kvp in subTotalDict)
                {
                    Tuple<string, string> key = kvp.Key;
                    Global.ActivityMappingReportRowData activityMappingReportRowData = kvp.Value;

                    DataRow row = _reportDataSource.ActivityMappingReportData.NewRow();

                    bool costZero = false;

                    foreach (DataColumn column in _reportDataSource.ActivityMappingReportData.Columns)
                    {
                        if (column.ColumnName == TrueBOE.Model.NameDefinition.MappingItemID)
                        {
                            row[column] = key.Item1;                            
                        }
                        else if (column.ColumnName == TrueBOE.Model.NameDefinition.MappingItemName)
                        {
                            row[column] = activityMappingReportRowData.MappingItemName;                         
                        }                        
                        else if (column.ColumnName == TrueBOE.Model.NameDefinition.ActivityID)
                        {
                            row[column] = key.Item2;
                        }
                        else if (column.ColumnName == TrueBOE.Model.NameDefinition.ActivityName)
                        {
                            row[column] = activityMappingReportRowData.ActivityName;
                        }
                        else if (column.ColumnName == TrueBOE.Model.NameDefinition.FirstLevelCostObjectID)
                        {
                            // The ActivityID written earlier in this same column loop is read back
                            // here. ActivityID must therefore come before FirstLevelCostObjectID
                            // in the configured column order; otherwise the cell is still DBNull
                            // and the first-level fields stay empty.
                            if (!isUserDefinedTask && row[TrueBOE.Model.NameDefinition.ActivityID] != DBNull.Value && row[TrueBOE.Model.NameDefinition.ActivityID].ToString() != string.Empty)
                            {
                                string coId = _reportDataSource.ActIdToCoIdNameDict[row[TrueBOE.Model.NameDefinition.ActivityID].ToString()].Item1;
                                row[TrueBOE.Model.NameDefinition.FirstLevelCostObjectID] = _reportDataSource.CoIdToFirstLevelCoIdDict[coId];
                                row[TrueBOE.Model.NameDefinition.FirstLevelCostObjectName] = _reportDataSource.FirstLevelItems[_reportDataSource.CoIdToFirstLevelCoIdDict[coId]];
                            }
                        }
                        else if (column.ColumnName == TrueBOE.Model.NameDefinition.PercentageAssigned)
                        {
                            if (_reportDataSource.ActivityIdToRowIndexesDict.ContainsKey(key.Item2))
                            {
                                TrueBOE.Model.Global.StartEndRow startEndRow = _reportDataSource.ActivityIdToRowIndexesDict[key.Item2];

                                // A zero activity total stops the column loop and drops the whole
                                // row, which differs from the user-defined branch, where such rows
                                // are kept with a blank share.
                                if (startEndRow.TotalCost == 0)
                                {
                                    costZero = true;
                                    break;
                                }

                                // Example: grouped costs 100 and 150 against an activity TotalCost
                                // of 500 give 0.5.
                                double percentage = activityMappingReportRowData.Costs.Sum() / startEndRow.TotalCost;

                                row[column] = percentage;
                            }
                        }                       
                        else if (column.ColumnName == TrueBOE.Model.NameDefinition.Labor)
                        {
                            row[column] = activityMappingReportRowData.Labors.Sum() ;
                        }
                        else if (column.ColumnName == TrueBOE.Model.NameDefinition.Cost)
                        {
                            row[column] = activityMappingReportRowData.Costs.Sum();
                        }
                    }                    

                    if(!costZero)
                    {
                        _reportDataSource.ActivityMappingReportData.Rows.Add(row);
                    }
                }
            }
        }                

        private void RemoveUncessaryRowsColumnsFromMapping()
        {           
            IWorksheet worksheet = _reportDataSource.GetWorksheet(_reportDataSource.ResourceMappingWorksheetName);
            int costIndex = GetWorksheetColumnIndex(worksheet, TrueBOE.Model.NameDefinition.Cost);

            for (int r = worksheet.UsedRange.RowCount - 1; r > 0; r--)
            {
                IRange cell = worksheet.UsedRange.Cells[r, costIndex];

                if(cell.Value != null && Convert.ToDouble(cell.Value) == 0)
                {
                    cell.EntireRow.Hidden = true;
                }
            }
        }

        /// <summary>
        /// Runs only when an attributes table exists and a mapping name is selected, and each call
        /// adds a new sheet named from that mapping name.
        /// </summary>
        private void CopyDataToMappingStructureWorksheet()
        {
            if (_reportDataSource.MappingStructureAttributesDataTable == null || _reportConfiguration.UserConfiguration.SelectMappingName == string.Empty)
            {
                return;
            }

            IWorksheets worksheets = _reportDataSource.Workbook.Worksheets;
            IWorksheet worksheet = worksheets.Add();
            worksheet.Name = CommonUtilities.Worksheet.GetValidWorksheetName(_reportConfiguration.UserConfiguration.SelectMappingName);

            CommonUtilities.Worksheet.CopyDataTable(worksheet, _reportDataSource.MappingStructureAttributesDataTable, SpreadsheetGear.Data.SetDataFlags.None);
        }

        /// <summary>
        /// Works on a copy so the original table keeps its MappingItemID values while the sheet
        /// shows a single space in that column on every row. UpdateMappingDataTable reads back only
        /// Labor and Cost, so the blanked column does not flow back into ResourceMappingDataTable.
        /// </summary>
        private void CopyDataToMappingWorksheet(DataTable dt, string mappingWorksheetName)
        {
            IWorksheets workSheets = _reportDataSource.Workbook.Worksheets;
            IWorksheet mappingWorksheet = workSheets.Add();

            DataTable clonedTable = dt.Copy();
            foreach (DataRow row in clonedTable.Rows)
            {
                row[TrueBOE.Model.NameDefinition.MappingItemID] = " ";
            }

            mappingWorksheet.Name = mappingWorksheetName;
            // The copy starts at A1, so used-range row 0 is the header row and data starts at row
            // 1, matching the row − 1 offsets used when reading back.
            mappingWorksheet.Cells["A1"].CopyFromDataTable(clonedTable, SpreadsheetGear.Data.SetDataFlags.None);
        }


    }
}

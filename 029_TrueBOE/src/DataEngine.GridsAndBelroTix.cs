namespace TrueBOE
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.IO;
    using System.Linq;
    using System.Xml.Linq;
    using SpreadsheetGear;
    using TPApiSupport_16_4;
    using TrueBOE.Model;

    /// <summary>
    /// The calls to the cost tool's data engines, the table look-ups the report uses, the button
    /// rules and the BelroTix files besides the direct rates file.
    /// </summary>
    public partial class DataEngine
    {
        /// <summary>
        /// Converts the cost tool's data sets into .NET data sets.
        /// </summary>
        private TPApiSupport _tpApiSupport;

        /// <summary>
        /// Asks the named data engine of the cost tool for its data set; each parameter is a
        /// feature value. Every caller passes no columns, so the engine's own column list stands.
        /// </summary>
        private DataSet GetDataSet(string dataEngine, Dictionary<string, string> parameters, List<string> columns)
        {
            TruePlanningApi_16_4.GridOptions gridOptions = _application.NewGridOptions(dataEngine);
            foreach (KeyValuePair<string, string> parameter in parameters)
            {
                gridOptions.SetFeatureValue(parameter.Key, parameter.Value);
            }
            _application.GetGridOptions(gridOptions);
            return _tpApiSupport.GetDataSet(_application, gridOptions);
        }

        /// <summary>
        /// One grid of the data engine's data set; null when there is no such grid.
        /// </summary>
        private DataTable GetDataGrid(string dataEngine, Dictionary<string, string> parameters, List<string> columns, int gridIndex)
        {
            DataSet dataSet = GetDataSet(dataEngine, parameters, columns);
            if (dataSet == null || dataSet.Tables.Count <= gridIndex)
            {
                return null;
            }
            return dataSet.Tables[gridIndex];
        }

        /// <summary>
        /// Closes every project this engine opened.
        /// </summary>
        public void Close()
        {
            if (_projectIds == null)
            {
                return;
            }
            foreach (string projectId in _projectIds.ToList())
            {
                CloseProject(projectId);
            }
        }

        /// <summary>
        /// The report columns follow the options, so they are built again once the options of the
        /// project are read.
        /// </summary>
        private void UpdateUserOptions()
        {
            _reportConfiguration.CreateReportTableResourcesColumnDict();
        }

        /// <summary>
        /// Removes every worksheet but the primary ones before they are filled again.
        /// </summary>
        private void ClearNonPrimaryWorksheets()
        {
            foreach (IWorksheet worksheet in _reportDataSource.Workbook.Worksheets.Cast<IWorksheet>().ToList())
            {
                if (!IsPrimaryWorksheet(worksheet.Name))
                {
                    worksheet.Delete();
                }
            }
        }

        public static IEnumerable<DataRow> GetRows<T>(DataTable dataTable, string columnName, T value)
        {
            return dataTable.AsEnumerable().Where(row => row[columnName] != DBNull.Value && row.Field<T>(columnName).Equals(value));
        }

        /// <summary>
        /// The rows whose columns hold all the given values.
        /// </summary>
        public static IEnumerable<DataRow> GetRows(DataTable dataTable, Dictionary<string, object> columnValues)
        {
            return dataTable.AsEnumerable().Where(row => columnValues.All(kvp => Convert.ToString(row[kvp.Key]) == Convert.ToString(kvp.Value)));
        }

        public static List<T> GetDistinctColumnValues<T>(DataTable dataTable, string columnName)
        {
            return dataTable.AsEnumerable().Where(row => row[columnName] != DBNull.Value).Select(row => row.Field<T>(columnName)).Distinct().ToList();
        }

        /// <summary>
        /// The first row whose column holds the value; null when none does.
        /// </summary>
        public static DataRow GetFirstRow(DataTable dataTable, string columnName, string value)
        {
            if (dataTable == null || !dataTable.Columns.Contains(columnName))
            {
                return null;
            }
            return dataTable.AsEnumerable().FirstOrDefault(row => row[columnName].ToString() == value);
        }

        /// <summary>
        /// A copy of the table with the given columns only; null when the table is null or lacks
        /// one of them.
        /// </summary>
        public static DataTable CreateSubTable(DataTable dataTable, List<string> columnNames)
        {
            if (dataTable == null || columnNames.Any(name => !dataTable.Columns.Contains(name)))
            {
                return null;
            }
            return new DataView(dataTable).ToTable(false, columnNames.ToArray());
        }

        private static List<DataRow> GetResourceMappingDataRowsByMappingItemId(ReportDataSource reportDataSource, string mappingItemId)
        {
            List<DataRow> rows;
            return reportDataSource.ResourceMappingDataMappingItemIdToRowsDict.TryGetValue(mappingItemId, out rows) ? rows : new List<DataRow>();
        }

        private static DataRow GetResourceMappingDataRowByMappingItemIdAndResourceId(ReportDataSource reportDataSource, string mappingItemId, string resourceId)
        {
            DataRow row;
            return reportDataSource.ResourceMappingDataMappingItemIdResourceIdTupleToRowDict.TryGetValue(new Tuple<string, string>(mappingItemId, resourceId), out row) ? row : null;
        }

        /// <summary>
        /// A report can be made when it is to be a Word or an Excel file.
        /// </summary>
        public static bool ShouldEnableCreateButton(ReportConfiguration reportConfiguration)
        {
            return reportConfiguration.UserConfiguration.Options.CreateWordReport || reportConfiguration.UserConfiguration.Options.CreateExcelReport;
        }

        /// <summary>
        /// The CER settings need the CER columns of the main data.
        /// </summary>
        public static bool ShouldEnableGlobalSettingsButton(ReportConfiguration reportConfiguration)
        {
            return reportConfiguration.HasCERColumns();
        }

        public static bool ShouldEnableDetailSettingsButton(ReportConfiguration reportConfiguration)
        {
            return reportConfiguration.HasCERColumns();
        }

        /// <summary>
        /// The BelroTix files are written per mapping item, so they need a mapping.
        /// </summary>
        public static bool ShouldEnableBelroTixButton(ReportConfiguration reportConfiguration)
        {
            return reportConfiguration.UserConfiguration.HasMapping();
        }

        /// <summary>
        /// The Word report when one is made, else the Excel workbook.
        /// </summary>
        public static string GetReportFileNameExtension(ReportConfiguration reportConfiguration)
        {
            return reportConfiguration.UserConfiguration.Options.CreateWordReport ? NameDefinition.ExtensionDOCX : NameDefinition.ExtensionExcel;
        }

        /// <summary>
        /// The task file names the BelroTix file set.
        /// </summary>
        public static string GetExportBelroTixFileNameExtension(ReportConfiguration reportConfiguration)
        {
            return ".tsk";
        }

        private static string Quote(object value)
        {
            return "\"" + Convert.ToString(value).Replace("\"", "\"\"") + "\"";
        }

        /// <summary>
        /// The task file: one line per task with its id, name, start and end date.
        /// </summary>
        private void ExportBelroTixTskFile(string tskFileName)
        {
            using (StreamWriter outputFile = new StreamWriter(tskFileName, false))
            {
                foreach (Task task in _reportDataSource.Tasks)
                {
                    outputFile.WriteLine(string.Join(",", Quote(task.Id), Quote(task.Name), Quote(task.StartDate.ToShortDateString()), Quote(task.EndDate.ToShortDateString())));
                }
            }
        }

        /// <summary>
        /// The target resources file: each mapping item with its resource type.
        /// </summary>
        private void ExportBelroTixResourceXMLFile(string xmlFileName, TruePlanningApi_16_4.Project project)
        {
            XElement resources = new XElement("Resources", new XAttribute("Project", project.Name));
            foreach (var item in _reportDataSource.ResourceMappingDataMappingItemIdToRowsDict.Where(kvp => kvp.Value.Count > 0))
            {
                DataRow first = item.Value.First();
                resources.Add(new XElement("Resource",
                    new XAttribute("ID", item.Key),
                    new XAttribute("Name", first[NameDefinition.MappingItemName].ToString()),
                    new XAttribute("Type", first[NameDefinition.ResourceType].ToString())));
            }
            new XDocument(resources).Save(xmlFileName);
        }

        /// <summary>
        /// The indirect rates file: the burden rate rows of every resource exported to the direct
        /// rates file.
        /// </summary>
        private void ExportBelroTixBurdenRateFile(string burFileName, TruePlanningApi_16_4.Project project, Dictionary<Tuple<string, string, string>, SortedDictionary<DateTime, List<Tuple<int, double>>>> wbsResToPBSResRowDict)
        {
            if (!_reportConfiguration.UserConfiguration.Options.BelroTixExportBUR || _reportDataSource.BurdenRatesDataTable == null)
            {
                return;
            }
            using (StreamWriter outputFile = new StreamWriter(burFileName, false))
            {
                foreach (var kvp in wbsResToPBSResRowDict)
                {
                    string secondLevelCostObject = kvp.Key.Item2 + "_" + NameDefinition.BurdenPool;
                    HashSet<string> resourceIds = new HashSet<string>(GetResourceMappingDataRowsByMappingItemId(_reportDataSource, kvp.Key.Item1).Select(row => row[NameDefinition.ResourceID].ToString()));
                    foreach (DataRow rateRow in _reportDataSource.BurdenRatesDataTable.Rows)
                    {
                        if (resourceIds.Contains(rateRow[NameDefinition.ResourceID].ToString()))
                        {
                            outputFile.WriteLine(Quote(secondLevelCostObject) + "," + string.Join(",", rateRow.ItemArray.Select(Quote)));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The resource hours and cost file: per task, the hours and cost of each mapped resource.
        /// </summary>
        private void ExportBelroTixCsvFile(string csvFileName, ref string errorMessage)
        {
            if (!_reportConfiguration.UserConfiguration.Options.BelroTixExportCSV)
            {
                return;
            }
            using (StreamWriter outputFile = new StreamWriter(csvFileName, false))
            {
                outputFile.WriteLine(string.Join(",", new[] { NameDefinition.MappingItemID, NameDefinition.MappingItemName, NameDefinition.ResourceID, NameDefinition.ResourceName, NameDefinition.ResourceType, NameDefinition.Labor, NameDefinition.Cost }.Select(Quote)));
                foreach (Task task in _reportDataSource.Tasks)
                {
                    foreach (DataRow resRow in task.ResRows)
                    {
                        outputFile.WriteLine(string.Join(",", new[] { NameDefinition.MappingItemID, NameDefinition.MappingItemName, NameDefinition.ResourceID, NameDefinition.ResourceName, NameDefinition.ResourceType, NameDefinition.Labor, NameDefinition.Cost }.Select(column => Quote(resRow[column]))));
                    }
                }
            }
        }
    }
}

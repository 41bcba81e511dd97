namespace TrueBOE {
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.IO;
    using System.Linq;
    using System.Windows;
    using System.ComponentModel;
    using Microsoft.Win32;
    using TPApiSupport_16_4;
    using TruePlanningApi_16_4;
    using DataSet = System.Data.DataSet;
    using Newtonsoft.Json;
    using VelvoMex;
    using SpreadsheetGear;
    using Serilog;
    using TrueBOE.Model;

    /// <summary>
    /// A class defines the methods to wrap.
    /// The interactions with the external dll, tpdotnet.dll, are isolated in this class.
    /// </summary>
    public partial class DataEngine {

        /// <summary>
        /// A variable of PRICE TruePlanner API Application.
        /// </summary>
        private TruePlanningApi_16_4.Application _application;

        /// <summary>
        /// A variable of PRICE TruePlanner API Project list.
        /// </summary>
        private HashSet<string> _projectIds;

        /// <summary>
        /// A variable of report data source object.
        /// </summary>
        private ReportDataSource _reportDataSource;

        /// <summary>
        /// A variable of report configuration object.
        /// </summary>
        private ReportConfiguration _reportConfiguration;

        /// <summary>
        /// A variable of PRICE chart control.
        /// </summary>
        private PRICEChartControl _priceChartControl;

        /// <summary>
        /// A variable of get data background worker.
        /// </summary>
        private BackgroundWorker _getDataBackGroundWorker;

        /// <summary>
        /// The name of the current operation.
        /// </summary>
        private string _operationName;

        /// <summary>
        /// Gets or sets the project ids.
        /// </summary>
        /// <value>
        /// The project ids.
        /// </value>
        public HashSet<string> ProjectIds {
            get { return _projectIds; }
            set { _projectIds = value; }
        }

        /// <summary>
        /// Gets or sets the report data source.
        /// </summary>
        /// <value>
        /// The report data source.
        /// </value>
        public ReportDataSource ReportDataSource {
            get { return _reportDataSource; }
            set { _reportDataSource = value; }
        }

        /// <summary>
        /// Gets or sets the report configuration.
        /// </summary>
        /// <value>
        /// The report configuration.
        /// </value>
        public ReportConfiguration ReportConfiguration {
            get { return _reportConfiguration; }
            set { _reportConfiguration = value; }
        }

        /// <summary>
        /// Gets or sets the price chart control.
        /// </summary>
        /// <value>
        /// The price chart control.
        /// </value>
        public PRICEChartControl PriceChartControl {
            get { return _priceChartControl; }
            set { _priceChartControl = value; }
        }

        /// <summary>
        /// Gets or sets the getdata background worker.
        /// </summary>
        /// <value>
        /// The getdata background worker.
        /// </value>
        public BackgroundWorker GetdataBackGroundWorker {
            get { return _getDataBackGroundWorker; }
            set { _getDataBackGroundWorker = value; }
        }

        /// <summary>
        /// The constructor.
        /// </summary>
        /// <param name="reportDataSource">A report data source.</param>
        /// <param name="reportConfiguration">A report configuration.</param>
        /// <param name="getDataBackGroundWorker">A background worker for getting data.</param>
        public DataEngine(ReportDataSource reportDataSource, ReportConfiguration reportConfiguration, BackgroundWorker getDataBackGroundWorker) {
            // When unlicensed, the API application, project set, chart control and data sources
            // all stay null. Any method that uses them will fail in viewer mode.
            if (!Global.LicenseInfo.IsLicensed) {
                return;
            }
            _application = new TruePlanningApi_16_4.Application();
            _tpApiSupport = new TPApiSupport();
            _projectIds = new HashSet<string>();
            _priceChartControl = new PRICEChartControl();

            this._reportDataSource = reportDataSource;
            this._reportConfiguration = reportConfiguration;
            this._getDataBackGroundWorker = getDataBackGroundWorker;
            _operationName = "Getting Data";
        }

        /// <summary>
        /// Gets the application title.
        /// </summary>
        /// <returns>
        /// A string represents the title.
        /// </returns>
        public string GetApplicationTitle() {
            string appTitle = "PRICE TrueBOE 16.4";
            if (!Global.LicenseInfo.IsLicensed) {
                appTitle += " (Viewer Mode)";
            }
            return appTitle;
        }

        /// <summary>
        /// Opens the project.
        /// </summary>
        /// <param name="projectPath">The project path.</param>
        /// <returns>
        /// A string represents the error message string.
        /// </returns>
        public Tuple<string, string> OpenProject(string projectPath) {
            try {
                // The project is calculated right after it opens, so the results read later are
                // current.
                Project tp6_prj = _application.OpenProject(projectPath, Type.Missing, Type.Missing);
                tp6_prj.Calculate();
                // Opening the same project twice keeps a single id in the set, because a HashSet
                // ignores duplicates.
                if (!_projectIds.Contains(tp6_prj.Id)) {
                    _projectIds.Add(tp6_prj.Id);
                }
                return new Tuple<string, string>(tp6_prj.Id, string.Empty);
            } catch (Exception exp) {
                // Failure is reported through the message slot with an empty id, and no exception
                // is thrown.
                return new Tuple<string, string>(string.Empty, exp.Message);
            }
        }

        /// <summary>
        /// Closes the project.
        /// </summary>
        /// <param name="projectId">The project identifier.</param>
        public void CloseProject(string projectId) {
            if (string.IsNullOrEmpty(projectId)) {
                return;
            }
            if (_projectIds.Contains(projectId)) {
                // Only projects this engine opened are closed. An unknown id is ignored.
                _application.Projects.ItemById(projectId).Close();
                _projectIds.Remove(projectId);
            }
        }

        /// <summary>
        /// Closes all of the projects execpt for the given project id.
        /// </summary>
        /// <param name="projectId">The project id.</param>
        public void CloseAllProjectsButThisOne(string projectId) {
            if (string.IsNullOrEmpty(projectId)) {
                return;
            }
            // The ids are collected first because the set cannot be changed while it is being
            // enumerated.
            List<string> projectsToClose = new List<string>();
            foreach (string id in _projectIds) {
                if (id != projectId) {
                    projectsToClose.Add(id);
                }
            }
            foreach (string projectIdToClose in projectsToClose) {
                _application.Projects.ItemById(projectIdToClose).Close();
                _projectIds.Remove(projectIdToClose);
            }
        }

        /// <summary>
        /// Determines whether the project is current.
        /// </summary>
        /// <returns>
        ///   <c>true</c> if it is current; otherwise, <c>false</c>.
        /// </returns>
        public bool IsProjectCurrentVersion() {
            // Only an UNKNOWN project type counts as not current. Every other type passes.
            if (_reportDataSource.ProjectProperties.ProjectType == Global.ProjectTypes.UNKNOWN) {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Saves the user configuration.
        /// </summary>
        /// <param name="newName">The new name.</param>
        public void SaveUserConfiguration(string newName) {
            // Only one open project is allowed, because the configuration is stored inside that
            // project.
            if (_projectIds.Count != 1) {
                throw new Exception(NameDefinition.ErrorMultipleProjectsExist);
            }
            string jsonString = JsonConvert.SerializeObject(_reportConfiguration.UserConfiguration);
            Project tp6_prj = _application.Projects.ItemById(_projectIds.First());
            if (tp6_prj == null) {
                throw new Exception(NameDefinition.ErrorCantFindProject);
            }
            // The configuration is saved as JSON on the project. FillCER reads it back from the
            // same property.
            tp6_prj.BOEConfiguration = jsonString;
            // An empty name saves in place. Any other name saves a copy under that name.
            if (newName == string.Empty) {
                tp6_prj.Save();
            } else {
                tp6_prj.SaveAs(newName);
            }
        }

        /// <summary>
        /// Fills the cer.
        /// </summary>
        /// <param name="currentMappingName">Name of the current mapping.</param>
        public void FillCER(string currentMappingName) {
            if (_projectIds.Count != 1) {
                throw new Exception(NameDefinition.ErrorMultipleProjectsExist);
            }
            Project tp6_prj = _application.Projects.ItemById(_projectIds.First());
            if (tp6_prj == null) {
                throw new Exception(NameDefinition.ErrorCantFindProject);
            }
            // When the project holds a stored configuration, the old one is cleared and then
            // replaced entirely by it. Only the mapping name is overridden afterwards.
            UserConfiguration storedConfiguration = string.IsNullOrEmpty(tp6_prj.BOEConfiguration) ? null : JsonConvert.DeserializeObject<UserConfiguration>(tp6_prj.BOEConfiguration);
            if (storedConfiguration != null) {
                _reportConfiguration.UserConfiguration.Clear();
                _reportConfiguration.UserConfiguration = storedConfiguration;
            }
            _reportConfiguration.UserConfiguration.SelectMappingName = currentMappingName;
        }

        /// <summary>
        /// Gets the mapping names.
        /// </summary>
        /// <param name="projectId">The project id.</param>
        /// <returns>A list of strings for mapping names.</returns>
        public List<string> GetMappingNames(string projectId) {
            string viewText = "CMappingNodeListViewBuilder";

            Dictionary<string, string> paras = new Dictionary<string, string> {
                { "ProjectToken", projectId },
                { "Type", "Project" }
            };
            DataTable mappingNamesTable = GetDataGrid(viewText, paras, null, 0);
            // Both an empty result and a missing name column return null instead of an empty list,
            // so callers must check for null.
            if (mappingNamesTable == null || mappingNamesTable.Rows.Count == 0) {
                return null;
            }

            if (!mappingNamesTable.Columns.Contains("aName")) {
                return null;
            }
            List<string> mappingNames = new List<string>();
            foreach (DataRow dr in mappingNamesTable.Rows) {
                mappingNames.Add(dr["aName"].ToString());
            }
            // Names are sorted with the default string comparison.
            mappingNames.Sort();
            return mappingNames;
        }

        /// <summary>
        /// Clears the report data.
        /// </summary>
        public void ClearReportData() {
            _reportDataSource.Clear();
        }

        /// <summary>
        /// Updates the name of the operation.
        /// </summary>
        /// <param name="createButtonClicked">if set to <c>true</c> [create button clicked].</param>
        public void UpdateOperationName(bool createButtonClicked) {
            // This only changes the label shown in the progress text of later steps.
            if (createButtonClicked) {
                _operationName = "Getting Data with Sensitivity Analysis";
            } else {
                _operationName = "Getting Data";
            }
        }

        /// <summary>
        /// Gets the data.
        /// </summary>
        /// <param name="startingStep">The starting step.</param>
        /// <param name="totalSteps">The total steps.</param>
        /// <returns>A new integer value.</returns>
        public int GetData(int startingStep, int totalSteps) {
            // HandleError throws, so the method stops here unless exactly one project is open.
            if (_projectIds.Count != 1) {
                HandleError("Multiple projects are opened right now. Can't create BOE report for multiple projects.");
            }
            int currentStep = startingStep;

            var projectId = _projectIds.First();
            var tp6_prj = _application.Projects.ItemById(projectId);
            // The cost object at index 0 is used as the system-level name. The project must have
            // at least one cost object.
            _reportDataSource.SystemCostObjectName = tp6_prj.CostObjects[0].Name;

            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Reading data from the project...");
            DataSet rmds = GetResourceMonthlyData(projectId);
            if (rmds == null) {
                HandleError("Main data set is null.");
                return currentStep;
            }

            DataTable mainDT = null;
            DataTable directRatesDT = null;
            DataTable burdenRatesDT = null;
            DataTable cerSelectionDT = null;
            DataTable sensitivityDT = null;
            DataTable mappingDT = null;
            DataTable inputDiffTable = null;
            DataTable projectPropertiesDT = null;
            DataTable worksheetSetsDT = null;
            DataTable mappingResourceSummaryDT = null;

            // A table whose name matches none of these is ignored. Tables that match by prefix
            // overwrite each other, so only the last worksheet-set or mapping table is kept.
            foreach (DataTable dt in rmds.Tables) {

                if (dt.TableName == NameDefinition.GridValue) {
                    mainDT = dt;
                } else if (dt.TableName == NameDefinition.GridDirectRates) {
                    directRatesDT = dt;
                } else if (dt.TableName == NameDefinition.GridBurdenRates) {
                    burdenRatesDT = dt;
                } else if (dt.TableName == NameDefinition.GridCERSelection) {
                    cerSelectionDT = dt;
                } else if (dt.TableName == NameDefinition.GridSensitivity) {
                    sensitivityDT = dt;
                } else if (dt.TableName == NameDefinition.GridProjectproperties) {
                    projectPropertiesDT = dt;
                } else if (dt.TableName.StartsWith(NameDefinition.GridWorksheetSets)) {
                    worksheetSetsDT = dt;
                } else if (dt.TableName.StartsWith(NameDefinition.GridMapping_)) {
                    mappingDT = dt;
                } else if (dt.TableName == NameDefinition.GridInputDiff) {
                    inputDiffTable = dt;
                } else if (dt.TableName == NameDefinition.GridMappingResourceSummary) {
                    mappingResourceSummaryDT = dt;
                }
            }

            // Old tables and sensitivities are cleared only after the new data set has loaded. If
            // the read fails, the previous report data stays in place.
            _reportDataSource.ClearDataTables();
            _reportDataSource.CostObjectToSensitivitiesDict.Clear();

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Creating direct rates data...");
            CreateDirectRatesDataTable(directRatesDT);

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Creating burden rates data...");
            CreateBurdenRatesDataTable(burdenRatesDT);

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Creating CER data...");
            CreateCERDataSet(cerSelectionDT);

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Creating PBS data...");
            // The PBS and main tables are built from the same raw value table, each with its own
            // column-type map.
            CreatePBSDataTable(mainDT, _reportConfiguration.PBSDataColumnToDataTypeDict);

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Creating main data...");
            CreateMainDataTable(mainDT, sensitivityDT, _reportConfiguration.MainDataColumnToDataTypeDict);

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Creating mapping Data...");
            CreateMappingDataTables(mappingDT, _reportConfiguration.ResourceMappingDataColumnToDataTypeDict);

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Building task...");
            // Tasks are built from the resource mapping table, so this step must run after
            // CreateMappingDataTables.
            BuildTasks();

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Creating input difference data...");
            CreateInputDiffDataTable(inputDiffTable);

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Creating mapping resource summary data...");
            CreateMappingResourceSummaryDataTable(mappingResourceSummaryDT);

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Creating project properties...");
            CreateProjectProperties(projectPropertiesDT);

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Creating worksheets data...");
            CreateWorksheetSets(worksheetSetsDT);

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Updating internal data...");
            UpdateUserOptions();

            // The returned step is one past the last step reported. The caller can pass it to
            // FillData as its starting step.
            currentStep++;
            return currentStep;
        }

        /// <summary>
        /// Fills the data.
        /// </summary>
        /// <param name="startingStep">The starting step.</param>
        /// <param name="totalSteps">The total steps.</param>
        /// <returns>A new integer value.</returns>
        public int FillData(int startingStep, int totalSteps) {
            int currentStep = startingStep;
            // No need to fill anything if data source is empty
            if (_reportDataSource.IsDataSourceNull()) {
                return currentStep;
            }
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Preparing filling data...");
            ClearNonPrimaryWorksheets();

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Filling main data...");
            CopyDataToPrimaryWorksheets();

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Adjusting main data...");
            AdjustPrimaryWorksheets();

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Updating main data...");
            // This runs after the primary worksheets are filled and adjusted, so the tables are
            // refreshed from the adjusted sheets.
            UpdatePrimaryDataTables();

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Filling mapping data...");
            CopyDataToMappingWorksheets();

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Filling activity data...");
            CopyDataToActivityWorksheets();

            currentStep++;
            Global.BackgroundWorkerReportProgress(_getDataBackGroundWorker, CommonUtilities.GetProgressBarValue(currentStep, totalSteps), CommonUtilities.GetStepString(_operationName, currentStep, totalSteps) + " Filling all other data...");

            FormatNonPrimaryWorksheets();
            SetActiveWorksheet(NameDefinition.WorksheetMainData);

            currentStep++;
            return currentStep;
        }

        /// <summary>
        /// Copies data from the data table to the worksheet.
        /// </summary>
        /// <param name="worksheet">The worksheet.</param>
        /// <param name="dataTable">The data table.</param>
        public void CopyWorksheetFromDataTable(IWorksheet worksheet, DataTable dataTable) {
            if (worksheet == null || dataTable == null) {
                return;
            }
            // The worksheet takes the table's name. The format choice below depends on this name.
            worksheet.Name = dataTable.TableName;
            IRange r = worksheet.Cells["A1"];
            // ID columns are set to text before the data is copied in. That keeps numeric-looking
            // IDs from being turned into numbers. The range covers the header row plus one row for
            // each data row.
            if (dataTable.TableName == NameDefinition.WorksheetBurdenRates || dataTable.TableName == NameDefinition.WorksheetDirectRates) {
                // Set ResourceID column format for all of the columns to be text
                int resourceIdOrdinal = dataTable.Columns[NameDefinition.ResourceID].Ordinal;
                CommonUtilities.Worksheet.SetRangeFormat(worksheet, 0, resourceIdOrdinal, dataTable.Rows.Count, resourceIdOrdinal, Global.TextFormat);
            } else if (dataTable.TableName == NameDefinition.WorksheetMainData) {
                // Set CostObjectID column format for all of the columns to be text
                int costObjectIdOrdinal = dataTable.Columns[NameDefinition.CostObjectID].Ordinal;
                CommonUtilities.Worksheet.SetRangeFormat(worksheet, 0, costObjectIdOrdinal, dataTable.Rows.Count, costObjectIdOrdinal, Global.TextFormat);

                // Set ActivityID column format for all of the columns to be text
                int activityIdOrdinal = dataTable.Columns[NameDefinition.ActivityID].Ordinal;
                CommonUtilities.Worksheet.SetRangeFormat(worksheet, 0, activityIdOrdinal, dataTable.Rows.Count, activityIdOrdinal, Global.TextFormat);
                
                // Set ResourceID column format for all of the columns to be text
                int resourceIdOrdinal = dataTable.Columns[NameDefinition.ResourceID].Ordinal;
                CommonUtilities.Worksheet.SetRangeFormat(worksheet, 0, resourceIdOrdinal, dataTable.Rows.Count, resourceIdOrdinal, Global.TextFormat);

                // Set MappingItemID column format for mapping items
                int mappingItemIdOrdinal = dataTable.Columns[NameDefinition.MappingItemID].Ordinal;
                CommonUtilities.Worksheet.SetRangeFormat(worksheet, 0, mappingItemIdOrdinal, dataTable.Rows.Count, mappingItemIdOrdinal, Global.TextFormat);
            }
            // The table is pasted starting at A1, with the header in row 0, to match the formatted
            // ranges.
            r.CopyFromDataTable(dataTable, SpreadsheetGear.Data.SetDataFlags.None);
        }

        /// <summary>
        /// Exports the belrotix files.
        /// </summary>
        /// <param name="tskFileName">Name of the TSK file.</param>
        /// <param name="errorMessage">The error message.</param>
        public void ExportBelroTixFiles(string tskFileName, ref string errorMessage) {
            string tskDirectoryName = Path.GetDirectoryName(tskFileName);
            string tskFileNameWithoutExtension = Path.GetFileNameWithoutExtension(tskFileName);
            string csvFileName = Path.Combine(tskDirectoryName, tskFileNameWithoutExtension + NameDefinition.ExtensionCSV); // resource hours/cost file
            string xmlFileName = Path.Combine(tskDirectoryName, tskFileNameWithoutExtension + NameDefinition.ExtensionXML); // target resources file
            string burFileName = Path.Combine(tskDirectoryName, tskFileNameWithoutExtension + NameDefinition.ExtensionBUR); // indirect rates file
            string ddrFileName = Path.Combine(tskDirectoryName, tskFileNameWithoutExtension + NameDefinition.ExtensionDDR); // direct rate file

            // The dictionary is filled by the direct rate export and read by the burden rate
            // export. Those two calls must keep that order.
            Dictionary<Tuple<string, string, string>, SortedDictionary<DateTime, List<Tuple<int, double>>>> resourceToMonthlyDataDict = new Dictionary<Tuple<string, string, string>, SortedDictionary<DateTime, List<Tuple<int, double>>>>(); // tuple of (tableName, resourceId, categoryId)

            // At least one project must be open, because First() throws on an empty set. When
            // several are open, whichever the set returns first is exported.
            Project tp6_prj = _application.Projects.ItemById(_projectIds.First());
            ExportBelroTixTskFile(tskFileName);
            ExportBelroTixResourceXMLFile(xmlFileName, tp6_prj);
            // Errors from this step and the CSV step are added to errorMessage, which the caller
            // must start as an empty string.
            ExportBelroTixDirectRateFile(ddrFileName, tp6_prj, resourceToMonthlyDataDict, ref errorMessage);
            ExportBelroTixBurdenRateFile(burFileName, tp6_prj, resourceToMonthlyDataDict);
            ExportBelroTixCsvFile(csvFileName, ref errorMessage);
            // An error message is kept only if the user chose to export at least one of the DDR,
            // BUR or CSV files. Otherwise it is cleared and the export counts as successful.
            if (errorMessage != string.Empty) {
                if (_reportConfiguration.UserConfiguration.Options.BelroTixExportDDR || _reportConfiguration.UserConfiguration.Options.BelroTixExportBUR || _reportConfiguration.UserConfiguration.Options.BelroTixExportCSV) {
                    errorMessage += "\n\nThis may cause inaccurate indirect rates file(.bur), direct rates file(.ddr) or resource hours/cost file(.csv) and eventually cause the mismatch between BelroTix cost and TruePlanner Cost.";
                    return;
                }
            }
            errorMessage = string.Empty;
        }

        /// <summary>
        /// Gets the mapping report table
        /// </summary>
        /// <param name="isForMappingSummary">A boolean value.</param>
        /// <param name="reportDataSource">The report data source.</param>
        /// <param name="reportConfiguration">The report configuration.</param>
        /// <returns>
        /// A datatable for the report for all of the mapping items.
        /// </returns>
        public static DataTable GetMappingReportTable(bool isForMappingSummary, ReportDataSource reportDataSource, ReportConfiguration reportConfiguration) {
            string itemId = NameDefinition.MappingItemID;
            string itemName = NameDefinition.MappingItemName;
            // With no mapping, rows are grouped and labelled by cost object instead of by mapping
            // item.
            if (!reportConfiguration.UserConfiguration.HasMapping()) {
                itemId = NameDefinition.CostObjectID;
                itemName = NameDefinition.CostObjectName;
            }
            
            Dictionary<string, string> item = new Dictionary<string, string>();
            item.Add(itemId, itemId);
            item.Add(itemName, itemName);
            item.Add(NameDefinition.Labor, NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours));
            item.Add(NameDefinition.Cost, NameDefinition.GetItemWithUnit(NameDefinition.Cost, reportConfiguration.CurrencySymbol));
            DataTable returnTable = null;
            // The non-short-circuit & evaluates both operands. In task mode the mapping summary
            // uses the activity report copy instead of the grouped table.
            if (reportConfiguration.UserConfiguration.Options.UserDefinedTask & isForMappingSummary) {
                returnTable = reportDataSource.ActivityMappingReportData.Copy();
            } else {
                returnTable = reportDataSource.ResourceMappingDataTable.AsEnumerable()
                .GroupBy(r => r.Field<string>(itemId))
                .Select(g => {
                    double? laborSum = 0;
                    double? costSum = 0;
                    DataRow newRow = reportDataSource.ResourceMappingDataTable.NewRow();
                    laborSum = g.Sum(r => r.Field<double?>(NameDefinition.Labor));
                    costSum = g.Sum(r => r.Field<double?>(NameDefinition.Cost));
                    newRow[itemId] = g.Select(r => r.Field<string>(itemId)).First();
                    newRow[itemName] = g.Select(r => r.Field<string>(itemName)).First();
                    newRow[NameDefinition.Labor] = laborSum;
                    newRow[NameDefinition.Cost] = costSum;
                    return newRow;
                })
                    .CopyToDataTable();
            }
            // Cost is removed before the columns are adjusted, so its header entry in the item map
            // never applies.
            if (!reportConfiguration.UserConfiguration.Options.ShowCostInSummary) {
                returnTable.Columns.Remove(NameDefinition.Cost);
            }
            CommonUtilities.AdjustColumns(returnTable, item);
            return returnTable;
        }

        /// <summary>
        /// Builds the tasks.
        /// </summary>
        public void BuildTasks() {
            // Task mode is assumed on, and each check below can turn it off. The task-building
            // loop only runs if all three checks pass. Otherwise tasks are grouped by mapping item
            // id.
            _reportConfiguration.UserConfiguration.Options.UserDefinedTask = true;

            // Clear the task collection
            _reportDataSource.Tasks.Clear();

            // The WBS Attributes are empty, there is no need to build/overwrite the task list
            if (_reportDataSource.WbsAttributes.Count == 0) {
                _reportConfiguration.UserConfiguration.Options.UserDefinedTask = false;
            }

            // If the "TaskOrResource" attribute doesn't exist, then no need to build the task list
            if (!_reportDataSource.WbsAttributes.HasAttribute(NameDefinition.ATTRIBUTE_TASKORRESOURCE)) {
                _reportConfiguration.UserConfiguration.Options.UserDefinedTask = false;
            }

            // If there are multiple mapping identifiers that map to the same Task Id, they have to have the same Tasks or Resources value
            if (!_reportDataSource.WbsAttributes.HasUniqueTaskIds()) {
                _reportConfiguration.UserConfiguration.Options.UserDefinedTask = false;
            }

            if (_reportConfiguration.UserConfiguration.Options.UserDefinedTask) {
                foreach (KeyValuePair<string, List<Tuple<string, WbsAttribute>>> mapIdToAttributesKVP in _reportDataSource.WbsAttributes) {
                    string keyId = mapIdToAttributesKVP.Key;
                    List<Tuple<string, WbsAttribute>> wbsAttributes = mapIdToAttributesKVP.Value;
                    WbsAttribute taskIdAttribute = _reportDataSource.WbsAttributes.GetAttribute(wbsAttributes, NameDefinition.ATTRIBUTE_TASKID);
                    WbsAttribute taskOrResourceAttribute = _reportDataSource.WbsAttributes.GetAttribute(wbsAttributes, NameDefinition.ATTRIBUTE_TASKORRESOURCE);

                    string taskId = taskIdAttribute.Value.ToString();
                    string taskOrResource = taskOrResourceAttribute.Value.ToString();

                    // Only the first row with this mapping item id is used as the task row. Its
                    // name and row reference describe the task as a whole.
                    DataRow mappingDataRow = _reportDataSource.ResourceMappingDataTable.AsEnumerable().FirstOrDefault(r => r.Field<string>(NameDefinition.MappingItemID).ToString() == keyId);

                    // Every key in the WBS attributes must have a row in the resource mapping
                    // table. A missing one stops the whole build instead of being skipped.
                    if (mappingDataRow == null) {
                        throw new Exception($"Can't find the mapping item! \"{keyId}\"");
                    }

                    // If "TaskOrResource" = ATTRIBUTE_VALUE_TASK, then create and add task (based on taskID) to the Tasks collection
                    if (string.Compare(taskOrResource, NameDefinition.ATTRIBUTE_VALUE_TASK, true) == 0) {
                        // Each task id may be defined by only one "task" entry. A second one
                        // throws rather than overwriting the first.
                        if (_reportDataSource.Tasks.GetTask(taskId) != null) {
                            throw new Exception($"Duplicated tasks are found with the same taskId: \"{taskId}\"!");
                        }
                        Task task = new Task();
                        task.Id = taskId;
                        task.KeyId = keyId;
                        task.Name = mappingDataRow[NameDefinition.MappingItemName].ToString();
                        task.TaskRow = mappingDataRow;
                        _reportDataSource.Tasks.Add(task);

                        // If "TaskOrResource" = ATTRIBUTE_VALUE_RESOURCE, then add the resource rows to the task with the same task id and widen its start/end dates
                    } else if (string.Compare(taskOrResource, NameDefinition.ATTRIBUTE_VALUE_RESOURCE, true) == 0) {
                        // Rows with an empty ResourceID are left out. These rows carry the mapping
                        // item's overall cost, not a single resource.
                        var resourceMappingRows = _reportDataSource.ResourceMappingDataTable.AsEnumerable().Where(x => x.Field<string>(NameDefinition.MappingItemID) == keyId && !string.IsNullOrEmpty(x.Field<string>(NameDefinition.ResourceID)));
                        if (resourceMappingRows.Count() > 0) {
                            // A "resource" entry must follow its "task" entry in the order the WBS
                            // attributes are enumerated. If the task has not been added yet, this
                            // throws even when the task appears later.
                            Task taskToUpdate = _reportDataSource.Tasks.GetTask(taskId);
                            if (taskToUpdate == null) {
                                throw new Exception($"Can't find the task with taskId: \"{taskId}\"!");
                            }
                            taskToUpdate.ResRows.AddRange(resourceMappingRows);
                            // The dates are recomputed over all resource rows gathered so far.
                            // Each later resource entry can only widen the task's span. For
                            // example, rows running Jan–Mar and then Feb–Jun give Jan–Jun.
                            taskToUpdate.StartDate = taskToUpdate.ResRows.Min(r => (DateTime)r[NameDefinition.StartDate]);
                            taskToUpdate.EndDate = taskToUpdate.ResRows.Max(r => (DateTime)r[NameDefinition.EndDate]);
                        }
                    } else {
                        throw new Exception($"Invalid value for Task/Resource definition! \"{taskOrResource}\"");
                    }
                }
            } else {
                foreach (DataRow dr in _reportDataSource.ResourceMappingDataTable.Rows) {
                    // ResourceId will be empty for row which represent the overall cost of mapping items
                    if (dr[NameDefinition.ResourceID] != DBNull.Value) {
                        string mappingItemId = dr[NameDefinition.MappingItemID].ToString();
                        // The lookup uses KeyId, which in this mode equals the mapping item id. So
                        // every resource row of one mapping item goes to the same task.
                        Task task = _reportDataSource.Tasks.GetTaskByKeyId(mappingItemId);

                        if (task == null) {
                            // Initialize a task object using DataRow dr as task row
                            Task newTask = new Task();
                            newTask.Id = mappingItemId;
                            newTask.Name = dr[NameDefinition.MappingItemName].ToString();
                            newTask.StartDate = Convert.ToDateTime(dr[NameDefinition.StartDate]);
                            newTask.EndDate = Convert.ToDateTime(dr[NameDefinition.EndDate]);
                            newTask.KeyId = mappingItemId;
                            newTask.TaskRow = dr;

                            // Add the resource rows of this mapping item to the task
                            List<DataRow> mappingItemRows = GetResourceMappingDataRowsByMappingItemId(_reportDataSource, mappingItemId);
                            if (mappingItemRows.Count() > 0) {
                                newTask.ResRows.AddRange(mappingItemRows);
                            }
                            _reportDataSource.Tasks.Add(newTask);
                        } else {
                            // Make sure the start/end dates encompass the dates for the resources as well, to show up in the chart
                            DateTime startDate = Convert.ToDateTime(dr[NameDefinition.StartDate]);
                            DateTime endDate = Convert.ToDateTime(dr[NameDefinition.EndDate]);
                            if (startDate < task.StartDate) {
                                task.StartDate = startDate;
                            }
                            if (endDate > task.EndDate) {
                                task.EndDate = endDate;
                            }
                        }
                    }
                }
            }
            // Tasks with no resource rows are dropped, in both modes. A "task" row with no
            // matching "resource" rows therefore never appears in the task list.
            _reportDataSource.Tasks.RemoveAll(t => t.ResRows.Count == 0);
            // This runs after the task list is final, so the resource column dictionary matches
            // the tasks that survived the filter above.
            _reportConfiguration.CreateReportTableResourcesColumnDict();
        }
    }
}

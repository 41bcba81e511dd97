/*
 * Holds everything one report build works on: a SpreadsheetGear workbook in a workbook set of its
 * own, the input data tables, lookup dictionaries keyed by resource, activity, period and
 * cost-object ids, and header strings for the proposal. The constructor creates every dictionary,
 * the task and property holders, and the workbook, and it sets most strings to empty, so callers
 * can add entries without null checks. The data tables start null and are assigned by other code.
 * Clear returns the object to that state between reports while keeping the same workbook set.
 * IsDataSourceNull and GetPrimaryDataTables treat the direct rates, burden rates and main data
 * tables as the required inputs.
 */
using SpreadsheetGear;
using System;
using System.Collections.Generic;
using System.Data;
using TPApiSupport.ReportData;
using static TrueBOE.CommonUtilities;

namespace TrueBOE.Model
{
    public class ReportDataSource
    {
        /// <summary>
        /// Created once per instance; the first workbook and every replacement that Clear makes are
        /// added to this same set.
        /// </summary>
        private IWorkbookSet _worksheetSet = null;
        public IWorkbook Workbook { get; set; }
        public DataTable DirectRatesDataTable { get; set; }
        public DataTable BurdenRatesDataTable { get; set; }
        public DataSet CERDataSet { get; set; }
        public DataTable PBSDataTable { get; set; }
        public DataTable MainDataTable { get; set; }
        public DataTable MappingStructureAttributesDataTable { get; set; }
        public DataTable ResourceMappingDataTable { get; set; }
        public DataTable ResourceMappingReportData { get; set; }
        public DataTable ActivityMappingReportData { get; set; }
        public DataTable InputDiffDataTable { get; set; }
        public DataTable MappingResourceSummaryDataTable { get; set; }
        public WbsAttributes WbsAttributes { get; set; }
        /// <summary>
        /// The keys and values here are plain row and column numbers; nothing in this class fills
        /// them or checks their ranges.
        /// </summary>
        public Dictionary<int, Tuple<int, int>> RowAddressToSumRangeDict { get; set; }
        public Dictionary<string, Global.ColumnIndexName> MainDataColumnAddressDict { get; set; }
        public Dictionary<string, Global.ColumnIndexName> ResourceMappingDataColumnAddressDict { get; set; }
        public Dictionary<string, Global.ColumnIndexName> ActivityMappingDataColumnAddressDict { get; set; }
        /// <summary>
        /// Tuple keys compare their components by value, so a newly built tuple with the same
        /// resource id and DateTime finds an existing entry. The DateTime must match exactly,
        /// including its time part.
        /// </summary>
        public Dictionary<Tuple<string, DateTime>, int> MainDataResourceIdPeriodTupleToRowIndexDict { get; set; }
        public Dictionary<string, List<DataRow>> MainDataResourceIdToRowsDict { get; set; }
        public Dictionary<string, int> ResourceIdToRowAddressDict { get; set; }
        public Dictionary<Tuple<string, string>, Global.StartEndRow> ActivityIdResourceIdToRowIndexesDict { get; set; }
        public Dictionary<string, Global.StartEndRow> ActivityIdToRowIndexesDict { get; set; }
        public Dictionary<string, List<DataRow>> ResourceMappingDataMappingItemIdToRowsDict { get; set; }
        public Dictionary<Tuple<string, string>, DataRow> ResourceMappingDataMappingItemIdResourceIdTupleToRowDict { get; set; }
        /// <summary>
        /// Rate values are stored as strings, not numbers, in both rate dictionaries.
        /// </summary>
        public Dictionary<Tuple<string, string, string, int>, string> BurdenRatesDict { get; set; }
        public Dictionary<Tuple<string, string>, string> DirectRatesDict { get; set; }
        public Dictionary<string, List<Sensitivity>> CostObjectToSensitivitiesDict { get; set; }
        public Dictionary<Tuple<string, string>, Model.Sensitivity> NonDefaultCostObjectInputToSensitivityDict { get; set; }
        public Dictionary<string, string> ResIdToActIdDict { get; set; }
        public Dictionary<string, Tuple<string, string>> ActIdToCoIdNameDict { get; set; }
        public Dictionary<string, string> CoIdToFirstLevelCoIdDict { get; set; }
        public Dictionary<string, string> FirstLevelItems { get; set; }
        public string SystemCostObjectName { get; set; }
        public string Proposal { get; set; }
        public string ProposalNumber { get; set; }
        public string RFQRef { get; set; }
        public string ProposalManager { get; set; }
        public string RateTables { get; set; }
        public string Page { get; set; }
        public string ProjectFileName { get; set; }
        /// <summary>
        /// Unlike the strings above, these two worksheet names are not set by the constructor, so
        /// they stay null until assigned or until Clear sets them to empty.
        /// </summary>
        public string ResourceMappingWorksheetName { get; set; }
        public string ActivityMappingWorksheetName { get; set; }
        public Tasks Tasks { get; set; }
        public ProjectProperties ProjectProperties { get; set; }
        public DataTable WorksheetSetsDataTable { get; set; }

        #region Constructor
        /// <summary>
        /// The data tables and WorksheetSetsDataTable are left null here, so IsDataSourceNull
        /// returns true on a new instance until the three required tables are assigned.
        /// </summary>
        public ReportDataSource()
        {
            // Factory.GetWorkbookSet creates a new workbook set, and Workbooks.Add puts a blank
            // workbook into it.
            _worksheetSet = Factory.GetWorkbookSet();
            Workbook = _worksheetSet.Workbooks.Add();
            WbsAttributes = new WbsAttributes();
            RowAddressToSumRangeDict = new Dictionary<int, Tuple<int, int>>();
            MainDataColumnAddressDict = new Dictionary<string, Global.ColumnIndexName>();
            ResourceMappingDataColumnAddressDict = new Dictionary<string, Global.ColumnIndexName>();
            ActivityMappingDataColumnAddressDict = new Dictionary<string, Global.ColumnIndexName>();
            MainDataResourceIdPeriodTupleToRowIndexDict = new Dictionary<Tuple<string, DateTime>, int>();
            MainDataResourceIdToRowsDict = new Dictionary<string, List<DataRow>>();
            ResourceIdToRowAddressDict = new Dictionary<string, int>();
            ActivityIdResourceIdToRowIndexesDict = new Dictionary<Tuple<string, string>, Global.StartEndRow>();
            ActivityIdToRowIndexesDict = new Dictionary<string, Global.StartEndRow>();
            CostObjectToSensitivitiesDict = new Dictionary<string, List<Model.Sensitivity>>();
            NonDefaultCostObjectInputToSensitivityDict = new Dictionary<Tuple<string, string>, Model.Sensitivity>();
            ResIdToActIdDict = new Dictionary<string, string>();
            ActIdToCoIdNameDict = new Dictionary<string, Tuple<string, string>>();
            CoIdToFirstLevelCoIdDict = new Dictionary<string, string>();
            ResourceMappingDataMappingItemIdToRowsDict = new Dictionary<string, List<DataRow>>();
            ResourceMappingDataMappingItemIdResourceIdTupleToRowDict = new Dictionary<Tuple<string, string>, DataRow>();
            FirstLevelItems = new Dictionary<string, string>();
            BurdenRatesDict = new Dictionary<Tuple<string, string, string, int>, string>();
            DirectRatesDict = new Dictionary<Tuple<string, string>, string>();
            SystemCostObjectName = string.Empty;
            Proposal = string.Empty;
            ProposalNumber = string.Empty;
            RFQRef = string.Empty;
            ProposalManager = string.Empty;
            RateTables = string.Empty;
            Page = string.Empty;
            ProjectFileName = string.Empty;
            Tasks = new Model.Tasks();
            ProjectProperties = new ProjectProperties();
        }
        #endregion
        #region Methods
        /// <summary>
        /// The old workbook is closed before a fresh one is added to the same set, so only one
        /// workbook from this object stays open. The dictionaries are emptied in place rather than
        /// replaced, so any other code that holds a reference to one sees it emptied too. After
        /// this call IsDataSourceNull returns true.
        /// </summary>
        public void Clear()
        {
            Workbook.Close();
            Workbook = _worksheetSet.Workbooks.Add();
            ClearDataTables();
            WbsAttributes.Clear();
            RowAddressToSumRangeDict.Clear();
            MainDataColumnAddressDict.Clear();
            ResourceMappingDataColumnAddressDict.Clear();
            ActivityMappingDataColumnAddressDict.Clear();
            MainDataResourceIdPeriodTupleToRowIndexDict.Clear();
            MainDataResourceIdToRowsDict.Clear();
            ResourceIdToRowAddressDict.Clear();
            ActivityIdResourceIdToRowIndexesDict.Clear();
            ActivityIdToRowIndexesDict.Clear();
            CostObjectToSensitivitiesDict.Clear();
            NonDefaultCostObjectInputToSensitivityDict.Clear();
            ResIdToActIdDict.Clear();
            ActIdToCoIdNameDict.Clear();
            CoIdToFirstLevelCoIdDict.Clear();
            ResourceMappingDataMappingItemIdToRowsDict.Clear();
            ResourceMappingDataMappingItemIdResourceIdTupleToRowDict.Clear();
            FirstLevelItems.Clear();
            BurdenRatesDict.Clear();
            DirectRatesDict.Clear();
            SystemCostObjectName = string.Empty;
            Proposal = string.Empty;
            ProposalNumber = string.Empty;
            RFQRef = string.Empty;
            ProposalManager = string.Empty;
            RateTables = string.Empty;
            Page = string.Empty;
            ProjectFileName = string.Empty;
            ResourceMappingWorksheetName = string.Empty;
            ActivityMappingWorksheetName = string.Empty;
            Tasks.Clear();
            ProjectProperties.Clear();
        }

        /// <summary>
        /// Only the references are dropped. The tables are neither cleared nor disposed, so a
        /// caller that still holds one keeps its rows.
        /// </summary>
        public void ClearDataTables()
        {
            DirectRatesDataTable = null;
            BurdenRatesDataTable = null;
            CERDataSet = null;
            PBSDataTable = null;
            MainDataTable = null;
            MappingStructureAttributesDataTable = null;
            ResourceMappingDataTable = null;
            ResourceMappingReportData = null;
            ActivityMappingReportData = null;
            InputDiffDataTable = null;
            MappingResourceSummaryDataTable = null;
            WorksheetSetsDataTable = null;
        }

        /// <summary>
        /// Returns true when any one of the three required tables is null. Other tables, such as
        /// PBSDataTable or CERDataSet, may still be null when this returns false.
        /// </summary>
        public bool IsDataSourceNull()
        {
            if (DirectRatesDataTable == null || BurdenRatesDataTable == null || MainDataTable == null)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Always returns three entries in a fixed order: direct rates, burden rates, then main
        /// data. Entries can be null, so check IsDataSourceNull first.
        /// </summary>
        public List<DataTable> GetPrimaryDataTables()
        {
            return new List<DataTable> { DirectRatesDataTable, BurdenRatesDataTable, MainDataTable };
        }

        /// <summary>
        /// Returns null when there is no workbook. Otherwise the name lookup is passed to the
        /// shared Worksheets helper, which searches the current workbook's sheets.
        /// </summary>
        public IWorksheet GetWorksheet(string worksheetName)
        {
            if (Workbook == null)
            {
                return null;
            }
            return Worksheets.GetWorksheet(Workbook.Worksheets, worksheetName);
        }
        #endregion
    }
}

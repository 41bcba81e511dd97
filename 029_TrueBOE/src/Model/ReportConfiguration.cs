/*
 * Holds the settings for one report run and builds the lookup tables that depend on them. There
 * are two kinds: maps from a column name to a .NET type for each input table, and maps from a
 * source column name to a report header for each output table. Every column name comes from
 * NameDefinition. Several maps change shape with UserConfiguration.HasMapping(), the Options
 * flags, CalculateCER or CurrencySymbol, and each one reads those values only at the moment it is
 * built. The constructor builds everything in a fixed order, and setting SelectMappingName
 * rebuilds the mapping-dependent maps in place. The Get*ColName methods use the same HasMapping()
 * test to pick which column a caller should read.
 */
using System;
using System.Collections.Generic;

namespace TrueBOE.Model
{
    public class ReportConfiguration
    {
        /// <summary>
        /// Must stay non-null: HasCERColumns, every HasMapping() test, the resources header map and
        /// the SelectMappingName getter and setter all dereference it, and a null here makes them
        /// throw NullReferenceException. Assigning a different instance does not rebuild any map,
        /// so maps built from the old instance's options remain as they were.
        /// </summary>
        public UserConfiguration UserConfiguration { get; set; }

        // other
        public string DataSource { get; set; }
        public string ReportPath { get; set; }
        public string ReportName { get; set; }
        /// <summary>
        /// Read only when a header map containing cost columns is built, where it becomes the unit
        /// part of the labor, material, ODC and total column names. Changing it later affects only
        /// maps built after the change, such as a new call to CreateReportTableResourcesColumnDict
        /// or CreateResourceReportTableColumnDict.
        /// </summary>
        public string CurrencySymbol { get; set; }
        public bool GenerateActivitiyId { get; set; }
        public bool Rerun { get; set; }
        /// <summary>
        /// The value is stored on UserConfiguration, not in this class, so the getter only reads it
        /// back from there.
        /// </summary>
        public string SelectMappingName
        {
            get
            {
                return UserConfiguration.SelectMappingName;
            }
            set
            {
                UserConfiguration.SelectMappingName = value;
                // This static update runs before the rebuilds below, so they read NameDefinition
                // as it stands after the new mapping name is applied.
                NameDefinition.UpdateMappingNames(UserConfiguration.SelectMappingName);
                // Rebuilds the existing dictionary by Clear then Add, so any caller already
                // holding the reference sees the new columns. The CER columns appear in main data
                // only if HasCERColumns() is true at this moment.
                CreateMainDataColumnToDataTypeDict();
                CreateResourceMappingDataColumnToDataTypeDict();
                // The activity-mapping and CER-selection maps must already exist here, because
                // Clear on a null map throws. That is why the constructor assigns them before it
                // first sets this property.
                ActivityMappingDataColumnToDataTypeDict.Clear();
                FillActivityMappingDataColumnToDataTypeDict(ActivityMappingDataColumnToDataTypeDict);
                CERSelectionForCostObjectsColumnToDataTypeDict.Clear();
                FillCERSelectionsColumnToDataTypeDict(CERSelectionForCostObjectsColumnToDataTypeDict);

                // Only main data, resource mapping, activity mapping, CER selection for cost
                // objects and the activity header map are rebuilt. The PBS, CER info, cost-driver,
                // worksheet-set, burden-rate and other header maps keep their current contents.
                CreateReportTableActivityColumnDict();
            }
        }
        public List<string> MappingNames { get; set; }
        public bool GroupByName { get; set; }


        // pbs columns in mainData
        public Dictionary<string, Type> PBSDataColumnToDataTypeDict { get; set; }
        // mainData
        public Dictionary<string, Type> MainDataColumnToDataTypeDict { get; set; }
        // resourceMappingData
        public Dictionary<string, Type> ResourceMappingDataColumnToDataTypeDict { get; set; }
        // activityMappingData
        public Dictionary<string, Type> ActivityMappingDataColumnToDataTypeDict { get; set; }
        // Cost Estimating Relationships
        // cerData
        public Dictionary<string, Type> CERColumnToDataTypeDict { get; set; }
        // cerInfoForCostObjectTypes
        public Dictionary<string, Type> CERInfoForCostObjectTypesColumnToDataTypeDict { get; set; }
        // cerInfoForCostObjects
        public Dictionary<string, Type> CERInfoForCostObjectsColumnToDataTypeDict { get; set; }
        // cerSelectionForCostObjectTypes
        public Dictionary<string, Type> CERSelectionForCostObjectTypesColumnToDataTypeDict { get; set; }
        // cerSelectionForCostObjects
        public Dictionary<string, Type> CERSelectionForCostObjectsColumnToDataTypeDict { get; set; }
        // cerSelectionsFindingData
        public Dictionary<string, Type> CERSelectionsFindingDataColumnToDataTypeDict { get; set; }
        // costDriver
        public Dictionary<string, Type> CostDriverColumnToDataTypeDict { get; set; }
        // worksheetSetData
        public Dictionary<string, Type> WorksheetSetDataColumnToDataTypeDict { get; set; }
        // burdenRates
        public Dictionary<string, Type> BurdenRatesColumnToDataTypeDict { get; set; }

        // report table dictionaries
        // result
        public Dictionary<string, string> ReportTableActivityColumnDict { get; set; }
        // result
        public Dictionary<string, string> ReportTableResourcesColumnDict { get; set; }
        // output
        public Dictionary<string, string> ReportTableResourceByYearColumnDict { get; set; }
        // output
        public Dictionary<string, string> ReportTableInputDiffColumnDict { get; set; }
        // costDriver
        public Dictionary<string, string> ReportTableNonDefaultInputSummaryColumnDict { get; set; }


        // To calculate CERs
        public bool CalculateCER { get; set; }

        /// <summary>
        /// Both flags must be on. For example, CalculateCER = true with ExecutableExcel = false
        /// gives false, so main data gets no CER columns and GetLaborColName stays on Hours.
        /// </summary>
        public bool HasCERColumns()
        {
            return CalculateCER && UserConfiguration.Options.ExecutableExcel;
        }

        /// <summary>
        /// Order matters here. UserConfiguration is created first because the builders read it.
        /// CurrencySymbol is set before any map that embeds it. Every map that the
        /// SelectMappingName setter clears is assigned before that setter first runs.
        /// </summary>
        public ReportConfiguration()
        {
            // Created before anything else, because CreateMainDataColumnToDataTypeDict (through
            // HasCERColumns) and CreateReportTableActivityColumnDict read it during this
            // constructor.
            UserConfiguration = new UserConfiguration();

            DataSource = string.Empty;

            ReportName = string.Empty;
            ReportPath = string.Empty;
            Rerun = true;
            // Set before the header maps below that put the symbol into their cost column names,
            // so both the resources map and the resource-by-year map start with "$".
            CurrencySymbol = "$";

            // dataframes
            CreatePBSDataColumnToDataTypeDict();

            // excel => mainData
            CreateMainDataColumnToDataTypeDict();

            // excel => resourceMappingData
            CreateResourceMappingDataColumnToDataTypeDict();

            // excel => activityMappingData
            ActivityMappingDataColumnToDataTypeDict = CreateActivityMappingDataColumnToDataTypeDict();

            // excel => cerData
            CERColumnToDataTypeDict = CreateCERColumnToDataTypeDict();

            // A fresh dictionary built only here. No other member of this class rebuilds the CER,
            // CER info, CER-for-types, finding-data, cost-driver or input-diff maps.
            CERInfoForCostObjectTypesColumnToDataTypeDict = CreateCERInfoForCostObjectTypesColumnToDataTypeDict();

            // excel => cerInfoForCostObjects
            CERInfoForCostObjectsColumnToDataTypeDict = CreateCERInfoForCostObjectsColumnToDataTypeDict();

            // Type-level selections have a fixed column set. The cost-object selection map built
            // next is also refilled by the SelectMappingName setter.
            CERSelectionForCostObjectTypesColumnToDataTypeDict = CreateCERSelectionForCostObjectTypesColumnToDataTypeDict();

            // excel => cerSelectionForCostObjects
            CERSelectionForCostObjectsColumnToDataTypeDict = CreateCERSelectionForCostObjectsColumnToDataTypeDict();

            // excel => cerSelectionsFindingData
            CERSelectionsFindingDataColumnToDataTypeDict = CreateCERSelectionsFindingDataColumnToDataTypeDict();

            // output
            CreateReportTableActivityColumnDict();
            // Built with the Options values the new UserConfiguration holds right now. Because the
            // SelectMappingName setter does not touch this map, it keeps those flags until
            // CreateReportTableResourcesColumnDict is called again.
            CreateReportTableResourcesColumnDict();

            // output
            ReportTableResourceByYearColumnDict = CreateReportTableResourceByYearColumnDict();
            // excel => costDriver
            CostDriverColumnToDataTypeDict = CreateCostDriverColumnToDataTypeDict();
            // output
            ReportTableInputDiffColumnDict = CreateReportTableInputDiffColumnDict();
            // costDriver
            ReportTableNonDefaultInputSummaryColumnDict = CreateReportTableNonDefaultInputSummaryColumnDict();

            // Worksheet-set and burden-rate maps are built only here and are left alone by the
            // SelectMappingName setter.
            CreateWorksheetSetDataColumnToDataTypeDict();
            CreateBurdenRatesTableColumnsTypeDict();


            GenerateActivitiyId = true;
            // Goes through the property setter, which stores the empty name, updates
            // NameDefinition and rebuilds the mapping-dependent maps. Those maps are therefore
            // built twice during construction, and the second build is the one that remains.
            SelectMappingName = string.Empty;
            MappingNames = new List<string>();
            GroupByName = true;
            // Set last, but CalculateCER is already false whenever the maps above are built, so
            // main data starts without CER columns. After CalculateCER is turned on,
            // CreateMainDataColumnToDataTypeDict or the SelectMappingName setter must run again to
            // add those columns.
            CalculateCER = false;
        }

        /// <summary>
        /// Returns Hours normally and CalculatedHours when HasCERColumns() is true. This matches
        /// the extra column that CreateMainDataColumnToDataTypeDict adds in that case, so the name
        /// returned exists in the main data map built under the same flags.
        /// </summary>
        public string GetLaborColName()
        {
            string c = NameDefinition.Hours;
            if (HasCERColumns())
            {
                c = NameDefinition.CalculatedHours;
            }
            return c;
        }

        /// <summary>
        /// Like the other Get*ColName methods, it chooses by UserConfiguration.HasMapping() between
        /// a column of the mapped data and one of the unmapped data. With a mapping it returns
        /// CostObjectName, otherwise CostObject.
        /// </summary>
        public string GetCostObjectColName()
        {
            if (UserConfiguration.HasMapping())
            {
                return NameDefinition.CostObjectName;
            }
            return NameDefinition.CostObject;
        }

        public string GetActivityColName()
        {
            if (UserConfiguration.HasMapping())
            {
                return NameDefinition.ActivityName;
            }
            return NameDefinition.Activity;
        }

        /// <summary>
        /// With a mapping, rows are grouped by MappingItemName, and otherwise by Resource. The
        /// group-by column therefore matches GetResourceColName only when no mapping is active,
        /// since that method returns ResourceName under a mapping.
        /// </summary>
        public string GetGroupByColName()
        {
            if (UserConfiguration.HasMapping())
            {
                return NameDefinition.MappingItemName;
            }
            return NameDefinition.Resource;
        }

        public string GetResourceColName()
        {
            if (UserConfiguration.HasMapping())
            {
                return NameDefinition.ResourceName;
            }
            return NameDefinition.Resource;
        }

        /// <summary>
        /// Mapped data uses Cost and unmapped data uses TotalCost. Both are Double columns in the
        /// main data map, so either name can be looked up there.
        /// </summary>
        public string GetCostColName()
        {
            if (UserConfiguration.HasMapping())
            {
                return NameDefinition.Cost;
            }
            return NameDefinition.TotalCost;
        }

        /// <summary>
        /// Under a mapping the item key is MappingItemID, which is also the ID that
        /// GetGroupByIdColName and GetResourceIdColName return in that case.
        /// </summary>
        public string GetItemIdColName()
        {
            if (UserConfiguration.HasMapping())
            {
                return NameDefinition.MappingItemID;
            }
            return NameDefinition.CostObjectID;
        }

        /// <summary>
        /// Gives the same result as GetResourceIdColName: MappingItemID under a mapping and
        /// ResourceID otherwise.
        /// </summary>
        public string GetGroupByIdColName()
        {
            if (UserConfiguration.HasMapping())
            {
                return NameDefinition.MappingItemID;
            }
            return NameDefinition.ResourceID;
        }

        public string GetResourceIdColName()
        {
            if (UserConfiguration.HasMapping())
            {
                return NameDefinition.MappingItemID;
            }
            return NameDefinition.ResourceID;
        }

        /// <summary>
        /// Returns a new map from source column to report header for the CER table at the requested
        /// level. Only NameDefinition.Resource and NameDefinition.Activity are recognised, and any
        /// other value, null included, gives an empty dictionary.
        /// </summary>
        public Dictionary<string, string> GetReportTableCERColumnDict(string reportLevel)
        {

            Dictionary<string, string> reportTableColumnDict = new Dictionary<string, string>();

            // The == test on strings is an ordinal, case-sensitive comparison, so reportLevel must
            // match the NameDefinition value exactly.
            if (reportLevel == NameDefinition.Resource)
            {
                reportTableColumnDict.Add(NameDefinition.ResourceID, NameDefinition.ResourceID);
                reportTableColumnDict.Add(NameDefinition.Resource, NameDefinition.ResourceName);
                reportTableColumnDict.Add(NameDefinition.Equation, NameDefinition.CER);
                reportTableColumnDict.Add(NameDefinition.InputValue, NameDefinition.InputValue);
                // The calculated hours header depends on the level: CalculatedResourceHours here
                // and CalculatedActivityHours in the activity branch. The Equation column is shown
                // as CER in both branches.
                reportTableColumnDict.Add(NameDefinition.CalculatedHours, NameDefinition.CalculatedResourceHours);
                reportTableColumnDict.Add(NameDefinition.CERChart, NameDefinition.CERChart);
            }
            else if (reportLevel == NameDefinition.Activity)
            {
                reportTableColumnDict.Add(NameDefinition.ActivityID, NameDefinition.ActivityID);
                reportTableColumnDict.Add(NameDefinition.ActivityName, NameDefinition.ActivityName);
                reportTableColumnDict.Add(NameDefinition.Equation, NameDefinition.CER);
                reportTableColumnDict.Add(NameDefinition.InputValue, NameDefinition.InputValue);
                reportTableColumnDict.Add(NameDefinition.CalculatedHours, NameDefinition.CalculatedActivityHours);
                reportTableColumnDict.Add(NameDefinition.CERChart, NameDefinition.CERChart);
            }

            return reportTableColumnDict;
        }

        /// <summary>
        /// Reuses the existing dictionary when there is one and clears it, so references handed out
        /// earlier stay valid. The other Create* methods that assign a property follow the same
        /// pattern.
        /// </summary>
        public void CreatePBSDataColumnToDataTypeDict()
        {
            if (PBSDataColumnToDataTypeDict == null)
            {
                PBSDataColumnToDataTypeDict = new Dictionary<string, Type>();
            }
            else
            {
                PBSDataColumnToDataTypeDict.Clear();
            }

            // CostObjectLevel is typed long both here and in main data, so the two tables agree on
            // that column's type.
            PBSDataColumnToDataTypeDict.Add(NameDefinition.CostObjectLevel, typeof(long));
            PBSDataColumnToDataTypeDict.Add(NameDefinition.CostObjectID, typeof(string));
            PBSDataColumnToDataTypeDict.Add(NameDefinition.CostObject, typeof(string));
            PBSDataColumnToDataTypeDict.Add(NameDefinition.CostObjectDefinitionName, typeof(string));
        }

        /// <summary>
        /// Public so it can be rebuilt after CalculateCER or Options.ExecutableExcel changes. Like
        /// every Add here, a key that repeats an earlier one throws ArgumentException, which would
        /// leave the map partly filled.
        /// </summary>
        public void CreateMainDataColumnToDataTypeDict()
        {
            if (MainDataColumnToDataTypeDict == null)
            {
                MainDataColumnToDataTypeDict = new Dictionary<string, Type>();
            }
            else
            {
                MainDataColumnToDataTypeDict.Clear();
            }

            MainDataColumnToDataTypeDict.Add(NameDefinition.ActivityID, typeof(string));
            MainDataColumnToDataTypeDict.Add(NameDefinition.Activity, typeof(string));
            MainDataColumnToDataTypeDict.Add(NameDefinition.ActivityDefinitionName, typeof(string));
            MainDataColumnToDataTypeDict.Add(NameDefinition.ActivityDescription, typeof(string));
            MainDataColumnToDataTypeDict.Add(NameDefinition.CostObjectID, typeof(string));
            MainDataColumnToDataTypeDict.Add(NameDefinition.CostObject, typeof(string));
            MainDataColumnToDataTypeDict.Add(NameDefinition.CostObjectDefinitionName, typeof(string));
            MainDataColumnToDataTypeDict.Add(NameDefinition.CostObjectLevel, typeof(long));
            MainDataColumnToDataTypeDict.Add(NameDefinition.ResourceID, typeof(string));
            MainDataColumnToDataTypeDict.Add(NameDefinition.Resource, typeof(string));
            MainDataColumnToDataTypeDict.Add(NameDefinition.ResourceDefinitionName, typeof(string));
            MainDataColumnToDataTypeDict.Add(NameDefinition.ResourceDescription, typeof(string));
            MainDataColumnToDataTypeDict.Add(NameDefinition.ResourceType, typeof(string));
            MainDataColumnToDataTypeDict.Add(NameDefinition.StartDate, typeof(DateTime));
            MainDataColumnToDataTypeDict.Add(NameDefinition.EndDate, typeof(DateTime));
            MainDataColumnToDataTypeDict.Add(NameDefinition.MappingItemID, typeof(string));
            MainDataColumnToDataTypeDict.Add(NameDefinition.Dept, typeof(string));
            MainDataColumnToDataTypeDict.Add(NameDefinition.BurdenPool, typeof(string));
            MainDataColumnToDataTypeDict.Add(NameDefinition.Period, typeof(DateTime));
            MainDataColumnToDataTypeDict.Add(NameDefinition.Hours, typeof(Double));
            // When CER calculation is on, seven input and equation columns sit between Hours and
            // FTE. The last of them is CalculatedHours, which GetLaborColName then returns.
            if (HasCERColumns())
            {
                MainDataColumnToDataTypeDict.Add(NameDefinition.InputName, typeof(string));
                MainDataColumnToDataTypeDict.Add(NameDefinition.InputDefaultValue, typeof(Double));
                MainDataColumnToDataTypeDict.Add(NameDefinition.InputValue, typeof(Double));
                MainDataColumnToDataTypeDict.Add(NameDefinition.InputDescription, typeof(string));
                MainDataColumnToDataTypeDict.Add(NameDefinition.InputNotes, typeof(string));
                MainDataColumnToDataTypeDict.Add(NameDefinition.Equation, typeof(string));
                MainDataColumnToDataTypeDict.Add(NameDefinition.CalculatedHours, typeof(double));
            }
            MainDataColumnToDataTypeDict.Add(NameDefinition.FTE, typeof(Double));
            MainDataColumnToDataTypeDict.Add(NameDefinition.Units, typeof(string));
            MainDataColumnToDataTypeDict.Add(NameDefinition.Cost, typeof(Double));
            MainDataColumnToDataTypeDict.Add(NameDefinition.DirectCost, typeof(Double));
            MainDataColumnToDataTypeDict.Add(NameDefinition.FringeCost, typeof(Double));
            MainDataColumnToDataTypeDict.Add(NameDefinition.OverheadCost, typeof(Double));
            MainDataColumnToDataTypeDict.Add(NameDefinition.OvertimeCost, typeof(Double));
            MainDataColumnToDataTypeDict.Add(NameDefinition.MaterialBurdenCost, typeof(Double));
            MainDataColumnToDataTypeDict.Add(NameDefinition.SubtotalCost, typeof(Double));
            MainDataColumnToDataTypeDict.Add(NameDefinition.GA, typeof(Double));
            MainDataColumnToDataTypeDict.Add(NameDefinition.COM, typeof(Double));
            MainDataColumnToDataTypeDict.Add(NameDefinition.FeeOrProfit, typeof(Double));
            MainDataColumnToDataTypeDict.Add(NameDefinition.TotalCost, typeof(Double));
        }

        /// <summary>
        /// The column set is fixed and ignores every option. The map is rebuilt only by the
        /// constructor and the SelectMappingName setter.
        /// </summary>
        private void CreateResourceMappingDataColumnToDataTypeDict()
        {
            if (ResourceMappingDataColumnToDataTypeDict == null)
            {
                ResourceMappingDataColumnToDataTypeDict = new Dictionary<string, Type>();
            }
            else
            {
                ResourceMappingDataColumnToDataTypeDict.Clear();
            }

            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.MappingItemID, typeof(string));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.MappingItemName, typeof(string));
            // MappingItemIndent is the only Int32 column in any of these maps; level numbers
            // elsewhere are long.
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.MappingItemIndent, typeof(Int32));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.ResourceID, typeof(string));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.ResourceName, typeof(string));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.ResourceType, typeof(string));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.DistributionType, typeof(string));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.ActivityID, typeof(string));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.ActivityName, typeof(string));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.CostObjectID, typeof(string));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.CostObjectName, typeof(string));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.FirstLevelCostObjectID, typeof(string));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.FirstLevelCostObjectName, typeof(string));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.StartDate, typeof(DateTime));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.EndDate, typeof(DateTime));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.PercentageAssigned, typeof(Double));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.Labor, typeof(Double));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.Cost, typeof(Double));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.WorksheetSetName, typeof(string));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.WorksheetCOName, typeof(string));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.WorksheetActName, typeof(string));
            ResourceMappingDataColumnToDataTypeDict.Add(NameDefinition.WorksheetResName, typeof(string));
        }

        /// <summary>
        /// Wraps a new dictionary around FillActivityMappingDataColumnToDataTypeDict, so the
        /// constructor and the setter share one column list.
        /// </summary>
        private Dictionary<string, Type> CreateActivityMappingDataColumnToDataTypeDict()
        {
            Dictionary<string, Type> mappingDataColumnToDataTypeDict = new Dictionary<string, Type>();

            FillActivityMappingDataColumnToDataTypeDict(mappingDataColumnToDataTypeDict);

            return mappingDataColumnToDataTypeDict;
        }

        /// <summary>
        /// A null map is ignored without error. Otherwise the map is cleared and refilled with the
        /// ten activity-mapping columns, so a dictionary already in use can be refilled in place.
        /// </summary>
        private void FillActivityMappingDataColumnToDataTypeDict(Dictionary<string, Type> dict)
        {
            if (dict == null)
            {
                return;
            }

            dict.Clear();

            dict.Add(NameDefinition.MappingItemID, typeof(string));
            dict.Add(NameDefinition.MappingItemName, typeof(string));
            dict.Add(NameDefinition.ActivityID, typeof(string));
            dict.Add(NameDefinition.ActivityName, typeof(string));
            dict.Add(NameDefinition.FirstLevelCostObjectID, typeof(string));
            dict.Add(NameDefinition.FirstLevelCostObjectName, typeof(string));
            dict.Add(NameDefinition.PercentageAssigned, typeof(Double));
            dict.Add(NameDefinition.PercentageOfTotal, typeof(Double));
            dict.Add(NameDefinition.Labor, typeof(Double));
            dict.Add(NameDefinition.Cost, typeof(Double));
        }

        /// <summary>
        /// Each column is shown under its own name, so key and header are identical. The map is
        /// built only in the constructor.
        /// </summary>
        private Dictionary<string, string> CreateReportTableInputDiffColumnDict()
        {
            Dictionary<string, string> reportTableInputDiffColumnDict = new Dictionary<string, string>
            {
                { NameDefinition.Row, NameDefinition.Row },
                { NameDefinition.CostObjectName, NameDefinition.CostObjectName },
                { NameDefinition.InputName, NameDefinition.InputName },
                { NameDefinition.DefaultValue, NameDefinition.DefaultValue },
                { NameDefinition.DefaultUnits, NameDefinition.DefaultUnits },
                { NameDefinition.Value, NameDefinition.Value },
                { NameDefinition.Units, NameDefinition.Units },
                { NameDefinition.Notes, NameDefinition.Notes }
            };
            return reportTableInputDiffColumnDict;
        }

        /// <summary>
        /// Holds just InputName and Value, each shown under its own name.
        /// </summary>
        private Dictionary<string, string> CreateReportTableNonDefaultInputSummaryColumnDict()
        {
            Dictionary<string, string> reportTableInputDiffColumnDict = new Dictionary<string, string>
            {
                { NameDefinition.InputName, NameDefinition.InputName },
                { NameDefinition.Value, NameDefinition.Value }
            };
            return reportTableInputDiffColumnDict;
        }

        /// <summary>
        /// Clears and refills the same dictionary, so it is safe to call both from the constructor
        /// and again from the SelectMappingName setter.
        /// </summary>
        private void CreateReportTableActivityColumnDict()
        {
            if (ReportTableActivityColumnDict == null)
            {
                ReportTableActivityColumnDict = new Dictionary<string, string>();
            }
            else
            {
                ReportTableActivityColumnDict.Clear();
            }

            ReportTableActivityColumnDict.Add(NameDefinition.ActivityID, NameDefinition.ActivityID);
            // The CostObject source column is shown under the Item header.
            ReportTableActivityColumnDict.Add(NameDefinition.CostObject, NameDefinition.Item);
            // The activity source column depends on the mapping: ActivityName with one and
            // Activity without. Both appear under the ActivityName header, so the report layout
            // does not change.
            if (UserConfiguration.HasMapping())
            {
                ReportTableActivityColumnDict.Add(NameDefinition.ActivityName, NameDefinition.ActivityName);
            }
            else
            {
                ReportTableActivityColumnDict.Add(NameDefinition.Activity, NameDefinition.ActivityName);
            }
            ReportTableActivityColumnDict.Add(NameDefinition.PercentageOfTotal, NameDefinition.PercentageOfTotal);
        }

        /// <summary>
        /// Public because it reads CurrencySymbol and three Options flags at call time. It must be
        /// called again after any of them change, since neither the setter nor anything else here
        /// rebuilds it.
        /// </summary>
        public void CreateReportTableResourcesColumnDict()
        {
            if (ReportTableResourcesColumnDict == null)
            {
                ReportTableResourcesColumnDict = new Dictionary<string, string>();
            }
            else
            {
                ReportTableResourcesColumnDict.Clear();
            }

            ReportTableResourcesColumnDict.Add(NameDefinition.ResourceID, NameDefinition.ResourceID);
            ReportTableResourcesColumnDict.Add(NameDefinition.Resource, NameDefinition.Name);
            ReportTableResourcesColumnDict.Add(NameDefinition.StartDate, NameDefinition.StartDate);
            ReportTableResourcesColumnDict.Add(NameDefinition.EndDate, NameDefinition.EndDate);
            // DistributionType is left out when Options.UserDefinedTask is set.
            if (!UserConfiguration.Options.UserDefinedTask)
            {
                ReportTableResourcesColumnDict.Add(NameDefinition.DistributionType, NameDefinition.DistributionType);
            }
            // Labor hours are always present. Key and header are the same GetItemWithUnit result,
            // so a data column must carry exactly that combined name to be matched.
            ReportTableResourcesColumnDict.Add(NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours), NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours));
            // Labor cost depends on ShowLaborCost and total cost on ShowTotalCost. Material and
            // ODC cost columns are always added.
            if (UserConfiguration.Options.ShowLaborCost)
            {
                ReportTableResourcesColumnDict.Add(NameDefinition.GetItemWithUnit(NameDefinition.Labor, CurrencySymbol), NameDefinition.GetItemWithUnit(NameDefinition.Labor, CurrencySymbol));
            }
            ReportTableResourcesColumnDict.Add(NameDefinition.GetItemWithUnit(NameDefinition.Material, CurrencySymbol), NameDefinition.GetItemWithUnit(NameDefinition.Material, CurrencySymbol));
            ReportTableResourcesColumnDict.Add(NameDefinition.GetItemWithUnit(NameDefinition.ODC, CurrencySymbol), NameDefinition.GetItemWithUnit(NameDefinition.ODC, CurrencySymbol));
            if (UserConfiguration.Options.ShowTotalCost)
            {
                ReportTableResourcesColumnDict.Add(NameDefinition.GetItemWithUnit(NameDefinition.Total, CurrencySymbol), NameDefinition.GetItemWithUnit(NameDefinition.Total, CurrencySymbol));
            }
        }

        /// <summary>
        /// Unlike CreateReportTableResourcesColumnDict, this returns a fresh map on each call and
        /// switches on HasMapping(). Under a mapping, the ID key comes from GetResourceIdColName,
        /// the name source is MappingItemName, and DistributionType is dropped; UserDefinedTask is
        /// not consulted.
        /// </summary>
        public Dictionary<string, string> CreateResourceReportTableColumnDict()
        {
            Dictionary<string, string> reportTableColumnDict = new Dictionary<string, string>();

            // With a mapping, the first entry is MappingItemID → ResourceID, so mapped items still
            // appear under the ResourceID header.
            reportTableColumnDict.Add(GetResourceIdColName(), NameDefinition.ResourceID);
            string reportTableResourceColName = NameDefinition.Resource;
            if (UserConfiguration.HasMapping())
            {
                reportTableResourceColName = NameDefinition.MappingItemName;
            }
            reportTableColumnDict.Add(reportTableResourceColName, NameDefinition.Name);
            reportTableColumnDict.Add(NameDefinition.StartDate, NameDefinition.StartDate);
            reportTableColumnDict.Add(NameDefinition.EndDate, NameDefinition.EndDate);
            if (!UserConfiguration.HasMapping())
            {
                reportTableColumnDict.Add(NameDefinition.DistributionType, NameDefinition.DistributionType);
            }
            reportTableColumnDict.Add(NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours),
                NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours));
            if (UserConfiguration.Options.ShowLaborCost)
            {
                reportTableColumnDict.Add(NameDefinition.GetItemWithUnit(NameDefinition.Labor, CurrencySymbol),
                    NameDefinition.GetItemWithUnit(NameDefinition.Labor, CurrencySymbol));
            }
            reportTableColumnDict.Add(NameDefinition.GetItemWithUnit(NameDefinition.Material, CurrencySymbol),
                NameDefinition.GetItemWithUnit(NameDefinition.Material, CurrencySymbol));
            reportTableColumnDict.Add(NameDefinition.GetItemWithUnit(NameDefinition.ODC, CurrencySymbol),
                NameDefinition.GetItemWithUnit(NameDefinition.ODC, CurrencySymbol));
            if (UserConfiguration.Options.ShowTotalCost)
            {
                reportTableColumnDict.Add(NameDefinition.GetItemWithUnit(NameDefinition.Total, CurrencySymbol),
                    NameDefinition.GetItemWithUnit(NameDefinition.Total, CurrencySymbol));
            }
            return reportTableColumnDict;
        }

        /// <summary>
        /// Four string columns, built once by the constructor.
        /// </summary>
        private Dictionary<string, Type> CreateCERColumnToDataTypeDict()
        {
            Dictionary<string, Type> dict = new Dictionary<string, Type>
            {
                { NameDefinition.CostObjectDefinitionName, typeof(string) },
                { NameDefinition.InputName, typeof(string) },
                { NameDefinition.XAxisName, typeof(string) },
                { NameDefinition.YAxisName, typeof(string) }
            };
            return dict;
        }

        /// <summary>
        /// Has the same item-name columns as the cost-object map below, but is keyed by
        /// CostObjectDefinitionName where that one uses CostObjectID.
        /// </summary>
        private Dictionary<string, Type> CreateCERInfoForCostObjectTypesColumnToDataTypeDict()
        {
            Dictionary<string, Type> dict = new Dictionary<string, Type>
            {
                { NameDefinition.CostObjectDefinitionName, typeof(string) },
                { NameDefinition.ItemName, typeof(string) },
                { NameDefinition.ItemShortName, typeof(string) },
                { NameDefinition.ItemGroupName, typeof(string) },
                { NameDefinition.ItemGroupShortName, typeof(string) },
                { NameDefinition.ItemFullName, typeof(string) }
            };

            return dict;
        }

        private Dictionary<string, Type> CreateCERInfoForCostObjectsColumnToDataTypeDict()
        {
            Dictionary<string, Type> dict = new Dictionary<string, Type>
            {
                { NameDefinition.CostObjectID, typeof(string) },
                { NameDefinition.ItemName, typeof(string) },
                { NameDefinition.ItemShortName, typeof(string) },
                { NameDefinition.ItemGroupName, typeof(string) },
                { NameDefinition.ItemGroupShortName, typeof(string) },
                { NameDefinition.ItemFullName, typeof(string) }
            };

            return dict;
        }

        /// <summary>
        /// For each cost-object type, holds the input name plus the name, short name, group and
        /// group short name for each of the X and Y axes.
        /// </summary>
        private Dictionary<string, Type> CreateCERSelectionForCostObjectTypesColumnToDataTypeDict()
        {
            Dictionary<string, Type> dict = new Dictionary<string, Type>
            {
                { NameDefinition.CostObjectDefinitionName, typeof(string) },
                { NameDefinition.InputName, typeof(string) },
                { NameDefinition.XAxisItemName, typeof(string) },
                { NameDefinition.XAxisItemShortName, typeof(string) },
                { NameDefinition.XAxisItemGroupName, typeof(string) },
                { NameDefinition.XAxisItemGroupShortName, typeof(string) },
                { NameDefinition.YAxisItemName, typeof(string) },
                { NameDefinition.YAxisItemShortName, typeof(string) },
                { NameDefinition.YAxisItemGroupName, typeof(string) },
                { NameDefinition.YAxisItemGroupShortName, typeof(string) }
            };

            return dict;
        }

        /// <summary>
        /// A wrapper so that the constructor and the SelectMappingName setter share
        /// FillCERSelectionsColumnToDataTypeDict.
        /// </summary>
        private Dictionary<string, Type> CreateCERSelectionForCostObjectsColumnToDataTypeDict()
        {
            Dictionary<string, Type> dict = new Dictionary<string, Type>();

            FillCERSelectionsColumnToDataTypeDict(dict);

            return dict;
        }

        /// <summary>
        /// A null map is ignored. Otherwise the map is cleared and refilled with the
        /// cost-object-type selection columns plus MappingItemID, CostObjectID and CostObjectName.
        /// </summary>
        private void FillCERSelectionsColumnToDataTypeDict(Dictionary<string, Type> dict)
        {
            if (dict == null)
            {
                return;
            }

            dict.Clear();

            dict.Add(NameDefinition.MappingItemID, typeof(string));
            dict.Add(NameDefinition.CostObjectID, typeof(string));
            dict.Add(NameDefinition.CostObjectDefinitionName, typeof(string));
            dict.Add(NameDefinition.CostObjectName, typeof(string));
            dict.Add(NameDefinition.InputName, typeof(string));
            dict.Add(NameDefinition.XAxisItemName, typeof(string));
            dict.Add(NameDefinition.XAxisItemShortName, typeof(string));
            dict.Add(NameDefinition.XAxisItemGroupName, typeof(string));
            dict.Add(NameDefinition.XAxisItemGroupShortName, typeof(string));
            dict.Add(NameDefinition.YAxisItemName, typeof(string));
            dict.Add(NameDefinition.YAxisItemShortName, typeof(string));
            dict.Add(NameDefinition.YAxisItemGroupName, typeof(string));
            dict.Add(NameDefinition.YAxisItemGroupShortName, typeof(string));
        }

        /// <summary>
        /// FindingContentID and FindingData, both kept as strings.
        /// </summary>
        private Dictionary<string, Type> CreateCERSelectionsFindingDataColumnToDataTypeDict()
        {
            Dictionary<string, Type> dict = new Dictionary<string, Type>
            {
                { NameDefinition.FindingContentID, typeof(string) },
                { NameDefinition.FindingData, typeof(string) }
            };

            return dict;
        }

        /// <summary>
        /// Every cost column here is unconditional, unlike in the resources map. The map is built
        /// only by the constructor, so its cost column names carry the CurrencySymbol in effect at
        /// that point, which is "$".
        /// </summary>
        private Dictionary<string, string> CreateReportTableResourceByYearColumnDict()
        {
            Dictionary<string, string> reportTableColumnDict = new Dictionary<string, string>
            {
                { NameDefinition.ResourceID, NameDefinition.ResourceID },
                { NameDefinition.Resource, NameDefinition.Name },
                { NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours),
                NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours) },
                { NameDefinition.GetItemWithUnit(NameDefinition.Labor, CurrencySymbol),
                NameDefinition.GetItemWithUnit(NameDefinition.Labor, CurrencySymbol) },
                { NameDefinition.GetItemWithUnit(NameDefinition.Material, CurrencySymbol),
                NameDefinition.GetItemWithUnit(NameDefinition.Material, CurrencySymbol) },
                { NameDefinition.GetItemWithUnit(NameDefinition.ODC, CurrencySymbol),
                NameDefinition.GetItemWithUnit(NameDefinition.ODC, CurrencySymbol) },
                { NameDefinition.GetItemWithUnit(NameDefinition.Total, CurrencySymbol),
                NameDefinition.GetItemWithUnit(NameDefinition.Total, CurrencySymbol) }
            };

            return reportTableColumnDict;
        }

        /// <summary>
        /// Name and Notes are strings; DefaultValue and Value are Double.
        /// </summary>
        private Dictionary<string, Type> CreateCostDriverColumnToDataTypeDict()
        {
            Dictionary<string, Type> dict = new Dictionary<string, Type>
            {
                { NameDefinition.Name, typeof(string) },
                { NameDefinition.DefaultValue, typeof(Double) },
                { NameDefinition.Value, typeof(Double) },
                { NameDefinition.Notes, typeof(string) }
            };

            return dict;
        }

        /// <summary>
        /// Holds twenty-six worksheet columns: WS_EBY is the only DateTime, eleven are Double and
        /// the other fourteen are strings. The existing dictionary is cleared rather than replaced.
        /// </summary>
        private void CreateWorksheetSetDataColumnToDataTypeDict()
        {
            if (WorksheetSetDataColumnToDataTypeDict == null)
            {
                WorksheetSetDataColumnToDataTypeDict = new Dictionary<string, Type>();
            }
            else
            {
                WorksheetSetDataColumnToDataTypeDict.Clear();
            }

            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_Worksheet, typeof(string));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_CostObject, typeof(string));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_Activity, typeof(string));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_Resource, typeof(string));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_Country, typeof(string));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_CurrencySymbol, typeof(string));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_UnitCost, typeof(Double));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_UnitCostUnit, typeof(string));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_EBY, typeof(DateTime));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_Fringe, typeof(Double));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_Overhead, typeof(Double));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_Overtime, typeof(Double));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_GAndA, typeof(Double));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_FOP, typeof(Double));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_COM, typeof(Double));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_TM, typeof(Double));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_TMU, typeof(string));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_Availability, typeof(Double));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_AvailabilityPeriods, typeof(string));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_AvailabilitySpread, typeof(string));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_AvailabilityTemporalScale, typeof(string));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_MaterialBurden, typeof(Double));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_Distribution, typeof(string));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_EscalationSet, typeof(string));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_Multiplier, typeof(Double));
            WorksheetSetDataColumnToDataTypeDict.Add(NameDefinition.WS_ResourceType, typeof(string));
        }

        /// <summary>
        /// Uses the same clear-or-create pattern, with three string columns: ResourceID and the
        /// worksheet resource name and input.
        /// </summary>
        private void CreateBurdenRatesTableColumnsTypeDict()
        {
            if (BurdenRatesColumnToDataTypeDict == null)
            {
                BurdenRatesColumnToDataTypeDict = new Dictionary<string, Type>();
            }
            else
            {
                BurdenRatesColumnToDataTypeDict.Clear();
            }
            BurdenRatesColumnToDataTypeDict.Add(NameDefinition.ResourceID, typeof(string));
            BurdenRatesColumnToDataTypeDict.Add(NameDefinition.WorksheetResourceName, typeof(string));
            BurdenRatesColumnToDataTypeDict.Add(NameDefinition.WorksheetResourceInput, typeof(string));
        }
    }
}

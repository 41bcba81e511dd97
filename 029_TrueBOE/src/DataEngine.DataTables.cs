/*
 * Turns JSON that arrives in single-cell DataTables into the DataTables, DataSet and lookup
 * dictionaries held by _reportDataSource. Column sets come from _reportConfiguration or from a map
 * the caller passes. Each builder reads the JSON text from the first cell and checks the input and
 * the keys it needs. When these are missing it returns before touching _reportDataSource, so
 * earlier results stay in place; otherwise it replaces its table and clears and refills its
 * dictionaries. The burden-rate builder also records a cell address for every row and year, the
 * CER builder feeds per-cost-object sensitivities and seeds the user configuration, and the PBS
 * builder links each cost object to a first-level item, while ParseAttributesJsonStr separately
 * turns an attribute JSON string into name and attribute pairs.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TrueBOE.Model;

namespace TrueBOE
{
    public partial class DataEngine
    {
        /// <summary>
        /// Builds the burden-rates table, with one row per resource input and one double column per
        /// year, and fills BurdenRatesDict with the worksheet address of each (resource ID, sheet
        /// name, input, year) cell. Only the first cell of the first row is read; its JSON must
        /// hold the rates array and the start and end years, or nothing is changed.
        /// </summary>
        private void CreateBurdenRatesDataTable(DataTable burdenRatesJsonTable)
        {
            if (burdenRatesJsonTable == null || burdenRatesJsonTable.Rows.Count == 0)
            {
                return;
            }
            // An empty table returns here in the same way as a null table.
            JObject jsonObj = JObject.Parse(burdenRatesJsonTable.Rows[0][0].ToString());

            // All three keys are checked before anything is cleared, so JSON without them leaves
            // the previous table and dictionary as they were.
            if (!jsonObj.ContainsKey(NameDefinition.JsonBurdenRates) ||
                !jsonObj.ContainsKey(NameDefinition.JsonStartPeriodYear) ||
                !jsonObj.ContainsKey(NameDefinition.JsonEndPeriodYear))
            {
                return;
            }
            // The dictionary is rebuilt from scratch below; clearing it here stops addresses from
            // an earlier table from lingering beside the new ones.
            _reportDataSource.BurdenRatesDict.Clear();

            int startPeriodYear = jsonObj[NameDefinition.JsonStartPeriodYear].ToObject<int>();
            int endPeriodYear = jsonObj[NameDefinition.JsonEndPeriodYear].ToObject<int>();
            var burdenRatesJsonArray = (JArray)jsonObj[NameDefinition.JsonBurdenRates];

            // A new table replaces the old one rather than being appended to. The configured
            // columns come first, in the dictionary's enumeration order, then the year columns.
            _reportDataSource.BurdenRatesDataTable = new DataTable();
            _reportDataSource.BurdenRatesDataTable.TableName = NameDefinition.WorksheetBurdenRates;
            foreach (var pair in _reportConfiguration.BurdenRatesColumnToDataTypeDict)
            {
                _reportDataSource.BurdenRatesDataTable.Columns.Add(pair.Key, pair.Value);
            }

            // These offsets turn a table position into the row and column indexes passed to
            // GetExcelAddress: table row 0 becomes row index 2 and the first year column becomes
            // column index 4.
            const int yearColumnStartIndex = 4;
            const int yearRowStartIndex = 2;
            // Adds one column per year, inclusive at both ends: start 10 and end 12 give columns
            // "10", "11" and "12". If end is before start, no year columns are added.
            for (int year = startPeriodYear; year <= endPeriodYear; year++)
            {
                _reportDataSource.BurdenRatesDataTable.Columns.Add(year.ToString(), typeof(double));
            }

            // Each resource entry contributes one row per property of its inputs object, so a
            // resource with inputs A and B yields two rows that share the same resource ID and
            // sheet name.
            foreach (JToken burdenRateToken in burdenRatesJsonArray)
            {
                // Every entry needs the resource ID, sheet name and inputs properties, and each
                // input property must hold an array of per-year values.
                var resourceID = burdenRateToken[NameDefinition.JsonResourceId].ToString();
                var sheetName = burdenRateToken[NameDefinition.JsonWorksheetResourceName].ToString();
                var burdenRateInputJsonObj = (JObject)burdenRateToken[NameDefinition.JsonInputs];

                foreach (JProperty inputProperty in burdenRateInputJsonObj.Properties())
                {
                    var inputName = inputProperty.Name;
                    var inputValueArray = (JArray)inputProperty.Value;
                    var dataRow = _reportDataSource.BurdenRatesDataTable.NewRow();
                    dataRow[NameDefinition.ResourceID] = resourceID;
                    dataRow[NameDefinition.WorksheetResourceName] = sheetName;
                    dataRow[NameDefinition.WorksheetResourceInput] = inputName;
                    // Values go into consecutive year columns in array order, starting at
                    // startPeriodYear. With start 10, a value array [0.1, 0.2] fills "10" and "11"
                    // and leaves any later year columns empty.
                    var year = startPeriodYear;
                    foreach (JToken inputValueToken in inputValueArray)
                    {
                        dataRow[year.ToString()] = inputValueToken;
                        year += 1;
                    }
                    _reportDataSource.BurdenRatesDataTable.Rows.Add(dataRow);
                }
            }

            // Year columns are found again by name. Every column whose name parses as an integer
            // counts as a year, and sorting fixes their order for the address loop.
            var yearValues = new List<int>();
            foreach (DataColumn column in _reportDataSource.BurdenRatesDataTable.Columns)
            {
                if (int.TryParse(column.ColumnName, out int year))
                    yearValues.Add(year);
            }
            yearValues.Sort();
            var yearsArray = yearValues.ToArray();
            // tableRowIndex is the row's position in the table and is the base of its row address.
            for (int tableRowIndex = 0; tableRowIndex < _reportDataSource.BurdenRatesDataTable.Rows.Count; tableRowIndex++)
            {
                var tableRow = _reportDataSource.BurdenRatesDataTable.Rows[tableRowIndex];
                var resourceID = tableRow[NameDefinition.ResourceID].ToString();
                var sheetName = tableRow[NameDefinition.WorksheetResourceName].ToString();
                var inputName = tableRow[NameDefinition.WorksheetResourceInput].ToString();

                for (int yearsIndex = 0; yearsIndex < yearsArray.Length; yearsIndex++)
                {
                    var year = yearsArray[yearsIndex];
                    var key = new Tuple<string, string, string, int>(resourceID, sheetName, inputName, year);
                    // Example: the first row's first year gives GetExcelAddress(0 + 2, 0 + 4), and
                    // the second row's third year gives GetExcelAddress(3, 6).
                    var excelAddress = CommonUtilities.Worksheet.GetExcelAddress(tableRowIndex + yearRowStartIndex,
                        yearsIndex + yearColumnStartIndex);
                    // The key joins all four parts, so the same input name under two resources or
                    // two sheets gets separate entries.
                    _reportDataSource.BurdenRatesDict.Add(key, excelAddress);
                }
            }
        }

        /// <summary>
        /// Builds five tables for CER information, selections and findings in one new DataSet. It
        /// also records the sensitivities for each cost object and gives the user configuration the
        /// selections for a mapping it has none for. The input must be exactly one row and one
        /// column holding the JSON.
        /// </summary>
        private void CreateCERDataSet(DataTable cerSelectionJsonTable)
        {
            // Anything but a single row with a single column returns before any state changes,
            // leaving the previous CERDataSet and user configuration as they were.
            if (cerSelectionJsonTable == null ||
                cerSelectionJsonTable.Rows.Count != 1 ||
                cerSelectionJsonTable.Columns.Count != 1)
            {
                return;
            }
            // Parse errors in the cell text are not caught here and pass to the caller.
            JObject jsonObj = JObject.Parse(cerSelectionJsonTable.Rows[0][0].ToString());

            // Every key whose array is read below is checked here.
            if (!jsonObj.ContainsKey(NameDefinition.JsonCERInfoForCostObjectTypes) ||
                !jsonObj.ContainsKey(NameDefinition.JsonCERInfoForCostObjects) ||
                !jsonObj.ContainsKey(NameDefinition.JsonCERSelectionForCostObjectTypes) ||
                !jsonObj.ContainsKey(NameDefinition.JsonCERSelectionsFindingData) ||
                !jsonObj.ContainsKey(NameDefinition.JsonCERSelectionForCostObjects))
            {
                return;
            }
            // The casts require each of the five keys to hold an array.
            var cerInfoForCostObjectTypesJsonArray = (JArray)jsonObj[NameDefinition.JsonCERInfoForCostObjectTypes];
            var cerInfoForCostObjectsJsonArray = (JArray)jsonObj[NameDefinition.JsonCERInfoForCostObjects];
            var cerSelectionForCostObjectTypeJsonArray = (JArray)jsonObj[NameDefinition.JsonCERSelectionForCostObjectTypes];
            var cerSelectionsFindingDataJsonArray = (JArray)jsonObj[NameDefinition.JsonCERSelectionsFindingData];
            var cerSelectionForCostObjectsJsonArray = (JArray)jsonObj[NameDefinition.JsonCERSelectionForCostObjects];

            // A fresh DataSet replaces the old one. The five tables below are added in a fixed
            // order; each is created with a default name, then renamed, and gets its columns from
            // its own configuration dictionary.
            _reportDataSource.CERDataSet = new DataSet();

            // CERInfoForCostObjectTypes
            var cerInfoForCostObjectTypesDataTable = _reportDataSource.CERDataSet.Tables.Add();
            cerInfoForCostObjectTypesDataTable.TableName = NameDefinition.CERInfoForCostObjectTypesTableName;
            foreach (var pair in _reportConfiguration.CERInfoForCostObjectTypesColumnToDataTypeDict)
            {
                cerInfoForCostObjectTypesDataTable.Columns.Add(pair.Key, pair.Value);
            }

            // CERInfoForCostObjects
            var cerInfoForCostObjectsDataTable = _reportDataSource.CERDataSet.Tables.Add();
            cerInfoForCostObjectsDataTable.TableName = NameDefinition.CERInfoForCostObjectsTableName;
            foreach (var pair in _reportConfiguration.CERInfoForCostObjectsColumnToDataTypeDict)
            {
                cerInfoForCostObjectsDataTable.Columns.Add(pair.Key, pair.Value);
            }

            // CERSelectionForCostObjectTypes
            var cerSelectionForCostObjectTypesDataTable = _reportDataSource.CERDataSet.Tables.Add();
            cerSelectionForCostObjectTypesDataTable.TableName = NameDefinition.CERSelectionForCostObjectTypesTableName;
            foreach (var pair in _reportConfiguration.CERSelectionForCostObjectTypesColumnToDataTypeDict)
            {
                cerSelectionForCostObjectTypesDataTable.Columns.Add(pair.Key, pair.Value);
            }

            // CERSelectionsFindingData
            var cerSelectionsFindingDataTable = _reportDataSource.CERDataSet.Tables.Add();
            cerSelectionsFindingDataTable.TableName = NameDefinition.CERSelectionsFindingDataTableName;
            foreach (var pair in _reportConfiguration.CERSelectionsFindingDataColumnToDataTypeDict)
            {
                cerSelectionsFindingDataTable.Columns.Add(pair.Key, pair.Value);
            }

            // CERSelectionForCostObjects
            var cerSelectionForCostObjectsDataTable = _reportDataSource.CERDataSet.Tables.Add();
            cerSelectionForCostObjectsDataTable.TableName = NameDefinition.CERSelectionForCostObjectsTableName;
            foreach (var pair in _reportConfiguration.CERSelectionForCostObjectsColumnToDataTypeDict)
            {
                cerSelectionForCostObjectsDataTable.Columns.Add(pair.Key, pair.Value);
            }

            // Rows for cost-object types and for single cost objects differ only in their key
            // column: the definition name here and the cost object ID in the next loop. In both,
            // ItemFullName is derived from the group and item names by GetItemFullName rather than
            // read from the JSON.
            foreach (JToken cerInfoForCostObjectTypeToken in cerInfoForCostObjectTypesJsonArray)
            {
                var costObjectDefinitionName = cerInfoForCostObjectTypeToken[NameDefinition.JsonCostObjectDefinitionName].ToString();
                var itemName = cerInfoForCostObjectTypeToken[NameDefinition.JsonItemName].ToString();
                var itemShortName = cerInfoForCostObjectTypeToken[NameDefinition.JsonItemShortName].ToString();
                var itemGroupName = cerInfoForCostObjectTypeToken[NameDefinition.JsonItemGroupName].ToString();
                var itemGroupShortName = cerInfoForCostObjectTypeToken[NameDefinition.JsonItemGroupShortName].ToString();

                var dataRow = cerInfoForCostObjectTypesDataTable.NewRow();
                dataRow[NameDefinition.CostObjectDefinitionName] = costObjectDefinitionName;
                dataRow[NameDefinition.ItemName] = itemName;
                dataRow[NameDefinition.ItemShortName] = itemShortName;
                dataRow[NameDefinition.ItemGroupName] = itemGroupName;
                dataRow[NameDefinition.ItemGroupShortName] = itemGroupShortName;
                dataRow[NameDefinition.ItemFullName] = CommonUtilities.GetItemFullName(itemGroupName, itemName);
                cerInfoForCostObjectTypesDataTable.Rows.Add(dataRow);
            }

            foreach (JToken cerInfoForCostObjectToken in cerInfoForCostObjectsJsonArray)
            {
                var costObjectId = cerInfoForCostObjectToken[NameDefinition.JsonCostObjectId].ToString();
                var itemName = cerInfoForCostObjectToken[NameDefinition.JsonItemName].ToString();
                var itemShortName = cerInfoForCostObjectToken[NameDefinition.JsonItemShortName].ToString();
                var itemGroupName = cerInfoForCostObjectToken[NameDefinition.JsonItemGroupName].ToString();
                var itemGroupShortName = cerInfoForCostObjectToken[NameDefinition.JsonItemGroupShortName].ToString();

                var dataRow = cerInfoForCostObjectsDataTable.NewRow();
                dataRow[NameDefinition.CostObjectID] = costObjectId;
                dataRow[NameDefinition.ItemName] = itemName;
                dataRow[NameDefinition.ItemShortName] = itemShortName;
                dataRow[NameDefinition.ItemGroupName] = itemGroupName;
                dataRow[NameDefinition.ItemGroupShortName] = itemGroupShortName;
                dataRow[NameDefinition.ItemFullName] = CommonUtilities.GetItemFullName(itemGroupName, itemName);
                cerInfoForCostObjectsDataTable.Rows.Add(dataRow);
            }

            // Each selection row copies ten string fields straight from the JSON. Every listed
            // property must be present, because ToString is called on each lookup result.
            foreach (JToken cerSelectionForCostObjectTypeToken in cerSelectionForCostObjectTypeJsonArray)
            {
                var costObjectDefinitionName = cerSelectionForCostObjectTypeToken[NameDefinition.JsonCostObjectDefinitionName].ToString();
                var inputName = cerSelectionForCostObjectTypeToken[NameDefinition.JsonInputName].ToString();
                var xAxisItemName = cerSelectionForCostObjectTypeToken[NameDefinition.JsonXAxisItemName].ToString();
                var xAxisItemGroupName = cerSelectionForCostObjectTypeToken[NameDefinition.JsonXAxisItemGroupName].ToString();
                var yAxisItemName = cerSelectionForCostObjectTypeToken[NameDefinition.JsonYAxisItemName].ToString();
                var yAxisItemGroupName = cerSelectionForCostObjectTypeToken[NameDefinition.JsonYAxisItemGroupName].ToString();
                var xAxisItemShortName = cerSelectionForCostObjectTypeToken[NameDefinition.JsonXAxisItemShortName].ToString();
                var xAxisItemGroupShortName = cerSelectionForCostObjectTypeToken[NameDefinition.JsonXAxisItemGroupShortName].ToString();
                var yAxisItemShortName = cerSelectionForCostObjectTypeToken[NameDefinition.JsonYAxisItemShortName].ToString();
                var yAxisItemGroupShortName = cerSelectionForCostObjectTypeToken[NameDefinition.JsonYAxisItemGroupShortName].ToString();

                var dataRow = cerSelectionForCostObjectTypesDataTable.NewRow();
                dataRow[NameDefinition.CostObjectDefinitionName] = costObjectDefinitionName;
                dataRow[NameDefinition.InputName] = inputName;
                dataRow[NameDefinition.XAxisItemName] = xAxisItemName;
                dataRow[NameDefinition.XAxisItemGroupName] = xAxisItemGroupName;
                dataRow[NameDefinition.YAxisItemName] = yAxisItemName;
                dataRow[NameDefinition.YAxisItemGroupName] = yAxisItemGroupName;
                dataRow[NameDefinition.XAxisItemShortName] = xAxisItemShortName;
                dataRow[NameDefinition.XAxisItemGroupShortName] = xAxisItemGroupShortName;
                dataRow[NameDefinition.YAxisItemShortName] = yAxisItemShortName;
                dataRow[NameDefinition.YAxisItemGroupShortName] = yAxisItemGroupShortName;
                cerSelectionForCostObjectTypesDataTable.Rows.Add(dataRow);
            }

            // Finding data is stored as the token's text, so a nested object lands in the column
            // as its JSON text.
            foreach (JToken findingToken in cerSelectionsFindingDataJsonArray)
            {
                var findingContentId = findingToken[NameDefinition.JsonFindingContentId].ToString();
                var findingData = findingToken[NameDefinition.JsonFindingData].ToString();

                var dataRow = cerSelectionsFindingDataTable.NewRow();
                dataRow[NameDefinition.FindingContentID] = findingContentId;
                dataRow[NameDefinition.FindingData] = findingData;
                cerSelectionsFindingDataTable.Rows.Add(dataRow);
            }

            // Besides adding its row, each per-object selection may carry sensitivity data, which
            // is handed on under its cost object ID.
            foreach (JToken cerSelectionForCostObjectToken in cerSelectionForCostObjectsJsonArray)
            {
                var mappingItemId = cerSelectionForCostObjectToken[NameDefinition.JsonMappingItemId].ToString();
                var costObjectId = cerSelectionForCostObjectToken[NameDefinition.JsonCostObjectId].ToString();
                var costObjectDefinitionName = cerSelectionForCostObjectToken[NameDefinition.JsonCostObjectDefinitionName].ToString();
                var costObjectName = cerSelectionForCostObjectToken[NameDefinition.JsonCostObjectName].ToString();
                var inputName = cerSelectionForCostObjectToken[NameDefinition.JsonInputName].ToString();
                var xAxisItemName = cerSelectionForCostObjectToken[NameDefinition.JsonXAxisItemName].ToString();
                var xAxisItemGroupName = cerSelectionForCostObjectToken[NameDefinition.JsonXAxisItemGroupName].ToString();
                var yAxisItemName = cerSelectionForCostObjectToken[NameDefinition.JsonYAxisItemName].ToString();
                var yAxisItemGroupName = cerSelectionForCostObjectToken[NameDefinition.JsonYAxisItemGroupName].ToString();
                var xAxisItemShortName = cerSelectionForCostObjectToken[NameDefinition.JsonXAxisItemShortName].ToString();
                var xAxisItemGroupShortName = cerSelectionForCostObjectToken[NameDefinition.JsonXAxisItemGroupShortName].ToString();
                var yAxisItemShortName = cerSelectionForCostObjectToken[NameDefinition.JsonYAxisItemShortName].ToString();
                var yAxisItemGroupShortName = cerSelectionForCostObjectToken[NameDefinition.JsonYAxisItemGroupShortName].ToString();

                var dataRow = cerSelectionForCostObjectsDataTable.NewRow();
                dataRow[NameDefinition.MappingItemID] = mappingItemId;
                dataRow[NameDefinition.CostObjectID] = costObjectId;
                dataRow[NameDefinition.CostObjectDefinitionName] = costObjectDefinitionName;
                dataRow[NameDefinition.CostObjectName] = costObjectName;
                dataRow[NameDefinition.InputName] = inputName;
                dataRow[NameDefinition.XAxisItemName] = xAxisItemName;
                dataRow[NameDefinition.XAxisItemGroupName] = xAxisItemGroupName;
                dataRow[NameDefinition.YAxisItemName] = yAxisItemName;
                dataRow[NameDefinition.YAxisItemGroupName] = yAxisItemGroupName;
                dataRow[NameDefinition.XAxisItemShortName] = xAxisItemShortName;
                dataRow[NameDefinition.XAxisItemGroupShortName] = xAxisItemGroupShortName;
                dataRow[NameDefinition.YAxisItemShortName] = yAxisItemShortName;
                dataRow[NameDefinition.YAxisItemGroupShortName] = yAxisItemGroupShortName;
                cerSelectionForCostObjectsDataTable.Rows.Add(dataRow);

                var sensitivityDataToken = cerSelectionForCostObjectToken[NameDefinition.JsonSensitivityData];
                if (sensitivityDataToken != null)
                {
                    // Parsing the token's text accepts sensitivity data given either as a nested
                    // object or as a string that holds JSON.
                    var jObj = JObject.Parse(sensitivityDataToken.ToString());
                    var sensitivityToken = jObj[NameDefinition.JsonSensitivity];
                    var sensitivity = Sensitivity.FromJson(sensitivityToken.ToString());
                    // This runs once per selection that has data, so a cost object listed in
                    // several selections passes several sensitivities to
                    // UpdateCostObjectToSensitivitiesDict.
                    UpdateCostObjectToSensitivitiesDict(costObjectId, sensitivity);
                }
            }

            // The tool's CER selections stand for the mapping until the user's own are kept for it.
            var userConfiguration = _reportConfiguration.UserConfiguration;
            // The check looks only at the selected mapping name. Entries for other mappings are
            // untouched, and a repeat call for the same mapping adds nothing.
            if (!userConfiguration.CERSelectionsForCostObjectTypes.Any(x => x.MappingName == userConfiguration.SelectMappingName))
            {
                userConfiguration.CERSelectionsForCostObjectTypes.Add(new CERSelectionsForCostObjectType { MappingName = userConfiguration.SelectMappingName,
                    CERSelectionForCostObjectTypes = cerSelectionForCostObjectTypeJsonArray.ToObject<List<CERSelectionForCostObjectType>>() });
            }
            // The same rule applies to the per-object selections, which are copied from the JSON
            // array by deserialising each element into CERSelectionForCostObject.
            if (!userConfiguration.WBSCERSelectionForCostObjects.Any(x => x.MappingName == userConfiguration.SelectMappingName))
            {
                userConfiguration.WBSCERSelectionForCostObjects.Add(new WbsCERSelectionForCostObject { MappingName = userConfiguration.SelectMappingName,
                    CERSelectionForCostObjects = cerSelectionForCostObjectsJsonArray.ToObject<List<CERSelectionForCostObject>>() });
            }
        }

        /// <summary>
        /// Builds the PBS table from the caller's column map and records the first-level items and,
        /// for every cost object ID, the first-level item it falls under. The JSON rows come from
        /// ConvertJsonTableToJObjectList under the PBS data key; a null result stops the build
        /// before anything is cleared.
        /// </summary>
        private void CreatePBSDataTable(DataTable valueJsonTable, Dictionary<string, Type> columnToDataTypeMap)
        {
            if (valueJsonTable == null || columnToDataTypeMap == null)
            {
                return;
            }
            var jobjectList = ConvertJsonTableToJObjectList(valueJsonTable, NameDefinition.JsonPBSData);
            if (jobjectList == null)
            {
                return;
            }
            // Both lookups are cleared only after the input is known to be usable, and they are
            // rebuilt in the same pass as the table.
            _reportDataSource.FirstLevelItems.Clear();
            _reportDataSource.CoIdToFirstLevelCoIdDict.Clear();

            _reportDataSource.PBSDataTable = new DataTable();
            foreach (var pair in columnToDataTypeMap)
            {
                _reportDataSource.PBSDataTable.Columns.Add(pair.Key, pair.Value);
            }

            foreach (JObject jo in jobjectList)
            {
                var dataRow = _reportDataSource.PBSDataTable.NewRow();
                // The level is converted to long so it can be compared with 1L below. The ID
                // column takes the cost object's order value, not a separate ID property.
                var costObjectLevel = Convert.ToInt64(jo[NameDefinition.JsonCostObjectLevel]);
                var costObject = jo[NameDefinition.JsonCostObjectName].ToString();
                var costObjectId = jo[NameDefinition.JsonCostObjectOrder].ToString();
                dataRow[NameDefinition.CostObjectLevel] = costObjectLevel;
                dataRow[NameDefinition.CostObjectID] = costObjectId;
                dataRow[NameDefinition.CostObject] = costObject;
                dataRow[NameDefinition.CostObjectDefinitionName] = jo[NameDefinition.JsonCostObjectDefinitionName].ToString();
                _reportDataSource.PBSDataTable.Rows.Add(dataRow);

                // Only level-1 rows become first-level items, keyed by ID with the cost object
                // name as the value.
                if (costObjectLevel == 1L)
                {
                    _reportDataSource.FirstLevelItems.Add(costObjectId, costObject);
                }
                // An ID that appears again keeps the first-level link from its first appearance.
                if (!_reportDataSource.CoIdToFirstLevelCoIdDict.ContainsKey(costObjectId))
                {
                    // The row is mapped to the key of the last entry in FirstLevelItems at this
                    // moment, so rows must come in tree order with each first-level item ahead of
                    // the rows under it. Example: rows A (level 1), A1 (level 2), B (level 1), B1
                    // (level 2) map A and A1 to A, and B and B1 to B. A first-level row maps to
                    // itself because it was added just above.
                    _reportDataSource.CoIdToFirstLevelCoIdDict.Add(costObjectId, _reportDataSource.FirstLevelItems.Last().Key);
                }
            }
        }

        /// <summary>
        /// Builds the main resources table. The value JSON is split into objects under the
        /// resources data key, the sensitivity JSON is converted separately, and both go to
        /// ConvertJObjectListToDataTable with the caller's column map. A null value table or a null
        /// object list returns before either later step runs.
        /// </summary>
        private void CreateMainDataTable(DataTable valueJsonTable, DataTable sensitivityJsonTable, Dictionary<string, Type> columnToDataTypeMap)
        {
            if (valueJsonTable == null)
            {
                return;
            }
            var jobjectList = ConvertJsonTableToJObjectList(valueJsonTable, NameDefinition.JsonResourcesData);
            if (jobjectList == null)
            {
                return;
            }
            // Sensitivities are converted first because ConvertJObjectListToDataTable takes them
            // as an argument.
            var sensitivityJsonObjectList = ConvertSensitivityJsonTableToJObject(sensitivityJsonTable);
            ConvertJObjectListToDataTable(jobjectList, sensitivityJsonObjectList, columnToDataTypeMap);
        }

        /// <summary>
        /// Reads the mappingNodeAttributes array from an attribute JSON string and returns a (name,
        /// attribute) pair for each entry that has a value. A text attribute keeps its value as a
        /// string and a number attribute as a double; any other type that carries a value throws.
        /// </summary>
        private List<Tuple<string, WbsAttribute>> ParseAttributesJsonStr(string attributesJsonStr)
        {
            var tupleList = new List<Tuple<string, WbsAttribute>>();
            // Null or empty input returns null rather than the empty list built above, so callers
            // must tell null apart from an empty result.
            if (string.IsNullOrEmpty(attributesJsonStr))
            {
                return null;
            }

            var jobj = JObject.Parse(attributesJsonStr);
            var attsArray = (JArray)jobj["mappingNodeAttributes"];
            foreach (JToken attToken in attsArray)
            {
                var wbsAttribute = new WbsAttribute();
                var name = attToken["name"].ToString();
                wbsAttribute.Type = attToken["type"].ToString();
                // An entry without a value property is dropped entirely, even if its type is
                // unknown, because the type check runs only inside this branch.
                if (attToken["value"] != null)
                {
                    // Types are matched by exact string equality against the two constants.
                    if (wbsAttribute.Type == NameDefinition.ATTRIBUTE_TYPE_TEXT)
                    {
                        wbsAttribute.Value = attToken["value"].ToString();
                    }
                    else if (wbsAttribute.Type == NameDefinition.ATTRIBUTE_TYPE_NUMBER)
                    {
                        // Example: an entry with name "Weight", the number type and value 12.5
                        // gives the pair ("Weight", an attribute with that type and Value 12.5 as
                        // a double).
                        wbsAttribute.Value = Convert.ToDouble(attToken["value"]);
                    }
                    else
                    {
                        throw new Exception("Invalide data type: " + wbsAttribute.Type);
                    }
                    // Names are not checked for repeats, so two entries with the same name both
                    // appear in the list, in array order.
                    tupleList.Add(new Tuple<string, WbsAttribute>(name, wbsAttribute));
                }
            }
            return tupleList;
        }
    }
}

/*
 * Turns single-cell JSON tables returned by server data engines into the report's DataTables and
 * lookup dictionaries held on _reportDataSource. Each Create method first checks that its input
 * has exactly one row and one column, either directly or through ConvertJsonTableToJObjectList. It
 * then parses that cell as JSON and rebuilds its target table row by row. The mapping builder also
 * fills two row indexes, one keyed by mapping item id and one by (mapping item id, resource id),
 * and collects WBS attributes per mapping item. It then widens the mapping table with the
 * attribute columns produced by CreateMappingStructureAttributesDataTable. The input diff builder
 * calculates a Sensitivity for each entry that carries sensitivity JSON, and the two Get methods
 * build the parameter dictionaries sent through GetDataSet.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using TrueBOE.Model;
using VelvoMex;

namespace TrueBOE
{
    public partial class DataEngine
    {
        /// <summary>
        /// Rebuilds ResourceMappingDataTable from the mapping JSON, with one row per JSON block and
        /// columns taken from resColumnToDataTypeMap in its enumeration order. Attribute columns
        /// are appended afterwards. Shared state on _reportDataSource is reset only after the input
        /// has passed its checks.
        /// </summary>
        private void CreateMappingDataTables(DataTable mappingDataJsonTable, Dictionary<string, Type> resColumnToDataTypeMap)
        {
            // Both early returns happen before anything is cleared, so a null or empty input
            // leaves the previous mapping table, indexes and attributes in place.
            if (mappingDataJsonTable == null) { return; }
            List<JObject> jsonMappingResourceList = ConvertJsonTableToJObjectList(mappingDataJsonTable, NameDefinition.JsonMappingResourceData);
            if (jsonMappingResourceList == null || jsonMappingResourceList.Count == 0) { return; }

            // The two dictionaries and WbsAttributes are filled by appending, so they must be
            // emptied here; otherwise rows and attributes from an earlier build would survive next
            // to the new ones.
            _reportDataSource.MappingStructureAttributesDataTable = null;
            _reportDataSource.WbsAttributes.Clear();
            _reportDataSource.ResourceMappingDataMappingItemIdToRowsDict.Clear();
            _reportDataSource.ResourceMappingDataMappingItemIdResourceIdTupleToRowDict.Clear();
            _reportDataSource.ResourceMappingDataTable = new DataTable();
            _reportDataSource.ResourceMappingDataTable.TableName = mappingDataJsonTable.TableName;
            foreach (KeyValuePair<string, Type> kvp in resColumnToDataTypeMap)
            {
                _reportDataSource.ResourceMappingDataTable.Columns.Add(kvp.Key, kvp.Value);
            }
            
            // Collects one display name per mapping item id, keeping the first name seen. It is
            // used later to add a name column to the attribute table.
            Dictionary<string, string> mappingIdToMappingNameDict = new Dictionary<string, string>();
            foreach (JObject resBlock in jsonMappingResourceList)
            {
                DataRow row = _reportDataSource.ResourceMappingDataTable.NewRow();
                // Every block is read for its item id and name with no null check, unlike the
                // optional properties below, so both properties are required in each block.
                string mappingItemId = resBlock[NameDefinition.JsonMappingItemId].ToString();
                string mappingItemName = resBlock[NameDefinition.JsonMappingItemName].ToString();

                foreach (KeyValuePair<string, Type> kvp in resColumnToDataTypeMap)
                {
                    // Each configured column is matched to a JSON property by name. A JSON null
                    // leaves the cell DBNull, and a configured column with no branch here is also
                    // left DBNull.
                    if (kvp.Key == NameDefinition.MappingItemID)
                    {
                        row[kvp.Key] = mappingItemId;
                    }
                    else if (kvp.Key == NameDefinition.MappingItemName)
                    {
                        row[kvp.Key] = mappingItemName;
                    }
                    else if (kvp.Key == NameDefinition.MappingItemIndent)
                    {
                        // Indent is converted to int, so a JSON value such as 2 is stored as 2 in
                        // the indent column.
                        if (resBlock[NameDefinition.JsonIndent].Type != JTokenType.Null)
                            row[kvp.Key] = resBlock[NameDefinition.JsonIndent].ToObject<int>();
                    }
                    else if (kvp.Key == NameDefinition.ResourceID)
                    {
                        if (resBlock[NameDefinition.JsonResourceId].Type != JTokenType.Null)
                            row[kvp.Key] = resBlock[NameDefinition.JsonResourceId].ToString();
                    }
                    else if (kvp.Key == NameDefinition.ResourceName)
                    {
                        if (resBlock[NameDefinition.JsonResourceName].Type != JTokenType.Null)
                            row[kvp.Key] = resBlock[NameDefinition.JsonResourceName].ToString();
                    }
                    else if (kvp.Key == NameDefinition.ResourceType)
                    {
                        if (resBlock[NameDefinition.JsonResourceType].Type != JTokenType.Null)
                            row[kvp.Key] = resBlock[NameDefinition.JsonResourceType].ToString();
                    }
                    else if (kvp.Key == NameDefinition.DistributionType)
                    {
                        if (resBlock[NameDefinition.JsonDistributionType].Type != JTokenType.Null)
                            row[kvp.Key] = resBlock[NameDefinition.JsonDistributionType].ToString();
                    }
                    else if (kvp.Key == NameDefinition.ActivityID)
                    {
                        if (resBlock[NameDefinition.JsonActivityId].Type != JTokenType.Null)
                            row[kvp.Key] = resBlock[NameDefinition.JsonActivityId].ToString();
                    }
                    else if (kvp.Key == NameDefinition.ActivityName)
                    {
                        if (resBlock[NameDefinition.JsonActivityName].Type != JTokenType.Null)
                            row[kvp.Key] = resBlock[NameDefinition.JsonActivityName].ToString();
                    }
                    else if (kvp.Key == NameDefinition.CostObjectID)
                    {
                        if (resBlock[NameDefinition.JsonCostObjectId].Type != JTokenType.Null)
                            row[kvp.Key] = resBlock[NameDefinition.JsonCostObjectId].ToString();
                    }
                    else if (kvp.Key == NameDefinition.CostObjectName)
                    {
                        if (resBlock[NameDefinition.JsonCostObjectName].Type != JTokenType.Null)
                            row[kvp.Key] = resBlock[NameDefinition.JsonCostObjectName].ToString();
                    }
                    else if (kvp.Key == NameDefinition.StartDate)
                    {
                        // The date columns are filled from the period properties: StartDate from
                        // the first period and EndDate from the last, each converted to DateTime.
                        if (resBlock[NameDefinition.JsonFirstPeriod].Type != JTokenType.Null)
                            row[kvp.Key] = resBlock[NameDefinition.JsonFirstPeriod].ToObject<DateTime>();
                    }
                    else if (kvp.Key == NameDefinition.EndDate)
                    {
                        if (resBlock[NameDefinition.JsonLastPeriod].Type != JTokenType.Null)
                            row[kvp.Key] = resBlock[NameDefinition.JsonLastPeriod].ToObject<DateTime>();
                    }
                    else if (kvp.Key == NameDefinition.PercentageAssigned)
                    {
                        // The percentage is stored as a double. For example, a JSON value of 50 is
                        // stored as 50.0, with no scaling applied.
                        if (resBlock[NameDefinition.JsonPercentageAssigned].Type != JTokenType.Null)
                            row[kvp.Key] = resBlock[NameDefinition.JsonPercentageAssigned].ToObject<double>();
                    }
                    else if (kvp.Key == NameDefinition.WorksheetSetName)
                    {
                        if (resBlock[NameDefinition.JsonWorksheetSetName].Type != JTokenType.Null)
                            row[kvp.Key] = resBlock[NameDefinition.JsonWorksheetSetName].ToString();
                    }
                    else if (kvp.Key == NameDefinition.WorksheetCOName)
                    {
                        if (resBlock[NameDefinition.JsonWorksheetCOName].Type != JTokenType.Null)
                            row[kvp.Key] = resBlock[NameDefinition.JsonWorksheetCOName].ToString();
                    }
                    else if (kvp.Key == NameDefinition.WorksheetActName)
                    {
                        if (resBlock[NameDefinition.JsonWorksheetActName].Type != JTokenType.Null)
                            row[kvp.Key] = resBlock[NameDefinition.JsonWorksheetActName].ToString();
                    }
                    else if (kvp.Key == NameDefinition.WorksheetResName)
                    {
                        if (resBlock[NameDefinition.JsonWorksheetResName].Type != JTokenType.Null)
                            row[kvp.Key] = resBlock[NameDefinition.JsonWorksheetResName].ToString();
                    }
                }
                // The row is added to the table before it is indexed. A mapping item usually has
                // several rows (one per resource), so the id-to-rows index keeps a list per id.
                _reportDataSource.ResourceMappingDataTable.Rows.Add(row);
                if (_reportDataSource.ResourceMappingDataMappingItemIdToRowsDict.ContainsKey(mappingItemId))
                {
                    _reportDataSource.ResourceMappingDataMappingItemIdToRowsDict[mappingItemId].Add(row);
                }
                else
                {
                    List<DataRow> rowList = new List<DataRow>();
                    rowList.Add(row);
                    _reportDataSource.ResourceMappingDataMappingItemIdToRowsDict.Add(mappingItemId, rowList);
                }
                // ResourceID is read back from the row, so the column map must contain ResourceID.
                // For a row whose resource id was JSON null, the DBNull cell gives an empty
                // string, and the key becomes (mappingItemId, "").
                string resourceId = row[NameDefinition.ResourceID].ToString();
                Tuple<string, string> tuple = new Tuple<string, string>(mappingItemId, resourceId);
                // When the same (mapping item, resource) pair occurs twice, the first row wins
                // this index, while both rows stay in the id-to-rows list.
                if (!_reportDataSource.ResourceMappingDataMappingItemIdResourceIdTupleToRowDict.ContainsKey(tuple))
                {
                    _reportDataSource.ResourceMappingDataMappingItemIdResourceIdTupleToRowDict.Add(tuple, row);
                }
                if (!mappingIdToMappingNameDict.ContainsKey(mappingItemId))
                {
                    mappingIdToMappingNameDict.Add(mappingItemId, mappingItemName);
                }
                // Attributes are parsed for every block that has them, but only the first parsed
                // list per mapping item is stored. A later block with the same id does not replace
                // or merge into it.
                if (resBlock.ContainsKey(NameDefinition.JsonAttributes))
                {
                    List<Tuple<string, WbsAttribute>> mappingAttrList = ParseAttributesJsonStr(resBlock[NameDefinition.JsonAttributes].ToString());
                    if (mappingAttrList != null)
                    {
                        if (!_reportDataSource.WbsAttributes.ContainsKey(mappingItemId))
                        {
                            _reportDataSource.WbsAttributes.Add(mappingItemId, mappingAttrList);
                        }
                    }
                }
            }
            // Runs after every block is processed, so the attribute table sees all collected
            // attributes and names. A null result means no attribute columns are added.
            _reportDataSource.MappingStructureAttributesDataTable = CreateMappingStructureAttributesDataTable(mappingIdToMappingNameDict);
            if (_reportDataSource.MappingStructureAttributesDataTable != null)
            {
                List<string> attrList = new List<string>();
                // attrList keeps only the attribute columns the mapping table lacks. Columns it
                // already has, such as MappingItemID when the map includes it, are skipped and
                // their cells are never overwritten.
                foreach (DataColumn dataColumn in _reportDataSource.MappingStructureAttributesDataTable.Columns)
                {
                    if (!_reportDataSource.ResourceMappingDataTable.Columns.Contains(dataColumn.ColumnName))
                    {
                        attrList.Add(dataColumn.ColumnName);
                        _reportDataSource.ResourceMappingDataTable.Columns.Add(dataColumn.ColumnName, dataColumn.DataType);
                    }
                }
                // Each row is filled by looking up its own mapping item id. For example, if item
                // M1 has two resource rows and an attribute X, both rows get M1's X value, and an
                // item without X keeps DBNull in that column.
                foreach (DataRow resRow in _reportDataSource.ResourceMappingDataTable.Rows)
                {
                    string mappingItemId = resRow[NameDefinition.MappingItemID].ToString();
                    foreach (string attrName in attrList)
                    {
                        WbsAttribute wbsAttribute = _reportDataSource.WbsAttributes.GetAttribute(mappingItemId, attrName);
                        if (wbsAttribute != null)
                        {
                            resRow[attrName] = wbsAttribute.Value;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Converts WbsAttributes into a table and inserts a MappingItemName column right after
        /// MappingItemID. With the id column at index 0, the name column becomes ordinal 1 and the
        /// others shift right. Returns null when conversion yields nothing, when there is no id
        /// column, or when any row's id has no name.
        /// </summary>
        private DataTable CreateMappingStructureAttributesDataTable(Dictionary<string, string> mappingIdToMappingNameDict)
        {
            DataTable mappingWbsAttributesDataTable = _reportDataSource.WbsAttributes.CovertToDataTable();
            if (mappingWbsAttributesDataTable == null) { return null; }
            int mappingIdColumnIndex = mappingWbsAttributesDataTable.Columns.IndexOf(NameDefinition.MappingItemID);
            if (mappingIdColumnIndex < 0) { return null; }
            string mappingNameColumnName = NameDefinition.MappingItemName;
            mappingWbsAttributesDataTable.Columns.Add(mappingNameColumnName, typeof(string));
            mappingWbsAttributesDataTable.Columns[mappingNameColumnName].SetOrdinal(mappingIdColumnIndex + 1);
            foreach (DataRow wbsAttributeRow in mappingWbsAttributesDataTable.Rows)
            {
                string mappingItemId = wbsAttributeRow[NameDefinition.MappingItemID].ToString();
                // A single unknown id discards the whole table, so the caller adds no attribute
                // columns at all rather than a partly named table.
                if (!mappingIdToMappingNameDict.ContainsKey(mappingItemId)) { return null; }
                wbsAttributeRow[mappingNameColumnName] = mappingIdToMappingNameDict[mappingItemId];
            }
            return mappingWbsAttributesDataTable;
        }

        /// <summary>
        /// Rebuilds InputDiffDataTable with one string-valued row per entry of the input diff
        /// array, except for the two boolean flag columns. For entries carrying sensitivity JSON,
        /// it also adds a calculated Sensitivity to NonDefaultCostObjectInputToSensitivityDict.
        /// </summary>
        private void CreateInputDiffDataTable(DataTable inputDiffDataJsonTable) 
        {
            if (inputDiffDataJsonTable == null ||
                inputDiffDataJsonTable.Rows.Count != 1 ||
                inputDiffDataJsonTable.Columns.Count != 1)
            { return; }
            // The single cell holds the whole JSON document. If the root lacks the input diff key,
            // the method returns before the existing table is replaced.
            JObject rootObject = JObject.Parse(inputDiffDataJsonTable.Rows[0][0].ToString());
            if (!rootObject.ContainsKey(NameDefinition.JsonInputDiffData)) { return; }

            _reportDataSource.InputDiffDataTable = new DataTable();
            _reportDataSource.InputDiffDataTable.TableName = NameDefinition.InputDiffTableName;
            _reportDataSource.InputDiffDataTable.Columns.Add(NameDefinition.Row, typeof(string));
            _reportDataSource.InputDiffDataTable.Columns.Add(NameDefinition.CostObjectName, typeof(string));
            _reportDataSource.InputDiffDataTable.Columns.Add(NameDefinition.CostObjectID, typeof(string));
            _reportDataSource.InputDiffDataTable.Columns.Add(NameDefinition.InputName, typeof(string));
            _reportDataSource.InputDiffDataTable.Columns.Add(NameDefinition.DefaultValue, typeof(string));
            _reportDataSource.InputDiffDataTable.Columns.Add(NameDefinition.DefaultUnits, typeof(string));
            _reportDataSource.InputDiffDataTable.Columns.Add(NameDefinition.Value, typeof(string));
            _reportDataSource.InputDiffDataTable.Columns.Add(NameDefinition.Units, typeof(string));
            _reportDataSource.InputDiffDataTable.Columns.Add(NameDefinition.Notes, typeof(string));
            _reportDataSource.InputDiffDataTable.Columns.Add(NameDefinition.Numeric, typeof(bool));
            _reportDataSource.InputDiffDataTable.Columns.Add(NameDefinition.HasCostObjectFinding, typeof(bool));
            _reportDataSource.InputDiffDataTable.Columns.Add(NameDefinition.NonDefaultInputSensitivity, typeof(string));

            JArray jsonInputDiffDataArray = (JArray)rootObject[NameDefinition.JsonInputDiffData];
            String sensJsonStr = "";
            String findingJsonStr = "";
            foreach (var inputDiffToken in jsonInputDiffDataArray)
            {
                // Reset on each pass so that an entry without sensitivity stores an empty string,
                // not the previous entry's JSON.
                sensJsonStr = "";
                if (inputDiffToken[NameDefinition.JsonNonDefaultInputSensitivity] != null)
                {
                    sensJsonStr = inputDiffToken[NameDefinition.JsonNonDefaultInputSensitivity].ToString();
                }
                DataRow inputDiffRow = _reportDataSource.InputDiffDataTable.NewRow();
                // Every field below is read with no null check, so each entry must carry all of
                // these properties. The sensitivity property is the only optional one.
                inputDiffRow[NameDefinition.Row] = inputDiffToken[NameDefinition.JsonRow].ToString();
                inputDiffRow[NameDefinition.CostObjectName] = inputDiffToken[NameDefinition.JsonCostObjectName].ToString();
                inputDiffRow[NameDefinition.CostObjectID] = inputDiffToken[NameDefinition.JsonCostObjectId].ToString();
                inputDiffRow[NameDefinition.InputName] = inputDiffToken[NameDefinition.JsonInputName].ToString();
                inputDiffRow[NameDefinition.DefaultValue] = inputDiffToken[NameDefinition.JsonDefaultValue].ToString();
                inputDiffRow[NameDefinition.DefaultUnits] = inputDiffToken[NameDefinition.JsonDefaultUnits].ToString();
                inputDiffRow[NameDefinition.Value] = inputDiffToken[NameDefinition.JsonValue].ToString();
                inputDiffRow[NameDefinition.Units] = inputDiffToken[NameDefinition.JsonUnits].ToString();
                inputDiffRow[NameDefinition.Notes] = inputDiffToken[NameDefinition.JsonNotes].ToString();
                // The flag is passed through its text form. A JSON true prints as "True", which
                // Convert.ToBoolean accepts case-insensitively; any text other than true or false
                // throws FormatException.
                inputDiffRow[NameDefinition.Numeric] = Convert.ToBoolean(inputDiffToken[NameDefinition.JsonNumeric].ToString());
                inputDiffRow[NameDefinition.HasCostObjectFinding] = Convert.ToBoolean(inputDiffToken[NameDefinition.JsonHasCostObjectFinding].ToString());
                inputDiffRow[NameDefinition.NonDefaultInputSensitivity] = sensJsonStr;
                _reportDataSource.InputDiffDataTable.Rows.Add(inputDiffRow);

                // The raw sensitivity JSON is kept in the row and is also parsed here. It must
                // contain the sensitivity property, while finding data is optional.
                if (!String.IsNullOrWhiteSpace(sensJsonStr))
                {
                    JObject itemObject = JObject.Parse(sensJsonStr);
                    Sensitivity sensitivity = Sensitivity.FromJson(itemObject[NameDefinition.JsonSensitivity].ToString());
                    // Reset on each pass so that a missing finding block passes an empty string to
                    // Calculate rather than the previous entry's findings.
                    findingJsonStr = "";
                    if (itemObject[NameDefinition.JsonFindingData] != null)
                    {
                        findingJsonStr = itemObject[NameDefinition.JsonFindingData].ToString();
                    }
                    // The sensitivity is calculated before it is stored, using the finding JSON,
                    // the user options and the price chart control held by this engine.
                    sensitivity.Calculate(findingJsonStr, _reportConfiguration.UserConfiguration.Options, _priceChartControl);
                    // The key is built from the values just written to the row: the cost object id
                    // and the input name as strings.
                    Tuple<string, string> tuple = new Tuple<string, string>(inputDiffRow[NameDefinition.CostObjectID].ToString(),
                     inputDiffRow[NameDefinition.InputName].ToString());
                    _reportDataSource.NonDefaultCostObjectInputToSensitivityDict.Add(tuple, sensitivity);
                }
            }
        }

        /// <summary>
        /// Rebuilds MappingResourceSummaryDataTable from the single JSON cell. Each entry's data
        /// set is kept unparsed, as its JSON text, in the MappingResourceSummary column beside its
        /// row and cost object id.
        /// </summary>
        private void CreateMappingResourceSummaryDataTable(DataTable mappingResourceSummaryJsonTable) 
        {
            if (mappingResourceSummaryJsonTable == null ||
                mappingResourceSummaryJsonTable.Rows.Count != 1 ||
                mappingResourceSummaryJsonTable.Columns.Count != 1)
            { return; }
            JObject rootObject = JObject.Parse(mappingResourceSummaryJsonTable.Rows[0][0].ToString());
            // A missing root key returns before the existing summary table is replaced.
            if (!rootObject.ContainsKey(NameDefinition.JsonMappingResourceSummaryData)) { return; }

            _reportDataSource.MappingResourceSummaryDataTable = new DataTable();
            _reportDataSource.MappingResourceSummaryDataTable.TableName = NameDefinition.MappingResourceSummaryTableName;
            _reportDataSource.MappingResourceSummaryDataTable.Columns.Add(NameDefinition.Row, typeof(string));
            _reportDataSource.MappingResourceSummaryDataTable.Columns.Add(NameDefinition.CostObjectID, typeof(string));
            _reportDataSource.MappingResourceSummaryDataTable.Columns.Add(NameDefinition.MappingResourceSummary, typeof(string));

            JArray jsonMappingResourceSummaryDataArray = (JArray)rootObject[NameDefinition.JsonMappingResourceSummaryData];
            foreach (var mappingResourceSummaryToken in jsonMappingResourceSummaryDataArray)
            {
                DataRow mappingResourceSummaryRow = _reportDataSource.MappingResourceSummaryDataTable.NewRow();
                mappingResourceSummaryRow[NameDefinition.Row] = mappingResourceSummaryToken[NameDefinition.JsonRow].ToString();
                mappingResourceSummaryRow[NameDefinition.CostObjectID] = mappingResourceSummaryToken[NameDefinition.JsonCostObjectId].ToString();
                mappingResourceSummaryRow[NameDefinition.MappingResourceSummary] = mappingResourceSummaryToken[NameDefinition.JsonDataSet].ToString();
                _reportDataSource.MappingResourceSummaryDataTable.Rows.Add(mappingResourceSummaryRow);
            }
        }

        /// <summary>
        /// Resets the project properties and sets the project type when the JSON carries one.
        /// </summary>
        private void CreateProjectProperties(DataTable projectPropertiesDataJsonTable)
        {
            if (projectPropertiesDataJsonTable == null ||
                projectPropertiesDataJsonTable.Rows.Count != 1 ||
                projectPropertiesDataJsonTable.Columns.Count != 1)
            { return; }
            JObject rootObject = JObject.Parse(projectPropertiesDataJsonTable.Rows[0][0].ToString());
            // The clear happens once the input shape is valid but before the project type is
            // checked, so a document without a project type leaves the properties cleared.
            _reportDataSource.ProjectProperties.Clear();
            if (rootObject[NameDefinition.JsonProjectPropertiesProjectType] != null)
            {
                // The number is read as Int64 and cast straight to Global.ProjectTypes. No check
                // is made that the value is a defined member.
                _reportDataSource.ProjectProperties.ProjectType = (Global.ProjectTypes)rootObject[NameDefinition.JsonProjectPropertiesProjectType].ToObject<Int64>();
            }
        }

        /// <summary>
        /// Rebuilds WorksheetSetsDataTable. The configured columns come first, followed by any
        /// extra property found in the first block.
        /// </summary>
        private void CreateWorksheetSets(DataTable worksheetSetsJsonTable)
        {
            List<JObject> worksheetJsonBlock = ConvertJsonTableToJObjectList(worksheetSetsJsonTable, NameDefinition.JsonWorksheetSets);
            if (worksheetJsonBlock == null || worksheetJsonBlock.Count == 0) { return; }

            _reportDataSource.WorksheetSetsDataTable = new DataTable();
            foreach (KeyValuePair<string, Type> kvp in _reportConfiguration.WorksheetSetDataColumnToDataTypeDict)
            {
                _reportDataSource.WorksheetSetsDataTable.Columns.Add(kvp.Key, kvp.Value);
            }
            // Only the first block decides the extra columns, so a property that appears only in a
            // later block has no column in the table.
            foreach (var property in worksheetJsonBlock[0].Properties())
            {
                String colName = property.Name;
                if (!_reportDataSource.WorksheetSetsDataTable.Columns.Contains(colName))
                {
                    // Column types are chosen by the name suffix. For example, "Length Unit"
                    // becomes a string column while "Length" becomes a double column.
                    if (colName.EndsWith(" Unit"))
                    {
                        _reportDataSource.WorksheetSetsDataTable.Columns.Add(colName, typeof(String));
                    }
                    else
                    {
                        _reportDataSource.WorksheetSetsDataTable.Columns.Add(colName, typeof(double));
                    }
                }
            }
            foreach (JObject wksSetBlock in worksheetJsonBlock)
            {
                DataRow newRow = _reportDataSource.WorksheetSetsDataTable.NewRow();
                foreach (var property in wksSetBlock.Properties())
                {
                    // Values that IsJTokenNullOrEmpty rejects are skipped, which leaves those
                    // cells DBNull instead of writing an empty value into a double column.
                    if (!IsJTokenNullOrEmpty(property.Value))
                    {
                        newRow[property.Name] = property.Value;
                    }
                }
                _reportDataSource.WorksheetSetsDataTable.Rows.Add(newRow);
            }
        }

        /// <summary>
        /// Returns null for a null or empty project id without making a request. Otherwise it asks
        /// the resource monthly server engine for data, passing the project token, the selected
        /// mapping name, and the CER flag as lowercase "true" or "false".
        /// </summary>
        private DataSet GetResourceMonthlyData(String projectId)
        {
            if (String.IsNullOrEmpty(projectId)) { return null; }
            String serverDataEngine = "CProjectResourceMonthlyDataEngine";
            Dictionary<String, String> paramsDataDict = new Dictionary<string, string>();
            paramsDataDict.Add("ProjectToken", projectId);
            paramsDataDict.Add("MappingName", _reportConfiguration.SelectMappingName);
            paramsDataDict.Add("CalculateCER", _reportConfiguration.CalculateCER ? "true" : "false");
            // The whole user configuration is sent as a JSON string, so the server receives the
            // same options the client holds.
            paramsDataDict.Add("UserConfiguration", JsonConvert.SerializeObject(_reportConfiguration.UserConfiguration));
            return GetDataSet(serverDataEngine, paramsDataDict, null);
        }

        /// <summary>
        /// Returns null for a null or empty project id. Otherwise it requests input diff data for
        /// the project with AddCostObjectInfo fixed to "false".
        /// </summary>
        private DataSet GetInputDiffData(String projectId)
        {
            if (String.IsNullOrEmpty(projectId)) { return null; }
            String serverDataEngine = "CProjectElementInputDiffDataEngine";
            Dictionary<String, String> paramsDataDict = new Dictionary<string, string>();
            paramsDataDict.Add("ProjectToken", projectId);
            paramsDataDict.Add("AddCostObjectInfo", "false");
            return GetDataSet(serverDataEngine, paramsDataDict, null);
        }

        /// <summary>
        /// Returns null unless the table has exactly one column and one row. It parses that cell
        /// and returns the elements of the array under rootName as JObjects.
        /// </summary>
        private List<JObject> ConvertJsonTableToJObjectList(DataTable jsonTable, String rootName)
        {
            if (jsonTable == null ||
                jsonTable.Columns.Count != 1 ||
                jsonTable.Rows.Count != 1)
            { return null; }
            JObject rootObject = JObject.Parse(jsonTable.Rows[0][0].ToString());
            JArray jsonArray = (JArray)rootObject[rootName];
            List<JObject> jObjectList = new List<JObject>();
            foreach (var token in jsonArray)
            {
                // Each array element must be a JSON object, because the explicit cast throws
                // InvalidCastException for any other token type.
                jObjectList.Add((JObject)token);
            }
            return jObjectList;
        }

        /// <summary>
        /// Same single-cell parsing as ConvertJsonTableToJObjectList, but always reads the array
        /// under the cost objects root key. Returns null for a null table or a table that is not
        /// one row by one column.
        /// </summary>
        private List<JObject> ConvertSensitivityJsonTableToJObject(DataTable jsonTable)
        {
            if (jsonTable == null || jsonTable.Rows.Count == 0) { return null; }
            if (jsonTable.Rows.Count != 1 || jsonTable.Columns.Count != 1) { return null; }
            JObject rootObject = JObject.Parse(jsonTable.Rows[0][0].ToString());
            JArray jsonArray = (JArray)rootObject[NameDefinition.JsonCostObjects];
            List<JObject> jObjectList = new List<JObject>();
            foreach (var token in jsonArray)
            {
                jObjectList.Add((JObject)token);
            }

            return jObjectList;
        }
    }
}

/*
 * Flattens a list of JSON resource objects into the main report DataTable, with one row per
 * monthly value. While doing so it rebuilds the lookup caches on _reportDataSource that tie
 * resources, activities, cost objects, periods and worksheet row addresses together. For labor
 * rows it attaches sensitivity input data, which is computed once per cost object and X/Y axis
 * pair through UpdateCostObjectToSensitivitiesDict and then cached. The remaining helpers check
 * JSON tokens for emptiness, collect property names, find, delete or search worksheet columns and
 * cells, turn error text into an exception, and look up worksheets in the loaded workbook.
 */
using LicenseManager;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using VelvoMex;
using Serilog;
using SpreadsheetGear;
using SpreadsheetGear.Data;
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using System.Windows.Documents;
using TrueBOE.Model;
using Application = System.Windows.Application;


namespace TrueBOE
{
    public partial class DataEngine
    {
        #region private method
        /// <summary>
        /// Convert JObject list to DataTable
        /// </summary>
        /// <param name="objectList">JObject list</param>
        /// <param name="coSensitivityList">JObject list of cost object sensitivities</param>
        /// <param name="columnToDataTypeMap">Key: column name, Value: column type</param>
        private void ConvertJObjectListToDataTable(
            List<JObject> objectList,
            List<JObject> coSensitivityList,
            Dictionary<string, Type> columnToDataTypeMap)
        {
            // A null or empty input returns before anything is cleared, so the previous
            // MainDataTable and its caches stay as they were.
            if (objectList == null || objectList.Count == 0
                || columnToDataTypeMap == null || columnToDataTypeMap.Count == 0)
            {
                return;
            }

            // These caches hold row positions and row objects of the table, so they are cleared
            // together with the table's replacement to keep them in step.
            // ResourceIdToRowAddressDict and CostObjectToSensitivitiesDict are not cleared here,
            // so their entries from earlier calls stay.
            _reportDataSource.RowAddressToSumRangeDict.Clear();
            _reportDataSource.ResIdToActIdDict.Clear();
            _reportDataSource.ActIdToCoIdNameDict.Clear();
            _reportDataSource.MainDataResourceIdPeriodTupleToRowIndexDict.Clear();
            _reportDataSource.MainDataResourceIdToRowsDict.Clear();
            _reportDataSource.MainDataTable = new DataTable();
            _reportDataSource.MainDataTable.TableName = NameDefinition.WorksheetMainData;

            // Add columns
            foreach (var kvp in columnToDataTypeMap)
            {
                // Columns are created in the map's enumeration order, and every row below is
                // filled by walking the same map.
                _reportDataSource.MainDataTable.Columns.Add(kvp.Key, kvp.Value);
            }

            // Export object->table
            int rowAddress = 2; // Excel Row start from 1,
            int resourceAmount = 0;
            foreach (var jObject in objectList)
            {
                // These identifiers are read once per JSON object and reused for every monthly row
                // it produces.
                string coId = jObject[NameDefinition.JsonCostObjectId].ToString();
                string actId = jObject[NameDefinition.JsonActivityId].ToString();
                string resId = jObject[NameDefinition.JsonResourceId].ToString();
                string coName = jObject[NameDefinition.JsonCostObjectName].ToString();

                // Update ResIdToActIdDict and ActIdToCoIdNameDict
                if (!_reportDataSource.ResIdToActIdDict.ContainsKey(resId))
                {
                    // The first activity seen for a resource id is kept, and later objects with
                    // the same resource id do not change it.
                    _reportDataSource.ResIdToActIdDict.Add(resId, actId);
                }

                if (!_reportDataSource.ActIdToCoIdNameDict.ContainsKey(actId))
                {
                    // The first cost object id and name seen for an activity win, in the same way
                    // as the resource map above.
                    _reportDataSource.ActIdToCoIdNameDict.Add(actId, new Tuple<string, string>(coId, coName));
                }

                DateTime firstDate = jObject[NameDefinition.JsonFirstPeriod].ToObject<DateTime>();
                DateTime lastDate = jObject[NameDefinition.JsonLastPeriod].ToObject<DateTime>();
                JArray values = (JArray)jObject[NameDefinition.JsonValues];
                // These two lists run in parallel: index n holds the cost and labor of the n-th
                // month after firstDate.
                List<double> costsInSequence = new List<double>();
                List<double> hoursInSequence = new List<double>();
                foreach (JObject value in values)
                {
                    double cost = value[NameDefinition.JsonCost].ToObject<double>();
                    double labor = value[NameDefinition.JsonLabor].ToObject<double>();
                    costsInSequence.Add(cost);
                    hoursInSequence.Add(labor);
                }
                bool isLabor = true;

                // Any resource type other than the labor name counts as non-labor, which decides
                // below whether a row gets Hours or Cost.
                if (jObject[NameDefinition.JsonResourceType].ToString() != NameDefinition.Labor)
                {
                    isLabor = false;
                }

                // The number of monthly rows comes from the count of values entries, not from
                // lastDate; with an empty values array the object adds no rows.
                resourceAmount = costsInSequence.Count;

                // Find sensitivities
                Sensitivity? sensitivity = null;
                string actName = string.Empty;
                string resName = string.Empty;
                if (coSensitivityList != null)
                {
                    actName = jObject[NameDefinition.JsonActivityName].ToString();
                    resName = jObject[NameDefinition.JsonResourceName].ToString();

                    // Only the first sensitivity entry whose cost object id matches is used.
                    JObject? coSensJObject = coSensitivityList.FirstOrDefault(x => x[NameDefinition.JsonCostObjectId].ToString() == coId);
                    if (coSensJObject != null)
                    {
                        sensitivity = Sensitivity.FromJson(coSensJObject[NameDefinition.JsonSensitivity].ToString());
                        // Cache CostObjectToSensitivitiesDict
                        if (_reportDataSource.CostObjectToSensitivitiesDict.ContainsKey(coId))
                        {
                            // If a sensitivity with the same X and Y axis short names is already
                            // cached for this cost object, the cached instance is reused, so its
                            // earlier calculation is not repeated.
                            Sensitivity? existSensitivity = _reportDataSource.CostObjectToSensitivitiesDict[coId].FirstOrDefault(x => x.XAxisItemShortName == sensitivity.XAxisItemShortName && x.YAxisItemShortName == sensitivity.YAxisItemShortName);
                            if (existSensitivity == null)
                            {
                                // Calculates the new sensitivity and appends it to this cost
                                // object's cached list.
                                UpdateCostObjectToSensitivitiesDict(coId, sensitivity);
                            }
                            else
                            {
                                sensitivity = existSensitivity;
                            }

                        }
                        else
                        {
                            // First sensitivity for this cost object: the helper calculates it and
                            // creates the list.
                            UpdateCostObjectToSensitivitiesDict(coId, sensitivity);
                        }
                    }
                }


                for (int month = 0; month < resourceAmount; month++)
                {
                    DataRow newRow = _reportDataSource.MainDataTable.NewRow();

                    // DateTime.AddMonths clamps to the end of a shorter month, e.g. a firstDate of
                    // Jan 31 gives Feb 28 (or 29) for month 1 and Mar 31 for month 2.
                    DateTime currentDate = firstDate.AddMonths(month);   // Integrated month!
                    foreach (var kvp in columnToDataTypeMap)
                    {

                        if (kvp.Key == NameDefinition.StartDate)
                        {
                            newRow[kvp.Key] = firstDate;
                        }
                        else if (kvp.Key == NameDefinition.EndDate)
                        {
                            newRow[kvp.Key] = lastDate;
                        }
                        else if (kvp.Key == NameDefinition.CostObjectID)
                        {
                            newRow[kvp.Key] = coId;
                        }
                        else if (kvp.Key == NameDefinition.CostObject)
                        {
                            newRow[kvp.Key] = coName;
                        }
                        else if (kvp.Key == NameDefinition.CostObjectDefinitionName)
                        {
                            // The JToken itself is assigned here, not a string converted from it,
                            // unlike the id and name columns above.
                            newRow[kvp.Key] = jObject[NameDefinition.JsonCostObjectDefinitionName];
                        }
                        else if (kvp.Key == NameDefinition.CostObjectLevel)
                        {
                            newRow[kvp.Key] = jObject[NameDefinition.JsonCostObjectLevel];
                        }
                        else if (kvp.Key == NameDefinition.ActivityID)
                        {
                            newRow[kvp.Key] = actId;
                        }
                        else if (kvp.Key == NameDefinition.Activity)
                        {
                            newRow[kvp.Key] = jObject[NameDefinition.JsonActivityName];
                        }
                        else if (kvp.Key == NameDefinition.ActivityDefinitionName)
                        {
                            newRow[kvp.Key] = jObject[NameDefinition.JsonActivityDefinitionName];
                        }
                        else if (kvp.Key == NameDefinition.ActivityDescription)
                        {
                            newRow[kvp.Key] = jObject[NameDefinition.JsonActivityDescription];
                        }
                        else if (kvp.Key == NameDefinition.ResourceID)
                        {
                            newRow[kvp.Key] = resId;
                        }
                        else if (kvp.Key == NameDefinition.Resource)
                        {
                            newRow[kvp.Key] = jObject[NameDefinition.JsonResourceName];
                        }
                        else if (kvp.Key == NameDefinition.ResourceDefinitionName)
                        {
                            newRow[kvp.Key] = jObject[NameDefinition.JsonResourceDefinitionName];
                        }
                        else if (kvp.Key == NameDefinition.ResourceDescription)
                        {
                            newRow[kvp.Key] = jObject[NameDefinition.JsonResourceDescription];
                        }
                        else if (kvp.Key == NameDefinition.ResourceType)
                        {
                            newRow[kvp.Key] = jObject[NameDefinition.JsonResourceType];
                        }
                        else if (kvp.Key == NameDefinition.MappingItemID)
                        {
                            newRow[kvp.Key] = jObject[NameDefinition.JsonMappingItemId];
                        }
                        else if (kvp.Key == NameDefinition.BurdenPool)
                        {
                            newRow[kvp.Key] = jObject[NameDefinition.JsonWorksheetResourceName];
                        }
                        else if (kvp.Key == NameDefinition.Period)
                        {
                            newRow[kvp.Key] = currentDate;
                        }
                        else if (kvp.Key == NameDefinition.Hours && isLabor == true)
                        {
                            // Labor rows get only Hours and non-labor rows only Cost; the other
                            // column is left as DBNull, as is any column the chain does not match.
                            newRow[kvp.Key] = hoursInSequence[month];
                        }
                        else if (kvp.Key == NameDefinition.Cost && isLabor == false)
                        {
                            newRow[kvp.Key] = costsInSequence[month];
                        }
                        // append parameters
                        if (sensitivity != null && isLabor == true)
                        {
                            // This block runs for every column after the chain above, so input
                            // columns are filled only on labor rows whose cost object has a
                            // sensitivity.
                            if (kvp.Key == NameDefinition.InputName)
                            {
                                newRow[kvp.Key] = sensitivity.InputName;
                            }
                            else if (kvp.Key == NameDefinition.InputDefaultValue)
                            {
                                newRow[kvp.Key] = sensitivity.DefaultValue;
                            }
                            else if (kvp.Key == NameDefinition.InputValue)
                            {
                                // Only the X axis part of the current value is written to the
                                // input value column.
                                newRow[kvp.Key] = sensitivity.CurrentValue.XAxisValue;
                            }
                            else if (kvp.Key == NameDefinition.InputDescription)
                            {
                                newRow[kvp.Key] = sensitivity.InputDescription;
                            }
                            else if (kvp.Key == NameDefinition.InputNotes)
                            {
                                newRow[kvp.Key] = sensitivity.InputNotes;
                            }
                            else if (kvp.Key == NameDefinition.Equation)
                            {
                                // The Y part of the key joins the activity and resource names,
                                // e.g. activity "A1" and resource "R1" give "A1:R1". actName and
                                // resName are always set here, because a sensitivity exists only
                                // when coSensitivityList is not null.
                                Tuple<string, string> key = new Tuple<string, string>(sensitivity.XAxisItemName, actName + ":" + resName);
                                // If Tuple exist, continue, otherwise, no value
                                if (sensitivity.XItemYItemToBytesDict.ContainsKey(key))
                                {
                                    // When the key is missing, the Equation cell is left as
                                    // DBNull.
                                    newRow[kvp.Key] = sensitivity.XItemYItemToBytesDict[key].LiteralEquation;
                                }
                            }
                        }
                    }
                    _reportDataSource.MainDataTable.Rows.Add(newRow);

                    {// Add cache

                        Tuple<string, DateTime> tuple = new Tuple<string, DateTime>(resId, currentDate);
                        // Rows.Count - 1 right after Add is the zero-based position of the new
                        // row. Dictionary.Add throws if the same resource id and period occur
                        // twice in objectList.
                        _reportDataSource.MainDataResourceIdPeriodTupleToRowIndexDict.Add(tuple, _reportDataSource.MainDataTable.Rows.Count - 1);

                        if (_reportDataSource.MainDataResourceIdToRowsDict.ContainsKey(resId))
                        {
                            // Rows for a resource id collect across all objects sharing that id,
                            // in insertion order.
                            _reportDataSource.MainDataResourceIdToRowsDict[resId].Add(newRow);
                        }
                        else
                        {
                            List<DataRow> rows = new List<DataRow>();
                            rows.Add(newRow);
                            _reportDataSource.MainDataResourceIdToRowsDict.Add(resId, rows);
                        }

                    }
                }

                // Update RowAddressToSumRangeDict
                for (int month = 0; month < resourceAmount; month++)
                {
                    // Every row of a resource maps to the worksheet address range of that
                    // resource's block, e.g. a first resource with 3 values takes rows 2 to 4, and
                    // each of 2, 3 and 4 maps to (2, 4).
                    _reportDataSource.RowAddressToSumRangeDict.Add(rowAddress + month, new Tuple<int, int>(rowAddress, rowAddress + resourceAmount - 1));
                }

                if (!_reportDataSource.ResourceIdToRowAddressDict.ContainsKey(resId))
                {
                    // Only the first block's starting address is kept for a resource id. An object
                    // with no values records the same address that the next object then starts at.
                    _reportDataSource.ResourceIdToRowAddressDict.Add(resId, rowAddress);
                }

                // The next object's block starts right after this one, e.g. 2 + 3 = 5 in the
                // example above.
                rowAddress = rowAddress + resourceAmount;
            }
        }

        private void UpdateCostObjectToSensitivitiesDict(string coId, Sensitivity sensitivity)
        { 
            string coFindingData = string.Empty;
            // The finding row is matched by comparing finding content ids as strings.
            // SingleOrDefault throws if more than one row matches.
            DataRow? coReportFindingDataRow = _reportDataSource.CERDataSet.Tables[NameDefinition.CERSelectionsFindingDataTableName].AsEnumerable().SingleOrDefault(r => r.Field<string>(NameDefinition.FindingContentID).ToString() == sensitivity.findingContentId.ToString());
            if (coReportFindingDataRow != null)
            {
                // If no finding row matches, coFindingData stays an empty string and is passed to
                // Calculate as is.
                coFindingData = coReportFindingDataRow[NameDefinition.FindingData].ToString();
            }
            // Cache CostObjectToSensitivitiesDict
            if (!_reportDataSource.CostObjectToSensitivitiesDict.ContainsKey(coId))
            {
                // Calculate runs before the sensitivity is cached, so every cached entry has been
                // calculated once.
                sensitivity.Calculate(coFindingData, _reportConfiguration.UserConfiguration.Options, _priceChartControl);
                List<Sensitivity> list = new List<Sensitivity>();
                list.Add(sensitivity);
                _reportDataSource.CostObjectToSensitivitiesDict.Add(coId, list);
            }
            else
            {
                List<Sensitivity> list = _reportDataSource.CostObjectToSensitivitiesDict[coId];
                // Sensitivities are told apart by their X and Y axis short names only. A duplicate
                // pair is neither recalculated nor added, and the instance the caller passed is
                // then left uncalculated.
                Sensitivity? existSensitivity = list.FirstOrDefault(x => x.XAxisItemShortName == sensitivity.XAxisItemShortName && x.YAxisItemShortName == sensitivity.YAxisItemShortName);
                if (existSensitivity == null)
                {
                    sensitivity.Calculate(coFindingData, _reportConfiguration.UserConfiguration.Options, _priceChartControl);
                    list.Add(sensitivity);
                }
            }
        }

        private static bool IsJTokenNullOrEmpty(JToken token)
        {
            // Only empty strings count as empty here: whitespace text, zero and false are not
            // empty. Arrays and objects count as empty only when they have no children.
            return token == null ||
                    (token.Type == JTokenType.Array && !token.HasValues) ||
                    (token.Type == JTokenType.Object && !token.HasValues) ||
                    (token.Type == JTokenType.String && token.ToString() == string.Empty) ||
                    (token.Type == JTokenType.Null);
        }

        private List<string> GetPropertyNames(List<JObject> objectList, List<string> excludedProperties)
        {
            List<string> propertyNameSequence = new List<string>();
            if (objectList == null || objectList.Count == 0)
            {
                return propertyNameSequence;
            }

            // Names and their order come only from the first object's properties, so properties
            // that appear only in later objects are never returned.
            var properties = objectList[0].Properties();
            foreach (var property in properties)
            {
                if (excludedProperties == null || excludedProperties.Count == 0)
                {
                    propertyNameSequence.Add(property.Name);
                }
                else if (!excludedProperties.Any(s => s.Equals(property.Name, StringComparison.OrdinalIgnoreCase)))
                {
                    propertyNameSequence.Add(property.Name);
                }
            }

            return propertyNameSequence;
        }

        private int GetWorksheetColumnIndex(IWorksheet worksheet, string columnHeaderName)
        {
            if (worksheet == null || string.IsNullOrEmpty(columnHeaderName))
            {
                return -1;
            }

            // Only the first row of the used range is searched, with a whole-cell and
            // case-insensitive value match.
            IRange? range = worksheet.UsedRange[0, 0, 0, worksheet.UsedRange.ColumnCount - 1].Find(columnHeaderName, null, FindLookIn.Values, LookAt.Whole,
                    SearchOrder.ByColumns, SearchDirection.Next, false);
            if (range == null)
            {
                return -1;
            }

            // This is the zero-based worksheet column of the matched header cell, not an offset
            // within the used range.
            return range.Column;
        }

        private void DeleteColumnFromWorksheet(IWorksheet worksheet, string columnHeaderName)
        {
            // A header that cannot be found, or a null sheet or empty name, leaves the sheet
            // untouched.
            int colIndex = GetWorksheetColumnIndex(worksheet, columnHeaderName);
            if (colIndex == -1)
            {
                return;
            }
            // The index from GetWorksheetColumnIndex is used as a sheet column index.
            worksheet.Cells[0, colIndex].EntireColumn.Delete();
        }

        private IRange? FindByValue(IRange range, object value, bool stopWhenHitBlank = false)
        {
            // Cells are scanned row by row, left to right within each row.
            for (int row = 0; row < range.RowCount; row++)
            {
                for (int col = 0; col < range.ColumnCount; col++)
                {
                    // Get the value of the current cell
                    object cellValue = range[row, col].Value;
                    // With stopWhenHitBlank set, the first empty cell in scan order ends the
                    // search with null, even if a matching cell comes after it.
                    if (cellValue == null)
                    {
                        if (stopWhenHitBlank == true)
                        {
                            return null;
                        }
                        else
                        {
                            continue;
                        }
                    }

                    // Check if the value of the current cell matches the specified value
                    if (cellValue.Equals(value))
                    {
                        // Returns the single matched cell, not a whole row or column.
                        return range[row, col];
                    }
                }
            }
            return null;
        }

        private void HandleError(string error)
        {
            // Always throws, so a call to it never returns to its caller.
            throw new Exception(error);
        }

        private IWorksheet? GetWorksheet(string worksheetName)
        {
            if (_reportDataSource.Workbook == null)
            {
                // Returns null instead of throwing when no workbook is loaded, so callers must
                // check the result.
                return null;
            }

            return CommonUtilities.Worksheets.GetWorksheet(_reportDataSource.Workbook.Worksheets, worksheetName);
        }

        #endregion   private method
    }
}

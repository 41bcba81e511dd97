/*
 * Imports cost-object data from an Excel file or an in-memory DataTable into the shared workspace,
 * using the shared validation form as the gate. Import points the form at the source and then
 * either runs the form's action directly or shows it modally. The form-closed handler either
 * discards the temporary containers or commits them. On commit it merges the "Properties" and
 * "Cost Objects" sheets into the workspace tables and picks default input definitions for new
 * columns. All state lives on ApplicationSpace objects, and the close subscription is made in the
 * constructor, so an engine must be constructed before Import is used.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Newtonsoft.Json;
using System.Security.Cryptography;

namespace EvroRix
{
    public class ImportEngine
    {
        /// <summary>
        /// Plain holder for one property row; GeneratePropertyTableToAdd fills it from either the
        /// DB table or the Excel sheet and keys it by Name in the caller's map.
        /// </summary>
        public class Property
        {
            private Guid m_id;
            private string m_name;
            private string m_groupName;
            private int m_groupNumber;
            private string m_inputName;
            private string m_outputName;
            private int m_valueType;
            private string m_dataUnit;
           
            public Guid Id
            {
                get { return m_id; }
                set { m_id = value; }
            }
            public string Name
            {
                get { return m_name; }
                set { m_name = value; }
            }

            public string GroupName
            {
                get { return m_groupName; }
                set { m_groupName = value; }
            }

            public int GroupNumber
            {
                get { return m_groupNumber; }
                set { m_groupNumber = value; }
            }

            public string InputName
            {
                get { return m_inputName; }
                set { m_inputName = value; }
            }

            public string OutputName
            {
                get { return m_outputName; }
                set { m_outputName = value; }
            }

            public int ValueType
            {
                get { return m_valueType; }
                set { m_valueType = value; }
            }

            public string DataUnit
            {
                get { return m_dataUnit; }
                set { m_dataUnit = value; }
            }
        }

        /// <summary>
        /// Resets the import options first, then subscribes to the shared form's closed event. The
        /// commit work in the handler below runs only through this subscription.
        /// </summary>
        public ImportEngine()
        {
            SetDefaultValues();
            ApplicationSpace.ImportValidationForm.OnImportValidationFormClosed +=
                new ImportValidationForm.ImportValidationFormClosedEventHandler(ImportValidationForm_OnImportValidationFormClosed);
        }

        /// <summary>
        /// Any DialogResult other than OK counts as failure, including Cancel or closing the
        /// window. The temporary containers are discarded and the flag is cleared.
        /// </summary>
        void ImportValidationForm_OnImportValidationFormClosed(object sender, EventArgs e)
        {
            if (ApplicationSpace.ImportValidationForm.DialogResult != DialogResult.OK)
            {
                ApplicationSpace.Workspace.ImportOptions.ValidationSucceed = false;
                ApplicationSpace.EvroRixMessageBox.Show("Validation failed or quit improperly!");
                ApplicationSpace.Workspace.Project.ClearTempContainers();
            }
            else
            {
                // Order matters here. Temp containers are moved into the main containers before
                // they are cleared. The flag is set true only after UpdateLinqSourceDataTable
                // returns, so if that call throws, the flag is not set and FillInputDefOnColumns
                // does not run.
                ApplicationSpace.Workspace.Project.AddTempConatainersToMainContainers();
                ApplicationSpace.Workspace.Project.ClearTempContainers();
                UpdateLinqSourceDataTable();
                ApplicationSpace.Workspace.ImportOptions.ValidationSucceed = true;
                FillInputDefOnColumns();
            }



        }





        /// <summary>
        /// For each project column that has no unit kind and no default input definition yet, looks
        /// up cost-object input definitions by the column's name. It keeps only numeric ones,
        /// chooses a default among them, and then asks the workspace for the column's min/max
        /// range.
        /// </summary>
        void FillInputDefOnColumns()
        { 
            foreach(KeyValuePair<string, ColumnInfo> kp in ApplicationSpace.Workspace.Project.MangledColumnNameColInfos)
            {

                ColumnInfo colInfo = kp.Value;
                // Only unconfigured columns are touched, so columns that already have a unit kind
                // or a default id keep their settings on a re-import.
                if (colInfo.UnitConversion.Kind == GlobalDefinitions.Kind.Undefined && colInfo.DefaultCostObjectInputDefinitionId == string.Empty)
                {


                    List<CostObjectInputDefinition> matchingInputDefs = ApplicationSpace.Workspace.CostObjectInputDefinitions.GetCostObjectInputDefinitions(colInfo.Name);

                    // With no matching definitions the column is left as is, and its min/max range
                    // is not computed either.
                    if (matchingInputDefs.Count != 0)
                    {
                        foreach (CostObjectInputDefinition coid in matchingInputDefs)
                        {
                            if (ApplicationSpace.Workspace.DataTypes.IsNumericType(coid.Type))
                            {
                                colInfo.CostObjectInputDefinitionIds.Add(coid.CostObjectInputDefinitionId);

                                // Every numeric match is added to the list, but the default is set
                                // at most once. The first match whose cost object is a "Hardware
                                // Component" or "Software Component" wins, and later matches do
                                // not replace it.
                                if (colInfo.DefaultCostObjectInputDefinitionId == string.Empty)
                                {
                                    CostObjectDefinition costObjectDef = ApplicationSpace.Workspace.CostObjectDefinitions.GetCostObjectDefinition(coid.CostObjectDefinitionId);

                                    if (costObjectDef != null)
                                    {
                                        if (costObjectDef.ShortName == "Hardware Component" ||
                                            costObjectDef.ShortName == "Software Component")
                                        {
                                            colInfo.DefaultCostObjectInputDefinitionId = coid.CostObjectInputDefinitionId;
                                        }
                                    }

                                }
                            }

                        }

                        // Fallback when no hardware/software match exists. For example, if the
                        // matches are A (text), B (numeric, other cost object) and C (numeric,
                        // other cost object), the list gains B and C. The default then becomes the
                        // list's first id, which is B if the list was empty before.
                        if (colInfo.DefaultCostObjectInputDefinitionId == string.Empty && colInfo.CostObjectInputDefinitionIds.Count > 0)
                        {
                            colInfo.DefaultCostObjectInputDefinitionId = colInfo.CostObjectInputDefinitionIds[0];
                        }

                        // A null result leaves any previous TPCompliantMin and TPCompliantMax
                        // values untouched.
                        Tuple<double, double> result = ApplicationSpace.Workspace.GetTPCompliantMinMaxTuple(colInfo);

                        if (result != null)
                        {
                            colInfo.TPCompliantMin = result.Item1;
                            colInfo.TPCompliantMax = result.Item2;
                        }
                    }
                    

                }
            }

        }




        /// <summary>
        /// Entry point for one import. It tags the CV factors, escalations and exchange rates with
        /// the import project id, hands the form its source, and lets the form decide whether user
        /// interaction is needed.
        /// </summary>
        public void Import()
        {
            try
            {

                Cursor.Current = Cursors.WaitCursor;

                ApplicationSpace.Workspace.CVFactors.ProjectId = ApplicationSpace.Workspace.ImportOptions.ProjectId;
                ApplicationSpace.Workspace.Escalations.ProjectId = ApplicationSpace.Workspace.ImportOptions.ProjectId;
                ApplicationSpace.Workspace.ExchangeRates.ProjectId = ApplicationSpace.Workspace.ImportOptions.ProjectId;


                // A non-empty Excel file name takes precedence; the DataTable is used only when no
                // file name is given.
                if (ApplicationSpace.Workspace.ImportOptions.ExcelFileName != "")
                {
                    ApplicationSpace.ImportValidationForm.ImportFileName = ApplicationSpace.Workspace.ImportOptions.ExcelFileName;
                }
                else if (ApplicationSpace.Workspace.ImportOptions.DataTable != null)
                {
                    ApplicationSpace.ImportValidationForm.ImportDataTable = ApplicationSpace.Workspace.ImportOptions.DataTable;
                }
                else
                {
                    throw new Exception("Import Source in null!!!");
                }

                // A form that is already valid runs its action button directly without being
                // shown; otherwise it opens modally. In both branches the commit work lives in the
                // close handler rather than here.
                if (ApplicationSpace.ImportValidationForm.IsValid)
                {
                    ApplicationSpace.ImportValidationForm.ButtonActionClicked();
                }
                else
                {
                    ApplicationSpace.ImportValidationForm.ShowDialog();

                }

                Cursor.Current = Cursors.Default;
            }
            catch(Exception ex)
            {
                // Any exception, including the missing-source one above, lands here. The cursor is
                // restored, the flag is cleared, and the exception text is shown as an error box.
                Cursor.Current = Cursors.Default;
                ApplicationSpace.Workspace.ImportOptions.ValidationSucceed = false;

                string messageCaption = "Import Failed!";
                string messageBody = ex.Message;

                ApplicationSpace.EvroRixMessageBox.Show(messageBody,
                                    messageCaption,
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Error);
                return;
            }
        }

        /// <summary>
        /// Exact, case-sensitive match against six fixed names, so "id" or "Name " with a trailing
        /// space is not reserved.
        /// </summary>
        public bool IsReservedColumnName(string name)
        {
            if (name == "Id" || name == "Level" || name == "Name" || name == "Definition Name" || name == "Worksheet Set" || name == "RowTempId")
                return true;
            return false;
        }

        #region Private Helpers


        /// <summary>
        /// Delegates to the options object so that each new engine starts from default import
        /// options.
        /// </summary>
        private void SetDefaultValues()
        {
            ApplicationSpace.Workspace.ImportOptions.SetDefault();
            
        }

        /// <summary>
        /// Builds a typed copy of the "Cost Objects" sheet. Id becomes Guid, and each column named
        /// in the Properties sheet takes the .NET type mapped from that row's ValueType short name.
        /// Columns with no matching property keep their original type. Each cell is then converted
        /// into the new type, and Id becomes the primary key.
        /// </summary>
        private DataTable GetAdjustedCostObjectsTable(DataTable propertyTableFromExcel)
        {
            DataTable originalCostObjectsTable = ApplicationSpace.Workspace.ImportSourceDataSet.Tables["Cost Objects"];
            // Headers are trimmed before any lookup, so a header such as " Cost " matches the
            // property row "Cost", whose Name was trimmed by TrimPropertiesWhiteSpace.
            TrimCostObjectsWhiteSpace(originalCostObjectsTable);

            // Clone copies only the schema. DataColumn.DataType can only be changed while a table
            // holds no data, so the retyping loop below must run on this empty clone.
            DataTable adjustedCostObjectsTable = originalCostObjectsTable.Clone();  // Don't copy actual data

            int valueTypeColumnIndex = propertyTableFromExcel.Columns.IndexOf("ValueType");
            if (valueTypeColumnIndex < 0)
                throw new Exception("Can't find ValueType column!");

            // Change the column type
            foreach (DataColumn col in adjustedCostObjectsTable.Columns)
            {
                if (col.ColumnName == "Id")
                {
                    col.DataType = typeof(Guid);
                }
                else // Should be property columns
                {
                    // Rows.Find searches by the Properties table's primary key, so that table must
                    // have one keyed on the property name.
                    if (propertyTableFromExcel.Rows.Find(col.ColumnName) != null)
                    {
                        string valueTypeShortName = propertyTableFromExcel.Rows.Find(col.ColumnName)[valueTypeColumnIndex].ToString();
                        // An unknown value-type short name aborts the whole import rather than
                        // leaving the column untyped.
                        if (!(ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict.ContainsKey(valueTypeShortName)))
                            throw new Exception("Can't find Value Type!");

                        col.DataType = ApplicationSpace.Workspace.DataTypes.ValueTypeToDataTypeDict[ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict[valueTypeShortName]];
                    }
                }
            }

            // Now add data back to the new table
            int columnsCount = originalCostObjectsTable.Columns.Count;
            foreach (DataRow row in originalCostObjectsTable.Rows)
            {
                // Blank or whitespace-only cells stay null in this array, and Rows.Add stores null
                // as the column's default value.
                object[] objects = new object[columnsCount];
                for (int i = 0; i < columnsCount; i++)
                { 
                    string value = row[i].ToString();
                    if ( string.IsNullOrEmpty(value) || string.IsNullOrWhiteSpace(value) )
                        continue;

                    Type t = adjustedCostObjectsTable.Columns[i].DataType;
                    if (t == typeof(Guid))
                    {
                        // Guid text is parsed without a guard here, so a malformed Id throws out
                        // of this method.
                        objects[i] = new Guid(row[i].ToString());
                    }
                    else if (t == typeof(DateTime))
                    {
                        // Tries text first and then an Excel serial number read as a double. For a
                        // serial number, the whole part counts days and the fraction is the time
                        // of day, so .5 gives noon. If neither parse succeeds, the cell stays
                        // null.
                        DateTime dt = DateTime.Now;
                        if (DateTime.TryParse(value, out dt))
                        {
                            // Value is a date time string
                            objects[i] = dt;
                        }
                        else
                        { 
                            double d = 0.0;
                            if (Double.TryParse(value, out d))
                            {
                                // We know it is a date time formatted string, but may be stored as double due to Excel read.
                                objects[i] = DateTime.FromOADate(d);
                            }
                        }
                    }
                    else
                    {
                        try
                        {
                            // All other types go through the type's TypeConverter, which is fed
                            // the raw cell object rather than the trimmed string. Any conversion
                            // failure stores DBNull instead of aborting.
                            System.ComponentModel.TypeConverter cv = System.ComponentModel.TypeDescriptor.GetConverter(t);
                            objects[i] = cv.ConvertFrom(row[i]);
                        }
                        catch
                        {
                            objects[i] = DBNull.Value;
                        }
                    }
                }
                adjustedCostObjectsTable.Rows.Add(objects);
            }

            // Id is only checked after all rows are built. Setting the primary key also rejects
            // duplicate Ids, and the key is what lets Merge later match rows.
            if (adjustedCostObjectsTable.Columns.Contains("Id"))
            {
                adjustedCostObjectsTable.PrimaryKey = new DataColumn[] { adjustedCostObjectsTable.Columns["Id"] };
                return adjustedCostObjectsTable;
            }
            else
                throw new Exception("Missing Id column!");
        }

        /// <summary>
        /// Folds the trimmed Properties sheet and the typed Cost Objects table into the workspace
        /// tables. The first import just copies both tables. Later imports append unseen
        /// properties, make both cost-object tables share one column set in the workspace's order,
        /// and merge rows by Id.
        /// </summary>
        private void UpdateLinqSourceDataTable()
        {
            DataTable propertyTableFromExcel = ApplicationSpace.Workspace.ImportSourceDataSet.Tables["Properties"];
            TrimPropertiesWhiteSpace(propertyTableFromExcel);

            DataTable adjustedCostObjectsTable = GetAdjustedCostObjectsTable(propertyTableFromExcel);

            if (ApplicationSpace.Workspace.EvroRixDBDataTable == null)
            {
                // Copy keeps the schema and primary key but detaches the workspace tables from the
                // import dataset, so later changes to the import dataset do not reach the
                // workspace.
                ApplicationSpace.Workspace.EvroRixDBDataTable = adjustedCostObjectsTable.Copy();
                ApplicationSpace.Workspace.PropertyTable = propertyTableFromExcel.Copy();
            }
            else
            {
                foreach (DataRow row in propertyTableFromExcel.Rows)
                {
                    // Matching is by trimmed Name. An existing property keeps its workspace
                    // values, and the Excel row is ignored.
                    if (ApplicationSpace.Workspace.PropertyTable.Rows.Find(row["Name"].ToString()) == null)
                        ApplicationSpace.Workspace.PropertyTable.ImportRow(row);
                }

                foreach (DataColumn col in adjustedCostObjectsTable.Columns)
                {
                    if (!GlobalDefinitions.HasSameColumnNameCS(ApplicationSpace.Workspace.EvroRixDBDataTable, col.ColumnName))
                    {
                        // The new column carries only its name and type, and existing workspace
                        // rows get DBNull in it.
                        DataColumn newCol = new DataColumn(col.ColumnName, col.DataType);
                        ApplicationSpace.Workspace.EvroRixDBDataTable.Columns.Add(newCol);
                    }
                }


                foreach (DataColumn col in ApplicationSpace.Workspace.EvroRixDBDataTable.Columns)
                {
                    if (!GlobalDefinitions.HasSameColumnNameCS(adjustedCostObjectsTable, col.ColumnName))
                    {
                        DataColumn newCol = new DataColumn(col.ColumnName, col.DataType);
                        adjustedCostObjectsTable.Columns.Add(newCol);
                    }
                }

                // After the loop above, the `adjustedCostObjectsTable` should have all dynamic columns.
                // If there is a new property been inserted in the middle, the order we see in below can be wrong.
                // The `Merge` function does not really concern order no coorectness, but when we write back to Excel,
                // we will have wrong order. Thus even though most of the cases order doesn't matter, the following code
                // is to keep the order to be safety.
                foreach (DataColumn col in ApplicationSpace.Workspace.EvroRixDBDataTable.Columns)
                {
                    // Aligns the incoming column order with the workspace. For example, workspace
                    // Id,A,B and incoming Id,C,A become workspace Id,A,B,C and incoming Id,C,A,B
                    // after the two loops above. Setting each ordinal in turn then yields Id,A,B,C
                    // in both tables.
                    adjustedCostObjectsTable.Columns[col.ColumnName].SetOrdinal(col.Ordinal);
                }

              
                // Merge matches rows on the Id primary key. Incoming values overwrite matching
                // rows, and rows with new Ids are appended.
                ApplicationSpace.Workspace.EvroRixDBDataTable.Merge(adjustedCostObjectsTable);
            }


        }

        /// <summary>
        /// Empty schema with the same columns, in the same order, as the object arrays
        /// GeneratePropertyTableToAdd adds to its propertyTableToAdd argument.
        /// </summary>
        private DataTable CreatePropertyTable()
        {

            DataTable propertyDataTable = new DataTable
            {
                Columns = { { "Id", typeof(Guid) },
                            { "Name", typeof(string) },
                            { "GroupName", typeof(string) },
                            { "GroupNumber", typeof(int) },
                            { "InputName", typeof(string) },
                            { "OutputName", typeof(string) },
                            { "ValueType", typeof(int) },
                            { "DataUnit", typeof(string) }
                }
            };

            return propertyDataTable;
        }

        /// <summary>
        /// A null table is ignored, but a table without a Name column aborts the import. Only Name
        /// is trimmed, because it is the key used for lookups.
        /// </summary>
        private void TrimPropertiesWhiteSpace(DataTable propertyDataTable)
        {
            if (propertyDataTable == null)
                return;

            if (!propertyDataTable.Columns.Contains("Name"))
                throw new Exception("Properties worksheet doesn't have 'Name' column!");


            foreach (DataRow row in propertyDataTable.Rows)
                row["Name"] = row["Name"].ToString().Trim();
        }

        private void TrimCostObjectsWhiteSpace(DataTable costObjectsDataTable)
        {
            if (costObjectsDataTable == null)
                return;

            // Only column headers are trimmed; cell values keep their whitespace.
            foreach (DataColumn column in costObjectsDataTable.Columns)
                column.ColumnName = column.ColumnName.Trim();

        }

        /// <summary>
        /// Fills propertyMap and propertyTableToAdd. DB properties are loaded first so they take
        /// precedence. Excel rows are added only when their name is new and their value type is
        /// known, and each gets a fresh Guid. Note that Excel headers use spaced names such as
        /// "Group Name" while the DB uses "GroupName".
        /// </summary>
        private void GeneratePropertyTableToAdd(DataTable propertyTableFromDB, DataTable propertyTableInExcel, DataTable propertyTableToAdd, Dictionary<string, Property> propertyMap)
        {
            // First Add the properties from DB

            if (propertyTableFromDB.Rows.Count > 0)
            {


                int columnIdIndex = propertyTableFromDB.Columns.IndexOf("Id");
                int columnNameIndex = propertyTableFromDB.Columns.IndexOf("Name");
                int columnGroupNameIndex = propertyTableFromDB.Columns.IndexOf("GroupName");
                int columnGroupNumberIndex = propertyTableFromDB.Columns.IndexOf("GroupNumber");
                int columnInputNameIndex = propertyTableFromDB.Columns.IndexOf("InputName");
                int columnOutputNameIndex = propertyTableFromDB.Columns.IndexOf("OutputName");
                int columnValueTypeIndex = propertyTableFromDB.Columns.IndexOf("ValueType");
                int columnDataUnitIndex = propertyTableFromDB.Columns.IndexOf("DataUnit");


                // Missing DB columns cause a return that also skips the Excel stage below, leaving
                // both outputs unchanged.
                if (columnIdIndex < 0 ||
                    columnNameIndex < 0 ||
                    columnGroupNameIndex < 0 ||
                    columnGroupNumberIndex < 0 ||
                    columnValueTypeIndex < 0 ||
                    columnDataUnitIndex < 0)
                    return;



                foreach (DataRow row in propertyTableFromDB.Rows)
                {

                    Property property = new Property();
                    property.Id = (Guid)row[columnIdIndex];
                    property.Name = row[columnNameIndex].ToString();
                    property.GroupName = row[columnGroupNameIndex].ToString();
                    property.GroupNumber = (int)row[columnGroupNumberIndex];
                    property.InputName = row[columnInputNameIndex].ToString();
                    property.OutputName = row[columnOutputNameIndex].ToString();
                    property.ValueType = (int)row[columnValueTypeIndex];
                    property.DataUnit = row[columnDataUnitIndex].ToString();

                    // Dictionary.Add throws if the DB table holds two properties with the same
                    // Name.
                    propertyMap.Add(property.Name, property);
                }

            }

            // Then continue add properties from Excel
            if (propertyTableInExcel.Rows.Count > 0)
            {
                int columnNameIndex = propertyTableInExcel.Columns.IndexOf("Name");
                int columnGroupNameIndex = propertyTableInExcel.Columns.IndexOf("Group Name");
                int columnGroupNumberIndex = propertyTableInExcel.Columns.IndexOf("Group Number");
                int columnInputNameIndex = propertyTableInExcel.Columns.IndexOf("Input Name Reference");
                int columnOutputNameIndex = propertyTableInExcel.Columns.IndexOf("Output Name Reference");
                int columnValueTypeIndex = propertyTableInExcel.Columns.IndexOf("ValueType");
                int columnDataUnitIndex = propertyTableInExcel.Columns.IndexOf("DataUnit");


                // If a required Excel column is missing, no Excel properties are added, but the DB
                // entries already in the map remain.
                if (columnNameIndex < 0 ||
                    columnGroupNameIndex < 0 ||
                    columnGroupNumberIndex < 0 ||
                    columnValueTypeIndex < 0 ||
                    columnDataUnitIndex < 0)
                    return;

                foreach (DataRow row in propertyTableInExcel.Rows)
                {
                    string propertyName = row[columnNameIndex].ToString();

                    // Empty names are skipped. A repeated name within the sheet is skipped after
                    // its first row, because the first row is already in the map.
                    if (propertyName.Length > 0 && !propertyMap.ContainsKey(propertyName))
                    {
                        Property property = new Property();

                        property.Id = Guid.NewGuid();
                        property.Name = propertyName;
                        property.GroupName = row[columnGroupNameIndex].ToString();
                        property.GroupNumber = (int)row[columnGroupNumberIndex];
                        string valueType = row[columnValueTypeIndex].ToString();
                        // A row with an unknown value-type short name is silently dropped, without
                        // an exception.
                        if (ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict.ContainsKey(valueType))
                        {
                            property.ValueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict[valueType];
                            property.DataUnit = row[columnDataUnitIndex].ToString();
                            // An IndexOf result of -1 for a missing reference column yields an
                            // empty name.
                            property.InputName = columnInputNameIndex > 0 ? row[columnInputNameIndex].ToString() : "";
                            property.OutputName = columnOutputNameIndex > 0 ? row[columnOutputNameIndex].ToString() : "";

                            // The value order must match the columns from CreatePropertyTable: Id,
                            // Name, GroupName, GroupNumber, InputName, OutputName, ValueType,
                            // DataUnit.
                            propertyTableToAdd.Rows.Add(new object[] {  property.Id,
                                                                        property.Name,
                                                                        property.GroupName,
                                                                        property.GroupNumber,
                                                                        property.InputName,
                                                                        property.OutputName,
                                                                        property.ValueType,
                                                                        property.DataUnit
                                                                     });

                            propertyMap.Add(propertyName, property);
                        }
                    }
                }
            
            }
        }

        /// <summary>
        /// Converts a text value to the .NET type mapped for valueType. An unknown valueType or a
        /// failed conversion returns null rather than DBNull. DateTime values are read as Excel
        /// serial numbers, so "0.25" gives 6 a.m.; other types go through Convert.ChangeType, so
        /// "12" for an int type gives 12.
        /// </summary>
        private object ConvertValue(string value, int valueType)
        {
            object returnValue = null;
            if (!ApplicationSpace.Workspace.DataTypes.ValueTypeToDataTypeDict.ContainsKey(valueType))
                return returnValue;

            try
            {
                Type type = ApplicationSpace.Workspace.DataTypes.ValueTypeToDataTypeDict[valueType];
                if (type == typeof(DateTime))
                    returnValue = DateTime.FromOADate(Convert.ToDouble(value));
                else
                    returnValue = Convert.ChangeType(value, type);
            }
            catch
            {
                returnValue = null;
            }

            return returnValue;
        }

        #endregion




    }
}

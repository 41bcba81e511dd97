/*
 * Shared enums, column names and helpers for the TruePlanner plug-in, centred on preparing the
 * view data shown in the variable grid. GetAdjustedDataSet takes the two tables from
 * TruePlanner.GetViewData: a main table of items and a cost-object properties table. It numbers
 * the main rows, marks rows that match saved variable infos, fills in input values read from the
 * host, then links each property row to a main row by full path and restores saved Include flags.
 * The string, type-conversion, format and logging helpers stand apart from that path, apart from
 * the shared static log stream.
 */
using Melnoro.PlugIn;
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Security.Policy;
using System.Windows.Forms;
using TruePlanningApi_16_4;
using DataSet = System.Data.DataSet;

namespace TruePlannerPlugIn
{
    public class Globals
    {
        /// <summary>
        /// Item names that start with this prefix are matched against IOType "2" (attribute) in
        /// GetPreviouslySelectedRow, not "0".
        /// </summary>
        public static string ATTRIBUTE_PREFIX = "Attribute_";
        public static string COPropertiesTableName = "COProperties";
        #region Enums
        public enum VariableStructure { FLAT, PBS };

        public enum DataType
        {
            UNDEFINED = -1,
            TEXT = 0,
            LONG = 1,
            NUMBER = 2,
            DATE = 3,
            WEIGHT = 4,
            VOLUME = 5,
            PERCENT = 6,
            BOOLEAN = 7,
            DURATION = 8,
            CURRENCY = 9,
            SOFTWARESIZE = 10,
            CURRENCYRATE = 11,
            TIMEWORKED = 12,
            AVAILABILITY = 13,
            DENSITY = 14,
            CURRENCYWEIGHT = 15,
            LENGTH = 16,
            LAG = 17,
            AREA = 18,
            CURRENCYAREA = 19,
            CURRENCYSOFTWARESIZE = 20,
            HOURSSOFTWARESIZE = 21,
            DEFECTSSOFTWARESIZE = 22,
            WORK = 23,
            HOURS = 24,
            DEFECTS = 25,
            FULLTIMEEQUIVALENT = 26,
            HOURLY = 27,
            WEEKLY = 28,
            MONTHLY = 29,
            CURRENCYLENGTH = 30,
            MILESTONEINPUTDATE = 31,
            MILESTONEOUTPUTDATE = 32,
            YEAR = 33,
            TIME = 34,
            VELOCITY = 35,
            HORSEPOWER = 36
        }

        /// <summary>
        /// These numeric values are the strings that GetPreviouslySelectedRow compares against the
        /// IOType column.
        /// </summary>
        public enum IOType
        {
            INPUT = 0,       // the variable is an orinary input
            OUTPUT = 1,      // the variable is a metric
            ATTRIBUTE = 2,   // the variable is an attribute
        };

        public enum IntrinsicType
        {
            EMPTY = 0,
            STRING = 8,
            LONG = 3,
            DOUBLE = 5,
            DATE = 7,
            BOOL = 11,
            GUID = 72,          //  G = 'group'  U= 'unique' => GU = 72
            BLOB = 65,          //  A = 'array'  B = 'Blob'  => AB = 65
        };

        /// <summary>
        /// A Kind value of "0" (FRAMEWORK here) is what AddMainDataTableColumns treats as the start
        /// of a new cost object.
        /// </summary>
        public enum KindType
        {
            FRAMEWORK = 0,    //dtvFWAttribute
            INPUT = 1,        //dtvInput
            METRIC = 2,       //dtvMetric
            ATTRIBUTE = 3,    //dtvProjAttrib
            GLOBAL = 4,       //dtvGlobalData
        };

        #endregion //enums

        /// <summary>
        /// Static, so every Log call on any instance writes to the same stream; Log sets it to null
        /// after a write failure, which turns logging off.
        /// </summary>
        private static System.IO.StreamWriter _logFile;

        public static System.IO.StreamWriter LogFile
        {
            get => _logFile;
            set => _logFile = value;
        }

        #region TruePlanner.GetViewData

        /// <summary>
        /// Row, CostObjectRow and IsSelected are added by this class; the other columns must
        /// already exist in the tables being read or written.
        /// </summary>
        public class DataItemViewColumns
        {
            public static string IsSelected = "IsSelected";
            public static string Row = "Row";
            public static string Indent = "Indent";
            public static string Name = "Name";
            public static string ItemName = "Item Name";
            public static string IOType = "IOType";
            public static string Kind = "Kind";
            public static string Value = "Value";
            public static string Unit = "Unit";
            public static string IntrinsicType = "Intrinsic Type";
            public static string DataType = "Data Type";
            public static string Min = "Min";
            public static string Max = "Max";
            public static string NumberOfDecimals = "Number of Decimals";
            public static string FullPath = "Full Path";
            public static string CostObjectRow = "CostOject Row";
            public static string Include = "Include";
        }

        /// <summary>
        /// Returns null unless GetViewData gives exactly two tables, so callers must handle a null
        /// data set.
        /// </summary>
        public static DataSet GetAdjustedDataSet(TruePlanner tp, List<LANVEMEXVarInfo> lanvemexVarInfoList, LANVEMEXPlugInSettings settings, GridOptions gridOptions, IPHXHost host)
        {
            DataSet dataSet = tp.GetViewData(settings.Login, settings.ProjectRecord, gridOptions);
            if (dataSet == null || dataSet.Tables.Count != 2)
                return null;

            DataTable dataTable = dataSet.Tables[0];
            // Must run before the update steps, because they set IsSelected and
            // AddCoPropertiesDataTableColumns reads the Row column that this adds.
            AddMainDataTableColumns(dataTable);
            UpdatePreviouslySelectedRows(dataTable, lanvemexVarInfoList);
            UpdateInputValues(dataTable, settings, host);

            DataTable coPropertiesTable = dataSet.Tables[1];
            AddCoPropertiesDataTableColumns(coPropertiesTable, dataTable);
            UpdateCoProperties(settings, coPropertiesTable);

            return dataSet;
        }

        /// <summary>
        /// Row is each row's 0-based position, and CostObjectRow is a counter raised at each Kind
        /// "0" row. For example, Kinds 0,1,1,0,2 give Rows 0 to 4 and CostObjectRows 1,1,1,2,2.
        /// </summary>
        private static void AddMainDataTableColumns(DataTable dt)
        {
            DataColumn rowColumn = new DataColumn(DataItemViewColumns.Row, typeof(int));
            dt.Columns.Add(rowColumn);
            DataColumn rowCostObject = new DataColumn(DataItemViewColumns.CostObjectRow, typeof(int));
            dt.Columns.Add(rowCostObject);
            int rowClumnValue = 0;
            int costObjectRow = 0;
            foreach (DataRow row in dt.Rows)
            {
                row[DataItemViewColumns.Row] = rowClumnValue;
                ++rowClumnValue;
                if (row[DataItemViewColumns.Kind].ToString() == "0")
                {
                    if (rowClumnValue > 0)
                        ++costObjectRow;
                }
                row[DataItemViewColumns.CostObjectRow] = costObjectRow;
            }

            DataColumn includeColumn = new DataColumn(DataItemViewColumns.IsSelected, typeof(bool));
            includeColumn.DefaultValue = false;//All values initialized false.
            dt.Columns.Add(includeColumn);
            includeColumn.SetOrdinal(0); // put include column before row column
        }

        /// <summary>
        /// Each property row gets the Row number of the first main row with the same Full Path.
        /// Property rows with no match keep a DBNull Row. Each lookup scans the whole main table.
        /// </summary>
        private static void AddCoPropertiesDataTableColumns(DataTable coPropertiesTable, DataTable mainDataTable)
        {
            DataColumn rowColumn = new DataColumn(DataItemViewColumns.Row, typeof(int));
            coPropertiesTable.Columns.Add(rowColumn);
            foreach (DataRow row in coPropertiesTable.Rows)
            {
                DataRow dRow = mainDataTable
                    .AsEnumerable()
                    .FirstOrDefault(x => x.Field<string>(DataItemViewColumns.FullPath) == row[DataItemViewColumns.FullPath].ToString());
                if (dRow != null)
                    row[DataItemViewColumns.Row] = Convert.ToInt32(dRow[DataItemViewColumns.Row].ToString());
            }
        }

        /// <summary>
        /// Include flags are carried over from the saved table by Full Path. Rows with no saved
        /// match keep the value that came from GetViewData.
        /// </summary>
        private static void UpdateCoProperties(LANVEMEXPlugInSettings settings, DataTable coPropertiesTable)
        {
            if (settings.CoProperties.CoPropertiesTable.Rows.Count > 0)
            {
                foreach (DataRow row in coPropertiesTable.Rows)
                {
                    string coFullPathInCurrentProject = row[DataItemViewColumns.FullPath].ToString();
                    DataRow oldRow = settings.CoProperties.CoPropertiesTable
                        .AsEnumerable()
                        .FirstOrDefault(x => x.Field<string>(DataItemViewColumns.FullPath) == coFullPathInCurrentProject);
                    if (oldRow != null)
                    {
                        String cOld = oldRow[DataItemViewColumns.Include].ToString();
                        row[DataItemViewColumns.Include] = cOld;

                    }
                }
            }

            // The saved table is replaced, not merged, so paths that are no longer in the project
            // drop out of settings. Copy stores an independent table, so later grid edits do not
            // change it.
            settings.CoProperties.CoPropertiesTable = coPropertiesTable.Copy();
        }

        /// <summary>
        /// Group entries are skipped. Rows with no unique match stay false, and malformed userData
        /// makes GetPreviouslySelectedRow throw out of this loop.
        /// </summary>
        public static void UpdatePreviouslySelectedRows(DataTable dt, List<LANVEMEXVarInfo> lanvemexVarInfoList)
        {
            
            foreach (LANVEMEXVarInfo lanvemexVarInfo in lanvemexVarInfoList)
            {
                if (!lanvemexVarInfo.isGroup)
                {
                    DataRow dataRow = Globals.GetPreviouslySelectedRow(lanvemexVarInfo, dt);
                    if (dataRow != null)
                        dataRow.SetField(DataItemViewColumns.IsSelected, true);
                }
            }
        }

        /// <summary>
        /// Only INPUT variables are refreshed. When the host gives null, the value from GetViewData
        /// is left in place.
        /// </summary>
        private static void UpdateInputValues(DataTable dt, LANVEMEXPlugInSettings settings, IPHXHost host)
        {
            foreach (LANVEMEXVarInfo lanvemexVarInfo in settings.LANVEMEXVarInfoList)
            {
                if (lanvemexVarInfo.state == LANVEMEXState.INPUT)
                {
                    DataRow dataRow = Globals.GetPreviouslySelectedRow(lanvemexVarInfo, dt);
                    if (dataRow != null)
                    {
                        var value = Globals.GetValue(host, lanvemexVarInfo.name);
                        if (value != null)
                            dataRow.SetField(DataItemViewColumns.Value, value);
                    }
                }
            }
        }

        /// <summary>
        /// Null covers a null host, an empty name and any exception thrown by host.getValue, so
        /// callers cannot tell a failed read from a missing value.
        /// </summary>
        public static object GetValue(IPHXHost host, string name)
        {
            if ((host == null) || string.IsNullOrEmpty(name))
                return null;

            object value = null;
            try
            {
                value = host.getValue(name);
            }
            catch
            {
                value = null;
            }
            return value;
        }

        /// <summary>
        /// userData holds a full path and an item name. For example, "P:Input:Cost" gives fullpath
        /// "P" and itemName "Cost". The split must give exactly two parts or an exception is
        /// thrown, and states other than INPUT and OUTPUT return null.
        /// </summary>
        public static DataRow GetPreviouslySelectedRow(LANVEMEXVarInfo lanvemexVarInfo, DataTable dt)
        {
            // Intended for input only parameters
            string fullpath;
            string itemName;
            if (lanvemexVarInfo.state == LANVEMEXState.INPUT)
            {
                List<string> s = lanvemexVarInfo.userData.Split(new string[] { ":Input:" }, StringSplitOptions.None).ToList();
                if (s.Count != 2)
                    throw new Exception("VarInfo error");
                fullpath = s[0];
                itemName = s[1];
            }
            else if (lanvemexVarInfo.state == LANVEMEXState.OUTPUT)
            {
                // OUTPUT entries are tried with "::" first and ":Output:" second. They throw only
                // if neither gives exactly two parts.
                List<string> s = lanvemexVarInfo.userData.Split(new string[] { "::" }, StringSplitOptions.None).ToList();
                if (s.Count != 2)
                {
                    s = lanvemexVarInfo.userData.Split(new string[] { ":Output:" }, StringSplitOptions.None).ToList();
                    if (s.Count != 2)
                        throw new Exception("VarInfo error");
                }
                fullpath = s[0];
                itemName = s[1];
            }
            else
                return null;

            // The IOType to match comes from isInput and the attribute prefix, not from state: "2"
            // for attributes, "0" for other inputs, "1" for outputs.
            string ioType = "";
            if (lanvemexVarInfo.isInput)
            {
                if (itemName.StartsWith(ATTRIBUTE_PREFIX))
                    ioType = "2";
                else
                    ioType = "0";
            }
            else
                ioType = "1";

            EnumerableRowCollection<DataRow> query2 = from r in dt.AsEnumerable()
                                                      where r.Field<string>(DataItemViewColumns.FullPath) == fullpath &&
                                                      r.Field<string>(DataItemViewColumns.ItemName) == itemName &&
                                                      r.Field<object>(DataItemViewColumns.IOType).ToString() == ioType
                                                      select r;

            // Both no match and several matches return null, so an ambiguous variable is never
            // selected. Count and First each run the query again.
            if (query2 == null || query2.Count() != 1)
                return null;
            
            return query2.First();
        }

        #endregion

        #region strings

        /// <summary>
        /// The backslash is escaped first, so backslashes added by the later replacements are not
        /// doubled. For example, "a.b[1]" becomes "a\.b\[1\]".
        /// </summary>
        public static string EscapeSpecialCharacters(string source)
        {
            return source.Replace("\\", "\\\\")
                .Replace(".", "\\.")
                .Replace("[", "\\[")
                .Replace("]", "\\]")
                .Replace(":", "\\:");
        }

        /// <summary>
        /// Undoes EscapeSpecialCharacters for the same five characters. The double backslash is
        /// collapsed last, after the other escape pairs are replaced.
        /// </summary>
        public static string UnEscapeSpecialCharacters(string source)
        {
            return source.Replace("\\.", ".")
                .Replace("\\[", "[")
                .Replace("\\]", "]")
                .Replace("\\:", ":")
                .Replace("\\\\", "\\");
        }

        /// <summary>
        /// The ampersand is replaced first, so the entities made by the later replacements are not
        /// escaped again. For example, "&lt;a&amp;b&gt;" becomes "&amp;lt;a&amp;amp;b&amp;gt;".
        /// </summary>
        public static string EscapeXMLSpecialCharacters(string source)
        {
            return source.Replace("&", "&amp;")
             .Replace("<", "&lt;")
             .Replace(">", "&gt;")
             .Replace("'", "&apos;")
             .Replace("\"", "&quot;");
        }

        #endregion

        /// <summary>
        /// Only intrinsicType decides the result: DOUBLE maps to DOUBLE, LONG maps to INT, and
        /// every other kind, including DATE and BOOL, maps to STRING.
        /// </summary>
        public static LANVEMEXType ConvertType(IntrinsicType intrinsicType, DataType dataType)
        {
            if (intrinsicType == IntrinsicType.DOUBLE)
                return LANVEMEXType.DOUBLE;
            else if (intrinsicType == IntrinsicType.LONG)
                return LANVEMEXType.INT;
            else
                return LANVEMEXType.STRING;
        }

        /// <summary>
        /// CURRENCY always gets the fixed two-decimal dollar format, whatever numDecimals is.
        /// Otherwise one zero is added per decimal, so 3 gives "0.000", and 0 or a negative count
        /// gives "0.".
        /// </summary>
        public static string CreateFormat(int numDecimals, DataType dataType)
        {
            if (dataType == DataType.CURRENCY)
                return "$#,##0.00";

            // create numStr
            string numStr = "0.";
            for (int j = 0; j < numDecimals; j++)
                numStr += "0";
            return numStr;
        }

        /// <summary>
        /// Names are compared with ==, so the match is case-sensitive and the first matching table
        /// wins. Returns null for a null data set or when no table matches.
        /// </summary>
        public static DataTable GetDataTableByName(DataSet dataSet, string tableName)
        {
            if (dataSet == null)
                return null;
            foreach (DataTable dataTable in dataSet.Tables)
                if (dataTable.TableName == tableName)
                    return dataTable;
            return null;
        }

        /// <summary>
        /// An instance method working on the static stream. Each entry is a timestamped separator
        /// line with the command, then the response and a blank line, and it is flushed at once.
        /// Any write error sets the stream to null, so later calls return at the first check.
        /// </summary>
        public void Log(string cmd, string response)
        {
            if (_logFile == null)
                return;

            try
            {
                _logFile.WriteLine("------------------- " + DateTime.Now.ToString() + ": " + cmd);
                _logFile.WriteLine(response);
                _logFile.WriteLine();
                _logFile.Flush();
            }
            catch (Exception)
            {
                _logFile = null;
            }
        }
    }
}

/*
 * Holds a set of per-column calibration settings, each a FindingCalibrationContent keyed by column
 * name, plus per-row status results stored inside each setting. The settings can be loaded from a
 * workbook's "Calibrations" and "Status" sheets, written back to sheet ranges, or round-tripped
 * through a JSON string. The Excel status path needs the calibrations and the row id map filled
 * first, because statuses attach only to known columns and are translated through that map. The
 * JSON path stores row ids as they are, with no translation.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using Newtonsoft.Json.Linq;
using SpreadsheetGear;

namespace EvroRix
{
    /// <summary>
    /// Mutable holder; SetDefaultValues resets all state and FromDatabaseString calls it first, so
    /// a reload never mixes with earlier data.
    /// </summary>
    public class Calibrations
    {
        /// <summary>
        /// In the shown code this list is only created or cleared.
        /// </summary>
        List<string> m_costObjectList;
        private bool m_rerun = false;
        /// <summary>
        /// While true, FromExcelWorksheet returns at once and leaves the current calibrations
        /// untouched.
        /// </summary>
        private bool m_importingCalibrationsHandled = false;
        FindingCalibrationContent m_findingCalibContent;
        /// <summary>
        /// Only created or reset here; nothing in the shown code reads it.
        /// </summary>
        FindingCalibrationContent m_prevFindingCalibContent;
        /// <summary>
        /// Column name to its calibration settings; also holds the per-row statuses, so every
        /// loader and writer goes through this dictionary.
        /// </summary>
        Dictionary<string, FindingCalibrationContent> m_colToCalibrationContent = new Dictionary<string, FindingCalibrationContent>();
        /// <summary>
        /// Keys are the ids statuses are stored under; values are the ids the Status sheet uses in
        /// its RowId column.
        /// </summary>
        Dictionary<string, string> m_rowIdMap = new Dictionary<string, string>();
        private string m_startDate;
        private string m_endDate;

        public List<string> CostObjectList
        {
            get { return m_costObjectList; }
            set { m_costObjectList = value; }
        }

        public bool ReRun
        {
            get { return m_rerun; }
            set { m_rerun = value; }
        }

        public bool ImportingCalibrationsHandled
        {
            get { return m_importingCalibrationsHandled; }
            set { m_importingCalibrationsHandled = value; }
        }

        public FindingCalibrationContent FindingCalibrationContent
        {
            get { return m_findingCalibContent; }
            set { m_findingCalibContent = value; }
        }

        public FindingCalibrationContent PreFindingCalibrationContent
        {
            get { return m_prevFindingCalibContent; }
            set { m_prevFindingCalibContent = value; }
        }

        public Dictionary<string, FindingCalibrationContent> ColToCalibrationContentDict
        {
            get { return m_colToCalibrationContent; }
            set { m_colToCalibrationContent = value; }
        }

        public Dictionary<string, string> RowIdMap
        {
            get { return m_rowIdMap; }
            set { m_rowIdMap = value; }
        }

        public string StartDate
        {
            get { return m_startDate; }
            set { m_startDate = value; }
        }

        public string EndDate
        {
            get { return m_endDate; }
            set { m_endDate = value; }
        }

        public Calibrations()
        {
            SetDefaultValues();
        }

        /// <summary>
        /// Existing lists, dictionaries and content objects are cleared in place rather than
        /// replaced, so references taken earlier through the properties see the reset.
        /// </summary>
        public void SetDefaultValues()
        {
            if (m_costObjectList == null)
            {
                m_costObjectList = new List<string>();
            } else {
                m_costObjectList.Clear();
            }
            m_rerun = false;
            if (m_colToCalibrationContent == null)
            {
                m_colToCalibrationContent = new Dictionary<string, FindingCalibrationContent>();
            } else {
                m_colToCalibrationContent.Clear();
            }
            if (m_rowIdMap == null)
            {
                m_rowIdMap = new Dictionary<string, string>();
            } else {
                m_rowIdMap.Clear();
            }
            m_importingCalibrationsHandled = false;
            if (m_findingCalibContent == null)
            {
                m_findingCalibContent = new FindingCalibrationContent();
            } else {
                m_findingCalibContent.SetDefault();
            }
            if (m_prevFindingCalibContent == null)
            {
                m_prevFindingCalibContent = new FindingCalibrationContent();
            } else {
                m_prevFindingCalibContent.SetDefault();
            }
            // Dates reset to empty strings, not null.
            m_startDate = string.Empty;
            m_endDate = string.Empty;
        }

        /// <summary>
        /// A null, empty or missing path leaves the state unchanged.
        /// </summary>
        public void FillFromExcelFile(string excelFilePath)
        {
            if (string.IsNullOrEmpty(excelFilePath))
                return;

            if (!File.Exists(excelFilePath))
                return;

            IWorkbook workbook = Factory.GetWorkbook(excelFilePath);
            IWorksheet worksheet = workbook.ActiveWorksheet;
            // The active sheet is only a check that this is a calibration workbook; any other
            // active sheet closes it without reading.
            if (worksheet.Name != "Calibrations" && worksheet.Name != "Status")
            {
                workbook.Close();
                return;
            }
            // Calibrations are read before Status because StatusFromExcelWorksheet only records
            // statuses for columns already in the dictionary.
            worksheet = workbook.Worksheets["Calibrations"];
            FromExcelWorksheet(worksheet.UsedRange);
            worksheet = workbook.Worksheets["Status"];
            StatusFromExcelWorksheet(worksheet.UsedRange);
            workbook.Close();
        }

        /// <summary>
        /// Rebuilds the column dictionary from a range read as formatted text, one calibration per
        /// data row.
        /// </summary>
        public void FromExcelWorksheet(IRange range)
        {
            if (range == null)
                return;

            if (m_importingCalibrationsHandled)
                return;

            // Cleared before any check, so a range without a table or without the expected headers
            // leaves no calibrations.
            m_colToCalibrationContent.Clear();
            DataSet dataSet = range.GetDataSet(SpreadsheetGear.Data.GetDataFlags.FormattedText);
            if (dataSet == null || dataSet.Tables.Count == 0)
                return;
            DataTable dataTable = dataSet.Tables[0];
            if (dataTable == null)
                return;
            // All six headers must be present or no row is read.
            if (dataTable.Columns.IndexOf("ColumnName") < 0 || 
                dataTable.Columns.IndexOf("CostObjectName") < 0 ||
                dataTable.Columns.IndexOf("InputName") < 0 ||
                dataTable.Columns.IndexOf("TargetName") < 0 ||
                dataTable.Columns.IndexOf("Tolerance") < 0 ||
                dataTable.Columns.IndexOf("Iterations") < 0)
                return;

            foreach (DataRow row in dataTable.Rows)
            {
                string colName = row["ColumnName"].ToString();
                string costObjName = row["CostObjectName"].ToString();
                string inputName = row["InputName"].ToString();
                string targetName = row["TargetName"].ToString();
                object tolerance = row["Tolerance"];
                object iterations = row["Iterations"];
                // Rows with a blank ColumnName are skipped.
                if (colName != null && colName.Length > 0)
                {
                    // Tolerance and Iterations are parsed from the cell's formatted text; text
                    // that does not parse throws a FormatException.
                    var calibContent = new FindingCalibrationContent
                    {
                        CostObjectName = costObjName,
                        InputName = inputName,
                        TargetName = targetName,
                        Tolerance = Convert.ToDouble(tolerance.ToString()),
                        Iterations = Convert.ToInt32(iterations.ToString())
                    };
                    // A column name repeated in the sheet makes Add throw.
                    m_colToCalibrationContent.Add(colName, calibContent);
                    // The first row read becomes the current content, as a copy, when the current
                    // one is null or reports empty.
                    if (m_findingCalibContent == null || m_findingCalibContent.IsEmpty())
                        m_findingCalibContent = calibContent.Copy();
                }
            }
        }

        /// <summary>
        /// Attaches per-row statuses from a Status range to the calibrations already loaded; unlike
        /// FromExcelWorksheet it does not clear anything first.
        /// </summary>
        public void StatusFromExcelWorksheet(IRange range)
        {
            if (range == null)
                return;

            DataSet dataSet = range.GetDataSet(SpreadsheetGear.Data.GetDataFlags.FormattedText);
            if (dataSet == null || dataSet.Tables.Count == 0)
                return;
            DataTable dataTable = dataSet.Tables[0];
            if (dataTable == null)
                return;
            if (dataTable.Columns.IndexOf("ColumnName") < 0 || 
                dataTable.Columns.IndexOf("RowId") < 0 ||
                dataTable.Columns.IndexOf("StatusCode") < 0 ||
                dataTable.Columns.IndexOf("Description") < 0)
                return;

            foreach (DataRow row in dataTable.Rows)
            {
                string colName = row["ColumnName"].ToString();
                string rowId = row["RowId"].ToString();
                string statusCode = row["StatusCode"].ToString();
                string statusDesc = row["Description"].ToString();
                if (colName != null && colName.Length > 0)
                {
                    // Any code other than the NotFoundValue or NotRun enum names, including
                    // unknown text, counts as FoundValue.
                    GlobalDefinitions.CalibrationStatus status = GlobalDefinitions.CalibrationStatus.FoundValue;
                    if (statusCode == GlobalDefinitions.CalibrationStatus.NotFoundValue.ToString())
                        status = GlobalDefinitions.CalibrationStatus.NotFoundValue;
		            else if (statusCode == GlobalDefinitions.CalibrationStatus.NotRun.ToString())
			            status = GlobalDefinitions.CalibrationStatus.NotRun;

                    // Rows naming a column with no calibration are ignored.
                    if (m_colToCalibrationContent.ContainsKey(colName))
                    {
                        // The sheet's RowId is matched against map values and the status is stored
                        // under each matching key; e.g. map {"N7":"R3","N8":"R3"} and a row with
                        // RowId "R3" give both N7 and N8 that status, while an empty map stores
                        // nothing.
                        foreach (var item in m_rowIdMap)
                        {
                            if (item.Value == rowId)
                            {
                                var calibContent = m_colToCalibrationContent[colName];
                                // If a key already has a status, the first one read is kept and
                                // later rows for it are ignored.
                                if (!calibContent.DataCalibrationStatus.ContainsKey(item.Key))
                                {
                                    calibContent.DataCalibrationStatus.Add(item.Key, status);
                                    calibContent.DataCalibrationStatusDesc.Add(item.Key, statusDesc);
                                }
                            }
                        }
                    }
                }
            }
        }

        public bool ColumnContainsCalibrationData(string colName)
        {
            return m_colToCalibrationContent.ContainsKey(colName);
        }

        /// <summary>
        /// Returns null when the column has no calibration.
        /// </summary>
        public FindingCalibrationContent CalibrationContent(string colName)
        {
            if (m_colToCalibrationContent.Count > 0 && m_colToCalibrationContent.ContainsKey(colName))
                return m_colToCalibrationContent[colName];
            else
                return null;
        }

        public bool CalibrationExists()
        {
            return (m_colToCalibrationContent.Count > 0);
        }

        /// <summary>
        /// The first mapping for a new id wins; later calls with the same new id are ignored.
        /// </summary>
        public void AddIdMapEntry(string newId, string oldId)
        {
            if (!m_rowIdMap.ContainsKey(newId))
            {
                m_rowIdMap.Add(newId, oldId);
            }
        }

        public static DataTable CreateStatusDataTable()
        {
            var table = new DataTable
            {
                Columns =
                {
                    { "ColumnName", typeof(string) },
                    { "RowId", typeof(string) },
                    { "StatusCode", typeof(string) },
                    { "Description", typeof(string) }
                }
            };
            return table;
        }

        /// <summary>
        /// Writes one row per stored status (column name, status key, status, description) to the
        /// range.
        /// </summary>
        public void CalibStatusToExcelWorksheet(IRange range)
        {
            if (range == null)
                return;

            var dataTable = CreateStatusDataTable();
            foreach (var calibData in m_colToCalibrationContent)
            {
                var colName = calibData.Key;
                foreach (var dataCalibStatus in calibData.Value.DataCalibrationStatus)
                {
                    // The description dictionary is filled alongside the status dictionary, so
                    // each status key has a description here.
                    var desc = calibData.Value.DataCalibrationStatusDesc[dataCalibStatus.Key];
                    dataTable.Rows.Add(
                        colName,
                        dataCalibStatus.Key,
                        dataCalibStatus.Value,
                        desc
                    );
                }
            }

            // The table's column names are the ones StatusFromExcelWorksheet looks for.
            range.CopyFromDataTable(dataTable, SpreadsheetGear.Data.SetDataFlags.None);
        }

        public static DataTable CreateNameValueDataTable()
        {
            var table = new DataTable
            {
                Columns =
                {
                    { "ColumnName", typeof(string) },
                    { "CostObjectName", typeof(string) },
                    { "InputName", typeof(string) },
                    { "TargetName", typeof(string) },
                    { "Tolerance", typeof(string) },
                    { "Iterations", typeof(string) }
                }
            };
            return table;
        }

        /// <summary>
        /// Writes one row per calibrated column, with the same headers FromExcelWorksheet requires,
        /// so the range can be read back by it.
        /// </summary>
        public void ToExcelWorksheet(IRange range)
        {
            if (range == null)
                return;

            var dataTable = CreateNameValueDataTable();
            foreach (var calibData in m_colToCalibrationContent)
            {
                dataTable.Rows.Add(
                    calibData.Key,
                    calibData.Value.CostObjectName,
                    calibData.Value.InputName,
                    calibData.Value.TargetName,
                    calibData.Value.Tolerance.ToString(),
                    calibData.Value.Iterations
                );
            }

            range.CopyFromDataTable(dataTable, SpreadsheetGear.Data.SetDataFlags.None);
        }

        /// <summary>
        /// Builds {"calibrations":[{columnName, costObjectName, inputName, targetName, tolerance,
        /// iterations}], "calibrationStatuses":[{columnName, rowId, statusCode, description}]}, one
        /// status entry per stored row status.
        /// </summary>
        public string ToDatabaseString()
        {
            var calibrations = new JArray();
            foreach (var calibration in m_colToCalibrationContent)
            {
                var calibratedColumn = new JProperty("columnName", calibration.Key);
                var calibratedCosObj = new JProperty("costObjectName", calibration.Value.CostObjectName);
                var calibratedInputNameColumn = new JProperty("inputName", calibration.Value.InputName);
                var calibratedTargetColumn = new JProperty("targetName", calibration.Value.TargetName);
                // Tolerance and iterations are stored as JSON numbers, not text.
                var tolerance = new JProperty("tolerance", calibration.Value.Tolerance);
                var iterations = new JProperty("iterations", calibration.Value.Iterations);
                var calibEntry = new JObject();
                calibEntry.Add(calibratedColumn);
                calibEntry.Add(calibratedCosObj);
                calibEntry.Add(calibratedInputNameColumn);
                calibEntry.Add(calibratedTargetColumn);
                calibEntry.Add(tolerance);
                calibEntry.Add(iterations);
                calibrations.Add(calibEntry);
            }
            var allCalibrations = new JProperty("calibrations", calibrations);

            var calibrationStatuses = new JArray();
            foreach (var calibration in m_colToCalibrationContent)
            {
                foreach (var calibData in calibration.Value.DataCalibrationStatus)
                {
                    var calibratedColumn = new JProperty("columnName", calibration.Key);
                    var calibrationRowId = new JProperty("rowId", calibData.Key);
                    // The enum name is written so FromDatabaseString can turn it back with
                    // Enum.Parse.
                    var calibrationStatus = new JProperty("statusCode", calibData.Value.ToString());
                    var statusDesc = new JProperty("description", calibration.Value.DataCalibrationStatusDesc[calibData.Key]);
                    var calibEntry = new JObject();
                    calibEntry.Add(calibratedColumn);
                    calibEntry.Add(calibrationRowId);
                    calibEntry.Add(calibrationStatus);
                    calibEntry.Add(statusDesc);
                    calibrationStatuses.Add(calibEntry);
                }
            }
            var allStatuses = new JProperty("calibrationStatuses", calibrationStatuses);

            return new JObject(allCalibrations, allStatuses).ToString();
        }

        /// <summary>
        /// Replaces all state with the contents of a string from ToDatabaseString; null or
        /// whitespace leaves the reset, empty state.
        /// </summary>
        public void FromDatabaseString(string databaseString)
        {
            // Also clears the row id map, the import flag and the dates, not only the
            // calibrations.
            SetDefaultValues();
            if (string.IsNullOrWhiteSpace(databaseString))
                return;

            // Text that is not a JSON object makes JObject.Parse throw.
            var root = JObject.Parse(databaseString);
            var allCalibrations = root["calibrations"];
            foreach (var calibration in allCalibrations)
            {
                string calibratedColumn = calibration["columnName"].ToString();
                var calibrationData = new FindingCalibrationContent
                {
                    CostObjectName = calibration["costObjectName"].ToString(),
                    InputName = calibration["inputName"].ToString(),
                    TargetName = calibration["targetName"].ToString(),
                    Tolerance = Convert.ToDouble(calibration["tolerance"]),
                    Iterations = Convert.ToInt32(calibration["iterations"])
                };
                m_colToCalibrationContent.Add(calibratedColumn, calibrationData);
                // After the reset, the first calibration read becomes the current content when the
                // reset content reports empty.
                if (m_findingCalibContent == null || m_findingCalibContent.IsEmpty())
                    m_findingCalibContent = calibrationData.Copy();
            }

            var allStatuses = root["calibrationStatuses"];
            foreach (var calibration in allStatuses)
            {
                string calibratedColumn = calibration["columnName"].ToString();
                // Statuses must refer to a column listed under "calibrations", so both arrays are
                // read in this order.
                if (!m_colToCalibrationContent.ContainsKey(calibratedColumn))
                    throw new Exception("Missing column name '" + calibratedColumn + "' in calibrationStatus!");

                var calibrationData = m_colToCalibrationContent[calibratedColumn];
                string rowId = calibration["rowId"].ToString();
                string status = calibration["statusCode"].ToString();
                string statusDesc = calibration["description"].ToString();
                // Row ids are stored as given, without the row id map; a repeated row id for the
                // same column, or an unknown status name, throws.
                calibrationData.DataCalibrationStatus.Add(rowId, (GlobalDefinitions.CalibrationStatus)Enum.Parse(typeof(GlobalDefinitions.CalibrationStatus), status));
                calibrationData.DataCalibrationStatusDesc.Add(rowId, statusDesc);
            }
        }
    }
}

/*
 * Holds the settings of one calibration finding: the input, cost-object and target names, an
 * optional tolerance and iteration count, per-row status and description maps, and a grid
 * DataTable. The constructor runs SetDefault to reach the blank state, IsEmpty tests the three
 * names, and Copy builds an independent instance. ParseDataGridTable refills the table from a
 * spreadsheet range.
 */
using System;
using System.Collections.Generic;
using System.Data;

using SpreadsheetGear;
using SpreadsheetGear.Data;

using static EvroRix.ApplicationSpace;
using static EvroRix.GlobalDefinitions;


namespace EvroRix
{
    public class FindingCalibrationContent
    {
        public FindingCalibrationContent()
        {
            SetDefault();
        }
        /// <summary>
        /// Resets the names to empty, tolerance and iterations to null, and gives the description
        /// map and table fresh empty objects; the status map is left as it is.
        /// </summary>
        public void SetDefault()
        {
            m_inputName = "";
            m_costObjectName = "";
            m_targetName = "";
            m_tolerance = null;
            m_iterations = null;
            m_rowToStatusDesc = new Dictionary<string, string>();
            m_dataGridDataTable = new DataTable();
        }
        public string InputName { get { return m_inputName; } set { m_inputName = value; } }
        public string CostObjectName { get { return m_costObjectName; } set { m_costObjectName = value; } }
        public string TargetName { get { return m_targetName; } set { m_targetName = value; } }
        public double? Tolerance { get { return m_tolerance; } set { m_tolerance = value; } }
        public int? Iterations { get { return m_iterations; } set { m_iterations = value; } }
        public Dictionary<string, CalibrationStatus> DataCalibrationStatus { get { return m_rowToStatus; } set { m_rowToStatus = value; } }
        public Dictionary<string, string> DataCalibrationStatusDesc { get { return m_rowToStatusDesc; } set { m_rowToStatusDesc = value; } }
        public DataTable DataGridDataTable { get { return m_dataGridDataTable; } set { m_dataGridDataTable = value; } }


        /*** Function -----------------------------------------------------------------*/
        public bool IsEmpty()
        {
            // A null name compares unequal to String.Empty, so InputName = null with the other two
            // names set reports not empty.
            if (m_inputName == String.Empty ||
                m_costObjectName == String.Empty ||
                m_targetName == String.Empty) return true;
            return false;
        }
        /*** Function -----------------------------------------------------------------*/
        public FindingCalibrationContent Copy()
        {
            // The new instance owns its own empty maps, so the loops add into them rather than
            // sharing this instance's dictionaries; DataTable.Copy duplicates schema and rows.
            FindingCalibrationContent retContent = new FindingCalibrationContent();
            retContent.m_costObjectName = this.m_costObjectName;
            retContent.m_inputName = this.m_inputName;
            retContent.m_targetName = this.m_targetName;
            retContent.m_tolerance = this.m_tolerance;
            retContent.m_iterations = this.m_iterations;
            foreach (KeyValuePair<string, CalibrationStatus> kv in this.m_rowToStatus)
            {
                retContent.m_rowToStatus.Add(kv.Key, kv.Value);
            }
            foreach (KeyValuePair<string, string> kv in this.m_rowToStatusDesc)
            {
                retContent.m_rowToStatusDesc.Add(kv.Key, kv.Value);
            }
            retContent.DataGridDataTable = this.m_dataGridDataTable.Copy();
            return retContent;
        }


        /*---- Member variables -----------------------------------------------------*/
        // Input
        private string m_inputName = string.Empty;
        // Cost Function
        private string m_costObjectName = string.Empty;
        // Target
        private string m_targetName = string.Empty;
        // Calibration Status
        private Dictionary<string, CalibrationStatus> m_rowToStatus = new Dictionary<string, CalibrationStatus>();
        // Description
        private Dictionary<string, string> m_rowToStatusDesc;
        // Datagrid
        private DataTable m_dataGridDataTable;
        private double? m_tolerance;
        private int? m_iterations;


        /*** Function ------------------------------------------------------------------*/
        private void ParseDataGridTable(IRange range)
        {
            if (range == null) return;

            // FormattedText returns cells as displayed text rather than raw values.
            DataSet ds = range.GetDataSet(GetDataFlags.FormattedText);

            if (ds == null || ds.Tables.Count == 0) return;

            // The old table is cleared before the field is replaced, so a caller still holding it
            // sees it emptied; a null range or empty result leaves it untouched.
            m_dataGridDataTable.Clear();

            DataTable dtbl = ds.Tables[0];
            m_dataGridDataTable = GlobalDefinitions.GetAdjustedDataTable(dtbl);
        }
    }
}

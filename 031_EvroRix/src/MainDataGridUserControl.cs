using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using Krypton.Toolkit;

namespace EvroRix
{
    /// <summary>
    /// The Data page: the workspace's data grid table. A click on a cell makes its column and row the
    /// selection the finders work on.
    /// </summary>
    public class MainDataGridUserControl : EvroRixBaseControl
    {
        private KryptonDataGridView dataGridViewDataTabMainGrid = new KryptonDataGridView();

        public MainDataGridUserControl()
        {
            PageTitle = "Data";
            dataGridViewDataTabMainGrid.Name = "dataGridViewDataTabMainGrid";
            dataGridViewDataTabMainGrid.Dock = DockStyle.Fill;
            dataGridViewDataTabMainGrid.ReadOnly = true;
            dataGridViewDataTabMainGrid.AllowUserToAddRows = false;
            dataGridViewDataTabMainGrid.CellMouseDown += dataGridViewDataTabMainGrid_CellMouseDown;
            dataGridViewDataTabMainGrid.DataBindingComplete += (s, e) =>
            {
                if (dataGridViewDataTabMainGrid.Columns.Contains("Id"))
                {
                    dataGridViewDataTabMainGrid.Columns["Id"].Visible = false;
                }
                GlobalDefinitions.ApplyDataFormat(dataGridViewDataTabMainGrid, ApplicationSpace.ApplicationOptions.Decimal);
            };
            Controls.Add(dataGridViewDataTabMainGrid);
            ApplicationSpace.Workspace.OnDataGridViewDataSourceChanged += Workspace_OnDataGridViewDataSourceChanged;
        }

        public KryptonDataGridView GetDataGridView()
        {
            return dataGridViewDataTabMainGrid;
        }

        private void Workspace_OnDataGridViewDataSourceChanged(object sender, EventArgs e)
        {
            dataGridViewDataTabMainGrid.DataSource = ApplicationSpace.Workspace.DataGridDataTable;
        }

        public void dataGridViewDataTabMainGrid_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0)
            {
                return;
            }
            dataGridViewDataTabMainGrid.ClearSelection();
            dataGridViewDataTabMainGrid.Rows[e.RowIndex].Cells[e.ColumnIndex].Selected = true;

            var options = ApplicationSpace.Workspace.RibbonBarHomeTabOptions;
            options.SelectedColumnName = dataGridViewDataTabMainGrid.Columns[e.ColumnIndex].Name;
            options.SelectedRowId = (Guid)dataGridViewDataTabMainGrid.Rows[e.RowIndex].Cells["Id"].Value;
            ApplicationSpace.Workspace.RibbonBarHomeTabOptions = options;
        }

        /// <summary>Selects the first cell of a column that a calibration has just added.</summary>
        public void SelectNewCalibratedColumn(string name)
        {
            if (dataGridViewDataTabMainGrid.Columns.Contains(name) && dataGridViewDataTabMainGrid.Rows.Count > 0)
            {
                dataGridViewDataTabMainGrid_CellMouseDown(dataGridViewDataTabMainGrid,
                    new DataGridViewCellMouseEventArgs(dataGridViewDataTabMainGrid.Columns[name].Index, 0, 0, 0, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)));
            }
        }

        public List<string> GetInputListForCalibration()
        {
            return GetColumnsOfKind(GlobalDefinitions.Kind.Input);
        }

        public List<string> GetMetricsListForCalibration()
        {
            return GetColumnsOfKind(GlobalDefinitions.Kind.Metric);
        }

        private List<string> GetColumnsOfKind(GlobalDefinitions.Kind kind)
        {
            var names = new List<string>();
            foreach (DataGridViewColumn column in dataGridViewDataTabMainGrid.Columns)
            {
                ColumnInfo columnInfo = ApplicationSpace.Workspace.Project.GetColumnInfoByColumnName(column.Name);
                if (columnInfo != null && columnInfo.UnitConversion.Kind == kind)
                {
                    names.Add(column.Name);
                }
            }
            return names;
        }
    }
}

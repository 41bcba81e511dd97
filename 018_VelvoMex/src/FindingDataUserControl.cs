/*
 * Shows a DataTable in one read-only grid that fills the control; callers supply the table through
 * SetDataSource.
 */
using System.Data;
using System.Windows.Forms;

namespace VelvoMex
{
    public partial class FindingDataUserControl : UserControl
    {
        public FindingDataUserControl()
        {
            InitializeComponent();
        }

        public void SetDataSource(DataTable statisticDataTable)
        {
            // Each call replaces whatever table was bound before.
            kryptonDataGridViewFindingData.DataSource = statisticDataTable;
        }
    }
}

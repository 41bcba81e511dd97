using System.Windows.Forms;
using TruePlanningXLVM.ViewModels;

namespace TruePlanningXLAddin.GUI
{
    /// <summary>
    /// Generate Report: picks one of the project's favorite reports for the selected PBS row.
    /// </summary>
    public class FavoriteReportForm : Form
    {
        private readonly ReportsViewModel myVM;
        private ListBox lb_Reports;

        public FavoriteReportForm(ReportsViewModel inVM)
        {
            this.myVM = inVM;
            this.Text = "Favorite Reports";
            this.lb_Reports = new ListBox { Name = "lb_Reports", Dock = DockStyle.Fill };
            inVM.reportNames.ForEach(r => this.lb_Reports.Items.Add(r));
            this.lb_Reports.SelectedItem = inVM.selectedReportName;
            this.lb_Reports.SelectedIndexChanged += (s, e) => this.myVM.selectedReportName = (string)this.lb_Reports.SelectedItem;
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, AutoSize = true };
            var btn_OK = new Button { Name = "btn_OK", Text = "OK" };
            var btn_Cancel = new Button { Name = "btn_Cancel", Text = "Cancel" };
            btn_OK.Click += (s, e) => { this.myVM.OKClicked(); this.Close(); };
            btn_Cancel.Click += (s, e) => { this.myVM.isCanceled = true; this.Close(); };
            buttons.Controls.Add(btn_OK);
            buttons.Controls.Add(btn_Cancel);
            this.Controls.Add(this.lb_Reports);
            this.Controls.Add(buttons);
            this.AcceptButton = btn_OK;
            this.CancelButton = btn_Cancel;
            this.Size = new System.Drawing.Size(420, 360);
            this.StartPosition = FormStartPosition.CenterScreen;
        }
    }
}

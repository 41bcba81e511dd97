using System.Windows.Forms;
using TruePlanningXLAddin.LocalResources;

namespace TruePlanningXLAddin.GUI
{
    /// <summary>
    /// Shows an error message and, below it, its details.
    /// </summary>
    public class ErrorForm : Form
    {
        private Label lbl_Msg;
        private TextBox tb_Details;
        private Button btn_OK;

        public ErrorForm()
        {
            this.Text = TpXlRes.TPXL_FirstString;
            this.lbl_Msg = new Label { AutoSize = true, MaximumSize = new System.Drawing.Size(600, 0), Dock = DockStyle.Top, Padding = new Padding(10) };
            this.tb_Details = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill };
            this.btn_OK = new Button { Name = "btn_OK", Text = TpXlRes.Frm_Msg_Btn_OK, Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            this.Controls.Add(this.tb_Details);
            this.Controls.Add(this.lbl_Msg);
            this.Controls.Add(this.btn_OK);
            this.AcceptButton = this.btn_OK;
            this.Size = new System.Drawing.Size(640, 360);
            this.StartPosition = FormStartPosition.CenterScreen;
        }

        public void SetValues(string msg, string details)
        {
            this.lbl_Msg.Text = msg;
            this.tb_Details.Text = details;
        }
    }
}

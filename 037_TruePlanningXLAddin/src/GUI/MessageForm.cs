using System.Windows.Forms;
using TruePlanningXLAddin.LocalResources;

namespace TruePlanningXLAddin.GUI
{
    /// <summary>
    /// Shows one message from the brain with an OK button.
    /// </summary>
    public class MessageForm : Form
    {
        private Label lbl_Msg;
        private Button btn_OK;

        public MessageForm()
        {
            this.Text = TpXlRes.TPXL_FirstString;
            this.lbl_Msg = new Label { AutoSize = true, MaximumSize = new System.Drawing.Size(600, 0), Dock = DockStyle.Top, Padding = new Padding(10) };
            this.btn_OK = new Button { Name = "btn_OK", Text = TpXlRes.Frm_Msg_Btn_OK, Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            this.Controls.Add(this.lbl_Msg);
            this.Controls.Add(this.btn_OK);
            this.AcceptButton = this.btn_OK;
            this.AutoSize = true;
            this.StartPosition = FormStartPosition.CenterScreen;
        }

        public void SetMessage(string msg)
        {
            this.lbl_Msg.Text = msg;
        }
    }
}

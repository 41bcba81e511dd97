using System.Windows.Forms;

namespace TruePlanningXLAddin.GUI
{
    /// <summary>
    /// Asks the brain's yes/no question; yesClicked holds the answer once the form closes.
    /// </summary>
    public class AskYesNoForm : Form
    {
        public bool yesClicked;
        private Label lbl_Msg;
        private Button btn_Yes;
        private Button btn_No;

        public AskYesNoForm()
        {
            this.lbl_Msg = new Label { AutoSize = true, MaximumSize = new System.Drawing.Size(600, 0), Dock = DockStyle.Top, Padding = new Padding(10) };
            this.btn_Yes = new Button { Name = "btn_Yes", Text = "Yes", DialogResult = DialogResult.Yes };
            this.btn_No = new Button { Name = "btn_No", Text = "No", DialogResult = DialogResult.No };
            this.btn_Yes.Click += (s, e) => { this.yesClicked = true; };
            this.btn_No.Click += (s, e) => { this.yesClicked = false; };
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, AutoSize = true };
            buttons.Controls.Add(this.btn_Yes);
            buttons.Controls.Add(this.btn_No);
            this.Controls.Add(this.lbl_Msg);
            this.Controls.Add(buttons);
            this.AcceptButton = this.btn_Yes;
            this.CancelButton = this.btn_No;
            this.AutoSize = true;
            this.StartPosition = FormStartPosition.CenterScreen;
        }

        public void SetFormTitle(string title)
        {
            this.Text = title;
        }

        public void SetMsg(string msg)
        {
            this.lbl_Msg.Text = msg;
        }
    }
}

using System.Windows.Forms;
using TruePlanningXLVM.ViewModels;

namespace TruePlanningXLAddin.GUI
{
    /// <summary>
    /// Asks what to do with unsaved project changes: one button for each choice the view model offers.
    /// </summary>
    public class frmHandleDirtyProject : Form
    {
        private DirtyProjectHandlerViewModel myVM;
        private FlowLayoutPanel flp_Buttons;

        public frmHandleDirtyProject()
        {
            this.Text = "The project has unsaved changes";
            this.flp_Buttons = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoSize = true };
            this.Controls.Add(this.flp_Buttons);
            this.AutoSize = true;
            this.StartPosition = FormStartPosition.CenterScreen;
        }

        public void SetVM(DirtyProjectHandlerViewModel inVM)
        {
            this.myVM = inVM;
            AddChoice("btn_Save", myVM.SaveStr);
            AddChoice("btn_SaveAs", myVM.SaveAsStr);
            AddChoice("btn_Ignore", myVM.IgnoreStr);
            if (myVM.IncludeCancel) this.CancelButton = AddChoice("btn_Cancel", myVM.CancelStr);
            this.AcceptButton = (Button)this.flp_Buttons.Controls[0];
        }

        private Button AddChoice(string name, string action)
        {
            var btn = new Button { Name = name, Text = action, AutoSize = true };
            btn.Click += (s, e) => { this.myVM.userSelectedAction = action; this.Close(); };
            this.flp_Buttons.Controls.Add(btn);
            return btn;
        }
    }
}

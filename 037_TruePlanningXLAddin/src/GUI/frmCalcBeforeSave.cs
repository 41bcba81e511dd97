using System.Windows.Forms;
using TruePlanningXLVM.ViewModels;

namespace TruePlanningXLAddin.GUI
{
    /// <summary>
    /// The workbook changed since the last calculation: calculate before saving, or save as it is.
    /// </summary>
    public class frmCalcBeforeSave : Form
    {
        private DirtyExcelHandlerViewModel myVM;
        private Button btn_Calc;
        private Button btn_Ignore;

        public frmCalcBeforeSave()
        {
            this.Text = "The workbook has changed since the last calculation";
            this.btn_Calc = new Button { Name = "btn_Calc", AutoSize = true };
            this.btn_Ignore = new Button { Name = "btn_Ignore", AutoSize = true };
            this.btn_Calc.Click += (s, e) => { this.myVM.SetCalculate(true); this.Close(); };
            this.btn_Ignore.Click += (s, e) => { this.myVM.SetCalculate(false); this.Close(); };
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoSize = true };
            buttons.Controls.Add(this.btn_Calc);
            buttons.Controls.Add(this.btn_Ignore);
            this.Controls.Add(buttons);
            this.AcceptButton = this.btn_Calc;
            this.CancelButton = this.btn_Ignore;
            this.AutoSize = true;
            this.StartPosition = FormStartPosition.CenterScreen;
        }

        public void SetVM(DirtyExcelHandlerViewModel inVM)
        {
            this.myVM = inVM;
            this.btn_Calc.Text = inVM.CalcStr;
            this.btn_Ignore.Text = inVM.IgnoreStr;
        }
    }
}

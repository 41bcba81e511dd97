using System.Collections.Generic;
using System.Windows.Forms;
using TruePlanningXLVM.ViewModels;

namespace TruePlanningXLAddin.GUI
{
    /// <summary>
    /// Look Up Value: shows the calculator input behind the active cell and lets the user pick one
    /// of its values for the cell.
    /// </summary>
    public class LookupCalcVal : Form, ILookupCalVals
    {
        private LookupCalcValViewModel myVM;
        private Label lbl_Info;
        private ListBox lb_Values;

        public LookupCalcVal()
        {
            this.Text = LocalResources.TpXlRes.Ribbon_Btn_CalculateCalculators;
            this.lbl_Info = new Label { Dock = DockStyle.Top, AutoSize = true, Padding = new Padding(6) };
            this.lb_Values = new ListBox { Name = "lb_Values", Dock = DockStyle.Fill };
            this.lb_Values.SelectedIndexChanged += (s, e) => this.myVM.InputSelected((string)this.lb_Values.SelectedItem);
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, AutoSize = true };
            var btn_OK = new Button { Name = "btn_OK", Text = "OK" };
            var btn_Cancel = new Button { Name = "btn_Cancel", Text = "Cancel" };
            btn_OK.Click += (s, e) => this.myVM.OKClicked();
            btn_Cancel.Click += (s, e) => this.myVM.CancelClicked();
            buttons.Controls.Add(btn_OK);
            buttons.Controls.Add(btn_Cancel);
            this.Controls.Add(this.lb_Values);
            this.Controls.Add(this.lbl_Info);
            this.Controls.Add(buttons);
            this.AcceptButton = btn_OK;
            this.CancelButton = btn_Cancel;
            this.Size = new System.Drawing.Size(480, 400);
            this.StartPosition = FormStartPosition.CenterScreen;
        }

        public void SetVM(LookupCalcValViewModel inVM)
        {
            this.myVM = inVM;
        }

        public void SetData(string familyName, string coName, string inputName, string calcName, string calcInputName, List<string> calcInputVals)
        {
            this.lbl_Info.Text = string.Join("\n", familyName, coName, inputName, calcName, calcInputName);
            this.lb_Values.Items.Clear();
            if (calcInputVals != null) calcInputVals.ForEach(v => this.lb_Values.Items.Add(v));
        }

        public void CloseMe()
        {
            this.Close();
        }
    }
}

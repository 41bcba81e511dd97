using System.Windows.Forms;
using TruePlanningXLVM.ViewModels;

namespace TruePlanningXLAddin.GUI
{
    /// <summary>
    /// Input View: picks the input view and the cost object filter of the sheet to create.
    /// </summary>
    public class CreateInputViewPbsForm : Form, IinputViewPbsForm
    {
        private readonly InputViewPbsViewModel myVM;

        public CreateInputViewPbsForm(InputViewPbsViewModel inVM)
        {
            this.myVM = inVM;
            this.Text = LocalResources.TpXlRes.Ribbon_Btn_InputView;
            var cb_Views = new ComboBox { Name = "cb_Views", DropDownStyle = ComboBoxStyle.DropDownList, Width = 300 };
            var cb_Filters = new ComboBox { Name = "cb_Filters", DropDownStyle = ComboBoxStyle.DropDownList, Width = 300 };
            cb_Views.SelectedIndexChanged += (s, e) => this.myVM.SetInputViewName((string)cb_Views.SelectedItem);
            cb_Filters.SelectedIndexChanged += (s, e) => this.myVM.SetFilterOption((string)cb_Filters.SelectedItem);
            inVM.InputViewNames.ForEach(n => cb_Views.Items.Add(n));
            inVM.CostObjectFilterOptions.ForEach(n => cb_Filters.Items.Add(n));
            if (cb_Views.Items.Count > 0) cb_Views.SelectedIndex = 0;
            if (cb_Filters.Items.Count > 0) cb_Filters.SelectedIndex = 0;
            var btn_OK = new Button { Name = "btn_OK", Text = "OK" };
            var btn_Cancel = new Button { Name = "btn_Cancel", Text = "Cancel" };
            btn_OK.Click += (s, e) => this.myVM.OKClicked();
            btn_Cancel.Click += (s, e) => this.myVM.CancelClicked();
            var panel = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown, AutoSize = true };
            panel.Controls.AddRange(new Control[] { new Label { Text = "Input View" }, cb_Views, new Label { Text = "Cost Object Filter" }, cb_Filters, btn_OK, btn_Cancel });
            this.Controls.Add(panel);
            this.AcceptButton = btn_OK;
            this.CancelButton = btn_Cancel;
            this.AutoSize = true;
            this.StartPosition = FormStartPosition.CenterScreen;
        }
    }
}

using System.Collections.Generic;
using System.Windows.Forms;
using TruePlanningXLVM.ViewModels;

namespace TruePlanningXLAddin.GUI
{
    /// <summary>
    /// Create: the new project's country, default escalation set and purchasing power year, or an
    /// escalation set from the workbook's Escalations sheet.
    /// </summary>
    public class CreateProjectInfo : Form
    {
        private readonly CreateProjectInfoViewModel myVM;
        private ComboBox cb_Country, cb_Escalation, cb_PPPYear, cb_SheetEscalation;
        private RadioButton rb_Global, rb_Sheet;
        private CheckBox ckbx_Metric;
        private Dictionary<string, string> importedCountries, importedYears;

        public CreateProjectInfo(CreateProjectInfoViewModel inVM)
        {
            this.myVM = inVM;
            this.Text = LocalResources.TpXlRes.Ribbon_Btn_Create;
            var panel = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoSize = true };
            this.rb_Global = new RadioButton { Text = "Default Escalation", Checked = true, AutoSize = true };
            this.rb_Sheet = new RadioButton { Text = "Custom Escalation", AutoSize = true };
            this.cb_Country = NewCombo();
            this.cb_Escalation = NewCombo();
            this.cb_PPPYear = NewCombo();
            this.cb_SheetEscalation = NewCombo();
            this.ckbx_Metric = new CheckBox { Text = "Metric units", AutoSize = true };
            var btn_OK = new Button { Name = "btn_OK", Text = "OK" };
            var btn_Cancel = new Button { Name = "btn_Cancel", Text = "Cancel" };
            btn_OK.Click += btn_OK_Click;
            btn_Cancel.Click += (s, e) => { this.myVM.IsCanceled = true; this.Close(); };
            panel.Controls.AddRange(new Control[] {
                this.rb_Global, new Label(), new Label { Text = "Country" }, this.cb_Country, new Label { Text = "Escalation" }, this.cb_Escalation,
                new Label { Text = "Year" }, this.cb_PPPYear, this.rb_Sheet, this.cb_SheetEscalation, this.ckbx_Metric, new Label(), btn_OK, btn_Cancel });
            this.Controls.Add(panel);
            this.AcceptButton = btn_OK;
            this.CancelButton = btn_Cancel;
            this.AutoSize = true;
            this.StartPosition = FormStartPosition.CenterScreen;
        }

        private static ComboBox NewCombo()
        {
            return new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 280 };
        }

        private static void Fill(ComboBox cb, List<string> items, string selected)
        {
            if (items != null) items.ForEach(i => cb.Items.Add(i));
            if (selected != null && cb.Items.Contains(selected)) cb.SelectedItem = selected;
            else if (cb.Items.Count > 0) cb.SelectedIndex = 0;
        }

        public void SetData(List<string> countries, string countryName, List<string> escalations, string escName, List<string> pppYears,
            List<string> importedEscalationNames, Dictionary<string, string> importedCountryDictionary, Dictionary<string, string> importedYearDictionary)
        {
            Fill(this.cb_Country, countries, countryName);
            Fill(this.cb_Escalation, escalations, escName);
            Fill(this.cb_PPPYear, pppYears, null);
            Fill(this.cb_SheetEscalation, importedEscalationNames, null);
            this.rb_Sheet.Enabled = this.cb_SheetEscalation.Items.Count > 0;
            this.importedCountries = importedCountryDictionary;
            this.importedYears = importedYearDictionary;
        }

        private void btn_OK_Click(object sender, System.EventArgs e)
        {
            this.myVM.ExistingGlobalEscal = this.rb_Global.Checked;
            if (this.rb_Global.Checked)
            {
                this.myVM.SelectedCountryName = (string)this.cb_Country.SelectedItem;
                this.myVM.SelectedEscalName = (string)this.cb_Escalation.SelectedItem;
                this.myVM.SelectedPPPYear = (string)this.cb_PPPYear.SelectedItem;
            }
            else
            {
                string name = (string)this.cb_SheetEscalation.SelectedItem;
                this.myVM.SelectedEscalName = name;
                this.myVM.SelectedCountryName = this.importedCountries[name];
                this.myVM.SelectedPPPYear = this.importedYears[name];
            }
            this.myVM.isMetricDefault = this.ckbx_Metric.Checked;
            this.myVM.IsCanceled = false;
            this.Close();
        }
    }
}

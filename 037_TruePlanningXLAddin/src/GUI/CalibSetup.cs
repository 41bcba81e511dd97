using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Forms;
using TruePlanningXLVM.ViewModels;

namespace TruePlanningXLAddin.GUI
{
    /// <summary>
    /// Setup Calibration: the cost objects and inputs to vary (A, and B for a double calibration),
    /// the metric to match, the tolerance and the number of tries.
    /// </summary>
    public class CalibSetup : Form, ICailbSetup
    {
        private CalibSetupViewModel myVM;
        private ComboBox cb_CO_A, cb_InputA, cb_CO_B, cb_InputB, cb_CO_Metric, cb_Metric;
        private TextBox tb_Tolerance, tb_MaxTries;
        private CheckBox ckbx_DoubleCalib, ckbx_ApplyCalibs, ckbx_CreateColumns;

        public CalibSetup()
        {
            this.Text = LocalResources.TpXlRes.Ribbon_Btn_CalibrationSetup;
            var panel = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoSize = true };
            this.cb_CO_A = AddCombo(panel, "Cost Object A", v => myVM.SetCalibCO_A(v));
            this.cb_InputA = AddCombo(panel, "Input A", v => myVM.SetCalibInputA(v));
            this.cb_CO_B = AddCombo(panel, "Cost Object B", v => myVM.SetCalibCO_B(v));
            this.cb_InputB = AddCombo(panel, "Input B", v => myVM.SetCalibInputB(v));
            this.cb_CO_Metric = AddCombo(panel, "Target Cost Object", v => myVM.SetCalibCOMetric(v));
            this.cb_Metric = AddCombo(panel, "Target Metric", v => myVM.SetCalibMetric(v));
            this.tb_Tolerance = new TextBox { Name = "tb_Tolerance" };
            this.tb_MaxTries = new TextBox { Name = "tb_MaxTries" };
            panel.Controls.AddRange(new Control[] { new Label { Text = "Tolerance" }, this.tb_Tolerance, new Label { Text = "Max Tries" }, this.tb_MaxTries });
            this.ckbx_DoubleCalib = new CheckBox { Text = "Double Calibration", AutoSize = true };
            this.ckbx_ApplyCalibs = new CheckBox { Text = "Apply Calibrations", AutoSize = true };
            this.ckbx_CreateColumns = new CheckBox { Text = "Create Calibration Columns", AutoSize = true, Checked = true };
            this.ckbx_DoubleCalib.CheckedChanged += (s, e) => myVM.SetDoubleCalibClicked(this.ckbx_DoubleCalib.Checked);
            panel.Controls.AddRange(new Control[] { this.ckbx_DoubleCalib, this.ckbx_ApplyCalibs, this.ckbx_CreateColumns, new Label() });
            var btn_OK = new Button { Name = "btn_OK", Text = "OK" };
            var btn_Cancel = new Button { Name = "btn_Cancel", Text = "Cancel" };
            btn_OK.Click += btn_OK_Click;
            btn_Cancel.Click += (s, e) => { myVM.SetCancled(true); this.Close(); };
            panel.Controls.AddRange(new Control[] { btn_OK, btn_Cancel });
            this.Controls.Add(panel);
            this.AcceptButton = btn_OK;
            this.CancelButton = btn_Cancel;
            this.AutoSize = true;
            this.StartPosition = FormStartPosition.CenterScreen;
        }

        public void SetViewModel(CalibSetupViewModel inVM)
        {
            this.myVM = inVM;
        }

        private static ComboBox AddCombo(TableLayoutPanel panel, string label, Action<string> changed)
        {
            var cb = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 320 };
            cb.SelectedIndexChanged += (s, e) => changed((string)cb.SelectedItem);
            panel.Controls.Add(new Label { Text = label, AutoSize = true });
            panel.Controls.Add(cb);
            return cb;
        }

        private void btn_OK_Click(object sender, EventArgs e)
        {
            myVM.SetCalibTolerance(double.Parse(this.tb_Tolerance.Text, CultureInfo.CurrentCulture));
            myVM.SetCalibMaxTries(int.Parse(this.tb_MaxTries.Text, CultureInfo.CurrentCulture));
            myVM.SetApplyCalibrationsClicked(this.ckbx_ApplyCalibs.Checked);
            myVM.SetCreateColumnsClicked(this.ckbx_CreateColumns.Checked);
            myVM.SetCancled(false);
            this.Close();
        }

        private static void SetList(ComboBox cb, List<string> items)
        {
            cb.Items.Clear();
            if (items != null) items.ForEach(i => cb.Items.Add(i));
        }

        public void SetCalibInputAList(List<string> inputList) { SetList(this.cb_InputA, inputList); }
        public void SetCalibInputBList(List<string> inputList) { SetList(this.cb_InputB, inputList); }
        public void SetCalibMetricList(List<string> metricList) { SetList(this.cb_Metric, metricList); }
        public void SetCalibCOListA(List<string> coList) { SetList(this.cb_CO_A, coList); }
        public void SetCalibCOListB(List<string> coList) { SetList(this.cb_CO_B, coList); }
        public void SetCalibCOListM(List<string> coList) { SetList(this.cb_CO_Metric, coList); }
        public void SetCalibInputA(string val) { this.cb_InputA.SelectedItem = val; }
        public void SetCalibInputB(string val) { this.cb_InputB.SelectedItem = val; }
        public void SetCalibMetric(string val) { this.cb_Metric.SelectedItem = val; }
        public void SetCalibCO_A(string val) { this.cb_CO_A.SelectedItem = val; }
        public void SetCalibCO_B(string val) { this.cb_CO_B.SelectedItem = val; }
        public void SetCalibCO_Metric(string val) { this.cb_CO_Metric.SelectedItem = val; }
        public void SetCalibTolerance(double inTol) { this.tb_Tolerance.Text = inTol.ToString(CultureInfo.CurrentCulture); }
        public void SetCalibMaxTries(int maxTries) { this.tb_MaxTries.Text = maxTries.ToString(CultureInfo.CurrentCulture); }
        public void SetDoubleCalibClicked(bool ckbxClicked) { this.ckbx_DoubleCalib.Checked = ckbxClicked; }
        public void SetApplyCalibrations(bool ckbxClicked) { this.ckbx_ApplyCalibs.Checked = ckbxClicked; }
        public void SetEnablingOfTargetCOInput(bool enabled)
        {
            this.cb_CO_B.Enabled = enabled;
            this.cb_InputB.Enabled = enabled;
        }
    }
}

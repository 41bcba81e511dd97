using System;
using System.Windows.Forms;
using TruePlanningXLAddin.LocalResources;
using TruePlanningXLDomain;
using TruePlanningXLVM.ViewModels;

namespace TruePlanningXLAddin.GUI
{
    /// <summary>
    /// The Preferences dialog: which project data sheets the workbook holds. OK fills them.
    /// </summary>
    public class SheetSelector : Form, ISheetSelector
    {
        private SheetSelectorViewModel myVM;
        private readonly CheckBox[] ckbx_Sheets;
        private readonly Func<Preferences, bool>[] getters =
        {
            p => p.ProjectProperties, p => p.WorksheetSets, p => p.Escalations, p => p.ScheduleData, p => p.RiskResults,
            p => p.PivotTableData, p => p.Attributes, p => p.Activities, p => p.Resources, p => p.ActResFindingsImportMultiplier, p => p.Notes
        };
        private readonly Action<Preferences, bool>[] setters =
        {
            (p, v) => p.ProjectProperties = v, (p, v) => p.WorksheetSets = v, (p, v) => p.Escalations = v, (p, v) => p.ScheduleData = v,
            (p, v) => p.RiskResults = v, (p, v) => p.PivotTableData = v, (p, v) => p.Attributes = v, (p, v) => p.Activities = v,
            (p, v) => p.Resources = v, (p, v) => p.ActResFindingsImportMultiplier = v, (p, v) => p.Notes = v
        };

        public SheetSelector()
        {
            string[] labels =
            {
                TpXlRes.Frm_Prefs_SM_ProjectProp, TpXlRes.Frm_Prefs_SM_WSSets, TpXlRes.Frm_Prefs_SM_Escalations, TpXlRes.Frm_Prefs_SM_ScheduleData,
                TpXlRes.Frm_Prefs_SM_RiskData, TpXlRes.Frm_Prefs_SM_Pivot, TpXlRes.Frm_Prefs_SM_Attributes, TpXlRes.Frm_Prefs_SM_Activities,
                TpXlRes.Frm_Prefs_SM_Resources, TpXlRes.Frm_Prefs_SM_ActResImport, TpXlRes.Frm_Prefs_SM_Notes
            };
            this.Text = TpXlRes.Frm_Prefs_Label;
            var panel = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown, AutoSize = true };
            this.ckbx_Sheets = new CheckBox[labels.Length];
            for (int i = 0; i < labels.Length; i++)
            {
                this.ckbx_Sheets[i] = new CheckBox { Text = labels[i], AutoSize = true };
                panel.Controls.Add(this.ckbx_Sheets[i]);
            }
            var btn_OK = new Button { Name = "btn_OK", Text = TpXlRes.Frm_Prefs_OK };
            var btn_Cancel = new Button { Name = "btn_Cancel", Text = TpXlRes.Frm_Prefs_Cancel };
            btn_OK.Click += (s, e) => this.myVM.OKClicked();
            btn_Cancel.Click += (s, e) => this.myVM.CancelClicked();
            panel.Controls.Add(btn_OK);
            panel.Controls.Add(btn_Cancel);
            this.Controls.Add(panel);
            this.AcceptButton = btn_OK;
            this.CancelButton = btn_Cancel;
            this.AutoSize = true;
            this.StartPosition = FormStartPosition.CenterScreen;
        }

        public void SetViewModel(SheetSelectorViewModel inVM)
        {
            this.myVM = inVM;
        }

        public void SetDefaultValues(Preferences inPrefs)
        {
            for (int i = 0; i < this.ckbx_Sheets.Length; i++) this.ckbx_Sheets[i].Checked = getters[i](inPrefs);
        }

        public void GetValeus(ref Preferences inPrefs)
        {
            for (int i = 0; i < this.ckbx_Sheets.Length; i++) setters[i](inPrefs, this.ckbx_Sheets[i].Checked);
        }

        public void CloseDialog()
        {
            this.Close();
        }
    }
}

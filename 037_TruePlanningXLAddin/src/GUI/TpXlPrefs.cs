/*
 * Serves as the preferences dialog for a separate view model. The constructor builds the controls
 * and then swaps in localized captions. SetDefaultValues copies a Preferences object into the
 * checkboxes, and GetValues copies the checkbox states back. Button clicks are forwarded to the
 * PrefsViewModel given through SetView, so the OK, Cancel and Cost Object buttons do nothing until
 * SetView has run.
 */
using System.Windows.Forms;
using TruePlanningXLAddin.LocalResources;
using TruePlanningXLVM.ViewModels;
using TruePlanningXLDomain;

namespace TruePlanningXLAddin.GUI
{
    public partial class TpXlPrefs : Form, ITpXlPrefs
    {
        /// <summary>
        /// Stays null until SetView is called, and the OK, Cancel and Cost Object handlers test it
        /// before use.
        /// </summary>
        PrefsViewModel myView;
        public TpXlPrefs()
        {
            InitializeComponent();
            // Must run after InitializeComponent, because it overwrites the Text values the
            // designer assigns; the other order would leave the designer captions showing.
            SetLables();
        }
        public void SetView(PrefsViewModel inView)
        {
            this.myView = inView;
        }

        /// <summary>
        /// Maps each of the thirteen flags to one checkbox; the names differ for two of them,
        /// FormatEvroRix going to ckbx_FormatTF and RiskResults to ckbx_RiskData. A null prefs
        /// throws on the first read.
        /// </summary>
        public void SetDefaultValues(Preferences prefs)
        {
            this.ckbx_IncAllInp.Checked = prefs.IncludeAllInputs;
            this.ckbx_PreserveFormulas.Checked = prefs.PreserveFormulas;
            this.ckbx_FormatTF.Checked = prefs.FormatEvroRix;
            this.ckbx_OnlyUpdateOutputsOnCalculate.Checked = prefs.OnlyUpdateOutputsOnCalculate;
            this.ckbx_OnlyUpdateOutputsOnOpen.Checked = prefs.OnlyUpdateOutputsOnOpen;
            this.ckbx_ProjProperties.Checked = prefs.ProjectProperties;
            this.ckbx_WkshtSets.Checked = prefs.WorksheetSets;
            this.ckbx_Escalations.Checked = prefs.Escalations;
            this.ckbx_SchedData.Checked = prefs.ScheduleData;
            this.ckbx_RiskData.Checked = prefs.RiskResults;
            this.ckbx_Pivot.Checked = prefs.PivotTableData;
            this.ckbx_Attributes.Checked = prefs.Attributes;
            this.ckbx_Notes.Checked = prefs.Notes;
        }

        /// <summary>
        /// Does the reverse of SetDefaultValues, writing every checkbox state into curP field by
        /// field and then returning curP. Because of ref, the caller's variable holds the updated
        /// values as well as the return value.
        /// </summary>
        public Preferences GetValues(ref Preferences curP)
        {
            curP.IncludeAllInputs = this.ckbx_IncAllInp.Checked;
            curP.PreserveFormulas = this.ckbx_PreserveFormulas.Checked;
            curP.FormatEvroRix = this.ckbx_FormatTF.Checked;
            curP.OnlyUpdateOutputsOnCalculate = this.ckbx_OnlyUpdateOutputsOnCalculate.Checked;
            curP.OnlyUpdateOutputsOnOpen = this.ckbx_OnlyUpdateOutputsOnOpen.Checked;
            curP.ProjectProperties = this.ckbx_ProjProperties.Checked;
            curP.WorksheetSets = this.ckbx_WkshtSets.Checked;
            curP.Escalations = this.ckbx_Escalations.Checked;
            curP.ScheduleData = this.ckbx_SchedData.Checked;
            curP.RiskResults = this.ckbx_RiskData.Checked;
            curP.PivotTableData = this.ckbx_Pivot.Checked;
            curP.Attributes = this.ckbx_Attributes.Checked;
            curP.Notes = this.ckbx_Notes.Checked;
            return curP;
        }
        /// <summary>
        /// Form.Close raises the form's closing events; a form shown modeless is also disposed,
        /// while one shown with ShowDialog is only hidden.
        /// </summary>
        public void CloseDialog()
        {
            this.Close();
        }
        private void btn_SelectInpMet_Click(object sender, System.EventArgs e)
        {
            this.myView.InputMetricsSelectClicked();
        }

        private void btn_CalcSelect_Click(object sender, System.EventArgs e)
        {

        }

        /// <summary>
        /// Asks the view model to create the cost object sheets, and does nothing if no view model
        /// is set yet.
        /// </summary>
        private void btn_CreateSheetCO_Click(object sender, System.EventArgs e)
        {
            if (this.myView != null)
            {
                this.myView.CreateCOSheets();
            }
        }

        private void btn_CreateSheetCalc_Click(object sender, System.EventArgs e)
        {

        }

        /// <summary>
        /// The form does not close here; closing is left to the view model, which can call
        /// CloseDialog.
        /// </summary>
        private void btn_OK_Click(object sender, System.EventArgs e)
        {
            if (this.myView != null)
            {
                this.myView.OKClicked();
            }
        }

        private void btn_Cancel_Click(object sender, System.EventArgs e)
        {
            if (this.myView != null)
            {
                this.myView.CancelClicked();
            }
        }
        /// <summary>
        /// Replaces the designer captions with TpXlRes resource strings for the form and each group
        /// box, button and checkbox, except groupBox1 and btn_CalibSetup, which keep their designer
        /// text.
        /// </summary>
        private void SetLables()
        {
            this.Text = TpXlRes.Frm_Prefs_Label;
            this.gb_InpMet.Text = TpXlRes.Frm_Prefs_InpMet_gb_Label;
            this.btn_SelectInpMet.Text = TpXlRes.Frm_Prefs_InpMet_Btn_Select;
            this.ckbx_IncAllInp.Text = TpXlRes.Frm_Prefs_IncAllInp;
            this.ckbx_PreserveFormulas.Text = TpXlRes.Frm_Prefs_PreserveFormulas;
            this.ckbx_FormatTF.Text = TpXlRes.Frm_Prefs_FormatTF;
            this.ckbx_OnlyUpdateOutputsOnCalculate.Text = TpXlRes.Frm_Prefs_OnlyUpdateOutputsOnCalculate;
            this.ckbx_OnlyUpdateOutputsOnOpen.Text = TpXlRes.Frm_Prefs_OnlyUpdateOutputsOnOpen;
            this.gb_SheetMgmt.Text = TpXlRes.Frm_Prefs_SheetMngt_GB_Label;
            this.ckbx_ProjProperties.Text = TpXlRes.Frm_Prefs_SM_ProjectProp;
            this.ckbx_WkshtSets.Text = TpXlRes.Frm_Prefs_SM_WSSets;
            this.ckbx_Escalations.Text = TpXlRes.Frm_Prefs_SM_Escalations;
            this.ckbx_SchedData.Text = TpXlRes.Frm_Prefs_SM_ScheduleData;
            this.ckbx_RiskData.Text = TpXlRes.Frm_Prefs_SM_RiskData;
            this.ckbx_Pivot.Text = TpXlRes.Frm_Prefs_SM_Pivot;
            this.ckbx_Attributes.Text = TpXlRes.Frm_Prefs_SM_Attributes;
            this.ckbx_Notes.Text = TpXlRes.Frm_Prefs_SM_Notes;
            this.gb_Calculators.Text = TpXlRes.Frm_Prefs_Calc_GB_Label;
            this.btn_CalcSelect.Text = TpXlRes.Frm_Prefs_Calc_Btn_Label;
            this.gb_CreateSheet.Text = TpXlRes.Frm_Prefs_CreateSheet_GB_Label;
            this.btn_CreateSheetCO.Text = TpXlRes.Frm_Prefs_CreateSheet_Btn_CO;
            this.btn_CreateSheetCalc.Text = TpXlRes.Frm_Prefs_CreateSheet_Btn_Calc;
            this.btn_OK.Text = TpXlRes.Frm_Prefs_OK;
            this.btn_Cancel.Text = TpXlRes.Frm_Prefs_Cancel;
        }
    }
}

/*
 * Lets a dialog edit sheet preferences and then fills Excel from them. SetPrefs must come before
 * SetForm, because SetForm hands myPrefs to the form as its defaults. OK reads the form's values
 * into myPrefs, fills Excel with status messages around the fill, reads the values again, and
 * closes; GetPrefs returns the result. Cancel closes and leaves IsCancled true.
 */
using TruePlanningXLBrain;
using TruePlanningXLDomain;

namespace TruePlanningXLVM.ViewModels
{
    public class SheetSelectorViewModel 
    {
        public bool IsCancled { get; private set; }
        private ISheetSelector myForm;
        private Preferences myPrefs;
        private IBrain myBrain;
        public SheetSelectorViewModel(IBrain brain)
        {
            myBrain = brain;
            IsCancled = true;
        }
        public void SetForm(ISheetSelector inForm)
        {
            myForm = inForm;
            myForm.SetDefaultValues(myPrefs);
        }
        public void SetPrefs(Preferences inPrefs)
        {
            myPrefs = inPrefs;
        }
        public void OKClicked()
        {
            UpdateSheetsClicked();
            IsCancled = false;
            // Passed by ref, so the form may replace the Preferences object that GetPrefs later
            // returns.
            myForm.GetValeus(ref myPrefs);
            myForm.CloseDialog();
        }
        public void CancelClicked()
        {
            myForm.CloseDialog();
        }
        public Preferences GetPrefs()
        {
            return myPrefs;
        }
        private void UpdateSheetsClicked()
        {
            myForm.GetValeus(ref myPrefs);
            myBrain.SendStatus("Filling Excel with project data");
            myBrain.FillExcelFromPreferences();
            myBrain.SendStatus("Project Data Loaded");
        }
    }
}

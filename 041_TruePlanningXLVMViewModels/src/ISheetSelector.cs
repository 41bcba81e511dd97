/*
 * Form contract: set the form's fields from Preferences, pass a Preferences object by ref to
 * GetValeus, and close the dialog.
 */
using TruePlanningXLDomain;

namespace TruePlanningXLVM.ViewModels
{
    public interface ISheetSelector
    {
        void CloseDialog();
        void SetDefaultValues(Preferences inPrefs);
        void GetValeus(ref Preferences inPrefs);
    }
}

/*
 * Form contract: set the fields from Preferences, get Preferences back from GetValues given the
 * current one by ref, and close.
 */
using TruePlanningXLDomain;


namespace TruePlanningXLVM.ViewModels
{
    public interface ITpXlPrefs
    {
        void SetDefaultValues(Preferences prefs);
        Preferences GetValues(ref Preferences curP);
        void CloseDialog();
    }
}

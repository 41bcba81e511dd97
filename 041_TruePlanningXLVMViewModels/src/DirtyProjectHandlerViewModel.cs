/*
 * Carries the four action captions for an unsaved-project prompt and records the user's choice as
 * one of those caption strings. If the user never picks, the choice defaults to the Cancel caption
 * when cancel is offered, or to the Ignore caption otherwise.
 */
namespace TruePlanningXLVM.ViewModels
{
    public class DirtyProjectHandlerViewModel
    {
        public string userSelectedAction { get; set; }
        public string SaveStr { get; private set; }
        public string SaveAsStr { get; private set; }
        public string IgnoreStr { get; private set; }
        public string CancelStr { get; private set; }
        public bool IncludeCancel;
        public DirtyProjectHandlerViewModel(string inSave, string inSaveAs, string inIgnore, string inCancel, bool incCancel)
        {
            this.SaveStr = inSave;
            this.SaveAsStr = inSaveAs;
            this.IgnoreStr = inIgnore;
            this.CancelStr = inCancel;
            this.IncludeCancel = incCancel;
            // Without this default, the choice would stay null if the dialog closed without a
            // selection.
            if (IncludeCancel)
            {
                userSelectedAction = CancelStr;
            }
            else
            {
                userSelectedAction = IgnoreStr;
            }
        }
    }
}

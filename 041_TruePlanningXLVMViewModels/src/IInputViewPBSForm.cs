/*
 * Exposes only a Close call, so a view model can dismiss the form.
 */
namespace TruePlanningXLVM.ViewModels
{
    public interface IinputViewPbsForm
    {
        void Close();
    }
}

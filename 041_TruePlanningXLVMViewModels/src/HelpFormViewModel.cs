/*
 * Empty view model with no state or behaviour.
 */
namespace TruePlanningXLVM.ViewModels
{
    public class HelpFormViewModel 
    {
        public HelpFormViewModel()
        {
        }
    }
}

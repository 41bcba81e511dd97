/*
 * Lets a view model toggle the tree control's launch command.
 */
namespace TrueViewerViewModels.Interfaces
{
    public interface IPbsTree
    {
        void EnableLaunchTruePlanning(bool enable);
    }
}

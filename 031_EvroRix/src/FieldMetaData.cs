/*
 * Declares four event handler delegate types, each taking a sender and its own event arguments
 * type, plus an enum naming current and default form size and position settings.
 */
namespace EvroRix
{
    public delegate void CollapsedEventHandler(object sender, CollapsedEventArgs e);

    public delegate void CollapsingEventHandler(object sender, CollapsingEventArgs e);

    public delegate void ExpandedEventHandler(object sender, ExpandedEventArgs e);

    public delegate void ExpandingEventHandler(object sender, ExpandingEventArgs e);

    public enum FormSizeAndPositionEnum
    {
        MainFormCurrent = 0,
        MainFormDefault = 1,
        OptionsFormCurrent = 2,
        OptionsFormDefault = 3
    }
}

/*
 * Defines the event argument classes the mapper view model raises to open dialogs, show messages
 * and control exit, plus several main window events. Most carry one payload set once through a
 * private setter. Strings are used for messages and for the on/off flags, and DataTable payloads
 * pass a table between the view model and the dialog.
 */
using System;
using System.Data;

namespace EMViewerViewModel.ViewModel
{
  public class MapperViewModel_LaunchSavePatternDlgEventArgs : EventArgs
  {
    public string Msg { get; private set; }

    public MapperViewModel_LaunchSavePatternDlgEventArgs(string inMsg)
    {
      Msg = inMsg;
    }
  }

  public class MapperViewModel_LaunchPercentDlgEventArgs : EventArgs
  {
    public string Msg { get; private set; }

    public MapperViewModel_LaunchPercentDlgEventArgs(string inMsg)
    {
      Msg = inMsg;
    }
  }

  public class MapperViewModel_LaunchDetailedPercentDlgEventArgs : EventArgs
  {
    /// <summary>
    /// Holds the table as passed, so the dialog and the raiser work on the same DataTable.
    /// </summary>
    public DataTable Msg { get; private set; }

    public MapperViewModel_LaunchDetailedPercentDlgEventArgs(DataTable inMsg)
    {
      Msg = inMsg;
    }
  }

  public class MapperViewModel_LaunchDetailedResPercentDlgEventArgs : EventArgs
  {
    public DataTable Msg { get; private set; }

    public MapperViewModel_LaunchDetailedResPercentDlgEventArgs(DataTable inMsg)
    {
      Msg = inMsg;
    }
  }

  public class MapperViewModel_DisplayMessageEventArgs : EventArgs
  {
    public string Msg { get; private set; }

    public MapperViewModel_DisplayMessageEventArgs(string inMsg)
    {
      Msg = inMsg;
    }
  }

  /// <summary>
  /// Carries no data; raising the event is the whole signal.
  /// </summary>
  public class MapperViewModel_IncludeChildrenDlgEventArgs : EventArgs
  {
    public MapperViewModel_IncludeChildrenDlgEventArgs()
    { }
  }

  public class MapperViewModel_LaunchWbsCopyDlgEventArgs : EventArgs
  {
    /// <summary>
    /// Id of the cost object the WBS copy dialog acts on.
    /// </summary>
    public Guid COId { get; private set; }

    public MapperViewModel_LaunchWbsCopyDlgEventArgs(Guid inCOId)
    {
      COId = inCOId;
    }
  }

  public class MapperViewModel_AllowExitEventArgs : EventArgs
  {
    /// <summary>
    /// Carries the save choice as the main window view model's UserWantsToSaveState value.
    /// </summary>
    public MainWindowViewModel.UserWantsToSaveState state { get; private set; }

    public MapperViewModel_AllowExitEventArgs(MainWindowViewModel.UserWantsToSaveState inState)
    {
      state = inState;
    }
  }

  public class MainWindowViewModel_ExportBelroTixDataEventArgs : EventArgs
  {
    public string Msg { get; private set; }

    public MainWindowViewModel_ExportBelroTixDataEventArgs(string inMsg)
    {
      Msg = inMsg;
    }
  }

  public class MainWindowViewModel_SuspendGridUpdate : EventArgs
  {
    /// <summary>
    /// The suspend state travels as a string rather than a bool.
    /// </summary>
    public string flag { get; private set; }

    public MainWindowViewModel_SuspendGridUpdate(string inFlag)
    {
      flag = inFlag;
    }
  }

  public class MainWindowViewModel_ToggleOptionsLogOnOffEvent : EventArgs
  {
    /// <summary>
    /// The log on or off state also travels as a string.
    /// </summary>
    public string flag { get; private set; }

    public MainWindowViewModel_ToggleOptionsLogOnOffEvent(string inFlag)
    {
      flag = inFlag;
    }
  }
}

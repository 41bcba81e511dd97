/*
 * Defines the event argument classes the main window view model raises to ask its view to show
 * messages, pick files, export data or change menus and tabs. Each class carries a single payload
 * set by its constructor. All but one expose it through a private setter, so handlers read it
 * without replacing it. Reference payloads such as lists are stored as passed, so the raiser and
 * the handlers see the same object.
 */
using System;

namespace EMViewerViewModel.ViewModel
{
  public class MainWindowViewModel_DisplayMsgEventArgs : EventArgs
  {
    public string Msg { get; private set; }

    public MainWindowViewModel_DisplayMsgEventArgs(string inMsg)
    {
      Msg = inMsg;
    }
  }

  /// <summary>
  /// Unlike the other classes, Msg has a public setter, so a handler can overwrite it before the
  /// raiser reads it back.
  /// </summary>
  public class MainWindowViewModel_GetUserToSelectProject :EventArgs
  {
    public string Msg { get; set; }

    public MainWindowViewModel_GetUserToSelectProject(string inMsg)
    {
      Msg = inMsg;
    }
  }


  public class MainWindowViewModel_GetExternalProductFile :EventArgs
  {
    /// <summary>
    /// Holds the caller's list itself, so later changes to that list show through Msg.
    /// </summary>
    public System.Collections.Generic.List<string> Msg { get; private set; }

    public MainWindowViewModel_GetExternalProductFile(System.Collections.Generic.List<string> inMsg)
    {
      Msg = inMsg;
    }
  }

  public class MainWindowViewModel_LaunchInfoChange : EventArgs
  {
    public LaunchPadUtility.LaunchInfo li { get; private set; }

    public MainWindowViewModel_LaunchInfoChange(LaunchPadUtility.LaunchInfo lInfo)
    {
      // Stores a new LaunchInfo built from the argument rather than the passed instance.
      li = new LaunchPadUtility.LaunchInfo(lInfo);
    }
  }

  public class MainWindowViewModel_GetNewTPMapFileNameEventArgs : EventArgs
  {
    public string Msg { get; private set; }

    public MainWindowViewModel_GetNewTPMapFileNameEventArgs(string inMsg)
    {
      Msg = inMsg;
    }
  }

  public class MainWindowViewModel_SaveAsTPMapFileNameEventArgs : EventArgs
  {
    public string Msg { get; private set; }

    public MainWindowViewModel_SaveAsTPMapFileNameEventArgs(string inMsg)
    {
      Msg = inMsg;
    }
  }

  public class MainwindowViewModel_GetNewWbsFileNameEventArgs : EventArgs
  {
    public string Msg { get; private set; }

    public MainwindowViewModel_GetNewWbsFileNameEventArgs(string inMsg)
    {
      Msg = inMsg;
    }
  }

  /// <summary>
  /// Carries the external product whose file name is needed.
  /// </summary>
  public class MainWindowViewModel_GetExternalProductFileNameEventArgs : EventArgs
  {
    public LaunchPadUtility.ExternalProduct ep { get; private set; }

    public MainWindowViewModel_GetExternalProductFileNameEventArgs(LaunchPadUtility.ExternalProduct inEP)
    {
      ep = inEP;
    }
  }

  public class MainWindowViewModel_HideGenericCOsTabEventArgs : EventArgs
  {
    /// <summary>
    /// True asks to hide the tab, false to show it.
    /// </summary>
    public bool Hide { get; private set; }

    public MainWindowViewModel_HideGenericCOsTabEventArgs(bool inHide)
    {
      Hide = inHide;
    }
  }

  public class MainWindowViewModel_SaveExternalProductFileNameEventArgs : EventArgs
  {
    public LaunchPadUtility.ExternalProduct ep { get; private set; }

    public MainWindowViewModel_SaveExternalProductFileNameEventArgs(LaunchPadUtility.ExternalProduct inEP)
    {
      ep = inEP;
    }
  }

  public class MainWindowViewModel_ManageMenusEventArgs : EventArgs
  {
    /// <summary>
    /// Holds the caller's list of commands as passed.
    /// </summary>
    public System.Collections.Generic.List<CommandControl.Commands> cc { get; private set; }

    public MainWindowViewModel_ManageMenusEventArgs(System.Collections.Generic.List<CommandControl.Commands> inCC)
    {
      cc = inCC;
    }
  }

  /// <summary>
  /// The three export classes differ only in which data is exported; each carries the target file
  /// name.
  /// </summary>
  public class MainwindowViewModel_ExportResultDataToExcel : EventArgs
  {
    public string fileName { get; private set; }

    public MainwindowViewModel_ExportResultDataToExcel(string inFileName)
    {
      fileName = inFileName;
    }
  }

  public class MainwindowViewModel_ExportMappingDataToExcel : EventArgs
  {
    public string fileName { get; private set; }

    public MainwindowViewModel_ExportMappingDataToExcel(string inFileName)
    {
      fileName = inFileName;
    }
  }

  public class MainwindowViewModel_ExportWBSDataToExcel : EventArgs
  {
    public string fileName { get; private set; }

    public MainwindowViewModel_ExportWBSDataToExcel(string inFileName)
    {
      fileName = inFileName;
    }
  }


  public class MainWindowViewModel_ToggleShowHideZeroActs : EventArgs
  {
    /// <summary>
    /// The setting travels as a string, not a bool.
    /// </summary>
    public string flag { get; private set; }

    public MainWindowViewModel_ToggleShowHideZeroActs(string inFlag)
    {
      flag = inFlag;
    }
  }
}

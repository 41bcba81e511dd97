using System;
using System.Collections.Generic;

namespace TrueViewerMain
{
    /// <summary>
    /// What the engine and the project trees ask of the main window.
    /// </summary>
    public interface IMainWindow
    {
        void OpenProjectForEngine(string fileName, List<int> highlightRows);
        void RemoveChildPbsControl(Guid id);
        void SetStatusBar(string msg);
    }
}

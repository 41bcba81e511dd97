/*
 * Lets the user pick a project, either from a list fetched through the main window view model or
 * by file name, and then open it. The constructor logs each step, settles the version, stores it
 * back on the main window and loads the project list. Setting SelectedTPVersion reloads that list.
 * The selection methods keep curDetail and the main window's CurProjectDetails pointing at the
 * same object, and OpenProject hands that object to the main window. Setters raise change
 * notifications only when the value actually differs.
 */
using System;
using System.Collections.ObjectModel;
using System.Windows.Controls;
using EMViewerLib.Domain;
using MvvmFoundation.Wpf;

namespace EMViewerViewModel.ViewModel
{
    public class SelectProjectViewModel : ObservableObject
    {
        #region Private Members
        ObservableCollection<TPProjectDetails> _projects;
        bool _isSelected;
        /// <summary>
        /// The currently chosen project; it is always assigned together with
        /// myMainWindow.CurProjectDetails.
        /// </summary>
        TPProjectDetails curDetail;
        bool _isBusy;
        String _selectedTPVersion;
        /// <summary>
        /// Holds the name passed to SetCurrentSelectedFile; it is reset to empty when a list item
        /// is chosen instead.
        /// </summary>
        string currentSelectedFile;

        #endregion Private Members
        #region Public Members
        public MainWindowViewModel myMainWindow { get; private set; }
        public string errMsg { get; set; }
        #endregion
        #region Constructor
        public SelectProjectViewModel(MainWindowViewModel mainWinVM)
        {
            currentSelectedFile = "";
            mainWinVM.LogMessage("Start " + this.ToString() + ":ctor");
            _isBusy = false;
            myMainWindow = mainWinVM;
            mainWinVM.LogMessage("About to get TPVersion");
            _selectedTPVersion = mainWinVM.GetLastUsedVersion();
            _selectedTPVersion = mainWinVM.GetDefaultTPVersion();
            // Storing the version here lets later main window calls work from the same version.
            myMainWindow.SetLastUsedVersion(_selectedTPVersion);  // to be able to pop the correct major version
            mainWinVM.LogMessage("Selected TPVersion = " + _selectedTPVersion);
            mainWinVM.LogMessage("About to get project details");
            // The main window's result is copied into a new ObservableCollection, so the view can
            // bind to Projects.
            _projects = new ObservableCollection<TPProjectDetails>(mainWinVM.GetProjectDetails());
            mainWinVM.LogMessage("Got Project details");
            errMsg = "";
        }
        #endregion Constructor
        #region Public Interface

        public ObservableCollection<EMViewerLib.Domain.TPProjectDetails> Projects
        {
            get
            {
                return _projects;
            }
        }

        public String SelectedTPVersion
        {
            get
            {
                return _selectedTPVersion;
            }
            set
            {
                // Setting the same version again skips the reload and the notification.
                if (value != _selectedTPVersion)
                {
                    try
                    {
                        _selectedTPVersion = value;
                        _projects = new ObservableCollection<TPProjectDetails>(myMainWindow.GetProjectDetails());
                        myMainWindow.SetLastUsedVersion(_selectedTPVersion);
                    }
                    catch (Exception exc)
                    {
                        myMainWindow.DisplayMessage(exc.ToString());
                        // On failure Projects becomes null, and the view sees that through the
                        // notification below.
                        _projects = null;
                    }
                    // A fresh collection object replaces the old one rather than being edited in
                    // place, so bindings must be told to re-read Projects.
                    RaisePropertyChanged("Projects");
                }
            }
        }
        public bool IsSelected
        {
            get
            {
                return _isSelected;
            }
            set
            {
                if (value != _isSelected)
                {
                    _isSelected = value;
                    RaisePropertyChanged("IsSelected");
                }
            }
        }

        public void SetCurrentSelectedItem(int index)
        {
            // The index must fall within the current Projects list. For example, index 2 needs at
            // least three entries.
            curDetail = _projects[index];
            myMainWindow.CurProjectDetails = curDetail;
            currentSelectedFile = "";
        }

        public void SetCurrentSelectedFile(string fileName)
        {
            currentSelectedFile = fileName;
            // A details object carrying only the file name lets a file chosen by name reach
            // OpenProject the same way as a listed project.
            curDetail = new TPProjectDetails() {FileName=fileName };
            myMainWindow.CurProjectDetails = curDetail;
        }

        public void ClearCurrentSelectedProject()
        {
            curDetail = null;
            // After this, OpenProject would pass null to the main window.
            myMainWindow.CurProjectDetails = null;
        }

        public void OpenProject()
        {
            try
            {
                IsBusy = true;
                // IsBusy is raised before the call, so the view can react while the project opens.
                myMainWindow.OpenTruePlanningProject(curDetail);
            }
            catch (Exception exc)
            {
                string errMessage = exc.Message;
                // The bare throw rethrows the exception with its original stack trace.
                throw;
            }
        }
        public TPProjectDetails detail
        {
            get
            {
                return this.curDetail;
            }
        }
        public bool IsBusy
        {
            get
            {
                return _isBusy;
            }
            set
            {
                if (_isBusy != value)
                {
                    _isBusy = value;
                    RaisePropertyChanged("IsBusy");
                }
            }

        }
        #endregion Public Interface
    }
}

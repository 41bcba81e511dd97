/*
 * Holds one project entry in a selection list: its name, version and file extension, set only
 * through the Set methods. Setting IsChecked raises an event carrying the project name, so a
 * listener can track which projects are selected.
 */
using System;
using TrueViewerViewModels.Interfaces;

namespace TrueViewerViewModels
{
    public class ProjectSelectionListItemViewModelChecked : EventArgs
    {
        public string Name { get; private set; }
        public ProjectSelectionListItemViewModelChecked(string inName)
        {
            Name = inName;
        }
    }

    public class ProjectSelectionListItemViewModel
    {
        public event EventHandler<ProjectSelectionListItemViewModelChecked> ProjectSelectionListItemCheckedEvent;

        bool _isChecked;
        public bool IsChecked
        {
            get
            {
                return _isChecked;
            }
            set
            {
                // The event fires on every assignment, even when the value is unchanged, and
                // carries only the name, not the new state.
                _isChecked = value;
                if (ProjectSelectionListItemCheckedEvent != null)
                {
                    ProjectSelectionListItemCheckedEvent(this, new ProjectSelectionListItemViewModelChecked(_projectName));
                }
            }
        }

        string _projectName = "";
        public string ProjectName
        {
            get
            {
                return _projectName;
            }
            private set
            {
                _projectName = value;
            }
        }


        string _version = "";
        public string verNum
        {
            get
            {
                return _version;
            }
            private set
            {
                _version = value;
            }
        }


        string _extenstion = "";
        public string ProjectTypeImage
        {
            get
            {
                // Only an exact, case-sensitive ".tpprj" shows the project image; any other
                // extension, including the empty default, shows the template image.
                if (_extenstion == ".tpprj")
                {
                    return @"\Images\TruePlanner_project_big.png";
                }

                return @"\Images\TruePlanner_template_big.png";
            }
        }



        /// <summary>
        /// These setters write the fields directly and raise no event.
        /// </summary>
        public void SetProjectName(string inName)
        {
            _projectName = inName;
        }

        public void SetVersion(string inVer)
        {
            _version = inVer;
        }

        public void SetExtensiono(string inExt)
        {
            _extenstion = inExt;
        }


    }
}

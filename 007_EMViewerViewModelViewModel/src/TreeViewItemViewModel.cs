using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using MvvmFoundation.Wpf;
using EMViewerLib.DAL;
using EMViewerLib.Domain;

namespace EMViewerViewModel.ViewModel
{
    /// <summary>
    /// Base of the PBS tree nodes (system folder, cost object, activities, activity, resource):
    /// children, selection, expansion and highlight, as GcoTreeViewItemViewModel for the global
    /// tree. UniqueId is the id of the domain element, so the PBS and CO trees find the same node.
    /// </summary>
    public class TreeViewItemViewModel : ObservableObject
    {
        public Guid UniqueId { get; set; }

        readonly ObservableCollection<TreeViewItemViewModel> _children = new ObservableCollection<TreeViewItemViewModel>();
        readonly TreeViewItemViewModel _parent;
        bool _isSelected;
        bool _isExpanded;
        string backgroundColor;
        string foregroundColor;
        SortedDictionary<string, string> envVars;
        readonly IImageHandler myImgHandler;
        readonly IEMVLog myLog;
        readonly Messenger myMsg;

        protected TreeViewItemViewModel(TreeViewItemViewModel parent, Messenger msg, SortedDictionary<string, string> inEnvVars, IImageHandler inIH, IEMVLog log)
        {
            _parent = parent;
            myMsg = msg;
            envVars = inEnvVars;
            myImgHandler = inIH;
            myLog = log;
            TurnBackgroundHighlightOff();
            TurnForegroundHighlightOff();
        }

        public ObservableCollection<TreeViewItemViewModel> Children { get { return _children; } }

        protected virtual void LoadChildren()
        {
        }

        public TreeViewItemViewModel Parent { get { return _parent; } }
        protected SortedDictionary<string, string> GetEnvVars() { return envVars; }
        protected IImageHandler GetImageHandler() { return myImgHandler; }
        protected IEMVLog GetLog() { return myLog; }

        public void SetEnvVars(SortedDictionary<string, string> inEnvVars)
        {
            envVars = inEnvVars;
            foreach (TreeViewItemViewModel child in Children) child.SetEnvVars(inEnvVars);
        }

        public bool IsSelected
        {
            get { return _isSelected; }
            set
            {
                if (value != _isSelected)
                {
                    _isSelected = value;
                    RaisePropertyChanged("IsSelected");
                    // A selected cost object is announced, as the WBS elements announce theirs;
                    // the WBS copy dialog takes it as its target.
                    if (_isSelected && myMsg != null && this is TPCostObjectViewModel)
                    {
                        myMsg.NotifyColleagues("PbsTreeItemSelected", UniqueId);
                    }
                }
            }
        }

        public bool IsExpanded
        {
            get { return _isExpanded; }
            set
            {
                if (value != _isExpanded)
                {
                    _isExpanded = value;
                    RaisePropertyChanged("IsExpanded");
                }
            }
        }

        public string TBBackground { get { return backgroundColor; } }
        public string TBForeground { get { return foregroundColor; } }

        public void TurnBackgroundHighlightOn() { backgroundColor = "Blue"; RaisePropertyChanged("TBBackground"); }
        public void TurnBackgroundHighlightOff() { backgroundColor = "White"; RaisePropertyChanged("TBBackground"); }
        public void TurnForegroundHighlightOn() { foregroundColor = "White"; RaisePropertyChanged("TBForeground"); }
        public void TurnForegroundHighlightOff() { foregroundColor = "Black"; RaisePropertyChanged("TBForeground"); }

        /// <summary>
        /// Highlights the nodes of the subtree whose UniqueId is in the list and resets the others.
        /// </summary>
        public void HightlightTree(List<TreeViewItemViewModel> selectedElements)
        {
            bool on = selectedElements.Any(z => z != null && z.UniqueId == UniqueId);
            if (on) { TurnBackgroundHighlightOn(); TurnForegroundHighlightOn(); }
            else { TurnBackgroundHighlightOff(); TurnForegroundHighlightOff(); }
            foreach (TreeViewItemViewModel child in Children) child.HightlightTree(selectedElements);
        }

        /// <summary>
        /// Depth-first search; null when no node of the subtree has the id.
        /// </summary>
        public TreeViewItemViewModel GetTreeViewById(Guid id)
        {
            if (UniqueId == id) return this;
            foreach (TreeViewItemViewModel child in Children)
            {
                TreeViewItemViewModel found = child.GetTreeViewById(id);
                if (found != null) return found;
            }
            return null;
        }

        public TreeViewItemViewModel GetSelectedTreeViewModel()
        {
            if (IsSelected) return this;
            foreach (TreeViewItemViewModel child in Children)
            {
                TreeViewItemViewModel found = child.GetSelectedTreeViewModel();
                if (found != null) return found;
            }
            return null;
        }

        /// <summary>
        /// Clears the mappings of the element and of everything below it.
        /// </summary>
        public virtual void ClearAssignments()
        {
            foreach (TreeViewItemViewModel child in Children) child.ClearAssignments();
        }

        /// <summary>
        /// Clears the element's own mappings; a cost object leaves its child cost objects alone.
        /// </summary>
        public virtual void ClearImmediateAssignments(bool isImmediate)
        {
            foreach (TreeViewItemViewModel child in Children) child.ClearImmediateAssignments(isImmediate);
        }

        /// <summary>
        /// Shows the tree's names again after mappings changed.
        /// </summary>
        public void ResetContextMenu()
        {
            RaisePropertyChanged("Name");
            foreach (TreeViewItemViewModel child in Children) child.ResetContextMenu();
        }

        /// <summary>
        /// Records each node's expanded and selected state by UniqueId, for ExpandTree after a refill.
        /// </summary>
        public void ExpandedMap(ref SortedDictionary<Guid, List<bool>> map)
        {
            map[UniqueId] = new List<bool>() { IsExpanded, IsSelected };
            foreach (TreeViewItemViewModel child in Children) child.ExpandedMap(ref map);
        }

        public void ExpandTree(SortedDictionary<Guid, List<bool>> map)
        {
            List<bool> state;
            if (map.TryGetValue(UniqueId, out state))
            {
                IsExpanded = state[0];
                IsSelected = state[1];
            }
            foreach (TreeViewItemViewModel child in Children) child.ExpandTree(map);
        }

        /// <summary>
        /// Expands the folder and every cost object, leaving activities closed.
        /// </summary>
        public void ExpandCOsOnLaunch()
        {
            if (this is TPSystemFolderViewModel || this is TPCostObjectViewModel) IsExpanded = true;
            foreach (TreeViewItemViewModel child in Children) child.ExpandCOsOnLaunch();
        }

        public void SetFirstChildSelected()
        {
            if (Children.Count > 0) Children[0].IsSelected = true;
        }
    }
}

/*
 * Base class for every node of the WBS tree view. Each node keeps its parent, the messenger it was
 * given, and a children collection that subclasses fill in LoadChildren. Selecting an element node
 * publishes its UniqueId under the "WbsCopyWbsElementSelected" message. GetSelectedWbsTreeView
 * finds the selected node by searching the tree, and SetCheckParent pushes a flag down through the
 * subtree.
 */
using MvvmFoundation.Wpf;

using System.Collections.ObjectModel;
using EMViewerLib.Domain;

namespace EMViewerViewModel.ViewModel
{
    public class WbsTreeViewItemViewModel : ObservableObject 
    {
        /// <summary>
        /// Created once in the constructor and never replaced, so bindings keep the same instance;
        /// subclasses clear and refill it instead.
        /// </summary>
        readonly ObservableCollection<WbsTreeViewItemViewModel> _children;
        readonly WbsTreeViewItemViewModel _parent;
        private Messenger myMsg;
        private bool CheckParent;

        private bool _isSelected;
        private bool _isExpanded;

        protected WbsTreeViewItemViewModel(WbsTreeViewItemViewModel parent, Messenger msg)
        {
            _parent = parent;
            _children = new ObservableCollection<WbsTreeViewItemViewModel>();
            myMsg = msg;
            this.CheckParent = true;
        }

        protected WbsTreeViewItemViewModel()
        {
            _parent = null;
            myMsg = null;
            _children = new ObservableCollection<WbsTreeViewItemViewModel>();
            this.CheckParent = true;
        }

        public ObservableCollection<WbsTreeViewItemViewModel> Children
        {
            get { return _children; }
        }

        public bool IsSelected
        {
            get { return _isSelected; }
            set
            {
                // The guard means the notification and the message fire only on a real change, so
                // setting true again does not republish.
                if (value != _isSelected)
                {
                    _isSelected = value;

                    RaisePropertyChanged("IsSelected");

                    if (_isSelected)
                    {
                        // Only element nodes publish; selecting the root item raises the property
                        // change alone.
                        WbsElementViewModel selWbs = this as WbsElementViewModel;
                        if (selWbs != null)
                        {
                            myMsg.NotifyColleagues("WbsCopyWbsElementSelected", selWbs.UniqueId);
                        }
                    }
                }
            }
        }

        public bool IsExpanded
        {
            get
            {

                // Computed on every read instead of stored: element nodes report expanded, and
                // other nodes such as the root report collapsed. There is no setter.
                _isExpanded = false;

                if (this is WbsElementViewModel)
                {
                    _isExpanded = true;
                }

                return _isExpanded;
            }
        }

        protected virtual void LoadChildren()
        {}

        public WbsTreeViewItemViewModel GetSelectedWbsTreeView()
        {
            // Depth-first pre-order search: this node first, then each child subtree in order. The
            // first selected node found is returned, or null if none is selected.
            if (this.IsSelected)
            {
                return this;
            }

            WbsTreeViewItemViewModel result = null;
            
            foreach (WbsTreeViewItemViewModel child in _children)
            {
                result = child.GetSelectedWbsTreeView();
                if (result != null)
                    break;
            }

            return result;
        }

        public void SetCheckParent(bool checkParent)
        {
            this.CheckParent = checkParent;
            foreach (WbsTreeViewItemViewModel child in _children)
            {
                // The cast expects every child to be an element view model, which is what these
                // classes add as children.
                WbsElementViewModel iChild = (WbsElementViewModel)child;
                iChild.SetCheckParent(checkParent);
            }
        }
    }
}

/*
 * Base tree-node view model holding an identifier and an observable child collection for bindings,
 * with a protected hook that raises PropertyChanged.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace TrueViewerViewModels
{
    /// <summary>
    /// Represents an item in a tree view.
    /// </summary>
    public class TreeViewItemViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Set once in the constructor and never replaced, so bindings to Children stay attached.
        /// </summary>
        private readonly ObservableCollection<TreeViewItemViewModel> _children;
        private bool _isExpanded;

        public Guid UniqueId { get; set; }

        /// <summary>
        /// Only derived classes construct nodes; each starts with Guid.Empty as its identifier.
        /// </summary>
        protected TreeViewItemViewModel()
        {
            UniqueId = Guid.Empty;
            _children = new ObservableCollection<TreeViewItemViewModel>();
        }

        public ObservableCollection<TreeViewItemViewModel> Children => _children;

        public bool IsExpanded
        {
            get
            {
                _isExpanded = true;
                return _isExpanded;
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Does nothing when no handler is attached.
        /// </summary>
        protected virtual void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        protected virtual void LoadChildren()
        {
            
        }
    }
}

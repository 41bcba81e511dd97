using System.Collections.Generic;
using MvvmFoundation.Wpf;
using EMViewerLib.DAL;
using EMViewerLib.Domain;
using LaunchPadUtility;

namespace EMViewerViewModel.ViewModel
{
    /// <summary>
    /// Top of a PBS tree: holds the project's root cost object. The mapping pane's tree shows
    /// activities and resources; the cost object pane's tree (showActivities false) only cost objects.
    /// </summary>
    public class TPSystemFolderViewModel : TreeViewItemViewModel
    {
        private readonly Messenger myMsg;
        private readonly IStringMapper myStringMapper;
        private readonly bool showActivities;
        private PBSTreeBase _root;

        public TPSystemFolderViewModel(TreeViewItemViewModel parent, Messenger msg, SortedDictionary<string, string> inEnvVars, IStringMapper sm, IImageHandler inIH, IEMVLog log)
            : this(parent, msg, true, inEnvVars, sm, inIH, log)
        {
        }

        public TPSystemFolderViewModel(TreeViewItemViewModel parent, Messenger msg, bool inShowActivities, SortedDictionary<string, string> inEnvVars, IStringMapper sm, IImageHandler inIH, IEMVLog log)
            : base(parent, msg, inEnvVars, inIH, log)
        {
            myMsg = msg;
            myStringMapper = sm;
            showActivities = inShowActivities;
        }

        public string Name { get { return _root == null ? string.Empty : _root.Name; } }

        /// <summary>
        /// Rebuilds the tree from the project's PBS; null empties it.
        /// </summary>
        public void FillTree(PBSTreeBase root)
        {
            _root = root;
            Children.Clear();
            if (_root != null) LoadChildren();
        }

        protected override void LoadChildren()
        {
            Children.Add(new TPCostObjectViewModel(_root, this, myMsg, showActivities, GetEnvVars(), myStringMapper, GetImageHandler(), GetLog()));
        }
    }
}

/*
 * Tree node that groups a cost object's activities under a fixed "Activities" label. The
 * constructor stores its dependencies and then builds the child nodes at once. LoadChildren
 * creates one TPActivityViewModel for each PBSTreeAct, in list order. Each child shares this
 * node's messenger, environment variables, string mapper, image handler and log.
 */
using System;
using System.Collections.Generic;
using EMViewerLib.DAL;
using EMViewerLib.Domain;
using LaunchPadUtility;
using MvvmFoundation.Wpf;

namespace EMViewerViewModel.ViewModel
{
    public class TPActivitiesViewModel : TreeViewItemViewModel
    {
        #region Private Members
        private readonly string _Label;
        /// <summary>
        /// The list reference is kept, but children are built only once in the constructor, so
        /// later changes to the list do not add nodes.
        /// </summary>
        private readonly List<PBSTreeAct> _actList;
        private readonly TPCostObjectViewModel _parent;
        Messenger myMsg;
        IEMVLog log;
        private IStringMapper myStringMapper;

        #endregion Private Members
        #region Constructor
        public TPActivitiesViewModel
            (List<PBSTreeAct> actDetailsList,
            TPCostObjectViewModel parent,
            Messenger msg, 
            SortedDictionary<String, String> inEnvVars,
            IStringMapper sm,
            IImageHandler inIH,
            IEMVLog inlog
            ) : base(parent, msg, inEnvVars, inIH,inlog)
        {
            myStringMapper = sm;
            myMsg = msg;
            log = inlog;
            _Label = "Activities";
            _actList = actDetailsList;
            _parent = parent;
            // Runs last because it reads _actList, _parent, myMsg, myStringMapper and log, which
            // must already be set.
            LoadChildren();
        }
        #endregion Constructor
        #region Public Interface

        public string Name
        {
            get
            {
                return _Label;
            }
        }

        public string ImageName
        {
            get
            {
                return @"Images\Activity.png";
            }
        }

        public string Info {
            get {
                return "";
            }
        }
        public String ToolTipText
        {
            get
            {
                return "Hello World";
            }
        }

        #endregion Public Interface

        #region Private Helpers

        protected override void LoadChildren()
        {
            foreach (PBSTreeAct x in _actList)
            {
                // Children get the owning cost object view model as their parent, not this
                // grouping node.
                TPActivityViewModel activity =
                new TPActivityViewModel(x, _parent, myMsg, GetEnvVars(),myStringMapper,GetImageHandler(),log);

                Children.Add(activity);
            }
        }


        public Guid GetParentCOId()
        {
            // The id comes from the cost object that owns this activities group.
            return _parent.CostObjectId;
        }

        /// <summary>
        /// The isImmediate argument is not used; every child is always called with false.
        /// </summary>
        public override void ClearImmediateAssignments(bool isImmediate)
        {
            foreach (TreeViewItemViewModel x in this.Children)
            {
                x.ClearImmediateAssignments(false);
            }
        }

        #endregion Private Helpers
    }
}

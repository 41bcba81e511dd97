using System;
using System.Collections.Generic;
using System.Data;
using MvvmFoundation.Wpf;
using EMViewerLib.DAL;
using EMViewerLib.Domain;
using LaunchPadUtility;

namespace EMViewerViewModel.ViewModel
{
    /// <summary>
    /// An activity of a cost object, with its resources; the drag source of activity drops.
    /// </summary>
    public class TPActivityViewModel : TreeViewItemViewModel
    {
        private readonly PBSTreeAct _act;
        private readonly TPCostObjectViewModel _parent;
        private readonly Messenger myMsg;

        public TPActivityViewModel(PBSTreeAct act, TPCostObjectViewModel parent, Messenger msg, SortedDictionary<string, string> inEnvVars, IStringMapper sm, IImageHandler inIH, IEMVLog log)
            : base(parent, msg, inEnvVars, inIH, log)
        {
            _act = act;
            _parent = parent;
            myMsg = msg;
            UniqueId = act.Id;
            LoadChildren();
        }

        public string Name { get { return _act.Name; } }
        public Guid Id { get { return _act.Id; } }

        /// <summary>
        /// The activity's mappings, for the detailed assignment dialog.
        /// </summary>
        public DataTable CMenuDataTable { get { return _act.GetUsageInfo(); } }

        public Guid GetParentCOId()
        {
            return _parent.CostObjectId;
        }

        protected override void LoadChildren()
        {
            foreach (PBSTreeResource res in _act.myRes)
                Children.Add(new TPResourceViewModel(res, this, myMsg, GetEnvVars(), GetImageHandler(), GetLog()));
        }

        public override void ClearAssignments()
        {
            _act.ClearAssignments();
        }

        public override void ClearImmediateAssignments(bool isImmediate)
        {
            _act.ClearAssignments();
        }
    }
}

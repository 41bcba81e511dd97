using System;
using System.Collections.Generic;
using MvvmFoundation.Wpf;
using EMViewerLib.DAL;
using EMViewerLib.Domain;
using LaunchPadUtility;

namespace EMViewerViewModel.ViewModel
{
    /// <summary>
    /// A cost object of the PBS: its activities (under one "Activities" node) and its child cost objects.
    /// </summary>
    public class TPCostObjectViewModel : TreeViewItemViewModel
    {
        private readonly PBSTreeBase _node;
        private readonly Messenger myMsg;
        private readonly IStringMapper myStringMapper;
        private readonly bool showActivities;

        public TPCostObjectViewModel(PBSTreeBase node, TreeViewItemViewModel parent, Messenger msg, bool inShowActivities, SortedDictionary<string, string> inEnvVars, IStringMapper sm, IImageHandler inIH, IEMVLog log)
            : base(parent, msg, inEnvVars, inIH, log)
        {
            _node = node;
            myMsg = msg;
            myStringMapper = sm;
            showActivities = inShowActivities;
            UniqueId = node.Id;
            LoadChildren();
        }

        public string Name { get { return _node.Name; } }
        public Guid CostObjectId { get { return _node.Id; } }

        protected override void LoadChildren()
        {
            List<PBSTreeAct> acts = _node.GetPbsActivities();
            if (showActivities && acts.Count > 0)
                Children.Add(new TPActivitiesViewModel(acts, this, myMsg, GetEnvVars(), myStringMapper, GetImageHandler(), GetLog()));
            foreach (PBSTreeBase child in _node.GetChildren())
                Children.Add(new TPCostObjectViewModel(child, this, myMsg, showActivities, GetEnvVars(), myStringMapper, GetImageHandler(), GetLog()));
        }

        public override void ClearAssignments()
        {
            _node.ClearAssignments();
        }

        public override void ClearImmediateAssignments(bool isImmediate)
        {
            _node.GetCO().ClearAssignments();
        }
    }
}

using System;
using System.Collections.Generic;
using System.Data;
using MvvmFoundation.Wpf;
using EMViewerLib.DAL;
using EMViewerLib.Domain;

namespace EMViewerViewModel.ViewModel
{
    /// <summary>
    /// A resource of an activity; the drag source of resource drops.
    /// </summary>
    public class TPResourceViewModel : TreeViewItemViewModel
    {
        private readonly PBSTreeResource _res;
        private readonly TPActivityViewModel _parent;

        public TPResourceViewModel(PBSTreeResource res, TPActivityViewModel parent, Messenger msg, SortedDictionary<string, string> inEnvVars, IImageHandler inIH, IEMVLog log)
            : base(parent, msg, inEnvVars, inIH, log)
        {
            _res = res;
            _parent = parent;
            UniqueId = res.Id;
        }

        public string Name { get { return _res.Name; } }
        public Guid Id { get { return _res.Id; } }

        public DataTable CMenuDataTable { get { return _res.GetUsageInfo(); } }

        public Guid GetParentCOId()
        {
            return _parent.GetParentCOId();
        }

        public Guid GetActId()
        {
            return _parent.Id;
        }

        public override void ClearAssignments()
        {
            _res.ClearAssignments();
        }

        public override void ClearImmediateAssignments(bool isImmediate)
        {
            _res.ClearAssignments();
        }
    }
}

/*
 * Acts as the root of the WBS tree. It holds the WBS domain object and shows it as a single
 * WbsElementViewModel child, which builds the rest of the tree recursively. FillTree swaps in
 * another WBS and rebuilds that one child.
 */
using EMViewerLib.Domain;
using MvvmFoundation.Wpf;

using System;

namespace EMViewerViewModel.ViewModel
{
    public class WbsTopTreeItem : WbsTreeViewItemViewModel
    {
        private WbsTreeBase _Wbs;
        private Messenger myMsg;

        public WbsTopTreeItem(WbsTreeBase wbs, Messenger msg)
            : base(null, msg)
        {
            _Wbs = wbs;
            this.myMsg = msg;

            // A null WBS leaves the root with no children.
            if (_Wbs != null)
            {
                this.LoadChildren();
            }
        }

        public WbsTopTreeItem()
        : base(null, null)
        {}

        public void FillTree(WbsTreeBase wbs)
        {
            _Wbs = wbs;

            // Clearing first keeps the root at exactly one child; without it, each refill would
            // append another subtree.
            this.Children.Clear();

            if (_Wbs != null)
            {
                this.LoadChildren();
            }
        }

        public string Name
        {
            get { return _Wbs.Name; }
        }

        public string ImageName
        {
            get { return  @"Images\Folder.png"; }
        }

        public string Info
        {
            get { return string.Empty; }
        }

        public string Id
        {
            get { return string.Empty; }
        }

        public Guid WbsId
        {
            // The domain Id string is parsed as a Guid, so it must be in a Guid string format.
            get { return new Guid(_Wbs.Id); }
        }

        protected override void LoadChildren()
        {
            WbsElementViewModel child = new WbsElementViewModel(this, _Wbs, myMsg);
            this.Children.Add(child);
        }
    }
}

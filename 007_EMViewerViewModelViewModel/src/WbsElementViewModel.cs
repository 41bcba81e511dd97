/*
 * Wraps one WBS domain node as a tree item and builds its whole subtree at once: the constructor
 * calls LoadChildren, which creates one child view model per domain child. Each child repeats this
 * in its own constructor, so building the top element builds the full tree. Every node shares the
 * parent's messenger.
 */
using EMViewerLib.Domain;
using MvvmFoundation.Wpf;

using System;

namespace EMViewerViewModel.ViewModel
{
    public class WbsElementViewModel : WbsTreeViewItemViewModel
    {
        private WbsTreeBase _wbsElement;
        private Messenger myMsg;

        public WbsElementViewModel(WbsTreeViewItemViewModel parent, WbsTreeBase ele, Messenger msg)
            : base(parent, msg)
        {
            this._wbsElement = ele;
            this.myMsg = msg;

            this.LoadChildren();
        }

        public WbsElementViewModel()
        : base(null, null)
        {}

        public string Name
        {
            // Display text joins Id and Name with one space; for example, Id "1.2" and Name
            // "Design" give "1.2 Design".
            get { return   _wbsElement.Id + " " + _wbsElement.Name; }
        }

        public string Id
        {
            get { return _wbsElement.Id; }
        }

        public Guid UniqueId
        {
            get { return _wbsElement.UniqueId; }
        }

        public int Order
        {
            get { return _wbsElement.Order; }
        }

        public int Indent
        {
            get { return _wbsElement.Indent; }
        } 

        public string ImageName
        {
            get { return  @"Images\Folder.png"; }
        }

        protected override void LoadChildren()
        {
            foreach (WbsTreeBase ele in _wbsElement.GetChildren())
            {
                // Passing this node as parent and the same messenger lets a selected descendant
                // publish through the shared messenger.
                WbsElementViewModel child = new WbsElementViewModel(this, ele,myMsg);
                this.Children.Add(child);
            }
        }

        public bool HasChildren()
        {
            bool result = false;

            // Asks the domain node rather than Children, so the answer comes from the domain
            // model.
            if (this._wbsElement.GetChildren().Count > 0)
            {
                result = true;
            }

            return result;
        }
    }
}
